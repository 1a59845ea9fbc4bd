' Wraps a ClsPCDFeature so a WPF view can bind to its name, position, direction, diameter and
' length, and raises PropertyChanged on each edit. The coordinate properties read and write
' straight through to the wrapped feature, so the feature holds the state rather than this view
' model. When a CadAccessSettingsViewModel is supplied, changes to the name, the edge or surface
' vectors, or the feature itself are copied into its settings, which are then XML-serialized to
' the settings reader's file path. Relay commands reset the values, write a vector point into the
' part program at its current command, read the direction from the current command, and flip the
' direction. The constructors set PP and PCDFeature before InitializeView runs, because it reads
' the feature and looks up the feature name in the part program.
Imports System.ComponentModel
Imports System.Windows
Imports Common.Math.WAI
Imports PCDLRN
Imports System.Xml.Serialization
Imports Common.BasisKlassen.RelayCommand
Imports Common.PCDWrapper
Imports CommunityToolkit.Diagnostics
Imports Common.CADAccessLibrary.SubClass


Namespace ViewModel
Public Class PCDFeatureView
	Implements INotifyPropertyChanged

	Private Const ConstClassName As String = "PCDFeatureView"


	''' <summary>
	''' Raised by the Name setter with the new name, and by IsAllowedInput with the text box text
	''' while the user is still typing.
	''' </summary>
	Public Event NameHasChangedEvent(ByVal ID As String)
	''' <summary>
	''' Set true by the PP setter or InitializeView when the part program has a command with this
	''' name; nothing here sets it back to false.
	''' </summary>
	Private _IsFeatureIsPresentInMR As Boolean

	''' <summary>
	''' Optional; while it is Nothing, edits change only the wrapped feature and nothing is written
	''' to the settings file.
	''' </summary>
	Private _CadSettingsView As CadAccessSettingsViewModel

	''' <summary>
	''' Every coordinate property delegates to this object, so it must be non-null before any of
	''' them is read or written.
	''' </summary>
	Private _PCDFeature As ClsPCDFeature

	Private _Image As String

	Private _Name As String

	Protected _I As Double

	''' <summary>
	''' Creates an empty feature but skips InitializeView, so no change handlers are attached and no
	''' part program lookup takes place.
	''' </summary>
	Public Sub New()
		Dim CurrentSub As String = $"{ConstClassName} - Sub New()"
		Try
			Me.PCDFeature = New ClsPCDFeature
		Catch ex As Exception
			MessageBox.Show(ex.Message, CurrentSub, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try
	End Sub

	''' <summary>
	''' CadSettingsView is assigned before InitializeView, so the Name assignment made there already
	''' updates the settings and writes the settings file.
	''' </summary>
	Public Sub New(ByVal _CadSettingsView As CadAccessSettingsViewModel, ByVal _PartProgram As PartProgram, ByVal _PCDFeature As ClsPCDFeature)
		Dim CurrentSub As String = $"ConstClassName - Sub New(1)"

		Try
			Me.CadSettingsView = _CadSettingsView
			Me.PP = _PartProgram
			Me.PCDFeature = _PCDFeature
			Me.InitializeView()
		Catch ex As Exception
			MessageBox.Show(ex.Message, CurrentSub, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try
	End Sub

	''' <summary>
	''' Without a settings view, edits stay in the feature and this class never serializes them.
	''' </summary>
	Public Sub New(ByVal _PCDFeature As ClsPCDFeature, ByVal _PartProgram As PartProgram)
		Dim CurrentSub As String = $"ConstClassName - Sub New(2)"
		Try
			Me.PP = _PartProgram
			Me.PCDFeature = _PCDFeature
			Me.InitializeView()
		Catch ex As Exception
			MessageBox.Show(ex.Message, CurrentSub, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try
	End Sub

	Public Property IsFeatureIsPresentInMR As Boolean

		Get
			Return Me._IsFeatureIsPresentInMR
		End Get
		Set(ByVal value As Boolean)
			Me._IsFeatureIsPresentInMR = value
			OnPropertyChanged("IsFeatureIsPresentInMR")
		End Set
	End Property

	Public Property CadSettingsView As CadAccessSettingsViewModel
		Get
			Return Me._CadSettingsView
		End Get
		Set(ByVal value As CadAccessSettingsViewModel)
			Me._CadSettingsView = value
		End Set
	End Property

	Public Property PCDFeature As ClsPCDFeature
		Get
			Return Me._PCDFeature
		End Get
		Set(ByVal value As ClsPCDFeature)
			Me._PCDFeature = value
		End Set
	End Property

	Public Property Image As String
		Get
			Return Me._Image
		End Get

		Set(ByVal value As String)

			Me._Image = value
			OnPropertyChanged("Image")
		End Set
	End Property

	''' <summary>
	''' Builds a new VectorPoint from Center and Vector on every read, so changing the returned
	''' object does not change the feature.
	''' </summary>
	Public ReadOnly Property VektorPunkt As VectorPoint
		Get
			Return New VectorPoint(Center, Vector)
		End Get
	End Property

	Public ReadOnly Property Center As Math.WAI.Point
		Get
			Return New Math.WAI.Point(X, Y, Z)
		End Get
	End Property

	Public ReadOnly Property Vector As Math.WAI.Vektor3
		Get
			Return New Math.WAI.Vektor3(I, J, K)
		End Get
	End Property

	Public Property Name As String
		Get
			Return Me._Name
		End Get

		Set(ByVal value As String)

			' For a ClsPCDFeatureSet the ID goes onto the wrapped feature; otherwise it goes onto
			' the settings' PCDFeature, which need not be the same object. The file is saved only
			' when a settings reader exists. The event and PropertyChanged fire even when there
			' are no settings.
			Me._Name = value

			If CadSettingsView IsNot Nothing AndAlso CadSettingsView.CadAccessSettings IsNot Nothing Then

				If TypeOf PCDFeature Is ClsPCDFeatureSet Then PCDFeature.ID = value Else Me.CadSettingsView.CadAccessSettings.PCDFeature.ID = value
				If CadSettingsView.SettingsReader IsNot Nothing Then
					Me.CadSettingsView.CadAccessSettings.XMLSerialize(CadSettingsView.SettingsReader.FilePath)
				End If

			End If
			RaiseEvent NameHasChangedEvent(value)
			OnPropertyChanged("Name")
		End Set
	End Property

	''' <summary>
	''' X through K keep no field of their own, so assigning a different PCDFeature changes all of
	''' them at once without raising PropertyChanged.
	''' </summary>
	Public Property X As Double
		Get
			Return PCDFeature.X
		End Get
		Set(ByVal value As Double)
			PCDFeature.X = value
			OnPropertyChanged("X")
		End Set
	End Property

	Public Property Y As Double
		Get
			Return PCDFeature.Y
		End Get
		Set(ByVal value As Double)
			PCDFeature.Y = value
			OnPropertyChanged("Y")
		End Set
	End Property

	Public Property Z As Double
		Get
			Return PCDFeature.Z
		End Get
		Set(ByVal value As Double)
			PCDFeature.Z = value
			OnPropertyChanged("Z")
		End Set
	End Property

	Public Property I As Double
		Get
			Return PCDFeature.I
		End Get
		Set(ByVal value As Double)
			PCDFeature.I = value
			OnPropertyChanged("I")
		End Set
	End Property

	Public Property J As Double
		Get
			Return PCDFeature.J
		End Get
		Set(ByVal value As Double)
			PCDFeature.J = value
			OnPropertyChanged("J")
		End Set
	End Property

	Public Property K As Double
		Get
			Return PCDFeature.K
		End Get
		Set(ByVal value As Double)
			PCDFeature.K = value
			OnPropertyChanged("K")
		End Set
	End Property

	Public Property _Cmd As Command

	Public Property Cmd As Command
		Get
			Return _Cmd
		End Get
		Set(ByVal value As Command)

			_Cmd = value
			OnPropertyChanged("Cmd")
		End Set
	End Property


	Protected _NormalVectorView As VectorView
	''' <summary>
	''' Exposed for binding only; GetPCDFeature and the settings code never read it.
	''' </summary>
	Public Property NormalVectorView As VectorView
		Get
			Return _NormalVectorView
		End Get
		Set(ByVal value As VectorView)
			_NormalVectorView = value
			OnPropertyChanged("NormalVectorView")
		End Set
	End Property

	Protected _EdgevectorView As VectorView
	Public Property EdgevectorView As VectorView
		Get
			Return Me._EdgevectorView
		End Get
		Set(ByVal value As VectorView)
			Me._EdgevectorView = value

			' Copies the edge vector components into the settings' I1/J1/K1 and saves them.
			' Assigning Nothing stores the field but leaves the settings untouched.
			If value IsNot Nothing AndAlso CadSettingsView IsNot Nothing AndAlso CadSettingsView.CadAccessSettings IsNot Nothing Then
				Me.CadSettingsView.CadAccessSettings.PCDFeature.I1 = value.I
				Me.CadSettingsView.CadAccessSettings.PCDFeature.J1 = value.J
				Me.CadSettingsView.CadAccessSettings.PCDFeature.K1 = value.K
				If CadSettingsView.SettingsReader IsNot Nothing Then
					Me.CadSettingsView.CadAccessSettings.XMLSerialize(CadSettingsView.SettingsReader.FilePath)
				End If

			End If
			OnPropertyChanged("EdgevectorView")
		End Set
	End Property

	Protected _SurfacevectorView As VectorView
	Public Property SurfacevectorView As VectorView
		Get
			Return _SurfacevectorView
		End Get
		Set(ByVal value As VectorView)
			_SurfacevectorView = value
			OnPropertyChanged("SurfacevectorView")
		End Set
	End Property

	Protected _SlotvectorPresenter As VectorView
	Public Property SlotvectorPresenter As VectorView
		Get
			Return _SlotvectorPresenter
		End Get
		Set(ByVal value As VectorView)
			_SlotvectorPresenter = value
			OnPropertyChanged("SlotvectorPresenter")
		End Set
	End Property

	''' <summary>
	''' I2, J2 and K2 are the components that InitializeView checks for NaN before it builds
	''' SurfacevectorView.
	''' </summary>
	Public Property I2 As Double
		Get
			Return PCDFeature.I2
		End Get
		Set(ByVal value As Double)
			PCDFeature.I2 = value
			OnPropertyChanged("I2")
		End Set
	End Property

	Public Property J2 As Double
		Get
			Return PCDFeature.J2
		End Get
		Set(ByVal value As Double)
			PCDFeature.J2 = value
			OnPropertyChanged("J2")
		End Set
	End Property

	Protected _K2 As Double
	Public Property K2 As Double
		Get
			Return PCDFeature.K2
		End Get
		Set(ByVal value As Double)
			PCDFeature.K2 = value
			OnPropertyChanged("K2")
		End Set
	End Property

	Public Property D As Double
		Get
			Return PCDFeature.D
		End Get
		Set(ByVal value As Double)
			PCDFeature.D = value
			OnPropertyChanged("D")
		End Set
	End Property

	Public Property L As Double
		Get
			Return PCDFeature.L
		End Get
		Set(ByVal value As Double)
			PCDFeature.L = value
			OnPropertyChanged("L")
		End Set
	End Property

	''' <summary>
	''' Created only in InitializeView, around the part program command whose name matches the
	''' feature ID.
	''' </summary>
	Public Property WCommand As ClsCommandWrapper

	Public Property _Result As String

	Public Property Result As String
		Get
			Return _Result
		End Get
		Set(ByVal value As String)
			_Result = value
			OnPropertyChanged("Result")
		End Set
	End Property

	''' <summary>
	''' Starts at -1 converted to the enum type, which is not necessarily one of its named members.
	''' </summary>
	Public Property CADResult As ENUM_CAD_RESULT = -1

	Public Property PP As PartProgram
		Get
			Return _PP
		End Get
		Set(ByVal value As PartProgram)
			_PP = value
			' The lookup uses the current Name, so assigning PP before Name is set searches with
			' Nothing.
			If _PP IsNot Nothing Then
				If _PP.Commands.Item(Name) IsNot Nothing Then
					Me.IsFeatureIsPresentInMR = True
				End If
			End If
			OnPropertyChanged("PP")
		End Set
	End Property

	Private _PP As PartProgram

	''' <summary>
	''' Returns the direction (I, J, K). On an error the vector built on the first line is still
	''' returned.
	''' </summary>
	Public Function GetSectionCutVector() As Vektor3

		Dim subVektor As New Vektor3(I, J, K)

		Dim CurrentSub As String = $"{ConstClassName} - {NameOf(GetSectionCutVector)}"

		Try

			If (Cmd IsNot Nothing) Then

				Select Case Cmd.Type

					Case OBTYPE.OBFIX, OBTYPE.OBPOINT
						subVektor = New Vektor3(I, J, K)

				End Select

			End If

		Catch ex As Exception
			MessageBox.Show(ex.Message, CurrentSub, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try

		Return subVektor
	End Function

	''' <summary>
	''' Builds a detached copy of the current values. Edge and surface vectors are copied only when
	''' their views exist; otherwise they keep the defaults of a new ClsPCDFeature. On an error the
	''' partly filled copy is returned.
	''' </summary>
	Public Function GetPCDFeature() As ClsPCDFeature

		Dim obj As New ClsPCDFeature

		Dim CurrentSub As String = $"{ConstClassName} - {NameOf(GetPCDFeature)}"

		Try

			obj.X = X
			obj.Y = Y
			obj.Z = Z
			obj.I = I
			obj.J = J
			obj.K = K
			obj.ID = Name
			obj.D = D
			obj.L = L



			If (Me.EdgevectorView IsNot Nothing) Then
				obj.I1 = Me.EdgevectorView.Vector.I
				obj.J1 = Me.EdgevectorView.Vector.J
				obj.K1 = Me.EdgevectorView.Vector.K
			End If

			If (Me.SurfacevectorView IsNot Nothing) Then
				obj.I2 = Me.SurfacevectorView.Vector.I
				obj.J2 = Me.SurfacevectorView.Vector.J
				obj.K2 = Me.SurfacevectorView.Vector.K
			End If

        Catch ex As Exception
			MessageBox.Show(ex.Message, CurrentSub, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try

		Return obj
	End Function

	''' <summary>
	''' Returns this same instance, not a copy.
	''' </summary>
	Public Function GetPCDFeatureView() As PCDFeatureView

		Return Me

	End Function

	Public Function InitializeView() As Boolean

		Dim returns As Boolean = False

		Dim CurrentSub As String = $"{ConstClassName} - {NameOf(InitializeView)}"

		Try

			' Assigning the feature's values back through the setters raises PropertyChanged for
			' each one. Name also pushes the ID into the settings and saves them.
			Me.X = PCDFeature.X
			Me.Y = PCDFeature.Y
			Me.Z = PCDFeature.Z
			Me.I = PCDFeature.I
			Me.J = PCDFeature.J
			Me.K = PCDFeature.K
			Me.Name = PCDFeature.ID
			Me.L = PCDFeature.L
			Me.D = PCDFeature.D
			' Each call adds another handler, so calling this twice doubles every settings write.
			AddHandler PCDFeature.PropertyChanged, AddressOf OnPCDFeaturePropertyChanged

			' A NaN I1 means the feature has no edge vector. In that case EdgevectorView stays
			' Nothing and edge changes are never saved.
			If Not Double.IsNaN(PCDFeature.I1) Then
				Me.EdgevectorView = New VectorView(PCDFeature.EdgeVektor)

				AddHandler EdgevectorView.VectorChanged, AddressOf OnEdgeVectorChanged
			End If

			If (Not Double.IsNaN(PCDFeature.I2)) Then
				Me.SurfacevectorView = New VectorView(PCDFeature.SurfaceVektor)

				AddHandler SurfacevectorView.VectorChanged, AddressOf OnSurfaceVectorChanged
			End If
			If PP IsNot Nothing Then
				' If the part program has a command named like the feature, it is wrapped and the
				' feature is flagged as present.
				Dim tmpCmd = PP.Commands.Item(Name)
				If tmpCmd IsNot Nothing Then

					WCommand = New ClsCommandWrapper(tmpCmd, Nothing)
					Me.IsFeatureIsPresentInMR = True

				End If
			End If
			' Set before the image choice, so True means the feature copy, the handlers and the
			' lookup all succeeded.
			returns = True

			' Only GENERIC_CONSTRUCTION gets an image; other feature types leave Image unchanged.
			Select Case PCDFeature.FeatureType
				Case "GENERIC_CONSTRUCTION"
					Image = "/CSVToPCDConverter;component/Images/AddConstLine.png"
			End Select

		Catch ex As Exception
			MessageBox.Show(ex.Message, CurrentSub, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try

		Return returns
	End Function

	''' <summary>
	''' Stores the new edge vector on the feature, puts the feature into the PCDFeatureSet or
	''' PCDFeature slot of the settings by its runtime type, and saves when a reader exists.
	''' </summary>
	Private Sub OnEdgeVectorChanged(ByVal sender As Object, ByVal e As VectorView.VectorChangedEventArgs)

		If e.NewVector IsNot Nothing AndAlso CadSettingsView IsNot Nothing AndAlso CadSettingsView.CadAccessSettings IsNot Nothing Then

			Me.PCDFeature.EdgeVektor = e.NewVector
			If TypeOf PCDFeature Is ClsPCDFeatureSet Then CadSettingsView.CadAccessSettings.PCDFeatureSet = PCDFeature Else CadSettingsView.CadAccessSettings.PCDFeature = PCDFeature
			If CadSettingsView.SettingsReader IsNot Nothing Then
				CadSettingsView.CadAccessSettings.XMLSerialize(CadSettingsView.SettingsReader.FilePath)

			End If
		End If
	End Sub

	''' <summary>
	''' Same flow as OnEdgeVectorChanged, but for the surface vector.
	''' </summary>
	Private Sub OnSurfaceVectorChanged(ByVal sender As Object, ByVal e As VectorView.VectorChangedEventArgs)

		If e.NewVector IsNot Nothing AndAlso CadSettingsView IsNot Nothing AndAlso CadSettingsView.CadAccessSettings IsNot Nothing Then

			Me.PCDFeature.SurfaceVektor = e.NewVector
			If TypeOf PCDFeature Is ClsPCDFeatureSet Then CadSettingsView.CadAccessSettings.PCDFeatureSet = PCDFeature Else CadSettingsView.CadAccessSettings.PCDFeature = PCDFeature
			If CadSettingsView.SettingsReader IsNot Nothing Then
				CadSettingsView.CadAccessSettings.XMLSerialize(CadSettingsView.SettingsReader.FilePath)

			End If
		End If
	End Sub

	''' <summary>
	''' Whenever the wrapped feature reports a change, the whole feature is copied into its settings
	''' slot and saved, so edits made through X to L are persisted.
	''' </summary>
	Private Sub OnPCDFeaturePropertyChanged(ByVal sender As Object, ByVal e As ClsPCDFeature.PropertyChangedEventArgs)

		If e.ChangedProperty IsNot Nothing AndAlso CadSettingsView IsNot Nothing AndAlso CadSettingsView.CadAccessSettings IsNot Nothing Then

			If TypeOf PCDFeature Is ClsPCDFeatureSet Then CadSettingsView.CadAccessSettings.PCDFeatureSet = PCDFeature Else CadSettingsView.CadAccessSettings.PCDFeature = PCDFeature
			If CadSettingsView.SettingsReader IsNot Nothing Then
				CadSettingsView.CadAccessSettings.XMLSerialize(CadSettingsView.SettingsReader.FilePath)

			End If
		End If
	End Sub

	''' <summary>
	''' Key handler that reports the text box's current text through NameHasChangedEvent without
	''' assigning Name. A source that is not a TextBox reports an empty string.
	''' </summary>
	Public Sub IsAllowedInput(ByVal sender As Object, ByVal e As Input.KeyEventArgs)

		Dim originalSource = TryCast(e.OriginalSource, Controls.TextBox)

		Dim currentID As String = If(originalSource IsNot Nothing, originalSource.Text, String.Empty)
		RaiseEvent NameHasChangedEvent(currentID)
	End Sub

	Private _Command_ResetFeature As RelayCommand


	''' <summary>
	''' Created on first access and reused afterwards; it can always execute.
	''' </summary>
	Public ReadOnly Property Command_ResetFeature As RelayCommand
		Get
			If (_Command_ResetFeature Is Nothing) Then
				_Command_ResetFeature = New RelayCommand(Sub(o) Execute_ResetFeature(), Function(o) True)
			End If

			Return _Command_ResetFeature
		End Get
	End Property

	Private _Command_WriteFeature As RelayCommand


	Public ReadOnly Property Command_WriteFeature As RelayCommand
		Get
			If (_Command_WriteFeature Is Nothing) Then
				_Command_WriteFeature = New RelayCommand(Sub(o) Execute_WriteFeature(), Function(o) True)
			End If

			Return _Command_WriteFeature
		End Get
	End Property


	Private _Command_ReadSurfaceVektor As RelayCommand


	''' <summary>
	''' Can execute only while the part program's current command is a feature; see
	''' CanExecute_ReadSurfaceVektor.
	''' </summary>
	Public ReadOnly Property Command_ReadSurfaceVektor As RelayCommand
		Get
			If (_Command_ReadSurfaceVektor Is Nothing) Then
				_Command_ReadSurfaceVektor = New RelayCommand(Sub(o) Execute_ReadSurfaceVektor(), Function(o) CanExecute_ReadSurfaceVektor())
			End If

			Return _Command_ReadSurfaceVektor
		End Get
	End Property


	Private _Command_FlipSurfaceVektor As RelayCommand


	Public ReadOnly Property Command_FlipSurfaceVektor As RelayCommand
		Get
			If (_Command_FlipSurfaceVektor Is Nothing) Then
				_Command_FlipSurfaceVektor = New RelayCommand(Sub(o) Execute_FlipSurfaceVektor(), Function(o) True)
			End If

			Return _Command_FlipSurfaceVektor
		End Get
	End Property

#Region "INotifyPropertyChanged Members"

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' Overridable so a subclass can intercept every change notification.
	''' </summary>
	Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
	End Sub

#End Region

#Region "Class Methods for commands"


	''' <summary>
	''' resets the featureview
	''' </summary>
	Private Sub Execute_ResetFeature()

		Try

			' Clears the name, position, direction and result. D, L and the edge and surface
			' vectors keep their values. Clearing the name also saves the settings when they are
			' present.
			Name = String.Empty
			X = 0.0
			Y = 0.0
			Z = 0.0
			I = 0.0
			J = 0.0
			K = 0.0
			Result = String.Empty


		Catch ex As Exception
			MessageBox.Show(ex.Message, $"PCDFeatureView - {NameOf(Command_ResetFeature)}()", MessageBoxButton.OK, MessageBoxImage.Warning)

		End Try

	End Sub
	''' <summary>
	''' writes feature to pcdmr
	''' </summary>
	Private Sub Execute_WriteFeature()

		Try

			Dim currcmd As Command

			If PP Is Nothing Then
				' Used only when no part program was given: the "AppPcd" application resource
				' supplies the active part program. The program found is kept in PP, which reruns
				' the name lookup.
				Dim ActiveApp As PCDLRN.Application = TryCast(System.Windows.Application.Current.TryFindResource("AppPcd"), PCDLRN.Application)
				If ActiveApp Is Nothing Then
					Throw New Exception("PCD is nothing")
				End If

				PP = ActiveApp.ActivePartProgram
				If PP Is Nothing Then
					Throw New Exception("PP is nothing")
				End If
			End If

			Dim commands = PP.Commands
			If commands Is Nothing Then
				Throw New Exception("cmds Is Nothing")
			End If

			' The current command is the insertion point passed to the write helper, together with
			' the name, position and direction.
			currcmd = commands.CurrentCommand
			If currcmd Is Nothing Then
				Throw New Exception("cmd Is Nothing")
			End If

			'write point

			Write.AddAVectorPointtoThePP(Name, X, Y, Z, I, J, K, currcmd)

		Catch ex As Exception
			MessageBox.Show(ex.Message, $"PCDFeatureView - {NameOf(Command_WriteFeature)}()", MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try

	End Sub

	Private Sub Execute_ReadSurfaceVektor()

		Dim CurrentSub As String = $"{ConstClassName} - {NameOf(Command_ReadSurfaceVektor)}"

		Try
			' Without a part program the command silently does nothing.
			If (Me.PP Is Nothing) Then
				Exit Sub
			End If

			Dim cmd As Command = Me.PP.Commands.CurrentCommand
			' Fixed and point features give their direction through the FT_SPAR_N fields, and
			' other features through the FT_HAND fields. A command that is not a feature ends in a
			' message box that shows its type.
			If (cmd.IsFeature) Then

				Select Case cmd.Type

					Case OBTYPE.OBFIX, OBTYPE.OBPOINT

						Me.I = CDbl(cmd.GetFieldValue(ENUM_FIELD_TYPES.FT_SPAR_NX))
						Me.J = CDbl(cmd.getfieldvalue(ENUM_FIELD_TYPES.FT_SPAR_NY))
						Me.K = CDbl(cmd.getfieldvalue(ENUM_FIELD_TYPES.FT_SPAR_NZ))
					Case Else
						Me.I = CDbl(cmd.getfieldvalue(ENUM_FIELD_TYPES.FT_HAND_X))
						Me.J = CDbl(cmd.getfieldvalue(ENUM_FIELD_TYPES.FT_HAND_Y))
						Me.K = CDbl(cmd.getfieldvalue(ENUM_FIELD_TYPES.FT_HAND_Z))
				End Select

			Else
				Throw New Exception("The selected Cmd is not supported :" + cmd.Type.ToString())

			End If


		Catch ex As Exception
			MessageBox.Show(ex.Message, CurrentSub, MessageBoxButton.OK, MessageBoxImage.Warning)

		End Try
	End Sub

	''' <summary>
	''' Checks the part program, its command list and the current command before testing IsFeature,
	''' so the button disables itself instead of failing.
	''' </summary>
	Private Function CanExecute_ReadSurfaceVektor() As Boolean

		If (Me.PP IsNot Nothing AndAlso Me.PP.Commands IsNot Nothing) Then
			Dim cmd As Command = Me.PP.Commands.CurrentCommand
			If (cmd IsNot Nothing) AndAlso (cmd.IsFeature) Then
				Return True
			End If
		End If

		Return False

	End Function

	''' <summary>
	''' flips the direction of the featurevector
	''' </summary>
	Private Sub Execute_FlipSurfaceVektor()

		Dim CurrentSub As String = $"{ConstClassName} - {NameOf(Command_FlipSurfaceVektor)}"

		Try
			' Negating each component reverses the direction, for example (0, 0, 1) becomes (0, 0,
			' -1). Each assignment goes through a setter, so PropertyChanged fires three times.
			Me.I *= -1
			Me.J *= -1
			Me.K *= -1

		Catch ex As Exception
			MessageBox.Show(ex.Message, CurrentSub, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try

	End Sub

#End Region

End Class

End Namespace
