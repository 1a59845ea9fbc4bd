' Parses one named block of probe-data lines into an item: the first word of the key becomes the
' name, "connect" lines become numbered connects, an "ITEM:" line gives the connection type, and
' "autojoint" lines for angles A, B and C are keyed by angle. An item built with a connected
' parent copies the parent's connection address. GetConnect and GetComponentType later use an
' address to choose among several connects. Errors show a warning box and are then rethrown.
Imports System.Globalization
Imports System.Windows

Public Class ProbedatItem
#Region "Instance Members"


#Region "Private Fields"

	Private _ItemName As String
	Private _ParentProbedatItem As ProbedatItem
	Private _ListOfLinesPerItem As List(Of String)
	Private _HxPartName As String
	Private _ConnectionType As String
	Private _ComponentType As COMPONENTTYP
	Private _Tip As Tip
	''' <summary>
	''' Stays Nothing until the first well-formed connect line, so callers must check for Nothing
	''' before reading Count. Keys run 1, 2, 3 in the order the lines appear.
	''' </summary>
	Private _ConnectDictionary As Dictionary(Of Integer, Connect)
	Private _iConnectionAddress As Integer
	Private _JointDictionary As List(Of String) = New List(Of String)
	''' <summary>
	''' Stays Nothing when the block has no autojoint line, unlike the empty dictionary ProbeHead
	''' always keeps.
	''' </summary>
	Private _AutojointDictionary As Dictionary(Of String, Autojoint)


#End Region 'Private Fields

#Region "Constructors"


	''' <summary>
	''' Sets only the item name from the entry key, so ListOfLinesPerItem, connects and autojoints
	''' stay Nothing and GetConnect returns Nothing for such an item.
	''' </summary>
	Sub New(LinesPerItemDictionaryEntry As KeyValuePair(Of String, List(Of String)))
		Try
			Dim sMehtodology As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ProbedatItem), "Sub New")
			_ItemName = LinesPerItemDictionaryEntry.Key
			Dim ProbedatItemlines As List(Of String) = LinesPerItemDictionaryEntry.Value

		Catch ex As Exception
			Dim sMethodName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", "clsProbeData", "Sub New")
			MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
			Throw
		End Try
	End Sub

	''' <summary>
	''' Key and Value may be Nothing, and a Nothing Value leaves every parsed member unset.
	''' ConnectedProbedatItem, when given, is kept as the parent and can supply the connection
	''' address.
	''' </summary>
	Sub New(ByVal Key As String, ByVal Value As List(Of String), ConnectedProbedatItem As ProbedatItem)
		Dim sMethodName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ProbedatItem), "Sub New")
		Try
			' Only the text before the first space is kept, so a key "T1A0 NORMAL" gives the name
			' "T1A0". A key starting with a space gives an empty name.
			If Key IsNot Nothing Then
				' Probe / Connect Name
				_ItemName = Key.Split(New Char() {" "c}, StringSplitOptions.None)(0)
			End If

			_ParentProbedatItem = ConnectedProbedatItem

			_ListOfLinesPerItem = Value

			If ListOfLinesPerItem IsNot Nothing Then

				Dim sArr() As String
				Dim Connect As Connect

				For Each line As String In ListOfLinesPerItem
					If line.StartsWith("connect", StringComparison.CurrentCulture) Then

						sArr = line.Split(New Char() {" "c}, StringSplitOptions.None)
						' The split keeps empty parts, so doubled spaces add entries. A line is
						' accepted only with exactly eight parts; otherwise it is reported and
						' skipped.
						If sArr.Length = 8 Then
							Connect = New Connect(sArr)
							If ConnectDictionary Is Nothing Then
								_ConnectDictionary = New Dictionary(Of Integer, Connect)
							End If
							' Count + 1 numbers connects from 1 in line order, and these numbers
							' are the addresses GetConnect and GetComponentType look up.
							ConnectDictionary.Add(ConnectDictionary.Count + 1, Connect)
						Else
							MessageBox.Show("Connect sArr.Count <> 8 - " & ItemName, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
						End If

					ElseIf line.StartsWith("ITEM:", StringComparison.CurrentCulture) Then
						sArr = line.Split(New Char() {" "c}, StringSplitOptions.None)
						' For example, "ITEM: TESASTAR_MP" splits into two parts and sets
						' ConnectionType to "TESASTAR_MP", which IsProbe then tests.
						If sArr.Length = 2 Then
							_ConnectionType = sArr(1)
						Else
							MessageBox.Show("ITEM: sArr.Count <> 2 - " & ItemName, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
						End If

					ElseIf line.StartsWith("autojoint", StringComparison.CurrentCulture) Then
						' autojoint   sym    C   ABS   0.000000000   ABS   0.000000000   ABS   0.000000000   NA   cant
						' autojoint   sym    B   ABS   0.000000000   ABS   0.000000000   ABS   0.000000000   NA   cant
						' autojoint   sym    A   ABS   0.000000000   ABS   0.000000000   ABS   0.000000000   NA   cant
						Dim newAutojoint As New Autojoint(line)
						If AutojointDictionary Is Nothing Then
							_AutojointDictionary = New Dictionary(Of String, Autojoint)
						End If
						' Only angles A, B and C are kept. A second line for the same angle makes
						' Dictionary.Add throw, which the catch reports and rethrows, ending
						' construction.
						Select Case newAutojoint.AngleName
							Case "A", "B", "C"
								AutojointDictionary.Add(newAutojoint.AngleName, newAutojoint)

						End Select

					End If

				Next
			End If

			' The address is inherited only when the parent has at least one connect and a
			' positive address; otherwise it stays 0.
			If ConnectedProbedatItem IsNot Nothing AndAlso ConnectedProbedatItem.ConnectDictionary IsNot Nothing AndAlso ConnectedProbedatItem.ConnectDictionary.Count > 0 AndAlso ConnectedProbedatItem.iConnectionAddress > 0 Then
				iConnectionAddress = ConnectedProbedatItem.iConnectionAddress

			End If

		Catch ex As Exception

			MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
			Throw
		End Try
	End Sub

#End Region 'Constructors

#Region "Properties"


	Public ReadOnly Property ItemName As String
		Get
			Return _ItemName
		End Get
	End Property

	Public ReadOnly Property ParentProbedatItem As ProbedatItem
		Get
			Return _ParentProbedatItem
		End Get
	End Property

	Public ReadOnly Property ListOfLinesPerItem As List(Of String)
		Get
			Return _ListOfLinesPerItem
		End Get
	End Property

	''' <summary>
	''' HxGN PC-DMIS Part Name
	''' </summary>
	Public ReadOnly Property HxPartName As String
		Get
			Return _HxPartName
		End Get
	End Property

	Public ReadOnly Property ConnectionType As String
		Get
			Return _ConnectionType
		End Get
	End Property

	Public ReadOnly Property ComponentType As COMPONENTTYP
		Get
			Return _ComponentType
		End Get
	End Property

	Public ReadOnly Property Tip As Tip
		Get
			Return _Tip
		End Get
	End Property

	''' <summary>
	''' ConnectDictonary with Connect in
	''' </summary>
	Public ReadOnly Property ConnectDictionary As Dictionary(Of Integer, Connect)
		Get
			Return _ConnectDictionary
		End Get
	End Property

	Public Property iConnectionAddress As Integer
		Get
			Return _iConnectionAddress
		End Get
		Set(ByVal value As Integer)
			_iConnectionAddress = value
		End Set
	End Property

	Public ReadOnly Property JointDictionary As List(Of String)
		Get
			Return _JointDictionary
		End Get
	End Property

	''' <summary>
	''' Autojoint Dictionary
	''' </summary>
	Public ReadOnly Property AutojointDictionary As Dictionary(Of String, Autojoint)
		Get
			Return _AutojointDictionary
		End Get
	End Property

#End Region 'Properties


#Region "Methods"

	''' <summary>
	''' Gibt eine Zeichenfolge zurück, die diese Instanz darstellt.
	''' </summary>
	''' <returns> Eine Zeichenfolge, die diese Instanz darstellt.</returns>
	Public Overrides Function ToString() As String
		Dim sReturn As String = String.Format(CultureInfo.CurrentCulture, "{0}", ItemName)
		Return sReturn
	End Function

	''' <summary>
	''' Identifying ProbedatItem as probe
	''' </summary>
	Public Function IsProbe() As Boolean
		' Any other connection type, including Nothing, leaves the result False.
		IsProbe = False

		Try
			Select Case ConnectionType
				Case "TESASTAR_MP", "LSPX1H"
					IsProbe = True
				Case Else

			End Select
		Catch ex As Exception
			Dim sMethodName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ProbedatItem), NameOf(IsProbe))
			MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
			Throw
		End Try

	End Function


	''' <summary>
	''' Returns the ComponentType for Addressing Connect or Option
	''' </summary>
	Public Function GetComponentType(ConnectionDescription As String, ByVal CurrentMultiConnetionProbeItem As ProbedatItem) As String
		GetComponentType = String.Empty
		Dim sMethodName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ProbedatItem), NameOf(GetComponentType))
		Try

			' Without connects the result is the text form of False, that is "False", not an empty
			' string.
			If ConnectDictionary Is Nothing Then
				Return CStr(False)
			End If
			' A single connect answers regardless of the given item's address.
			If ConnectDictionary.Count = 1 Then
				Return ConnectDictionary.Values(0).Type
			End If

			' With several connects the given item's address picks one, and a missing key throws,
			' which is reported and rethrown. A Nothing item leaves the result empty.
			If CurrentMultiConnetionProbeItem IsNot Nothing Then
				GetComponentType = ConnectDictionary(CurrentMultiConnetionProbeItem.iConnectionAddress).Type
			End If

		Catch ex As Exception
			MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
			Throw
		End Try

	End Function

	''' <summary>
	''' Returns the Connect based on iConnectionAdress or first connect if no address is known
	''' </summary>
	Public Function GetConnect(ByVal iConnectAddress As Integer) As Connect
		GetConnect = Nothing
		Dim sMethodName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ProbedatItem), NameOf(GetConnect))
		Try

			' With no connects the result stays Nothing.
			If Me.ConnectDictionary IsNot Nothing Then
				' A single connect is returned whatever iConnectAddress is, so address 0 works.
				' With several, the address must be an existing key such as 2; otherwise an
				' exception is raised, shown and rethrown.
				If Me.ConnectDictionary.Count = 1 Then
					Return Me.ConnectDictionary.Values(0)
				Else
					If Me.ConnectDictionary.ContainsKey(iConnectAddress) Then
						Dim newConnect As Connect = Me.ConnectDictionary(iConnectAddress)
						Return newConnect
					Else
						Throw New Exception("Connection for Tip not found")
					End If
				End If
			End If

		Catch ex As Exception
			MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
			Throw
		End Try
	End Function

#End Region 'Methods


#Region "Nested Types"


	''' <summary>
	''' Specifies Conponenttype Connect | Tip for recognizing the selected Probehead at DMIS programming inside Hx Pc-Dmis
	''' </summary>
	Public Enum COMPONENTTYP
		Connect
		Tip
	End Enum

#End Region 'Nested Types

#End Region 'Instance Members

End Class
