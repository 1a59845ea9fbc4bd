Imports System.Globalization
Imports System.Windows

''' <summary>
''' Probe head holding the A, B and C joint angles from its item's autojoint lines.
''' </summary>
Public Class ProbeHead
#Region "Instance Members"


#Region "Private Fields"

	Private _ProbedatItem As ProbedatItem
	Private _AutojointDictionary As Dictionary(Of String, Autojoint) = New Dictionary(Of String, Autojoint)

#End Region 'Private Fields

#Region "Constructors"

	''' <summary>
	''' Konstruktor für einen Tastarm Head
	''' </summary>
	Public Sub New(ByVal ProbeHeadProbedatItem As ProbedatItem)

		' The caption names class Tip, not ProbeHead.
		Dim sMethodName As String = String.Format(CultureInfo.CurrentCulture, "Class {0} - {1}()", NameOf(Tip), "Sub New")

		Try

			' An early return leaves ProbedatItem Nothing and AutojointDictionary empty. ToString
			' needs ProbedatItem to be set.
			If ProbeHeadProbedatItem Is Nothing OrElse ProbeHeadProbedatItem.ListOfLinesPerItem Is Nothing Then Return

			Me.ProbedatItem = ProbeHeadProbedatItem

			' A fresh dictionary per head. A repeated angle name makes Add throw, ending in the
			' warning and rethrow.
			_AutojointDictionary = New Dictionary(Of String, Autojoint)
			For Each line As String In ProbeHeadProbedatItem.ListOfLinesPerItem
				If line.StartsWith("autojoint", StringComparison.CurrentCulture) Then
					' autojoint   sym    C   ABS   0.000000000   ABS   0.000000000 
					' ABS   0.000000000   NA   cant
					Dim newAutojoint As Autojoint = New Autojoint(line)
					Select Case newAutojoint.AngleName
						Case "A", "B", "C"
							AutojointDictionary.Add(newAutojoint.AngleName, newAutojoint)
					End Select

				End If
			Next

		Catch ex As Exception
			MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
			Throw
		End Try

	End Sub

#End Region 'Constructors


#Region "Properties"

	''' <summary>
	''' ItemName des Tastarm Heads, der auch in PC-DMIS angezeigt wird.
	''' </summary>
	Public Property ProbedatItem As ProbedatItem
		Get
			Return _ProbedatItem
		End Get
		Set(ByVal value As ProbedatItem)
			_ProbedatItem = value
		End Set
	End Property

	Public ReadOnly Property AutojointDictionary As Dictionary(Of String, Autojoint)
		Get
			Return _AutojointDictionary
		End Get
	End Property

	''' <summary>
	''' Offset des Joint B
	''' </summary>
	Public ReadOnly Property AutojointB As Autojoint
		Get
			' A missing B joint gives a new default Autojoint instead of Nothing. It is a fresh
			' instance on every call, so changes to it are not kept.
			If AutojointDictionary.ContainsKey("B") Then
				Return AutojointDictionary("B")
			End If
			Return New Autojoint
		End Get
	End Property

	''' <summary>
	''' Offset des Joint A
	''' </summary>
	Public ReadOnly Property AutojointA As Autojoint
		Get
			If AutojointDictionary.ContainsKey("A") Then
				Return AutojointDictionary("A")
			End If
			Return New Autojoint
		End Get
	End Property


#End Region 'Properties



#Region "Methods"

	''' <summary>
	''' Gibt eine Zeichenfolge zurück, die diese Instanz darstellt.
	''' </summary>
	''' <returns> Eine Zeichenfolge, die diese Instanz darstellt.</returns>
	Public Overrides Function ToString() As String

		' Example: "HEAD1 Autojoints #3" when A, B and C are all present.
		Dim sReturn As String = String.Format(CultureInfo.CurrentCulture, "{0} Autojoints #{1}", Me.ProbedatItem.ItemName, AutojointDictionary.Count)
		Return sReturn
	End Function

#End Region 'Methods


#End Region 'Instance Members

End Class
