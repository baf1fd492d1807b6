''' <summary>
''' Tests for the accuracy, summary, confidence-interval, agreement, ranking and class-cut routines.
''' Each test builds a small tab-separated input with TempFile in a fresh temporary folder, calls
''' the routine with output paths derived from that input, and then checks lines or substrings of
''' what was written. sSummary and sRawResults are shared inputs reused, sometimes edited with
''' Replace, by several tests. Calls that can open message boxes run inside WithDialogsClosed, and
''' the folder routine is given a new form.
''' </summary>
Public Class ResultsTests

    ' A scale raw-results summary: five measures, then Algorithm, Features, InputFilename, Data.
    Const sSummary As String = "Correlation" & vbTab & "MAD" & vbTab & "Exact" & vbTab & "Within1" & vbTab & "AbsMPE" & vbTab & "Algorithm" & vbTab & "Features" & vbTab & "InputFilename" & vbTab & "Data" & vbLf &
        "0.8000" & vbTab & "0.2000" & vbTab & "0.7000" & vbTab & "1.0000" & vbTab & "0.3000" & vbTab & "SMO" & vbTab & "250" & vbTab & "r.txt" & vbTab & "d.arff" & vbLf &
        "0.6000" & vbTab & "0.4000" & vbTab & "0.5000" & vbTab & "0.9000" & vbTab & "0.1000" & vbTab & "SMO" & vbTab & "250" & vbTab & "r.txt" & vbTab & "d.arff" & vbLf &
        "0.5000" & vbTab & "0.5000" & vbTab & "0.5000" & vbTab & "0.8000" & vbTab & "0.2000" & vbTab & "J48" & vbTab & "250" & vbTab & "r.txt" & vbTab & "d.arff" & vbLf

    ' Weka-style raw results: the .arff line, the scheme, then the confusion matrix.
    Const sRawResults As String = "data_250_3.arff" & vbLf & "Scheme: SMO" & vbLf & "=== Confusion Matrix ===" & vbLf & " a b <-- classified as" & vbLf & " 3 1 | a = 1" & vbLf & " 0 4 | b = 2" & vbLf

    <Fact>
    Sub CalculateAccuracy_FromWekaConfusionMatrix()
        ' Twelve of the 15 counts lie on the diagonal (5 + 4 + 3). Every off-diagonal count sits
        ' next to the diagonal, so all 15 are within one class.
        Dim sFile As String = TempFile("=== Confusion Matrix ===" & vbLf & vbLf & "  a  b  c   <-- classified as" & vbLf & "  5  1  0 |  a = 1" & vbLf & "  1  4  1 |  b = 2" & vbLf & "  0  0  3 |  c = 3" & vbLf)
        ' True makes the routine read the input as a Weka confusion matrix, and the report goes
        ' beside the input with " stats.txt" added to its name.
        CalculateAccuracyCorrMPEAcc1FromCorrectTabPredictionFile(sFile, sFile & " stats.txt", True)
        Dim sReport As String = File.ReadAllText(sFile & " stats.txt")
        Assert.Contains("Accuracy: 12 as percentage of 15", sReport)
        Assert.Contains("Accuracy within 1 class: 15 as percentage of 15", sReport)
        ' Class 2 has 4 correct out of 5 predicted (0.8000) and out of 6 actual (0.6667). 0.7273
        ' is the harmonic mean of those two values.
        Assert.Contains("2" & vbTab & "0.8000" & vbTab & "0.6667" & vbTab & "0.7273", sReport)
    End Sub

    <Fact>
    Sub SummariseMLAccuracy_AveragesCopiesOfEachNameAndFeatureCount()
        ' Rows are grouped by name and count. The two 100 rows (80% and 84%) average 82, and the
        ' group keeps f1.arff, the first file seen. The 200 row stays at 90.
        Dim sFile As String = TempFile("ds" & vbTab & "x" & vbTab & "100" & vbTab & "80%" & vbTab & "y" & vbTab & "f1.arff" & vbLf &
                                       "ds" & vbTab & "x" & vbTab & "200" & vbTab & "90%" & vbTab & "y" & vbTab & "f3.arff" & vbLf &
                                       "ds" & vbTab & "x" & vbTab & "100" & vbTab & "84%" & vbTab & "y" & vbTab & "f2.arff" & vbLf)
        SummariseMLAccuracy(sFile, sFile & ".out")
        ' Best mean first.
        Assert.Equal(New String() {"ds" & vbTab & "200" & vbTab & "90.0000" & vbTab & "f3.arff", "ds" & vbTab & "100" & vbTab & "82.0000" & vbTab & "f1.arff"}, File.ReadAllLines(sFile & ".out"))
    End Sub

    <Fact>
    Sub SummariseMLAccuracyFromRawResults_OneRowPerMatrix()
        ' The second copy changes the scheme to J48 and the first matrix row to 4 0, so its matrix
        ' is perfect.
        Dim sFile As String = TempFile(sRawResults & vbLf & sRawResults.Replace("SMO", "J48").Replace(" 3 1 |", " 4 0 |"))
        SummariseMLAccuracyFromRawResults(sFile, 2, sFile & ".out")
        Dim sLines() As String = File.ReadAllLines(sFile & ".out")
        ' One header line, then one row per confusion matrix.
        Assert.Equal(3, sLines.Length)
        ' The SMO matrix covers 8 cases with one 1 predicted as 2. Exact is 7/8 and MAD is 1/8.
        ' Correlating actual 1,1,1,1,2,2,2,2 with predicted 1,1,1,2,2,2,2,2 gives 1.5 / sqrt(2 ×
        ' 1.875) = 0.7746. The 250 matches the number in data_250_3.arff.
        Assert.StartsWith("0.7746" & vbTab & "0.1250" & vbTab & "0.8750" & vbTab & "1.0000" & vbTab & "0.1250" & vbTab & "SMO" & vbTab & "250", sLines(1))
        Assert.StartsWith("1.0000" & vbTab & "0.0000" & vbTab & "1.0000" & vbTab & "1.0000" & vbTab & "0.0000" & vbTab & "J48", sLines(2))
    End Sub

    <Fact>
    Sub SummariseMLAccuracyFromAllRawResultsFilesInFolder_RowsFromEachFile()
        ' Both raw files sit in the same new folder, and the summary is written into it too.
        Dim sFile As String = TempFile(sRawResults, "a.txt")
        File.WriteAllText(Path.Combine(Path.GetDirectoryName(sFile), "b.txt"), sRawResults.Replace("SMO", "J48"))
        Using frm As frmSentiStrengthMain = NewForm()
            SummariseMLAccuracyFromAllRawResultsFilesInFolder(Path.GetDirectoryName(sFile), 2, sFile & ".summary", frm)
        End Using
        Dim sLines() As String = File.ReadAllLines(sFile & ".summary")
        Assert.Equal(3, sLines.Length)
        ' The order of the two rows is not fixed, so each algorithm is looked for in the two rows
        ' joined.
        Assert.Contains(vbTab & "SMO" & vbTab, sLines(1) & sLines(2))
        Assert.Contains(vbTab & "J48" & vbTab, sLines(1) & sLines(2))
    End Sub

    <Fact>
    Sub AverageSummariseMLAccuracyFromRawResultsAll_AveragesRowsSharingDescriptors()
        ' The first two rows share all four descriptors, so they form one group. The J48 row forms
        ' a group on its own.
        Dim sFile As String = TempFile(sSummary)
        AverageSummariseMLAccuracyFromRawResultsAll(sFile, sFile & ".out")
        Dim sLines() As String = File.ReadAllLines(sFile & ".out")
        Assert.Equal(3, sLines.Length)
        ' All five measures are averaged, the percentage error (0.3 and 0.1) too.
        Assert.Equal("2" & vbTab & "0.7000" & vbTab & "0.3000" & vbTab & "0.6000" & vbTab & "0.9500" & vbTab & "0.2000" & vbTab & "SMO" & vbTab & "250" & vbTab & "r.txt" & vbTab & "d.arff", sLines(1))
        Assert.StartsWith("1" & vbTab & "0.5000", sLines(2))
    End Sub

    <Fact>
    Sub ConfidenceInterval95ByMethod_MeanAndBoundsPerMeasureOfEachGroup()
        Dim sFile As String = TempFile(sSummary)
        ConfidenceInterval95ByMethod(sFile, sFile & ".out")
        Dim sLines() As String = File.ReadAllLines(sFile & ".out")
        Assert.Equal(3, sLines.Length)
        ' 0.8 and 0.6: SD 0.1414, SE 0.1, times 12.706 for 1 degree of freedom.
        Assert.StartsWith("2" & vbTab & "0.7000" & vbTab & "-0.5706" & vbTab & "1.9706" & vbTab & "0.3000" & vbTab & "-0.9706" & vbTab & "1.5706", sLines(1))
        Assert.EndsWith(vbTab & "SMO" & vbTab & "250" & vbTab & "r.txt" & vbTab & "d.arff", sLines(1))
        ' A group of one row has no spread, so both bounds are written as zero.
        Assert.StartsWith("1" & vbTab & "0.5000" & vbTab & "0.0000" & vbTab & "0.0000", sLines(2))
    End Sub

    <Fact>
    Sub ConfidenceInterval95ForColsInFile_OneToFive()
        ' The first line holds the column names. Column b has a value only in its first data row;
        ' the empty cells below are not counted, so its N is 1.
        Dim sFile As String = TempFile("a" & vbTab & "b" & vbLf & "1" & vbTab & "10" & vbLf & "2" & vbTab & vbLf & "3" & vbTab & vbLf & "4" & vbTab & vbLf & "5" & vbTab & vbLf)
        ConfidenceInterval95ForColsInFile(sFile, sFile & ".out")
        ' SD of 1..5 is sqrt(2.5), SE 0.7071, times 2.571 for 4 degrees of freedom is 1.8180.
        Assert.Equal(New String() {"Column" & vbTab & "N" & vbTab & "Mean" & vbTab & "Lower95CI" & vbTab & "Upper95CI",
                                   "a" & vbTab & "5" & vbTab & "3.0000" & vbTab & "1.1820" & vbTab & "4.8180",
                                   "b" & vbTab & "1" & vbTab & "10.0000" & vbTab & "0.0000" & vbTab & "0.0000"}, File.ReadAllLines(sFile & ".out"))
    End Sub

    <Fact>
    Sub KrippendorffAlphaInterval_SmallTableWithMissingCodes()
        ' Texts (1,1), (2,3,3), (3,3,3); the text with one code is not pairable. Within: 4 ordered
        ' pairs at distance 1 over (3 - 1) = 2, so Do = 2/8. All 8 codes: ordered pairs sum 94, so
        ' De = 94/56 and alpha = 1 - 14/94.
        Dim sFile As String = TempFile("A" & vbTab & "B" & vbTab & "C" & vbLf & "1" & vbTab & "1" & vbTab & vbLf & "2" & vbTab & "3" & vbTab & "3" & vbLf & "3" & vbTab & "3" & vbTab & "3" & vbLf & vbTab & "2" & vbTab & vbLf)
        ' Do / De = (2/8) / (94/56) = 14/94, so alpha is 80/94. The check uses 10 decimal places.
        Assert.Equal(80 / 94, f_KrippendorffAlphaInterval(sFile), 10)
    End Sub

    <Fact>
    Sub PearsonCorrelationOverFourArrays_UsesEachArraysOwnFlags()
        ' Row 1 is x and row 2 is 2x + 1, except in the unflagged columns 3, 6 and 8 (counted over
        ' all four arrays), where row 2 is 0. Only flagged columns count, so r is 1.
        Dim a1(,) As Integer = {{0, 0, 0}, {0, 1, 2}, {0, 3, 5}}
        Dim a2(,) As Integer = {{0, 0, 0}, {0, 3, 4}, {0, 0, 9}}
        Dim a3(,) As Integer = {{0, 0, 0}, {0, 5, 6}, {0, 11, 0}}
        Dim a4(,) As Integer = {{0, 0, 0}, {0, 7, 8}, {0, 15, 0}}
        ' Index 0 is unused. Indexes 3, 6 and 8 are False, and they are the columns where row 2 is
        ' 0.
        Dim bUse() As Boolean = {False, True, True, False, True, True, False, True, False}
        Assert.Equal(1.0, f_PearsonCorrelationBetweenArrayRows_Multi(a1, a2, a3, a4, 1, 2, 1, 2, 1, 2, 1, 2, 1, 2, bUse), 10)
    End Sub

    <Fact>
    Sub AssignRanksToListOfNumbers_TiedLowestValuesShareTheirMeanRank()
        Dim fRanks() As Single = Nothing
        ' Positions 1 to 4 hold 9, 2, 5, 2. The highest value gets rank 1 and 5 gets rank 2. The
        ' two 2s share (3 + 4) / 2 = 3.5, and slot 0 stays 0. fRanks starts as Nothing, and the
        ' routine supplies the array.
        AssignRanksToListOfNumbers({0, 9, 2, 5, 2}, fRanks, 1, 4)
        Assert.Equal(New Single() {0, 1, 3.5, 2, 3.5}, fRanks)
    End Sub

    <Fact>
    Sub FindMidPointOfList_FirstBestCut()
        Dim iList() As Integer = {0, 1, 1, 2, 1, 2, 2}
        ' Positions 1 to 6 hold 1,1,2,1,2,2. With 1s counted right before the cut and other values
        ' after it, cuts after position 2 and after position 4 both give 5 of 6. The first of
        ' these, 2, is returned.
        Assert.Equal(2, i_FindMidPointOfList(1, iList, 1, 6))
    End Sub

    <Fact>
    Sub FindMidProbabilityOfCategoryProbabilityList_BetweenTheTwoGroups()
        Dim fProbs() As Single = {0, 0.9, 0.1, 0.2, 0.8}
        Dim iCats() As Integer = {0, 2, 1, 1, 2}
        ' Category 1 tops out at 0.2 and category 2 starts at 0.8, and 0.5 lies midway between
        ' them.
        Assert.Equal(0.5, f_FindMidProbabilityOfCategoryProbabilityList(1, fProbs, iCats, 1, 4), 4)
    End Sub

    <Fact>
    Sub FindMidProbabilitiesForCategoryProbabilityList_CutsAndClassifies()
        ' The empty file only provides a fresh folder for the .cat and .pred outputs.
        Dim sFile As String = TempFile("")
        Dim fProbs() As Single = {0, 0.6, 0.1, 0.9, 0.3, 0.2, 0.7}
        Dim iCats() As Integer = {0, 2, 1, 3, 1, 2, 3}
        ' Sorted by probability, the categories run 1,2,1,2,3,3. With cuts at 1, 2 and 6, the
        ' values 0.1, 0.2, 0.7 and 0.9 fall in their own category's range, which matches the 4
        ' returned. Each MinProb is the sorted probability at its cut.
        Assert.Equal(4, i_FindMidProbabilitiesForCategoryProbabilityList(fProbs, iCats, 1, 6, sFile & ".cat", sFile & ".pred"))
        Assert.Equal(New String() {"Category" & vbTab & "Cut" & vbTab & "MinProb [add a bit]", "1" & vbTab & "1" & vbTab & "0.1", "2" & vbTab & "2" & vbTab & "0.2", "3" & vbTab & "6" & vbTab & "0.9"}, File.ReadAllLines(sFile & ".cat"))
    End Sub

    <Fact>
    Sub FindOptimalClassBoundaries_MovesBoundariesToBestAccuracy()
        Dim fProbs() As Double = {0, 0.1, 0.2, 0.3, 0.6, 0.7, 0.9, 0}
        Dim iClass() As Integer = {0, 1, 1, 2, 2, 3, 3}
        ' All four boundaries start at zero.
        Dim iBoundaries(3) As Integer
        WithDialogsClosed(Sub() FindOptimalClassBoundaries(fProbs, iClass, 6, iBoundaries, 2))
        ' Boundaries 1, 3, 5 and 7 put items 1–2, 3–4 and 5–6 into classes 1, 2 and 3. Every item
        ' is then classified correctly.
        Assert.Equal(New Integer() {1, 3, 5, 7}, iBoundaries)
    End Sub

    <Fact>
    Sub CalculateAccuracy_FromCorrectTabPredictionList()
        Dim sFile As String = TempFile("Correct" & vbTab & "Predicted" & vbLf & "1" & vbTab & "1" & vbLf & "2" & vbTab & "2" & vbLf & "3" & vbTab & "2" & vbLf & "3" & vbTab & "3" & vbLf)
        Dim sOut As String = sFile & " stats.txt"
        ' False reads the input as a header line followed by correct–predicted pairs.
        CalculateAccuracyCorrMPEAcc1FromCorrectTabPredictionFile(sFile, sOut, False)
        Dim sReport As String = File.ReadAllText(sOut)
        Assert.Contains("Accuracy: 3 as percentage of 4", sReport)
        ' The only miss is 3 predicted as 2, which is one class away.
        Assert.Contains("Accuracy within 1 class: 4 as percentage of 4", sReport)
    End Sub

End Class
