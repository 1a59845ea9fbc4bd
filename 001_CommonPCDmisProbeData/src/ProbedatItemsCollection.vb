' Builds an observable list of probe-data items from a dictionary that maps each item key to its
' lines, creating one item per entry in the dictionary's enumeration order. Items are created
' without a parent, so none inherits a connection address here.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Windows

Public Class ProbedatItemsCollection
	Inherits ObservableCollection(Of ProbedatItem)

#Region "Instance Members"


#Region "Constructors"


	Public Sub New(ByVal LinesPerItemDictionary As Dictionary(Of String, List(Of String)))
		Try
			' The dictionary is stored before the null check, so a Nothing argument gives an empty
			' collection whose LinesPerItemDictionary is Nothing.
			_LinesPerItemDictionary = LinesPerItemDictionary
			If LinesPerItemDictionary Is Nothing Then Return

			For Each itemEntry As KeyValuePair(Of String, List(Of String)) In LinesPerItemDictionary
				' The key and lines are parsed into connects, connection type and autojoints.
				Dim newProbedatItem As New ProbedatItem(itemEntry.Key, itemEntry.Value, Nothing)
				Me.Add(newProbedatItem)

			Next

		Catch ex As Exception
			' A failure in any item is shown and rethrown, so construction fails and no partly
			' filled collection is returned.
			Dim sMethodName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ProbedatItemsCollection), "Sub New")
			MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
			Throw
		End Try
	End Sub


#End Region 'Constructors


#Region "Properties"

	Public ReadOnly Property LinesPerItemDictionary As Dictionary(Of String, List(Of String))

#End Region 'Properties

#End Region 'Instance Members

End Class
