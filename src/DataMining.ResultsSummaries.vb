' Turns classifier result text files into summaries. A cross-validation results file is split into
' per-setting text files in a " temp" folder, and the confusion matrices in each file are summed.
' Separately, blocks in raw results files are read one by one and written as one tab-separated
' accuracy row per block, and runs of matching rows can then be averaged. The file-name parsing
' (ExtractCrossValidationInfoFromFileName) and the block-header readers
' (ReadClassificationInfoPosNeg, ReadClassificationInfoScale) leave the reader positioned for
' ReadNextConfusionMatrixFromFile. Every summary gets its heading line from the _Headings routine
' first, and each summariser's row layout must match it.
Imports System.Math

Partial Module DataMining

    ''' <summary>
    ''' Scans the results file twice: first to count entries so the output arrays can be sized, then
    ''' to fill them from index 1, leaving index 0 unused. It recognises two kinds of entry. One is
    ''' a four-field tab line: method, accuracy with one trailing character, an unused field, and a
    ''' file name. The other is a line whose first field contains ".arff" after position 0; one line
    ''' after it is skipped, and the method is the text from character 8 of the line after that. On
    ''' return, iDataFiles holds the number of entries filled.
    ''' </summary>
    Public Sub ReadCrossValidationPairsFullResultsFileAndExtractFileNameInfo(ByRef sResultsFile As String, ByRef fAcc() As Double, ByRef fAlpha() As Double, ByRef sMethod() As String, ByRef sFilename() As String, ByRef iFeatures() As Integer, ByRef iFileNum() As Integer, ByRef iDataFiles As Integer)
        Dim srResults As System.IO.StreamReader
        Dim sLine As String
        Dim iIndex As Integer
        Dim sResultSplit() As String
        Dim iTempIndex() As Integer
        Dim iFileNumTemp As Integer
        iDataFiles = 0
        'first pass to determine array size
        srResults = New System.IO.StreamReader(sResultsFile)
        sLine = srResults.ReadLine()
        While sLine IsNot Nothing
            If sLine <> "" Then
                sResultSplit = sLine.Split(vbTab)
                ' A line that passes both tests is counted once, matching the If/ElseIf order of
                ' the second pass.
                If UBound(sResultSplit) = 3 OrElse sResultSplit(0).IndexOf(".arff") > 0 Then iDataFiles += 1
            End If
            sLine = srResults.ReadLine()
        End While
        srResults.Close()


        'initialise arrays
        ReDim fAcc(iDataFiles)
        ' Each array gets iDataFiles + 1 slots because entries are stored from index 1.
        ReDim fAlpha(iDataFiles)
        ReDim sMethod(iDataFiles)
        ReDim sFilename(iDataFiles)
        ReDim iFeatures(iDataFiles)
        ReDim iFileNum(iDataFiles)
        ReDim iTempIndex(iDataFiles)

        'now read in results


        srResults = New System.IO.StreamReader(sResultsFile)
        sLine = srResults.ReadLine()
        While sLine IsNot Nothing
            If sLine <> "" Then
                sResultSplit = sLine.Split(vbTab)
                ' The four-field test comes first, so such a line is never treated as an .arff
                ' header even when its first field contains ".arff".
                If UBound(sResultSplit) = 3 Then
                    iIndex += 1
                    sMethod(iIndex) = sResultSplit(0)
                    ' Drops the last character of the accuracy field before Val, so "85.3%" is
                    ' read as 85.3.
                    fAcc(iIndex) = Val(sResultSplit(1).Substring(0, sResultSplit(1).Length - 1))
                    ExtractCrossValidationInfoFromFileName(sResultSplit(3), fAlpha(iIndex), iFeatures(iIndex), iFileNum(iIndex))
                    sFilename(iIndex) = sResultSplit(0) & " " & sResultSplit(3)
                ElseIf sResultSplit(0).IndexOf(".arff") > 0 Then
                    iIndex += 1
                    ExtractCrossValidationInfoFromFileName(sLine, fAlpha(iIndex), iFeatures(iIndex), iFileNum(iIndex))
                    sFilename(iIndex) = sLine
                    ' These two reads skip the line after the .arff line and fetch the method
                    ' line, so the loop resumes after it.
                    sLine = srResults.ReadLine()
                    sLine = srResults.ReadLine()
                    sMethod(iIndex) = sLine.Substring(8)
                    ' The method is prefixed so that both entry kinds share the "method name"
                    ' form.
                    sFilename(iIndex) = sMethod(iIndex) & " " & sFilename(iIndex)
                End If
            End If
            sLine = srResults.ReadLine()
        End While
        srResults.Close()

        ' Reports how many entries the second pass actually filled.
        iDataFiles = iIndex
        If iDataFiles = 0 Then
            ' After the message, End terminates the whole application rather than returning to the
            ' caller.
            MsgBox("No .arff files found!")
            End
        End If
    End Sub

    ''' <summary>
    ''' Splits the results file into one text file per combination of method, alpha, feature count
    ''' and file number, then replaces the confusion matrices in each file with their sum. The
    ''' reader call sizes and pre-fills the arrays, and their entries are overwritten as the file is
    ''' read again here. The folder name is s_ChopFileNameExtension's result for the results file
    ''' plus " temp".
    ''' </summary>
    Public Sub SummariseCrossValidationPairsFullResults(ByRef sResultsFile As String)
        'read in file
        'split on file start lines
        'output to temp directory in files of same name + method + accuracy
        Dim fAcc() As Double, sMethod() As String, sFilename() As String, iFeatures() As Integer, iFileNum() As Integer, iDataFiles As Integer, fAlpha() As Double
        Dim sOutDir, sOutFile As String
        Dim iIndex As Integer, bOpen As Boolean
        Dim swOut As System.IO.StreamWriter

        ReadCrossValidationPairsFullResultsFileAndExtractFileNameInfo(sResultsFile, fAcc, fAlpha, sMethod, sFilename, iFeatures, iFileNum, iDataFiles)

        Dim sLine, sRelationLine, sMethodLine As String
        sOutDir = s_ChopFileNameExtension(sResultsFile) & " temp"
        If Not System.IO.Directory.Exists(sOutDir) Then System.IO.Directory.CreateDirectory(sOutDir)
        sOutDir = sOutDir & "\"
        Dim srResults As New System.IO.StreamReader(sResultsFile)
        sLine = srResults.ReadLine()
        While sLine IsNot Nothing
            ' A line containing ".arff" after position 0 starts a section. The two lines after it
            ' are taken as the relation line and the method line, and all three are copied into
            ' the section's file.
            If sLine.IndexOf(".arff") > 0 Then
                iIndex += 1
                ExtractCrossValidationInfoFromFileName(sLine, fAlpha(iIndex), iFeatures(iIndex), iFileNum(iIndex))
                sFilename(iIndex) = sLine
                sRelationLine = srResults.ReadLine()
                sMethodLine = srResults.ReadLine()
                sMethod(iIndex) = sMethodLine.Substring(8)
                ' Closes the previous section's writer before opening the next. While bOpen is
                ' False, any lines before the first section are written nowhere.
                If bOpen Then swOut.Close() Else bOpen = True
                ' For example, method "NaiveBayes", alpha 0.25, 150 features and file 12 give
                ' "NaiveBayes 0.250 150 12.txt".
                sOutFile = sMethod(iIndex) & " " & Format(fAlpha(iIndex), "0.000") & " " & iFeatures(iIndex) & " " & iFileNum(iIndex) & ".txt"
                ' Opened in append mode, so a later section with the same name, or a file left by
                ' an earlier run, is added to rather than replaced.
                swOut = New System.IO.StreamWriter(sOutDir & sOutFile, True)
                swOut.WriteLine(sLine)
                swOut.WriteLine(sRelationLine)
                swOut.WriteLine(sMethodLine)
            Else
                If bOpen Then swOut.WriteLine(sLine)
            End If

            sLine = srResults.ReadLine()
        End While
        srResults.Close()
        If bOpen Then swOut.Close()
        ' Runs only after every writer is closed, because each file is then rewritten in place.
        ConsolidateAllConfusionMatricesInFiles(sOutDir)
    End Sub

    Private Sub ConsolidateAllConfusionMatricesInFiles(ByRef sDirectory As String)
        Dim fs() As String = System.IO.Directory.GetFiles(sDirectory, "*.txt")
        Dim sFile As String
        For Each sFile In fs
            ConsolidateAllConfusionMatricesInFile(sFile)
        Next
    End Sub

    ''' <summary>
    ''' Rewrites one section file. Text up to the first line containing "Correctly Classified
    ''' Instances" is kept as it is. Every later "=== Confusion Matrix ===" block is read and added
    ''' cell by cell into one matrix, and other later lines are dropped. The kept text goes to a
    ''' side file named with "temp" appended, the summed matrix is saved to that side file, and the
    ''' side file then replaces the original.
    ''' </summary>
    Private Sub ConsolidateAllConfusionMatricesInFile(ByRef sFilename As String)
        Dim sTempFile, sLine As String
        Dim srFile As System.IO.StreamReader
        Dim swNoCM As System.IO.StreamWriter
        Dim bNonCMFileClosed As Boolean
        Dim bFirstPass As Boolean = True
        Dim iEntries As Integer
        Dim iCMRead(,) As Integer
        Dim iCM(,) As Integer
        Dim iCorrectClasses() As Integer
        Dim iPredictedClasses() As Integer
        Dim iCol As Integer
        Dim iRow As Integer
        Dim iCM_N As Integer

        sTempFile = sFilename & "temp"

        srFile = New System.IO.StreamReader(sFilename)
        swNoCM = New System.IO.StreamWriter(sTempFile, False)
        sLine = srFile.ReadLine()
        While (sLine IsNot Nothing)
            ' Until that line appears, every line is copied unchanged, including any matrix
            ' header, which is then not summed.
            If Not bNonCMFileClosed AndAlso sLine.IndexOf("Correctly Classified Instances") = -1 Then
                swNoCM.WriteLine(sLine)
            ElseIf sLine.IndexOf("=== Confusion Matrix ===") = 0 Then
                ReadNextConfusionMatrixFromFile(srFile, iCorrectClasses, iPredictedClasses, iCMRead, iCM_N, iEntries)
                ' The sum takes its size from the first matrix. Later matrices are added over 1 to
                ' their own iCM_N, so none may be larger than the first.
                If bFirstPass Then
                    ReDim iCM(iCM_N, iCM_N)
                    bFirstPass = False
                End If
                ' Cells are 1-based. For example, two matrices with (1,1) cells of 5 and 7 give
                ' 12.
                For iRow = 1 To iCM_N
                    For iCol = 1 To iCM_N
                        iCM(iRow, iCol) += iCMRead(iRow, iCol)
                    Next
                Next
            Else
                ' The first "Correctly Classified Instances" line closes the side file's writer,
                ' so SaveConfusionMatrix can later write to that file and no further text is
                ' copied.
                If bNonCMFileClosed = False Then
                    bNonCMFileClosed = True
                    swNoCM.Close()
                End If
            End If
            sLine = srFile.ReadLine()
        End While
        srFile.Close()
        SaveConfusionMatrix(iCM, iCM_N, sTempFile, True)
        ' Delete comes first because File.Move fails when the target already exists.
        System.IO.File.Delete(sFilename)
        System.IO.File.Move(sTempFile, sFilename)
    End Sub


    ''' <summary>
    ''' Reads the feature count, alpha and file number from fixed positions after "10fold". The
    ''' features come from up to five characters straight after it, cut at a space. Alpha is the
    ''' five characters after the next space, and the file number is the three characters after
    ''' alpha. For example, "...10fold150 0.250012..." gives 150 features, alpha 0.25 and file 12.
    ''' Substring throws if the name ends too soon.
    ''' </summary>
    Private Sub ExtractCrossValidationInfoFromFileName(ByRef sCVResultsFile As String, ByRef fAlpha As Double, ByRef iFeatures As Integer, ByRef iFileNum As Integer)
        Dim iAtPos As Integer
        Dim sPart As String

        ' If "10fold" is absent, IndexOf returns -1 and reading starts at position 5.
        iAtPos = sCVResultsFile.IndexOf("10fold") + 6
        sPart = sCVResultsFile.Substring(iAtPos, 5)
        ' Val skips blanks, so without this cut "150 0" would read as 1500. A space at position 0
        ' is not cut.
        If sPart.IndexOf(" ") > 0 Then sPart = sPart.Substring(0, sPart.IndexOf(" "))
        iFeatures = CInt(Val(sPart))
        ' The search starts at the feature digits, so the first space after them marks where alpha
        ' begins.
        iAtPos = sCVResultsFile.IndexOf(" ", iAtPos) + 1
        fAlpha = Val(sCVResultsFile.Substring(iAtPos, 5))
        iFileNum = CInt(Val(sCVResultsFile.Substring(iAtPos + 5, 3)))
    End Sub

    ''' <summary>
    ''' Builds a multi-line report with the start, the end, and the days, hours, minutes, seconds
    ''' and milliseconds components of the difference. These are components, not totals, so 26 hours
    ''' shows as 1 day and 2 hours. If the end comes before the start, the parts are negative.
    ''' </summary>
    Public Function s_TimeTakenBreakdown(ByVal dStartDate As Date, ByVal dEndDate As Date) As String
        Dim tsTimeTaken As TimeSpan
        tsTimeTaken = dEndDate.Subtract(dStartDate)
        Return "Started " & Format(dStartDate, "General Date") & vbNewLine & "Ended " & Format(dEndDate, "General Date") & vbNewLine & "Duration (d) " & tsTimeTaken.Days & vbNewLine & "Duration (h) " & tsTimeTaken.Hours & vbNewLine & "Duration (m) " & tsTimeTaken.Minutes & vbNewLine & "Duration (s) " & tsTimeTaken.Seconds & vbNewLine & "Duration (ms) " & tsTimeTaken.Milliseconds
    End Function

    ''' <summary>
    ''' Gives the same components on one line, with no padding and no milliseconds. For example, 1
    ''' day, 2 h, 3 min and 4 s gives "1d 2:3:4".
    ''' </summary>
    Public Function s_TimeTakenBreakdownShort(ByVal dStartDate As Date, ByVal dEndDate As Date) As String
        Dim tsTimeTaken As TimeSpan
        tsTimeTaken = dEndDate.Subtract(dStartDate)
        Return tsTimeTaken.Days & "d " & tsTimeTaken.Hours & ":" & tsTimeTaken.Minutes & ":" & tsTimeTaken.Seconds
    End Function

    ''' <summary>
    ''' Writes the heading and the rows for a single raw results file. A type other than
    ''' CLASSIFY_POS_NEG or CLASSIFY_SCALE leaves the output empty.
    ''' </summary>
    Public Sub SummariseMLAccuracyFromRawResults(ByRef sInputResultsFile As String, ByRef iClassificationType As Integer, ByRef sOutputSummary As String)
        Dim swOutput As System.IO.StreamWriter
        ' This constructor overwrites any existing summary file.
        swOutput = New System.IO.StreamWriter(sOutputSummary)
        SummariseMLAccuracyFromAllRawResultsInOneFile_Headings(iClassificationType, swOutput)
        Select Case iClassificationType
            Case CLASSIFY_POS_NEG
                SummariseMLAccuracyFromAllRawResultsInOneFilePosNeg(sInputResultsFile, swOutput)
            Case CLASSIFY_SCALE
                SummariseMLAccuracyFromAllRawResultsInOneFileScale(sInputResultsFile, swOutput)
        End Select
        swOutput.Close()
    End Sub

    ''' <summary>
    ''' Does the same for every .txt file in the folder, writing into one summary with a single
    ''' heading line. It shows progress on the form and sets the form's caption to each file's path.
    ''' </summary>
    Public Sub SummariseMLAccuracyFromAllRawResultsFilesInFolder(ByRef sInputResultsFolder As String, ByRef iClassificationType As Integer, ByRef sOutputSummary As String, ByRef frmSenti As frmSentiStrengthMain)
        Dim iEach As Integer
        Dim fsFiles() As String = System.IO.Directory.GetFiles(sInputResultsFolder, "*.txt")
        ' UBound is -1 for an empty array, so no summary file is created when nothing matches.
        If UBound(fsFiles) < 0 Then
            MsgBox("No *.txt files found")
        Else
            Dim swOutput As System.IO.StreamWriter
            swOutput = New System.IO.StreamWriter(sOutputSummary)

            With frmSenti
                .pbProgress.Visible = True
                .pbProgress.Value = 0
                ' Maximum is the file count, but the value is set to the index before each file,
                ' so the bar stops one short of full before it is hidden.
                .pbProgress.Maximum = UBound(fsFiles) + 1
                ' DoEvents lets the form repaint between files, since this loop runs on the UI
                ' thread.
                Application.DoEvents()
            End With

            SummariseMLAccuracyFromAllRawResultsInOneFile_Headings(iClassificationType, swOutput)

            For iEach = 0 To UBound(fsFiles)
                frmSenti.Text = fsFiles(iEach)
                frmSenti.pbProgress.Value = iEach
                Application.DoEvents()
                Select Case iClassificationType
                    Case CLASSIFY_POS_NEG
                        SummariseMLAccuracyFromAllRawResultsInOneFilePosNeg(fsFiles(iEach), swOutput)
                        Application.DoEvents()
                    Case CLASSIFY_SCALE
                        SummariseMLAccuracyFromAllRawResultsInOneFileScale(fsFiles(iEach), swOutput)
                        Application.DoEvents()
                End Select
            Next
            swOutput.Close()
            With frmSenti
                .pbProgress.Visible = False
                .pbProgress.Value = 0
            End With
        End If
    End Sub

    'hard coded for now
    Private Function i_DetectSentimentClassificationTypeOfResultsFile(ByRef sInputResultsFile As String) As Integer
        Return CLASSIFY_SCALE
    End Function

    ''' <summary>
    ''' The Pos/Neg layout has an extra Polarity column after Algorithm. The summariser rows and the
    ''' field positions used by the averaging routine depend on this order.
    ''' </summary>
    Public Sub SummariseMLAccuracyFromAllRawResultsInOneFile_Headings(ByVal iClassificationType As Integer, ByRef swOutput As System.IO.StreamWriter)
        Select Case iClassificationType
            Case CLASSIFY_POS_NEG
                swOutput.WriteLine("Correlation" & vbTab & "MeanAbsoluteDeviation" & vbTab & "Exact" & vbTab & "Within1" & vbTab & "AbsoluteMeanPercentageError" & vbTab & "Algorithm" & vbTab & "Polarity" & vbTab & "Features" & vbTab & "InputFilename" & vbTab & "Data")
            Case CLASSIFY_SCALE
                swOutput.WriteLine("Correlation" & vbTab & "MeanAbsoluteDeviation" & vbTab & "Exact" & vbTab & "Within1" & vbTab & "AbsoluteMeanPercentageError" & vbTab & "Algorithm" & vbTab & "Features" & vbTab & "InputFilename" & vbTab & "Data")
        End Select
    End Sub

    ''' <summary>
    ''' Repeatedly reads a block header (file name, algorithm, feature count, polarity) and the
    ''' confusion matrix after it, then writes one row of measures per block. The loop ends when the
    ''' header reader reaches the end of the file, which it reports as an empty file name.
    ''' </summary>
    Public Sub SummariseMLAccuracyFromAllRawResultsInOneFilePosNeg(ByRef sInputResults As String, ByRef swOutput As System.IO.StreamWriter)
        Dim sPosNeg As String
        Dim srResults As System.IO.StreamReader
        Dim iEntries As Integer, iCM(,) As Integer, iCorrectClasses() As Integer, iPredictedClasses() As Integer
        Dim iCM_N As Integer
        Dim fCorrelation As Double, fMeanAbsoluteDeviation As Double, fAbsMeanPercentError As Double
        Dim iCorrect As Integer, iWithin1 As Integer
        Dim sResultsFile, sAlgorithm As String
        Dim iFeatures As Integer
        srResults = New System.IO.StreamReader(sInputResults)
        Do
            ReadClassificationInfoPosNeg(srResults, sResultsFile, sAlgorithm, iFeatures, sPosNeg)
            If sResultsFile <> "" Then
                ReadNextConfusionMatrixFromFile(srResults, iCorrectClasses, iPredictedClasses, iCM, iCM_N, iEntries)
                ' Blocks with at most one entry or a 1x1 matrix are still consumed but write no
                ' row.
                If iEntries > 1 And iCM_N > 1 Then
                    fCorrelation = f_Correlation(iCorrectClasses, iPredictedClasses, iEntries)
                    fAbsMeanPercentError = f_AbsoluteMeanPercentageError(iCorrectClasses, iPredictedClasses, iEntries)
                    fMeanAbsoluteDeviation = f_MeanAbsoluteDeviation(iCorrectClasses, iPredictedClasses, iEntries)
                    ' iCorrect and iWithin1 are counts that the row divides by iEntries, so 80
                    ' exact out of 100 is written as 0.8000.
                    iCorrect = i_Correct(iCorrectClasses, iPredictedClasses, iEntries)
                    iWithin1 = i_Within1(iCorrectClasses, iPredictedClasses, iEntries)
                    ' Column order must match the CLASSIFY_POS_NEG headings, which include Polarity.
                    swOutput.WriteLine(Format(fCorrelation, "0.0000") & vbTab & Format(fMeanAbsoluteDeviation, "0.0000") & vbTab & Format(iCorrect / iEntries, "0.0000") & vbTab & Format(iWithin1 / iEntries, "0.0000") & vbTab & Format(fAbsMeanPercentError, "0.0000") & vbTab & sAlgorithm & vbTab & sPosNeg & vbTab & iFeatures & vbTab & sInputResults & vbTab & sResultsFile)
                End If
            End If
        Loop While sResultsFile <> ""

        srResults.Close()
    End Sub

    ''' <summary>
    ''' Works like the Pos/Neg version but has no polarity and uses ReadClassificationInfoScale, so
    ''' a block needs only a file name and an algorithm and may report 0 features.
    ''' </summary>
    Public Sub SummariseMLAccuracyFromAllRawResultsInOneFileScale(ByRef sInputResults As String, ByRef swOutput As System.IO.StreamWriter)
        Dim srResults As System.IO.StreamReader
        Dim iEntries As Integer, iCM(,) As Integer, iCorrectClasses() As Integer, iPredictedClasses() As Integer
        Dim iCM_N As Integer
        Dim fCorrelation As Double, fMeanAbsoluteDeviation As Double, fAbsMeanPercentError As Double
        Dim iCorrect As Integer, iWithin1 As Integer
        Dim sResultsFile, sAlgorithm As String
        Dim iFeatures As Integer
        srResults = New System.IO.StreamReader(sInputResults)
        Do
            ReadClassificationInfoScale(srResults, sResultsFile, sAlgorithm, iFeatures)
            If sResultsFile <> "" Then
                ReadNextConfusionMatrixFromFile(srResults, iCorrectClasses, iPredictedClasses, iCM, iCM_N, iEntries)
                If iEntries > 1 And iCM_N > 1 Then
                    fCorrelation = f_Correlation(iCorrectClasses, iPredictedClasses, iEntries)
                    fAbsMeanPercentError = f_AbsoluteMeanPercentageError(iCorrectClasses, iPredictedClasses, iEntries)
                    fMeanAbsoluteDeviation = f_MeanAbsoluteDeviation(iCorrectClasses, iPredictedClasses, iEntries)
                    iCorrect = i_Correct(iCorrectClasses, iPredictedClasses, iEntries)
                    iWithin1 = i_Within1(iCorrectClasses, iPredictedClasses, iEntries)
                    ' Column order must match the CLASSIFY_SCALE headings, which have no Polarity column.
                    swOutput.WriteLine(Format(fCorrelation, "0.0000") & vbTab & Format(fMeanAbsoluteDeviation, "0.0000") & vbTab & Format(iCorrect / iEntries, "0.0000") & vbTab & Format(iWithin1 / iEntries, "0.0000") & vbTab & Format(fAbsMeanPercentError, "0.0000") & vbTab & sAlgorithm & vbTab & iFeatures & vbTab & sInputResults & vbTab & sResultsFile)
                End If
            End If
        Loop While sResultsFile <> ""

        srResults.Close()
    End Sub

    ''' <summary>
    ''' Reads lines until a block header is complete. A path line with ":/" or ":\" after the first
    ''' character gives the file name and polarity. A "Scheme: " line gives the algorithm, and a
    ''' line with "Features-N" after position 0 gives the feature count. It returns once all three
    ''' are set, and at end of file it clears the file name to mark that no block remains.
    ''' </summary>
    Public Sub ReadClassificationInfoPosNeg(ByRef srIn As System.IO.StreamReader, ByRef sResultsFilename As String, ByRef sAlgorithm As String, ByRef iFeatures As Integer, ByRef sPosNeg As String)
        Dim sLine As String, iAtIndex As Integer
        sLine = srIn.ReadLine()
        sResultsFilename = ""
        ' The outputs are reset on each call, so no value carries over from the previous block.
        iFeatures = 0
        sAlgorithm = ""
        sPosNeg = ""
        While sLine IsNot Nothing
            If sLine <> "" Then
                If sLine.IndexOf(":/") > 0 OrElse sLine.IndexOf(":\") > 0 Then
                    iAtIndex = sLine.LastIndexOf("\")
                    ' Keeps the text after the last backslash, then after the last forward slash,
                    ' so "C:\res/run1.arff" gives "run1.arff".
                    If iAtIndex > 0 Then sResultsFilename = sLine.Substring(iAtIndex + 1) Else sResultsFilename = sLine
                    iAtIndex = sResultsFilename.LastIndexOf("/")
                    If iAtIndex > 0 Then sResultsFilename = sResultsFilename.Substring(iAtIndex + 1)
                    ' Polarity is tested on the whole lowercased line, folders included. Spaced
                    ' words are tried first, and a bare "pos" beats "neg", so "c:\neg\pos1.arff"
                    ' gives "Pos". If nothing matches, the polarity stays empty.
                    If sLine.ToLower.IndexOf(" pos ") >= 0 Then
                        sPosNeg = "Pos"
                    ElseIf sLine.ToLower.IndexOf(" neg ") > 0 Then
                        sPosNeg = "Neg"
                    ElseIf sLine.ToLower.IndexOf("pos") >= 0 Then
                        sPosNeg = "Pos"
                    ElseIf sLine.ToLower.IndexOf("neg") > 0 Then
                        sPosNeg = "Neg"
                    End If
                Else
                    iAtIndex = sLine.IndexOf("Scheme: ")
                    If iAtIndex >= 0 Then
                        sAlgorithm = sLine.Substring(iAtIndex + 8)
                    Else
                        iAtIndex = sLine.IndexOf("Features-N")
                        ' Val reads the number straight after "Features-N", so "Features-N200"
                        ' gives 200.
                        If iAtIndex > 0 Then iFeatures = CInt(Val(sLine.Substring(iAtIndex + 10)))
                    End If
                End If
                ' This check runs after every non-empty line, so a field can be overwritten only
                ' while the header is still incomplete.
                If iFeatures > 0 AndAlso sResultsFilename <> "" AndAlso sAlgorithm <> "" Then Exit Sub
            End If

            sLine = srIn.ReadLine()
        End While
        sResultsFilename = ""
    End Sub

    ''' <summary>
    ''' Works like the Pos/Neg reader, but the file name line is any line with ".arff" after
    ''' position 0, kept whole. The header is complete once the file name and algorithm are set, so
    ''' the feature count is optional.
    ''' </summary>
    Public Sub ReadClassificationInfoScale(ByRef srIn As System.IO.StreamReader, ByRef sResultsFilename As String, ByRef sAlgorithm As String, ByRef iFeatures As Integer)
        Dim sLine As String, iAtIndex As Integer
        sLine = srIn.ReadLine()
        sResultsFilename = ""
        iFeatures = 0
        sAlgorithm = ""
        While sLine IsNot Nothing
            If sLine <> "" Then
                ' Any count from an earlier Features-N line is replaced by the one parsed from
                ' this name.
                If sLine.IndexOf(".arff") > 0 Then
                    sResultsFilename = sLine
                    ' The feature count is taken from between the first and last underscores, so
                    ' "set_200_3.arff" gives 200. With a single underscore, "set_200.arff" is cut
                    ' to "set" and reads as 0.
                    iAtIndex = sLine.LastIndexOf("_")
                    If iAtIndex > 0 Then sLine = sLine.Substring(0, iAtIndex)
                    iAtIndex = sLine.IndexOf("_")
                    If iAtIndex >= 0 Then sLine = sLine.Substring(iAtIndex + 1)
                    ' CInt throws if the value is too large for an Integer. The exception is
                    ' discarded, so the count keeps its earlier value.
                    Try
                        iFeatures = CInt(Val(sLine))
                    Catch ex As Exception

                    End Try
                Else
                    iAtIndex = sLine.IndexOf("Scheme: ")
                    If iAtIndex >= 0 Then
                        sAlgorithm = sLine.Substring(iAtIndex + 8)
                    Else
                        iAtIndex = sLine.IndexOf("Features-N")
                        If iAtIndex > 0 Then iFeatures = CInt(Val(sLine.Substring(iAtIndex + 10)))
                    End If
                End If
                If sResultsFilename <> "" AndAlso sAlgorithm <> "" Then Exit Sub
            End If

            sLine = srIn.ReadLine()
        End While
        sResultsFilename = ""
    End Sub


    ''' <summary>
    ''' Reads a summary written by the routines above and writes one row per run of consecutive rows
    ''' sharing fields 5 to 8. Each output row holds the count, the mean of each of the five
    ''' measures, and the first row's fields from field 5 onwards.
    ''' </summary>
    Public Sub AverageSummariseMLAccuracyFromRawResultsAll(ByRef sSummaryFile As String, ByRef sAverageFile As String)
        Dim iEntries As Integer
        Dim srIn As System.IO.StreamReader
        Dim swOut As System.IO.StreamWriter
        Dim sLine As String
        Dim fTotalAcc(4) As Double
        Dim sData() As String
        Dim sRawData As String, iTab, iSecondTab As Integer
        Dim sInputFileTemp, sMethodTemp, sPolarityTemp, sDataTemp As String

        srIn = New System.IO.StreamReader(sSummaryFile)
        swOut = New System.IO.StreamWriter(sAverageFile)
        sLine = srIn.ReadLine()
        ' The heading gets "Count" in front, matching the count that starts every output row.
        swOut.WriteLine("Count" & vbTab & sLine)
        sLine = srIn.ReadLine()
        While sLine IsNot Nothing
            ' Rows of 20 characters or fewer are skipped. Longer rows must have at least 9
            ' tab-separated fields.
            If sLine.Length > 20 Then
                sData = sLine.Split(vbTab)
                ' Groups only consecutive rows whose fields 5 to 8 (after the five measures) match
                ' the group's first row. A key that reappears after a different row starts a new group.
                If sInputFileTemp <> sData(5) OrElse sMethodTemp <> sData(6) OrElse sDataTemp <> sData(7) OrElse sPolarityTemp <> sData(8) Then
                    ' Writes the finished group before starting the new one. Nothing is written
                    ' before the first group.
                    If iEntries > 0 Then
                        iTab = sRawData.IndexOf(vbTab)
                        iSecondTab = sRawData.IndexOf(vbTab, iTab + 1)
                        iSecondTab = sRawData.IndexOf(vbTab, iSecondTab + 1)
                        iSecondTab = sRawData.IndexOf(vbTab, iSecondTab + 1)
                        iSecondTab = sRawData.IndexOf(vbTab, iSecondTab + 1)
                        ' Keeps the group's first row from its fifth tab onwards, tab included,
                        ' so columns 0 to 4 are replaced by the five averages.
                        sRawData = sRawData.Substring(iSecondTab)
                        swOut.WriteLine(iEntries & vbTab & Format(fTotalAcc(0) / iEntries, "0.0000") & vbTab & Format(fTotalAcc(1) / iEntries, "0.0000") & vbTab & Format(fTotalAcc(2) / iEntries, "0.0000") & vbTab & Format(fTotalAcc(3) / iEntries, "0.0000") & vbTab & Format(fTotalAcc(4) / iEntries, "0.0000") & sRawData)
                    End If
                    sInputFileTemp = sData(5)
                    sMethodTemp = sData(6)
                    sDataTemp = sData(7)
                    sPolarityTemp = sData(8)
                    iEntries = 0
                    fTotalAcc(0) = 0
                    fTotalAcc(1) = 0
                    fTotalAcc(2) = 0
                    fTotalAcc(3) = 0
                    fTotalAcc(4) = 0
                    sRawData = sLine
                End If
                ' For example, two rows with correlations of 0.5 and 0.7 give a count of 2 and
                ' 0.6000.
                iEntries += 1
                fTotalAcc(0) += Val(sData(0))
                fTotalAcc(1) += Val(sData(1))
                fTotalAcc(2) += Val(sData(2))
                fTotalAcc(3) += Val(sData(3))
                fTotalAcc(4) += Val(sData(4))
            End If
            sLine = srIn.ReadLine()
        End While

        ' Writes the last group, which no change of key has closed.
        If iEntries > 0 Then
            iTab = sRawData.IndexOf(vbTab)
            iSecondTab = sRawData.IndexOf(vbTab, iTab + 1)
            iSecondTab = sRawData.IndexOf(vbTab, iSecondTab + 1)
            iSecondTab = sRawData.IndexOf(vbTab, iSecondTab + 1)
            iSecondTab = sRawData.IndexOf(vbTab, iSecondTab + 1)
            sRawData = sRawData.Substring(iSecondTab)
            swOut.WriteLine(iEntries & vbTab & Format(fTotalAcc(0) / iEntries, "0.0000") & vbTab & Format(fTotalAcc(1) / iEntries, "0.0000") & vbTab & Format(fTotalAcc(2) / iEntries, "0.0000") & vbTab & Format(fTotalAcc(3) / iEntries, "0.0000") & vbTab & Format(fTotalAcc(4) / iEntries, "0.0000") & sRawData)
        End If
        swOut.Close()
        srIn.Close()
    End Sub

End Module
