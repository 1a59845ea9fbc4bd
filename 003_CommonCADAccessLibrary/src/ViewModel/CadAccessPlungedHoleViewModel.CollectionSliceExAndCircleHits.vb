' Three command handlers of the plunged-hole view model that work on the CAD model of the current
' part program. Two of them cut the CAD with a plane given by the feature position and its section
' cut vector, using the parameters from the current OperationCADCollectionSliceExView, and show
' the resulting polylines through CadPolyLinesOnSurfaceListCollectionView. The third builds four
' points on a circle around the feature, projects them onto the CAD, writes the found points into
' the part program as vector points, and can remove them again. All three read PCDFeatureView, and
' the circle pattern uses Me.Cad, which the two slice commands assign from the part program. Every
' failure is reported in a message box instead of being passed to the caller.
Option Explicit On
Option Strict On

Imports System
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports CommunityToolkit.Diagnostics
Imports Common.PCDWrapper
Imports Common.Math.WAI
Imports Point = Common.Math.WAI.Point

Namespace ViewModel
Partial Public Class CadAccessPlungedHoleViewModel
	Implements INotifyPropertyChanged

	''' <summary>
	''' CadCollectionSliceEx
	''' </summary>
	Private Sub Command_ExecuteCADCollectionSliceEx()
				' Caption for the error box; NameOf keeps the caption in step if the command is
				' renamed.
				Dim lc As String = String.Format("{0} - {1}", "CadAccessViewModel", NameOf(Command_CADCollectionSliceEx))
				Try
					' A missing feature view throws here and ends up in the Catch block below,
					' which shows the message.
					Guard.IsNotNull(PCDFeatureView, "PCDFeatureView")
					Dim myPartProgramm As PCDLRN.PartProgram = GetPartProgramm()
					' Without a part program the command ends silently; the Finally block still
					' restores the arrow cursor.
					If (myPartProgramm Is Nothing) Then
						Return
					End If
					' The CAD model is fetched fresh from the part program on each run, through
					' the IPartProgram interface.
					Me.Cad = CType(CType(myPartProgramm, PCDLRN.IPartProgram).CadModel, PCDLRN.CadModel)
					CType(Me.Cad, PCDLRN.ICadModel).GetEmptyCadHandle()
					' Earlier results are cleared first, so a failed slice does not leave the
					' previous result on screen.
					Me.CadHandleView = Nothing
					Dim sectionCutVector As Vektor3 = PCDFeatureView.GetSectionCutVector()

					Me.CadPolyLinesOnSurfaceView = Nothing

					' TryCast gives Nothing when the current view is of another type; the next
					' line then throws, and the Catch block reports it.
					Dim myOperationCADCollectionSliceExView = TryCast(CurrentView, OperationCADCollectionSliceExView)
					Dim myCADType As String = myOperationCADCollectionSliceExView.SelectedCADType.ToString

					' Coordinates are shown with three decimals and the cut vector with six, each
					' right-aligned to 12 characters, so X = 12.5 appears as "      12.500".
					Dim myMessage As String =
						"CadType   = " & String.Format("{0}{1}{1}", myCADType, vbNewLine) &
						"X = " & String.Format("{0:F3}", PCDFeatureView.X).PadLeft(12) & vbNewLine &
						"Y = " & String.Format("{0:F3}", PCDFeatureView.Y).PadLeft(12) & vbNewLine &
						"Z = " & String.Format("{0:F3}", PCDFeatureView.Z).PadLeft(12) & vbNewLine & vbNewLine &
						"I = " & String.Format("{0:F6}", sectionCutVector.I).PadLeft(12) & vbNewLine &
						"J = " & String.Format("{0:F6}", sectionCutVector.J).PadLeft(12) & vbNewLine &
						"K = " & String.Format("{0:F6}", sectionCutVector.K).PadLeft(12) & vbNewLine & vbNewLine &
						"Tolerance = " & String.Format("{0:F3}", myOperationCADCollectionSliceExView.CadSliceExTolerance) & vbNewLine &
						"ProjectPoints = " & String.Format("{0}", myOperationCADCollectionSliceExView.ProjectPoints.ToString) & vbNewLine &
						"SortPolylines = " & String.Format("{0}", myOperationCADCollectionSliceExView.SortPolylines.ToString) & vbNewLine &
						"CutoffDistance = " & String.Format("{0:F2}", myOperationCADCollectionSliceExView.CutoffDistance) & vbNewLine &
						"TessellationFactor = " & String.Format("{0:F3}", myOperationCADCollectionSliceExView.TessellationFactor)

					Dim Result = MessageBox.Show(myMessage, "Current Parameter", MessageBoxButton.OKCancel, MessageBoxImage.Warning)
					' Cancel ends the command before any CAD call and before the wait cursor is
					' set.
					If (Result = MessageBoxResult.Cancel) Then
						Return
					End If
					Me.SwitchCursor(Cursors.Wait)
					Dim myCadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface

					Dim myCadDictionary As New Dictionary(Of PCDLRN.ENUM_CAD_COLLECTIONS, PCDLRN.CadPolyLinesOnSurface)

					' This first slice covers only the selected collection type, so the user can
					' stop early; the loop below overwrites its result.
					myCadPolyLinesOnSurface = CType(Me.Cad, PCDLRN.ICadModel).CadCollectionSliceEx(myOperationCADCollectionSliceExView.SelectedCADType,
							PCDFeatureView.X, PCDFeatureView.Y, PCDFeatureView.Z, sectionCutVector.I, sectionCutVector.J, sectionCutVector.K,
							myOperationCADCollectionSliceExView.CadSliceExTolerance,
							myOperationCADCollectionSliceExView.ProjectPoints,
							myOperationCADCollectionSliceExView.SortPolylines,
							myOperationCADCollectionSliceExView.CutoffDistance,
							myOperationCADCollectionSliceExView.TessellationFactor)
					If (myCadPolyLinesOnSurface Is Nothing) Then

						' The arrow cursor is restored while the dialog is open, and the wait
						' cursor again only when the user chooses to go on.
						Me.SwitchCursor(Cursors.Arrow)
						Dim myResult = MessageBox.Show(String.Format("No CadPolyLinesOnSurface were found for {0}{0}", Environment.NewLine) &
							"CadType   = " & String.Format("{0}{1}{1}", myCADType, Environment.NewLine) &
							"Do you want to continue the search on other CadTypes", "No CadPolyLinesOnSurface found",
							MessageBoxButton.YesNo, MessageBoxImage.Error)
						If (myResult = MessageBoxResult.No) Then
							Return
						End If
						Me.SwitchCursor(Cursors.Wait)
					End If
					' Every value of ENUM_CAD_COLLECTIONS is sliced with the same plane and
					' parameters, the selected type included; only non-null results go into the
					' dictionary, keyed by collection.
					For Each loopCADCollection As PCDLRN.ENUM_CAD_COLLECTIONS In System.Enum.GetValues(GetType(PCDLRN.ENUM_CAD_COLLECTIONS))

						myCadPolyLinesOnSurface = CType(Me.Cad, PCDLRN.ICadModel).CadCollectionSliceEx(loopCADCollection,
							PCDFeatureView.X, PCDFeatureView.Y, PCDFeatureView.Z, sectionCutVector.I, sectionCutVector.J, sectionCutVector.K,
							myOperationCADCollectionSliceExView.CadSliceExTolerance,
							myOperationCADCollectionSliceExView.ProjectPoints,
							myOperationCADCollectionSliceExView.SortPolylines,
							myOperationCADCollectionSliceExView.CutoffDistance,
							myOperationCADCollectionSliceExView.TessellationFactor)
						If (myCadPolyLinesOnSurface IsNot Nothing) Then
							myCadDictionary.Add(loopCADCollection, myCadPolyLinesOnSurface)
						End If
					Next

					' A found result must be unique: with two or more collections returning
					' polylines, the Guard throws, the Catch block shows the message, and no list
					' view is set.
					If (myCadDictionary.Count > 0) Then
						Dim myDictEntry = myCadDictionary.FirstOrDefault
						Guard.IsNotNull(myDictEntry, "DictEntry")
						Guard.IsEqualTo(myCadDictionary.Count, 1, "MyCadPolyLinesOnSurfaceyCadDictionary.Count")
						' Records which collection produced the polylines, for use elsewhere in
						' the view model.
						Me.FirstCADCollection = myDictEntry.Key
						myCadPolyLinesOnSurface = myDictEntry.Value
						' The wrapper is enumerated into an ObservableCollection; its WPF default
						' view is a ListCollectionView, so the TryCast yields that view for
						' binding.
						Dim myCadPolyLinesOnSurfaceWR = New ClsWrapperCADPolyLinesOnSurface(myCadPolyLinesOnSurface)
						Dim myCadPolyLinesOnSurfaceOC = New ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)(myCadPolyLinesOnSurfaceWR)
						Me.CadPolyLinesOnSurfaceListCollectionView = TryCast(
							CollectionViewSource.GetDefaultView(myCadPolyLinesOnSurfaceOC), ListCollectionView)
						' Leaving here still runs the Finally block, which resets the cursor.
						Return
					Else
						' With an empty dictionary the wrapper is built from whatever the last
						' loop iteration left in the variable.
						Dim myAlternativeResultCadPolyLinesOnSurface = New ClsWrapperCADPolyLinesOnSurface(myCadPolyLinesOnSurface)
						Dim myAlternativeResultCADPolyLinesOnSurfaceOC = New ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)(myAlternativeResultCadPolyLinesOnSurface)
						Me.CadPolyLinesOnSurfaceListCollectionView = TryCast(
							CollectionViewSource.GetDefaultView(myAlternativeResultCADPolyLinesOnSurfaceOC), ListCollectionView)
						Me.SwitchCursor(Cursors.Arrow)
						Return

					End If
				Catch ex As Exception
					Me.SwitchCursor(Cursors.Arrow)
					MessageBox.Show(ex.Message, lc, MessageBoxButton.OK, MessageBoxImage.Exclamation)
				Finally
					' Runs on every exit, including the early returns and the error path, so the
					' wait cursor never stays on.
					Me.SwitchCursor(Cursors.Arrow)
				End Try
	End Sub

	''' <summary>
	''' CadCollectionsliceEx
	''' </summary>
	Private Sub Command_ExecuteCADModelFilename()
					' Same caption pattern as the slice command, here built from the
					' CADModelFilename command name.
					Dim lc As String = String.Format("{0} - {1}", "CadAccessViewModel", NameOf(Command_CADModelFilename))
					Try
						' Thrown into the Catch block below, which shows the text in a message
						' box.
						If (Me.PCDFeatureView Is Nothing) Then
							Throw New Exception("Me.PCDFeatureView Is Nothing")
						End If

						Dim myPartProgramm As PCDLRN.PartProgram = GetPartProgramm()
						' The early returns in this method happen before the wait cursor is set,
						' so no Finally block is needed to reset it.
						If (myPartProgramm Is Nothing) Then
							Return
						End If
						Me.Cad = CType(CType(myPartProgramm, PCDLRN.IPartProgram).CadModel, PCDLRN.CadModel)
						CType(Me.Cad, PCDLRN.ICadModel).GetEmptyCadHandle()
						Me.CadHandleView = Nothing
						Dim sectionCutVector As Vektor3 = PCDFeatureView.GetSectionCutVector()

						Me.CadPolyLinesOnSurfaceView = Nothing

						Dim myOperationCADCollectionSliceExView = TryCast(CurrentView, OperationCADCollectionSliceExView)
						Dim myCADType As String = myOperationCADCollectionSliceExView.SelectedCADType.ToString

						Dim myMessage As String =
							"CadType   = " & String.Format("{0}{1}{1}", myCADType, vbNewLine) &
							"X = " & String.Format("{0:F3}", PCDFeatureView.X).PadLeft(12) & vbNewLine &
							"Y = " & String.Format("{0:F3}", PCDFeatureView.Y).PadLeft(12) & vbNewLine &
							"Z = " & String.Format("{0:F3}", PCDFeatureView.Z).PadLeft(12) & vbNewLine & vbNewLine &
							"I = " & String.Format("{0:F6}", sectionCutVector.I).PadLeft(12) & vbNewLine &
							"J = " & String.Format("{0:F6}", sectionCutVector.J).PadLeft(12) & vbNewLine &
							"K = " & String.Format("{0:F6}", sectionCutVector.K).PadLeft(12) & vbNewLine & vbNewLine &
							"Tolerance = " & String.Format("{0:F3}", myOperationCADCollectionSliceExView.CadSliceExTolerance) & vbNewLine &
							"ProjectPoints = " & String.Format("{0}", myOperationCADCollectionSliceExView.ProjectPoints.ToString) & vbNewLine &
							"SortPolylines = " & String.Format("{0}", myOperationCADCollectionSliceExView.SortPolylines.ToString) & vbNewLine &
							"CutoffDistance = " & String.Format("{0:F2}", myOperationCADCollectionSliceExView.CutoffDistance) & vbNewLine &
							"TessellationFactor = " & String.Format("{0:F3}", myOperationCADCollectionSliceExView.TessellationFactor)

						Dim Result = MessageBox.Show(myMessage, "Current Parameter", MessageBoxButton.OKCancel, MessageBoxImage.Warning)
						If (Result = MessageBoxResult.Cancel) Then
							Return
						End If
						Me.SwitchCursor(Cursors.Wait)
						Dim ccfsr As String = CType(Me.Cad, PCDLRN.ICadModel).CADModelFilename()
						Dim myCadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface
						' Only the selected collection type is sliced here; there is no search
						' over other collection types.
						myCadPolyLinesOnSurface = CType(Me.Cad, PCDLRN.ICadModel).CadCollectionSliceEx(myOperationCADCollectionSliceExView.SelectedCADType,
							PCDFeatureView.X, PCDFeatureView.Y, PCDFeatureView.Z, sectionCutVector.I, sectionCutVector.J, sectionCutVector.K,
							myOperationCADCollectionSliceExView.CadSliceExTolerance,
							myOperationCADCollectionSliceExView.ProjectPoints,
							myOperationCADCollectionSliceExView.SortPolylines,
							myOperationCADCollectionSliceExView.CutoffDistance,
							myOperationCADCollectionSliceExView.TessellationFactor)

						' An empty result is turned into an exception so that the user sees it
						' through the Catch block.
						If (myCadPolyLinesOnSurface Is Nothing) Then
							Throw New ArgumentNullException("MyCadPolyLinesOnSurface")
						End If
						Dim myCadPolyLinesOnSurfaceWR = New ClsWrapperCadPolyLinesOnSurface(myCadPolyLinesOnSurface)
						Dim myCadPolyLinesOnSurfaceOC = New ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)(myCadPolyLinesOnSurfaceWR)
						Me.CadPolyLinesOnSurfaceListCollectionView = TryCast(
							CollectionViewSource.GetDefaultView(myCadPolyLinesOnSurfaceOC), ListCollectionView)
						' The arrow cursor is restored on success here and on failure in the Catch
						' block.
						Me.SwitchCursor(Cursors.Arrow)
						' The new view gets the raw CAD result plus the CAD settings and the
						' feature's command.
						Me.CadPolyLinesOnSurfaceView = New CadPolyLinesOnSurfaceView(myCadPolyLinesOnSurface, Me.CADSettingsView, PCDFeatureView.Cmd)
					Catch ex As Exception
						Me.SwitchCursor(Cursors.Arrow)
						MessageBox.Show(ex.Message, lc, MessageBoxButton.OK, MessageBoxImage.Exclamation)
					End Try
	End Sub

	''' <summary>
	''' Create a circly pattern within the PP
	''' </summary>
	Private Sub Command_ExecuteCircleHitPattern()
				Try
					If (Me.PCDFeatureView Is Nothing) Then
						Throw New Exception("Me.PCDFeatureView Is Nothing")
					End If

					' The master-to-round plane distance is 3 + 1 = 4 model units.
					Dim myOffset As Double = 1
					Dim myMasterPlaneOffsetCad As Double = 3 + myOffset

					' Circle radius is half the feature diameter, so D = 10 gives a radius of 5.
					Dim myRoundRadius As Double = CDbl(Me.PCDFeatureView.D) / 2
					Dim myPlaneOffset As Double = myMasterPlaneOffsetCad

					Dim myPoint As New Point(Me.PCDFeatureView.X, Me.PCDFeatureView.Y, Me.PCDFeatureView.Z)
					' The feature vector (I, J, K) is the direction of the search lines and picks
					' the working plane; the second vector (I2, J2, K2) is the plane normal.
					Dim myPointVector As New Vektor3(Me.PCDFeatureView.I, Me.PCDFeatureView.J, Me.PCDFeatureView.K)
					Dim myPlaneNormal As New Vektor3(Me.PCDFeatureView.I2, Me.PCDFeatureView.J2, Me.PCDFeatureView.K2)
					Dim myMasterPlane As New Plane(myPoint, myPlaneNormal)
					' The round plane is parallel to the master plane, shifted 4 along its normal:
					' feature point (0,0,0) with normal (0,0,1) gives a plane through (0,0,4).
					Dim myRoundPlane As New Plane(myPoint + (myMasterPlaneOffsetCad * myPlaneNormal), myPlaneNormal)

					Dim myNewVectorPointList As New List(Of VectorPoint)
					Dim mySurfacePointList As New List(Of VectorPoint)
					Dim myHitPointList As New List(Of VectorPoint)
					Dim myNewPointAlignmentList As New List(Of Point)
					Dim myNewPointList As New List(Of Point)
					' The working plane type comes from the axis chosen for the feature vector; it
					' decides which local coordinate stays zero below.
					Dim myPlaneDirection As PCDLRN.ENUM_PLANE_TYPE = CType(Structures.Vektor3.GetPCDLevelAxisForVW(myPointVector), PCDLRN.ENUM_PLANE_TYPE)
					Dim myDmisMatrix As PCDLRN.DmisMatrix
					' The DMIS matrix COM object is built from the feature vector, the feature
					' point and the plane type; it maps the local circle points into CAD
					' coordinates.
					myDmisMatrix = CType(CreateObject("PCDLRN.DmisMatrix"), PCDLRN.DmisMatrix)
					myDmisMatrix.SetMatrix(Structures.Vektor3.CreatePointData(myPointVector), Structures.Point3.CreatePointData(myPoint), myPlaneDirection)
					Dim myPointCount As Integer = 4
					Dim myNewPoint As Point
					' Four points, indexed 4 down to 1, give angles 360 / 4 * (Index - 1) = 270,
					' 180, 90 and 0 degrees.
					For Index As Integer = myPointCount To 1 Step -1
						myNewPoint = New Point
						Dim myAngle As Double = 360 / myPointCount * (Index - 1)
						' The circle lies in the plane across the chosen axis: for ZPLUS, angle 90
						' and radius 5 give about (0, 5, 0). A plane type not listed leaves the
						' point at its default coordinates.
						Select Case myPlaneDirection
							Case PCDLRN.ENUM_PLANE_TYPE.XPLUS,
								PCDLRN.ENUM_PLANE_TYPE.XMINUS
								myNewPoint.XYZ(0, System.Math.Cos(myAngle * System.Math.PI / 180) * myRoundRadius, System.Math.Sin(myAngle * System.Math.PI / 180) * myRoundRadius)
							Case PCDLRN.ENUM_PLANE_TYPE.YPLUS,
								PCDLRN.ENUM_PLANE_TYPE.YMINUS
								myNewPoint.XYZ(System.Math.Cos(myAngle * System.Math.PI / 180) * myRoundRadius, 0, System.Math.Sin(myAngle * System.Math.PI / 180) * myRoundRadius)
							Case PCDLRN.ENUM_PLANE_TYPE.ZPLUS,
								PCDLRN.ENUM_PLANE_TYPE.ZMINUS
								myNewPoint.XYZ(System.Math.Cos(myAngle * System.Math.PI / 180) * myRoundRadius, System.Math.Sin(myAngle * System.Math.PI / 180) * myRoundRadius, 0)
						End Select
						Dim myProjectionResult As PCDLRN.ENUM_CAD_RESULT
						Dim myBoundaryHitPoint As Point = New Point

						' When the plane offset is below the radius, the point is pulled inward by
						' (r - offset) / r: r = 5 and offset 4 give 0.2, so (5,0,0) becomes
						' (1,0,0); otherwise it stays on the full circle.
						If (myPlaneOffset < myRoundRadius) Then
							Dim Factor = (myRoundRadius - myPlaneOffset) / myRoundRadius
							myBoundaryHitPoint = (myRoundRadius - myPlaneOffset) / myRoundRadius * myNewPoint
						Else
							myBoundaryHitPoint = myNewPoint
						End If
						myBoundaryHitPoint = Structures.Point3.ToPCDCADCoordinates(myBoundaryHitPoint, myDmisMatrix, myPlaneDirection)
						' A line along the feature vector through the shifted point is cut with
						' the round plane; the result is kept per point in the alignment list.
						Dim myLine1 As New Line(myBoundaryHitPoint, myPointVector)
						Dim myBoundaryPoint = New Point
						myBoundaryPoint = Structures.Point3.IntersectLinePlane(myLine1, myRoundPlane)
						myNewPointAlignmentList.Add(myBoundaryPoint)

						Dim myBoundaryHitPoint2 = New Point
						' The unscaled circle point goes along the feature vector onto the master
						' plane, which gives the start point for the boundary search.
						myBoundaryHitPoint2 = Structures.Point3.ToPCDCADCoordinates(myNewPoint, myDmisMatrix, myPlaneDirection)
						Dim myLine2 As New Line(myBoundaryHitPoint2, myPointVector)
						Dim mySurfaceBoundaryPoint = New Point
						mySurfaceBoundaryPoint = Structures.Point3.IntersectLinePlane(myLine2, myMasterPlane)

						' A new empty CAD handle is taken for each circle point and shared by its
						' three projections.
						Dim myCadHandle As PCDLRN.CadHandle = CType(Me.Cad, PCDLRN.ICadModel).GetEmptyCadHandle()

						'check if boundary hit                    
						Dim myBoundaryHitVectorPoint As New VectorPoint
						' The first projection uses surface boundary option 1; the projected point
						' and normal are passed back through the VectorPoint's point and vector
						' components.
						myProjectionResult = CType(Me.Cad, PCDLRN.ICadModel).CADProjectPoint(mySurfaceBoundaryPoint.X, mySurfaceBoundaryPoint.Y, mySurfaceBoundaryPoint.Z,
							CType(7, PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS),
							CType(1, PCDLRN.ENUM_CAD_VECTOR_OPTION),
							CType(1, PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION),
							myBoundaryHitVectorPoint.Point.X, myBoundaryHitVectorPoint.Point.Y, myBoundaryHitVectorPoint.Point.Z,
							myBoundaryHitVectorPoint.Vector.I, myBoundaryHitVectorPoint.Vector.J, myBoundaryHitVectorPoint.Vector.K, myCadHandle)
						' Only result value 2 is accepted; any other result throws and ends the
						' whole pattern before anything is written to the part program, because
						' writing happens only after the loop.
						If (myProjectionResult = CType(2, PCDLRN.ENUM_CAD_RESULT)) Then
							myNewVectorPointList.Add(myBoundaryHitVectorPoint)
						Else
							Throw New Exception("Could find Boundary Hit for: " & myPointCount)
						End If

						Dim myDirectionPoint As New Point
						' The difference from the feature point to the boundary hit, plus 3 times
						' its unit vector, puts the search point 3 units beyond the boundary:
						' feature (0,0,0) and hit (5,0,0) give (8,0,0).
						myDirectionPoint = Structures.Point3.Subtract(myBoundaryHitVectorPoint.Point, myPoint)
						Dim myDirectionVector As New Vektor3
						myDirectionVector = Structures.Vektor3.Normalize(myDirectionPoint)
						Dim mySurfaceSearchPoint As New Point
						mySurfaceSearchPoint = myPoint + (myDirectionPoint + 3 * myDirectionVector)

						'check if surface                      
						Dim mySurfaceVectorPoint As New VectorPoint
						' The second projection uses boundary option 0 and looks for the surface
						' point next to the boundary.
						myProjectionResult = CType(Me.Cad, PCDLRN.ICadModel).CADProjectPoint(mySurfaceSearchPoint.X, mySurfaceSearchPoint.Y, mySurfaceSearchPoint.Z,
							CType(7, PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS),
							CType(1, PCDLRN.ENUM_CAD_VECTOR_OPTION),
							CType(0, PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION),
							mySurfaceVectorPoint.Point.X, mySurfaceVectorPoint.Point.Y, mySurfaceVectorPoint.Point.Z,
							mySurfaceVectorPoint.Vector.I, mySurfaceVectorPoint.Vector.J, mySurfaceVectorPoint.Vector.K, myCadHandle)
						If (myProjectionResult = CType(2, PCDLRN.ENUM_CAD_RESULT)) Then
							mySurfacePointList.Add(mySurfaceVectorPoint)
						Else
							Throw New Exception("Could find Surface Point for: " & myPointCount)
						End If

						MessageBox.Show("Not yet implemented: T")
						'New Version
						'Try to find near hit point
						Dim myNewHitPoint As New Point
						Dim myHitOffset As Double = 5
						' The hit search point lies 5 units against the feature vector from the
						' boundary hit: boundary (5,0,0) with vector (0,0,1) gives (5,0,-5).
						myNewHitPoint = myBoundaryHitVectorPoint.Point + (-myHitOffset * New Point(myPointVector.I, myPointVector.J, myPointVector.K))

						Dim myHitPointVectorPoint As New VectorPoint
						myProjectionResult = CType(Me.Cad, PCDLRN.ICadModel).CADProjectPoint(myNewHitPoint.X, myNewHitPoint.Y, myNewHitPoint.Z,
							CType(7, PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS),
							CType(1, PCDLRN.ENUM_CAD_VECTOR_OPTION),
							CType(0, PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION),
							myHitPointVectorPoint.Point.X, myHitPointVectorPoint.Point.Y, myHitPointVectorPoint.Point.Z,
							myHitPointVectorPoint.Vector.I, myHitPointVectorPoint.Vector.J, myHitPointVectorPoint.Vector.K, myCadHandle)
						' Same acceptance rule as the other projections: any result other than 2
						' ends the whole pattern.
						If (myProjectionResult = CType(2, PCDLRN.ENUM_CAD_RESULT)) Then
							myHitPointList.Add(myHitPointVectorPoint)
						Else
							Throw New Exception("Could find Hit Point for: " & myPointCount)
						End If
						Dim myZAxis As New Vektor3
						myZAxis = Structures.Vektor3.Cross(myHitPointVectorPoint.Vector, mySurfaceVectorPoint.Vector)
					Next

					' The part program is checked only after all projections have succeeded, so a
					' missing part program leaves no half-written pattern.
					If (Me.PP Is Nothing) Then
						Throw New Exception("VM_PCDLRN.PP Is Nothing")
					End If
					Dim myCommands As PCDLRN.Commands = Me.PP.Commands
					' Each inserted point is placed after the one written before it, starting
					' from the command that was current before writing started.
					Dim myCurrentCommand As PCDLRN.Command = myCommands.CurrentCommand
					Dim myUIDList As New List(Of ClsUID)
					' The surface and hit lists have the same length, since each loop pass adds
					' one entry to each or throws; a full run gives four pairs.
					For Index As Integer = 0 To myHitPointList.Count - 1
						Dim mySurfacePoint As VectorPoint = mySurfacePointList(Index)
						' Coordinates are passed as strings made by ToString, so they follow the
						' current culture's number format.
						Dim myAddVectorPoint As PCDLRN.Command = Write.AddAVectorPointtoThePP(String.Empty,
																			mySurfacePoint.Point.X.ToString,
																			mySurfacePoint.Point.Y.ToString,
																			mySurfacePoint.Point.Z.ToString,
																			mySurfacePoint.Vector.I.ToString,
																			mySurfacePoint.Vector.J.ToString,
																			mySurfacePoint.Vector.K.ToString,
																			myCurrentCommand)
						' The unique ID of each written command is kept so that the optional
						' delete step below can find it again.
						myUIDList.Add(New ClsUID(myAddVectorPoint))

						Dim myBoundaryPoint As Point = myNewPointAlignmentList(Index)
						Dim myHitPoint As VectorPoint = myHitPointList(Index)
						' The hit point is inserted right after the surface point just written, so
						' every pair appears as surface point, then hit point.
						myAddVectorPoint = Write.AddAVectorPointtoThePP(String.Empty,
																myHitPoint.Point.X.ToString,
																myHitPoint.Point.Y.ToString,
																myHitPoint.Point.Z.ToString,
																myHitPoint.Vector.I.ToString,
																myHitPoint.Vector.J.ToString,
																myHitPoint.Vector.K.ToString,
																	  myAddVectorPoint)
						myUIDList.Add(New ClsUID(myAddVectorPoint))
						' The next pair is inserted after this hit point, which keeps the pairs in
						' loop order.
						myCurrentCommand = myAddVectorPoint
					Next
					Dim myResult As MessageBoxResult = MessageBox.Show("Delete Commands?", "Delete", MessageBoxButton.YesNo, MessageBoxImage.Error)
					If (myResult = MessageBoxResult.Yes) Then
						' Commands are removed in reverse order of insertion and looked up by
						' unique ID; IDs that no longer resolve are skipped.
						For Index As Integer = myUIDList.Count - 1 To 0 Step -1
							Dim myCommand As PCDLRN.Command = myCommands.FindByUniqueID(myUIDList(Index).Hi, myUIDList(Index).Lo)
							If (myCommand IsNot Nothing) Then
								myCommand.Remove()
							End If
						Next
					End If

				Catch ex As Exception
					' Every failure in the pattern, including the projection errors above, ends
					' here; this method never changes the cursor.
					MessageBox.Show(ex.Message, "CADAccessViewModel - Command_CircleHitPattern()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
				End Try
	End Sub

End Class
End Namespace
