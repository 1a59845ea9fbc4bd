Imports Common.ApplicationRestartWPF.Presenter

Public Class Window_WaitForLaunch

    Public Sub New(_ApplicationStarterPresenter As ClsApplicationStarterPresenter)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' The presenter instance is shared with ApplicationStarter, so its changes show in this
        ' window.
        Me.DataContext = _ApplicationStarterPresenter

    End Sub


End Class
