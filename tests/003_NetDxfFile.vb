Imports System.IO
Imports netDxf
Imports netDxf.Entities
Imports netDxf.Header

Public Class NetDxfFileTests
    ''' <summary>The DXF export's file holds version, units and each entity with layer, colour and coordinates.</summary>
    <Fact>
    Public Sub Save_WritesHeaderAndEntities()
        Dim doc As New DxfDocument(DxfVersion.AutoCad2013)
        doc.DrawingVariables.InsUnits = netDxf.Units.DrawingUnits.Millimeters
        doc.Entities.Add(New Line(New Vector3(10, 0, 0), New Vector3(10, 0, 5.5)) With {.Color = AciColor.Yellow})
        ' A circle in the Y-Z plane: DXF wants its centre in the circle's own axes.
        doc.Entities.Add(New Circle(New Vector3(1, 2, 3), 4) With {.Normal = New Vector3(2, 0, 0), .Color = New AciColor(30)})
        Dim file = Path.GetTempFileName()
        doc.Save(file)
        Dim text = String.Join("|", IO.File.ReadAllLines(file))
        IO.File.Delete(file)
        Assert.StartsWith("0|SECTION|2|HEADER|9|$ACADVER|1|AC1027|9|$INSUNITS|70|4|0|ENDSEC|0|SECTION|2|ENTITIES|", text)
        Assert.Contains("|0|LINE|8|0|62|2|10|10|20|0|30|0|11|10|21|0|31|5.5|", text)
        Assert.Contains("|0|CIRCLE|8|0|62|30|10|2|20|3|30|1|40|4|210|1|220|0|230|0|", text)
        Assert.EndsWith("|0|ENDSEC|0|EOF", text)
    End Sub
End Class
