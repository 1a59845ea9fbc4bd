''' <summary>
''' One autojoint line of a probe head item, e.g.
''' "autojoint   sym    A   ABS   0.000000000   ABS   0.000000000   ABS   0.000000000   NA   cant".
''' </summary>
Public Class Autojoint

#Region "Private Fields"

	Private _Fields As String() = New String() {}

#End Region 'Private Fields

#Region "Constructors"

	''' <summary>
	''' A joint with no values, returned for a missing joint.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' The fields are separated by runs of spaces.
	''' </summary>
	Public Sub New(ByVal AutojointLine As String)
		_Fields = AutojointLine.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
	End Sub

#End Region 'Constructors

#Region "Properties"

	''' <summary>
	''' Name of the joint angle (A, B or C): the third field of the line, empty for a default joint.
	''' </summary>
	Public ReadOnly Property AngleName As String
		Get
			If _Fields.Length < 3 Then Return String.Empty
			Return _Fields(2)
		End Get
	End Property

#End Region 'Properties

#Region "Methods"

	''' <summary>
	''' The line's fields, separated by single spaces.
	''' </summary>
	Public Overrides Function ToString() As String
		Return String.Join(" ", _Fields)
	End Function

#End Region 'Methods

End Class
