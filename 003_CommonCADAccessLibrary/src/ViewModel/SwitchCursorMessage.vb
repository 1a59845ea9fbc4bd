' Wraps one status string, which is passed to the constructor and can later be read or replaced
' through NewStatus.
Namespace ViewModel

  Public Class SwitchCursorMessage

    Private _NewStatus As String
    Public Property NewStatus As String
      Get
        Return Me._NewStatus
      End Get
      Set(ByVal value As String)
        Me._NewStatus = value
      End Set
    End Property

    Public Sub New(ByVal status As String)
      MyBase.New()
      Me.NewStatus = status
    End Sub

  End Class

End Namespace
