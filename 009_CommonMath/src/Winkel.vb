''' <summary>
''' Angles between directions.
''' </summary>
Public Module Winkel

	''' <summary>
	''' Signed angle in degrees (-180 to 180) that turns FromVector onto ToVector about Axis, counted
	''' positive counterclockwise when looking against Axis. Both vectors are first projected into the
	''' plane normal to Axis.
	''' </summary>
	Public Function GetWinkelToVector(ByVal Axis As WAI.Vektor3, ByVal FromVector As WAI.Vektor3, ByVal ToVector As WAI.Vektor3) As Double
		Dim vFrom As WAI.Vektor3 = WAI.Vektor3.GetOrthoganalProjectedVectorToPlane(FromVector, Axis)
		Dim vTo As WAI.Vektor3 = WAI.Vektor3.GetOrthoganalProjectedVectorToPlane(ToVector, Axis)
		Dim dSin As Double = WAI.Vektor3.Dot(WAI.Vektor3.Cross(vFrom, vTo), Axis) / Axis.Lenght
		Return System.Math.Atan2(dSin, WAI.Vektor3.Dot(vFrom, vTo)) * 180.0 / System.Math.PI
	End Function

End Module
