' Builds cross-validation train/evaluation file pairs from ARFF or SVM Light data, writes matching
' batch command lines, and turns an ARFF-based batch file into an SVM Light batch. The three
' Multiple routines loop over a range of feature counts and a number of repeated sets. For each
' pass they build a file base name and hand it to a pair builder. The preload variants load the
' ARFF once and reuse the arrays, while MakeCrossValidationFilePairsMultiple rereads the input on
' every pass. Each pair builder shuffles row numbers with PermuteList, maps shuffled positions to
' folds, and per fold writes one training and one evaluation file plus commands to batch writers
' that the caller owns and these routines never close. Progress goes to the form caption and
' progress bar, with DoEvents so the window repaints during long loops.
Imports VB = Microsoft.VisualBasic


Partial Module DataMining

#Region "SVM Light"
    ''' <summary>
    ''' Reads the batch file line by line. For every line that holds the arffTrain, arffEval and
    ''' results markers, it extracts both ARFF paths, converts each ARFF file to an SVM Light file,
    ''' and writes a learn line and a classify line to the output batch. Blank lines are skipped
    ''' without a prompt.
    ''' </summary>
    Public Sub ConvertArffBatchToSVMLightBatch(ByVal sArffBatchFileIn As String, ByVal sSVMlightBatchFileOut As String, ByRef frmForm As Form)
        Dim srIn As IO.StreamReader
        Dim swOut As IO.StreamWriter
        Dim sLine As String
        Dim iArffStart As Integer
        Dim iArffEnd As Integer
        Dim iArffOut As Integer
        Dim sArffInput As String
        Dim sArffOutput As String
        Dim sSVMlightInput As String
        Dim sSVMlightOutput As String
        Dim iLine, iFolds, iFoldStart, iFoldEnd As Integer

        srIn = New IO.StreamReader(sArffBatchFileIn)
        swOut = New IO.StreamWriter(sSVMlightBatchFileOut)
        Try
            sLine = srIn.ReadLine
            While Not sLine Is Nothing
                If sLine <> "" Then
                    ' IndexOf gives -1 when a marker is absent, and the > 0 test below also
                    ' rejects a marker at position 0. So each marker must come after some text,
                    ' such as the command name. The results marker includes the closing quote of
                    ' the eval path and the opening quote of the results path, so the eval path
                    ' must be quoted.
                    iArffStart = sLine.IndexOf(" arffTrain ")
                    iArffEnd = sLine.IndexOf(" arffEval ")
                    iArffOut = sLine.IndexOf(""" results """)
                    If iArffStart > 0 And iArffEnd > 0 And iArffOut > 0 Then
                        ' Counts matched lines only, starting from the Integer default of zero; it
                        ' is shown in the caption.
                        iLine = iLine + 1
                        'get input arff filename
                        iArffStart = iArffStart + 11
                        ' Spaces are trimmed first, then quotes, then backslashes become forward
                        ' slashes: arffTrain "C:\d\a train1.arff" arffEval yields C:/d/a
                        ' train1.arff.
                        sArffInput = sLine.Substring(iArffStart, iArffEnd - iArffStart).Trim
                        sArffInput = sArffInput.Trim(New Char() {""""c})
                        sArffInput = sArffInput.Replace("\", "/")
                        'get output arff filename
                        iArffEnd = iArffEnd + 10
                        sArffOutput = sLine.Substring(iArffEnd, iArffOut - iArffEnd).Trim
                        sArffOutput = sArffOutput.Trim(New Char() {""""c})
                        sArffOutput = sArffOutput.Replace("\", "/")

                        ' These names are both the conversion targets and the paths written into
                        ' the batch lines, so the two must stay in step.
                        sSVMlightInput = s_ChopFileNameExtension(sArffInput) & "_SVMlight"
                        sSVMlightOutput = s_ChopFileNameExtension(sArffOutput) & "_SVMlight"

                        ' The evaluation file is converted before the training file, each by
                        ' streaming through ConvertArffToSVMlightWithoutLoadingIntoMemory. The
                        ' caption update plus DoEvents lets the window show which file has just
                        ' finished.
                        Call ConvertArffToSVMlightWithoutLoadingIntoMemory(sArffOutput, sSVMlightOutput)
                        frmForm.Text = CStr(iLine) & " " & sArffOutput & " converted to SVM Light"
                        System.Windows.Forms.Application.DoEvents()


                        Call ConvertArffToSVMlightWithoutLoadingIntoMemory(sArffInput, sSVMlightInput)
                        frmForm.Text = CStr(iLine) & " " & sArffInput & " converted to SVM Light"
                        System.Windows.Forms.Application.DoEvents()


                        ' Two lines are written per matched input line, learn before classify,
                        ' because classify reads the model file that learn writes. The model and
                        ' the prediction are both named from the training file, e.g.
                        ' X_SVMlight_model and X_SVMlight_prediction.
                        swOut.WriteLine("svm_multiclass_learn -c 5000 -v 0 """ & sSVMlightInput & """ """ & sSVMlightInput & "_model""")
                        swOut.WriteLine("svm_multiclass_classify """ & sSVMlightOutput & """ """ & sSVMlightInput & "_model"" """ & sSVMlightInput & "_prediction""")

                    Else
                        ' No or Cancel stops the whole conversion; lines already written stay in
                        ' the output batch. The Finally block still runs after Exit Sub.
                        If MsgBox("Can't find training and evaluation files in line" & vbCrLf & sLine & vbCrLf & "Continue?", MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then
                            srIn.Close()
                            swOut.Close()
                            Exit Sub
                        End If
                    End If
                End If
                sLine = srIn.ReadLine
            End While
        Finally
            srIn.Close()
            swOut.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Splits an SVM Light file into iTotalFolds train/eval pairs by streaming it once. It writes
    ''' each nonblank line to the eval file of its fold and to the train file of every other fold.
    ''' It can then shrink each training file to the top features, and writes a learn and a classify
    ''' command per fold when a batch writer is given.
    ''' </summary>
    Sub MakeCrossValidationFilePairsFromSVMlight(ByRef sSVMlightFileIn As String, ByVal iTotalFolds As Integer, ByVal iFeaturesToSelect As Integer, ByVal iFeatureSelectionMethod As Integer, ByRef sSVMlightFileBaseOut As String, ByRef swBatchCommands As IO.StreamWriter)
        Dim srIn As IO.StreamReader
        Dim swTrainFolds(iTotalFolds) As IO.StreamWriter
        Dim swEvalFolds(iTotalFolds) As IO.StreamWriter
        Dim sTrainFilePart, sTrainFileFull As String
        Dim sEvalFilePart, sEvalFileFull As String
        Dim sLine As String
        Dim iRowCount As Integer
        Dim iRowSelect(), iRowSeq() As Integer
        Dim bSelected() As Boolean
        Dim iRow, iFold As Integer
        Dim iInFolds, iOutFolds As Integer
        ' Arrays run from 0 to iRowCount with index 0 unused. The count from i_CountLinesInFile
        ' must be at least the number of nonblank lines, because iRowSelect is indexed by each
        ' nonblank line's number below.
        iRowCount = i_CountLinesInFile(sSVMlightFileIn)
        ReDim iRowSeq(iRowCount), iRowSelect(iRowCount), bSelected(iRowCount)
        For iRow = 1 To iRowCount
            iRowSeq(iRow) = iRow
        Next
        ' After shuffling, iRowSeq holds each number 1..N once in random order, so spreading those
        ' numbers evenly over folds puts random rows in each fold.
        PermuteList(iRowSeq, iRowCount)
        For iRow = 1 To iRowCount
            ' "/" is floating division and Int floors it. With N=10 and 3 folds, shuffled values
            ' 1-4 give 0, 0.3, 0.6, 0.9 (fold 1), 5-7 give 1.2-1.8 (fold 2), and 8-10 give 2.1-2.7
            ' (fold 3), so the fold sizes are 4, 3 and 3.
            iRowSelect(iRow) = 1 + Int((iTotalFolds * (iRowSeq(iRow) - 1)) / iRowCount)
        Next

        'create the files
        For iFold = 1 To iTotalFolds
            ' Names carry no extension: base B and fold 3 give Btrain3, Beval3, Btrain3_model and
            ' Beval3_prediction.
            sTrainFilePart = sSVMlightFileBaseOut & "train" & CStr(iFold)
            swTrainFolds(iFold) = New IO.StreamWriter(sTrainFilePart)
            sEvalFilePart = sSVMlightFileBaseOut & "eval" & CStr(iFold)
            swEvalFolds(iFold) = New IO.StreamWriter(sEvalFilePart)
            Dim sModelFile As String = sSVMlightFileBaseOut & "train" & CStr(iFold) & "_model"
            Dim sPredictionFile As String = sSVMlightFileBaseOut & "eval" & CStr(iFold) & "_prediction"
            ' The command prefixes are joined directly to the opening quote of the first file
            ' name. No lines are written when the writer is Nothing, and the writer is left open
            ' for the caller.
            If Not swBatchCommands Is Nothing Then swBatchCommands.WriteLine(sgSVMLightLearnCommand & """" & sTrainFilePart & """ """ & sModelFile & """")
            If Not swBatchCommands Is Nothing Then swBatchCommands.WriteLine(sgSVMLightClassifyCommand & """" & sEvalFilePart & """ """ & sModelFile & """ """ & sPredictionFile & """")
        Next

        'fill the files with data read from original data file
        srIn = New IO.StreamReader(sSVMlightFileIn)
        sLine = srIn.ReadLine()
        iRow = 0
        While Not sLine Is Nothing
            ' Blank lines are neither counted nor written, so iRow numbers only the nonblank
            ' lines. This keeps it aligned with the fold assignment made above.
            If sLine <> "" Then
                iRow = iRow + 1
                For iFold = 1 To iTotalFolds
                    If iRowSelect(iRow) = iFold Then
                        swEvalFolds(iFold).WriteLine(sLine)
                    Else
                        swTrainFolds(iFold).WriteLine(sLine)
                    End If
                Next
            End If
            sLine = srIn.ReadLine()
        End While


        'close the files
        For iFold = 1 To iTotalFolds
            ' The writers are closed first so that their data is flushed and each training file
            ' can be moved.
            swTrainFolds(iFold).Close()
            swEvalFolds(iFold).Close()

            ' Only training files are reduced; eval files keep every feature. File.Move throws if
            ' a _temp file with that name already exists. The reduced file is written back under
            ' the original training name, so the batch lines written earlier stay valid.
            If iFeaturesToSelect > 0 Then
                sTrainFilePart = sSVMlightFileBaseOut & "train" & CStr(iFold)
                System.IO.File.Move(sTrainFilePart, sTrainFilePart & "_temp")
                MakeSVMLightWithTopNFeatures(sTrainFilePart & "_temp", iFeaturesToSelect, iFeatureSelectionMethod, sTrainFilePart)
                System.IO.File.Delete(sTrainFilePart & "_temp")
            End If
        Next
        srIn.Close()
    End Sub
#End Region

#Region "ARFF file manipulation commands"

    ''' <summary>
    ''' Loads one ARFF file into memory, then produces iTotalSetsOfFiles independent
    ''' cross-validation splits for each feature count from iMinFeatures to iMaxFeatures. All passes
    ''' reuse the loaded arrays, and the form's progress bar tracks the passes.
    ''' </summary>
    Public Sub MakeCrossValidationFilePairsMultiplePreloadArff(ByRef sArffFileIn As String, ByVal iTotalFolds As Integer, ByVal iTextsToSelectEachTime As Integer, ByVal iMinFeatures As Integer, ByVal iMaxFeatures As Integer, ByVal iStepFeatures As Integer, ByVal iFeatureSelectionMethod As Integer, ByVal iTotalSetsOfFiles As Integer, ByRef sFolderAndFileBaseOut As String, ByRef swBatchCommandsAll As IO.StreamWriter, ByRef swBatchCommandsSmoBayes As IO.StreamWriter, ByVal bSVMLightFormat As Boolean, ByRef frmForm As frmSentiStrengthMain)
        Dim iAttributesCount, iData1(,), iData2(,), iData3(,), iData4(,), iDataCount1, iDataCount2, iDataCount3, iDataCount4, iDataCountAll As Integer
        Dim sAttributes() As String
        Dim iAttributesLessPtr(), iAttributesMorePtr() As Integer
        Dim sHeader As String
        Dim iSet, iFeatures, iFeaturesStep, iFeaturesFinish As Integer
        Dim sFileBase As String
        Dim iTotalJobsToDo As Integer
        Dim iTotalJobsCompleted As Integer

        frmForm.Text = "Loading " & sArffFileIn
        System.Windows.Forms.Application.DoEvents()

        frmForm.sbpFile.Text = sArffFileIn
        frmForm.sbpTask.Text = VB.Format(VB.Now, "General Date")

        ' The single load fills iData1 and iDataCount1, which every pass below shares without
        ' reloading.
        LoadARFF(sArffFileIn, sHeader, sAttributes, iAttributesLessPtr, iAttributesMorePtr, iAttributesCount, iData1, iDataCount1)

        If iStepFeatures > 0 Then
            ' Example: min 100, max 500, step 100 and 3 sets give (1 + 4) × 3 = 15 jobs. "/" is
            ' floating division and the result is converted to Integer.
            iTotalJobsToDo = (1 + ((iMaxFeatures - iMinFeatures) / iStepFeatures)) * iTotalSetsOfFiles
        Else
            ' A step of 0 makes the minimum feature count only.
            If iStepFeatures = 0 Then iMaxFeatures = iMinFeatures : iStepFeatures = 1
            iTotalJobsToDo = 1 + iTotalSetsOfFiles
        End If

        frmForm.pbProgress.Visible = True
        frmForm.pbProgress.Maximum = iTotalJobsToDo
        frmForm.pbProgress.Value = 0
        System.Windows.Forms.Application.DoEvents()


        ' Each inner call shuffles the rows again, so repeated sets with the same feature count
        ' differ only in their random split.
        For iFeatures = iMinFeatures To iMaxFeatures Step iStepFeatures
            For iSet = 1 To iTotalSetsOfFiles
                iTotalJobsCompleted = iTotalJobsCompleted + 1
                frmForm.Text = CStr(iTotalJobsCompleted) & "/" & CStr(iTotalJobsToDo) & ": " & CStr(iFeatures) & " features, set " & CStr(iSet)
                frmForm.pbProgress.Value = iTotalJobsCompleted
                System.Windows.Forms.Application.DoEvents()

                If iFeatures = 0 Then
                    ' With s_ChopFileNameExtension applied to base B, 200 features, set 2 and 10
                    ' folds give "B_200_2 10fold". Zero features give "B_2 10 fold". The builder
                    ' then appends train1.arff, eval1.arff and so on.
                    sFileBase = s_ChopFileNameExtension(sFolderAndFileBaseOut) & "_" & CStr(iSet) & " " & CStr(iTotalFolds) & " fold"
                Else
                    sFileBase = s_ChopFileNameExtension(sFolderAndFileBaseOut) & "_" & CStr(iFeatures) & "_" & CStr(iSet) & " " & CStr(iTotalFolds) & "fold"
                End If

                If bSVMLightFormat Then
                    MsgBox("Not done for svmlight yet, sorry")
                    Exit Sub
                Else
                    ' True asks for the evaluation files to keep the same features as the training
                    ' files, and iTextsToSelectEachTime is passed through to choose the split
                    ' mode.
                    Call MakeCrossValidationFilePairsFromLoadedARFF(sHeader, sAttributes, iAttributesLessPtr, iAttributesMorePtr, iAttributesCount, iData1, iDataCount1, iTotalFolds, iTextsToSelectEachTime, iFeatures, iFeatureSelectionMethod, True, sFileBase, swBatchCommandsAll, swBatchCommandsSmoBayes, frmForm)
                End If
            Next
        Next
        ' Reached only when every pass has finished.
        frmForm.pbProgress.Visible = False
    End Sub
    ''' <summary>
    ''' Same as MakeCrossValidationFilePairsMultiplePreloadArff, but the data is loaded into four
    ''' arrays by LoadARFF_Multi.
    ''' </summary>
    Public Sub MakeCrossValidationFilePairsMultiplePreloadArff_HugeArff(ByRef sArffFileIn As String, ByVal iTotalFolds As Integer, ByVal iMinFeatures As Integer, ByVal iMaxFeatures As Integer, ByVal iStepFeatures As Integer, ByVal iFeatureSelectionMethod As Integer, ByVal iTotalSetsOfFiles As Integer, ByRef sFolderAndFileBaseOut As String, ByRef swBatchCommandsAll As IO.StreamWriter, ByRef swBatchCommandsSmoBayes As IO.StreamWriter, ByVal bSVMLightFormat As Boolean, ByRef frmForm As frmSentiStrengthMain)
        Dim iAttributesCount, iData1(,), iData2(,), iData3(,), iData4(,), iDataCount1, iDataCount2, iDataCount3, iDataCount4, iDataCountAll As Integer
        Dim sAttributes() As String
        Dim iAttributesLessPtr(), iAttributesMorePtr() As Integer
        Dim sHeader As String
        Dim iSet, iFeatures, iFeaturesStep, iFeaturesFinish As Integer
        Dim sFileBase As String
        Dim iTotalJobsToDo As Integer
        Dim iTotalJobsCompleted As Integer
        Dim X1() As Integer
        Dim X1TrainIn(,), X1TestIn(,), X2TrainIn(,), X2TestIn(,) As Integer
        Dim X1TrainCount, X1TestCount, X2TrainCount, X2TestCount As Integer
        Dim X1TrainHeader, X2TrainHeader, X1TestHeader, X2TestHeader As String
        Dim X1Att(), X2Att() As String

        frmForm.Text = "Loading " & sArffFileIn
        System.Windows.Forms.Application.DoEvents()

        frmForm.sbpFile.Text = sArffFileIn
        frmForm.sbpTask.Text = VB.Format(VB.Now, "General Date")

        ' LoadARFF_Multi spreads the rows over four arrays with their own counts. iDataCountAll is
        ' the total that the _Multi builder shuffles and splits.
        LoadARFF_Multi(sArffFileIn, sHeader, sAttributes, iAttributesLessPtr, iAttributesMorePtr, iAttributesCount, iData1, iData2, iData3, iData4, iDataCount1, iDataCount2, iDataCount3, iDataCount4, iDataCountAll)

        If iStepFeatures > 0 Then
            ' The same job count as the single-array routine, e.g. min 0, max 300, step 100 and 2
            ' sets give (1 + 3) × 2 = 8.
            iTotalJobsToDo = (1 + ((iMaxFeatures - iMinFeatures) / iStepFeatures)) * iTotalSetsOfFiles
        Else
            ' A step of 0 makes the minimum feature count only.
            If iStepFeatures = 0 Then iMaxFeatures = iMinFeatures : iStepFeatures = 1
            iTotalJobsToDo = 1 + iTotalSetsOfFiles
        End If

        frmForm.pbProgress.Visible = True
        frmForm.pbProgress.Maximum = iTotalJobsToDo
        frmForm.pbProgress.Value = 0
        System.Windows.Forms.Application.DoEvents()


        For iFeatures = iMinFeatures To iMaxFeatures Step iStepFeatures
            For iSet = 1 To iTotalSetsOfFiles
                iTotalJobsCompleted = iTotalJobsCompleted + 1
                frmForm.Text = CStr(iTotalJobsCompleted) & "/" & CStr(iTotalJobsToDo) & ": " & CStr(iFeatures) & " features, set " & CStr(iSet)
                frmForm.pbProgress.Value = iTotalJobsCompleted
                System.Windows.Forms.Application.DoEvents()

                If iFeatures = 0 Then
                    ' Here zero features give "B_2 10fold", with no space before fold.
                    sFileBase = s_ChopFileNameExtension(sFolderAndFileBaseOut) & "_" & CStr(iSet) & " " & CStr(iTotalFolds) & "fold"
                Else
                    sFileBase = s_ChopFileNameExtension(sFolderAndFileBaseOut) & "_" & CStr(iFeatures) & "_" & CStr(iSet) & " " & CStr(iTotalFolds) & "fold"
                End If

                If bSVMLightFormat Then
                    MsgBox("Not done for svmlight yet, sorry")
                    Exit Sub
                Else
                    ' There is no fixed-chunk mode in this path, so every split is a standard
                    ' k-fold split over all rows.
                    Call MakeCrossValidationFilePairsFromLoadedARFF_Multi(sHeader, sAttributes, iAttributesLessPtr, iAttributesMorePtr, iAttributesCount, iData1, iData2, iData3, iData4, iDataCount1, iDataCount2, iDataCount3, iDataCount4, iDataCountAll, iTotalFolds, iFeatures, iFeatureSelectionMethod, True, sFileBase, swBatchCommandsAll, swBatchCommandsSmoBayes, frmForm)
                End If
            Next
        Next
        frmForm.pbProgress.Visible = False
    End Sub

    ''' <summary>
    ''' Has no preloaded data: the input file is read again for every feature count and set.
    ''' </summary>
    Public Sub MakeCrossValidationFilePairsMultiple(ByRef sFileIn As String, ByVal iTotalFolds As Integer, ByVal iMinFeatures As Integer, ByVal iMaxFeatures As Integer, ByVal iStepFeatures As Integer, ByVal iFeatureSelectionMethod As Integer, ByVal iTotalSetsOfFiles As Integer, ByRef sFolderAndFileBaseOut As String, ByRef swBatchCommandsAll As IO.StreamWriter, ByRef swBatchCommandsSmoBayes As IO.StreamWriter, ByVal bSVMLightFormat As Boolean, ByRef frmForm As frmSentiStrengthMain)
        Dim iSet, iFeatures, iFeaturesStep, iFeaturesFinish As Integer
        Dim sFileBase As String

        ' A step of 0 makes the minimum feature count only.
        If iStepFeatures = 0 Then iMaxFeatures = iMinFeatures : iStepFeatures = 1
        ' Feature counts run outer and sets inner, the same order as the preload routines, so
        ' output names match for the same settings.
        For iFeatures = iMinFeatures To iMaxFeatures Step iStepFeatures
            For iSet = 1 To iTotalSetsOfFiles
                If iFeatures = 0 Then
                    sFileBase = s_ChopFileNameExtension(sFolderAndFileBaseOut) & "_" & CStr(iSet) & " " & CStr(iTotalFolds) & "fold"
                Else
                    sFileBase = s_ChopFileNameExtension(sFolderAndFileBaseOut) & "_" & CStr(iFeatures) & "_" & CStr(iSet) & " " & CStr(iTotalFolds) & "fold"
                End If

                If bSVMLightFormat Then
                    ' The SVM Light path takes only swBatchCommandsAll. Training files are reduced
                    ' to iFeatures features when iFeatures > 0.
                    Call MakeCrossValidationFilePairsFromSVMlight(sFileIn, iTotalFolds, iFeatures, iFeatureSelectionMethod, sFileBase, swBatchCommandsAll)
                Else
                    ' Each pass reopens sFileIn through MakeCrossValidationFilePairsFromARFF, so
                    ' the file is read once per feature count and set.
                    Call MakeCrossValidationFilePairsFromARFF(sFileIn, iTotalFolds, iFeatures, iFeatureSelectionMethod, True, sFileBase, swBatchCommandsAll, swBatchCommandsSmoBayes, frmForm)
                End If
            Next
        Next
    End Sub


    ''' <summary>
    ''' Makes one random k-fold split of the rows spread over four arrays. For each fold it selects
    ''' attributes from the training rows, then saves a training ARFF and an evaluation ARFF with
    ''' those attributes and writes batch lines naming both files.
    ''' </summary>
    Sub MakeCrossValidationFilePairsFromLoadedARFF_Multi(ByRef sHeader As String, ByRef sAttributes() As String, ByRef iAttributesLessPtr() As Integer, ByRef iAttributesMorePtr() As Integer, ByRef iAttributesCount As Integer, ByRef iData1(,) As Integer, ByRef iData2(,) As Integer, ByRef iData3(,) As Integer, ByRef iData4(,) As Integer, ByRef iDataCount1 As Integer, ByRef iDataCount2 As Integer, ByRef iDataCount3 As Integer, ByRef iDataCount4 As Integer, ByRef iDataCountAll As Integer, ByVal iTotalFolds As Integer, ByVal iFeaturesToSelect As Integer, ByVal iFeatureSelectionMethod As Integer, ByVal bSaveSameFeaturesToEvalFile As Boolean, ByRef sArffFileBaseOut As String, ByRef swBatchCommandsAll As IO.StreamWriter, ByRef swBatchCommandsSmoBayes As IO.StreamWriter, ByRef frmForm As frmSentiStrengthMain)
        Dim X1TrainOut(,), X1TestOut(,) As Integer
        Dim X1TrainCount, X1TestCount As Integer
        Dim X1TrainHeader, X1TestHeader As String

        Dim X2TrainOut(,), X2TestOut(,) As Integer
        Dim X2TrainCount, X2TestCount As Integer
        Dim X2TrainHeader, X2TestHeader As String

        Dim X1(), X2() As Integer

        Dim iRowSelect(), iRowSeq() As Integer
        Dim bSelected() As Boolean
        Dim bSelectedForX1(), bSelectedForX3(), bSelectedForX2(), bSelectedForX4() As Boolean
        Dim iRow, iFold As Integer
        Dim iInFolds, iOutFolds As Integer

        Dim sTrainX1File As String
        Dim sTrainNoClassX1File As String
        Dim sEvalX1File As String
        Dim sEvalNoClassX1File As String

        Dim cloneX2, cloneX1 As Object
        Dim iRowX As Integer
        Dim iAttribute As Integer
        Dim bSelectedAttributes() As Boolean

        'Save the X2
        Dim sSavedX2Att(), sSavedX1Att() As String

        'Progress tracking
        Dim sSavedTitle, sLastCaption As String
        ' The caption at entry is kept as the prefix for the per-fold captions.
        sSavedTitle = frmForm.Text
        sLastCaption = sSavedTitle

        'permute the rows in the dataset
        ReDim iRowSeq(iDataCountAll), iRowSelect(iDataCountAll), bSelected(iDataCountAll)
        For iRow = 1 To iDataCountAll
            iRowSeq(iRow) = iRow
        Next
        ' Row numbers 1..iDataCountAll cover all four arrays together; mapping a number to its
        ' array is left to the _Multi helpers.
        PermuteList(iRowSeq, iDataCountAll)
        For iRow = 1 To iDataCountAll
            ' Same mapping as the SVM Light split: shuffled value v goes to fold 1 + floor(k × (v
            ' − 1) / N).
            iRowSelect(iRow) = 1 + Int((iTotalFolds * (iRowSeq(iRow) - 1)) / iDataCountAll)
        Next


        ' The masks are sized once and every entry is rewritten in each fold, so no state carries
        ' over between folds.
        ReDim bSelectedForX1(iDataCountAll), bSelectedForX2(iDataCountAll), bSelectedAttributes(iAttributesCount)
        For iFold = 1 To iTotalFolds

            'Set up output files (without full path, so full path can be seperately given to batch machine learning file )
            Dim sInFileOnly As String
            ' Base B and fold 2 give Btrain2.arff and Beval2.arff; s_GetFileNameOfFile strips the
            ' folder for the batch lines.
            sTrainX1File = sArffFileBaseOut & "train" & CStr(iFold) & ".arff"
            sInFileOnly = s_GetFileNameOfFile(sTrainX1File)

            'Now show progress in status bar
            frmForm.Text = sSavedTitle & " fold " & CStr(iFold)
            System.Windows.Forms.Application.DoEvents()

            sEvalX1File = sArffFileBaseOut & "eval" & CStr(iFold) & ".arff"
            Dim sOutFileOnly As String
            sOutFileOnly = s_GetFileNameOfFile(sEvalX1File)

            ' The batch lines hold bare file names, so the batch must be run from the folder that
            ' holds the ARFF files. sgWekaMachineLearningCommand needs a trailing space before
            ' "pre".
            If Not swBatchCommandsAll Is Nothing Then swBatchCommandsAll.WriteLine(sgWekaMachineLearningCommand & "pre arffTrain """ & sInFileOnly & """ arffEval """ & sOutFileOnly & """ results ""all_results.txt"" summary ""results_summary.txt""")
            ' This second batch differs only by the added "classifier smo,bayes" option, so both
            ' batches list the same file pairs.
            If Not swBatchCommandsSmoBayes Is Nothing Then swBatchCommandsSmoBayes.WriteLine(sgWekaMachineLearningCommand & "classifier smo,bayes pre arffTrain """ & sInFileOnly & """ arffEval """ & sOutFileOnly & """ results ""all_results.txt"" summary ""results_summary.txt""")

            'choose the rows used for eval (x2)
            For iRowX = 1 To iDataCountAll
                ' Rows in the current fold form the evaluation set (X2) and all others form the
                ' training set (X1). Over all folds, each row is evaluated exactly once.
                If iRowSelect(iRowX) = iFold Then
                    bSelectedForX1(iRowX) = False
                Else
                    bSelectedForX1(iRowX) = True
                End If
                bSelectedForX2(iRowX) = Not bSelectedForX1(iRowX)
            Next

            ' Only the training mask is passed, so evaluation rows play no part in choosing
            ' attributes; the choice is written into bSelectedAttributes.
            SelectAttributesToKeep_Multi(sAttributes, iData1, iData2, iData3, iData4, bSelectedForX1, iDataCount1, iDataCount2, iDataCount3, iDataCount4, iDataCountAll, iAttributesCount, iFeaturesToSelect, iFeatureSelectionMethod, bSelectedAttributes, frmForm)

            'save the files
            frmForm.Text = sSavedTitle & " fold " & CStr(iFold) & " Saving files.."
            System.Windows.Forms.Application.DoEvents()
            ' Both saves use the same bSelectedAttributes, so training and evaluation files share
            ' one attribute list. Both must come after the selection for this fold.
            Call SaveARFFSelectedRowsAndAttributes_Multi("", sAttributes, bSelectedAttributes, iAttributesCount, iData1, iData2, iData3, iData4, bSelectedForX1, iDataCount1, iDataCount2, iDataCount3, iDataCount4, iDataCountAll, sTrainX1File)
            Call SaveARFFSelectedRowsAndAttributes_Multi("", sAttributes, bSelectedAttributes, iAttributesCount, iData1, iData2, iData3, iData4, bSelectedForX2, iDataCount1, iDataCount2, iDataCount3, iDataCount4, iDataCountAll, sEvalX1File)

        Next
    End Sub
    ''' <summary>
    ''' Single-array form of the pair builder, with two split modes. When iTextsToSelectEachTime
    ''' &lt;= 0 it makes a standard random k-fold split. Otherwise each fold takes a window of that
    ''' many shuffled rows as training and uses all remaining rows for evaluation.
    ''' </summary>
    Sub MakeCrossValidationFilePairsFromLoadedARFF(ByRef sHeader As String, ByRef sAttributes() As String, ByRef iAttributesLessPtr() As Integer, ByRef iAttributesMorePtr() As Integer, ByRef iAttributesCount As Integer, ByRef iData(,) As Integer, ByRef iDataCount As Integer, ByVal iTotalFolds As Integer, ByVal iTextsToSelectEachTime As Integer, ByVal iFeaturesToSelect As Integer, ByVal iFeatureSelectionMethod As Integer, ByVal bSaveSameFeaturesToEvalFile As Boolean, ByRef sArffFileBaseOut As String, ByRef swBatchCommandsAll As IO.StreamWriter, ByRef swBatchCommandsSmoBayes As IO.StreamWriter, ByRef frmForm As frmSentiStrengthMain)
        Dim X1TrainOut(,), X1TestOut(,) As Integer
        Dim X1TrainCount, X1TestCount As Integer
        Dim X1TrainHeader, X1TestHeader As String

        Dim X2TrainOut(,), X2TestOut(,) As Integer
        Dim X2TrainCount, X2TestCount As Integer
        Dim X2TrainHeader, X2TestHeader As String

        Dim X1(), X2() As Integer

        Dim iRowSelect(), iRowSeq() As Integer
        Dim bSelected() As Boolean
        Dim bSelectedForX1(), bSelectedForX3(), bSelectedForX2(), bSelectedForX4() As Boolean
        Dim iRow, iFold As Integer
        Dim iInFolds, iOutFolds As Integer

        Dim sTrainX1File As String
        Dim sTrainNoClassX1File As String
        Dim sEvalX1File As String
        Dim sEvalNoClassX1File As String

        Dim cloneX2, cloneX1 As Object
        Dim iRowX As Integer
        Dim iAttribute As Integer
        Dim bSelectedAttributes() As Boolean

        'Save the X2
        Dim sSavedX2Att(), sSavedX1Att() As String

        'Progress tracking
        Dim sSavedTitle, sLastCaption As String
        sSavedTitle = frmForm.Text
        sLastCaption = sSavedTitle

        'permute the rows in the dataset
        ReDim iRowSeq(iDataCount), iRowSelect(iDataCount), bSelected(iDataCount)
        For iRow = 1 To iDataCount
            iRowSeq(iRow) = iRow
        Next
        PermuteList(iRowSeq, iDataCount)
        ' iRowSelect is filled only in standard mode; chunk mode works from shuffled positions in
        ' iRowSeq instead.
        If iTextsToSelectEachTime <= 0 Then
            For iRow = 1 To iDataCount
                iRowSelect(iRow) = 1 + Int((iTotalFolds * (iRowSeq(iRow) - 1)) / iDataCount)
            Next
        End If

        ReDim bSelectedForX1(iDataCount), bSelectedForX2(iDataCount), bSelectedAttributes(iAttributesCount)
        For iFold = 1 To iTotalFolds

                'Set up output files (without full path, so full path can be seperately given to batch machine learning file )
                Dim sInFileOnly As String
                sTrainX1File = sArffFileBaseOut & "train" & CStr(iFold) & ".arff"
                sInFileOnly = s_GetFileNameOfFile(sTrainX1File)

                'Now show progress in status bar
                frmForm.Text = sSavedTitle & " fold " & CStr(iFold)
                System.Windows.Forms.Application.DoEvents()

                sEvalX1File = sArffFileBaseOut & "eval" & CStr(iFold) & ".arff"
                Dim sOutFileOnly As String
                sOutFileOnly = s_GetFileNameOfFile(sEvalX1File)

                If Not swBatchCommandsAll Is Nothing Then swBatchCommandsAll.WriteLine(sgWekaMachineLearningCommand & "pre arffTrain """ & sInFileOnly & """ arffEval """ & sOutFileOnly & """ results ""all_results.txt"" summary ""results_summary.txt""")
                If Not swBatchCommandsSmoBayes Is Nothing Then swBatchCommandsSmoBayes.WriteLine(sgWekaMachineLearningCommand & "classifier smo,bayes pre arffTrain """ & sInFileOnly & """ arffEval """ & sOutFileOnly & """ results ""all_results.txt"" summary ""results_summary.txt""")

                ' Needs 1 <= iTextsToSelectEachTime <= iDataCount so that iEnd stays within
                ' iRowSeq.
                If iTextsToSelectEachTime > 0 Then
                    Dim iStart, iMid, iEnd As Integer

                    'Format of this eval block: (fold-1)*(total-chunk) + 1...(fold-1)*(total-chunk) + chunk
                    'e.g. total = 100 chunk = 10
                    '  fold 1 from 1 ... 10
                    '  fold 2 from 11 ... 20
                    'NEW APPROACH ALWAYS GOES TO END BY SHIFTING START UP
                    iMid = 1 + (iFold - 1) * (iDataCount - iTextsToSelectEachTime) / Math.Max(iTotalFolds - 1, 1)
                    ' The window iMid..iEnd of permuted positions is marked as training (X1), and
                    ' every other position as eval (X2). Example, N=100, chunk 10, 10 folds: fold
                    ' 1 gives 1..10, fold 2 gives 11..20, fold 10 gives 91..100.
                    iEnd = iMid + iTextsToSelectEachTime - 1
                    ' The three loops together cover positions 1..N. Each position goes through
                    ' iRowSeq, so the masks are set by original row number while the window picks
                    ' random rows.
                    For iRowX = 1 To iMid - 1
                        bSelectedForX1(iRowSeq(iRowX)) = False
                        bSelectedForX2(iRowSeq(iRowX)) = True
                    Next
                    For iRowX = iMid To iEnd
                        bSelectedForX1(iRowSeq(iRowX)) = True
                        bSelectedForX2(iRowSeq(iRowX)) = False
                    Next
                    For iRowX = iEnd + 1 To iDataCount
                        bSelectedForX1(iRowSeq(iRowX)) = False
                        bSelectedForX2(iRowSeq(iRowX)) = True
                    Next
                Else
                    'choose the rows used for eval (x2)
                    For iRowX = 1 To iDataCount
                        If iRowSelect(iRowX) = iFold Then
                            bSelectedForX1(iRowX) = False
                        Else
                            bSelectedForX1(iRowX) = True
                        End If
                        bSelectedForX2(iRowX) = Not bSelectedForX1(iRowX)
                    Next
                End If


                ' The attributes are chosen from the training rows only. In chunk mode that is the
                ' small window of iTextsToSelectEachTime rows.
                SelectAttributesToKeep(sAttributes, iData, bSelectedForX1, iDataCount, iAttributesCount, iFeaturesToSelect, iFeatureSelectionMethod, bSelectedAttributes, frmForm)

                'save the files
                frmForm.Text = sSavedTitle & " fold " & CStr(iFold) & " Saving files.."
                System.Windows.Forms.Application.DoEvents()
                ' Both files are saved with the same attribute mask, so the evaluation file
                ' matches the training file's attributes, and only the row mask differs.
                Call SaveARFFSelectedRowsAndAttributes("", sAttributes, bSelectedAttributes, iAttributesCount, iData, bSelectedForX1, iDataCount, sTrainX1File)
                Call SaveARFFSelectedRowsAndAttributes("", sAttributes, bSelectedAttributes, iAttributesCount, iData, bSelectedForX2, iDataCount, sEvalX1File)

        Next
    End Sub

#End Region

End Module
