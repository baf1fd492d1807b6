Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

    Private Sub mnuAnalyseResults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAnalyseResults.Click
        AnalyseResultsFile("Select the text file containing a confusion matrix from Weka", True)
    End Sub

    Private Sub mnuConvertListToConfusionMatrix_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvertListToConfusionMatrix.Click
        AnalyseResultsFile("Select the text file containing a Correct-tab-Predicted list", False)
    End Sub

    ' The stats go to the chosen file's name plus " stats.txt", appended to any earlier stats there.
    Private Sub AnalyseResultsFile(ByVal sTitle As String, ByVal bReadConfusionMatrix As Boolean)
        Dim sResultsFile As String
        ofdOpenFile.Title = sTitle
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            sResultsFile = ofdOpenFile.FileName
            CalculateAccuracyCorrMPEAcc1FromCorrectTabPredictionFile(sResultsFile, s_ChopFileNameExtension(sResultsFile) & " stats.txt", bReadConfusionMatrix)
            ofdOpenFile.FileName = sResultsFile
            Me.Cursor = Cursors.Default
            Beep()
        End If
    End Sub

    Private Sub mnuSummariseMLAccuracyFromSummaryResults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSummariseMLAccuracyFromSummaryResults.Click
        Dim sResultsFile As String
        ofdOpenFile.Title = "Select the file containing the validation SUMMARY results"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            sResultsFile = ofdOpenFile.FileName
            SummariseMLAccuracy(sResultsFile, s_ChopFileNameExtension(sResultsFile) & " ML accuracy.txt")
            ofdOpenFile.FileName = sResultsFile
            Me.Cursor = Cursors.Default
            Beep()
        End If
    End Sub

    Private Sub mnuSummariseMLAccuracyFromRawResults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSummariseMLAccuracyFromRawResults.Click
        Dim sResultsFile As String
        Dim iClassificationType As Integer
        ofdOpenFile.Title = "Select the file containing the machine learning RESULTS"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            sResultsFile = ofdOpenFile.FileName
            ' Cancelling gives 0, which writes an empty summary.
            iClassificationType = Val(InputBox("Classification type? 1 = pos+neg, 2 = scale", , "2"))
            Me.Cursor = Cursors.WaitCursor
            SummariseMLAccuracyFromRawResults(sResultsFile, iClassificationType, s_ChopFileNameExtension(sResultsFile) & " summary.txt")
            ofdOpenFile.FileName = sResultsFile
            Me.Cursor = Cursors.Default
            Beep()
        End If
    End Sub

    Private Sub mnuSummariseMLAccuracyFromRawResultsAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSummariseMLAccuracyFromRawResultsAll.Click
        Dim sOldTitle As String
        Dim sFolder As String
        Dim iClassificationType As Integer
        ofdOpenFile.Title = "Select any one machine learning RESULTS text file in directory to be processed"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            sFolder = IO.Path.GetDirectoryName(ofdOpenFile.FileName)
            iClassificationType = Val(InputBox("Classification type? 1 = pos+neg, 2 = scale", , "2"))
            Me.Cursor = Cursors.WaitCursor
            sOldTitle = Me.Text
            ' The summary goes beside the folder, not in it, so it is not read as a results file next time.
            SummariseMLAccuracyFromAllRawResultsFilesInFolder(sFolder, iClassificationType, sFolder & " summary.txt", Me)
            Me.Cursor = Cursors.Default
            Me.Text = sOldTitle
            Beep()
        End If
    End Sub

    Private Sub mnuAverageSummariseMLAccuracyFromRawResultsAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAverageSummariseMLAccuracyFromRawResultsAll.Click
        Dim sSummaryFile As String
        ofdOpenFile.Title = "Select the summary file of machine learning RESULTS to average"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            sSummaryFile = ofdOpenFile.FileName
            AverageSummariseMLAccuracyFromRawResultsAll(sSummaryFile, s_ChopFileNameExtension(sSummaryFile) & " average.txt")
            ofdOpenFile.FileName = sSummaryFile
            Me.Cursor = Cursors.Default
            Beep()
        End If
    End Sub

    Private Sub mnuCalculate95ConfIntervalByMethod_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCalculate95ConfIntervalByMethod.Click
        Dim sSummaryFile As String
        ofdOpenFile.Title = "Select the summary file of machine learning RESULTS"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            sSummaryFile = ofdOpenFile.FileName
            ConfidenceInterval95ByMethod(sSummaryFile, s_ChopFileNameExtension(sSummaryFile) & " 95CI.txt")
            ofdOpenFile.FileName = sSummaryFile
            Me.Cursor = Cursors.Default
            Beep()
        End If
    End Sub

    Private Sub mnuCalculate95CIForColsInFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCalculate95CIForColsInFile.Click
        Dim sDataFile As String
        ofdOpenFile.Title = "Select the tab-delimited file with a header line and columns of numbers"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            sDataFile = ofdOpenFile.FileName
            ConfidenceInterval95ForColsInFile(sDataFile, s_ChopFileNameExtension(sDataFile) & " 95CI.txt")
            ofdOpenFile.FileName = sDataFile
            Me.Cursor = Cursors.Default
            Beep()
        End If
    End Sub

    Private Sub mnuKrippendorffAlpha_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuKrippendorffAlpha.Click
        ofdOpenFile.Title = "Select the file of codes, one column per coder, one row per text"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            MsgBox("Krippendorff's alpha (interval): " & Format(f_KrippendorffAlphaInterval(ofdOpenFile.FileName), "0.0000"), , ofdOpenFile.FileName)
        End If
    End Sub

    ' Reads columns iProbCol and iCatCol (from 1) of tab-delimited lines into fProbs(1..n) and iCats(1..n), skipping lines
    ' whose iProbCol is not a number, such as a header. Returns n.
    Private Function i_ReadProbabilityCategoryList(ByVal sFile As String, ByVal iProbCol As Integer, ByVal iCatCol As Integer, ByRef fProbs() As Single, ByRef iCats() As Integer) As Integer
        Dim sLines() As String = IO.File.ReadAllLines(sFile)
        Dim sFields() As String
        Dim iCount As Integer
        ReDim fProbs(sLines.Length + 1), iCats(sLines.Length + 1)
        For Each sLine As String In sLines
            sFields = sLine.Split(vbTab)
            If UBound(sFields) >= Math.Max(iProbCol, iCatCol) - 1 AndAlso IsNumeric(sFields(iProbCol - 1)) Then
                iCount += 1
                fProbs(iCount) = Val(sFields(iProbCol - 1))
                iCats(iCount) = Val(sFields(iCatCol - 1))
            End If
        Next
        Return iCount
    End Function

    Private Sub mnuFindIntegerListMidpoint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFindIntegerListMidpoint.Click
        Dim fUnused() As Single = Nothing, iList() As Integer = Nothing
        Dim iCount, iCut, iMid As Integer
        ofdOpenFile.Title = "Select the file with one integer per line"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            iCount = i_ReadProbabilityCategoryList(ofdOpenFile.FileName, 1, 1, fUnused, iList)
            iCut = Val(InputBox("Cut value (values <= it come first)?", , "0"))
            iMid = i_FindMidPointOfList(iCut, iList, 1, iCount)
            MsgBox("The best midpoint is after entry " & iMid & " of " & iCount, , ofdOpenFile.FileName)
        End If
    End Sub

    Private Sub mnuFindNumberCategoryListMidpoint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFindNumberCategoryListMidpoint.Click
        Dim fProbs() As Single = Nothing, iCats() As Integer = Nothing
        Dim iCount, iCut As Integer
        ofdOpenFile.Title = "Select the file of number-tab-category lines"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            iCount = i_ReadProbabilityCategoryList(ofdOpenFile.FileName, 1, 2, fProbs, iCats)
            iCut = Val(InputBox("Cut category (categories <= it come first)?", , "0"))
            MsgBox("Midpoint number: " & f_FindMidProbabilityOfCategoryProbabilityList(iCut, fProbs, iCats, 1, iCount), , ofdOpenFile.FileName)
        End If
    End Sub

    Private Sub mnuFindOptimalProbsForCategoryList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFindOptimalProbsForCategoryList.Click
        FindMidProbabilitiesForCategoryProbabilityFile(False)
    End Sub

    Private Sub mnuFindOptimalProbsForCategoryListPickCols_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFindOptimalProbsForCategoryListPickCols.Click
        FindMidProbabilitiesForCategoryProbabilityFile(True)
    End Sub

    ' Writes the cut of each category to the file's name plus " categories.txt" and the classifications to " predictions.txt".
    Private Sub FindMidProbabilitiesForCategoryProbabilityFile(ByVal bPickCols As Boolean)
        Dim fProbs() As Single = Nothing, iCats() As Integer = Nothing
        Dim iProbCol As Integer = 1, iCatCol As Integer = 2
        Dim iCount, iCorrect As Integer
        Dim sFile As String
        ofdOpenFile.Title = "Select the file of probability-tab-category lines"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            sFile = ofdOpenFile.FileName
            If bPickCols Then
                iProbCol = Val(InputBox("Which column contains the probabilities?", , "1"))
                iCatCol = Val(InputBox("Which column contains the categories?", , "2"))
                If iProbCol < 1 Or iCatCol < 1 Then Exit Sub
            End If
            iCount = i_ReadProbabilityCategoryList(sFile, iProbCol, iCatCol, fProbs, iCats)
            iCorrect = i_FindMidProbabilitiesForCategoryProbabilityList(fProbs, iCats, 1, iCount, s_ChopFileNameExtension(sFile) & " categories.txt", s_ChopFileNameExtension(sFile) & " predictions.txt")
            MsgBox(iCorrect & " of " & iCount & " correct classifications", , sFile)
        End If
    End Sub

    Private Sub mnuFindOptimalProbsForCategoryListMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFindOptimalProbsForCategoryListMain.Click
        Dim fProbs() As Single = Nothing, iCats() As Integer = Nothing
        Dim iCount, iMin, iMax, i As Integer
        Dim sBoundaries As String = ""
        ofdOpenFile.Title = "Select the file of probability-tab-category lines"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            iCount = i_ReadProbabilityCategoryList(ofdOpenFile.FileName, 1, 2, fProbs, iCats)
            If iCount = 0 Then Exit Sub
            modBriberixSort.QuickSortNumbersWithNumbers(fProbs, iCats, 1, iCount)
            iMin = iCats(1)
            iMax = iCats(1)
            For i = 2 To iCount
                iMin = Math.Min(iMin, iCats(i))
                iMax = Math.Max(iMax, iCats(i))
            Next
            ' Classes are numbered 1 up from the lowest category; the entry after the last holds the 1.1 end marker.
            Dim fProbAscending(iCount + 1) As Double, iClass(iCount) As Integer, iBoundaries(iMax - iMin + 1) As Integer
            For i = 1 To iCount
                fProbAscending(i) = fProbs(i)
                iClass(i) = iCats(i) - iMin + 1
            Next
            FindOptimalClassBoundaries(fProbAscending, iClass, iCount, iBoundaries, iMax - iMin)
            For i = 1 To iMax - iMin
                sBoundaries &= "Category " & (iMin + i) & " from probability " & Format(fProbAscending(iBoundaries(i)), "0.0000") & vbCrLf
            Next
            MsgBox(sBoundaries, , ofdOpenFile.FileName)
        End If
    End Sub

End Class
