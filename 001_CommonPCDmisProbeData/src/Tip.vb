Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Common.Math.WAI

''' <summary>
''' Tip built from the lines of one stylus tip item plus its name from the probe file. The tip
''' number comes from the name. The item name, point, direction, diameter and type come from the
''' lines.
''' </summary>
Public Class Tip

#Region "Instance Members"


#Region "Private Fields"

	Private _ParentProbedatItem As ProbedatItem
	Private _Diameter As Double
	Private _Type As String
	Private _ItemName As String
	Private _TipName As String
	Private _Tipnummer As Integer
	Private _OffsetZumTaster As Point
	Private _Point As Point
	Private _Vector As Vektor3

#End Region 'Private Fields


#Region "Constructors"

	''' <summary>
	''' Initialisiert eine Instanz der Klasse Tip
	''' </summary>
	''' <param name="ListOfLinesPerItem">Liste mit den Legislativen Zeilen in der MeasurementRoutine, die diesen Tip beschreiben</param>
	Public Sub New(ByVal ListOfLinesPerItem As List(Of String), ByRef ConnectedProbedatItem As ProbedatItem, TipnameInProbeFile As String)
		' The caption names the class and constructor, so the warning shows where parsing failed.
		Dim sMethodologyString As String = String.Format(CultureInfo.CurrentCulture, "Class {0} - {1}()", NameOf(Tip), "Sub New")

		Try
			' With no lines, every field keeps its default: number 0, diameter 0, names, parent
			' and OffsetZumTaster Nothing.
			If ListOfLinesPerItem Is Nothing Then Return
			Dim sArr() As String
			Dim sRegExPattern As String
			Dim regMatch As Match

			' Digits, a colon, a space, then letters, digits, underscores or hyphens, in any
			' case. Regex.Match returns the first hit, so "12: T1A0" yields tip number 12.
			sRegExPattern = "[0-9]+[:][ ][A-Z0-9_-]*"
			' A Nothing tip name makes Regex.Match throw, which ends in the warning and rethrow
			' below.
			regMatch = Regex.Match(TipnameInProbeFile, sRegExPattern, RegexOptions.IgnoreCase)
			If regMatch.Success Then
				Dim sTipName As String = regMatch.Value
				' A successful match holds exactly one colon, so this split gives two parts and
				' the first is the number.
				sArr = regMatch.Value.Split(New Char() {":"c}, StringSplitOptions.None)

				If sArr.Length = 2 Then
					If Integer.TryParse(sArr(0), _Tipnummer) = False Then
						_Tipnummer = 0
					End If
				End If
			End If


			_ParentProbedatItem = ConnectedProbedatItem
			For Each line As String In ListOfLinesPerItem
				' The item name is everything after the first colon, trimmed. Name and type are set
				' only when that name splits into exactly two space-separated parts.
				If line.StartsWith("ITEM", StringComparison.CurrentCulture) Then
					'ITEM: 0: WS5253_13 - QP_I7610
					sArr = line.Split(New Char() {":"c}, 2)
					If sArr.Length = 2 Then
						_ItemName = sArr(1).Trim
					End If
					sArr = ItemName.Split(New Char() {" "c}, StringSplitOptions.None)
					If sArr.Length = 2 Then
						_TipName = sArr(0)
						_Type = sArr(1)
					End If

				ElseIf line.StartsWith("hotspot", StringComparison.CurrentCulture) Then
					' Split on single spaces, so runs of spaces give empty fields and change the
					' count. Fields 1-3 are the point, 4-6 the direction, 8 the diameter and 9 the
					' type. Field 7 is not read. CDbl reads with the current culture, and a
					' non-numeric field throws.
					sArr = line.Trim.Split(New Char() {" "c}, StringSplitOptions.None)
					If sArr.Length = 10 Then
						_Point = New Point(CDbl(sArr(1)), CDbl(sArr(2)), CDbl(sArr(3)))
						_Vector = New Vektor3(CDbl(sArr(4)), CDbl(sArr(5)), CDbl(sArr(6)))
						_Diameter = CDbl(sArr(8))
						' When the ITEM line comes first, the type read here replaces the one
						' taken from the item name.
						_Type = sArr(9)
					End If

				End If
			Next

			' The offset is always reset to the origin after parsing, whatever the lines held.
			OffsetZumTaster = New Point           ' Point(0, 0, 0)

			' The address is inherited only from a parent with connects and a positive address.
			' Otherwise it stays 0.
			If ConnectedProbedatItem IsNot Nothing Then
				If ConnectedProbedatItem.ConnectDictionary IsNot Nothing AndAlso ConnectedProbedatItem.ConnectDictionary.Count > 0 Then
					If ConnectedProbedatItem.iConnectionAddress > 0 Then
						iConnectionAddress = ConnectedProbedatItem.iConnectionAddress
					End If
				End If
			End If

		Catch ex As Exception
			System.Windows.MessageBox.Show(ex.Message, sMethodologyString, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
			' Throw keeps the original stack trace after the user has been warned.
			Throw
		End Try

	End Sub

#End Region 'Constructors


#Region "Properties"

	Public Property iConnectionAddress As Integer


	Public ReadOnly Property ParentProbedatItem As ProbedatItem
		Get
			Return _ParentProbedatItem
		End Get
	End Property

	''' <summary>
	''' Durchmesser der Tastkugel
	''' </summary>
	Public ReadOnly Property Diameter As Double
		Get
			Return _Diameter
		End Get
	End Property

	''' <summary>
	''' Typ der Tastkugel (Typischerweise "NORMAL")
	''' </summary>
	Public ReadOnly Property Type As String
		Get
			Return _Type
		End Get
	End Property

	''' <summary>
	''' Kompletter Namee des Tips in Kombination mit dem Typ des Tips.
	''' Sollte dem Namen des Tips im Taster entsprechen, da die Suche im Probedat anhand dieses Namens durchgeführt wird.
	''' </summary>
	Public ReadOnly Property ItemName As String
		Get
			Return _ItemName
		End Get
	End Property

	''' <summary>
	''' Name des Tips ohne weiteren Kommentar oder sonstigen Typangaben
	''' </summary>
	Public ReadOnly Property TipName As String
		Get
			Return _TipName
		End Get
	End Property

	''' <summary>
	''' Tipnummer die in DMIS zum ansprechen des Tips verwendet wird.
	''' Meistens nur zu sehen, wenn die Tipnummer bzw- im DMIS programmiert ist.
	''' </summary>
	Public ReadOnly Property Tipnummer As Integer
		Get
			Return _Tipnummer
		End Get
	End Property

	''' <summary>
	''' Offset vom Taster zum Tip. In HxGN PC-DSMI extrahiert bzw. wenn vorhanden
	''' </summary>
	Public Property OffsetZumTaster As Point
		Get
			Return _OffsetZumTaster
		End Get
		Set(value As Point)
			_OffsetZumTaster = value
		End Set
	End Property

	Public ReadOnly Property Point As Point
		Get
			Return _Point
		End Get
	End Property

	Public ReadOnly Property Vector As Vektor3
		Get
			Return _Vector
		End Get
	End Property


#End Region 'Properties


#Region "Methods"

	''' <summary>
	''' Gibt eine Zeichenfolge zurück, die diese Instanz darstellt.
	''' </summary>
	''' <returns> Eine Zeichenfolge, die diese Instanz darstellt.</returns>
	Public Overrides Function ToString() As String

		' Example: "#3 T1A0". The number is 0 when none was parsed.
		Dim sReturn As String = String.Format(CultureInfo.CurrentCulture, "#{0} {1}", Tipnummer, ItemName)

		Return sReturn
	End Function


#End Region 'Methods

#End Region 'Instance Members

End Class
