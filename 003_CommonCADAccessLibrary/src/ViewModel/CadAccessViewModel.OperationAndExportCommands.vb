' Exposes the view's CAD commands as lazily created RelayCommand properties, some of which hand
' off to Execute methods kept in other parts of this partial class. The export commands share one
' path: the command parameter is resolved to a list of CAD points by ResolveCadPoints, and
' CanWriteCadPoints on the same parameter decides whether the command is enabled. That list is
' then written out in one of four ways: to a DWG file through ACadSharp, to a DXF file through
' netDxf with one color per point group, or into the PCDLRN program as vector points or as move
' points. The PCDLRN writes put a new named group inside WGroupCadPolyLinesOnSurface. Every export
' sets the wait cursor first, shows any exception as a warning box, and restores the arrow cursor
' in its Finally block.
Imports System.IO
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Input
Imports Common.BasisKlassen
Imports Common.CADAccessLibrary.Enumerations
Imports Common.PCDWrapper
Imports ACadSharp.IO
Imports netDxf
Imports netDxf.Header
Imports Common.CADAccessLibrary.DWGDrawing
Imports Common.CADAccessLibrary.DXFDrawing
Imports CSMath


Namespace ViewModel
    Partial Public Class CadAccessViewModel
        Implements System.ComponentModel.INotifyPropertyChanged


#Region "public properties command"
        ''' <summary>
        ''' Backing field for the cached command. It stays Nothing until the property is first read.
        ''' </summary>
        Private _Command_CADIntersectPlane As RelayCommand.RelayCommand

        ''' <summary>
        ''' Calc point on plane if vectorpoints and normalvector are given
        ''' </summary>
        Public ReadOnly Property Command_CADIntersectPlane() As RelayCommand.RelayCommand
            Get

                ' The command is built on the first Get and then reused, so every binding to the
                ' property shares one instance.
                If _Command_CADIntersectPlane Is Nothing Then
                    _Command_CADIntersectPlane = New RelayCommand.RelayCommand(
                                             Sub()
                                                 Command_CADIntersectPlane_Execute()
                                             End Sub,
                                             Function() As Boolean
                                                 ' CanExecute returns a constant True, so the bound
                                                 ' control is never disabled by this command.
                                                 Return True
                                             End Function)
                End If
                Return _Command_CADIntersectPlane
            End Get
        End Property

        ''' <summary>
        ''' Cached instance behind Command_CADSlice, created on first access.
        ''' </summary>
        Private _Command_CADSlice As RelayCommand.RelayCommand

        ''' <summary>
        ''' Test for calculating slice of one cad polyline with a plane on slice level
        ''' </summary>
        Public ReadOnly Property Command_CADSlice() As RelayCommand.RelayCommand
            Get

                ' Built once and then reused, following the same lazy pattern as the other command
                ' properties.
                If _Command_CADSlice Is Nothing Then
                    _Command_CADSlice = New RelayCommand.RelayCommand(
                                             Sub()
                                                 Command_CADSlice_Execute()
                                             End Sub,
                                             Function() As Boolean
                                                 ' Always enabled. Any check on the current state has
                                                 ' to happen inside Command_CADSlice_Execute.
                                                 Return True
                                             End Function)
                End If
                Return _Command_CADSlice
            End Get
        End Property

        ''' <summary>
        ''' Cached instance behind Command_CADCollectionSlice.
        ''' </summary>
        Private _Command_CADCollectionSlice As RelayCommand.RelayCommand

        ''' <summary>
        ''' Calculates cadslice of cadpts with given z-value
        ''' </summary>
        Public ReadOnly Property Command_CADCollectionSlice() As RelayCommand.RelayCommand
            Get

                If _Command_CADCollectionSlice Is Nothing Then
                    _Command_CADCollectionSlice = New RelayCommand.RelayCommand(
                                             Sub()
                                                 ' The parameterless lambda ignores any command
                                                 ' parameter, so the Execute method has to read its
                                                 ' input from view-model state.
                                                 Command_CADCollectionSlice_Execute()

                                             End Sub,
                                             Function() As Boolean
                                                 Return True
                                             End Function)
                End If
                Return _Command_CADCollectionSlice
            End Get
        End Property


        ''' <summary>
        ''' Cached instance behind Command_CADCollectionSliceEx.
        ''' </summary>
        Private _Command_CADCollectionSliceEx As RelayCommand.RelayCommand

        ''' <summary>
        ''' Calculates cadslice of cadpts with given z-value. Exponentially written
        ''' </summary>
        Public ReadOnly Property Command_CADCollectionSliceEx() As RelayCommand.RelayCommand
            Get

                If _Command_CADCollectionSliceEx Is Nothing Then
                    _Command_CADCollectionSliceEx = New RelayCommand.RelayCommand(
                                             Sub()
                                                 ' Delegates to the Ex variant of the collection
                                                 ' slice. No command parameter reaches it.
                                                 Command_CADCollectionSliceEx_Execute()

                                             End Sub,
                                             Function() As Boolean
                                                 Return True
                                             End Function)
                End If
                Return _Command_CADCollectionSliceEx
            End Get
        End Property


        ''' <summary>
        ''' Cached instance behind Command_CADModelFilename.
        ''' </summary>
        Private _Command_CADModelFilename As RelayCommand.RelayCommand

        ''' <summary>
        ''' Test for drawings from hatches and polylines of model space and paper space
        ''' </summary>
        Public ReadOnly Property Command_CADModelFilename() As RelayCommand.RelayCommand
            Get

                If _Command_CADModelFilename Is Nothing Then
                    _Command_CADModelFilename = New RelayCommand.RelayCommand(
                                             Sub()
                                                 ' The work happens in
                                                 ' Command_CADModelFilename_Execute. This wrapper
                                                 ' adds no cursor switching or exception handling of
                                                 ' its own.
                                                 Command_CADModelFilename_Execute()

                                             End Sub,
                                             Function() As Boolean
                                                 Return True
                                             End Function)
                End If
                Return _Command_CADModelFilename
            End Get
        End Property

        ''' <summary>
        ''' Cached instance behind Command_CircleHitPattern.
        ''' </summary>
        Private _Command_CircleHitPattern As RelayCommand.RelayCommand

        ''' <summary>
        ''' Creates hitpattern for circle (only demo no real use right now)
        ''' </summary>
        Public ReadOnly Property Command_CircleHitPattern() As RelayCommand.RelayCommand
            Get

                If _Command_CircleHitPattern Is Nothing Then
                    _Command_CircleHitPattern = New RelayCommand.RelayCommand(
                                             Sub()
                                                 ' The target method name differs from the property
                                                 ' name: this property runs
                                                 ' Command_CircleHitPatternToPCD.
                                                 Command_CircleHitPatternToPCD()
                                             End Sub,
                                             Function() As Boolean
                                                 Return True
                                             End Function)
                End If
                Return _Command_CircleHitPattern
            End Get
        End Property

        ''' <summary>
        ''' Cached instance behind the DWG export of the selected points.
        ''' </summary>
        Private _Command_WriteSelectedCadPointsToDWG As RelayCommand.RelayCommand

        ''' <summary>
        ''' write selected cadpoints to a dwg file
        ''' </summary>
        Public ReadOnly Property Command_WriteSelectedCadPointsToDWG() As RelayCommand.RelayCommand
            Get

                If _Command_WriteSelectedCadPointsToDWG Is Nothing Then
                    _Command_WriteSelectedCadPointsToDWG = New RelayCommand.RelayCommand(
                                             Sub(parameter)
                                                 ' Used only as the caption of the warning box when
                                                 ' the export throws.
                                                 Dim NameOfThisMethod = String.Format("{0} - {1}", ConstClassName, NameOf(Command_WriteSelectedCadPointsToDWG))
                                                 Try

                                                     ' The wait cursor is reset by the Finally block,
                                                     ' which also runs on the early Exit Sub below and on
                                                     ' any exception.
                                                     SwitchCursor(Cursors.Wait)

                                                     '--ALLE innerhalb der View selektierten Punkte auflisten
                                                     Dim cadpts As IList(Of ClsWrapperCadPointOnSurface) = ResolveCadPoints(parameter)

                                                     ' With no resolved points, the command creates no
                                                     ' document and writes no file. Because Exit Sub is
                                                     ' inside the Try block, the Finally block still
                                                     ' restores the cursor.
                                                     If cadpts.Count = 0 Then
                                                         Exit Sub
                                                     End If

                                                     ' Interpolating the enum value puts its member name
                                                     ' into the file name. The name contains no counter
                                                     ' or time, so repeated exports from the same view
                                                     ' build the same path.
                                                     Dim wName As String = $"SelectedItems_{NameOf(LCV_AllCADPoints)}_{PCDFeatureView.Name}_{ACadSharp.ACadVersion.Unknown}"

                                                     ' Each run starts from an empty document, so the
                                                     ' file holds only what is drawn in this run.
                                                     Dim doc = New ACadSharp.CadDocument()

                                                     For Each wcadpt In cadpts

                                                         ' Each point is drawn as a yellow arrow from its VP.
                                                         ' The numeric arguments are passed through to
                                                         ' ClsDWGDrawing unchanged.
                                                         ClsDWGDrawing.DrawVectorPointAsArrow(wcadpt.VP, doc, 10, 2.0, ACadSharp.Color.Yellow)

                                                     Next


                                                     ' From here on, fixed shapes are added at constant
                                                     ' coordinates independent of the selection, so every
                                                     ' exported DWG contains them next to the points.
                                                     ' They are placed at y = 100, 100, 100, 200, 300 and
                                                     ' 400.
                                                     Dim wcenter = New XYZ(100, 100, 0)
                                                     Dim wradius = 60
                                                     ' The circle shares its center (100, 100, 0) with
                                                     ' the cylinder and with the start of the line that
                                                     ' ends at (100, 100, 200).
                                                     ClsDWGDrawing.DrawCircle(wcenter, wradius, doc, ACadSharp.Color.Yellow, 0)
                                                     ClsDWGDrawing.DrawCylinder(wcenter, 6, doc, ACadSharp.Color.Green, 130)
                                                     ClsDWGDrawing.DrawLine(wcenter, New XYZ(100, 100, 200), doc, ACadSharp.Color.Blue, 100)
                                                     ClsDWGDrawing.DrawSphere(New XYZ(100, 200, 0), doc, ACadSharp.Color.Magenta, 100)
                                                     ClsDWGDrawing.DrawCone(New XYZ(100, 300, 0), New XYZ(0, 0, 1), 50, 20, doc, ACadSharp.Color.Cyan, 8)
                                                     ' The last fixed shape, at (100, 400, 0), is passed
                                                     ' an extra XYZ(0, 1, 0) argument, unlike the shapes
                                                     ' above.
                                                     ClsDWGDrawing.DrawRechteck(New XYZ(100, 400, 0), 80, 40, doc, ACadSharp.Color.Red, New XYZ(0, 1, 0))


                                                     ' Speicherpfad bestimmen: wName.dwg im Dokumenteordner
                                                     Dim wpath = System.IO.Path.Combine(
                                                         Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments),
                                                         $"{wName}.dwg")

                                                     ' DWG speichern

                                                     Using writer = New DwgWriter(wpath, doc)

                                                         ' The Using block disposes the writer before the
                                                         ' File.Exists check below, so the file has been
                                                         ' fully handed to the writer by the time explorer is
                                                         ' started.
                                                         writer.Write()

                                                     End Using

                                                     ' Despite its present-tense wording, the trace
                                                     ' message is logged after the write has finished.
                                                     Trace.WriteLine($"DWG wird gespeichert in: {wpath}")

                                                     ' Explorer öffnen, Datei markieren
                                                     If File.Exists(wpath) Then

                                                         ' The path is wrapped in quotes so that /select
                                                         ' still works when the documents folder contains
                                                         ' spaces. Explorer is started only if the file is
                                                         ' actually there.
                                                         System.Diagnostics.Process.Start("explorer.exe", $"/select,""{wpath}""")

                                                     End If

                                                 Catch ex As Exception

                                                     ' The exception is shown but not rethrown, so the
                                                     ' command returns normally and the view keeps
                                                     ' running.
                                                     MessageBox.Show(ex.Message, NameOfThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)

                                                 Finally

                                                     SwitchCursor(Cursors.Arrow)
                                                 End Try
                                             End Sub,
                                             Function(parameter) As Boolean


                                                 ' Enabling uses the same parameter that the Execute
                                                 ' lambda passes to ResolveCadPoints, so the button
                                                 ' state and the exported points come from the same
                                                 ' source.
                                                 Return CanWriteCadPoints(parameter)

                                             End Function)
                End If
                Return _Command_WriteSelectedCadPointsToDWG
            End Get
        End Property

        ''' <summary>
        ''' Cached instance behind the DXF export of the selected points.
        ''' </summary>
        Private _Command_WriteSelectedCadPointsToDXF As RelayCommand.RelayCommand

        ''' <summary>
        ''' write selected cadpoints to a dxf file
        ''' </summary>
        Public ReadOnly Property Command_WriteSelectedCadPointsToDXF() As RelayCommand.RelayCommand
            Get

                If _Command_WriteSelectedCadPointsToDXF Is Nothing Then
                    _Command_WriteSelectedCadPointsToDXF = New RelayCommand.RelayCommand(
                                             Sub(parameter)
                                                 ' Caption for the warning box if the DXF export
                                                 ' throws.
                                                 Dim NameOfThisMethod = String.Format("{0} - {1}", ConstClassName, NameOf(Command_WriteSelectedCadPointsToDXF))
                                                 Try

                                                     ' Reset in the Finally block on every exit path,
                                                     ' including the empty-selection exit.
                                                     SwitchCursor(Cursors.Wait)

                                                     '--ALLE innerhalb der View selektierten Punkte auflisten
                                                     Dim cadpts As IList(Of ClsWrapperCadPointOnSurface) = ResolveCadPoints(parameter)

                                                     ' An empty selection produces neither a document nor
                                                     ' a file.
                                                     If cadpts.Count = 0 Then
                                                         Exit Sub
                                                     End If

                                                     ' Includes the DxfVersion member name, which matches
                                                     ' the version the document is created with below.
                                                     Dim wName As String = $"SelectedItems_{NameOf(LCV_AllCADPoints)}_{PCDFeatureView.Name}_{DxfVersion.AutoCad2013}"

                                                     ' neue DXF-Datei
                                                     Dim doc = New DxfDocument(DxfVersion.AutoCad2013)

                                                     ' Einheiten setzen (Millimeter)
                                                     doc.DrawingVariables.InsUnits = netDxf.Units.DrawingUnits.Millimeters

                                                     ' Farben rotieren: hier kannst du deine eigene Logik anwenden
                                                     ' z. B. über Gruppe, Index, Distanz ...
                                                     Dim palette = {
                                                            AciColor.Yellow,
                                                            AciColor.Cyan,
                                                            New AciColor(3),
                                                            AciColor.Magenta,
                                                            New AciColor(30),
                                                            New AciColor(211),
                                                            New AciColor(130),
                                                            New AciColor(122),
                                                            New AciColor(221),
                                                            New AciColor(171)
                                                        }

                                                     ' Every grouping key is cast to Object so that each
                                                     ' Case produces the same IGrouping(Of Object, ...)
                                                     ' type and can share this one variable.
                                                     Dim wgrouped As IEnumerable(Of IGrouping(Of Object, ClsWrapperCadPointOnSurface)) = Nothing
                                                     ' The current SelectedCADPointsGroup decides the
                                                     ' key. Any value not listed here falls through to
                                                     ' Case Else.
                                                     Select Case SelectedCADPointsGroup
                                                         Case ENUM_GROUP_CADPOINTS.ISPOINT_ON_AUTOMOVELINE
                                                             ' Boolean keys give at most two groups, and
                                                             ' therefore at most two palette colors.
                                                             wgrouped = cadpts.GroupBy(Function(p) CType(p.IsPointOnLine, Object))
                                                         Case ENUM_GROUP_CADPOINTS.ISPOINT_ON_AUTOMOVELINE_OFINTEREST
                                                             wgrouped = cadpts.GroupBy(Function(p) CType(p.IsPointOnLineOfInterest, Object))
                                                         Case ENUM_GROUP_CADPOINTS.CAD_POLYLINE_INDEX
                                                             ' One group per polyline index. Points from the same
                                                             ' polyline share a color.
                                                             wgrouped = cadpts.GroupBy(Function(p) CType(p.CadPolyLineIndex, Object))
                                                         Case ENUM_GROUP_CADPOINTS.CAD_HANDLE_SEQUENCE
                                                             ' When CADHandle is Nothing, the ?. operator yields
                                                             ' Nothing, so all points without a handle fall into
                                                             ' one shared group with a Nothing key.
                                                             wgrouped = cadpts.GroupBy(Function(p) CType(p.CADHandle?.CadSequence, Object))
                                                         Case ENUM_GROUP_CADPOINTS.CAD_HANDLE_PARTINSTANCE
                                                             ' As with the sequence key, points without a handle
                                                             ' are grouped together under a Nothing key.
                                                             wgrouped = cadpts.GroupBy(Function(p) CType(p.CADHandle?.PartInstanceId, Object))
                                                         Case Else
                                                             ' No grouping: the Else branch below draws every
                                                             ' point without a chosen color.
                                                             wgrouped = Nothing
                                                     End Select

                                                     ' Only a matched grouping mode takes the colored
                                                     ' path.
                                                     If Not wgrouped Is Nothing Then

                                                         ' Alle Gruppen durchlaufen
                                                         Dim groupList = wgrouped.ToList()
                                                         ' LINQ GroupBy keeps groups in the order their first
                                                         ' member appears, so the colors follow the order of
                                                         ' the points in cadpts.
                                                         For i As Integer = 0 To groupList.Count - 1
                                                             ' Colors repeat after ten groups. For example, with
                                                             ' 12 groups, group 10 gets palette(0) (yellow) and
                                                             ' group 11 gets palette(1) (cyan), the same as
                                                             ' groups 0 and 1.
                                                             Dim wcolor = palette(i Mod palette.Length)

                                                             For Each wcadpt In groupList(i)
                                                                 ' Every point in a group is drawn with that group's
                                                                 ' color.
                                                                 ClsNetDXFDrawing.DrawVectorPointAsArrow(wcadpt.VP, doc, wcolor)
                                                             Next

                                                         Next


                                                     Else

                                                         ' Each point is still drawn in the ungrouped case,
                                                         ' just without a color choice.
                                                         For Each wcadpt In cadpts

                                                             ' Nothing is passed as the color. How that is
                                                             ' rendered is decided inside ClsNetDXFDrawing.
                                                             ClsNetDXFDrawing.DrawVectorPointAsArrow(wcadpt.VP, doc, Nothing)

                                                         Next

                                                     End If

                                                     ' Speicherpfad
                                                     Dim wDXFfilePath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), $"{wName}.dxf")

                                                     ' DXF schreiben
                                                     doc.Save(wDXFfilePath)

                                                     ' Logged after Save has returned, so the file has
                                                     ' already been written.
                                                     Trace.WriteLine($"DXF wird gespeichert in: {wDXFfilePath}")


                                                     ' Explorer öffnen, Datei markieren
                                                     If File.Exists(wDXFfilePath) Then

                                                         ' Same quoted /select call as the DWG export. It
                                                         ' runs only if the file exists.
                                                         System.Diagnostics.Process.Start("explorer.exe", $"/select,""{wDXFfilePath}""")

                                                     End If

                                                 Catch ex As Exception

                                                     ' Errors from grouping, drawing or saving all end up
                                                     ' in this warning box.
                                                     MessageBox.Show(ex.Message, NameOfThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)

                                                 Finally

                                                     ' The cursor is restored whether the export
                                                     ' succeeded, failed or exited early.
                                                     SwitchCursor(Cursors.Arrow)
                                                 End Try
                                             End Sub,
                                             Function(parameter) As Boolean

                                                 ' Same enabling rule as the other selected-point
                                                 ' exports.
                                                 Return CanWriteCadPoints(parameter)

                                             End Function)
                End If
                Return _Command_WriteSelectedCadPointsToDXF
            End Get
        End Property


        ''' <summary>
        ''' Cached instance behind Command_WriteCadPoints.
        ''' </summary>
        Private _Command_WriteCadPoints As RelayCommand.RelayCommand

        ''' <summary>
        ''' Runs Command_WriteCadPointsToPCDRef, takes no parameter, and is always enabled.
        ''' </summary>
        Public ReadOnly Property Command_WriteCadPoints() As RelayCommand.RelayCommand
            Get

                If _Command_WriteCadPoints Is Nothing Then
                    _Command_WriteCadPoints = New RelayCommand.RelayCommand(
                                             Sub()
                                                 ' No cursor switching or exception handling happens
                                                 ' here; any of that is left to the called method.
                                                 Command_WriteCadPointsToPCDRef()

                                             End Sub,
                                             Function() As Boolean
                                                 Return True
                                             End Function)
                End If
                Return _Command_WriteCadPoints
            End Get
        End Property


        ''' <summary>
        ''' Cached instance behind Command_WriteAllCadPoints.
        ''' </summary>
        Private _Command_WriteAllCadPoints As RelayCommand.RelayCommand

        ''' <summary>
        ''' Runs Command_WriteAllCadPointsToPCD and is always enabled, unlike the selected-point
        ''' commands that depend on CanWriteCadPoints.
        ''' </summary>
        Public ReadOnly Property Command_WriteAllCadPoints() As RelayCommand.RelayCommand
            Get

                If _Command_WriteAllCadPoints Is Nothing Then
                    _Command_WriteAllCadPoints = New RelayCommand.RelayCommand(
                                             Sub()
                                                 Command_WriteAllCadPointsToPCD()

                                             End Sub,
                                             Function() As Boolean
                                                 Return True
                                             End Function)
                End If
                Return _Command_WriteAllCadPoints
            End Get
        End Property

        ''' <summary>
        ''' Cached instance behind writing the selected points into the PCDLRN program.
        ''' </summary>
        Private _Command_WriteSelectedCadPoints As RelayCommand.RelayCommand

        ''' <summary>
        ''' write selected cadpoints to pcd as single points
        ''' </summary>
        Public ReadOnly Property Command_WriteSelectedCadPoints() As RelayCommand.RelayCommand
            Get

                If _Command_WriteSelectedCadPoints Is Nothing Then
                    _Command_WriteSelectedCadPoints = New RelayCommand.RelayCommand(
                                             Sub(parameter)
                                                 ' Caption of the warning box for this command.
                                                 Dim NameOfThisMethod = String.Format("{0} - {1}", ConstClassName, NameOf(Command_WriteSelectedCadPoints))
                                                 Try

                                                     ' Reset in Finally even when nothing is written.
                                                     SwitchCursor(Cursors.Wait)

                                                     '--ALLE innerhalb der View selektierten Punkte auflisten
                                                     Dim cadpts As IList(Of ClsWrapperCadPointOnSurface) = ResolveCadPoints(parameter)

                                                     ' Stops before any group is created, so an empty
                                                     ' selection leaves the PCDLRN program unchanged.
                                                     If cadpts.Count = 0 Then
                                                         Exit Sub
                                                     End If

                                                     '--- die Punkte als Vektorpunkte in die Pcd schreiben 
                                                     '--- gruppiert in einer Gruppe welche anhand der Viewbezeichnung eindeutig idenifiziert wird

                                                     AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready()
                                                     ' The preceding call makes sure
                                                     ' WGroupCadPolyLinesOnSurface exists before its
                                                     ' start UID is opened here.
                                                     WGroupCadPolyLinesOnSurface.StartGroupUid.OpenGroup()


                                                     ' The cursor is placed above the outer group's end
                                                     ' command, so the new commands go inside that group,
                                                     ' just before its end.
                                                     Dim wcommand As PCDLRN.Command = WGroupCadPolyLinesOnSurface.EndGroupUid.FindCommandAndPositionCursorAboveIt
                                                     Dim wcommandwrapper = New ClsCommandWrapper(wcommand)
                                                     ' The UID wrapper built from that command is used
                                                     ' below to create the inner group and later to close
                                                     ' it.
                                                     Dim wuidstartgroup = New ClsUID(wcommand)
                                                     ' The group name includes the view name, which marks
                                                     ' which view the written points came from.
                                                     Dim wGroupName As String = $"SelectedItems_{NameOf(LCV_AllCADPoints)}_{PCDFeatureView.Name}"

                                                     'Open new group, start point at current cursor position
                                                     wcommand = wuidstartgroup.CreateAndWriteGroupToPCD(wcommand, wGroupName)

                                                     ' Each point is written as a vector point tagged
                                                     ' with its ID, in list order.
                                                     For Each wcadpt In cadpts
                                                         wcadpt.VP.SchreibeVektorpunkt(wcommand, wcadpt.ID)
                                                     Next

                                                     'close group
                                                     wcommand = wuidstartgroup.Group.CloseGroupAndPositionCursonBehindEndGroupCommand
                                                     ' Closes the outer group that was opened above and
                                                     ' moves the cursor behind its end command.
                                                     WGroupCadPolyLinesOnSurface.CloseGroupAndPositionCursonBehindEndGroupCommand()


                                                 Catch ex As Exception
                                                     ' A failure partway through can leave the groups
                                                     ' open, because the two close calls are skipped when
                                                     ' an exception is thrown.
                                                     MessageBox.Show(ex.Message, NameOfThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                 Finally
                                                     SwitchCursor(Cursors.Arrow)
                                                 End Try
                                             End Sub,
                                             Function(parameter) As Boolean


                                                 ' Enabled by the same CanWriteCadPoints check as the
                                                 ' file exports.
                                                 Return CanWriteCadPoints(parameter)

                                             End Function)
                End If
                Return _Command_WriteSelectedCadPoints
            End Get
        End Property

        ''' <summary>
        ''' Cached instance behind writing the selected points as move commands.
        ''' </summary>
        Private _Command_WriteSelectedCadPointsAsMoves As RelayCommand.RelayCommand

        ''' <summary>
        ''' write selected cadpoints to pcd as group of moves
        ''' </summary>
        Public ReadOnly Property Command_WriteSelectedCadPointsAsMoves() As RelayCommand.RelayCommand
            Get

                If _Command_WriteSelectedCadPointsAsMoves Is Nothing Then
                    _Command_WriteSelectedCadPointsAsMoves = New RelayCommand.RelayCommand(
                                             Sub(parameter)
                                                 ' Caption of the warning box for this command.
                                                 Dim NameOfThisMethod = String.Format("{0} - {1}", ConstClassName, NameOf(Command_WriteSelectedCadPointsAsMoves))
                                                 Try

                                                     SwitchCursor(Cursors.Wait)

                                                     '--ALLE innerhalb der View selektierten Punkte auflisten
                                                     Dim cadpts As IList(Of ClsWrapperCadPointOnSurface) = ResolveCadPoints(parameter)

                                                     ' Stops before any PCDLRN commands are created.
                                                     If cadpts.Count = 0 Then
                                                         Exit Sub
                                                     End If

                                                     '--- die Punkte als Vektorpunkte in die Pcd schreiben 
                                                     '--- gruppiert in einer Gruppe welche anhand der Viewbezeichnung eindeutig idenifiziert wird

                                                     AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready()
                                                     ' Same order as the vector-point command: first make
                                                     ' sure the outer group exists, then open it.
                                                     WGroupCadPolyLinesOnSurface.StartGroupUid.OpenGroup()


                                                     Dim wcommand As PCDLRN.Command = WGroupCadPolyLinesOnSurface.EndGroupUid.FindCommandAndPositionCursorAboveIt
                                                     ' The prehit is read once from the command at the
                                                     ' cursor position and then reused for every move
                                                     ' point written below.
                                                     Dim wprehit As Double = (New ClsCommandWrapper(wcommand)).GetCurrentPrehit
                                                     Dim wuidstartgroup = New ClsUID(wcommand)
                                                     ' The Moves_ prefix gives this group a different
                                                     ' name from the vector-point group built from the
                                                     ' same selection.
                                                     Dim wGroupName As String = $"Moves_SelectedItems_{NameOf(LCV_AllCADPoints)}_{PCDFeatureView.Name}"

                                                     'Open new group, start point at current cursor position
                                                     wcommand = wuidstartgroup.CreateAndWriteGroupToPCD(wcommand, wGroupName)


                                                     For Each wcadpt In cadpts
                                                         ' Each point is written as a move with the shared
                                                         ' prehit. Unlike the vector-point command, no point
                                                         ' ID is passed.
                                                         wcadpt.VP.SchreibeVektorpunktAsMovePoint(wcommand, wprehit)
                                                     Next

                                                     'close group
                                                     wcommand = wuidstartgroup.Group.CloseGroupAndPositionCursonBehindEndGroupCommand
                                                     ' Moves the cursor behind the outer group's end
                                                     ' command.
                                                     WGroupCadPolyLinesOnSurface.CloseGroupAndPositionCursonBehindEndGroupCommand()


                                                 Catch ex As Exception
                                                     ' The error is shown and not rethrown.
                                                     MessageBox.Show(ex.Message, NameOfThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                 Finally
                                                     ' The arrow cursor comes back on every exit path.
                                                     SwitchCursor(Cursors.Arrow)
                                                 End Try
                                             End Sub,
                                             Function(parameter) As Boolean

                                                 ' The enabled state follows CanWriteCadPoints for
                                                 ' the bound parameter.
                                                 Return CanWriteCadPoints(parameter)
                                             End Function)
                End If
                Return _Command_WriteSelectedCadPointsAsMoves
            End Get
        End Property

#End Region


    End Class


End Namespace
