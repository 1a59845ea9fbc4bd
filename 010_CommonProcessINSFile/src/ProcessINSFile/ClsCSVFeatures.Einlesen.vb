Imports System.ComponentModel
Imports System.Globalization
Imports System.IO

Partial Public Module ProcessINSFile

    Partial Public Class ClsCSVFeatures

        ''' <summary>
        ''' Reads a CSV file into CSVFeatures, after what it holds already. One record a line, fields
        ''' separated by ";", the first field the record kind; empty lines and lines starting with
        ''' "#" are skipped. Numbers use a decimal point.
        '''   SET;name                      the following FEAT records belong to this set ("SET;" ends it)
        '''   FEAT;name;type;method;X;Y;Z;I;J;K;I1;J1;K1;I2;J2;K2;Var1;Var2;Thick;Attr1;RoleName;Orient;Flip(0/1)
        '''   TXT;feature;comment line
        '''   TOL;feature;type;name;lower;upper;outputflag(0/1)[;axis letter]
        '''   MST;feature;strategy name;value
        '''   OPR;name;operation type;feature[;feature...]   (its main feature is the FEAT of its name, else its first feature)
        ''' A record names only features read before it. A wrong record throws a FormatException
        ''' naming the file and line.
        ''' </summary>
        Public Sub Einlesen_CSVDatei(sFileName As String,
                                     CSVFeatures As ClsCSVFeatures,
                                     _CSVSettings As oCSVSettings,
                                     Operation As ENUM_OPERATION,
                                     Loc_AsyncWorker As BackgroundWorker,
                                     e As DoWorkEventArgs)
            CSVFeatures.CSVSettings = _CSVSettings
            Dim currentSet As CSV_SET = Nothing
            Dim lineNumber = 0

            For Each line In File.ReadLines(sFileName)
                lineNumber += 1
                If Loc_AsyncWorker IsNot Nothing AndAlso Loc_AsyncWorker.CancellationPending Then
                    e.Cancel = True
                    Return
                End If
                If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For

                Dim f = line.Split(";"c)
                Dim Field = Function(index As Integer) If(index < f.Length, f(index).Trim(), "")
                Dim Feature = Function(index As Integer) As ClsCSVFeature
                                  Dim found = CSVFeatures.FindCSVFeatureByName(Field(index))
                                  If found Is Nothing Then Throw New FormatException($"{sFileName}, line {lineNumber}: unknown feature '{Field(index)}'")
                                  Return found
                              End Function

                Select Case Field(0).ToUpperInvariant()
                    Case "SET"
                        currentSet = If(Field(1) = "", Nothing, New CSV_SET With {.Name = Field(1)})

                    Case "FEAT"
                        Dim aFeature As New ClsCSVFeature With {
                            .ID = Field(1), .CSVFeatureName = Field(1), .CSVFullFileName = sFileName,
                            .CSVFeatureType = Field(2), .VWMP = Field(3),
                            .X = Number(Field(4)), .Y = Number(Field(5)), .Z = Number(Field(6)),
                            .IUnflipped = Number(Field(7)), .JUnflipped = Number(Field(8)), .KUnflipped = Number(Field(9)),
                            .I1 = Number(Field(10)), .J1 = Number(Field(11)), .K1 = Number(Field(12)),
                            .I2 = Number(Field(13)), .J2 = Number(Field(14)), .K2 = Number(Field(15)),
                            .Var1 = Number(Field(16)), .Var2 = Number(Field(17)), .Thick = Number(Field(18)), .Attr1 = Field(19),
                            .RoleName = Field(20), .Orient = Field(21), .IsMarkedForFlipVector = Field(22) = "1",
                            .ParentCSV_SET = currentSet, .Parent = CSVFeatures, .CSVSettings = _CSVSettings, .CSVInputLine = line}
                        aFeature.I = Flip(aFeature.IUnflipped, aFeature.IsMarkedForFlipVector)
                        aFeature.J = Flip(aFeature.JUnflipped, aFeature.IsMarkedForFlipVector)
                        aFeature.K = Flip(aFeature.KUnflipped, aFeature.IsMarkedForFlipVector)
                        CSVFeatures.FindPCDTypeAndAssignAssociatedImage(aFeature)
                        ' A round hole or polygon of 10 mm or more takes the writers' "≥ 10 mm" steps.
                        aFeature.IsDurchmesserGGZehn = aFeature.PCDType <> "SLOT" AndAlso ToDouble(aFeature.Var1) >= 10
                        ' The strategy is the one the method code names; a cap nut (HM) is a standard part.
                        aFeature.MST.StrategyName = aFeature.GetMessStrategyName()
                        If aFeature.VWMP = "HM" Then aFeature.Normteil = ClsNormteil.FromFeature(aFeature)
                        CSVFeatures.AllCSVFeaturesAndOperations.Add(aFeature)

                    Case "TXT"
                        Feature(1).TXT.Items.Add(String.Join(";", f.Skip(2)))

                    Case "TOL"
                        Feature(1).TG.TolItems.Add(New CSV_TOL With {
                            .Type = Field(2), .Name = Field(3), .Lower = Number(Field(4)), .Upper = Number(Field(5)),
                            .OutputFlag = Field(6), .AxisLetter = Field(7)})
                        ' The IXVIVAN_IPP distances read their bounds as TolCharacteristic1-4: the tolerance types 4 (3D), 10, 11, 12 (X, Y, Z).
                        Dim n = Array.IndexOf({"4", "10", "11", "12"}, Field(2)) + 1
                        If n > 0 Then
                            Feature(1).ImportDictionary($"TolCharacteristic{n}.LowerToleranceValue") = Number(Field(4))
                            Feature(1).ImportDictionary($"TolCharacteristic{n}.UpperToleranceValue") = Number(Field(5))
                        End If

                    Case "MST"
                        Feature(1).MST.ParamPairs.Add(New oParamPair(Field(2), Field(3)))
                        ' The strategy parameter Offset is the feature's depth: the VW writers measure the hole wall that deep.
                        If Field(2) = ClsPMPStrings.PMP_Offset Then Feature(1).MeasureDepth = ToDouble(Number(Field(3)))
                        If Field(2) = "VWG_STANDARDPART" Then Feature(1).Normteil = ClsNormteil.FromFeature(Feature(1), Field(3))

                    Case "OPR"
                        Dim aOPR As New CSV_OPR With {.ID = Field(1), .Name = Field(1), .OperationType = Field(2), .CSVFullFileName = sFileName, .CSVInputLine = line}
                        For index = 3 To f.Length - 1
                            aOPR.FeatureInExecutionOrder.Add(Feature(index))
                            aOPR.Features.Add(Field(index))
                            aOPR.Pairs.Add(New oPair With {.RoleName = Feature(index).RoleName, .FeatureName = Field(index), .CSVFeature = Feature(index)})
                        Next
                        If aOPR.FeatureInExecutionOrder.Count = 0 Then Throw New FormatException($"{sFileName}, line {lineNumber}: operation without features")
                        ' A feature of the operation's own name, read before it, is the operation's feature; else its first feature.
                        aOPR.CSVFeature = If(CSVFeatures.FindCSVFeatureByName(aOPR.Name), aOPR.FeatureInExecutionOrder(0))
                        aOPR.AssociateImageFromOPRType()
                        CSVFeatures.AllCSVFeaturesAndOperations.Add(aOPR)

                    Case Else
                        Throw New FormatException($"{sFileName}, line {lineNumber}: unknown record '{Field(0)}'")
                End Select
            Next
        End Sub

        ''' <summary>
        ''' The vector component reversed when the feature is marked for flipping.
        ''' </summary>
        Private Shared Function Flip(value As String, isFlipped As Boolean) As String
            If Not isFlipped OrElse value = "" Then Return value
            Return (0 - ToDouble(value)).ToString(CultureInfo.CurrentCulture)
        End Function

        ''' <summary>
        ''' A number of the file (decimal point) as the model hands it on: with the decimal separator of the
        ''' current culture, which CDbl and ToDouble read.
        ''' </summary>
        Private Shared Function Number(value As String) As String
            Return value.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        End Function

    End Class

End Module
