' Wraps one feature set of a PCDLRN part program for WPF binding. The parameterised constructor
' stores the settings and part program and builds one editable PCDFeatureView from the set's
' single feature. InitializeView then wraps every feature of the set in its own view, picks four
' of them by fixed name, derives CutVector from their vectors, and publishes all views through an
' ObservableCollection and a ListCollectionView. Lazily created commands act only on the editable
' view: clear it, flip its vector, copy a vector from the part program's current command, or hand
' it to Write together with that command. Failures are reported in warning message boxes instead
' of being thrown to the caller.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.Math

Namespace ViewModel
    Public Class ClsPCDFeatureSetPresenter
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Prefix for DoFunctionName, which becomes the caption of every warning box this class
        ''' shows, so the user can tell which member failed.
        ''' </summary>
        Private Const ConstClassName As String = "ClsPCDFeatureSetPresenter"

        ''' <summary>
        ''' Created only at the end of a successful InitializeView; it stays Nothing after the
        ''' parameterless constructor or when initialisation throws earlier.
        ''' </summary>
        Public Property LCV_PCDFeatures As ListCollectionView
        Public Property ObservableCollectionPCDFeaturePresenter As ObservableCollection(Of PCDFeatureView)

        ''' <summary>
        ''' Both fields are assigned only by the parameterised constructor; the commands read PP on
        ''' every execution and CanExecute check.
        ''' </summary>
        Private ReadOnly CadSettingsView As CadAccessSettingsViewModel
        Private ReadOnly PP As PCDLRN.PartProgram


        ''' <summary>
        ''' Leaves every field and property Nothing, so the write and read commands report as not
        ''' executable and reset or flip end in a caught NullReferenceException.
        ''' </summary>
        Public Sub New()
            Dim DoFunctionName As String = $"{ConstClassName} - Sub New()"
        End Sub

        ''' <summary>
        ''' PP and PCDFeatureSet must be assigned before InitializeView, which reads both; if any
        ''' step throws, the warning is shown and the object stays partly built rather than failing
        ''' construction.
        ''' </summary>
        Public Sub New(_CadSettingsView As CadAccessSettingsViewModel, _PartProgram As PCDLRN.PartProgram, _PCDFeatureSet As ClsPCDFeatureSet)
            Dim DoFunctionName As String = $"{ConstClassName} - Sub New(1)"
            Try
                Me.CadSettingsView = _CadSettingsView
                Me.PP = _PartProgram
                Me.PCDFeatureSet = _PCDFeatureSet
                ' This view is separate from the per-feature views built in InitializeView and is
                ' the only one the commands edit; it is the only place the settings view model is
                ' passed on.
                Me.PCDFeatureView = New PCDFeatureView(Me.CadSettingsView, Me.PP, _PCDFeatureSet.GetPCDFeature)

                InitializeView()
            Catch ex As Exception
                MessageBox.Show(ex.Message, DoFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Property PCDFeatureView As PCDFeatureView
        Public Property PCDFeatureSet As ClsPCDFeatureSet
        Public Property MoveLineUpPresenter As PCDFeatureView
        Public Property MoveLineDownPresenter As PCDFeatureView
        Public Property FinalMoveLinePresenter As PCDFeatureView
        Public Property PFRetractCFPrehitLinePresenter As PCDFeatureView
        Public Property CutVector As Math.WAI.Vektor3

        ''' <summary>
        ''' Returns True only when every step through the collection view succeeded; the constructor
        ''' ignores the result, so failure is visible only through the message box and the Nothing
        ''' collections.
        ''' </summary>
        Private Function InitializeView() As Boolean
            Dim DoFunctionName As String = $"{ConstClassName} - {NameOf(InitializeView)}"
            Dim ReturnValue As Boolean = False

            Try
                Dim PCDFeatureViewList As New List(Of PCDFeatureView)
                ' Each feature gets a fresh view built with the two-argument constructor, without
                ' the settings view model.
                For Each OB In Me.PCDFeatureSet.PCDFeatures
                    Dim PCDFeature As New PCDFeatureView(OB, Me.PP)
                    PCDFeatureViewList.Add(PCDFeature)
                Next
                ' SingleOrDefault yields Nothing when no view has the name, but throws when two
                ' share it; that exception is caught and stops initialisation before the
                ' collections exist.
                Me.MoveLineUpPresenter = PCDFeatureViewList.Where(Function(x) x.Name = "SCP_MOVELINEUP").SingleOrDefault
                Me.MoveLineDownPresenter = PCDFeatureViewList.Where(Function(x) x.Name = "SCP_MOVELINEDOWN").SingleOrDefault
                Me.FinalMoveLinePresenter = PCDFeatureViewList.Where(Function(x) x.Name = "SCP_FINALMOVELINE").SingleOrDefault
                Me.PFRetractCFPrehitLinePresenter = PCDFeatureViewList.Where(Function(x) x.Name = "SCP_PFRETRACTCFPREHITLINE").SingleOrDefault

                ' Both FinalMoveLine and PFRetractCFPrehitLine views must exist here; if either is
                ' Nothing, reading Vector throws and the rest of InitializeView is skipped.
                Me.CutVector = Math.WAI.Structures.Vektor3.Cross(Me.FinalMoveLinePresenter.Vector, Me.PFRetractCFPrehitLinePresenter.Vector)

                'nur wenn dieser Cmd vorhanden Cutvector neu bestimmen
                If Not Me.MoveLineUpPresenter Is Nothing Then Me.CutVector = Math.WAI.Structures.Vektor3.Cross(Me.FinalMoveLinePresenter.Vector, Me.MoveLineUpPresenter.Vector)

                'Collectionview instanziieren
                Me.ObservableCollectionPCDFeaturePresenter = New ObservableCollection(Of PCDFeatureView)(PCDFeatureViewList)
                ' The ListCollectionView wraps the ObservableCollection, so items added or removed
                ' through that collection appear in bound controls; sorting, grouping or filtering
                ' belongs on this view.
                Me.LCV_PCDFeatures = New ListCollectionView(Me.ObservableCollectionPCDFeaturePresenter)

                ReturnValue = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, DoFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ReturnValue
        End Function

#Region "Commands"
        ''' <summary>
        ''' Backing field for lazy creation: the command is built on first access and the same
        ''' instance is returned afterwards, so bound controls keep one command object.
        ''' </summary>
        Private _Command_ResetFeature As RelayCommand.RelayCommand
        Public ReadOnly Property Command_ResetFeature As RelayCommand.RelayCommand
            Get
                If _Command_ResetFeature Is Nothing Then
                    _Command_ResetFeature = New RelayCommand.RelayCommand(Sub()
                                                                              Dim DoFunctionName As String = $"{ConstClassName} - {NameOf(Command_ResetFeature)}"
                                                                              Try
                                                                                  ' Clears only the editable view; the per-feature
                                                                                  ' views in the collection keep their values.
                                                                                  ' CanExecute is constantly True, so with a Nothing
                                                                                  ' PCDFeatureView the click ends in the warning box.
                                                                                  Me.PCDFeatureView.Name = String.Empty
                                                                                  Me.PCDFeatureView.X = 0.0
                                                                                  Me.PCDFeatureView.Y = 0.0
                                                                                  Me.PCDFeatureView.Z = 0.0
                                                                                  Me.PCDFeatureView.I = 0.0
                                                                                  Me.PCDFeatureView.J = 0.0
                                                                                  Me.PCDFeatureView.K = 0.0
                                                                                  Me.PCDFeatureView.Result = String.Empty
                                                                              Catch ex As Exception
                                                                                  MessageBox.Show(ex.Message, DoFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                              End Try

                                                                          End Sub, Function() (True))
                End If
                Return _Command_ResetFeature
            End Get
        End Property

        ''' <summary>
        ''' Same lazy pattern; this command passes the editable view's data to the part program.
        ''' </summary>
        Private _Command_WriteFeature As RelayCommand.RelayCommand
        Public ReadOnly Property Command_WriteFeature As RelayCommand.RelayCommand
            Get
                If _Command_WriteFeature Is Nothing Then
                    _Command_WriteFeature = New RelayCommand.RelayCommand(Sub()
                                                                              Dim DoFunctionName As String = $"{ConstClassName} - {NameOf(Command_WriteFeature)}"
                                                                              Try
                                                                                  ' The part program's current command is read at
                                                                                  ' execution time, not at creation, so the user's
                                                                                  ' latest selection is used.
                                                                                  Dim Cmd = Me.PP.Commands.CurrentCommand
                                                                                  ' Turns a missing current command into a readable
                                                                                  ' message in the catch block instead of passing
                                                                                  ' Nothing to Write.
                                                                                  If Cmd Is Nothing Then Throw New Exception("Cmd Is Nothing")

                                                                                  ' Passes name, position X/Y/Z and vector I/J/K of
                                                                                  ' the editable view plus the current command; the
                                                                                  ' view's Result field is not passed.
                                                                                  Write.AddAVectorPointtoThePP(Me.PCDFeatureView.Name, Me.PCDFeatureView.X, Me.PCDFeatureView.Y, Me.PCDFeatureView.Z, Me.PCDFeatureView.I, Me.PCDFeatureView.J, Me.PCDFeatureView.K, Cmd)

                                                                              Catch ex As Exception
                                                                                  MessageBox.Show(ex.Message, DoFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                              End Try
                                                                          End Sub, Function()
                                                                                       ' Enabled only when a part program is set, it has a
                                                                                       ' current command, and that command is a feature;
                                                                                       ' any missing link returns False.
                                                                                       If Not Me.PP Is Nothing Then
                                                                                           Dim Cmd = Me.PP.Commands.CurrentCommand
                                                                                           If Not Cmd Is Nothing Then
                                                                                               If Cmd.IsFeature Then
                                                                                                   Return True
                                                                                               End If
                                                                                           End If
                                                                                       End If
                                                                                       Return False
                                                                                   End Function)
                End If

                Return _Command_WriteFeature
            End Get
        End Property

        Private _Command_ReadSurfaceVektor As RelayCommand.RelayCommand
        Public ReadOnly Property Command_ReadSurfaceVektor As RelayCommand.RelayCommand
            Get
                If _Command_ReadSurfaceVektor Is Nothing Then
                    _Command_ReadSurfaceVektor = New RelayCommand.RelayCommand(Sub()
                                                                                   Dim DoFunctionName As String = $"{ConstClassName} - {NameOf(Command_ReadSurfaceVektor)}"

                                                                                   Try
                                                                                       ' Unlike the write command there is no Nothing check
                                                                                       ' here; the CanExecute function is what keeps a
                                                                                       ' missing current command from reaching
                                                                                       ' Cmd.IsFeature.
                                                                                       Dim Cmd As PCDLRN.Command = Me.PP.Commands.CurrentCommand
                                                                                       If Cmd.IsFeature Then
                                                                                           ' The two linear movement plane types keep their
                                                                                           ' vector in the VFY1 to VFY3 fields; every other
                                                                                           ' feature type is read from VFYX, VFYY and VFYZ.
                                                                                           ' Each value is read at index 0.
                                                                                           Select Case Cmd.Type
                                                                                               Case PCDLRN.OBTYPE.FEAT_LIN_MOVEMENT_PLANE_SP,
                                                                                               PCDLRN.OBTYPE.FEAT_LIN_MOVEMENT_PLANE
                                                                                                   'Read Vektor values from current cmd 
                                                                                                   Me.PCDFeatureView.I = Cmd.GetFieldValue(PCDLRN.ENUM_FIELD_TYPES.VFY1, 0)
                                                                                                   Me.PCDFeatureView.J = Cmd.GetFieldValue(PCDLRN.ENUM_FIELD_TYPES.VFY2, 0)
                                                                                                   Me.PCDFeatureView.K = Cmd.GetFieldValue(PCDLRN.ENUM_FIELD_TYPES.VFY3, 0)
                                                                                               Case Else
                                                                                                   'Read Vektor values from current cmd 
                                                                                                   Me.PCDFeatureView.I = Cmd.GetFieldValue(PCDLRN.ENUM_FIELD_TYPES.VFYX, 0)
                                                                                                   Me.PCDFeatureView.J = Cmd.GetFieldValue(PCDLRN.ENUM_FIELD_TYPES.VFYY, 0)
                                                                                                   Me.PCDFeatureView.K = Cmd.GetFieldValue(PCDLRN.ENUM_FIELD_TYPES.VFYZ, 0)
                                                                                           End Select


                                                                                       Else
                                                                                           ' Reached only by non-feature commands; the message
                                                                                           ' names the command type so the user sees why
                                                                                           ' nothing was read.
                                                                                           Throw New Exception($"The selected Cmd is not supported :{Cmd.Type.ToString}")
                                                                                       End If
                                                                                   Catch ex As Exception
                                                                                       MessageBox.Show(ex.Message, DoFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                   End Try
                                                                               End Sub, Function()
                                                                                            ' Same enabling rule as the write command: part
                                                                                            ' program set, current command present and a
                                                                                            ' feature.
                                                                                            If Not Me.PP Is Nothing Then
                                                                                                Dim Cmd = Me.PP.Commands.CurrentCommand
                                                                                                If Not Cmd Is Nothing Then
                                                                                                    If Cmd.IsFeature Then
                                                                                                        Return True
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                            Return False
                                                                                        End Function)
                End If

                Return _Command_ReadSurfaceVektor
            End Get
        End Property


        ''' <summary>
        ''' Same lazy pattern; this command reverses the editable view's vector.
        ''' </summary>
        Private _Command_FlipSurfaceVektor1 As RelayCommand.RelayCommand
        Public ReadOnly Property Command_FlipSurfaceVektor1 As RelayCommand.RelayCommand
            Get
                If _Command_FlipSurfaceVektor1 Is Nothing Then
                    _Command_FlipSurfaceVektor1 = New RelayCommand.RelayCommand(Sub()
                                                                                    Dim DoFunctionName As String = $"{ConstClassName} - {NameOf(Command_FlipSurfaceVektor1)}"

                                                                                    Try
                                                                                        'VectorValues flippen 
                                                                                        Me.PCDFeatureView.I *= -1.0
                                                                                        Me.PCDFeatureView.J *= -1.0
                                                                                        Me.PCDFeatureView.K *= -1.0

                                                                                    Catch ex As Exception
                                                                                        MessageBox.Show(ex.Message, DoFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                    End Try
                                                                                End Sub, Function() (True))
                End If

                Return _Command_FlipSurfaceVektor1
            End Get
        End Property


#End Region

        ''' <summary>
        ''' Binding engines subscribe here; within this class only OnPropertyChanged raises the
        ''' event.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Raises PropertyChanged with the given name as is; being Overridable, derived classes can
        ''' add handling before or after raising.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class
End Namespace
