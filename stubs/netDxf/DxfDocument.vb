' Stand-in replacement for the netDxf library (not available here): writes an ASCII DXF R12 file
' holding a HEADER section (version, units) and an ENTITIES section with the entities added.
Imports System.Globalization
Imports System.IO
Imports netDxf.Entities
Imports netDxf.Header

Public Class DxfDocument
    Public ReadOnly Property DrawingVariables As New HeaderVariables
    Public ReadOnly Property Entities As New List(Of Entity)

    Public Sub New(version As DxfVersion)
        DrawingVariables.AcadVer = version
    End Sub

    Public Sub Save(file As String)
        Using w As New StreamWriter(file, False, Text.Encoding.ASCII)
            Write(w, 0, "SECTION", 2, "HEADER")
            ' The layout written is R12's (HEADER and ENTITIES only, no handles), which only the R12
            ' version code (AC1009) allows, so the file declares R12 whatever version was asked for.
            Write(w, 9, "$ACADVER", 1, "AC1009")
            Write(w, 9, "$INSUNITS", 70, CInt(DrawingVariables.InsUnits))
            Write(w, 0, "ENDSEC", 0, "SECTION", 2, "ENTITIES")
            For Each e In Entities
                Write(w, 0, e.DxfName, 8, e.Layer.Name, 62, e.Color.Index)
                Write(w, e.Codes())
            Next
            Write(w, 0, "ENDSEC", 0, "EOF")
        End Using
    End Sub

    ''' <summary>Writes group code / value pairs, one per line, numbers in invariant culture.</summary>
    Private Shared Sub Write(w As TextWriter, ParamArray pairs As Object())
        For i = 0 To pairs.Length - 1 Step 2
            w.WriteLine(pairs(i))
            w.WriteLine(Convert.ToString(pairs(i + 1), CultureInfo.InvariantCulture))
        Next
    End Sub
End Class

Public Structure Vector3
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double

    Public Sub New(x As Double, y As Double, z As Double)
        Me.X = x : Me.Y = y : Me.Z = z
    End Sub
End Structure

''' <summary>AutoCAD colour index (1 red .. 7 white, 256 by layer).</summary>
Public Class AciColor
    Public ReadOnly Property Index As Short

    Public Sub New(index As Short)
        Me.Index = index
    End Sub

    Public Shared ReadOnly Property Yellow As New AciColor(2)
    Public Shared ReadOnly Property Cyan As New AciColor(4)
    Public Shared ReadOnly Property Magenta As New AciColor(6)
End Class
