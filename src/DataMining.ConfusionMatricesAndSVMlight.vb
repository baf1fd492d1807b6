' Reads and writes confusion matrices and paired correct/predicted label lists, converts ARFF data
' rows into SVMlight sparse lines, and summarises cross-validation prediction files. Every matrix
' and label array is used from index 1, and index 0 is left unused. Matrices are indexed (correct
' row, predicted column), and iRows counts the filled pairs. The summary reads prediction files in
' sorted groups of ten and writes one results line per group. It then hands that file to the
' averaging step, which merges consecutive lines whose file names carry the same features and
' alpha. Many failures show a message box, and some of them end the whole program.
Partial Module DataMining

    ''' <summary>
    ''' Skips forward to the next header line containing "&lt;-- classified as" and reads the matrix
    ''' rows below it into iConfusion. It then expands each cell into that many (correct, predicted)
    ''' pairs. If the end of the stream comes first, the reader is closed and iClasses stays 0, so
    ''' repeated calls step through the matrices in a file one at a time.
    ''' </summary>
    Private Sub ReadNextConfusionMatrixFromFile(ByRef srIn As System.IO.StreamReader, ByRef iCorrect() As Integer, ByRef iPredicted() As Integer, ByRef iConfusion(,) As Integer, ByRef iClasses As Integer, ByRef iRows As Integer)
        Dim iTabs(100) As Integer
        Dim iRow, c, i, j As Integer
        Dim fvals() As String
        Dim sLine As String
        Dim iTotal As Integer

        ' Reset first so that a caller can treat iClasses = 0 as meaning no further matrix was
        ' found.
        iClasses = 0
        iRows = 0

        sLine = srIn.ReadLine
        Do While sLine IsNot Nothing AndAlso sLine.IndexOf("<-- classified as") < 0
            sLine = srIn.ReadLine
        Loop

        If sLine Is Nothing Then
            srIn.Close()
            Return
        Else
            fvals = sLine.Split(" ")

            If 1 = 1 Then
                ' Class columns are counted as the non-empty space-separated tokens before "<--".
                ' Runs of spaces give empty tokens, which are skipped, so "  a  b  <-- classified
                ' as" gives 2.
                For c = 0 To UBound(fvals)
                    If fvals(c).IndexOf("<--") >= 0 Then Exit For
                    If fvals(c) <> "" Then
                        iClasses += 1
                    End If
                Next c

            Else
                iTabs(1) = sLine.IndexOf(" a ")
                If iTabs(1) < 1 Then iTabs(1) = sLine.IndexOf(" a ")
                If iTabs(1) < 0 Then
                    srIn.Close()
                    Return
                End If
                iTabs(1) += 2
                j = sLine.IndexOf("<-- classified as")

                iClasses = 1
                Do While iTabs(iClasses) < j
                    iClasses += 1
                    iTabs(iClasses) = iTabs(iClasses - 1) + iTabs(1)

                Loop

                iClasses -= 1
            End If
        End If
        ' Bounds are 0..iClasses, so row and column 0 stay zero and cells 1..iClasses hold the
        ' counts.
        ReDim iConfusion(iClasses, iClasses)

        ' iRow starts at the Integer default of 0, and reading stops after iClasses rows or at the
        ' end of the file.
        Do While sLine IsNot Nothing AndAlso iRow < iClasses

            sLine = srIn.ReadLine
            If sLine Is Nothing Then Exit Do
            iRow += 1

            If 1 = 1 Then
                fvals = sLine.Split(" ")
                c = 0
                For i = 0 To UBound(fvals)
                    If fvals(i).IndexOf("<--") >= 0 Then Exit For

                    If fvals(i) <> "" Then
                        c += 1
                        iConfusion(iRow, c) = Val(fvals(i))
                        iTotal += iConfusion(iRow, c)
                    End If
                    ' Only the first iClasses numbers on a row are taken, and any trailing label
                    ' text is ignored.
                    If c = iClasses Then Exit For
                Next i
            Else
                For c = 1 To iClasses
                    iConfusion(iRow, c) = Val(sLine.Substring(iTabs(c - 1), iTabs(1)))
                    iTotal += iConfusion(iRow, c)
                Next
            End If
        Loop

        ' Both arrays are sized to the sum of all cells, because each counted instance becomes
        ' exactly one pair.
        ReDim iCorrect(iTotal), iPredicted(iTotal)
        For iRow = 1 To iClasses
            For c = 1 To iClasses
                ' For example, with 2 classes, cell (1,1)=3 and cell (1,2)=1 give pairs 1-1, 1-1,
                ' 1-1 and 1-2, filling iCorrect and iPredicted from index 1 to 4.
                For i = 1 To iConfusion(iRow, c)
                    iRows += 1
                    iCorrect(iRows) = iRow
                    iPredicted(iRows) = c
                Next i
            Next c
        Next iRow
    End Sub

    ''' <summary>
    ''' Makes two passes over a tab-separated file. The first finds the largest class code in the
    ''' first two columns and counts the rows, so the arrays can be sized. The second fills the
    ''' pairs and tallies the matrix.
    ''' </summary>
    Private Sub ReadCorrectAndCodedListFromFile(ByRef sInputFile As String, ByRef iCorrect As Integer(), ByRef iPredicted As Integer(), ByRef iConfusion(,) As Integer, ByRef iClasses As Integer, ByRef iRows As Integer)
        Dim iTabs(100) As Integer
        Dim fvals() As String
        Dim sLine As String

        Dim sr As New System.IO.StreamReader(sInputFile)
        iClasses = 0
        iRows = 0

        sLine = sr.ReadLine
        Do While sLine IsNot Nothing
            sLine = sr.ReadLine
            ' In VB a Nothing string compares equal to "", so the Nothing returned at end of file
            ' is skipped here and the loop then ends.
            If sLine <> "" Then
                fvals = sLine.Split(vbTab)
                If UBound(fvals) > 0 Then
                    If Val(fvals(0)) > iClasses Then iClasses = Val(fvals(0))
                    If Val(fvals(1)) > iClasses Then iClasses = Val(fvals(1))
                    iRows += 1
                End If
            End If
        Loop
        sr.Close()

        ' Returns without sizing any output array when no positive class code was seen.
        If iClasses = 0 Then
            MsgBox("No classes found in 1st 2 columns of file! " & sInputFile)
            Return
        End If


        ReDim iConfusion(iClasses, iClasses)
        ReDim iCorrect(iRows), iPredicted(iRows)

        sr = New System.IO.StreamReader(sInputFile)

        iRows = 0
        sLine = sr.ReadLine
        Do While sLine IsNot Nothing
            sLine = sr.ReadLine
            If sLine <> "" Then
                fvals = sLine.Split(vbTab)
                If UBound(fvals) > 0 Then
                    iRows += 1
                    iCorrect(iRows) = Val(fvals(0))
                    iPredicted(iRows) = Val(fvals(1))
                    ' Class codes are used directly as matrix indexes, so they must lie between 0
                    ' and iClasses.
                    iConfusion(iCorrect(iRows), iPredicted(iRows)) += 1
                End If
            End If
        Loop
        sr.Close()
    End Sub


    ''' <summary>
    ''' Writes a header of "[ c]" column labels ending in "&lt;-- classified as", then one
    ''' tab-separated row per correct class, closed by its "[ i]" label. Appending by default lets
    ''' several matrices collect in one file.
    ''' </summary>
    Sub SaveConfusionMatrix(ByRef iConfusion(,) As Integer, ByRef iClasses As Integer, ByRef sOutputfile As String, _
                            Optional ByVal bAppend As Boolean = True)
        Dim i, c As Integer
        Dim str As System.IO.StreamWriter

        str = New System.IO.StreamWriter(sOutputfile, bAppend)
        For c = 1 To iClasses - 1
            str.Write("[ " & c & "]" & vbTab)
        Next c
        str.WriteLine("[ " & iClasses & "]" & vbTab & "<-- classified as")

        For i = 1 To iClasses
            For c = 1 To iClasses - 1
                str.Write(iConfusion(i, c) & vbTab)
            Next c
            str.WriteLine(iConfusion(i, iClasses) & vbTab & "[ " & i & "]")
        Next i
        str.Close()

    End Sub

    ''' <summary>
    ''' Writes a "Correct/Predicted" header, then one tab-separated pair per row from index 1 to
    ''' iRows.
    ''' </summary>
    Sub SaveDataList(ByRef iCorrect() As Integer, ByRef iPredicted() As Integer, ByRef iRows As Integer, ByRef sOutputfile As String, _
                        Optional ByVal bAppend As Boolean = True)
        Dim str As System.IO.StreamWriter
        Dim i As Integer

        str = New System.IO.StreamWriter(sOutputfile, bAppend)
        str.WriteLine("Correct" & vbTab & "Predicted")
        For i = 1 To iRows
            str.WriteLine(iCorrect(i) & vbTab & iPredicted(i))
        Next
        str.Close()
    End Sub

    ''' <summary>
    ''' Copies to the target only those source lines whose 1-based position among the data lines is
    ''' flagged in bSelected. When bSkipFirstLine is set, the first line is always copied and is not
    ''' counted. bSelected must have an entry for every data line.
    ''' </summary>
    Public Sub PrintSelectedLinesInFile(ByRef sSourceFile As String, ByRef bSelected() As Boolean, ByVal bSkipFirstLine As Boolean, ByRef sTargetFile As String)

        Dim sw As System.IO.StreamWriter
        Dim sr As System.IO.StreamReader
        Dim sLine As String
        Dim i As Integer


        Try


            sr = New System.IO.StreamReader(sSourceFile)
            sw = New System.IO.StreamWriter(sTargetFile, False)

            sLine = sr.ReadLine
            If bSkipFirstLine AndAlso sLine IsNot Nothing Then
                sw.WriteLine(sLine)
                sLine = sr.ReadLine
            End If
            Do While sLine IsNot Nothing
                i += 1
                ' An index past the end of bSelected throws here, and the Catch then ends the
                ' program.
                If bSelected(i) Then
                    sw.WriteLine(sLine)
                End If

                sLine = sr.ReadLine
            Loop
            sr.Close()
            sw.Close()
        Catch ex As Exception
            MsgBox("System error PrintSelectedLinesInFile" & vbNewLine & ex.Message)

            End
        End Try
    End Sub


    ''' <summary>
    ''' Loads the whole ARFF file into an attribute-by-row Integer array before writing it out in
    ''' SVMlight format. The row capacity is taken as the file's line count minus the attribute
    ''' count.
    ''' </summary>
    Public Sub ConvertArffToSVMlight_old(ByVal sArffFileIn As String, ByVal sSVMlightOut As String)
        Dim iRows, iAttributes As Integer
        Dim iData(,) As Integer

        iRows = i_CountLinesInFile(sArffFileIn)

        Dim sAttributes() As String
        Dim sr As New System.IO.StreamReader(sArffFileIn)
        LoadArffAttributes(sr, sAttributes, iAttributes)
        iRows -= iAttributes

        Try
            ReDim iData(iAttributes, iRows)
        Catch ex As Exception
            MsgBox("Fatal error ReDim loading file " & sArffFileIn & vbNewLine & ex.Message)
            End
        End Try

        LoadArffData(sr, iAttributes, iData, iRows)
        sr.Close()

        SaveDataToSVMlightFormat(iData, iAttributes, iRows, sSVMlightOut)

    End Sub

    ''' <summary>
    ''' Streams the ARFF data one line at a time, so only the current row is held in memory. The
    ''' line is split on commas, and the last column is written first as the label. Every other
    ''' non-zero column follows as "j:value", with j counted from 1. For example, "0,3,0,2" with 4
    ''' attributes gives "2 2:3 ".
    ''' </summary>
    Public Sub ConvertArffToSVMlightWithoutLoadingIntoMemory(ByVal sArffFileIn As String, ByVal sSVMlightOut As String)
        Dim iAttributes As Integer
        Dim j As Integer
        Dim iCode As Integer
        Dim sAttributes() As String
        Dim sr As New System.IO.StreamReader(sArffFileIn)
        Dim sw As New System.IO.StreamWriter(sSVMlightOut)
        ' The same reader continues from wherever LoadArffAttributes stopped, so the loop below
        ' sees only the lines after the header.
        LoadArffAttributes(sr, sAttributes, iAttributes)

        Dim sLine As String
        Dim sCols() As String
        Dim iRows As Integer

        Try
            sLine = sr.ReadLine
            Do While sLine IsNot Nothing
                If sLine <> "" Then
                    iRows += 1
                    sCols = sLine.Split(",")
                    ' A row with the wrong number of columns ends the program, so that columns are
                    ' never shifted in the output.
                    If UBound(sCols) <> iAttributes - 1 Then
                        MsgBox("Error reading data at row " & iRows & " because " & UBound(sCols) + 1 & " cols in data when expecting " & iAttributes, , "ConvertArffToSVMlightWithoutLoadingIntoMemory")
                        End
                    End If
                    sw.Write(Val(sCols(iAttributes - 1)) & " ")
                    For j = 1 To iAttributes - 1
                        ' Values pass through Val into an Integer, so fractional values are
                        ' rounded.
                        iCode = Val(sCols(j - 1))
                        If iCode <> 0 Then
                            sw.Write(j & ":" & iCode & " ")
                        End If
                    Next j
                    sw.WriteLine()
                End If

                sLine = sr.ReadLine
            Loop
        Catch ex As Exception
            MsgBox("Error reading data at row " & iRows & " and attribute/col " & j & vbNewLine & ex.Message, , "LoadArffData")
        End Try


        sr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Pairs each "*_prediction" file with its label file and pools ten files at a time. For each
    ''' group it writes the exact-match count, the within-1 count, the correlation, the MPE and n.
    ''' </summary>
    Public Sub SummariseCrossValidationPairsResultsSVMLight(ByVal sFolderToProcess As String, ByVal sResultsFile As String)

        ' Each group of ten files shares these arrays, so together the ten can hold at most 50000
        ' labels.
        Dim iCorrectLabelsFromTrainFile(50000), iPredictedLabelsFromModelFile(50000) As Integer
        Dim iCorrectFromTrain, iFoldsRead, iPredictedFromModelFromEval As Integer
        Dim fMPE, fCorrel As Double
        Dim iCorrectN, iWithin1N As Integer
        Dim sTrainLabelFile As String
        Dim sResourceList() As String = System.IO.Directory.GetFiles(sFolderToProcess, "*_prediction")
        ' Sorting by name keeps the ten folds of one setting next to each other.
        QuickSortStrings(sResourceList, 0, UBound(sResourceList), 0)
        Dim sw As New System.IO.StreamWriter(sResultsFile)
        sw.WriteLine("File" & vbTab & "Accuracy" & vbTab & "Accuracy%" & vbTab & "AccuracyWithin1" & vbTab & "AccuracyWithin1%" & vbTab & "Correl" & vbTab & "MPE" & vbTab & "n")
        For Each sResource As String In sResourceList

            ' The label file name is the prediction name without "_prediction", with "10foldtrain"
            ' replaced by "10foldeval". For example, "a10foldtrain3_prediction" becomes
            ' "a10foldeval3".
            sTrainLabelFile = sResource.Substring(0, sResource.Length - "_prediction".Length).Replace("10foldtrain", "10foldeval")

            ' The counts are not reset per file, so each fold's labels are appended after those of
            ' the folds before it.
            ReadFirstIntegerInEveryLine(sTrainLabelFile, iCorrectLabelsFromTrainFile, iCorrectFromTrain)
            ReadFirstIntegerInEveryLine(sResource, iPredictedLabelsFromModelFile, iPredictedFromModelFromEval)
            ' The tenth file of a group completes the pooled arrays, and the metrics are computed
            ' only at that point.
            If iFoldsRead = 9 Then
                If iPredictedFromModelFromEval <> iCorrectFromTrain Then
                    If MsgBox("Warning, different number of correct " & iCorrectFromTrain & " and predicted " & iPredictedFromModelFromEval & " values! Continue anyway?", MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then End
                End If


                fCorrel = f_Correlation(iCorrectLabelsFromTrainFile, iPredictedLabelsFromModelFile, iPredictedFromModelFromEval)
                fMPE = f_AbsoluteMeanPercentageError(iCorrectLabelsFromTrainFile, iPredictedLabelsFromModelFile, iPredictedFromModelFromEval)
                iCorrectN = i_Correct(iCorrectLabelsFromTrainFile, iPredictedLabelsFromModelFile, iPredictedFromModelFromEval)
                iWithin1N = i_Within1(iCorrectLabelsFromTrainFile, iPredictedLabelsFromModelFile, iPredictedFromModelFromEval)

                ' The percentages divide by the pooled count for the group.
                sw.WriteLine(sResource & vbTab & iCorrectN & vbTab & Format(iCorrectN / iPredictedFromModelFromEval, "0.000%") & vbTab & iWithin1N & vbTab & Format(iWithin1N / iPredictedFromModelFromEval, "0.000%") & vbTab & Format(fCorrel, "0.0000") & vbTab & Format(fMPE, "0.0000") & vbTab & iPredictedFromModelFromEval)

                iFoldsRead = 0
                iCorrectFromTrain = 0
                iPredictedFromModelFromEval = 0
            Else
                iFoldsRead += 1
            End If

        Next
        sw.Close()
        System.Windows.Forms.Application.DoEvents()
        ' The averaging step reads this file back, so it is started only after the writer has been
        ' closed.
        AverageCrossValidationPairsResultsSVMLight(sResultsFile, s_ChopFileNameExtension(sResultsFile) & "_av.txt")

    End Sub
    ''' <summary>
    ''' Merges consecutive lines of a results file that share the features and alpha parsed from
    ''' their file names. For each run it writes the mean counts and metrics, with the percentages
    ''' computed over the summed n. It then appends the features, the alpha and the number of lines
    ''' merged.
    ''' </summary>
    Public Sub AverageCrossValidationPairsResultsSVMLight(ByVal sResultsFile As String, ByVal sResultsFileAv As String)
        Dim sAverageFileName As String = ""
        Dim sIn As System.IO.StreamReader
        Dim sOut As System.IO.StreamWriter

        sIn = New System.IO.StreamReader(sResultsFile)
        sOut = New System.IO.StreamWriter(sResultsFileAv)
        Dim sLine As String

        sLine = sIn.ReadLine
        sOut.WriteLine(sLine & vbTab & "Features" & vbTab & "Alpha" & vbTab & "Files")
        sLine = sIn.ReadLine
        Dim fields() As String
        Dim fAlpha, fAlphaPrevious, fMPESum, fCorrelSum As Double
        Dim iCorrectSum, iWithin1Sum, iFeatures, iFeaturesPrevious, iCount, iTotal As Integer
        Do While sLine IsNot Nothing
            If sLine <> "" Then
                fields = sLine.Split(vbTab)

                ExtractInfoFromFilename(fields(0), iFeatures, fAlpha)
                ' A change in either key flushes the run that has just ended, and the sums are
                ' then restarted for the new key.
                If (iFeatures <> iFeaturesPrevious OrElse fAlpha <> fAlphaPrevious) AndAlso iCount > 0 Then
                    sOut.WriteLine(sAverageFileName & vbTab & Format(iCorrectSum / iCount, "0.00") & vbTab & Format(iCorrectSum / iTotal, "0.0000%") & vbTab & Format(iWithin1Sum / iCount, "0.00") & vbTab & Format(iWithin1Sum / iTotal, "0.0000%") & vbTab & Format(fCorrelSum / iCount, "0.00000") & vbTab & Format(fMPESum / iCount, "0.0000%") & vbTab & Format(iTotal / iCount, "0.00") & vbTab & iFeaturesPrevious & vbTab & Format(fAlphaPrevious, "0.000") & vbTab & iCount)
                    iCorrectSum = 0
                    iWithin1Sum = 0
                    iCount = 0
                    fCorrelSum = 0
                    fMPESum = 0
                    iTotal = 0
                End If

                ' The output line is labelled with the name of the last file in its run.
                sAverageFileName = fields(0)
                Try
                    fAlphaPrevious = fAlpha
                    iFeaturesPrevious = iFeatures

                    iCorrectSum = iCorrectSum + Val(fields(1))
                    iWithin1Sum = iWithin1Sum + Val(fields(3))
                    fCorrelSum = fCorrelSum + Val(fields(5))
                    fMPESum = fMPESum + Val(fields(6))
                    iTotal = iTotal + Val(fields(7))
                    iCount = iCount + 1
                Catch ex As Exception
                    MsgBox("Error parsing values at line " & vbNewLine & sResultsFile, , "AverageCrossValidationPairsResultsSVMLight")
                    End
                End Try
            End If
            sLine = sIn.ReadLine
        Loop

        ' The final run is never followed by a key change, so it is flushed here.
        If iCount > 0 Then
            sOut.WriteLine(sAverageFileName & vbTab & Format(iCorrectSum / iCount, "0.00") & vbTab & Format(iCorrectSum / iTotal, "0.0000%") & vbTab & Format(iWithin1Sum / iCount, "0.00") & vbTab & Format(iWithin1Sum / iTotal, "0.0000%") & vbTab & Format(fCorrelSum / iCount, "0.00000") & vbTab & Format(fMPESum / iCount, "0.0000%") & vbTab & Format(iTotal / iCount, "0.00") & vbTab & iFeaturesPrevious & vbTab & Format(fAlphaPrevious, "0.000") & vbTab & iCount)
        End If


        sIn.Close()
        sOut.Close()
        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Reads the features from the text after the last "fold" up to the next space, and the alpha
    ''' from the token after that space. For example, "...fold50 0.25 x" gives 50 and 0.25. An alpha
    ''' of 1 or more is reset to 0. If there is no space after "fold", the features are instead read
    ''' between the last "\_" and the next "_". Parse failures leave zeros.
    ''' </summary>
    Public Sub ExtractInfoFromFilename(ByRef sFileName As String, ByRef iFeatures As Integer, ByRef fAlpha As Double)
        iFeatures = 0
        fAlpha = 0
        Dim j As Integer = sFileName.LastIndexOf("fold")
        If j < 1 Then

            Return
        End If
        j = j + "fold".Length

        Dim iEnd As Integer = sFileName.IndexOf(" ", j)
        If iEnd > 1 Then
            Try
                iFeatures = Val(sFileName.Substring(j, iEnd - j))

                Dim i1 As Integer = iEnd + 1

                ' If there is no second space, iEnd2 is -1, so Substring throws and the alpha
                ' stays 0.
                Dim iEnd2 As Integer = sFileName.IndexOf(" ", iEnd + 1)
                fAlpha = Val(sFileName.Substring(i1, iEnd2 - i1))
                If fAlpha >= 1 Then
                    fAlpha = 0
                End If
            Catch ex As Exception
            End Try
        Else ' not found, is this a test file name?
            j = sFileName.LastIndexOf("\_")
            If j < 1 Then
                Return
            End If
            j = j + "\_".Length
            iEnd = sFileName.IndexOf("_", j)

            Try
                iFeatures = Val(sFileName.Substring(j, iEnd - j))
            Catch ex As Exception
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Appends the integer before the first space of each non-empty line to iValue, starting at
    ''' iCount + 1. Lines without a space, or that begin with one, are skipped. The caller must size
    ''' iValue and reset iCount.
    ''' </summary>
    Public Sub ReadFirstIntegerInEveryLine(ByRef sFile As String, ByRef iValue() As Integer, ByRef iCount As Integer)
        Dim i As Integer
        Dim sLine As String
        Dim sr As System.IO.StreamReader
        Try


            sr = New System.IO.StreamReader(sFile)

            sLine = sr.ReadLine
            Do While sLine IsNot Nothing
                If sLine <> "" Then
                    i = sLine.IndexOf(" ")
                    If i > 0 Then
                        iCount += 1
                        iValue(iCount) = Val(sLine.Substring(0, i))
                    End If
                End If

                sLine = sr.ReadLine
            Loop

            sr.Close()
        Catch ex As Exception
            If Not sr Is Nothing Then sr.Close()
            ' Any answer other than Yes ends the program, and Yes continues with whatever values
            ' were read.
            If MsgBox("Could not open/read/close file " & vbNewLine & sFile & vbNewLine & ex.Message & vbNewLine & "Continue?", MsgBoxStyle.YesNoCancel, "ReadFirstIntegerInEveryLine") <> MsgBoxResult.Yes Then End
        End Try
    End Sub

End Module
