' Holds a named position (X, Y, Z) with direction components (I, J, K) for data binding, plus a
' list of AnalyzeCADSectionView items that is exposed three ways. Every setter raises
' PropertyChanged. The constructor builds the list first, then an ObservableCollection filled from
' it, then a ListCollectionView over that collection; the order matters because each one is
' created from the one before. Vector, Point and VectorPoint build new geometry objects from the
' current fields each time they are read.
Imports System.Collections.ObjectModel
Imports Common.Math.WAI
Imports netDxf.Tables

Namespace ViewModel
Public Class VectorPointBaseView
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Properties"

    Protected _Name As String

    Protected _X As Double
    Protected _Y As Double
    Protected _Z As Double
    Protected _I As Double
    Protected _J As Double
    Protected _K As Double

    ''' <summary>
    ''' This is the starting list only. The ObservableCollection constructor copies its elements, so
    ''' items added to this list later do not appear in the collection or in its view.
    ''' </summary>
    Protected _AnalyzeCADSectionViewList As List(Of AnalyzeCADSectionView)

    Protected _AnalyzeCADSectionListCollectionView As System.Windows.Data.ListCollectionView

    Protected _AnalyzeCADSectionObservableCollection As ObservableCollection(Of AnalyzeCADSectionView)

#End Region 'Properties

#Region "Constructors"

    Public Sub New()
        Try
            AnalyzeCADSectionViewList = New List(Of AnalyzeCADSectionView)
            AnalyzeCADSectionObservableCollection = New System.Collections.ObjectModel.ObservableCollection(Of ViewModel.AnalyzeCADSectionView)(AnalyzeCADSectionViewList)
            ' GetDefaultView returns the shared default view for this collection. TryCast gives
            ' Nothing if that view is not a ListCollectionView, and the AddHandler below would
            ' then throw into the Catch.
            AnalyzeCADSectionListCollectionView = TryCast(System.Windows.Data.CollectionViewSource.GetDefaultView(AnalyzeCADSectionObservableCollection), System.Windows.Data.ListCollectionView)

            ' The handler is empty, so changing the current item on the view has no effect in this
            ' class.
            AddHandler AnalyzeCADSectionListCollectionView.CurrentChanged, Sub(s, e) 'NOP
                                                                          End Sub

        Catch ex As Exception
            ' Setup failures are shown in a warning box instead of being thrown, so the object can
            ' still exist with some section members left as Nothing.
            System.Windows.MessageBox.Show(ex.Message, "BaseVectorPointView - Sub New()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
    End Sub

#End Region 'Constructors

#Region "Public Properties"

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
            ' Setters raise PropertyChanged on every assignment, even when the new value equals
            ' the old one.
            OnPropertyChanged("Name")
        End Set
    End Property

    Public Property X As Double
        Get
            Return _X
        End Get
        Set(value As Double)
            _X = value
            OnPropertyChanged("X")
        End Set
    End Property

    Public Property Y As Double
        Get
            Return _Y
        End Get
        Set(value As Double)
            _Y = value
            OnPropertyChanged("Y")
        End Set
    End Property

    Public Property Z As Double
        Get
            Return _Z
        End Get
        Set(value As Double)
            _Z = value
            OnPropertyChanged("Z")
        End Set
    End Property

    Public Property I As Double
        Get
            Return _I
        End Get
        Set(value As Double)
            _I = value
            OnPropertyChanged("I")
        End Set
    End Property

    Public Property J As Double
        Get
            Return _J
        End Get
        Set(value As Double)
            _J = value
            OnPropertyChanged("J")
        End Set
    End Property

    Public Property K As Double
        Get
            Return _K
        End Get
        Set(value As Double)
            _K = value
            OnPropertyChanged("K")
        End Set
    End Property

    Public ReadOnly Property Vector As Common.Math.WAI.Vektor3
        Get
            ' A new object is returned on each read, so changing it does not write back to I, J
            ' and K. No PropertyChanged is raised for Vector, Point or VectorPoint when their
            ' source fields change.
            Return New Common.Math.WAI.Vektor3(I, J, K)
        End Get
    End Property

    Public ReadOnly Property Point As Common.Math.WAI.Point
        Get
            Return New Common.Math.WAI.Point(X, Y, Z)
        End Get
    End Property

    Public ReadOnly Property VectorPoint As Common.Math.WAI.VectorPoint
        Get
            ' The arguments are position first, then direction: X, Y, Z, I, J, K.
            Return New Common.Math.WAI.VectorPoint(X, Y, Z, I, J, K)
        End Get
    End Property

    Public Property AnalyzeCADSectionViewList As List(Of AnalyzeCADSectionView)
        Get
            Return _AnalyzeCADSectionViewList
        End Get
        Set(value As List(Of AnalyzeCADSectionView))
            ' Replacing the list does not rebuild the collection or the view. The three section
            ' properties are set independently of each other.
            _AnalyzeCADSectionViewList = value
            OnPropertyChanged("AnalyzeCADSectionViewList")
        End Set
    End Property

    Public Property AnalyzeCADSectionListCollectionView As System.Windows.Data.ListCollectionView
        Get
            Return _AnalyzeCADSectionListCollectionView
        End Get
        Set(value As System.Windows.Data.ListCollectionView)
            _AnalyzeCADSectionListCollectionView = value
            OnPropertyChanged("AnalyzeCADSectionListCollectionView")
        End Set
    End Property

    Public Property AnalyzeCADSectionObservableCollection As ObservableCollection(Of AnalyzeCADSectionView)
        Get
            Return _AnalyzeCADSectionObservableCollection
        End Get
        Set(value As ObservableCollection(Of AnalyzeCADSectionView))
            _AnalyzeCADSectionObservableCollection = value
            OnPropertyChanged("AnalyzeCADSectionObservableCollection")
        End Set
    End Property

#End Region 'Public Properties

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Overridable, so a derived class can add its own handling for each property name.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

End Class
End Namespace
