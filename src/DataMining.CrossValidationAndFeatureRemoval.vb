' Splits an ARFF dataset into cross-validation train and eval file pairs, optionally reduces the
' attributes of each pair, writes matching command lines for external learners, and summarises the
' tab-separated result files those learners produce. MakeCrossValidationFilePairsFromARFF does the
' split. MakeCrossValidationForSubsumed calls it with no feature selection, then, fold by fold,
' shrinks the train file, realigns the eval file to it with RemoveFeaturesInArff1OmittedFromArff2
' and emits commands. Data lines are counted and split by the same rule (non-empty lines after the
' first line containing "@data"), so the counter and the splitter must keep agreeing.
' SummariseMLAccuracy and SummariseCrossValidationPairsResults are separate reporting paths that
' group result rows and average accuracies.
Option Strict Off
Option Explicit On

Imports System.IO ' StreamWriter, etc.

Partial Module DataMining
    ''' <summary>
    ''' Makes iTotalFolds pairs named base &amp; "train" &amp; k &amp; ".arff" and base &amp; "eval"
    ''' &amp; k &amp; ".arff". Every header line goes to all files, and each data line goes to the
    ''' eval file of its fold and to the train files of all other folds, so each data line lands in
    ''' exactly one eval file. The input is read twice: once to count data lines and once to split
    ''' them. When iFeaturesToSelect &gt; 0, each train file (and, if asked, its eval file) is then
    ''' rewritten through MakeArffWithTopNFeatures. Either batch writer may be Nothing to skip its
    ''' commands.
    ''' </summary>
    Public Sub MakeCrossValidationFilePairsFromARFF(ByRef sArffFileIn As String, ByVal iTotalFolds As Integer, ByVal iFeaturesToSelect As Integer, ByVal iFeatureSelectionMethod As Integer, ByVal bSaveSameFeaturesToEvalFile As Boolean, ByRef sArffFileBaseOut As String, ByRef swBatchCommandsAll As System.IO.StreamWriter, ByRef swBatchCommandsSmoBayes As System.IO.StreamWriter, ByRef frmForm As System.Windows.Forms.Form)
        Dim i As Integer
        Dim iTotalDataItems As Integer ' for the whole file

        Dim iID() As Integer 'array to hold item sequence
        Dim iNewFold() As Integer 'array to hold folds
        Dim bAssigned() As Boolean
        Dim bNoMoreHeaders As Boolean
        Dim sLine As String
        Dim sArffFileTrainOut As String
        Dim sArffFileEvalOut As String
        Dim sFileNameTrain As String 'File name part only
        Dim sFileNameEval As String 'File name part only
        Dim srTestFile As System.IO.StreamReader
        Dim iLineNumber As Integer
        ' Sized 0..iTotalFolds and used from index 1, like the other arrays here, so fold k uses
        ' element k.
        Dim swArffFileTrainOut(iTotalFolds) As System.IO.StreamWriter
        Dim swArffFileEvalOut(iTotalFolds) As System.IO.StreamWriter

        ' This count must equal the number of data lines the split loop below meets, because
        ' iNewFold is sized by it and indexed by the running data line number.
        iTotalDataItems = i_CountLinesOfDataInARFF(sArffFileIn)

        ' Assign items to folds randomly
        ReDim iID(iTotalDataItems)
        ReDim iNewFold(iTotalDataItems)
        ReDim bAssigned(iTotalDataItems)

        ' iID starts as 1..N and PermuteList shuffles it, giving each data line a random distinct
        ' rank.
        For i = 1 To iTotalDataItems
            iID(i) = i
        Next i
        PermuteList(iID, iTotalDataItems)
        For i = 1 To iTotalDataItems
            ' Rank r goes to fold 1 + floor(k*(r-1)/N), so consecutive ranks fill the folds in
            ' order and fold sizes differ by at most one. Example N=10, k=3: ranks 1-4 give 0 to
            ' 0.9 (fold 1), ranks 5-7 give 1.2 to 1.8 (fold 2), and ranks 8-10 give 2.1 to 2.7
            ' (fold 3), so the folds hold 4, 3 and 3 lines.
            iNewFold(i) = 1 + Int((iTotalFolds * (iID(i) - 1)) / iTotalDataItems)
        Next i

        ' All 2k writers are opened before the input is read, since each line may go to any of
        ' them; existing files with the same names are overwritten.
        For i = 1 To iTotalFolds
            sArffFileTrainOut = sArffFileBaseOut & "train" & i & ".arff"
            swArffFileTrainOut(i) = New StreamWriter(sArffFileTrainOut)
            sFileNameTrain = s_GetFileNameOfFile(sArffFileTrainOut)
            sArffFileEvalOut = sArffFileBaseOut & "eval" & i & ".arff"
            swArffFileEvalOut(i) = New StreamWriter(sArffFileEvalOut)
            sFileNameEval = s_GetFileNameOfFile(sArffFileEvalOut)
            ' The commands carry only the file name part, not the folder given in
            ' sArffFileBaseOut.
            If swBatchCommandsAll IsNot Nothing Then
                swBatchCommandsAll.WriteLine(sgWekaMachineLearningCommand & "pre arffTrain """ & sFileNameTrain & """ arffEval """ & sFileNameEval & """ results ""all_results.txt"" summary ""results_summary.txt""")
            End If
            If swBatchCommandsSmoBayes IsNot Nothing Then
                swBatchCommandsSmoBayes.WriteLine(sgWekaMachineLearningCommand & "classifier smo,bayes pre arffTrain """ & sFileNameTrain & """ arffEval """ & sFileNameEval & """ results ""all_results.txt"" summary ""results_summary.txt""")
            End If
        Next

        srTestFile = New StreamReader(sArffFileIn)
        sLine = srTestFile.ReadLine
        iLineNumber = 0
        Do While Not sLine Is Nothing
            ' Blank lines are dropped in both the header and the data, matching
            ' i_CountLinesOfDataInARFF, which also skips them.
            If sLine <> "" Then
                If bNoMoreHeaders = False Then
                    For i = 1 To iTotalFolds
                        swArffFileTrainOut(i).WriteLine(sLine)
                        swArffFileEvalOut(i).WriteLine(sLine)
                    Next i
                    ' The test is a case-sensitive substring match; the @data line itself has
                    ' already been copied as a header line before data handling begins.
                    If sLine.IndexOf("@data") >= 0 Then bNoMoreHeaders = True
                Else
                    iLineNumber += 1
                    For i = 1 To iTotalFolds
                        ' Each data line goes to exactly one eval file, that of its fold, and to
                        ' the other k-1 train files.
                        If iNewFold(iLineNumber) = i Then
                            swArffFileEvalOut(i).WriteLine(sLine)
                        Else
                            swArffFileTrainOut(i).WriteLine(sLine)
                        End If
                    Next
                End If
            End If
            sLine = srTestFile.ReadLine
        Loop

        ' Stays empty unless eval files are being reduced, so the eval names passed to
        ' MakeArffWithTopNFeatures below name a fold's eval file only in that case.
        sArffFileEvalOut = ""
        For i = 1 To iTotalFolds
            ' Writers are closed first so the files are complete before they are renamed.
            swArffFileTrainOut(i).Close()
            swArffFileEvalOut(i).Close()

            If iFeaturesToSelect > 0 Then
                sArffFileTrainOut = sArffFileBaseOut & "train" & i & ".arff"
                ' The split file is renamed with "_temp" and used as input, and the reduced
                ' version is written back under the original name, so later steps find the reduced
                ' file where the unreduced one was.
                System.IO.File.Move(sArffFileTrainOut, sArffFileTrainOut & "_temp")
                If bSaveSameFeaturesToEvalFile = True Then
                    sArffFileEvalOut = sArffFileBaseOut & "eval" & i & ".arff"
                    System.IO.File.Move(sArffFileEvalOut, sArffFileEvalOut & "_temp")
                End If
                ' firstly make a new ARFF file using the top N unigrams only
                MakeArffWithTopNFeatures(sArffFileTrainOut & "_temp", iFeaturesToSelect, iFeatureSelectionMethod, sArffFileTrainOut, sArffFileEvalOut & "_temp", sArffFileEvalOut, frmForm)
                ' Only the temporary inputs are deleted; the reduced files keep the fold file
                ' names.
                System.IO.File.Delete(sArffFileTrainOut & "_temp")
                If bSaveSameFeaturesToEvalFile = True Then
                    System.IO.File.Delete(sArffFileEvalOut & "_temp")
                End If
            End If
        Next i
        srTestFile.Close()
    End Sub
    ''' <summary>
    ''' Builds cross-validation pairs for the subsumed-feature method. The split itself uses no
    ''' feature selection and writes no commands. Each fold's train file then goes through
    ''' RemoveSubsumedFeatures (plus a top-N cut if iMaxFeatures &gt; 0), the eval file is realigned
    ''' to the resulting train attributes, and one Weka command or a pair of SVMlight learn and
    ''' classify commands is written per fold. swBatchCommands must not be Nothing.
    ''' iFeatureSelectionMethod is a Double here and is converted implicitly where Integer
    ''' parameters take it under Option Strict Off.
    ''' </summary>
    Public Sub MakeCrossValidationForSubsumed(ByRef sArffFileIn As String, ByVal fAlpha As Double, ByVal iFeatureSelectionMethod As Double, ByVal iMaxFeatures As Integer, ByVal iTotalFolds As Integer, ByVal bSVMlightOutput As Boolean, ByRef sArffFileBaseOut As String, ByRef swBatchCommands As System.IO.StreamWriter, ByRef frmForm As System.Windows.Forms.Form)
        Dim i As Integer
        Dim sArffFileTrain As String
        Dim sArffFileTrainPart1 As String
        Dim sArffFileTrainPart2 As String
        Dim sArffFileEval As String
        Dim sArffFileEvalTempNew As String

        ' Generate pairs of files for machine learning
        MakeCrossValidationFilePairsFromARFF(sArffFileIn, iTotalFolds, 0, iFeatureSelectionMethod, True, sArffFileBaseOut, Nothing, Nothing, frmForm)

        ' Every fold follows the same file chain: train -> part1 -> part2 -> train when a maximum
        ' is set, or train -> part2 -> train without one.
        For i = 1 To iTotalFolds
            sArffFileTrain = sArffFileBaseOut & "train" & i & ".arff"
            sArffFileTrainPart1 = sArffFileBaseOut & "train" & i & "_part1.arff"
            sArffFileTrainPart2 = sArffFileBaseOut & "train" & i & "_part2.arff"
            If iMaxFeatures > 0 Then
                RemoveSubsumedFeatures(sArffFileTrain, fAlpha, iFeatureSelectionMethod, sArffFileTrainPart1)
                If System.IO.File.Exists(sArffFileTrain) = True Then
                    ' The original train file is deleted so its name is free for the move of part2
                    ' below.
                    System.IO.File.Delete(sArffFileTrain)
                    System.Windows.Forms.Application.DoEvents()
                End If
                MakeArffWithTopNFeatures(sArffFileTrainPart1, iMaxFeatures, iFeatureSelectionMethod, sArffFileTrainPart2, "", "", frmForm)
                If System.IO.File.Exists(sArffFileTrainPart1) = True Then
                    System.IO.File.Delete(sArffFileTrainPart1)
                    System.Windows.Forms.Application.DoEvents()
                End If
            Else
                RemoveSubsumedFeatures(sArffFileTrain, fAlpha, iFeatureSelectionMethod, sArffFileTrainPart2)
                System.IO.File.Delete(sArffFileTrain)
                System.Windows.Forms.Application.DoEvents()
            End If

            ' The move needs part2 to exist and the train name to be free; otherwise a message box
            ' shows "Error" and the fold carries on with whatever files exist.
            If System.IO.File.Exists(sArffFileTrainPart2) = True And System.IO.File.Exists(sArffFileTrain) = False Then System.IO.File.Move(sArffFileTrainPart2, sArffFileTrain) Else MsgBox("Error")

            ' Cleaning up: remove features from eval not in train and save as a tempnew file; then delete eval, rename tempnew to eval
            sArffFileEval = sArffFileBaseOut & "eval" & i & ".arff"
            sArffFileEvalTempNew = sArffFileBaseOut & "eval" & i & "temp.arff"

            ' The realignment compares attributes against the new train file, so it must run after
            ' the move above. Its output goes to a temp file that then replaces the eval file,
            ' since it is written while the eval file is still being read.
            RemoveFeaturesInArff1OmittedFromArff2(sArffFileEval, sArffFileTrain, sArffFileEvalTempNew)
            System.IO.File.Delete(sArffFileEval)
            System.IO.File.Move(sArffFileEvalTempNew, sArffFileEval)

            ' Save ML commands to BatchCommand
            If bSVMlightOutput = True Then
                ' SVMlight files take the ARFF path with its extension removed. The model file is
                ' shared by the learn and classify commands, so the classify line depends on the
                ' learn line having run first.
                Dim sSVMlightTrainFile As String = s_ChopFileNameExtension(sArffFileTrain)
                Dim sModelFile As String = sSVMlightTrainFile & "_model"
                Dim sSVMlightEvalFile As String = s_ChopFileNameExtension(sArffFileEval)
                Dim sPredictionFile As String = sSVMlightEvalFile & "_prediction"
                ConvertArffToSVMlightWithoutLoadingIntoMemory(sArffFileTrain, sSVMlightTrainFile)
                ConvertArffToSVMlightWithoutLoadingIntoMemory(sArffFileEval, sSVMlightEvalFile)
                System.Windows.Forms.Application.DoEvents()
                swBatchCommands.WriteLine(sgSVMLightLearnCommand & """" & sSVMlightTrainFile & """ """ & sModelFile & """")
                swBatchCommands.WriteLine(sgSVMLightClassifyCommand & """" & sSVMlightEvalFile & """ """ & sModelFile & """ """ & sPredictionFile & """")
                ' After these deletes only the SVMlight versions remain for this fold, and the
                ' commands name those.
                System.IO.File.Delete(sArffFileTrain)
                System.IO.File.Delete(sArffFileEval)
            Else
                ' Unlike the commands written during the split step, this one uses the full paths
                ' built from sArffFileBaseOut.
                swBatchCommands.WriteLine(sgWekaMachineLearningCommand & "pre arffTrain """ & sArffFileTrain & """ arffEval """ & sArffFileEval & """ results ""all_results.txt"" summary ""results_summary.txt""")
            End If
        Next i
    End Sub
    Public Function i_CountLinesOfDataInARFF(ByRef sFileName As String) As Integer
        ' Return the count of data lines (after the @data line) in an ARFF file
        Dim srReader As System.IO.StreamReader
        Dim sLine As String
        Dim bNoMoreHeaders As Boolean = False
        Dim i As Integer
        srReader = New StreamReader(sFileName)
        sLine = srReader.ReadLine
        Do While Not sLine Is Nothing
            If sLine <> "" Then
                If bNoMoreHeaders = True Then
                    i = i + 1
                ElseIf sLine.IndexOf("@data") >= 0 Then
                    bNoMoreHeaders = True
                End If
            End If
            sLine = srReader.ReadLine
        Loop
        srReader.Close()
        Return i
    End Function

    ''' <summary>
    ''' Loads the pattern file's attributes first. The file to copy then has its header written
    ''' through i_PrintArffHeader and its attributes loaded from the same reader, so attribute
    ''' reading starts where the header call stopped. bPrintThis(i) stays True only for attributes
    ''' of the file to copy that match no pattern attribute exactly. These flags, with the False
    ''' argument, steer which attribute lines and data columns PrintSelectedAttributes and
    ''' PrintSelectedData write.
    ''' </summary>
    Public Sub RemoveFeaturesInArff1OmittedFromArff2(ByVal sArffFileToCopy As String, ByVal sArffPatternFile As String, ByVal sNewArffFile As String)
        Dim i As Integer
        Dim iAttributeCount1 As Integer
        Dim iAttributeCount2 As Integer
        Dim j As Integer
        Dim sAttributes1() As String
        Dim sAttributes2() As String
        Dim bPrintThis() As Boolean
        Dim srPatternFile As System.IO.StreamReader
        Dim srFileToCopy As System.IO.StreamReader
        Dim swArffFileOut As StreamWriter

        srPatternFile = New System.IO.StreamReader(sArffPatternFile)
        Call LoadArffAttributes(srPatternFile, sAttributes2, iAttributeCount2)
        srPatternFile.Close()

        srFileToCopy = New System.IO.StreamReader(sArffFileToCopy)
        swArffFileOut = New StreamWriter(sNewArffFile)
        Call i_PrintArffHeader(srFileToCopy, swArffFileOut, True)
        Call LoadArffAttributes(srFileToCopy, sAttributes1, iAttributeCount1)

        ReDim bPrintThis(iAttributeCount1)
        For i = 1 To iAttributeCount1
            bPrintThis(i) = True
        Next i
        ' Comparison is on the whole stored attribute strings, so the same name declared with a
        ' different type counts as different; the cost is count1 times count2 comparisons.
        For i = 1 To iAttributeCount1
            For j = 1 To iAttributeCount2
                If sAttributes1(i) = sAttributes2(j) Then
                    bPrintThis(i) = False
                    Exit For
                End If
            Next j
        Next i

        Call PrintSelectedAttributes(sAttributes1, iAttributeCount1, bPrintThis, swArffFileOut, False)
        Call PrintSelectedData(srFileToCopy, bPrintThis, iAttributeCount1, swArffFileOut, False)
        swArffFileOut.Close()
        srFileToCopy.Close()
    End Sub

    ''' <summary>
    ''' For each replacement data row, writes one comma-separated line whose columns follow the
    ''' pattern file's attributes. Those attributes come from LoadArffAttributesAndSaveToSecondFile,
    ''' which loads them and also writes to the new file. iReplacementData is indexed (replacement
    ''' attribute position, row), both counted from 1.
    ''' </summary>
    Private Sub SaveReplacementDataForFeaturesFoundInPatternFile(ByRef sReplacementAttributes() As String, ByRef iReplacementAttributesLessPtr() As Integer, ByRef iReplacementAttributesMorePtr() As Integer, ByRef iReplacementAttributesCount As Integer, ByRef iReplacementData(,) As Integer, ByRef iReplacementDataCount As Integer, ByRef sArffPatternFile As String, ByRef sNewArffFileName As String, ByRef frmForm As frmSentiStrengthMain)
        ' loads attributes from the sArffPatternFile, and saves replacement data to sNewArffFileName with the same attributes
        Dim iAttributeCount1 As Integer
        Dim i As Integer
        Dim sAttributes1() As String
        Dim iReplacementAttribute() As Integer
        Dim srPatternFile As System.IO.StreamReader
        Dim swNewArffFile As System.IO.StreamWriter
        Dim j As Integer

        srPatternFile = New System.IO.StreamReader(sArffPatternFile)
        swNewArffFile = New System.IO.StreamWriter(sNewArffFileName)

        Call LoadArffAttributesAndSaveToSecondFile(srPatternFile, sAttributes1, iAttributeCount1, swNewArffFile)
        srPatternFile.Close()

        ReDim iReplacementAttribute(iAttributeCount1)

        ' Each pattern attribute is looked up in the replacement trie; positions above zero index
        ' iReplacementData, and any other result gives a " 0" column.
        For i = 1 To iAttributeCount1
            iReplacementAttribute(i) = i_GetTriePositionForString(sAttributes1(i), sReplacementAttributes, iReplacementAttributesLessPtr, iReplacementAttributesMorePtr, iReplacementAttributesCount, False)
        Next i

        For i = 1 To iReplacementDataCount
            ' Every attribute but the last is followed by a comma, and the last ends the line.
            ' Example: positions (3, 0, 7) give row i as iReplacementData(3,i) & ", 0," &
            ' iReplacementData(7,i).
            For j = 1 To iAttributeCount1 - 1
                If iReplacementAttribute(j) > 0 Then
                    swNewArffFile.Write(iReplacementData(iReplacementAttribute(j), i) & ",")
                Else
                    swNewArffFile.Write(" 0" & ",")
                End If
            Next j
            If iReplacementAttribute(iAttributeCount1) > 0 Then
                swNewArffFile.WriteLine(iReplacementData(iReplacementAttribute(iAttributeCount1), i))
            Else
                swNewArffFile.WriteLine(" 0")
            End If
        Next i

        ' A blank line is written after the last data row.
        swNewArffFile.WriteLine()
        srPatternFile.Close()
        swNewArffFile.Close()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Rewrites the file to copy against the pattern's attributes. Flags mark attributes of the
    ''' copied file that are absent from the pattern, as in RemoveFeaturesInArff1OmittedFromArff2.
    ''' When the pattern has attributes the copied file lacks, their declarations are written before
    ''' the final nominal attribute (and the penultimate one, if that is nominal too), and
    ''' PrintSelectedDataAndInsertBlanksBeforeFinalAttributes is told the missing count. The form
    ''' caption is prefixed with that count or with "No missing". Note that here sAttributes1 is the
    ''' pattern and sAttributes2 is the file to copy.
    ''' </summary>
    Public Sub RemoveFeaturesInArff1OmittedFromArff2AndInsertBlankDataForMissingAttributes(ByVal sArffFileToCopy As String, ByVal sArffPatternFile As String, ByVal sNewArffFileName As String, ByRef frmForm As frmSentiStrengthMain)
        Dim i As Integer
        Dim iAttributeCount1 As Integer
        Dim iAttributeCount2 As Integer
        Dim j As Integer
        Dim iMissingCount As Integer
        Dim bPenultimatePresent As Boolean
        Dim bFinalPresent As Boolean
        Dim sAttributes1() As String
        Dim sAttributes2() As String
        Dim bPrintThis() As Boolean
        Dim bIncludeInThePattern() As Boolean
        Dim srPatternFile As System.IO.StreamReader
        Dim srFileToCopy As System.IO.StreamReader
        Dim swArffFileOut As StreamWriter

        srPatternFile = New System.IO.StreamReader(sArffPatternFile)
        Call LoadArffAttributes(srPatternFile, sAttributes1, iAttributeCount1)
        srPatternFile.Close()

        srFileToCopy = New System.IO.StreamReader(sArffFileToCopy)
        swArffFileOut = New StreamWriter(sNewArffFileName)
        Call i_PrintArffHeader(srFileToCopy, swArffFileOut, True)
        Call LoadArffAttributes(srFileToCopy, sAttributes2, iAttributeCount2)

        ReDim bPrintThis(iAttributeCount1)
        For i = 1 To iAttributeCount1
            bPrintThis(i) = False
        Next i
        ReDim bIncludeInThePattern(iAttributeCount2)
        For i = 1 To iAttributeCount2
            bIncludeInThePattern(i) = True
        Next i
        ' bPrintThis(j) ends True for pattern attributes found in the file to copy. Despite its
        ' name, bIncludeInThePattern(i) ends True for attributes of the file to copy that appear
        ' nowhere in the pattern.
        For i = 1 To iAttributeCount2
            For j = 1 To iAttributeCount1
                If sAttributes2(i) = sAttributes1(j) Then
                    bIncludeInThePattern(i) = False
                    bPrintThis(j) = True
                    Exit For
                End If
            Next j
        Next i

        ' Pattern attributes not found in the file to copy are the missing ones.
        For j = 1 To iAttributeCount1
            If bPrintThis(j) = False Then
                iMissingCount += 1
            End If
        Next j
        If iMissingCount > 0 Then
            frmForm.Text = iMissingCount & " missing added " & frmForm.Text
            System.Windows.Forms.Application.DoEvents()

            bPenultimatePresent = False
            bFinalPresent = False
            ' An attribute counts as nominal when its string holds both "{" and "}" after its
            ' first character. A nominal penultimate or final attribute is flagged like the
            ' unmatched ones and then written again explicitly below, after the missing pattern
            ' attributes.
            If sAttributes2(iAttributeCount2 - 1).IndexOf("}") > 0 AndAlso sAttributes2(iAttributeCount2 - 1).IndexOf("{") > 0 Then
                bPenultimatePresent = True
                bIncludeInThePattern(iAttributeCount2 - 1) = True
            End If
            If sAttributes2(iAttributeCount2).IndexOf("}") > 0 AndAlso sAttributes2(iAttributeCount2).IndexOf("{") > 0 Then bFinalPresent = True : bIncludeInThePattern(iAttributeCount2) = True

            ' If the last attribute is not nominal, the message is shown and End stops the whole
            ' program at once.
            If bFinalPresent = False Then MsgBox("Fatal system error. Can't find class attribute! Final was: " & sAttributes2(iAttributeCount2) & vbNewLine & "Penultimate was: " & sAttributes2(iAttributeCount2 - 1), , "RemoveFeaturesInArff1OmittedFromArff2AndInsertBlankDataForMissingAttributes") : End
            Call PrintSelectedAttributes(sAttributes2, iAttributeCount2, bIncludeInThePattern, swArffFileOut, False)

            ' Missing pattern attributes are declared in pattern order, between the other
            ' attributes and the final nominal ones. The data writer receives the missing count
            ' and which final attributes exist so its columns can follow the same order.
            For j = 1 To iAttributeCount1
                If bPrintThis(j) = False Then swArffFileOut.WriteLine(sAttributes1(j))
            Next j
            If bPenultimatePresent Then swArffFileOut.WriteLine(sAttributes2(iAttributeCount2 - 1))
            If bFinalPresent Then swArffFileOut.WriteLine(sAttributes2(iAttributeCount2))
            Call PrintSelectedDataAndInsertBlanksBeforeFinalAttributes(srFileToCopy, bIncludeInThePattern, iAttributeCount2, swArffFileOut, False, iMissingCount, bPenultimatePresent, bFinalPresent)
        Else
            frmForm.Text = "No missing " & frmForm.Text
            System.Windows.Forms.Application.DoEvents()
            ' With nothing missing, the flags and calls are the same as in
            ' RemoveFeaturesInArff1OmittedFromArff2.
            Call PrintSelectedAttributes(sAttributes2, iAttributeCount2, bIncludeInThePattern, swArffFileOut, False)
            Call PrintSelectedData(srFileToCopy, bIncludeInThePattern, iAttributeCount2, swArffFileOut, False)
        End If
        swArffFileOut.Close()
        srFileToCopy.Close()
        'End of code that introducing additional missing columns

    End Sub

    ''' <summary>
    ''' Groups result entries by dataset name and writes, for each name in sorted order,
    ''' tab-separated lines of name, feature count, mean accuracy and file name, sorted within the
    ''' group by mean accuracy through QuickSortNumbersWithStrings. ReadMLArrays first merges rows
    ''' with the same dataset and feature count, so each entry is one mean over its repeated runs.
    ''' The arrays hold entries 1 to 10000.
    ''' </summary>
    Public Sub SummariseMLAccuracy(ByRef sResultsFile As String, ByRef sOutput As String)
        Dim i As Integer
        Dim iIDCount As Integer
        Dim iFeatures(10000) As Integer
        Dim iCopies(10000) As Integer
        Dim sName(10000) As String
        Dim sFileName(10000) As String
        Dim fTotal(10000) As Double
        Dim iPerm() As Integer
        Dim sNameCopy() As String
        Dim fMeanAcc() As Double
        Dim iCount As Integer
        Dim iCount2 As Integer
        Dim sCurrentNameGroup As String
        Dim sw As System.IO.StreamWriter
        Dim iCurrentCopyPtr As Integer
        Dim iDone() As Integer

        Call ReadMLArrays(sResultsFile, iFeatures, iCopies, iIDCount, sName, sFileName, fTotal)

        ReDim iPerm(iIDCount + 1)
        ReDim iDone(iIDCount + 1)
        ReDim fMeanAcc(iIDCount + 1)
        ReDim sNameCopy(iIDCount + 1)

        For i = 1 To iIDCount
            iPerm(i) = i
        Next i
        ' iPerm is sorted by name instead of the data itself, so the parallel arrays stay aligned
        ' and entries with the same name become adjacent.
        QuickSortStringsViaIndex(sName, iPerm, 1, iIDCount)

        sw = New System.IO.StreamWriter(sOutput)
        iCurrentCopyPtr = 1
        iCount = 1
        ' The first entry is stored before the loop, which is why the loop starts at the second
        ' entry.
        sCurrentNameGroup = sName(iPerm(1))
        fMeanAcc(iCurrentCopyPtr) = fTotal(iPerm(iCount)) / iCopies(iPerm(iCount))
        sNameCopy(iCurrentCopyPtr) = sName(iPerm(iCount)) & vbTab & iFeatures(iPerm(iCount)) & vbTab & Format(fMeanAcc(iCurrentCopyPtr), "00.0000") & vbTab & sFileName(iPerm(iCount))
        For iCount = 2 To iIDCount
            ' With the same name, the entry joins the group at the next slot. With a new name, the
            ' finished group is sorted and written, and the slot counter restarts at 1.
            If sCurrentNameGroup = sName(iPerm(iCount)) Then
                iCurrentCopyPtr += 1
            Else
                For iCount2 = 1 To iCurrentCopyPtr
                    iDone(iCount2) = iCount2
                Next iCount2

                ' fMeanAcc and sNameCopy are sorted together, so each line stays with its mean.
                QuickSortNumbersWithStrings(fMeanAcc, sNameCopy, 1, iCurrentCopyPtr)
                For iCount2 = 1 To iCurrentCopyPtr
                    sw.WriteLine(sNameCopy(iCount2))
                Next iCount2
                iCurrentCopyPtr = 1
                sCurrentNameGroup = sName(iPerm(iCount))
            End If
            ' Runs after both branches, storing the current entry in the slot just chosen. The
            ' mean is the summed accuracy over the copies; for example, 170.0 over 2 copies gives
            ' 85.0, formatted as "85.0000".
            fMeanAcc(iCurrentCopyPtr) = fTotal(iPerm(iCount)) / iCopies(iPerm(iCount))
            sNameCopy(iCurrentCopyPtr) = sName(iPerm(iCount)) & vbTab & iFeatures(iPerm(iCount)) & vbTab & Format(fMeanAcc(iCurrentCopyPtr), "00.0000") & vbTab & sFileName(iPerm(iCount))
        Next iCount

        For iCount2 = 1 To iCurrentCopyPtr
            iDone(iCount2) = iCount2
        Next iCount2

        ' The last group is never flushed inside the loop, so it is written here.
        QuickSortNumbersWithStrings(fMeanAcc, sNameCopy, 1, iCurrentCopyPtr)
        For iCount2 = 1 To iCurrentCopyPtr
            sw.WriteLine(sNameCopy(iCount2))
        Next iCount2
        sw.Close()
    End Sub


    ''' <summary>
    ''' Reads tab-separated result lines with at least six fields and merges them by dataset (field
    ''' 0) and feature count (field 2). The first row of a pair creates an entry with its accuracy
    ''' and its field 5 file name; later rows add one copy and their accuracy. Accuracy is field 3
    ''' with its last character dropped, so "85.5%" gives 85.5.
    ''' </summary>
    Private Sub ReadMLArrays(ByRef sResultsFile As String, ByRef iFeatures() As Integer, ByRef iCopies() As Integer, ByRef iIDCount As Integer, ByRef sName() As String, ByRef sFileName() As String, ByRef fTotal() As Double)
        Dim i As Integer

        Dim srReader As System.IO.StreamReader
        Dim sLine As String
        Dim sLines() As String
        Dim sDataset As String
        Dim iFeature As Integer
        Dim bFound As Boolean
        srReader = New StreamReader(sResultsFile)
        sLine = srReader.ReadLine
        Do While Not sLine Is Nothing
            If sLine <> "" Then
                bFound = False
                sLines = sLine.Split(CChar(vbTab))
                ' UBound >= 5 means six or more fields, so sLines(5) exists; shorter lines are
                ' skipped.
                If UBound(sLines) >= 5 Then
                    sDataset = sLines(0)
                    iFeature = CInt(Val(sLines(2)))
                    ' This is a linear search over the entries found so far, so reading n distinct
                    ' pairs costs about n squared over two comparisons.
                    For i = 1 To iIDCount
                        If iFeature = iFeatures(i) AndAlso sDataset = sName(i) Then
                            iCopies(i) += 1
                            fTotal(i) += Val(sLines(3).Substring(0, sLines(3).Length - 1))
                            bFound = True
                            Exit For
                        End If
                    Next i
                    ' New pairs are appended at the end; the fixed arrays from SummariseMLAccuracy
                    ' cap this at 10000 entries.
                    If bFound = False Then
                        iIDCount += 1
                        iCopies(iIDCount) = 1
                        fTotal(iIDCount) = Val(sLines(3).Substring(0, sLines(3).Length - 1))
                        iFeatures(iIDCount) = iFeature
                        sFileName(iIDCount) = sLines(5)
                        sName(iIDCount) = sDataset
                    End If

                End If
            End If
            sLine = srReader.ReadLine
        Loop
        srReader.Close()

    End Sub

    ''' <summary>
    ''' Orders the results by file name, then writes two summaries next to sResultsFile. ".sum.txt"
    ''' has one line per cross-validation (a run of entries with the same iCrossValidationTypePtr)
    ''' giving the mean of its fold accuracies. ".sum av.txt" averages those means over consecutive
    ''' cross-validations that share the same fAccuracies value and instance count.
    ''' </summary>
    Public Sub SummariseCrossValidationPairsResults(ByRef sResultsFile As String)
        ' Opens an ML full result file for cross validated pairs output (so, Reduced-eval, Reduced-train, Reduced, Full, etc)
        ' Outputs the accuracy averaged across the folds of each cross validation, and across repetitions
        Dim iTotalResults As Integer
        Dim sDescriptions() As String
        Dim sFileNames() As String
        Dim fFoldAccuracies() As Double
        Dim fAccuracies() As Double
        Dim iNumberOfInstances() As Integer
        Dim iCrossValidationTypePtr() As Integer
        Dim fTotalSum As Double
        Dim iTotalNumberOfInstances As Integer
        Dim iCount2 As Integer
        Dim iOrder() As Integer
        Dim sw As System.IO.StreamWriter, sw2 As System.IO.StreamWriter
        Dim fAccuraciesThisFold As Double
        Dim fAccuraciesThisRepetition As Double
        Dim iCurrentId As Integer
        Dim iSumInstancesThisRepetition As Integer
        Dim iInstancesThisRepetition As Integer
        Dim iEntryToPrint As Integer

        Call ReadCrossValidationPairsFullResultsFileAndExtractFileNameInfo(sResultsFile, fFoldAccuracies, fAccuracies, sDescriptions, sFileNames, iNumberOfInstances, iCrossValidationTypePtr, iTotalResults)

        ReDim iOrder(iTotalResults)
        For iCount2 = 1 To iTotalResults
            iOrder(iCount2) = iCount2
        Next iCount2

        ' Entries of one cross-validation must be adjacent after this sort by file name, since a
        ' group ends at the first change of iCrossValidationTypePtr.
        QuickSortStringsViaIndex(sFileNames, iOrder, 1, iTotalResults)


        sw = New System.IO.StreamWriter(sResultsFile & ".sum.txt")
        sw2 = New System.IO.StreamWriter(sResultsFile & ".sum av.txt")
        ' The running sums start at zero, so the first entry, whose id equals iCurrentId, is added
        ' through the Else branch like any other member.
        iCurrentId = iCrossValidationTypePtr(iOrder(1))
        fAccuraciesThisRepetition = fAccuracies(iOrder(1))
        iInstancesThisRepetition = iNumberOfInstances(iOrder(1))
        For iCount2 = 1 To iTotalResults
            ' A change of id closes the previous group. Its line uses the group's last entry for
            ' the description, instance count, overall accuracy and file name, plus the group's
            ' fold mean; for example, folds 0.8 and 0.9 give 0.8500.
            If iCrossValidationTypePtr(iOrder(iCount2)) <> iCurrentId Then
                iEntryToPrint = iOrder(iCount2 - 1)
                sw.WriteLine(sDescriptions(iEntryToPrint) & vbTab & iNumberOfInstances(iEntryToPrint) & vbTab & Format(fAccuracies(iEntryToPrint), "0.000") & vbTab & Format(fAccuraciesThisFold / iSumInstancesThisRepetition, "0.0000") & vbTab & sFileNames(iEntryToPrint))
                ' fTotalSum and iTotalNumberOfInstances count finished cross-validations, not
                ' instances, for the ".sum av.txt" average.
                fTotalSum += fAccuraciesThisFold / iSumInstancesThisRepetition
                iTotalNumberOfInstances += 1
                ' The repetition ends when the next entry's overall accuracy or instance count
                ' differs, with the Doubles compared exactly. After the reset, the group starting
                ' here counts toward the next repetition.
                If fAccuraciesThisRepetition <> fAccuracies(iOrder(iCount2)) OrElse iInstancesThisRepetition <> iNumberOfInstances(iOrder(iCount2)) Then
                    'End of one repeated fold, start of a new one
                    sw2.WriteLine(sDescriptions(iEntryToPrint) & vbTab & iNumberOfInstances(iEntryToPrint) & vbTab & Format(fAccuracies(iEntryToPrint), "0.000") & vbTab & Format(fTotalSum / iTotalNumberOfInstances, "0.0000") & vbTab & iTotalNumberOfInstances & vbTab & sFileNames(iEntryToPrint))
                    fTotalSum = 0
                    iTotalNumberOfInstances = 0
                    fAccuraciesThisRepetition = fAccuracies(iOrder(iCount2))
                    iInstancesThisRepetition = iNumberOfInstances(iOrder(iCount2))
                End If
                ' The new group starts with its first entry already counted.
                iSumInstancesThisRepetition = 1
                fAccuraciesThisFold = fFoldAccuracies(iOrder(iCount2))
                iCurrentId = iCrossValidationTypePtr(iOrder(iCount2))
            Else
                iSumInstancesThisRepetition += 1
                fAccuraciesThisFold += fFoldAccuracies(iOrder(iCount2))
            End If
        Next iCount2

        ' After the loop iCount2 is iTotalResults + 1, so this picks the last sorted entry. The
        ' final group and the final repetition are flushed here because no id change follows them.
        iEntryToPrint = iOrder(iCount2 - 1)
        sw.WriteLine(sDescriptions(iEntryToPrint) & vbTab & iNumberOfInstances(iEntryToPrint) & vbTab & Format(fAccuracies(iEntryToPrint), "0.000") & vbTab & Format(fAccuraciesThisFold / iSumInstancesThisRepetition, "0.0000") & vbTab & sFileNames(iEntryToPrint))
        fTotalSum += fAccuraciesThisFold / iSumInstancesThisRepetition
        iTotalNumberOfInstances += 1
        sw2.WriteLine(sDescriptions(iEntryToPrint) & vbTab & iNumberOfInstances(iEntryToPrint) & vbTab & Format(fAccuracies(iEntryToPrint), "0.000") & vbTab & Format(fTotalSum / iTotalNumberOfInstances, "0.0000") & vbTab & iTotalNumberOfInstances & vbTab & sFileNames(iEntryToPrint))

        sw.Close()
        sw2.Close()
    End Sub

End Module
