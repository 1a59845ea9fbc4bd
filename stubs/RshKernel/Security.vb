' STAND-IN for the outside RshKernel SDK (licence part). It is not the SDK: this machine holds no
' SDK licence, so every activation is refused and the BFC file operations that need one fail.
Namespace RshKernel.Security

    ''' <summary>
    ''' The SDK licence. The stand-in has no licence source, so ActiveLastLicense always refuses.
    ''' </summary>
    Public Class MLicense

        Private Shared s_IsActive As Boolean

        ''' <summary>
        ''' Activates the last licence used. There is none, so this throws.
        ''' </summary>
        Public Sub ActiveLastLicense()
            Throw New UnauthorizedAccessException("RshKernel: no active licence. The licence was refused.")
        End Sub

        Public Sub ReleaseLicense()
            s_IsActive = False
        End Sub

        ''' <summary>
        ''' Throws unless a licence is active; called by every licensed SDK operation.
        ''' </summary>
        Friend Shared Sub Demand(operation As String)
            If Not s_IsActive Then
                Throw New UnauthorizedAccessException("RshKernel: " & operation & " needs an active licence.")
            End If
        End Sub

    End Class

End Namespace
