Imports System.Windows.Data

''' <summary>
''' The polylines of a CAD section (a PCDLRN.CadPolyLinesOnSurface) as wrappers, with all their
''' points in one list and one collection view.
''' </summary>
Public Class ClsWrapperCADPolyLinesOnSurface
    Inherits List(Of ClsWrapperCADPolyLineOnSurface)

    ''' <summary>The wrapped PCDLRN collection; its Parent is the CAD model.</summary>
    Public ReadOnly Property Parent As CadPolyLinesOnSurface
    Public Property EnumCadCollections As ENUM_CAD_COLLECTIONS
    Public ReadOnly Property AllCADPoints As New List(Of ClsWrapperCadPointOnSurface)
    Public Property LCV_AllCADPoints As ListCollectionView
    Public ReadOnly Property CADCirclesDictionary As New Common.BasisKlassen.ObservableDictionary(Of String, ClsCADCircle)

    Public Sub New(ByVal PolyLines As CadPolyLinesOnSurface, Optional ByVal EnumCadCollections As ENUM_CAD_COLLECTIONS = 0)
        Parent = PolyLines
        Me.EnumCadCollections = EnumCadCollections
        For i As Integer = 1 To PolyLines.Count
            Dim PolyLine As New ClsWrapperCADPolyLineOnSurface(PolyLines.Item(i), i, Me)
            Add(PolyLine)
            AllCADPoints.AddRange(PolyLine.WCadPoints)
        Next
        LCV_AllCADPoints = New ListCollectionView(AllCADPoints)
    End Sub

    ''' <summary>
    ''' Keeps the points of the plunged hole's collar: those more than Distance above the sheet
    ''' plane through Center (normal SurfaceVector, reversed unless the feature is defined in the
    ''' drawing direction), ordered along EdgeVector and named Name_&lt;n&gt;. LCV_AllCADPoints then
    ''' shows only them; False, and nothing changed, when there are none.
    ''' </summary>
    Public Function ExamineSectionForPlungedHoles(ByVal Center As Point, ByVal EdgeVector As Vektor3, ByVal SurfaceVector As Vektor3, ByVal Distance As Double,
                                                  ByVal Name As String, ByVal IsDefiniertInDurchzugsrichtung As Boolean) As Boolean
        Dim Normal As Vektor3 = Vektor3.Normalize(If(IsDefiniertInDurchzugsrichtung, SurfaceVector, -SurfaceVector))
        Dim Collar As List(Of ClsWrapperCadPointOnSurface) =
            AllCADPoints.Where(Function(P) Vektor3.Dot((P.Point - Center).ToVector(), Normal) > Distance).
                         OrderBy(Function(P) Vektor3.Dot((P.Point - Center).ToVector(), EdgeVector)).ToList()
        If Collar.Count = 0 Then Return False
        For n As Integer = 0 To Collar.Count - 1
            Collar(n).ID = $"{Name}_{n + 1}"
        Next
        LCV_AllCADPoints = New ListCollectionView(Collar)
        Return True
    End Function

    ''' <summary>Writes all points as STL to Path through Exporter; an existing file is kept unless Overwrite.</summary>
    Public Sub WriteAllPointsToSTL(ByVal Path As String, ByVal Exporter As Action(Of IEnumerable(Of ClsWrapperCadPointOnSurface), String), Optional ByVal Overwrite As Boolean = True)
        If Not Overwrite AndAlso IO.File.Exists(Path) Then Return
        Exporter(AllCADPoints, Path)
    End Sub

End Class

''' <summary>A circle found on the CAD model, kept by name in ClsWrapperCADPolyLinesOnSurface.CADCirclesDictionary.</summary>
Public Class ClsCADCircle
End Class
