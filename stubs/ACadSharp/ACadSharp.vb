' Plain stand-in for the ACadSharp and CSMath libraries (not available here; DWG writing would
' outgrow its one caller). The document holds the entities drawn into it; DwgWriter.Write throws
' NotSupportedException, which the DWG export command shows in its message box like any failure.
Public Class CadDocument
    Public ReadOnly Property Entities As New List(Of Entities.Entity)
End Class

Public Enum ACadVersion
    Unknown
End Enum

''' <summary>AutoCAD colour index.</summary>
Public Structure Color
    Public ReadOnly Property Index As Short

    Public Sub New(index As Short)
        Me.Index = index
    End Sub

    Public Shared ReadOnly Property Red As New Color(1)
    Public Shared ReadOnly Property Yellow As New Color(2)
    Public Shared ReadOnly Property Green As New Color(3)
    Public Shared ReadOnly Property Cyan As New Color(4)
    Public Shared ReadOnly Property Blue As New Color(5)
    Public Shared ReadOnly Property Magenta As New Color(6)
End Structure

Namespace Entities
    Public MustInherit Class Entity
        Public Property Color As Color
    End Class

    Public Class Line : Inherits Entity
        Public Property StartPoint As CSMath.XYZ
        Public Property EndPoint As CSMath.XYZ
    End Class

    Public Class Circle : Inherits Entity
        Public Property Center As CSMath.XYZ
        Public Property Radius As Double
        Public Property Normal As New CSMath.XYZ(0, 0, 1)
    End Class
End Namespace

Namespace IO
    Public Class DwgWriter : Implements IDisposable
        Public Sub New(file As String, document As CadDocument)
        End Sub

        Public Sub Write()
            Throw New NotSupportedException("DWG writing is not available in this stand-in for ACadSharp.")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace Global.CSMath
    Public Structure XYZ
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
    End Structure
End Namespace
