' Links one Command, held in Cmd and found again through its UID, with a slice point whose
' coordinates and direction are held in the XFromCAD to KFromCAD properties. Those six values are
' the input to all three relay commands. Command_XYZFile writes them to a text file.
' Command_VectorPoint passes them as strings to Write.AddAVectorPointtoThePP, together with the
' command. Command_UpdateFeature writes them into the command's toolkit data, calls Compute and
' reads the results back into X to K. Each relay command is created on its first read and then
' reused. Its can-execute function always returns True, so all checks happen inside the execute
' body.
Imports PCDLRN
Imports Common.CADAccessLibrary.ProcessINSFile
Namespace ViewModel
Public Class VectorPointView
    Implements System.ComponentModel.INotifyPropertyChanged


#Region "Properties"

    Private _VWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature
    Private _Cmd As Command
    ''' <summary>
    ''' Identifies the command to look up again before each command acts. Both Cmd and UID must be
    ''' set, or Command_VectorPoint and Command_UpdateFeature return without doing anything.
    ''' </summary>
    Private _UID As PCDWrapper.ClsUID

    Protected _Name As String

    Protected _X As Double
    Protected _Y As Double
    Protected _Z As Double
    Protected _I As Double
    Protected _J As Double
    Protected _K As Double

    Protected _Result As String

    ''' <summary>
    ''' Input point and direction, set from outside. All three relay commands read these values and
    ''' none of them writes them.
    ''' </summary>
    Protected _XFromCAD As Double
    Protected _YFromCAD As Double
    Protected _ZFromCAD As Double
    Protected _IFromCAD As Double
    Protected _JFromCAD As Double
    Protected _KFromCAD As Double

    Private _Command_XYZFile As BasisKlassen.RelayCommand.RelayCommand
    Private _Command_VectorPoint As BasisKlassen.RelayCommand.RelayCommand
    Private _Command_UpdateFeature As BasisKlassen.RelayCommand.RelayCommand

#End Region 'Properties

#Region "Constructors"


#End Region 'Constructors

#Region "Public Properties"


    Public Property VWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature
        Get
            Return _VWFeature
        End Get
        Set(value As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature)
            ' VWFeature, Cmd and UID raise no PropertyChanged, so a bound view is not notified
            ' when they change.
            _VWFeature = value
        End Set
    End Property
    Public Property Cmd As Command
        Get
            Return _Cmd
        End Get
        Set(value As Command)
            _Cmd = value
        End Set
    End Property

    Public Property UID As PCDWrapper.ClsUID
        Get
            Return _UID

        End Get
        Set(value As PCDWrapper.ClsUID)
            _UID = value

        End Set
    End Property

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
            OnPropertyChanged("Name")
        End Set
    End Property

    Public Property X As Double
        Get
            Return _X
        End Get
        Set(value As Double)
            _X = value
            OnPropertyChanged("X")
        End Set
    End Property

    Public Property Y As Double
        Get
            Return _Y
        End Get
        Set(value As Double)
            _Y = value
            OnPropertyChanged("Y")
        End Set
    End Property

    Public Property Z As Double
        Get
            Return _Z
        End Get
        Set(value As Double)
            _Z = value
            OnPropertyChanged("Z")
        End Set
    End Property

    Public Property I As Double
        Get
            Return _I
        End Get
        Set(value As Double)
            _I = value
            OnPropertyChanged("I")
        End Set
    End Property

    Public Property J As Double
        Get
            Return _J
        End Get
        Set(value As Double)
            _J = value
            OnPropertyChanged("J")
        End Set
    End Property

    Public Property K As Double
        Get
            Return _K
        End Get
        Set(value As Double)
            _K = value
            OnPropertyChanged("K")
        End Set
    End Property



    Public Property Result As String
        Get
            Return _Result
        End Get
        Set(value As String)
            _Result = value
            OnPropertyChanged("Result")
        End Set
    End Property


    Public Property XFromCAD As Double
        Get
            Return _XFromCAD
        End Get
        Set(value As Double)
            _XFromCAD = value
            OnPropertyChanged("XFromCAD")
        End Set
    End Property

    Public Property YFromCAD As Double
        Get
            Return _YFromCAD
        End Get
        Set(value As Double)
            _YFromCAD = value
            OnPropertyChanged("YFromCAD")
        End Set
    End Property

    Public Property ZFromCAD As Double
        Get
            Return _ZFromCAD
        End Get
        Set(value As Double)
            _ZFromCAD = value
            OnPropertyChanged("ZFromCAD")
        End Set
    End Property

    Public Property IFromCAD As Double
        Get
            Return _IFromCAD
        End Get
        Set(value As Double)
            _IFromCAD = value
            OnPropertyChanged("IFromCAD")
        End Set
    End Property

    Public Property JFromCAD As Double
        Get
            Return _JFromCAD
        End Get
        Set(value As Double)
            _JFromCAD = value
            OnPropertyChanged("JFromCAD")
        End Set
    End Property

    Public Property KFromCAD As Double
        Get
            Return _KFromCAD
        End Get
        Set(value As Double)
            _KFromCAD = value
            OnPropertyChanged("KFromCAD")
        End Set
    End Property


    Public ReadOnly Property Command_XYZFile As BasisKlassen.RelayCommand.RelayCommand
        Get
            ' Built once on first access; every later read returns the same instance.
            If _Command_XYZFile Is Nothing Then
                _Command_XYZFile = New BasisKlassen.RelayCommand.RelayCommand(
                            Sub(param)

                                Try

                                    'create XYZ File project
                                    Dim path As IO.DirectoryInfo = New IO.DirectoryInfo(System.Environment.CurrentDirectory _
                                                             & "\" + "XYZCadSamples")


                                    ' Delete(True) removes the folder and everything in it. Each
                                    ' run therefore starts from an empty XYZCadSamples folder
                                    ' under the current working directory, and any files left
                                    ' there earlier are lost.
                                    If path.Exists Then path.Delete(True)
                                    path.Create()

                                    Dim pathXYZFile As String = path.FullName & "\" & "CADSlicePoint.xyz"
                                    Dim sw As New IO.StreamWriter(pathXYZFile)

                                    ' A header line comes first, followed by a single data line
                                    ' for the slice point.
                                    sw.WriteLine("XYZIJK METRIC")
                                    Dim linehelp As String = "CADSlicePoint "
                                    ' The label and the six values are joined with single spaces.
                                    ' Concatenating a Double uses the current culture, so 1.5 is
                                    ' written as "1.5" under an English culture and as "1,5" under
                                    ' a German one.
                                    linehelp &= Me.XFromCAD & " " & Me.YFromCAD & " " & Me.ZFromCAD & " " _
                                        & Me.IFromCAD & " " & Me.JFromCAD & " " & Me.KFromCAD
                                    sw.WriteLine(linehelp)

                                    ' Flush followed by Close writes out the buffered text and
                                    ' releases the file.
                                    sw.Flush()
                                    sw.Close()


                                Catch ex As Exception
                                    ' Any failure, including a folder that cannot be deleted, is
                                    ' shown as a warning; the file may then be missing or
                                    ' incomplete.
                                    System.Windows.MessageBox.Show(ex.Message, "VectorPointView - Command_XYZFile()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
                                End Try


                            End Sub,
                            Function()
                                ' Always executable; the body itself decides whether anything
                                ' happens.
                                Return True
                            End Function)
            End If
            Return _Command_XYZFile
        End Get
    End Property

    Public ReadOnly Property Command_VectorPoint As BasisKlassen.RelayCommand.RelayCommand
        Get
            If _Command_VectorPoint Is Nothing Then
                _Command_VectorPoint = New BasisKlassen.RelayCommand.RelayCommand(
                            Sub(param)

                                Try

                                    ' If Cmd or UID is missing, the action returns silently with
                                    ' no message.
                                    If Cmd Is Nothing OrElse UID Is Nothing Then Return

                                    'find command via Cmd
                                    Dim coms As Commands = Cmd.Parent
                                    ' The command is looked up again by the high and low parts of
                                    ' its UID, and Cmd is replaced with the result. The insertion
                                    ' point is then placed after that command before the new
                                    ' command is added with the FromCAD values converted by CStr,
                                    ' which also uses the current culture.
                                    Cmd = coms.FindByUniqueID(UID.Hi, UID.Lo)
                                    coms.InsertionPointAfter(Cmd)

                                    'create command
                                    Call Write.AddAVectorPointtoThePP("CADSlicePoint_VP", CStr(Me.XFromCAD), CStr(Me.YFromCAD), CStr(Me.ZFromCAD), CStr(Me.IFromCAD), CStr(Me.JFromCAD), CStr(Me.KFromCAD), Cmd)



                                Catch ex As Exception
                                    System.Windows.MessageBox.Show(ex.Message, "VectorPointView - Command_VectorPoint()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
                                End Try


                            End Sub,
                            Function()
                                Return True
                            End Function)
            End If
            Return _Command_VectorPoint
        End Get
    End Property

    Public ReadOnly Property Command_UpdateFeature As BasisKlassen.RelayCommand.RelayCommand
        Get
            If _Command_UpdateFeature Is Nothing Then
                _Command_UpdateFeature = New BasisKlassen.RelayCommand.RelayCommand(
                            Sub(param)
                                Try
                                    ' Same guard as in Command_VectorPoint: nothing happens
                                    ' without both Cmd and UID.
                                    If Cmd Is Nothing OrElse UID Is Nothing Then Return

                                    'find command via Cmd
                                    Dim coms As Commands = Cmd.Parent
                                    Cmd = coms.FindByUniqueID(UID.Hi, UID.Lo)
                                    coms.InsertionPointAfter(Cmd)

                                    'change input values
                                    Cmd.PutToolkitData(CType(XFromCAD, Object), "SliceCAD_Coord.X")
                                    ' The X value is written just above. These lines fill the
                                    ' remaining SliceCAD_Coord and SliceCAD_Vector fields from the
                                    ' matching FromCAD values, each boxed as Object.
                                    Cmd.PutToolkitData(CType(YFromCAD, Object), "SliceCAD_Coord.Y")
                                    Cmd.PutToolkitData(CType(ZFromCAD, Object), "SliceCAD_Coord.Z")
                                    Cmd.PutToolkitData(CType(IFromCAD, Object), "SliceCAD_Vector.I")
                                    Cmd.PutToolkitData(CType(JFromCAD, Object), "SliceCAD_Vector.J")
                                    Cmd.PutToolkitData(CType(KFromCAD, Object), "SliceCAD_Vector.K")

                                    'change input values
                                    Cmd.PutToolkitData(4.0, "DP1Distance")

                                    ' Compute runs after all inputs, including the fixed
                                    ' DP1Distance of 4.0, are written and before any output is
                                    ' read. This order ensures the values read below reflect the
                                    ' recomputed command.
                                    Cmd.Compute()
                                    Cmd.ReDraw()


                                    Dim test As Object
                                    test = Cmd.GetToolkitData("DP1Distance")


                                    'read output from PP 
                                    Me.X = CDbl(Cmd.GetToolkitData("SliceCAD_Coord.X"))
                                    ' Results are read back from the same fields that were
                                    ' written, and X is set just above. If CDbl cannot convert a
                                    ' value, it throws into the Catch; properties assigned before
                                    ' that point keep their new values.
                                    Me.Y = CDbl(Cmd.GetToolkitData("SliceCAD_Coord.Y"))
                                    Me.Z = CDbl(Cmd.GetToolkitData("SliceCAD_Coord.Z"))

                                    ' The direction is read back the same way, and each assignment
                                    ' raises PropertyChanged for I, J or K.
                                    Me.I = CDbl(Cmd.GetToolkitData("SliceCAD_Vector.I"))
                                    Me.J = CDbl(Cmd.GetToolkitData("SliceCAD_Vector.J"))
                                    Me.K = CDbl(Cmd.GetToolkitData("SliceCAD_Vector.K"))

                                Catch ex As Exception
                                    ' Errors from the lookup, toolkit access or conversion are
                                    ' shown in a warning box and not passed on to the caller.
                                    System.Windows.MessageBox.Show(ex.Message, "VectorPointView - Command_UpdateFeature()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
                                End Try
                            End Sub,
                            Function()
                                Return True
                            End Function)
            End If
            Return _Command_UpdateFeature
        End Get
    End Property

#End Region 'Public Properties

#Region "Methodes"

#End Region 'Methodes

#Region "INotifyPropertyChanged"


    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Overridable, so a derived class can change how notifications are raised.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

End Class
End Namespace
