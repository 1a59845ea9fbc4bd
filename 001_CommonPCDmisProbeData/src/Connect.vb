''' <summary>
''' One connect line of a probe file item: "connect F1 F2 F3 F4 F5 F6 F7", split into its 8 fields.
''' </summary>
Public Class Connect

#Region "Constructors"

	''' <summary>
	''' Fields(0) is the keyword "connect"; the first field after it is the component type.
	''' </summary>
	Public Sub New(ByVal Fields As String())
		_Type = Fields(1)
	End Sub

#End Region 'Constructors

#Region "Properties"

	''' <summary>
	''' Component / connection type of this connect, returned by ProbedatItem.GetComponentType.
	''' </summary>
	Public ReadOnly Property Type As String

#End Region 'Properties

End Class
