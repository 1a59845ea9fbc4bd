' Turns a set of header values into the fixed-width Global section lines of an IGES file.
' clsExportToIges owns one ClsIgesHeader, created in its constructor, and
' CreateIGESFormattedHeaderLines runs the two header steps in order. CreateHeaderList converts the
' 26 header values into text fields in a fixed order. GreateHeaderLines then joins those fields
' with commas, ends the last one with a semicolon, and cuts the result into 72-character data
' columns, each followed by "G" and a 7-wide line number. ClsIgesBase supplies the Hollerith
' encoding used for the text fields, and each method that can fail shows a WPF warning box and
' returns what it has built so far instead of throwing.
Option Explicit On

Imports System
Imports System.Linq
Imports System.Windows

''' <summary>
''' Entry point for the header export: callers set values on Header and then ask for the formatted
''' lines.
''' </summary>
Public Class clsExportToIges


    Private _Header As ClsIgesHeader

    ''' <summary>
    ''' If creating the header throws, the warning is shown and Header stays Nothing, so a later
    ''' CreateIGESFormattedHeaderLines call fails inside its own Try and returns Nothing.
    ''' </summary>
    Public Sub New
        Dim sFunc As String = $"{NameOf(clsExportToIges)} - Sub New()"
        Try
            Header = new ClsIgesHeader
        Catch ex As Exception
            MessageBox.Show(ex.Message, sFunc, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' The next CreateIGESFormattedHeaderLines call reads whatever header object is set here at
    ''' that moment.
    ''' </summary>
    Public Property Header As ClsIgesHeader
        Get
            Return _Header
        End Get
        Set(ByVal value As ClsIgesHeader)
            _Header = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing rather than an empty list when either step throws, because Lines is only
    ''' assigned after both steps succeed, so a Nothing result means the header could not be built.
    ''' </summary>
    Public Function CreateIGESFormattedHeaderLines As List(Of String)
        Dim Lines As List(Of String) = Nothing
        Dim sFunc As String = $"{NameOf(clsExportToIges)} - {NameOf(CreateIGESFormattedHeaderLines)}"
        Try
            ' The list has to be built first, since GreateHeaderLines decides field types and
            ' where the closing semicolon goes by each item's position in this list.
            Dim HeaderList As List(Of String) = Header.CreateHeaderList
            Lines = Header.GreateHeaderLines(HeaderList)
        Catch ex As Exception
            MessageBox.Show(ex.Message, sFunc, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return Lines
    End Function
End Class

Public Class ClsIgesBase
    ''' <summary>
    ''' Prefixes the text with its character count and "H", so "MM" becomes "2HMM" and "," becomes
    ''' "1H,", which lets a comma inside the field be read as data. Null or empty input is returned
    ''' unchanged, so an unset value leaves an empty field between delimiters rather than "0H".
    ''' </summary>
    Public Function GetHollerithString(ByVal sValue As String) As String
        Dim HollerithString As String = sValue
        Dim sFunc As String = $"{NameOf(ClsIgesBase)} - {NameOf(GetHollerithString)}"
        Try
            If String.IsNullOrEmpty(sValue) Then
                HollerithString = sValue
                ' Exit Try skips the formatting, so the value returned is the input itself, either
                ' Nothing or "".
                Exit try
            End If
            HollerithString = String.Format("{0}H{1}", sValue.Length, sValue)
        Catch ex As Exception
            MessageBox.Show(ex.Message, sFunc, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return HollerithString
    End Function
End Class

''' <summary>
''' Holds the Global section values as 26 properties with defaults and converts them to text lines.
''' The order of additions in CreateHeaderList defines each field's 1-based position, and the three
''' index arrays below are checked against those same positions.
''' </summary>
Public Class ClsIgesHeader
    Inherits ClsIgesBase
    Private _ParameterDelimiterCharacter As String
    Private _RecordDelimiterCharacter As String
    Private _ProductIdentificationFromSendingSystem As String
    Private _FileName As String
    Private _NativeSystemID As String
    Private _PreprocessorVersion As String
    Private _NumberOfBinaryBitsForIntegerPepresentation As Integer
    Private _MaxPowerRepresentableInASinglePrecisionFloatingPointNumber As Integer
    Private _NumberOfSignificantDigitsInASinglePrecisionFloatingPointNumber As Integer
    Private _MaxPowerRepresentableInADoublePrecisionFloatingPointNumber As Integer
    Private _NumberOfSignificantDigitsInADoublePrecisionFloatingPointNumber As Integer
    Private _ProductIdentificationForTheReceivingSystem As String
    Private _ModelSpaceScale As Double
    Private _UnitFlags As Integer
    Private _UnitString As String
    ''' <summary>
    ''' Nullable so that an unset count can produce an empty field in CreateHeaderList.
    ''' </summary>
    Private _MaximumNumberOfLineWeightGradations As Integer?
    Private _WidthOfMaximumLineWeightInUnits As Double?
    ''' <summary>
    ''' Not set by the constructor, so it stays Nothing and yields an empty field unless a caller
    ''' sets it. The same holds for the author and organization fields, while the maximum coordinate
    ''' stays at 0.0.
    ''' </summary>
    Private _DateAndTimeOfExchangeFileGeneration As String
    Private _MinimumResolutionOrGranularityOfTheModel As Double
    Private _ApproximateMaximumCoordinateValueOccurringInTheModel As Double
    Private _NameOfAuthor As String
    Private _AuthorsOrganization As String
    Private _FlagValueCorrespondingToTheVersionOfTheSpecification As Integer
    Private _FlagValueCorrespondingToTheDraftingStandard As Integer
    Private _DateAndTimeTheModelWasCreatedOrLastModified As String
    Private _DescriptorIndicatingApplicationProtocol As String

    ''' <summary>
    ''' With these defaults alone the joined header is 71 characters long and fits on one output
    ''' line.
    ''' </summary>
    Public Sub New
        ParameterDelimiterCharacter = ","
        RecordDelimiterCharacter = ","
        ProductIdentificationFromSendingSystem = String.Empty
        FileName = String.Empty
        NativeSystemID = String.Empty
        PreprocessorVersion = String.Empty
        NumberOfBinaryBitsForIntegerPepresentation = 7
        MaxPowerRepresentableInASinglePrecisionFloatingPointNumber = 38
        NumberOfSignificantDigitsInASinglePrecisionFloatingPointNumber = 7
        MaxPowerRepresentableInADoublePrecisionFloatingPointNumber = 38
        NumberOfSignificantDigitsInADoublePrecisionFloatingPointNumber = 14
        ProductIdentificationForTheReceivingSystem = String.Empty
        ModelSpaceScale = 1.0
        ' The integer unit flag and the unit string are independent fields, so changing one does
        ' not update the other.
        UnitFlags = 2
        UnitString = "MM"
        ' Both line-weight values start as Nothing, so fields 16 and 17 come out empty.
        MaximumNumberOfLineWeightGradations = nothing
        WidthOfMaximumLineWeightInUnits = nothing
        MinimumResolutionOrGranularityOfTheModel = 0.01
        FlagValueCorrespondingToTheVersionOfTheSpecification = 5
        FlagValueCorrespondingToTheDraftingStandard = 0
        DateAndTimeTheModelWasCreatedOrLastModified = String.Empty
        DescriptorIndicatingApplicationProtocol = String.Empty
        Dim sFunc As String = $"{NameOf(clsExportToIges)} - Sub New()"
    End Sub


    Public Property ParameterDelimiterCharacter As String
        Get
            Return _ParameterDelimiterCharacter
        End Get
        Set(ByVal value As String)
            _ParameterDelimiterCharacter = value
        End Set
    End Property

    Public Property RecordDelimiterCharacter As String
        Get
            Return _RecordDelimiterCharacter
        End Get
        Set(ByVal value As String)
            _RecordDelimiterCharacter = value
        End Set
    End Property

    Public Property ProductIdentificationFromSendingSystem As String
        Get
            Return _ProductIdentificationFromSendingSystem
        End Get
        Set(ByVal value As String)
            _ProductIdentificationFromSendingSystem = value
        End Set
    End Property

    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property

    Public Property NativeSystemID As String
        Get
            Return _NativeSystemID
        End Get
        Set(ByVal value As String)
            _NativeSystemID = value
        End Set
    End Property

    Public Property PreprocessorVersion As String
        Get
            Return _PreprocessorVersion
        End Get
        Set(ByVal value As String)
            _PreprocessorVersion = value
        End Set
    End Property

    Public Property NumberOfBinaryBitsForIntegerPepresentation As Integer
        Get
            Return _NumberOfBinaryBitsForIntegerPepresentation
        End Get
        Set(ByVal value As Integer)
            _NumberOfBinaryBitsForIntegerPepresentation = value
        End Set
    End Property

    Public Property MaxPowerRepresentableInASinglePrecisionFloatingPointNumber As Integer
        Get
            Return _MaxPowerRepresentableInASinglePrecisionFloatingPointNumber
        End Get
        Set(ByVal value As Integer)
            _MaxPowerRepresentableInASinglePrecisionFloatingPointNumber = value
        End Set
    End Property

    Public Property NumberOfSignificantDigitsInASinglePrecisionFloatingPointNumber As Integer
        Get
            Return _NumberOfSignificantDigitsInASinglePrecisionFloatingPointNumber
        End Get
        Set(ByVal value As Integer)
            _NumberOfSignificantDigitsInASinglePrecisionFloatingPointNumber = value
        End Set
    End Property

    Public Property MaxPowerRepresentableInADoublePrecisionFloatingPointNumber As Integer
        Get
            Return _MaxPowerRepresentableInADoublePrecisionFloatingPointNumber
        End Get
        Set(ByVal value As Integer)
            _MaxPowerRepresentableInADoublePrecisionFloatingPointNumber = value
        End Set
    End Property

    Public Property NumberOfSignificantDigitsInADoublePrecisionFloatingPointNumber As Integer
        Get
            Return _NumberOfSignificantDigitsInADoublePrecisionFloatingPointNumber
        End Get
        Set(ByVal value As Integer)
            _NumberOfSignificantDigitsInADoublePrecisionFloatingPointNumber = value
        End Set
    End Property

    Public Property ProductIdentificationForTheReceivingSystem As String
        Get
            Return _ProductIdentificationForTheReceivingSystem
        End Get
        Set(ByVal value As String)
            _ProductIdentificationForTheReceivingSystem = value
        End Set
    End Property

    Public Property ModelSpaceScale As Double
        Get
            Return _ModelSpaceScale
        End Get
        Set(ByVal value As Double)
            _ModelSpaceScale = value
        End Set
    End Property

    Public Property UnitFlags As Integer
        Get
            Return _UnitFlags
        End Get
        Set(ByVal value As Integer)
            _UnitFlags = value
        End Set
    End Property

    Public Property UnitString As String
        Get
            Return _UnitString
        End Get
        Set(ByVal value As String)
            _UnitString = value
        End Set
    End Property

    Public Property MaximumNumberOfLineWeightGradations As Integer?
        Get
            Return _MaximumNumberOfLineWeightGradations
        End Get
        Set(ByVal value As Integer?)
            _MaximumNumberOfLineWeightGradations = value
        End Set
    End Property

    Public Property WidthOfMaximumLineWeightInUnits As Double?
        Get
            Return _WidthOfMaximumLineWeightInUnits
        End Get
        Set(ByVal value As Double?)
            _WidthOfMaximumLineWeightInUnits = value
        End Set
    End Property

    Public Property DateAndTimeOfExchangeFileGeneration As String
        Get
            Return _DateAndTimeOfExchangeFileGeneration
        End Get
        Set(ByVal value As String)
            _DateAndTimeOfExchangeFileGeneration = value
        End Set
    End Property

    Public Property MinimumResolutionOrGranularityOfTheModel As Double
        Get
            Return _MinimumResolutionOrGranularityOfTheModel
        End Get
        Set(ByVal value As Double)
            _MinimumResolutionOrGranularityOfTheModel = value
        End Set
    End Property

    Public Property ApproximateMaximumCoordinateValueOccurringInTheModel As Double
        Get
            Return _ApproximateMaximumCoordinateValueOccurringInTheModel
        End Get
        Set(ByVal value As Double)
            _ApproximateMaximumCoordinateValueOccurringInTheModel = value
        End Set
    End Property

    Public Property NameOfAuthor As String
        Get
            Return _NameOfAuthor
        End Get
        Set(ByVal value As String)
            _NameOfAuthor = value
        End Set
    End Property

    Public Property AuthorsOrganization As String
        Get
            Return _AuthorsOrganization
        End Get
        Set(ByVal value As String)
            _AuthorsOrganization = value
        End Set
    End Property

    Public Property FlagValueCorrespondingToTheVersionOfTheSpecification As Integer
        Get
            Return _FlagValueCorrespondingToTheVersionOfTheSpecification
        End Get
        Set(ByVal value As Integer)
            _FlagValueCorrespondingToTheVersionOfTheSpecification = value
        End Set
    End Property

    Public Property FlagValueCorrespondingToTheDraftingStandard As Integer
        Get
            Return _FlagValueCorrespondingToTheDraftingStandard
        End Get
        Set(ByVal value As Integer)
            _FlagValueCorrespondingToTheDraftingStandard = value
        End Set
    End Property

    Public Property DateAndTimeTheModelWasCreatedOrLastModified As String
        Get
            Return _DateAndTimeTheModelWasCreatedOrLastModified
        End Get
        Set(ByVal value As String)
            _DateAndTimeTheModelWasCreatedOrLastModified = value
        End Set
    End Property

    Public Property DescriptorIndicatingApplicationProtocol As String
        Get
            Return _DescriptorIndicatingApplicationProtocol
        End Get
        Set(ByVal value As String)
            _DescriptorIndicatingApplicationProtocol = value
        End Set
    End Property

    ''' <summary>
    ''' Each item's index is its field number minus one: item 0 is field 1, the parameter delimiter,
    ''' and item 25 is field 26. Text fields go through GetHollerithString, and reals are written
    ''' with InvariantCulture so the decimal separator is a period. On an exception, the fields
    ''' added so far are returned.
    ''' </summary>
    Public Function CreateHeaderList As List(Of String)
        Dim HeaderList As List(Of String) = New List(Of String)
        Dim sFunc As String = $"{NameOf(clsExportToIges)} - {NameOf(CreateHeaderList)}"
        Try
            HeaderList.Add(GetHollerithString(ParameterDelimiterCharacter))
            HeaderList.Add(GetHollerithString(RecordDelimiterCharacter))
            HeaderList.Add(GetHollerithString(ProductIdentificationFromSendingSystem))
            HeaderList.Add(GetHollerithString(FileName))
            HeaderList.Add(GetHollerithString(NativeSystemID))
            HeaderList.Add(GetHollerithString(PreprocessorVersion))
            ' Integer values are added to a List(Of String) by implicit conversion, which compiles
            ' only while Option Strict is off.
            HeaderList.Add(NumberOfBinaryBitsForIntegerPepresentation)
            HeaderList.Add(MaxPowerRepresentableInASinglePrecisionFloatingPointNumber)
            HeaderList.Add(NumberOfSignificantDigitsInASinglePrecisionFloatingPointNumber)
            HeaderList.Add(MaxPowerRepresentableInADoublePrecisionFloatingPointNumber)
            HeaderList.Add(NumberOfSignificantDigitsInADoublePrecisionFloatingPointNumber)
            HeaderList.Add(GetHollerithString(ProductIdentificationForTheReceivingSystem))
            ' "F6" gives exactly six decimals, so the default scale 1.0 becomes "1.000000" and the
            ' resolution 0.01 becomes "0.010000".
            HeaderList.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:F6}", ModelSpaceScale))
            HeaderList.Add(UnitFlags)
            HeaderList.Add(GetHollerithString(UnitString))
            ' ToString on an empty nullable Integer returns "", so an unset gradation count
            ' becomes an empty field.
            HeaderList.Add(MaximumNumberOfLineWeightGradations.ToString)
            ' The null-conditional call yields Nothing when no width is set, and If(...) turns
            ' that into "".
            HeaderList.Add(If(WidthOfMaximumLineWeightInUnits?.ToString(Globalization.CultureInfo.InvariantCulture), ""))
            ' With this value unset, GetHollerithString returns Nothing, and String.Format later
            ' writes nothing between the commas.
            HeaderList.Add(GetHollerithString(DateAndTimeOfExchangeFileGeneration))
            HeaderList.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:F6}", MinimumResolutionOrGranularityOfTheModel))
            HeaderList.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:F6}", ApproximateMaximumCoordinateValueOccurringInTheModel))
            HeaderList.Add(GetHollerithString(NameOfAuthor))
            HeaderList.Add(GetHollerithString(AuthorsOrganization))
            HeaderList.Add(FlagValueCorrespondingToTheVersionOfTheSpecification)
            HeaderList.Add(FlagValueCorrespondingToTheDraftingStandard)
            HeaderList.Add(GetHollerithString(DateAndTimeTheModelWasCreatedOrLastModified))
            HeaderList.Add(GetHollerithString(DescriptorIndicatingApplicationProtocol))

            ' Returns on success; the second Return below is reached only after the Catch.
            Return HeaderList
        Catch ex As Exception
            MessageBox.Show(ex.Message, sFunc, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return HeaderList

    End Function

    ''' <summary>
    ''' 1-based positions of the Hollerith text fields. Together with IntegerIndex and RealIndex
    ''' they cover positions 1 to 26 once each, so for the list from CreateHeaderList the check in
    ''' GreateHeaderLines is true for every item. An item beyond position 26 would match none of the
    ''' arrays and never cause a cut.
    ''' </summary>
    Private ReadOnly StringIndex As Integer() = { 1, 2, 3, 4, 5, 6, 12, 15, 18, 21, 22, 25, 26 } 

    ''' <summary>
    ''' 1-based positions of the integer fields, including the nullable gradation count at 16.
    ''' </summary>
    Private ReadOnly IntegerIndex As Integer() = { 7, 8, 9, 10, 11, 14, 16, 23, 24 }

    ''' <summary>
    ''' 1-based positions of the real fields, written with "F6" or the invariant double conversion.
    ''' </summary>
    Private ReadOnly RealIndex As Integer() = { 13, 17, 19, 20 }

    ''' <summary>
    ''' Each output line is 80 characters: 72 columns of data, the letter "G", and a line number
    ''' right-aligned in 7 columns. With the default header, the joined text "1H,,1H,,,,,,7,38,..."
    ''' ending in ",;" is 71 characters long. No cut happens, and the closing step pads it to 72 and
    ''' adds "G      1".
    ''' </summary>
    Public Function GreateHeaderLines(ByVal _HeaderList As List(Of String)) As List(Of String)
        Dim HeaderLines As List(Of String) = New List(Of String)
        Dim sFunc As String = $"{NameOf(clsExportToIges)} - {NameOf(GreateHeaderLines)}"
        Try
            Dim CurrentString As String = String.Empty
            Dim HeaderString As String = String.Empty
            For itm As Integer = 0 To  _HeaderList.Count - 1
                ' This is the number the next output line will get, 1-based. It is taken before
                ' this item may add a line, so the closing line below counts the lines anew.
                Dim index As Integer = HeaderLines.Count + 1
                Dim item As String = _HeaderList.Item(itm)
                Dim isStringIndex As Boolean = StringIndex.Contains(itm + 1)
                Dim isIntegerIndex As Boolean = IntegerIndex.Contains(itm + 1)
                Dim isRealIndex As Boolean = RealIndex.Contains(itm + 1)

                ' The first field starts the text without a leading comma, and every later field
                ' is appended after a comma. The last field also gets the closing semicolon.
                Select Case itm
                    Case 0
                        HeaderString = item
                    Case _HeaderList.Count - 1
                        HeaderString += String.Format(",{0};", item)
                    Case Else
                        HeaderString += String.Format(",{0}", item)
                End Select
                ' Only one line is cut per item, so leftover text still longer than 72 characters
                ' waits for the next item.
                If HeaderString.Length > 72 Then
                    If isStringIndex OrElse isIntegerIndex OrElse isRealIndex Then
                        ' The cut falls at column 72 even inside a field. For example, if the text
                        ' is 70 characters long and ",2HMM" is added, the line ends with ",2" and
                        ' "HMM" carries over to start the next line.
                        Dim strColA As String = HeaderString.Substring( 0, 72)
                        Dim [Rem] As String = HeaderString.Substring( 72)
                        ' The line number is right-aligned in 7 columns, so index 1 gives "G
                        ' 1".
                        Dim strLine As String = String.Format("{0}G{1}", strColA, index.ToString.PadLeft(7))
                        HeaderLines.Add(strLine)
                        HeaderString = [Rem]
                    End If
                End If
                If itm = _HeaderList.Count - 1 Then
                    ' If the last item already caused a cut numbered 2, this line becomes number
                    ' 3. Shorter leftover text is padded with spaces so the G lands in column 73.
                    Dim strLine As String = HeaderString.PadRight(72) + String.Format("G{0}", (HeaderLines.Count + 1).ToString.PadLeft(7))
                    HeaderLines.Add(strLine)
                End If
            Next

            ' After a caught exception, the lines finished before the failure are returned, which
            ' may be an empty list.
            Return HeaderLines
        Catch ex As Exception
            MessageBox.Show(ex.Message, sFunc, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return HeaderLines
    End Function

End Class
