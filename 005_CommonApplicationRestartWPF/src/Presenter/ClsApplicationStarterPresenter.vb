' Holds the launcher's state for data binding: the file to launch, the wait time in milliseconds
' and the files to delete, each setter raising PropertyChanged through ObservableObject.
' ParseArgument writes these values, Main reads them, and the wait windows bind to them as data
' context.
Imports System.IO
Imports CommunityToolkit.Mvvm.ComponentModel
Imports System.Windows.Media

Namespace Presenter
Public Class ClsApplicationStarterPresenter
    Inherits ObservableObject

    Private Const ConstClassName As String = "ClsApplicationStarterPresenter"

    ''' <summary>
    ''' These brushes are plain auto-properties and raise no change notification.
    ''' </summary>
    Public Property BackgroundBrush As Object = Brushes.DarkMagenta
    Public Property ForegroundBrush As Object = Brushes.LightGray

    Private _FIListOfFilesToDelete As New List(Of FileInfo)
    ''' <summary>
    ''' Only replacing the whole list notifies; adding to the existing list does not.
    ''' </summary>
    Public Property FIListOfFilesToDelete As List(Of FileInfo)
        Get
            Return _FIListOfFilesToDelete
        End Get
        Set(value As List(Of FileInfo))

            ' --- set the property ---
            _FIListOfFilesToDelete = value

            ' --- set the UI variables ---
            OnPropertyChanged(NameOf(FIListOfFilesToDelete))

        End Set
    End Property

    ''' <summary>
    ''' Default wait used when no second argument is given.
    ''' </summary>
    Private _SleepInterval As Integer = 3000
    Public Property SleepInterval As Integer
        Get
            Return _SleepInterval
        End Get
        Set(value As Integer)

            ' --- set the property ---
            _SleepInterval = value

            ' --- set the UI variables ---
            OnPropertyChanged(NameOf(SleepInterval))

        End Set
    End Property

    Private _FIFileToLaunch As FileInfo = Nothing
    Public Property FIFileToLaunch As FileInfo
        Get
            Return _FIFileToLaunch
        End Get
        Set(value As FileInfo)

            ' --- set the property ---
            _FIFileToLaunch = value

            ' --- set the UI variables ---
            OnPropertyChanged(NameOf(FIFileToLaunch))

        End Set
    End Property

End Class
End Namespace
