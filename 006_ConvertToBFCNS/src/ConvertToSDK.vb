Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.Windows

Imports RshDllNet
Imports RshKernel.Feature

Imports Common.ProcessINSFile
Imports Common.AssistClass
Imports Common.CommonEnumerations.DokCls

Imports ConvertToBFC_NS.ClsCSVFeature2CADFileData

Public Class ConvertToSDK
 ''' <summary>
 ''' Numeric format for direction components written back to CSV: seven decimals, so 0.70710678
 ''' becomes "0.7071068", while coordinates, sizes and tolerance limits use "F3".
 ''' </summary>
 Private Const VECTORFORMAT = "F7"

 ''' <summary>
 ''' One license object shared by all instances; WriteBFCFile and LoadBFCFile create it on first use
 ''' and call ActiveLastLicense again before every save or load.
 ''' </summary>
 Private Shared SDKLicense As RshKernel.Security.MLicense
 Private _NotSupportedTolItems As ProcessINSFile.CSV_TOLS

 ''' <summary>
 ''' Creates the per-instance collections; NotSupportedTolItems must exist before Fill_MMFeature
 ''' runs, because that method adds unmapped tolerance items to it.
 ''' </summary>
 Public Sub New()
  NotSupportedTolItems = New ProcessINSFile.CSV_TOLS
  Try
   SupportedFeaturesList = New List(Of String)

  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  New()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try
 End Sub

 ''' <summary>
 ''' Tolerance items whose Type Fill_MMFeature cannot map to a setting key. Only the first item of
 ''' each Type is kept, because FindByType is checked before Add.
 ''' </summary>
 Public Property NotSupportedTolItems As ProcessINSFile.CSV_TOLS
  Get
   Return _NotSupportedTolItems
  End Get

  Set(value As ProcessINSFile.CSV_TOLS)
   _NotSupportedTolItems = value
  End Set
 End Property

 ''' <summary>
 ''' Strategy codes converted so far by this instance. Nothing here clears it, so repeated
 ''' conversions accumulate, and each code is added once through the IndexOf check.
 ''' </summary>
 Property SupportedFeaturesList As List(Of String)
 ''' <summary>
 ''' Strategy codes met without a converter. Shared, and recreated at the start of
 ''' ConvertICSVFeatureList; WriteBFCFile joins it into a trace line, so it must have been created
 ''' before then.
 ''' </summary>
 Shared Property UnsupportedFeatureTypeList As List(Of String)
 ''' <summary>
 ''' Plane surface points from "VWG___" features, keyed by feature name. Shared, reset in
 ''' ConvertICSVFeatureList, and read by Assign_SectionCutPlane when AC and Bx resolve an Orient
 ''' name.
 ''' </summary>
 Shared Property PlaneDictionary As Dictionary(Of String, MMF_SurfacePoint)
 ''' <summary>
 ''' File name that Fill_CSVFeatureFromMMFeature and Fill_CSVFeature write into CSVFullFileName of
 ''' every CSV feature built from SDK data; ConvertBFCToCSVFeatures sets it before converting.
 ''' </summary>
 Property BFCFileName As String

 ''' <summary>
 ''' Saves the features to a BFC file, then loads that file into a second list only to trace the
 ''' loaded count and names next to the saved count. A count mismatch is only traced, not reported.
 ''' Any exception shows a message and gives False. This includes a failure to join
 ''' UnsupportedFeatureTypeList when ConvertICSVFeatureList has not run yet, even though the file
 ''' has already been saved by then.
 ''' </summary>
 Shared Function WriteBFCFile(ByVal sBFCFilename As String, ByVal IMMFeatures As List(Of RshKernel.Feature.IMMFeature)) As Boolean
  Dim bSuccess As Boolean = False

  Try
   If SDKLicense Is Nothing Then
    SDKLicense = New RshKernel.Security.MLicense
   End If
   SDKLicense.ActiveLastLicense()
   Trace.WriteLine("WriteBFCFile :  SDKLicense.ActiveLastLicense()")

   Dim BFCStatic As New MMFeatureStatic
   ' The third argument is passed as Nothing here, as in every SaveBFC and LoadBFC call in this
   ' class.
   BFCStatic.SaveBFC(sBFCFilename, IMMFeatures, Nothing)
   Trace.WriteLine("WriteBFCFile : sBFCFilename = " & sBFCFilename)
   Dim unsupportedTypeString As String
   unsupportedTypeString = String.Join(", ", UnsupportedFeatureTypeList.ToArray())
   Trace.WriteLine("WriteBFCFile : Unsupported Types = " & unsupportedTypeString)
   Trace.WriteLine("WriteBFCFile : SaveBFC Count = " & IMMFeatures.Count)
   ' A fresh list and a fresh MMFeatureStatic are used so that the trace shows what was read back
   ' from the file, not the list held in memory.
   Dim IMMFeatures2 As New List(Of RshKernel.Feature.IMMFeature)
   Dim BFCStatic2 As New MMFeatureStatic
   BFCStatic2.LoadBFC(sBFCFilename, IMMFeatures2, Nothing)
   Trace.WriteLine("WriteBFCFile : LoadBFC Count = " & IMMFeatures2.Count)
   For Each item In IMMFeatures2
    Trace.WriteLine(item.GetName)
   Next

   Trace.WriteLine("WriteBFCFile : Done")

   bSuccess = True
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  WriteBFCFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return bSuccess
 End Function

 ''' <summary>
 ''' Loads all features of a BFC file into a new list after activating the license. Returns Nothing,
 ''' not an empty list, when loading throws, so callers must test for Nothing before iterating.
 ''' </summary>
 Shared Function LoadBFCFile(ByVal sBFCFilename As String) As List(Of RshKernel.Feature.IMMFeature)
  Dim IMMFeatureList As List(Of RshKernel.Feature.IMMFeature) = Nothing

  Try
   If SDKLicense Is Nothing Then
    SDKLicense = New RshKernel.Security.MLicense
   End If
   SDKLicense.ActiveLastLicense()

   Dim IMMFeatures As New List(Of RshKernel.Feature.IMMFeature)
   Dim BFCStatic As New MMFeatureStatic
   BFCStatic.LoadBFC(sBFCFilename, IMMFeatures, Nothing)
   Trace.WriteLine("WriteBFCFile : LoadBFC - Count=" & IMMFeatures.Count)
   For Each item In IMMFeatures
    Trace.WriteLine(item.GetName)
   Next
   Trace.WriteLine("WriteBFCFile : Done")

   ' The list is handed out only after LoadBFC and the trace loop have finished, so a load that
   ' throws part way never reaches the caller.
   IMMFeatureList = IMMFeatures

  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  WriteBFCFile()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return IMMFeatureList
 End Function

 ''' <summary>
 ''' Converts a CSV feature collection into SDK features in input order. Plain CSV features go
 ''' through ConvertCSVFeatureToBFC, which adds them to the list or, for planes, only to
 ''' PlaneDictionary. CSV_OPR operations whose strategy starts with "VWG_B" become extended surface
 ''' points through Bx. An exception shows a message and makes the function return Nothing, because
 ''' its only Return is inside the Try.
 ''' </summary>
 Function ConvertICSVFeatureList(ByVal _ICSVFeatures As ProcessINSFile.ICSVFeatures, Optional ByVal progress As IProgress(Of Integer) = Nothing) As List(Of RshKernel.Feature.IMMFeature)
  Dim IMMFeatureList As List(Of RshKernel.Feature.IMMFeature) = Nothing

  Try
   Dim MeasureFeatureList As New List(Of RshKernel.Feature.IMMFeature)
   ' Both shared collections are replaced on every call, so planes and unsupported codes from an
   ' earlier conversion do not carry over into this one.
   UnsupportedFeatureTypeList = New List(Of String)
   PlaneDictionary = New Dictionary(Of String, MMF_SurfacePoint)

   'Split VWG___ measurement points into separat Surfacepoint features, memorize surfacepoints in AA_PlaneList 
   For Each curICSVFeature In _ICSVFeatures
    ' Progress is the 1-based position, so for 40 features it runs from 1 to 40. IndexOf searches
    ' from the start each time, so an object that occurs twice reports its first position both
    ' times.
    Dim currentProgress As Integer = _ICSVFeatures.IndexOf(curICSVFeature) + 1
    If progress IsNot Nothing Then
     progress.Report(currentProgress)
    End If
    ' Both casts are tried on the same item, and each kind is handled by its own If block below.
    Dim ClsCSVFeature As ProcessINSFile.ClsCSVFeature = TryCast(curICSVFeature, ProcessINSFile.ClsCSVFeature)
    Dim CSV_OPR As ProcessINSFile.CSV_OPR = TryCast(curICSVFeature, ProcessINSFile.CSV_OPR)

    If ClsCSVFeature IsNot Nothing Then
     If ConvertCSVFeatureToBFC(ClsCSVFeature, MeasureFeatureList) Then
      Trace.WriteLine("ConvertICSVFeatureList - " & ClsCSVFeature.CSVFeatureName)
     End If
    End If

    If CSV_OPR IsNot Nothing Then
     Dim StrategyName As String = CSV_OPR.CSVFeature.GetMessStrategyName()
     ' Codes starting with "VWG_B", such as "VWG_BA" or "VWG_BK", are treated as contour
     ' operations. Every other operation code is only recorded as unsupported and produces no
     ' feature.
     If StrategyName.StartsWith("VWG_B") Then
      Dim currentMMF_ExtendedSurfacePoint As New MMF_ExtendedSurfacePoint
      If SupportedFeaturesList.IndexOf(StrategyName) = -1 Then SupportedFeaturesList.Add(StrategyName)
      ' Bx gets the list built so far, so measure points of this operation that were already
      ' converted as separate features are reused instead of being built a second time.
      currentMMF_ExtendedSurfacePoint = Bx(CSV_OPR, MeasureFeatureList)
      MeasureFeatureList.Add(currentMMF_ExtendedSurfacePoint)
     Else
      If UnsupportedFeatureTypeList.IndexOf(StrategyName) = -1 Then UnsupportedFeatureTypeList.Add(StrategyName)

     End If
    End If
   Next

   'Create SDK-Datastructure of the Measurement Points 
   IMMFeatureList = MeasureFeatureList
   Return IMMFeatureList

  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  ConvertICSVFeatureList()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try
 End Function

 ''' <summary>
 ''' Turns SDK features loaded from a BFC file back into CSV features and writes a verification log
 ''' along the way. Each feature is matched by type casts and converted by the matching
 ''' *_ConvertToCSVFeature helper. Extended surface points are split by feature type into either a
 ''' projected point with its plane or a CSV_OPR operation. On an exception the message is shown and
 ''' the features converted up to that point are still returned.
 ''' </summary>
 Function ConvertBFCToCSVFeatures(ByVal _IMMFeatureList As List(Of RshKernel.Feature.IMMFeature), ByVal sBFCFilename As String, Optional ByVal Loc_AsyncWorker As BackgroundWorker = Nothing) As ProcessINSFile.ICSVFeatures
  Dim _ICSVFeatures As New ProcessINSFile.ICSVFeatures
  Dim fs As FileStream = Nothing
  Try
   Dim tw As StreamWriter
   Dim newCurrentICSVFeature As ProcessINSFile.ClsCSVFeature = Nothing
   Dim CurCSV_OPR As ProcessINSFile.CSV_OPR = Nothing

   ' Must be set before any conversion below, because the fill helpers copy BFCFileName into each
   ' CSV feature they create.
   BFCFileName = sBFCFilename
   ' get application data folder     
   Dim dirPath As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Contoso\CSV-Converter")
   If Not dirPath.Exists Then
    dirPath.Create()
   End If
   Dim LogFileName As String = dirPath.FullName & "\" & "VerifyDistances_BFCImport_Logfile" & ".txt"
   ' Collapses any doubled backslash that the string concatenation above produced.
   LogFileName = LogFileName.Replace("\\", "\")
   Dim LogFile As New FileInfo(LogFileName)

   ' FileMode.Create truncates an existing log, so the file only ever holds the latest import's
   ' entries.
   fs = New FileStream(LogFileName, FileMode.Create)
   tw = New StreamWriter(DirectCast(fs, Stream))

   'Convert IMMFeatures to CSVFeatures 
   For Each curIMMFeature In _IMMFeatureList
    ' Reports the 1-based position to the background worker; as in ConvertICSVFeatureList, a
    ' repeated object reports its first position.
    Dim currentProgress As Integer = _IMMFeatureList.IndexOf(curIMMFeature) + 1
    If Loc_AsyncWorker IsNot Nothing Then
     Loc_AsyncWorker.ReportProgress(currentProgress)
    End If

    ' The casts are separate If blocks, not an Else chain, so a feature matching more than one
    ' type would be converted and added once for each match.
    Dim MMF_Circle As MMF_Circle = TryCast(curIMMFeature, MMF_Circle)
    If MMF_Circle IsNot Nothing Then
     newCurrentICSVFeature = CA_ConvertToCSVFeature(MMF_Circle)
     _ICSVFeatures.Add(newCurrentICSVFeature)
    End If

    Dim MMF_RegularPolygon As MMF_RegularPolygon = TryCast(curIMMFeature, MMF_RegularPolygon)
    If MMF_RegularPolygon IsNot Nothing Then
     newCurrentICSVFeature = GA_ConvertToCSVFeature(MMF_RegularPolygon)
     _ICSVFeatures.Add(newCurrentICSVFeature)
    End If
    Dim MMF_SquareSlot As MMF_SquareSlot = TryCast(curIMMFeature, MMF_SquareSlot)
    If MMF_SquareSlot IsNot Nothing Then
     newCurrentICSVFeature = EG_ConvertToCSVFeature(MMF_SquareSlot)
     _ICSVFeatures.Add(newCurrentICSVFeature)
    End If

    Dim MMF_RoundSlot As MMF_RoundSlot = TryCast(curIMMFeature, MMF_RoundSlot)
    If MMF_RoundSlot IsNot Nothing Then
     newCurrentICSVFeature = Dx_ConvertToCSVFeature(MMF_RoundSlot)
     _ICSVFeatures.Add(newCurrentICSVFeature)
    End If

    Dim MMF_SurfacePoint As MMF_SurfacePoint = TryCast(curIMMFeature, MMF_SurfacePoint)
    If MMF_SurfacePoint IsNot Nothing Then
     newCurrentICSVFeature = AA_ConvertToCSVFeature(MMF_SurfacePoint)
     _ICSVFeatures.Add(newCurrentICSVFeature)
    End If

    Dim MMF_Sphere As MMF_Sphere = TryCast(curIMMFeature, MMF_Sphere)
    If MMF_Sphere IsNot Nothing Then
     newCurrentICSVFeature = LC_ConvertToCSVFeature(MMF_Sphere)
     _ICSVFeatures.Add(newCurrentICSVFeature)
    End If

    Dim MMF_Cone As MMF_Cone = TryCast(curIMMFeature, MMF_Cone)
    If MMF_Cone IsNot Nothing Then
     newCurrentICSVFeature = LA_ConvertToCSVFeature(MMF_Cone)
     _ICSVFeatures.Add(newCurrentICSVFeature)
    End If

    Dim MMF_Cylinder As MMF_Cylinder = TryCast(curIMMFeature, MMF_Cylinder)
    If MMF_Cylinder IsNot Nothing Then
     newCurrentICSVFeature = LD_ConvertToCSVFeature(MMF_Cylinder)
     _ICSVFeatures.Add(newCurrentICSVFeature)
    End If

    Dim MMF_ExtendedSurfacePoint As MMF_ExtendedSurfacePoint = TryCast(curIMMFeature, MMF_ExtendedSurfacePoint)
    If MMF_ExtendedSurfacePoint IsNot Nothing Then
     ' The feature type selects the reverse path. Type 2, labelled as the projection feature,
     ' produces a single point CSV feature. Any other type goes to Bx_ConvertToCSVFeature, which
     ' returns Nothing for types it does not handle, and such features are left out of the result.
     Select Case MMF_ExtendedSurfacePoint.GetFeatureType
      Case 2 'Surface Projection Feature AC
       Dim ProjectionAxisLineSurfacePoint As New MMF_SurfacePoint
       Dim ProjectionAxisPlaneSurfacePoint As New MMF_SurfacePoint

       ' The FORMA_3D input holds the projected point; Fill_CSVFeatureFromMMFeature replaces
       ' newCurrentICSVFeature with a new CSV feature through its ByRef parameter.
       ProjectionAxisLineSurfacePoint = DirectCast(MMF_ExtendedSurfacePoint.GetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_FORMA_3D), MMF_SurfacePoint)
       Fill_CSVFeatureFromMMFeature(newCurrentICSVFeature, ProjectionAxisLineSurfacePoint)
       _ICSVFeatures.Add(newCurrentICSVFeature)

       ' The FORMB_3D input is optional. When it is present, its name becomes Orient and its CSV
       ' form becomes the SectionCutPlane of the point just added. When it is absent, Orient and
       ' SectionCutPlane stay as the fill left them.
       ProjectionAxisPlaneSurfacePoint = DirectCast(MMF_ExtendedSurfacePoint.GetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_FORMB_3D), MMF_SurfacePoint)
       If ProjectionAxisPlaneSurfacePoint IsNot Nothing Then
        Dim ProjectionAxisPlaneSPCsvFeature As New ProcessINSFile.ClsCSVFeature()
        Fill_CSVFeatureFromMMFeature(ProjectionAxisPlaneSPCsvFeature, ProjectionAxisPlaneSurfacePoint)
        newCurrentICSVFeature.Orient = ProjectionAxisPlaneSurfacePoint.GetName()
        newCurrentICSVFeature.SectionCutPlane = ProjectionAxisPlaneSPCsvFeature
       End If

      Case Else
       CurCSV_OPR = Bx_ConvertToCSVFeature(MMF_ExtendedSurfacePoint)

       If CurCSV_OPR IsNot Nothing Then
        ' The name of the FORMB_3D input becomes the operation's Orient; without that input,
        ' Orient is cleared to Nothing.
        Dim CurrentMMF_SurfacePoint As MMF_SurfacePoint = DirectCast(MMF_ExtendedSurfacePoint.GetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_FORMB_3D), MMF_SurfacePoint)

        If CurCSV_OPR.CSVFeature IsNot Nothing Then
         If CurrentMMF_SurfacePoint IsNot Nothing Then
          CurCSV_OPR.CSVFeature.Orient = CurrentMMF_SurfacePoint.GetName
         Else
          CurCSV_OPR.CSVFeature.Orient = Nothing
         End If
        End If

        If CurCSV_OPR.CSVFeature IsNot Nothing Then
         If CurCSV_OPR.CSVFeature.SectionCutPlane IsNot Nothing Then
          ' Only operations that carry a section-cut plane are checked; the check receives the log
          ' writer and the points in execution order.
          ProcessINSFile.ClsCSVFeatures.Verify_ThatAllPointsLayInSectionCutPlane(CurCSV_OPR.CSVFeature.SectionCutPlane, CurCSV_OPR.FeatureInExecutionOrder, tw)
         End If
        End If
        _ICSVFeatures.Add(CurCSV_OPR)
       End If
     End Select ' Select Case MMF_ExtendedSurfacePoint
    End If
   Next

   ' Flushing before closing pushes the buffered log text into the file; the Finally block also
   ' closes the stream when an exception ended the loop early.
   tw.Flush()
   fs.Close()

   ConvertBFCToCSVFeatures = _ICSVFeatures

  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  ConvertBFCToCSVFeatures()", MessageBoxButton.OK, MessageBoxImage.Warning)
  Finally
   If fs IsNot Nothing Then
    fs.Close()
   End If

  End Try

  ' Reached both on success and after a caught exception, so the caller may receive a partial
  ' list.
  Return _ICSVFeatures
 End Function

 ''' <summary>
 ''' Maps one CSV feature to an SDK feature by its measuring-strategy code and appends the result to
 ''' MMFeatureList. "VWG___" planes are stored only in PlaneDictionary and not in the list, so they
 ''' act as section-cut references for later AC and Bx features. Returns True for handled codes and
 ''' for a null or empty code. Returns False for unknown codes, which are recorded in
 ''' UnsupportedFeatureTypeList, and after any exception.
 ''' </summary>
 Function ConvertCSVFeatureToBFC(ByVal CSVFeature As ProcessINSFile.ClsCSVFeature, ByRef MMFeatureList As List(Of RshKernel.Feature.IMMFeature)) As Boolean
  Dim bSuccess As Boolean = False
  Try

   Dim Strategy As String = CSVFeature.GetMessStrategyName()

   Select Case Strategy
    Case "VWG___" 'Measurement Plane Feature
     Dim currentMMF_SurfacePoint As MMF_SurfacePoint = Nothing
     currentMMF_SurfacePoint = AA(CSVFeature)
     If SupportedFeaturesList.IndexOf(Strategy) = -1 Then SupportedFeaturesList.Add(Strategy)
     ' Dictionary.Add throws on a repeated plane name. The catch then shows a message and the
     ' function returns False, while the first plane with that name stays in the dictionary.
     PlaneDictionary.Add(CSVFeature.CSVFeatureName, currentMMF_SurfacePoint)

    Case "VWG_AA" 'Surface Point Feature
     Dim currentMMF_SurfacePoint As MMF_SurfacePoint = Nothing
     currentMMF_SurfacePoint = AA(CSVFeature)
     MMFeatureList.Add(currentMMF_SurfacePoint)
     If SupportedFeaturesList.IndexOf(Strategy) = -1 Then SupportedFeaturesList.Add(Strategy)

    ' All six circle and ellipse codes share CA, which chooses the processing name from the code.
    Case "VWG_CA", "VWG_CB", "VWG_CD", "VWG_HA", "VWG_HB", "VWG_HD" 'Circle weighted and force fitted
     Dim currentMMF_Circle As MMF_Circle = Nothing
     currentMMF_Circle = CA(CSVFeature)
     MMFeatureList.Add(currentMMF_Circle)
     If SupportedFeaturesList.IndexOf(Strategy) = -1 Then SupportedFeaturesList.Add(Strategy)

    Case "VWG_DG", "VWG_DH", "VWG_DI", "VWG_IG", "VWG_IH", "VWG_II" 'Determine Round Slot

     Dim currentMMF_RoundSlot As MMF_RoundSlot = DG(CSVFeature)

     MMFeatureList.Add(currentMMF_RoundSlot)

     If SupportedFeaturesList.IndexOf(Strategy) = -1 Then SupportedFeaturesList.Add(Strategy)

    Case "VWG_EG", "VWG_EH", "VWG_EI" 'Square Slot

     Dim currentMMF_SquareSlot As MMF_SquareSlot = EG(CSVFeature)

     MMFeatureList.Add(currentMMF_SquareSlot)

     If SupportedFeaturesList.IndexOf(Strategy) = -1 Then SupportedFeaturesList.Add(Strategy)

    Case "VWG_LC" 'Raw Sphere, Sphere center point

     Dim currentMMF_SphereLC As MMF_Sphere
     currentMMF_SphereLC = LC(CSVFeature)
     ' This block only reads the sphere's normal direction back and writes trace output; the
     ' feature added to the list is not changed.
     Dim testmmfsphere As New MFSphere()
     testmmfsphere = currentMMF_SphereLC.getNominal()
     Dim curSphereNormalDex = testmmfsphere.GetNormalDir()

     Dim curMGVectorT As RshKernel.Math.MGVectorT(Of Double) = curSphereNormalDex.Value


     MMFeatureList.Add(currentMMF_SphereLC)
     If SupportedFeaturesList.IndexOf(Strategy) = -1 Then SupportedFeaturesList.Add(Strategy)


     ' Traces every feature name in the list so far, and also traces the sphere normal of a
     ' feature with one fixed name.
     For Each item In MMFeatureList
      Dim curFeature = item.GetName()
      Trace.WriteLine(curFeature)
      Dim currentMMF_Sphere As MMF_Sphere = Nothing
      If String.Equals(curFeature, "MLREF1001_ODLC") Then
       currentMMF_Sphere = TryCast(item, MMF_Sphere)
       If currentMMF_Sphere IsNot Nothing Then
        Dim csphere2 As New MFSphere()
        csphere2 = currentMMF_Sphere.getNominal()
        curSphereNormalDex = csphere2.GetNormalDir()

        Trace.WriteLine(curSphereNormalDex.Value.ToString())

       End If
      End If
     Next



    Case "VWG_LB", "VWG_LD", "VWG_LE", "VWG_LG" 'Raw Cylinder, Cylinder center point
     Dim currentMMF_Cylinder As MMF_Cylinder = LD(CSVFeature)
     MMFeatureList.Add(currentMMF_Cylinder)
     If SupportedFeaturesList.IndexOf(Strategy) = -1 Then SupportedFeaturesList.Add(Strategy)

    Case "VWG_LA", "VWG_LF" 'Raw Cone, Cone center line
     Dim currentMMF_Cone As MMF_Cone = LA(CSVFeature)
     MMFeatureList.Add(currentMMF_Cone)
     If SupportedFeaturesList.IndexOf(Strategy) = -1 Then SupportedFeaturesList.Add(Strategy)

    Case "VWG_GA", "VWG_GB", "VWG_GD" 'Raw Regular Polygon
     Dim currentMMF_RegularPolygon As MMF_RegularPolygon = GA(CSVFeature)
     MMFeatureList.Add(currentMMF_RegularPolygon)
     If SupportedFeaturesList.IndexOf(Strategy) = -1 Then SupportedFeaturesList.Add(Strategy)

    Case "VWG_AC" 'Projection of Surface Point on Line

     Dim currentMMF_ExtendedSurfacePoint As MMF_ExtendedSurfacePoint = Nothing


     currentMMF_ExtendedSurfacePoint = AC(CSVFeature)
     MMFeatureList.Add(currentMMF_ExtendedSurfacePoint)
     If SupportedFeaturesList.IndexOf(Strategy) = -1 Then SupportedFeaturesList.Add(Strategy)


    ' In Visual Basic string comparison Nothing equals the empty string, so a null or empty
    ' strategy ends up here, adds nothing and still returns True.
    Case Nothing

    ' An unknown code returns False at once, skipping the assignment of True below.
    Case Else
     If UnsupportedFeatureTypeList.IndexOf(Strategy) = -1 Then UnsupportedFeatureTypeList.Add(Strategy)
     bSuccess = False
     Return bSuccess
   End Select

   bSuccess = True
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  ConvertCSVFeatureToBFC()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return bSuccess
 End Function

 ''' <summary>
 ''' Builds a surface point from the CSV position and normal, using the flip handling of
 ''' Fill_NominalPointXYZAndNominalPointXYZ. It then names the point after the CSV feature and
 ''' copies the settings through Fill_MMFeature. AC and Bx also use it for their sub-points, and on
 ''' an exception the implicit return value stays Nothing.
 ''' </summary>
 Private Function AA(ByVal CSVFeature As ProcessINSFile.ClsCSVFeature) As MMF_SurfacePoint
  Try
   Dim NominalPointXYZ As New RshKernel.Point.MGPointT(Of Double)
   Dim NominalVectorIJK As New RshKernel.Math.MGVectorT(Of Double)

   Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK)

   Dim nominalSurfacePoint As New MFSurfacePoint()
   nominalSurfacePoint.Init(NominalPointXYZ, NominalVectorIJK, 0)

   Dim currentMMF_SurfacePoint As New MMF_SurfacePoint
   currentMMF_SurfacePoint.SetNominal(nominalSurfacePoint)
   currentMMF_SurfacePoint.SetName(CSVFeature.CSVFeatureName)
   currentMMF_SurfacePoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_SP_3D)
   Fill_MMFeature(currentMMF_SurfacePoint, CSVFeature)

   AA = currentMMF_SurfacePoint

  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  AA()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return AA
 End Function

 ''' <summary>
 ''' Builds a projection feature. Setting 0 holds the CSV file name, the FORMA_3D input holds a
 ''' surface point that AA makes from the same CSV feature, and the section plane comes from
 ''' PlaneDictionary through the Orient name. Fill_MMFeature is applied only to that inner surface
 ''' point, so tolerances and strategies travel with the FORMA_3D input.
 ''' </summary>
 Private Function AC(ByVal CSVFeature As ProcessINSFile.ClsCSVFeature) As MMF_ExtendedSurfacePoint
  Try
   Dim currentMMF_ContourPoint As New MMF_ExtendedSurfacePoint
   currentMMF_ContourPoint.SetName(CSVFeature.CSVFeatureName)

   currentMMF_ContourPoint.AddSetting(0, CSVFeature.CSVFullFileName)
   currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_XPL_PROJECTION)

   Dim currentMMF_SurfacePoint As MMF_SurfacePoint = Nothing

   currentMMF_SurfacePoint = AA(CSVFeature)

   currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_FORMA_3D, currentMMF_SurfacePoint)

   ' A plane named by Orient is found only if its "VWG___" feature was converted earlier in the
   ' same ConvertICSVFeatureList run. Otherwise no section plane is attached and no error is
   ' raised.
   Assign_SectionCutPlane(CSVFeature.Orient, currentMMF_ContourPoint)

   AC = currentMMF_ContourPoint
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  AC()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return AC
 End Function
 ''' <summary>
 ''' Builds a circle or ellipse feature. Var1 is read as a diameter and halved to get the radius:
 ''' Var1 "12.5" gives radius 6.25, and CA_ConvertToCSVFeature later writes 6.25 * 2 back as
 ''' "12.500". The reference vector from I2, J2 and K2 is stored under setting 12, which
 ''' Fill_CSVFeature reads back.
 ''' </summary>
 Private Function CA(ByVal CSVFeature As ProcessINSFile.ClsCSVFeature) As MMF_Circle
  Try
   Dim NominalPointXYZ As New RshKernel.Point.MGPointT(Of Double)
   Dim NormalVectorIJK As New RshKernel.Math.MGVectorT(Of Double)
   Dim RefVectorIJK As New RshKernel.Math.MGVectorT(Of Double)

   ' Fills the point, the normal and the reference vector, and applies the thickness offset and
   ' the flip when the CSV feature is marked for flipping.
   Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NormalVectorIJK, RefVectorIJK)
   Dim nominalCircle As New MFCircle()
   Dim curRadius As Double = GetDoubleFromString(CSVFeature.Var1)
   nominalCircle.Init(NominalPointXYZ, NormalVectorIJK, curRadius / 2)
   Dim dRadius As Double = nominalCircle.GetRadius()

   Dim currentMMF_Circle As New MMF_Circle()

   currentMMF_Circle.SetNominal(nominalCircle)

   currentMMF_Circle.SetName(CSVFeature.CSVFeatureName)
   currentMMF_Circle.AddSetting(12, RefVectorIJK)
   Dim strategy As String = CSVFeature.GetMessStrategyName
   ' Only the six codes that ConvertCSVFeatureToBFC routes here are listed; any other code would
   ' leave the feature type unset.
   Select Case strategy
    Case "VWG_CA"
     currentMMF_Circle.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_WEIGHTED_CIRCLE)
    Case "VWG_CB"
     currentMMF_Circle.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_FF_CIRCLE)
    Case "VWG_CD"
     currentMMF_Circle.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_BLOCK_CIRCLE)
    Case "VWG_HA"
     currentMMF_Circle.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_ELLIPSE_CENTER)
    Case "VWG_HB"
     currentMMF_Circle.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_ELLIPSE_FOCI)
    Case "VWG_HD"
     currentMMF_Circle.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_ELLIPSE_BLOCK)
   End Select

   Fill_MMFeature(currentMMF_Circle, CSVFeature)

   CA = currentMMF_Circle
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  CA()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return CA
 End Function

 ''' <summary>
 ''' Builds a round slot. The main axis comes directly from I1, J1 and K1 and is not flipped along
 ''' with the normal. Var1 is taken as depth and Var2 as width, and they are passed to Init as
 ''' width, then depth. The "I" codes map to the same three processing names as the matching "D"
 ''' codes.
 ''' </summary>
 Private Function DG(ByVal CSVFeature As ProcessINSFile.ClsCSVFeature) As MMF_RoundSlot
  Try
   Dim NominalPointXYZ As New RshKernel.Point.MGPointT(Of Double)
   Dim NormalVectorIJK As New RshKernel.Math.MGVectorT(Of Double)
   Dim RefVectorIJK As New RshKernel.Math.MGVectorT(Of Double)

   Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NormalVectorIJK, RefVectorIJK)

   Dim MainAxisVectorIJK As New RshKernel.Math.MGVectorT(Of Double)(CSVFeature.I1, CSVFeature.J1, CSVFeature.K1)

   Dim Depth As Double = GetDoubleFromString(CSVFeature.Var1)
   Dim Width As Double = GetDoubleFromString(CSVFeature.Var2)

   Dim MFRoundSlot As New MFRoundSlot()
   MFRoundSlot.Init(NominalPointXYZ, NormalVectorIJK, MainAxisVectorIJK, Width, Depth)

   Dim strategy As String = CSVFeature.GetMessStrategyName
   Dim currentMMF_RoundSlot As New MMF_RoundSlot()
   currentMMF_RoundSlot.SetNominal(MFRoundSlot)

   currentMMF_RoundSlot.SetName(CSVFeature.CSVFeatureName)

   currentMMF_RoundSlot.AddSetting(12, RefVectorIJK)

   Select Case strategy
    Case "VWG_DG"
     currentMMF_RoundSlot.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_LSRS_MLAREF)
    Case "VWG_DH"
     currentMMF_RoundSlot.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_FF_RSL)
    Case "VWG_DI"
     currentMMF_RoundSlot.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_BLOCK_RSL)
    Case "VWG_IG"
     currentMMF_RoundSlot.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_LSRS_MLAREF)
    Case "VWG_IH"
     currentMMF_RoundSlot.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_FF_RSL)
    Case "VWG_II"
     currentMMF_RoundSlot.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_BLOCK_RSL)
   End Select

   Fill_MMFeature(currentMMF_RoundSlot, CSVFeature)

   DG = currentMMF_RoundSlot

  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  DG()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return DG

 End Function
 ''' <summary>
 ''' Builds a square slot the same way as DG: point and normal from the CSV feature, axis from I1,
 ''' J1 and K1, and the reference vector stored under setting 12.
 ''' </summary>
 Private Function EG(ByVal CSVFeature As ProcessINSFile.ClsCSVFeature) As MMF_SquareSlot
  Try
   Dim NominalPointXYZ As New RshKernel.Point.MGPointT(Of Double)
   Dim NominalVectorIJK As New RshKernel.Math.MGVectorT(Of Double)
   Dim RefVectorIJK As New RshKernel.Math.MGVectorT(Of Double)

   Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, RefVectorIJK)
   Dim axisDir As New RshKernel.Math.MGVectorT(Of Double)(CSVFeature.I1, CSVFeature.J1, CSVFeature.K1)

   ' An empty Var1 or Var2 gives 0; a non-numeric one shows a message and gives 0.
   Dim Depth As Double = GetDoubleFromString(CSVFeature.Var1)
   Dim Width As Double = GetDoubleFromString(CSVFeature.Var2)

   Dim nominalSquareSlot As New MFSquareSlot()
   nominalSquareSlot.Init(NominalPointXYZ, NominalVectorIJK, axisDir, Width, Depth)

   Dim strategy As String = CSVFeature.GetMessStrategyName
   Dim currentMMF_SquareSlot As New MMF_SquareSlot()
   currentMMF_SquareSlot.SetNominal(nominalSquareSlot)

   currentMMF_SquareSlot.SetName(CSVFeature.CSVFeatureName)
   currentMMF_SquareSlot.AddSetting(12, RefVectorIJK)

   Select Case strategy
    Case "VWG_EG" '= int square slot db
     currentMMF_SquareSlot.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_LSRS)
    Case "VWG_EH" '= Round slopt db
     currentMMF_SquareSlot.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_FF_SQS)
    Case "VWG_EI" '= Rectangle slot db
     currentMMF_SquareSlot.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_BLOCK_SQS)
   End Select

   Fill_MMFeature(currentMMF_SquareSlot, CSVFeature)

   EG = currentMMF_SquareSlot

  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  EG()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return EG

 End Function
 ''' <summary>
 ''' Builds a contour-point feature from a CSV_OPR operation. The strategy code picks the processing
 ''' name, Orient picks the section plane, and each measure point in execution order fills an input
 ''' slot chosen by its RoleName. An unknown code or role shows a message but does not stop the
 ''' build; a point with an unknown role is left out and the loop continues.
 ''' </summary>
 Private Function Bx(ByVal OPR As ProcessINSFile.CSV_OPR, _IMMFeatureList As List(Of RshKernel.Feature.IMMFeature)) As MMF_ExtendedSurfacePoint
  Dim VWG_Code As String = String.Empty

  Try
   Dim currentMMF_ContourPoint As New MMF_ExtendedSurfacePoint
   VWG_Code = OPR.CSVFeature.GetMessStrategyName()
   currentMMF_ContourPoint.SetName(OPR.CSVFeature.CSVFeatureName)

   ' Setting 0 stores the CSV file name, in the same way Fill_MMFeature does for ordinary
   ' features.
   currentMMF_ContourPoint.AddSetting(0, OPR.CSVFeature.CSVFullFileName)

   Select Case VWG_Code
    Case "VWG_BA" 'Surface Point Feature
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_MULTIPOINTS)
    Case "VWG_BB" 'Edge Detection "Edge"
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_EDGE_DETECTION_DIRECTION)
    Case "VWG_BC" 'Edge Detection "Peak"
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_PEAK_DETECTION_DIRECTION)
    Case "VWG_BD" 'Edge Detection "Pit"
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_PIT_DETECTION_DIRECTION)
    Case "VWG_BF"
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_COMPASS)
    Case "VWG_BG"
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_SPOT_LENS)
    Case "VWG_BH"
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_2FLATEDGE)
    Case "VWG_BK"
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_2PEAKEDGE)
    Case "VWG_BM"
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_2EDGEPIT)
    Case "VWG_BN"
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_2PEAKPIT)
    Case "VWG_BO"
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_SURFACE_EDGE)
    Case "VWG_BP"
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_SURFACE_PEAK)
    Case "VWG_VA"
     currentMMF_ContourPoint.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_PPOLAR)
    Case Else
     MessageBox.Show(VWG_Code & "- Not yet supported contour point type")
   End Select

   Assign_SectionCutPlane(OPR.CSVFeature.Orient, currentMMF_ContourPoint)

   ' Points are processed in execution order; when two points carry the same role, the later
   ' SetInputData call for that slot is the one that runs last.
   For Each curMeasurePoint In OPR.FeatureInExecutionOrder
    Dim curfeature As RshKernel.Feature.IMMFeature
    ' List.Find returns the first feature whose name equals the point's name. Only points converted
    ' earlier in the input order can be found this way.
    curfeature = _IMMFeatureList.Find(Function(x) String.Equals(x.GetName, curMeasurePoint.CSVFeatureName))

    ' A name match that is not a surface point counts as no match, and a new surface point is then
    ' built from the CSV point by AA. A reused point is the same object that also sits in the
    ' feature list.
    Dim currentMMF_SurfacePoint = TryCast(curfeature, MMF_SurfacePoint)
    currentMMF_SurfacePoint = If(currentMMF_SurfacePoint, AA(curMeasurePoint))
    Select Case curMeasurePoint.RoleName
     Case "VWG_PRE_PROBING_PT1"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_CONTACT_POINT_1, currentMMF_SurfacePoint)
     Case "VWG_PRE_PROBING_PT2"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_CONTACT_POINT_2, currentMMF_SurfacePoint)
     Case "VWG_PRE_PROBING_MID_PT"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_MIDDLE_POINT, currentMMF_SurfacePoint)
     Case "VWG_PRE_PROBING_TNG_PT"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_TANGENT_POINT, currentMMF_SurfacePoint)
     Case "VWG_PRE_PROBING_FORM_PT1"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_FORMING_POINT, currentMMF_SurfacePoint)
     Case "VWG_PRE_PROBING_CUT_PT"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_CUTTING_POINT, currentMMF_SurfacePoint)
     Case "VWG_FORM_PT1"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_PM_CONTOUR_START, currentMMF_SurfacePoint)
     Case "VWG_FORM_PT2"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_PM_CONTOUR_END, currentMMF_SurfacePoint)
     Case "VWG_CORNER_PT"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_CONTACT_POINT_CORNER, currentMMF_SurfacePoint)
     Case "VWG_CORNER_TNG_PT"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_CONTACT_POINT_CORNER_TANGENTE, currentMMF_SurfacePoint)
     Case "VWG_CORNER_PLN"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_CONTACT_POINT_CORNER_PLAN, currentMMF_SurfacePoint)
     Case "VWG_CUT_PT"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_2DLINECUT, currentMMF_SurfacePoint)
     Case "VWG_MID_PT"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_MIDDLE_POINT_RENAME, currentMMF_SurfacePoint)
     Case "VWG_TNG_PT"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_TANGENT_POINT_RENAME, currentMMF_SurfacePoint)
     Case "VWG_MID_TNG_PT"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_MIDDLE_TANGENT_POINT_RENAME, currentMMF_SurfacePoint)
     Case "VWG_EDGE_MID_PT"
      currentMMF_ContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_EDGEMIDPT, currentMMF_SurfacePoint)
     Case Else
      MessageBox.Show(VWG_Code & "- Not yet supported Rolename: " & curMeasurePoint.RoleName)
    End Select
   Next

   Bx = currentMMF_ContourPoint
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  Bx() - " & VWG_Code, MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return Bx
 End Function

 ''' <summary>
 ''' Reads the nominal position, the unflipped normal and an optional reference vector from a CSV
 ''' feature. When the feature is marked for flipping, both vectors are reversed and the point is
 ''' moved by the thickness along the reversed normal. Example: point (10, 20, 30), normal (0, 0, 1)
 ''' and Thick "2" give normal (0, 0, -1) and point (10, 20, 28). All outputs are cleared first, so
 ''' a failure leaves them Nothing and returns False.
 ''' </summary>
 Private Shared Function Fill_NominalPointXYZAndNominalPointXYZ(ByVal CSVFeature As ProcessINSFile.ClsCSVFeature, ByRef NominalPointXYZ As RshKernel.Point.MGPointT(Of Double), ByRef NominalVectorIJK As RshKernel.Math.MGVectorT(Of Double), Optional ByRef NominalPlaneIJK As RshKernel.Math.MGVectorT(Of Double) = Nothing) As Boolean
  Dim bSuccess As Boolean = False
  Try
   NominalVectorIJK = Nothing
   NominalPointXYZ = Nothing
   NominalPlaneIJK = Nothing

   ' An empty Thick gives 0, which leaves the point where it is even when the vector is flipped.
   Dim Thick As Double = GetDoubleFromString(CSVFeature.Thick)
   NominalVectorIJK = New RshKernel.Math.MGVectorT(Of Double)(CSVFeature.IUnflipped, CSVFeature.JUnflipped, CSVFeature.KUnflipped)
   NominalPointXYZ = New RshKernel.Point.MGPointT(Of Double)(CSVFeature.X, CSVFeature.Y, CSVFeature.Z)

   ' The reference vector is built only when all three of I2, J2 and K2 are non-empty; otherwise
   ' it stays Nothing.
   If Not String.IsNullOrEmpty(CSVFeature.I2) AndAlso Not String.IsNullOrEmpty(CSVFeature.J2) AndAlso Not String.IsNullOrEmpty(CSVFeature.K2) Then
    NominalPlaneIJK = New RshKernel.Point.MGPointT(Of Double)(CSVFeature.I2, CSVFeature.J2, CSVFeature.K2)
   End If

   Select Case CSVFeature.VWMP
    ' For VWMP "BK", the two cut-point roles have their flip mark cleared on the CSV feature
    ' itself, so the change also applies to any later use of that feature.
    Case "BK" 'Eagle data point seems to have the wrong direction
     Select Case CSVFeature.RoleName
      Case "VWG_PRE_PROBING_CUT_PT", "VWG_CUT_PT"
       CSVFeature.IsMarkedForFlipVector = False
     End Select
   End Select

   If CSVFeature.IsMarkedForFlipVector Then
    NominalVectorIJK = -NominalVectorIJK

    NominalPointXYZ = NominalPointXYZ + (NominalVectorIJK * Thick)

    NominalPlaneIJK = -NominalPlaneIJK
   End If

   bSuccess = True
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  Fill_NominalPointXYZAndNominalPointXYZ()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return bSuccess
 End Function
 ''' <summary>
 ''' Builds a cone. Var1 is the base radius and is not halved, unlike the diameters read in CA, LC
 ''' and LD, and Var2 is the angle. They are passed to Init as angle, then base radius. The
 ''' reference vector is filled but not stored as a setting here.
 ''' </summary>
 Private Function LA(ByVal CSVFeature As ProcessINSFile.ClsCSVFeature) As MMF_Cone
  Try

   Dim NominalPointXYZ As New RshKernel.Point.MGPointT(Of Double)
   Dim NominalVectorIJK As New RshKernel.Math.MGVectorT(Of Double)
   Dim RefVectorIJK As New RshKernel.Math.MGVectorT(Of Double)

   Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, RefVectorIJK)

   Dim nominalCone As New MFCone()

   Dim baseRadius As Double = GetDoubleFromString(CSVFeature.Var1)
   Dim angle As Double = GetDoubleFromString(CSVFeature.Var2)

   nominalCone.Init(NominalPointXYZ, NominalVectorIJK, angle, baseRadius, 0)

   Dim baseHeigth As Double
   Dim coneLength As Double
   Dim mlin_Length As Double

   angle = nominalCone.GetAngle()

   baseRadius = nominalCone.GetBaseRadius()

   Dim topRadius As Double = nominalCone.GetTopRadius()
   coneLength = nominalCone.GetLength()

   Dim currentCone As New MMF_Cone()
   currentCone.SetNominal(nominalCone)

   currentCone.SetName(CSVFeature.CSVFeatureName)

   ' VWG_LA and VWG_LF are the only cone codes that ConvertCSVFeatureToBFC routes here.
   Select Case CSVFeature.GetMessStrategyName
    Case "VWG_LA"
     currentCone.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_CONE_AXIS_DB)
    Case "VWG_LF"
     currentCone.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_CONE_AXIS)
   End Select

   Fill_MMFeature(currentCone, CSVFeature)

   LA = currentCone
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  LA()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return LA
 End Function
 ''' <summary>
 ''' Builds a sphere. Var1 is the diameter, so Var1 "20" gives radius 10, and LC_ConvertToCSVFeature
 ''' writes "20.000" back. The sphere's Init takes no direction, so the normal is set separately to
 ''' keep the CSV normal for the reverse conversion.
 ''' </summary>
 Public Function LC(ByVal CSVFeature As ProcessINSFile.ClsCSVFeature) As MMF_Sphere
  Try
   Dim NominalPointXYZ As New RshKernel.Point.MGPointT(Of Double)
   Dim NominalVectorIJK As New RshKernel.Math.MGVectorT(Of Double)
   Dim RefVectorIJK As New RshKernel.Math.MGVectorT(Of Double)

   Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, RefVectorIJK)

   Dim currentMFSphere As New MFSphere()

   Dim Diameter As Double = GetDoubleFromString(CSVFeature.Var1)
   currentMFSphere.Init(NominalPointXYZ, Diameter / 2)

   currentMFSphere.SetNormalDir(NominalVectorIJK)

   Dim mfsphere_normaldir As New MFSphere()

   Dim curMgvectort = currentMFSphere.GetNormalDir().Value

   Dim Radius As Double = currentMFSphere.GetRadius()

   Dim currentMMF_Sphere As New MMF_Sphere()
   currentMMF_Sphere.SetNominal(currentMFSphere)

   currentMMF_Sphere.SetName(CSVFeature.CSVFeatureName)
   currentMMF_Sphere.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_SPHERE_CENTERPOINT)

   Dim curspheredir = currentMMF_Sphere.getNominal.GetNormalDir().Value

   Fill_MMFeature(currentMMF_Sphere, CSVFeature)

   LC = currentMMF_Sphere
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  LC()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return LC
 End Function
 ''' <summary>
 ''' Builds a cylinder with Var1 as the diameter, halved to the radius, and Var2 as the length.
 ''' LD_ConvertToCSVFeature writes both back, doubling the radius again.
 ''' </summary>
 Private Function LD(ByVal CSVFeature As ProcessINSFile.ClsCSVFeature) As MMF_Cylinder
  Try
   Dim NominalPointXYZ As New RshKernel.Point.MGPointT(Of Double)
   Dim NominalVectorIJK As New RshKernel.Math.MGVectorT(Of Double)
   Dim RefVectorIJK As New RshKernel.Math.MGVectorT(Of Double)

   Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, RefVectorIJK)

   Dim currentMFCylinder As New MFCylinder()

   Dim Diameter As Double = GetDoubleFromString(CSVFeature.Var1)
   Dim length As Double = GetDoubleFromString(CSVFeature.Var2)

   currentMFCylinder.Init(NominalPointXYZ, NominalVectorIJK, Diameter / 2, length)

   Dim Radius As Double = currentMFCylinder.GetRadius()
   Dim Laenge As Double = currentMFCylinder.GetLength()

   Dim currentMMF_Cylinder As New MMF_Cylinder()
   currentMMF_Cylinder.SetNominal(currentMFCylinder)

   currentMMF_Cylinder.SetName(CSVFeature.CSVFeatureName)
   Dim strategy As String = CSVFeature.GetMessStrategyName
   Select Case strategy
    Case "VWG_LB"
     currentMMF_Cylinder.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_CYL_AXIS)
    Case "VWG_LD"
     currentMMF_Cylinder.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_CIRCLE_BL_COMBI)
    Case "VWG_LE"
     currentMMF_Cylinder.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_LSC)
    Case "VWG_LG"
     currentMMF_Cylinder.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_CY_BL)
   End Select

   Fill_MMFeature(currentMMF_Cylinder, CSVFeature)

   LD = currentMMF_Cylinder

  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  LD()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return LD
 End Function
 ''' <summary>
 ''' Builds a regular polygon from the point, the normal, the axis from I1, J1 and K1, and Var1 as
 ''' the diameter, and stores the reference vector under setting 12. GA_ConvertToCSVFeature writes
 ''' the inner diameter back into Var1.
 ''' </summary>
 Private Function GA(ByVal CSVFeature As ProcessINSFile.ClsCSVFeature) As MMF_RegularPolygon
  Try
   Dim NominalPointXYZ As New RshKernel.Point.MGPointT(Of Double)
   Dim NominalVectorIJK As New RshKernel.Math.MGVectorT(Of Double)
   Dim RefVectorIJK As New RshKernel.Math.MGVectorT(Of Double)

   Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, RefVectorIJK)
   Dim axisDir As New RshKernel.Math.MGVectorT(Of Double)(CSVFeature.I1, CSVFeature.J1, CSVFeature.K1)

   Dim currentMFRegularPolygon As New MFRegularPolygon()
   Dim Diameter As Double = GetDoubleFromString(CSVFeature.Var1)
   currentMFRegularPolygon.Init(NominalPointXYZ, NominalVectorIJK, axisDir, 6, Diameter)

   Dim Radius As Double = currentMFRegularPolygon.GetMainDimension()

   Dim strategy As String = CSVFeature.GetMessStrategyName
   Dim currentMMF_RegularPolygon As New MMF_RegularPolygon
   currentMMF_RegularPolygon.SetNominal(currentMFRegularPolygon)

   currentMMF_RegularPolygon.SetName(CSVFeature.CSVFeatureName)
   currentMMF_RegularPolygon.AddSetting(12, RefVectorIJK)

   Select Case strategy
    Case "VWG_GA"
     currentMMF_RegularPolygon.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_RPOLYGON_DB)
    Case "VWG_GB"
     currentMMF_RegularPolygon.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_RPOLYGON)
    Case "VWG_GD"
     currentMMF_RegularPolygon.SetFeatureType(RshKernel.Feature.MComputationMethod.VWMM_CM_FROM_MEASID, RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_RPOLYGON_BL)
   End Select

   Fill_MMFeature(currentMMF_RegularPolygon, CSVFeature)

   GA = currentMMF_RegularPolygon

  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  LC()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return GA
 End Function
 ''' <summary>
 ''' Converts a surface point back; the local starts as Nothing because Fill_CSVFeatureFromMMFeature
 ''' creates the CSV feature through its ByRef parameter.
 ''' </summary>
 Private Function AA_ConvertToCSVFeature(ByVal curMMF_SurfacePoint As MMF_SurfacePoint) As ProcessINSFile.ClsCSVFeature
  Try
   Dim curMFSurfacePoint As New MFSurfacePoint()
   curMFSurfacePoint = curMMF_SurfacePoint.GetNominal()

   Dim newCurrentICSVFeature As ProcessINSFile.ClsCSVFeature = Nothing
   Fill_CSVFeatureFromMMFeature(newCurrentICSVFeature, curMMF_SurfacePoint)

   AA_ConvertToCSVFeature = newCurrentICSVFeature
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  AA_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return AA_ConvertToCSVFeature
 End Function

 ''' <summary>
 ''' Rebuilds a CSV_OPR from a contour-point feature for two processing names only. Other names
 ''' return Nothing, and so does any exception, because no result is assigned on that path. The
 ''' order of the AddPointToOPR calls becomes the order of FeatureInExecutionOrder. The
 ''' CONTOUR_START call sets the operation's main CSV feature and name, which the caller then
 ''' checks.
 ''' </summary>
 Private Function Bx_ConvertToCSVFeature(ByVal curMMF_ExtendedSurfacePoint As MMF_ExtendedSurfacePoint) As ProcessINSFile.CSV_OPR
  Try
   Dim OPR As New ProcessINSFile.CSV_OPR()

   Select Case curMMF_ExtendedSurfacePoint.GetFeatureType()
    Case RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_MULTIPOINTS 'VWG_BA
     OPR.OperationType = "VWG_EDGE"
     AddPointToOPR(curMMF_ExtendedSurfacePoint, OPR, RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_CONTACT_POINT_1)
     AddPointToOPR(curMMF_ExtendedSurfacePoint, OPR, RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_CONTACT_POINT_2)
     AddPointToOPR(curMMF_ExtendedSurfacePoint, OPR, RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_PM_CONTOUR_START)
     AddPointToOPR(curMMF_ExtendedSurfacePoint, OPR, RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_PM_CONTOUR_END)
     ' For multipoint features the FORMB_3D point is also added to the execution order, after the
     ' contour start and end.
     AddPointToOPR(curMMF_ExtendedSurfacePoint, OPR, RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_FORMB_3D)


    Case RshKernel.Feature.VWMM.MProcessingName.VWMM_PM_2PEAKEDGE 'VWG_BK
     OPR.OperationType = "VWG_EDGE"
     AddPointToOPR(curMMF_ExtendedSurfacePoint, OPR, RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_CONTACT_POINT_1)
     AddPointToOPR(curMMF_ExtendedSurfacePoint, OPR, RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_CUTTING_POINT)
     AddPointToOPR(curMMF_ExtendedSurfacePoint, OPR, RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_PM_CONTOUR_START)
     AddPointToOPR(curMMF_ExtendedSurfacePoint, OPR, RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SP_2DLINECUT)

    Case Else
     Bx_ConvertToCSVFeature = Nothing
     Exit Function
   End Select

   OPR.AssociateImageFromOPRType()

   Bx_ConvertToCSVFeature = OPR
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  Bx_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try
 End Function
 ''' <summary>
 ''' Converts the SDK point in the given role slot into a CSV feature, appends it to the operation's
 ''' execution order and returns it. An empty slot adds nothing and returns Nothing, so missing
 ''' points are simply skipped. The CONTOUR_START role also makes the point the operation's main
 ''' feature and copies its name and file name onto the operation.
 ''' </summary>
 Public Function AddPointToOPR(ByVal curMMF_ExtendedSurfacePoint As MMF_ExtendedSurfacePoint, ByRef OPR As ProcessINSFile.CSV_OPR, ByVal Role As RshKernel.Feature.VWMM.MSurfacePointTypeId) As ProcessINSFile.ClsCSVFeature
  Try

   Dim curMMF_SurfacePoint As MMF_SurfacePoint = Nothing
   Dim curClsCSVFeature As New ProcessINSFile.ClsCSVFeature()

   curMMF_SurfacePoint = curMMF_ExtendedSurfacePoint.GetInputData(Role)
   If curMMF_SurfacePoint Is Nothing Then
    AddPointToOPR = Nothing
    Exit Function
   End If

   ' The new object created above is replaced through the ByRef parameter, and only the
   ' replacement is added to the operation.
   Fill_CSVFeatureFromMMFeature(curClsCSVFeature, curMMF_SurfacePoint)

   OPR.FeatureInExecutionOrder.Add(curClsCSVFeature)

   Select Case Role
    Case RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_PM_CONTOUR_START
     OPR.CSVFeature = curClsCSVFeature 'GP-Punkt setzen
     OPR.Name = curClsCSVFeature.CSVFeatureName
     OPR.CSVFullFileName = curClsCSVFeature.CSVFullFileName
    Case RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SECTION_PLANE
     OPR.CSVFeature.SectionCutPlane = curClsCSVFeature
   End Select

   AddPointToOPR = curClsCSVFeature

  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  AddPointToOPR()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

 End Function
 ''' <summary>
 ''' Converts a circle back; Var1 receives the diameter as twice the nominal radius, formatted with
 ''' three decimals, which is the inverse of the halving in CA.
 ''' </summary>
 Private Function CA_ConvertToCSVFeature(ByVal curMMF_Circle As MMF_Circle) As ProcessINSFile.ClsCSVFeature
  Try

   'Werterückgabe
   Dim curMFCircle As MFCircle = curMMF_Circle.getNominal()

   Dim newCurrentICSVFeature As New ProcessINSFile.ClsCSVFeature()
   Fill_CSVFeatureFromMMFeature(newCurrentICSVFeature, curMMF_Circle) ' mmfeature to ICSVfeature 

   newCurrentICSVFeature.Var1 = (curMFCircle.GetRadius() * 2).ToString("F3")

   CA_ConvertToCSVFeature = newCurrentICSVFeature
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  CA_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return CA_ConvertToCSVFeature

 End Function
 ''' <summary>
 ''' Converts a regular polygon back; Var1 receives the polygon's inner diameter, formatted with
 ''' three decimals.
 ''' </summary>
 Private Function GA_ConvertToCSVFeature(ByVal curMMF_RegularPolygon As MMF_RegularPolygon) As ProcessINSFile.ClsCSVFeature
  Try

   'Werterückgabe
   Dim MFRegularPolygon As New MFRegularPolygon()
   MFRegularPolygon = curMMF_RegularPolygon.getNominal()

   Dim newCurrentICSVFeature As New ProcessINSFile.ClsCSVFeature()
   Fill_CSVFeatureFromMMFeature(newCurrentICSVFeature, curMMF_RegularPolygon) ' mmfeature to ICSVfeature

   newCurrentICSVFeature.Var1 = MFRegularPolygon.GetInnerDiameter.ToString("F3")

   GA_ConvertToCSVFeature = newCurrentICSVFeature
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  GA_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return GA_ConvertToCSVFeature

 End Function
 ''' <summary>
 ''' Converts a square slot back; Var1 receives the slot length and Var2 the width, each with three
 ''' decimals.
 ''' </summary>
 Private Function EG_ConvertToCSVFeature(ByVal curMMF_SquareSlot As MMF_SquareSlot) As ProcessINSFile.ClsCSVFeature
  Try

   'Werterückgabe
   Dim MFSquareSlot As New MFSquareSlot()
   MFSquareSlot = curMMF_SquareSlot.getNominal()

   Dim newCurrentICSVFeature As New ProcessINSFile.ClsCSVFeature()
   Fill_CSVFeatureFromMMFeature(newCurrentICSVFeature, curMMF_SquareSlot) ' mmfeature to ICSVfeature
   newCurrentICSVFeature.Var1 = MFSquareSlot.GetLength.ToString("F3")
   newCurrentICSVFeature.Var2 = MFSquareSlot.GetWidth.ToString("F3")

   EG_ConvertToCSVFeature = newCurrentICSVFeature
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  EG_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return EG_ConvertToCSVFeature

 End Function
 ''' <summary>
 ''' Converts a round slot back; the common fill also writes the X direction into I1, J1 and K1 and
 ''' sets Attr1 to "ROUND".
 ''' </summary>
 Private Function Dx_ConvertToCSVFeature(ByVal curMMF_RoundSlot As MMF_RoundSlot) As ProcessINSFile.ClsCSVFeature
  Try

   'Werterückgabe
   Dim MFRoundSlot As New MFRoundSlot()
   MFRoundSlot = curMMF_RoundSlot.getNominal()

   Dim newCurrentICSVFeature As New ProcessINSFile.ClsCSVFeature()
   Fill_CSVFeatureFromMMFeature(newCurrentICSVFeature, curMMF_RoundSlot) ' mmfeature to ICSVfeature
   ' Var1 receives the length and Var2 the width.
   newCurrentICSVFeature.Var1 = MFRoundSlot.GetLength().ToString("F3")
   newCurrentICSVFeature.Var2 = MFRoundSlot.GetWidth().ToString("F3")

   Dx_ConvertToCSVFeature = newCurrentICSVFeature
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  Dx_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return Dx_ConvertToCSVFeature

 End Function
 ''' <summary>
 ''' Converts a sphere back; Var1 receives twice the radius, which restores the diameter that LC
 ''' halved.
 ''' </summary>
 Private Function LC_ConvertToCSVFeature(ByVal curMMF_Sphere As MMF_Sphere) As ProcessINSFile.ClsCSVFeature
  Try
   Dim nominalSphere As New MFSphere()
   nominalSphere = curMMF_Sphere.getNominal()

   Dim currentCurrentICSVFeature As New ProcessINSFile.ClsCSVFeature()
   Fill_CSVFeatureFromMMFeature(currentCurrentICSVFeature, curMMF_Sphere)

   currentCurrentICSVFeature.Var1 = (nominalSphere.GetRadius() * 2).ToString("F3")

   LC_ConvertToCSVFeature = currentCurrentICSVFeature
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  LC_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return LC_ConvertToCSVFeature

 End Function

 ''' <summary>
 ''' Only the common fields are filled for a cone; Var1 and Var2 are not written back here.
 ''' </summary>
 Private Function LA_ConvertToCSVFeature(ByVal curMMF_Cone As MMF_Cone) As ProcessINSFile.ClsCSVFeature
  Try
   'Werterückgabe
   Dim nominalCone As New MFCone()
   nominalCone = curMMF_Cone.getNominal()

   Dim currentcurrentICSVFeature As New ProcessINSFile.ClsCSVFeature()
   Fill_CSVFeatureFromMMFeature(currentcurrentICSVFeature, curMMF_Cone) ' mmfeature to ICSVfeature

   LA_ConvertToCSVFeature = currentcurrentICSVFeature
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  LA_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return LA_ConvertToCSVFeature

 End Function
 ''' <summary>
 ''' Converts a cylinder back; Var1 gets twice the radius and Var2 the length, the inverse of LD.
 ''' </summary>
 Private Function LD_ConvertToCSVFeature(ByVal curMMF_Cylinder As MMF_Cylinder) As ProcessINSFile.ClsCSVFeature
  Try
   'Werterückgabe
   Dim nominalCylinder As New MFCylinder()
   nominalCylinder = curMMF_Cylinder.getNominal()

   Dim currentcurrentICSVFeature As New ProcessINSFile.ClsCSVFeature()
   Fill_CSVFeatureFromMMFeature(currentcurrentICSVFeature, curMMF_Cylinder) ' mmfeature to ICSVfeature
   currentcurrentICSVFeature.Var1 = (nominalCylinder.GetRadius() * 2).ToString("F3")
   currentcurrentICSVFeature.Var2 = nominalCylinder.GetLength().ToString("F3")

   LD_ConvertToCSVFeature = currentcurrentICSVFeature
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  LD_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return LD_ConvertToCSVFeature

 End Function
 ''' <summary>
 ''' Copies the CSV attributes shared by all feature types onto an SDK feature. Setting 1 gets the
 ''' parent set name, setting 0 the file name and setting 2 the thickness. Each text item becomes a
 ''' comment, each tolerance item goes to a key chosen by Type and feature class, and each MST pair
 ''' becomes a strategy. An exception shows a message naming the feature and returns False, leaving
 ''' in place any settings already added.
 ''' </summary>
 Private Function Fill_MMFeature(ByVal MM_Feature As MMFeature, ByVal CSVFeature As ProcessINSFile.ClsCSVFeature) As Boolean
  Dim bSuccess As Boolean = False
  Try
   Trace.WriteLine("Fill_MMFeature : " & MM_Feature.GetName)

   ' Setting 1 is written only when the parent set exists and has a non-empty name.
   If Not CSVFeature.ParentCSV_SET Is Nothing AndAlso Not String.IsNullOrEmpty(CSVFeature.ParentCSV_SET.Name) Then
    MM_Feature.AddSetting(1, CSVFeature.ParentCSV_SET.Name)
   End If
   MM_Feature.AddSetting(0, CSVFeature.CSVFullFileName)

   If Not CSVFeature.TXT Is Nothing Then
    For Each strTXT In CSVFeature.TXT.Items
     MM_Feature.AddComments(strTXT)
    Next
   End If

   Dim Thick As Double = GetDoubleFromString(CSVFeature.Thick)
   MM_Feature.AddSetting(2, Thick)

   If Not CSVFeature.TG Is Nothing Then
    For Each TolItem In CSVFeature.TG.TolItems
     ' Types "10", "11" and "12" go to keys 3, 4 and 5, which the reverse path labels X, Y and Z.
     ' Types "2", "4" and "13" are allowed only on the listed feature classes and raise an
     ' exception on any other class.
     Select Case TolItem.Type
      Case "10"
       MM_Feature.AddSetting(3, TolItem.Name, 10, TolItem.Lower, TolItem.Upper, CBool(TolItem.OutputFlag)) ' VWMP_TOL_TYPE = t_char10   35
      Case "11"
       MM_Feature.AddSetting(4, TolItem.Name, 11, TolItem.Lower, TolItem.Upper, CBool(TolItem.OutputFlag)) ' VWMP_TOL_TYPE = t_char11
      Case "12"
       MM_Feature.AddSetting(5, TolItem.Name, 12, TolItem.Lower, TolItem.Upper, CBool(TolItem.OutputFlag)) ' VWMP_TOL_TYPE = t_char12
      Case "2"
       Dim currentMMF_SurfacePoint = TryCast(MM_Feature, MMF_SurfacePoint)
       Dim currentMMF_Circle = TryCast(MM_Feature, MMF_Circle)
       Dim currentMMF_Cylinder = TryCast(MM_Feature, MMF_Cylinder)
       Dim currentMMF_Cone = TryCast(MM_Feature, MMF_Cone)
       If currentMMF_SurfacePoint IsNot Nothing OrElse currentMMF_Circle IsNot Nothing OrElse currentMMF_Cylinder IsNot Nothing OrElse currentMMF_Cone IsNot Nothing Then
        MM_Feature.AddSetting(6, TolItem.Name, 2, TolItem.Lower, TolItem.Upper, CBool(TolItem.OutputFlag)) ' VWMP_TOL_TYPE = Czw_t_p_PCONT_X = 2
       Else
        ' The throw ends the whole method through the outer catch, so the remaining tolerance
        ' items and all MST strategies of this feature are skipped.
        Throw New Exception("Unsupported feature type on axis type : " & TolItem.Type)
       End If
      Case "4"
       Dim currentMMF_Circle = TryCast(MM_Feature, MMF_Circle)
       Dim currentMMF_Sphere = TryCast(MM_Feature, MMF_Sphere)
       Dim currentMMF_RegularPolygon = TryCast(MM_Feature, MMF_RegularPolygon)
       Dim currentMMF_Cylinder = TryCast(MM_Feature, MMF_Cylinder)
       Dim currentMMF_RoundSlot = TryCast(MM_Feature, MMF_RoundSlot)
       Dim currentMMF_SquareSlot = TryCast(MM_Feature, MMF_SquareSlot)
       ' Type "4" goes to key 9 for round shapes and to key 7 for slots; the reverse path labels
       ' these keys D and W.
       If currentMMF_Circle IsNot Nothing OrElse currentMMF_Sphere IsNot Nothing OrElse currentMMF_RegularPolygon IsNot Nothing OrElse currentMMF_Cylinder IsNot Nothing Then
        MM_Feature.AddSetting(9, TolItem.Name, 4, TolItem.Lower, TolItem.Upper, CBool(TolItem.OutputFlag)) ' VWMP_TOL_TYPE = Durchmesser_top_base = 4
       ElseIf currentMMF_RoundSlot IsNot Nothing OrElse currentMMF_SquareSlot IsNot Nothing Then
        MM_Feature.AddSetting(7, TolItem.Name, 4, TolItem.Lower, TolItem.Upper, CBool(TolItem.OutputFlag)) ' VWMP_TOL_TYPE = Item/Feature 7
       Else
        Throw New Exception("Unsupported feature type on axis type : " & TolItem.Type)
       End If
      Case "13"
       Dim currentMMF_RoundSlot = TryCast(MM_Feature, MMF_RoundSlot)
       Dim currentMMF_SquareSlot = TryCast(MM_Feature, MMF_SquareSlot)
       If currentMMF_RoundSlot IsNot Nothing OrElse currentMMF_SquareSlot IsNot Nothing Then
        MM_Feature.AddSetting(10, TolItem.Name, 13, TolItem.Lower, TolItem.Upper, CBool(TolItem.OutputFlag)) ' VWMP_TOL_TYPE = rechtes_eck_db = 13
       Else
        Throw New Exception("Unsupported feature type on axis type : " & TolItem.Type)
       End If

      ' Unmapped types are not written to the feature; one item per type is collected in
      ' NotSupportedTolItems for later reporting.
      Case Else
       If NotSupportedTolItems.FindByType(TolItem.Type) Is Nothing Then
        NotSupportedTolItems.Add(TolItem)
       End If
     End Select
    Next
   End If

   If Not CSVFeature.MST Is Nothing Then
    For Each curPairs In CSVFeature.MST.ParamPairs
     MM_Feature.AddStrategy(curPairs.ParamName, curPairs.ParamValue)
    Next
   End If

   bSuccess = True
  Catch ex As Exception
   MessageBox.Show(ex.Message & vbCrLf & vbCrLf & CSVFeature.CSVFeatureName, "ConvertToSDK -  Fill_MMFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try
  Return bSuccess
 End Function

 ''' <summary>
 ''' Reads the shared attributes back from an SDK feature into a CSV feature that already exists. It
 ''' reads the parent set name, file name, comments, thickness, the reference vector from setting
 ''' 12, known strategy parameters and tolerance keys 3, 4, 5, 9, 7 and 10. Optional values are read
 ''' inside their own Try blocks, so one that cannot be read is skipped instead of ending the
 ''' method.
 ''' </summary>
 Private Function Fill_CSVFeature(ByVal MM_Feature As MMFeature, ByVal CSVFeature As ProcessINSFile.ClsCSVFeature) As Boolean
  Dim bSuccess As Boolean = False
  Try
   Trace.WriteLine("Fill_CSVFeature : " & MM_Feature.GetName)

   Dim parentCSV_SET As String = Nothing
   Try
    ' Wrapped separately so that a feature whose setting 1 cannot be read keeps parentCSV_SET as
    ' Nothing and leaves the parent name unchanged.
    parentCSV_SET = MM_Feature.GetStringSetting(1) 'ParentCSV_SET
   Catch ex As Exception

   End Try
   Dim FullFileName As String = MM_Feature.GetStringSetting(0)
   If Not CSVFeature.ParentCSV_SET Is Nothing AndAlso Not parentCSV_SET Is Nothing Then
    CSVFeature.ParentCSV_SET.Name = parentCSV_SET
   End If
   ' The file name is taken from BFCFileName, not from setting 0.
   CSVFeature.CSVFullFileName = BFCFileName

   ' Comments are read by index from 0 to count - 1; when there are no comments the loop does not
   ' run.
   For i As Integer = 0 To CInt(MM_Feature.GetNumberOfComments) - 1
    Dim CommentText As String = MM_Feature.GetComments(CUInt(i))
    CSVFeature.TXT.Items.Add(CommentText)
   Next

   Dim ItemCount As Integer = MM_Feature.GetNumberOfSettings()

   CSVFeature.Thick = MM_Feature.GetDoubleSetting(2).ToString("F3")

   ' A failure to read setting 12 leaves I2, J2 and K2 unchanged.
   Try
    Dim RefVectorIJK As RshKernel.Math.MGVectorT(Of Double) = MM_Feature.GetVectorSetting(12)
    CSVFeature.I2 = RefVectorIJK.X.ToString(VECTORFORMAT)
    CSVFeature.J2 = RefVectorIJK.Y.ToString(VECTORFORMAT)
    CSVFeature.K2 = RefVectorIJK.Z.ToString(VECTORFORMAT)
   Catch ex As Exception

   End Try

   Dim StrategySize As Integer = MM_Feature.GetNumberOfStrategies

   Dim tmpMST As Dictionary(Of String, String) = New Dictionary(Of String, String)

   ' Only these strategy names are read back, so parameters that Fill_MMFeature wrote under other
   ' names are not restored. The list contains "VWG_DIST_FORM_PT_BK" twice, which the lookup below
   ' tolerates.
   Dim StrategySearchArray() As String = New String() {"VWG_OFFSET_PROBING_PT", "VWG_NUM_PROBING_PTS", "VWG_DIST_PLANE_PT", "VWG_NUM_PLANE_PTS", "VWG_DIST_PRE_PROBING_PT1", "VWG_DIST_PRE_PROBING_PT2", "VWG_DIST_FORM_PT1", "VWG_DIST_FORM_PT2", "VWG_DIST_FORM_PT_BK", "VWG_DIST_FLANGE_PT1", "VWG_DIST_FLANGE_PT2", "VWG_PROBE_BALL_RADIUS", "VWG_COLLAR_RADIUS", "VWG_STANDARDPART", "VWG_MEASURE_REF", "VWG_DIAMETER", "VWG_OFFSET_PROBING_PT_AA", "VWG_DIST_PRE_PROBING_PT_BK", "VWG_DIST_FORM_PT_BK", "VWG_ELEMENT2", "VWG_NOMINAL", "VWG_Thread_Pitch", "VWG_Thread_Length", "VWG_Thread_Type"}

   For Each curStrategySearchString In StrategySearchArray
    If MM_Feature.IsStrategyExist(curStrategySearchString) Then
     Dim StrategyString As String = MM_Feature.GetStringStrategy(curStrategySearchString)

     Dim val As String
     ' Dictionary.Item throws for a missing key, and the catch then adds it. For a key already
     ' present the first value is kept, so a name repeated in the search array is stored only
     ' once.
     Try
      val = tmpMST.Item(curStrategySearchString)
     Catch ex As Exception
      tmpMST.Add(curStrategySearchString, StrategyString)
     End Try
    End If
   Next
   ' MST is replaced only when at least one strategy was found; otherwise the CSV feature keeps
   ' the MST it already had.
   If tmpMST.Count > 0 Then
    CSVFeature.MST = New ProcessINSFile.oCSV_MST()
    For Each kvp As KeyValuePair(Of String, String) In tmpMST
     CSVFeature.MST.ParamPairs.Add(New ProcessINSFile.oParamPair(kvp.Key, kvp.Value))
    Next
   End If
   ' Each key is tried on its own, so one key that cannot be read does not prevent the others from
   ' being added.
   Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, 3)
   Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, 4)
   Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, 5)
   Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, 9)
   Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, 7)
   Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, 10)
   bSuccess = True
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK -  Fill_CSVFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try
  Return bSuccess
 End Function

 ''' <summary>
 ''' Converts a string value to a double value.
 ''' </summary>
 ''' <param name="sValue"></param>
 ''' <returns></returns>
 ''' <remarks></remarks>
 Private Shared Function GetDoubleFromString(ByVal sValue As String) As Double
  Dim NewDouble As Double = 0.0
  Try
   If String.IsNullOrEmpty(sValue) Then
    NewDouble = 0.0
    ' Exit Function returns the function's implicit return value, which is still 0.0 here, not
    ' NewDouble; both are 0 in this case.
    Exit Function
   End If

   ' CDbl follows the current culture's number format, so the decimal separator expected in the
   ' CSV text depends on the machine's settings.
   NewDouble = CDbl(sValue)
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK - GetDoubleFromString()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try
  Return NewDouble

 End Function
 ''' <summary>
 ''' Attaches the plane surface point named by sPlaneID as the section-plane input of an AC or Bx
 ''' feature. An empty name, an empty dictionary or an unknown name leaves the feature unchanged and
 ''' still returns True. An exception, such as PlaneDictionary not yet being created, gives False.
 ''' </summary>
 Private Shared Function Assign_SectionCutPlane(ByVal sPlaneID As String, ByRef AcOrBxContourPoint As MMF_ExtendedSurfacePoint) As Boolean
  Dim bSuccess As Boolean = False
  Try
   If Not String.IsNullOrEmpty(sPlaneID) Then
    If PlaneDictionary.Count > 0 Then
     Dim curMMF_SurfacePoint As MMF_SurfacePoint = Nothing
     If PlaneDictionary.TryGetValue(sPlaneID, curMMF_SurfacePoint) Then
      If Not curMMF_SurfacePoint Is Nothing Then
       AcOrBxContourPoint.SetInputData(RshKernel.Feature.VWMM.MSurfacePointTypeId.VWMM_SECTION_PLANE, curMMF_SurfacePoint)
      End If
     End If
    End If
   End If

   bSuccess = True
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK - Assign_SectionCutPlane()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return bSuccess
 End Function
 ''' <summary>
 ''' Reads one tolerance setting key into a new CSV_TOL and appends it to the feature's TG list,
 ''' creating TG on first use. The key fixes the axis letter and which output flag is set: 3 is X, 4
 ''' Y, 5 Z, 9 D, 7 W and 10 L, and keys 9 and 7 both set the fourth flag. If reading the key
 ''' throws, the inner Try swallows it: no item is added, TG is not created by this call, and the
 ''' function still returns True.
 ''' </summary>
 Private Shared Function Fill_TolerancesOfCSVFeatureFromMMFeature(ByVal CSVFeature As ProcessINSFile.ClsCSVFeature, ByVal MM_Feature As MMFeature, ByVal curMSettingKey As RshKernel.Feature.MSettingKey) As Boolean
  Dim bSuccess As Boolean = False
  Try
   Dim strType As String = String.Empty
   Dim iType As Integer
   Dim lower, upper As Double
   Dim bOutputFlag As Boolean
   Try
    MM_Feature.GetToleranceSetting(curMSettingKey, strType, iType, lower, upper, bOutputFlag)
    If CSVFeature.TG Is Nothing Then
     CSVFeature.TG = New ProcessINSFile.CSV_TG()
    End If
    Dim currentTolItem As New ProcessINSFile.CSV_TOL()
    ' The Boolean output flag is stored as "1" or "0", which CBool in Fill_MMFeature turns back
    ' into True or False.
    currentTolItem.OutputFlag = If(bOutputFlag, "1", "0")
    currentTolItem.Type = iType.ToString
    ' Limits are written with three decimals, so a lower limit of -0.25 becomes "-0.250".
    currentTolItem.Lower = lower.ToString("F3")
    currentTolItem.Upper = upper.ToString("F3")
    Select Case curMSettingKey
     Case 3
      currentTolItem.AxisLetter = "X"
      If bOutputFlag Then
       CSVFeature.OutputFlags.Is_TolItem_1_ERuleDimension = True
      End If
     Case 4
      currentTolItem.AxisLetter = "Y"
      If bOutputFlag Then
       CSVFeature.OutputFlags.Is_TolItem_2_ERuleDimension = True
      End If
     Case 5
      currentTolItem.AxisLetter = "Z"
      If bOutputFlag Then
       CSVFeature.OutputFlags.Is_TolItem_3_ERuleDimension = True
      End If
     Case 9
      currentTolItem.AxisLetter = "D"
      If bOutputFlag Then
       CSVFeature.OutputFlags.Is_TolItem_4_ERuleDimension = True
      End If

     Case 7
      currentTolItem.AxisLetter = "W"
      If bOutputFlag Then
       CSVFeature.OutputFlags.Is_TolItem_4_ERuleDimension = True
      End If

     Case 10
      currentTolItem.AxisLetter = "L"
      If bOutputFlag Then
       CSVFeature.OutputFlags.Is_TolItem_5_ERuleDimension = True
      End If

    End Select
    CSVFeature.TG.TolItems.Add(currentTolItem)
   Catch ex As Exception

   End Try

   bSuccess = True
  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK - Fill_CSVFeatureFromMMFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try
  Return bSuccess
 End Function
 ''' <summary>
 ''' Creates a new CSV feature through the ByRef parameter and fills it from an SDK feature. It
 ''' copies the centre, normal and X direction of the nominal geometry, the name and the file name,
 ''' and a CSV feature type derived from the SDK class. It then fills the shared settings through
 ''' Fill_CSVFeature. Each class is tested in its own If block, so if more than one cast succeeded,
 ''' the last matching block would set the values.
 ''' </summary>
 Private Function Fill_CSVFeatureFromMMFeature(ByRef CSVFeature As ProcessINSFile.ClsCSVFeature, ByVal MM_Feature As MMFeature) As Double
  Try

   Dim curCircle = TryCast(MM_Feature, MMF_Circle)
   Dim currentMMF_Sphere = TryCast(MM_Feature, MMF_Sphere)
   Dim currentMMF_RegularPolygon = TryCast(MM_Feature, MMF_RegularPolygon)
   Dim currentMMF_Cylinder = TryCast(MM_Feature, MMF_Cylinder)
   Dim currentMMF_RoundSlot = TryCast(MM_Feature, MMF_RoundSlot)
   Dim currentMMF_SquareSlot = TryCast(MM_Feature, MMF_SquareSlot)
   Dim currentMMF_SurfacePoint = TryCast(MM_Feature, MMF_SurfacePoint)
   Dim currentMMF_Cone = TryCast(MM_Feature, MMF_Cone)


   Dim NominalPointXYZ As RshKernel.Point.MGPointT(Of Double)
   Dim NominalVectorIJK As RshKernel.Math.MGVectorT(Of Double)
   Dim NominalPlaneIJK As RshKernel.Math.MGVectorT(Of Double)


   If Not curCircle Is Nothing Then
    NominalPointXYZ = curCircle.getNominal().GetCenter()
    NominalVectorIJK = curCircle.getNominal().GetNormalDir().Value
    NominalPlaneIJK = curCircle.getNominal().GetXDir().Value

   End If

   If Not currentMMF_Sphere Is Nothing Then
    NominalPointXYZ = currentMMF_Sphere.getNominal().GetCenter()
    NominalVectorIJK = currentMMF_Sphere.getNominal().GetNormalDir().Value
    NominalPlaneIJK = currentMMF_Sphere.getNominal().GetXDir().Value
   End If

   If Not currentMMF_RegularPolygon Is Nothing Then
    NominalPointXYZ = currentMMF_RegularPolygon.getNominal().GetCenter()
    NominalVectorIJK = currentMMF_RegularPolygon.getNominal().GetNormalDir.Value
    NominalPlaneIJK = currentMMF_RegularPolygon.getNominal().GetXDir.Value
   End If

   If Not currentMMF_Cylinder Is Nothing Then
    NominalPointXYZ = currentMMF_Cylinder.getNominal().GetCenter()
    NominalVectorIJK = currentMMF_Cylinder.getNominal().GetNormalDir.Value
    NominalPlaneIJK = currentMMF_Cylinder.getNominal().GetXDir.Value
   End If

   If Not currentMMF_RoundSlot Is Nothing Then
    NominalPointXYZ = currentMMF_RoundSlot.getNominal().GetCenter()
    NominalVectorIJK = currentMMF_RoundSlot.getNominal().GetNormalDir.Value
    NominalPlaneIJK = currentMMF_RoundSlot.getNominal().GetXDir.Value
   End If

   If Not currentMMF_SquareSlot Is Nothing Then
    NominalPointXYZ = currentMMF_SquareSlot.getNominal().GetCenter()
    NominalVectorIJK = currentMMF_SquareSlot.getNominal().GetNormalDir.Value
    NominalPlaneIJK = currentMMF_SquareSlot.getNominal().GetXDir.Value
   End If

   If Not currentMMF_Cone Is Nothing Then
    NominalPointXYZ = currentMMF_Cone.getNominal().GetCenter()
    NominalVectorIJK = currentMMF_Cone.getNominal().GetNormalDir.Value
    NominalPlaneIJK = currentMMF_Cone.getNominal().GetXDir.Value
   End If

   If Not currentMMF_SurfacePoint Is Nothing Then
    NominalPointXYZ = currentMMF_SurfacePoint.getNominal().GetCenter()
    NominalVectorIJK = currentMMF_SurfacePoint.getNominal().GetNormalDir.Value
    NominalPlaneIJK = currentMMF_SurfacePoint.getNominal().GetXDir.Value
   End If

   If Not currentMMF_Sphere Is Nothing Then
    NominalPointXYZ = currentMMF_Sphere.getNominal().GetCenter()
    NominalVectorIJK = currentMMF_Sphere.getNominal().GetNormalDir.Value
    NominalPlaneIJK = currentMMF_Sphere.getNominal().GetXDir.Value
   End If

   ' The new instance replaces whatever the caller passed, so callers may pass Nothing or a fresh
   ' object; only the object created here is filled.
   CSVFeature = New ProcessINSFile.ClsCSVFeature()

   CSVFeature.CSVFeatureName = MM_Feature.GetName()
   CSVFeature.CSVFullFileName = BFCFileName

   CSVFeature.X = NominalPointXYZ.X.ToString("F3")
   CSVFeature.Y = NominalPointXYZ.Y.ToString("F3")
   CSVFeature.Z = NominalPointXYZ.Z.ToString("F3")
   ' Direction components use VECTORFORMAT with seven decimals, while coordinates use three.
   CSVFeature.I = NominalVectorIJK.X.ToString(VECTORFORMAT)
   CSVFeature.J = NominalVectorIJK.Y.ToString(VECTORFORMAT)
   CSVFeature.K = NominalVectorIJK.Z.ToString(VECTORFORMAT)
   ' The X direction is written to I1, J1 and K1 only for slots, matching the fields from which DG
   ' and EG read their main axis.
   If Not currentMMF_RoundSlot Is Nothing OrElse Not currentMMF_SquareSlot Is Nothing Then
    CSVFeature.I1 = NominalPlaneIJK.X.ToString(VECTORFORMAT)
    CSVFeature.J1 = NominalPlaneIJK.Y.ToString(VECTORFORMAT)
    CSVFeature.K1 = NominalPlaneIJK.Z.ToString(VECTORFORMAT)
   End If

   ' A circle gives "CIR", a polygon "HEX", both slot kinds "SLT" with Attr1 "ROUND" or "FLAT",
   ' and a surface point "PT"; spheres, cylinders and cones get no type here.
   If Not curCircle Is Nothing Then
    CSVFeature.CSVFeatureType = "CIR"
   End If
   If Not currentMMF_RegularPolygon Is Nothing Then
    CSVFeature.CSVFeatureType = "HEX"
   End If
   If Not currentMMF_RoundSlot Is Nothing OrElse Not currentMMF_SquareSlot Is Nothing Then
    CSVFeature.CSVFeatureType = "SLT"
    If Not currentMMF_RoundSlot Is Nothing Then
     CSVFeature.Attr1 = "ROUND"
    End If
    If Not currentMMF_SquareSlot Is Nothing Then
     CSVFeature.Attr1 = "FLAT"
    End If
   End If
   If Not currentMMF_SurfacePoint Is Nothing Then
    CSVFeature.CSVFeatureType = "PT"
   End If

   ' die orientProbingCodes über alle Elemente durchgehen, um die IN0XX und PC0XX zu finden
   CSVFeature.Parent.FindPCDTypeAndAssignAssociatedImage(CSVFeature)

   ' Runs after the geometry has been filled, so that settings, strategies and tolerances are
   ' added to the fully created CSV feature.
   Fill_CSVFeature(MM_Feature, CSVFeature)

  Catch ex As Exception
   MessageBox.Show(ex.Message, "ConvertToSDK - Fill_CSVFeatureFromMMFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
  End Try

  Return Fill_CSVFeatureFromMMFeature

 End Function


End Class
