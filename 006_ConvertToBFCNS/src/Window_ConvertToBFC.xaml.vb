' Code-behind for two windows. The conversion window takes a main window view model, registers
' itself as that model's Window and uses the model as its DataContext. Once loaded, it clears the
' system-menu bit of its Win32 style through user32. The second window lists features that failed
' to import from CSV or to export; the enum passed to its constructor picks its title, heading and
' print-job name when it loads. Its buttons print the data grid or close the window. Shared
' properties give a log folder under local application data and a log file path inside it.
#Region "Imports"
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop
#End Region


Partial Public Class Window_ConvertToBFC

    Property VM_MainWindow As ViewModel.ViewModel_MainWindow

    Public Shared Property DILogfile As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Garrolor\ConvertToFile")
    ''' <summary>
    ''' Built from DILogfile, so it depends on DILogfile being declared above it, because shared
    ''' initializers run in declaration order.
    ''' </summary>
    Public Shared Property LogFile As System.String = DILogfile.FullName & "\Logfile.txt"


#Region "Constructor"
    Public Sub New(_MainWindowPresenter As ViewModel.ViewModel_MainWindow)

        ' This call is required by the designer.
        InitializeComponent()

        Try
            With _MainWindowPresenter
                ' Gives the view model a reference back to this window before the model becomes
                ' the DataContext.
                .Window = Me

                ' define Mainwindow to viewmodel
                Me.DataContext = _MainWindowPresenter
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToBFC - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            ' Flushes pending trace output after the error has been shown.
            Trace.Flush()

        End Try


    End Sub
#End Region


#Region "Constanten DLL"
    ''' <summary>
    ''' Style index passed to GetWindowLong and SetWindowLong, and the system-menu style bit that is
    ''' masked out.
    ''' </summary>
    Const GWL_STYLE = (-16)
    Const WS_SYSMENU = 524288

    <DllImport("user32.dll", EntryPoint:="GetWindowLong", SetLastError:=True)> _
    Private Shared Function GetWindowLong(ByVal hWnd As System.IntPtr, ByVal nIndex As Integer) As Integer
    End Function

    <DllImport("user32.dll")> _
    Private Shared Function SetWindowLong(ByVal hWnd As System.IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    End Function
#End Region


#Region "Window Loaded"
    Private Sub Window_ConvertToBFC_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        Try

            ' The handle exists only after the window's source has been created, which is why this
            ' runs in Loaded rather than in the constructor; the style is read, the bit is cleared
            ' with And Not and the result is written back, so all other style bits are kept.
            Dim Handle As System.IntPtr = New WindowInteropHelper(Me).Handle

            ' Disable X and Alt+F4
            SetWindowLong(Handle, GWL_STYLE, GetWindowLong(Handle, GWL_STYLE) And (Not WS_SYSMENU))

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Window_ConvertToBFC - Window_ConvertToBFC_Loaded()")
        End Try

    End Sub
#End Region

End Class


Partial Public Class Window_FeaturesThatFailedToImport
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Defaults to CSVIMPORT, but the constructor always overwrites it with its argument.
    ''' </summary>
    Private _FILEOPERATION As ENUM_FILEOPERATION = ENUM_FILEOPERATION.CSVIMPORT

    ''' <summary>
    ''' Set in Loaded and used as the print job description; it stays Nothing if the operation
    ''' matches neither case.
    ''' </summary>
    Private i_sFeaturesThatFailed As String

#Region "Constructure"
    Public Sub New(FILEOPERATION As ENUM_FILEOPERATION)
        InitializeComponent()
        Me._FILEOPERATION = FILEOPERATION
    End Sub
#End Region

#Region "Window loaded"
    Private Sub Window_FeaturesThatFailedToImport_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' Only the two enum members are handled; any other value leaves the existing title and
            ' heading unchanged.
            Select Case _FILEOPERATION
                Case ENUM_FILEOPERATION.IPEXPORT
                    Me.Title = Localized_Title_FailedToIPExport
                    TextBlock_TheseFeaturesDidnt.Text = Localized_TextBlock_TheseFeaturesDidntExportToIP_Text
                    i_sFeaturesThatFailed = "FailedToIPExport"

                Case ENUM_FILEOPERATION.CSVIMPORT
                    Me.Title = Localized_Title_FailedToImport
                    TextBlock_TheseFeaturesDidnt.Text = Localized_TextBlock_TheseFeaturesDidntImportFromCSV_Text
                    i_sFeaturesThatFailed = "FailedToImport"

            End Select

            ' Print List Button content 
            Button_PrintList.Content = Localized_Button_PrintList_Content

            ' Close Button content 
            Button_Close.Content = Localized_Button_Close_Content

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Window_FeaturesThatFailedToImport - Loaded()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
#End Region


#Region "Localized Strings"

    ''' <summary>
    ''' These are fixed English texts declared without a type, so each returns Object holding a
    ''' string, which is converted when it is assigned to Title, Text or Content.
    ''' </summary>
    Public ReadOnly Property Localized_Title_FailedToImport
        Get
            Return "CSV Features that didn't Import"
        End Get
    End Property
    Public ReadOnly Property Localized_Title_FailedToIPExport
        Get
            Return "CSV Features that didn't Export to DMCV"
        End Get
    End Property
    Public ReadOnly Property Localized_TextBlock_TheseFeaturesDidntImportFromCSV_Text
        Get
            Return "CSV Features that didn't Import"
        End Get
    End Property
    Public ReadOnly Property Localized_TextBlock_TheseFeaturesDidntExportToIP_Text
        Get
            Return "These Features didn't Export to the DMCV File"
        End Get
    End Property
    Public ReadOnly Property Localized_Button_Close_Content
        Get
            Return "Close"
        End Get
    End Property
    Public ReadOnly Property Localized_Button_PrintList_Content
        Get
            Return "Print List"
        End Get
    End Property

#End Region

#Region "Close Button click"
    ''' <summary>
    ''' Close the Window
    ''' </summary>
    Private Sub Btn_OK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button_Close.Click

        Try
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Btn_OK_Click", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

    End Sub
#End Region

#Region "Print List Button click"
    ''' <summary>
    ''' Prints the list of features; i_sFeaturesThatFailed names the print job.
    ''' </summary>
    Private Sub Button_PrintList_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button_PrintList.Click

        Try
            Dim aPrintDialog As New System.Windows.Controls.PrintDialog
            ' ShowDialog returns a nullable Boolean, and only an explicit True prints, so Cancel
            ' or closing the dialog skips printing.
            If aPrintDialog.ShowDialog() = True Then
                ' Prints the grid visual, with the job named by the text chosen in Loaded.
                aPrintDialog.PrintVisual(DataGrid_FeaturesThatDidntImport, i_sFeaturesThatFailed)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Button_PrintList_Click", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

    End Sub
#End Region

#Region "Implement INotifyPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged with the given name for bindings on this window.
    ''' </summary>
    Protected Overridable Sub LocPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

    ''' <summary>
    ''' By declaration order, IPEXPORT is 0 and CSVIMPORT is 1.
    ''' </summary>
    Public Enum ENUM_FILEOPERATION
        IPEXPORT
        CSVIMPORT
    End Enum


End Class
