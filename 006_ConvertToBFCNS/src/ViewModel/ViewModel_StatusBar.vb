' Groups the status bar's view models: a main-activity text, a timer text, a progress text and a
' progress bar, each of which notifies its own changes. The status bar raises PropertyChanged only
' when one of these child objects is replaced through its setter. It does not raise it when a
' child's text or visibility changes. It keeps the main window view model passed to the
' constructor and reads the scale transform from it on demand.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows

Namespace ViewModel
Public Class ViewModel_StatusBar
    Implements INotifyPropertyChanged

    Protected _Hauptaktivität As ViewModel_TextBox
    Protected _Timer As ViewModel_TextBox
    Protected _Progress As ViewModel_TextBox
    Protected _ProgressBar As ViewModel_ProgressBar

    ''' <summary>
    ''' Reference to the owning window view model; ScaleTransform reads through it on every call, so
    ''' it must not be Nothing when bindings evaluate.
    ''' </summary>
    Private i_VM_MainWindow As ViewModel_MainWindow

#Region "Constructor"
    Sub New(ByRef _ViewModel_MainWindow As ViewModel_MainWindow)
        Try
            i_VM_MainWindow = _ViewModel_MainWindow
            ' The main-activity text is left Nothing, while the timer and progress texts start
            ' empty; the progress bar is hidden here again even though its own constructor already
            ' hides it.
            _Hauptaktivität = New ViewModel_TextBox()
            _Hauptaktivität.Visibility = Visibility.Visible
            _Timer = New ViewModel_TextBox()
            _Timer.Text = String.Empty
            _Progress = New ViewModel_TextBox()
            _Progress.Text = String.Empty
            _ProgressBar = New ViewModel_ProgressBar()
            _ProgressBar.Visibility = Visibility.Hidden

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ViewModel_StatusBar - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
    End Sub
#End Region


    Public Property Hauptaktivität() As ViewModel_TextBox
        Get
            Return Me._Hauptaktivität
        End Get
        Set(ByVal _Value As ViewModel_TextBox)
            Me._Hauptaktivität = _Value
            ' Only replacing the whole child object notifies here; changing a property of the
            ' existing child notifies through that child instead.
            OnPropertyChanged("Hauptaktivität")
        End Set
    End Property

    Public Property Timer() As ViewModel_TextBox
        Get
            Return Me._Timer
        End Get
        Set(ByVal _Value As ViewModel_TextBox)
            Me._Timer = _Value
            OnPropertyChanged("Timer")
        End Set
    End Property

    Public Property Progress() As ViewModel_TextBox
        Get
            Return Me._Progress
        End Get
        Set(ByVal _Value As ViewModel_TextBox)
            Me._Progress = _Value
            OnPropertyChanged("Progress")
        End Set
    End Property

    Public Property ProgressBar() As ViewModel_ProgressBar
        Get
            Return Me._ProgressBar
        End Get
        Set(ByVal _Value As ViewModel_ProgressBar)
            Me._ProgressBar = _Value
            OnPropertyChanged("ProgressBar")
        End Set
    End Property

    ''' <summary>
    ''' Forwards the main window's transform without caching it, and this class raises no
    ''' PropertyChanged for it.
    ''' </summary>
    Public ReadOnly Property ScaleTransform As System.Windows.Media.ScaleTransform
        Get
            Return i_VM_MainWindow.ScaleTransform
        End Get
    End Property

#Region "Implement INotifyPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class

End Namespace
