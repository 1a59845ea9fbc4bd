Imports PCDLRN

' The members that hand geometry to and from the measuring program (PCDLRN): point data, the
' CAD-to-part transformation of an alignment, and the commands written for a point or a line.
Namespace WAI

	Partial Public Class Point

		''' <summary>The nominal center (XYZ) of a feature command; the origin when it holds none.</summary>
		Public Sub New(ByVal Cmd As Command)
			Dim Pd As PointData = Nothing
			If Cmd.FeatureCommand.GetData(Pd, FDATA_TYPES.DATA_XYZ, FDATA_DATASET.DS_NOMINAL, FDATA_COORDSYS.PART) Then XYZ(Pd.X, Pd.Y, Pd.Z)
		End Sub

		Public Sub New(ByVal Pd As PointData)
			Me.New(Pd.X, Pd.Y, Pd.Z)
		End Sub

		Public Function ToPCDPointData() As PointData
			Return Point3.CreatePointData(Me)
		End Function

		Public Function CreatePointData() As PointData
			Return Point3.CreatePointData(Me)
		End Function

		''' <summary>This CAD point in the part coordinates of the alignment in force at Cmd.</summary>
		Public Function ToLocalCoordinates(ByVal Cmd As Command) As Point
			Return ToLocalCoordinates(CadToPartMatrix(Cmd))
		End Function

		''' <summary>This CAD point mapped forward by the CAD-to-part matrix; unchanged without a matrix.</summary>
		Public Function ToLocalCoordinates(ByVal CadToPart As DmisMatrix) As Point
			Return Point3.ToPCDCADCoordinates(Me, CadToPart, ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
		End Function

		''' <summary>Writes a move to this point behind Cmd; Cmd then is the move.</summary>
		Public Sub WriteMoveCommand(ByRef Cmd As Command)
			Dim Cmds As Commands = Cmd.Parent
			Cmds.InsertionPointAfter(Cmd)
			Cmd = Cmds.Add(OBTYPE.MOVEPT, True)
			Cmd.MoveCommand.XYZ = ToPCDPointData()
		End Sub

		''' <summary>The CAD-to-part matrix of the alignment in force at Cmd; Nothing before any alignment.</summary>
		Friend Shared Function CadToPartMatrix(ByVal Cmd As Command) As DmisMatrix
			Return Cmd.Parent.CurrentAlignment?.AlignmentCommand.CadToPartMatrix
		End Function

	End Class

	Partial Public Class VectorPoint

		Public Function ToLocalCoordinates(ByVal Cmd As Command) As VectorPoint
			Return ToLocalCoordinates(Point.CadToPartMatrix(Cmd))
		End Function

		Public Function ToLocalCoordinates(ByVal CadToPart As DmisMatrix) As VectorPoint
			Return New VectorPoint(Point.ToLocalCoordinates(CadToPart), Vector.ToLocalCoordinates(CadToPart))
		End Function

	End Class

	Partial Public Class Line

		Public Function ToLocalCoordinates(ByVal Cmd As Command) As Line
			Return New Line(Point.ToLocalCoordinates(Cmd), Vector.ToLocalCoordinates(Cmd), Length, Name)
		End Function

		''' <summary>
		''' Writes this line as a generic line feature named ID behind Cmd (nominal point, vector and
		''' length); Cmd then is the new feature, which is also returned.
		''' </summary>
		Public Function WriteGenericLine(ByRef Cmd As Command, ByVal ID As String) As Command
			Return WriteGeneric(Cmd, ID, GENERIC_LINE)
		End Function

		''' <summary>Writes the plane through this line's point, normal to its direction, as a generic plane feature.</summary>
		Public Function WriteGenericPlane(ByRef Cmd As Command, ByVal ID As String) As Command
			Return WriteGeneric(Cmd, ID, GENERIC_PLANE)
		End Function

		' The generic feature types as the readers compare them (Common.PCDWrapper.ClsEnum.ENUM_GENERIC_FEATURE_TYPES).
		Private Const GENERIC_LINE As Integer = 1
		Private Const GENERIC_PLANE As Integer = 8

		Private Function WriteGeneric(ByRef Cmd As Command, ByVal ID As String, ByVal GenericType As Integer) As Command
			Dim Cmds As Commands = Cmd.Parent
			Cmds.InsertionPointAfter(Cmd)
			Cmd = Cmds.Add(OBTYPE.GENERIC_CONSTRUCTION, True)
			Cmd.ID = ID
			Cmd.SetToggleString(GenericType, ENUM_FIELD_TYPES.GENERIC_FEATURE_TYPE, 0)
			With Cmd.FeatureCommand
				.PutData(Point.ToPCDPointData(), FDATA_TYPES.DATA_XYZ, FDATA_DATASET.DS_NOMINAL, FDATA_COORDSYS.PART)
				.PutData(Vector.ToPCDPointData(), FDATA_TYPES.DATA_IJK, FDATA_DATASET.DS_NOMINAL, FDATA_COORDSYS.PART)
				If GenericType = GENERIC_LINE Then
					.PutData(Vector.ToPCDPointData(), FDATA_TYPES.THEO_POINT, FDATA_DATASET.CommandValues, FDATA_COORDSYS.MACHINE)
					.PutData(Point3.CreatePointData(New Point(Length, 0, 0)), FDATA_TYPES.DIMENSION, FDATA_DATASET.CommandValues, FDATA_COORDSYS.MACHINE)
				End If
			End With
			Return Cmd
		End Function

	End Class

	Partial Public Module Structures

		Partial Public Class Vektor3

			Public Sub New(ByVal Pd As PointData)
				Me.New(Pd.I, Pd.J, Pd.K)
			End Sub

			''' <summary>Point data with I, J, K set to this vector.</summary>
			Public Function ToPCDPointData() As PointData
				Return CreatePointData(Me)
			End Function

			Public Function CreatePointData() As PointData
				Return CreatePointData(Me)
			End Function

			Public Shared Function CreatePointData(ByVal Vector As Vektor3) As PointData
				Dim Pd As PointData = New PointDataClass()
				Pd.IJK(Vector.I, Vector.J, Vector.K)
				Return Pd
			End Function

			''' <summary>This CAD direction in the part coordinates of the alignment in force at Cmd.</summary>
			Public Function ToLocalCoordinates(ByVal Cmd As Command) As Vektor3
				Return ToLocalCoordinates(Point.CadToPartMatrix(Cmd))
			End Function

			''' <summary>This CAD direction turned by the CAD-to-part matrix (no offset); unchanged without a matrix.</summary>
			Public Function ToLocalCoordinates(ByVal CadToPart As DmisMatrix) As Vektor3
				Dim Pd As PointData = CreatePointData(Me)
				If CadToPart IsNot Nothing Then CadToPart.TransformDataForward(Pd, ENUM_TRANSFORMATION_TYPES.TRANSFORM_POINT, ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
				Return New Vektor3(Pd)
			End Function

		End Class

		Partial Public Class Point3

			''' <summary>Point data with X, Y, Z set to the point.</summary>
			Public Shared Function CreatePointData(ByVal Point As Point) As PointData
				Dim Pd As PointData = New PointDataClass()
				Pd.XYZ(Point.X, Point.Y, Point.Z)
				Return Pd
			End Function

			Public Shared Function ConvertPointData(ByVal Pd As PointData) As Point
				Return New Point(Pd.X, Pd.Y, Pd.Z)
			End Function

			''' <summary>
			''' Point mapped forward by Matrix, e.g. from the local frame the matrix was set up with
			''' (SetMatrix) into CAD coordinates; unchanged without a matrix.
			''' </summary>
			Public Shared Function ToPCDCADCoordinates(ByVal Point As Point, ByVal Matrix As DmisMatrix, ByVal Plane As ENUM_PLANE_TYPE) As Point
				Dim Pd As PointData = CreatePointData(Point)
				If Matrix IsNot Nothing Then Matrix.TransformDataForward(Pd, ENUM_TRANSFORMATION_TYPES.TRANSFORM_POINT, Plane)
				Return ConvertPointData(Pd)
			End Function

		End Class

	End Module

End Namespace
