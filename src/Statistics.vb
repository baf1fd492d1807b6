Module Statistics

    'Calculate the mean of the data from (and including) array index 1 to iDataCount
    Public Function f_Mean(ByRef fData() As Double, ByRef iDataCount As Integer) As Double
        Dim x As Integer
        Dim fTot As Double

        ' Data starts at index 1, so fData(0) is never read. A count below 1 returns 0 instead of
        ' dividing by zero.
        If iDataCount >= 1 Then
            For x = 1 To iDataCount
                fTot += fData(x)
            Next
            f_Mean = fTot / iDataCount
        Else
            f_Mean = 0
        End If

    End Function

    Public Function f_STDEV(ByRef fData() As Double, ByRef iDataCount As Integer) As Double
        Dim fTot As Double
        Dim x As Integer
        Dim fMean As Double

        ' The n - 1 divisor needs at least two values, so fewer than two returns 0.
        If iDataCount >= 2 Then
            fMean = f_Mean(fData, iDataCount)
            For x = 1 To iDataCount
                fTot += (fData(x) - fMean) ^ 2
            Next
            ' This is the sample deviation with an n - 1 divisor. For example, the values 2 and 4
            ' give a mean of 3, squared deviations summing to 2, and a result of sqrt(2 / 1),
            ' about 1.414.
            f_STDEV = Math.Sqrt(fTot / (iDataCount - 1))
        Else
            f_STDEV = 0
        End If

    End Function

    'Student T 95% confidence interval, outputs the sample mean and the left and right confidence interval bounds
    Public Sub ConfidenceInterval95(ByRef fData() As Double, ByRef iDataCount As Integer, ByRef fLeftCI As Double, ByRef fMean As Double, ByRef fRightCI As Double)
        Dim fSE As Double
        Dim fSTDEV As Double

        If iDataCount >= 2 Then
            fMean = f_Mean(fData, iDataCount)
            fSTDEV = f_STDEV(fData, iDataCount)
            ' The standard error is the sample deviation over sqrt(n), and it is then scaled to
            ' the interval half-width. For example, with n = 5 and a deviation of 2, SE is about
            ' 0.894, and with 4 degrees of freedom it becomes about 0.894 * 2.571 = 2.30, so the
            ' bounds are the mean minus and plus 2.30.
            fSE = fSTDEV / Math.Sqrt(iDataCount)

            'Student T 95% Two-tailed criticals
            Select Case iDataCount - 1
                ' The degrees of freedom are iDataCount - 1, and each band of them shares one
                ' two-tailed critical value. From 99 degrees of freedom upwards, 1.984 is used.
                Case 0, 1, 2, 3
                    fSE = fSE * 12.706
                Case 4, 5, 6
                    fSE = fSE * 2.571
                Case 7, 8
                    fSE = fSE * 2.306
                Case 9, 10, 11, 12, 13
                    fSE = fSE * 2.228
                Case 14, 15, 16, 17, 18
                    fSE = fSE * 2.131
                Case 19, 20, 21, 22, 23, 24, 25, 26, 27, 28
                    fSE = fSE * 2.086
                Case 29, 30, 31, 32, 33, 34, 35, 36, 37, 38
                    fSE = fSE * 2.042
                Case 39, 40, 41, 42, 43, 44, 45, 46, 47, 48
                    fSE = fSE * 2.021
                Case 49, 50, 51, 52, 53, 54, 55, 56, 57, 58, 59, 60, 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 71, 72, 73
                    fSE = fSE * 2.009
                Case 74, 75, 76, 77, 78, 79, 80, 81, 82, 83, 84, 85, 86, 87, 88, 89, 90, 91, 92, 93, 94, 95, 96, 97, 98
                    fSE = fSE * 1.992
                Case Else
                    fSE = fSE * 1.984

            End Select

            fLeftCI = fMean - fSE
            fRightCI = fMean + fSE
        Else
            ' With fewer than two values, both bounds are 0 and fMean is not assigned, so it keeps
            ' whatever the caller passed in.
            fLeftCI = 0
            fRightCI = 0
        End If

    End Sub

    'Calculates the Pearson Correlation between two integer data columns in a 2D integer array between the rows iFirstRow to iLastRow
    Public Function f_PearsonCorrelationBetweenArrayCols(ByRef iArr(,) As Integer, ByVal iCol1 As Integer, ByVal iCol2 As Integer, ByVal iFirstRow As Integer, ByVal iLastRow As Integer) As Double
        Dim fMeanCol1 As Double
        Dim fMeanCol2 As Double

        Dim fVarCol1 As Double
        Dim fVarCol2 As Double
        Dim fCovarCol1Col2 As Double

        Dim iIndex As Integer

        ' The means must be known before the deviation sums in the loop can be formed.
        fMeanCol1 = f_SampleMeanOfArrayCol(iArr, iCol1, iFirstRow, iLastRow)
        fMeanCol2 = f_SampleMeanOfArrayCol(iArr, iCol2, iFirstRow, iLastRow)

        For iIndex = iFirstRow To iLastRow
            fCovarCol1Col2 += (iArr(iIndex, iCol1) - fMeanCol1) * (iArr(iIndex, iCol2) - fMeanCol2)
            fVarCol1 += (iArr(iIndex, iCol1) - fMeanCol1) ^ 2
            fVarCol2 += (iArr(iIndex, iCol2) - fMeanCol2) ^ 2
        Next

        ' A column with no spread has an undefined correlation, so 0 is returned instead of
        ' dividing by zero.
        If (fVarCol1 = 0) Or (fVarCol2 = 0) Then
            f_PearsonCorrelationBetweenArrayCols = 0
        Else
            ' The n - 1 factors of covariance and variance cancel out, so the raw sums give r
            ' directly. The result lies in -1 to 1.
            f_PearsonCorrelationBetweenArrayCols = (fCovarCol1Col2 / Math.Sqrt(fVarCol1)) / Math.Sqrt(fVarCol2)
        End If

    End Function

    'Calculates Pearson Correlation row x1 in array 1 with row x2 in array 2, 
    'where for each column in the array, bUseDataCol indicates whether to use that column (used with sets of annotations that have missing values, 
    'so correlations across cols are only calculated for values in matching row-cols in all annotations)
    Public Function f_PearsonCorrelationBetweenArrayRowsInTwoArraysWithCorrespondingColumns(ByRef iArr1(,) As Integer, ByRef iArr2(,) As Integer, ByVal iRow1 As Integer, ByVal iRow2 As Integer, ByVal iFirstCol As Integer, ByVal iLastCol As Integer, ByRef bUseDataCol() As Boolean) As Double
        Dim fMeanRow1 As Double
        Dim fMeanRow2 As Double

        Dim fVarRow1 As Double
        Dim fVarRow2 As Double
        Dim fCovarRow1Row2 As Double

        Dim iCol As Integer

        fMeanRow1 = f_SampleMeanOfArrayRow(iArr1, iRow1, iFirstCol, iLastCol, bUseDataCol)
        fMeanRow2 = f_SampleMeanOfArrayRow(iArr2, iRow2, iFirstCol, iLastCol, bUseDataCol)

        ' The single mask is applied to both rows, so a column counts only where it is usable in
        ' both annotation sets.
        For iCol = iFirstCol To iLastCol
            If bUseDataCol(iCol) Then
                fCovarRow1Row2 += (iArr1(iRow1, iCol) - fMeanRow1) * (iArr2(iRow2, iCol) - fMeanRow2)
                fVarRow1 += (iArr1(iRow1, iCol) - fMeanRow1) ^ 2
                fVarRow2 += (iArr2(iRow2, iCol) - fMeanRow2) ^ 2
            End If
        Next

        ' If no column is flagged, the sums stay 0 and this returns 0 even though the means are
        ' NaN.
        If (fVarRow1 = 0) Or (fVarRow2 = 0) Then
            f_PearsonCorrelationBetweenArrayRowsInTwoArraysWithCorrespondingColumns = 0
        Else
            f_PearsonCorrelationBetweenArrayRowsInTwoArraysWithCorrespondingColumns = (fCovarRow1Row2 / Math.Sqrt(fVarRow1)) / Math.Sqrt(fVarRow2)
        End If

    End Function

    'Calculates Pearson Correlation between two rows whose columns are spread over up to 4 arrays (iArr1 to iArr4)
    'The columns of each array follow on from those of the previous array in bUseDataCol
    'Calculates the mean and correlation across the columns of all the arrays used
    Public Function f_PearsonCorrelationBetweenArrayRows_Multi(ByRef iArr1(,) As Integer, ByRef iArr2(,) As Integer, ByRef iArr3(,) As Integer, ByRef iArr4(,) As Integer, ByVal iRow1 As Integer, ByVal iRow2 As Integer, _
                                                ByVal iFirstCol1 As Integer, ByVal iLastCol1 As Integer, ByVal iFirstCol2 As Integer, ByVal iLastCol2 As Integer, ByVal iFirstCol3 As Integer, ByVal iLastCol3 As Integer, ByVal iFirstCol4 As Integer, ByVal iLastCol4 As Integer, ByRef bUseDataCol() As Boolean) As Double
        Dim fMeanRow1 As Double
        Dim fMeanRow2 As Double

        Dim fVarRow1 As Double
        Dim fVarRow2 As Double
        Dim fCovarRow1Row2 As Double

        Dim iCol As Integer

        fMeanRow1 = f_SampleMeanOfArrayRow(iArr1, iRow1, iFirstCol1, iLastCol1, bUseDataCol)
        fMeanRow2 = f_SampleMeanOfArrayRow(iArr1, iRow2, iFirstCol1, iLastCol1, bUseDataCol)

        ' The branches test array 4, then 3, then 2, so a used later array always pulls every
        ' earlier array into the combined mean. Array 1 is always read. Both rows come from the
        ' same arrays, so iRow1 and iRow2 must exist in each array that is used.
        If iLastCol4 >= iFirstCol4 Then
            ' Each part mean is weighted by that array's iLastCol and the sum is divided by the
            ' total of the iLastCol values. For example, a row mean of 2 with iLastCol1 = 3 and a
            ' mean of 4 with iLastCol2 = 1 gives (2*3 + 4*1) / 4 = 2.5.
            fMeanRow1 = (fMeanRow1 * iLastCol1 + f_SampleMeanOfArrayRow_Offset(iArr2, iRow1, iFirstCol2, iLastCol2, bUseDataCol, iLastCol1) * iLastCol2 + f_SampleMeanOfArrayRow_Offset(iArr3, iRow1, iFirstCol3, iLastCol3, bUseDataCol, iLastCol1 + iLastCol2) * iLastCol3 + f_SampleMeanOfArrayRow_Offset(iArr4, iRow1, iFirstCol4, iLastCol4, bUseDataCol, iLastCol1 + iLastCol2 + iLastCol3) * iLastCol4) / (iLastCol1 + iLastCol2 + iLastCol3 + iLastCol4)
            fMeanRow2 = (fMeanRow2 * iLastCol1 + f_SampleMeanOfArrayRow_Offset(iArr2, iRow2, iFirstCol2, iLastCol2, bUseDataCol, iLastCol1) * iLastCol2 + f_SampleMeanOfArrayRow_Offset(iArr3, iRow2, iFirstCol3, iLastCol3, bUseDataCol, iLastCol1 + iLastCol2) * iLastCol3 + f_SampleMeanOfArrayRow_Offset(iArr4, iRow2, iFirstCol4, iLastCol4, bUseDataCol, iLastCol1 + iLastCol2 + iLastCol3) * iLastCol4) / (iLastCol1 + iLastCol2 + iLastCol3 + iLastCol4)
        ElseIf iLastCol3 >= iFirstCol3 Then
            fMeanRow1 = (fMeanRow1 * iLastCol1 + f_SampleMeanOfArrayRow_Offset(iArr2, iRow1, iFirstCol2, iLastCol2, bUseDataCol, iLastCol1) * iLastCol2 + f_SampleMeanOfArrayRow_Offset(iArr3, iRow1, iFirstCol3, iLastCol3, bUseDataCol, iLastCol1 + iLastCol2) * iLastCol3) / (iLastCol1 + iLastCol2 + iLastCol3)
            fMeanRow2 = (fMeanRow2 * iLastCol1 + f_SampleMeanOfArrayRow_Offset(iArr2, iRow2, iFirstCol2, iLastCol2, bUseDataCol, iLastCol1) * iLastCol2 + f_SampleMeanOfArrayRow_Offset(iArr3, iRow2, iFirstCol3, iLastCol3, bUseDataCol, iLastCol1 + iLastCol2) * iLastCol3) / (iLastCol1 + iLastCol2 + iLastCol3)
        ElseIf iLastCol2 >= iFirstCol2 Then
            fMeanRow1 = (fMeanRow1 * iLastCol1 + f_SampleMeanOfArrayRow_Offset(iArr2, iRow1, iFirstCol2, iLastCol2, bUseDataCol, iLastCol1) * iLastCol2) / (iLastCol1 + iLastCol2)
            fMeanRow2 = (fMeanRow2 * iLastCol1 + f_SampleMeanOfArrayRow_Offset(iArr2, iRow2, iFirstCol2, iLastCol2, bUseDataCol, iLastCol1) * iLastCol2) / (iLastCol1 + iLastCol2)
        End If

        For iCol = iFirstCol1 To iLastCol1
            If bUseDataCol(iCol) Then
                fCovarRow1Row2 += (iArr1(iRow1, iCol) - fMeanRow1) * (iArr1(iRow2, iCol) - fMeanRow2)
                fVarRow1 += (iArr1(iRow1, iCol) - fMeanRow1) ^ 2
                fVarRow2 += (iArr1(iRow2, iCol) - fMeanRow2) ^ 2
            End If
        Next

        If iLastCol2 >= iFirstCol2 Then
            For iCol = iFirstCol2 To iLastCol2
                If bUseDataCol(iCol + iLastCol1) Then
                    fCovarRow1Row2 += (iArr2(iRow1, iCol) - fMeanRow1) * (iArr2(iRow2, iCol) - fMeanRow2)
                    fVarRow1 += (iArr2(iRow1, iCol) - fMeanRow1) ^ 2
                    fVarRow2 += (iArr2(iRow2, iCol) - fMeanRow2) ^ 2
                End If
            Next
        End If

        If iLastCol3 >= iFirstCol3 Then
            For iCol = iFirstCol3 To iLastCol3
                If bUseDataCol(iCol + iLastCol1 + iLastCol2) Then
                    fCovarRow1Row2 += (iArr3(iRow1, iCol) - fMeanRow1) * (iArr3(iRow2, iCol) - fMeanRow2)
                    fVarRow1 += (iArr3(iRow1, iCol) - fMeanRow1) ^ 2
                    fVarRow2 += (iArr3(iRow2, iCol) - fMeanRow2) ^ 2
                End If
            Next
        End If

        If iLastCol4 >= iFirstCol4 Then
            For iCol = iFirstCol4 To iLastCol4
                If bUseDataCol(iCol + iLastCol1 + iLastCol2 + iLastCol3) Then
                    fCovarRow1Row2 += (iArr4(iRow1, iCol) - fMeanRow1) * (iArr4(iRow2, iCol) - fMeanRow2)
                    fVarRow1 += (iArr4(iRow1, iCol) - fMeanRow1) ^ 2
                    fVarRow2 += (iArr4(iRow2, iCol) - fMeanRow2) ^ 2
                End If
            Next
        End If

        If (fVarRow1 = 0) Or (fVarRow2 = 0) Then
            f_PearsonCorrelationBetweenArrayRows_Multi = 0
        Else
            f_PearsonCorrelationBetweenArrayRows_Multi = (fCovarRow1Row2 / Math.Sqrt(fVarRow1)) / Math.Sqrt(fVarRow2)
        End If
    End Function

    'Calculates Pearson Correlation between rows in one data set, only using the columns where bUseDataCol is true
    Public Function f_PearsonCorrelationBetweenArrayRows(ByRef iArr(,) As Integer, ByVal iRow1 As Integer, ByVal iRow2 As Integer, ByVal iFirstCol As Integer, ByVal iLastCol As Integer, ByRef bUseDataCol() As Boolean) As Double
        Dim fMeanRow1 As Double
        Dim fMeanRow2 As Double

        Dim fVarRow1 As Double
        Dim fVarRow2 As Double
        Dim fCovarRow1Row2 As Double

        Dim iCol As Integer

        fMeanRow1 = f_SampleMeanOfArrayRow(iArr, iRow1, iFirstCol, iLastCol, bUseDataCol)
        fMeanRow2 = f_SampleMeanOfArrayRow(iArr, iRow2, iFirstCol, iLastCol, bUseDataCol)

        For iCol = iFirstCol To iLastCol
            If bUseDataCol(iCol) Then
                fCovarRow1Row2 += (iArr(iRow1, iCol) - fMeanRow1) * (iArr(iRow2, iCol) - fMeanRow2)
                fVarRow1 += (iArr(iRow1, iCol) - fMeanRow1) ^ 2
                fVarRow2 += (iArr(iRow2, iCol) - fMeanRow2) ^ 2
            End If
        Next

        ' A row with no spread over the flagged columns gives 0 instead of a division by zero.
        If (fVarRow1 = 0) Or (fVarRow2 = 0) Then
            f_PearsonCorrelationBetweenArrayRows = 0
        Else
            f_PearsonCorrelationBetweenArrayRows = (fCovarRow1Row2 / Math.Sqrt(fVarRow1)) / Math.Sqrt(fVarRow2)
        End If

    End Function

    'Calculates Pearson Correlation between rows in one data set, where columns have no missing values
    Public Function f_PearsonCorrelationBetweenArrayRows(ByRef iArr(,) As Integer, ByVal iRow1 As Integer, ByVal iRow2 As Integer, ByVal iFirstCol As Integer, ByVal iLastCol As Integer) As Double
        Dim fMeanRow1 As Double
        Dim fMeanRow2 As Double

        Dim fVarRow1 As Double
        Dim fVarRow2 As Double
        Dim fCovarRow1Row2 As Double

        Dim iCol As Integer

        fMeanRow1 = f_SampleMeanOfArrayRow(iArr, iRow1, iFirstCol, iLastCol)
        fMeanRow2 = f_SampleMeanOfArrayRow(iArr, iRow2, iFirstCol, iLastCol)

        For iCol = iFirstCol To iLastCol
            fCovarRow1Row2 += (iArr(iRow1, iCol) - fMeanRow1) * (iArr(iRow2, iCol) - fMeanRow2)
            fVarRow1 += (iArr(iRow1, iCol) - fMeanRow1) ^ 2
            fVarRow2 += (iArr(iRow2, iCol) - fMeanRow2) ^ 2
        Next

        ' A constant row gives 0 instead of a division by zero.
        If (fVarRow1 = 0) Or (fVarRow2 = 0) Then
            f_PearsonCorrelationBetweenArrayRows = 0
        Else
            f_PearsonCorrelationBetweenArrayRows = (fCovarRow1Row2 / Math.Sqrt(fVarRow1)) / Math.Sqrt(fVarRow2)
        End If

    End Function

    'Calculates Pearson Correlation between int array
    Public Function f_PearsonCorrelation(ByRef iArr1() As Integer, ByVal iArr1First As Integer, ByVal iArr1Last As Integer, ByVal iArr2() As Integer, ByVal iArr2First As Integer, ByVal iArr2Last As Integer) As Double
        Dim fMeanCol1 As Double
        Dim fMeanCol2 As Double

        Dim fVarCol1 As Double
        Dim fVarCol2 As Double
        Dim fCovarCol1Col2 As Double

        Dim iIndex As Integer
        Dim iIndexCol2 As Integer

        fMeanCol1 = f_SampleMean(iArr1, iArr1First, iArr1Last)
        fMeanCol2 = f_SampleMean(iArr2, iArr2First, iArr2Last)

        ' Both ranges must hold the same number of values. Otherwise a modal message box is shown
        ' and 0 is returned.
        If (iArr2Last - iArr2First) <> (iArr1Last - iArr1First) Then
            MsgBox("Fatal error, unequal column lengths for correlation", , "f_Correlation")
            Return 0
        Else
            ' This shift maps an index in the first range onto the second. For example, ranges
            ' 1..5 and 3..7 give a shift of 2, so iArr1(1) pairs with iArr2(3).
            iIndexCol2 = iArr2First - iArr1First

            For iIndex = iArr1First To iArr1Last
                fCovarCol1Col2 += (iArr1(iIndex) - fMeanCol1) * (iArr2(iIndex + iIndexCol2) - fMeanCol2)
            Next

            For iIndex = iArr1First To iArr1Last
                fVarCol1 += (iArr1(iIndex) - fMeanCol1) ^ 2
            Next

            For iIndex = iArr2First To iArr2Last
                fVarCol2 += (iArr2(iIndex) - fMeanCol2) ^ 2
            Next

            If (fVarCol1 = 0) Or (fVarCol2 = 0) Then
                f_PearsonCorrelation = 0
            Else
                f_PearsonCorrelation = (fCovarCol1Col2 / Math.Sqrt(fVarCol1)) / Math.Sqrt(fVarCol2)
            End If
        End If
    End Function

    'Calculates the mean between and including index two values in the array!
    Public Function f_SampleMean(ByRef iArr() As Integer, ByVal iArrFirst As Integer, ByVal iArrLast As Integer) As Double
        Dim i As Integer
        ' The first index is always read before the loop, so iArrFirst must be a valid index even
        ' when the range holds a single value.
        f_SampleMean += iArr(iArrFirst)

        For i = iArrFirst + 1 To iArrLast
            f_SampleMean += iArr(i)
        Next
        ' Both ends are inclusive. For example, iArrFirst = 2 and iArrLast = 4 average three
        ' values.
        f_SampleMean = f_SampleMean / (iArrLast - iArrFirst + 1)
    End Function

    'Calculates the mean of an array column between (and including) the first and last rows
    Public Function f_SampleMeanOfArrayCol(ByRef iArr(,) As Integer, ByVal iCol As Integer, ByVal iFirstRow As Integer, ByVal iLastRow As Integer) As Double
        Dim i As Integer
        ' The first row is always read, so iFirstRow must be a valid row.
        f_SampleMeanOfArrayCol += iArr(iFirstRow, iCol)

        For i = iFirstRow + 1 To iLastRow
            f_SampleMeanOfArrayCol += iArr(i, iCol)
        Next
        ' The divisor counts both end rows, so rows 1 to 10 divide by 10.
        f_SampleMeanOfArrayCol = f_SampleMeanOfArrayCol / (iLastRow - iFirstRow + 1)
    End Function

    'Gets the sample mean of data in an array row between the first and last columns, but uses the boolean array to only include data where the data col=true
    Public Function f_SampleMeanOfArrayRow_Offset(ByRef iArr(,) As Integer, ByVal iRow As Integer, ByVal iFirstCol As Integer, ByVal iLastCol As Integer, ByRef bUseDataCol() As Boolean, ByVal iUseDataColOffset As Integer) As Double
        Dim iIndex As Integer
        Dim iCount As Integer

        ' The mask index is the column plus iUseDataColOffset. The multi-array caller passes the
        ' running sum of the earlier arrays' iLastCol values as the offset. For example, with
        ' iLastCol1 = 5, column 2 of the second array reads bUseDataCol(7).
        If bUseDataCol(iFirstCol + iUseDataColOffset) Then
            f_SampleMeanOfArrayRow_Offset += iArr(iRow, iFirstCol)
            iCount = 1
        End If

        For iIndex = iFirstCol + 1 To iLastCol
            If bUseDataCol(iIndex + iUseDataColOffset) Then
                f_SampleMeanOfArrayRow_Offset += iArr(iRow, iIndex)
                iCount += 1
            End If
        Next
        ' If no column in the range is flagged, iCount stays 0 and the Double division 0/0 gives
        ' NaN.
        f_SampleMeanOfArrayRow_Offset = f_SampleMeanOfArrayRow_Offset / iCount

    End Function

    'Gets the sample mean of data in an array row between the first and last columns, but uses the boolean array to only include data where the data col=true
    Public Function f_SampleMeanOfArrayRow(ByRef iArr(,) As Integer, ByVal iRow As Integer, ByVal iFirstCol As Integer, ByVal iLastCol As Integer, ByRef bUseDataCol() As Boolean) As Double
        Dim iIndex As Integer
        Dim iCount As Integer

        If bUseDataCol(iFirstCol) Then
            f_SampleMeanOfArrayRow += iArr(iRow, iFirstCol)
            iCount = 1
        End If

        For iIndex = iFirstCol + 1 To iLastCol
            If bUseDataCol(iIndex) Then
                f_SampleMeanOfArrayRow += iArr(iRow, iIndex)
                iCount += 1
            End If
        Next
        ' If no column in the range is flagged, iCount stays 0 and the result is NaN (0/0 in
        ' Double).
        f_SampleMeanOfArrayRow = f_SampleMeanOfArrayRow / iCount

    End Function

    'Calculates the mean of an array row between the first and last coluns
    Public Function f_SampleMeanOfArrayRow(ByRef iArr(,) As Integer, ByVal iRow As Integer, ByVal iFirstCol As Integer, ByVal iLastCol As Integer) As Double
        Dim iIndex As Integer
        Dim iCount As Integer

        f_SampleMeanOfArrayRow += iArr(iRow, iFirstCol)

        For iIndex = iFirstCol + 1 To iLastCol
            f_SampleMeanOfArrayRow += iArr(iRow, iIndex)
            iCount += 1
        Next
        ' The divisor comes from the column range alone and counts both end columns.
        f_SampleMeanOfArrayRow = f_SampleMeanOfArrayRow / (iLastCol - iFirstCol + 1)

    End Function

    'For each column of a tab-delimited file with a header line, writes the column heading, the count of numbers in it,
    'their mean and the Student T 95% confidence interval bounds from ConfidenceInterval95. Cells that are not numbers are skipped.
    Public Sub ConfidenceInterval95ForColsInFile(ByVal sInputFile As String, ByVal sOutputFile As String)
        Dim sLines() As String = System.IO.File.ReadAllLines(sInputFile)
        Dim sHeadings() As String = sLines(0).Split(vbTab)
        Dim sFields() As String
        Dim fData(sLines.Length) As Double
        Dim iDataCount As Integer
        Dim fLeftCI, fMean, fRightCI As Double
        Dim sw As New System.IO.StreamWriter(sOutputFile)
        sw.WriteLine("Column" & vbTab & "N" & vbTab & "Mean" & vbTab & "Lower95CI" & vbTab & "Upper95CI")
        For iCol As Integer = 0 To UBound(sHeadings)
            iDataCount = 0
            For iLine As Integer = 1 To UBound(sLines)
                sFields = sLines(iLine).Split(vbTab)
                If iCol <= UBound(sFields) AndAlso IsNumeric(sFields(iCol)) Then
                    iDataCount += 1
                    fData(iDataCount) = Val(sFields(iCol))
                End If
            Next
            fMean = f_Mean(fData, iDataCount)
            ConfidenceInterval95(fData, iDataCount, fLeftCI, fMean, fRightCI)
            sw.WriteLine(sHeadings(iCol) & vbTab & iDataCount & vbTab & Format(fMean, "0.0000") & vbTab & Format(fLeftCI, "0.0000") & vbTab & Format(fRightCI, "0.0000"))
        Next
        sw.Close()
    End Sub

    'For a raw-results summary (SummariseMLAccuracyFromRawResults output: five measures, then descriptors), groups consecutive rows
    'whose fields 5 to 8 match, as AverageSummariseMLAccuracyFromRawResultsAll does, and writes the count, then for each measure
    'the mean and Student T 95% confidence interval bounds, then the group's descriptors
    Public Sub ConfidenceInterval95ByMethod(ByVal sSummaryFile As String, ByVal sOutputFile As String)
        Dim sLines() As String = System.IO.File.ReadAllLines(sSummaryFile)
        Dim sHeadings() As String = sLines(0).Split(vbTab)
        Dim sFields() As String = Nothing
        Dim sGroup As String = Nothing, sDescriptors As String, sGroupFields As String = ""
        Dim fData(4)() As Double
        Dim iDataCount As Integer
        Dim iMeasure As Integer
        Dim fLeftCI, fMean, fRightCI As Double
        Dim sw As New System.IO.StreamWriter(sOutputFile)
        sw.Write("Count")
        For iMeasure = 0 To 4
            ReDim fData(iMeasure)(sLines.Length)
            sw.Write(vbTab & sHeadings(iMeasure) & vbTab & "Lower95CI" & vbTab & "Upper95CI")
        Next
        sw.WriteLine(vbTab & String.Join(vbTab, sHeadings, 5, UBound(sHeadings) - 4))
        'The pass one beyond the last line ends the last group
        For iLine As Integer = 1 To sLines.Length
            sDescriptors = Nothing
            If iLine < sLines.Length Then
                sFields = sLines(iLine).Split(vbTab)
                If UBound(sFields) < 8 Then Continue For
                sDescriptors = String.Join(vbTab, sFields, 5, 4)
            End If
            If sDescriptors <> sGroup Then
                If iDataCount > 0 Then
                    sw.Write(iDataCount)
                    For iMeasure = 0 To 4
                        fMean = f_Mean(fData(iMeasure), iDataCount)
                        ConfidenceInterval95(fData(iMeasure), iDataCount, fLeftCI, fMean, fRightCI)
                        sw.Write(vbTab & Format(fMean, "0.0000") & vbTab & Format(fLeftCI, "0.0000") & vbTab & Format(fRightCI, "0.0000"))
                    Next
                    sw.WriteLine(sGroupFields)
                End If
                sGroup = sDescriptors
                iDataCount = 0
                If sDescriptors IsNot Nothing Then sGroupFields = vbTab & String.Join(vbTab, sFields, 5, UBound(sFields) - 4)
            End If
            If sDescriptors IsNot Nothing Then
                iDataCount += 1
                For iMeasure = 0 To 4
                    fData(iMeasure)(iDataCount) = Val(sFields(iMeasure))
                Next
            End If
        Next
        sw.Close()
    End Sub

    'Krippendorff's alpha with the interval distance for a tab-delimited file with one column per coder and one row per text.
    'Cells that are not numbers (blanks, headings) are missing; texts with fewer than two codes cannot be paired and are left out.
    'Alpha = 1 - Do/De, from the squared differences of all ordered pairs of codes within each text (each text weighted by
    '1/(codes - 1)) and of all ordered pairs of the paired codes; for a set of m codes these sum to 2(m * sum of squares - sum^2).
    Public Function f_KrippendorffAlphaInterval(ByVal sInputFile As String) As Double
        Dim fTextSum, fTextSumSq, fAllSum, fAllSumSq, fWithin As Double
        Dim iTextCount, iAllCount As Integer
        For Each sLine As String In System.IO.File.ReadAllLines(sInputFile)
            fTextSum = 0
            fTextSumSq = 0
            iTextCount = 0
            For Each sCode As String In sLine.Split(vbTab)
                If IsNumeric(sCode) Then
                    iTextCount += 1
                    fTextSum += Val(sCode)
                    fTextSumSq += Val(sCode) ^ 2
                End If
            Next
            If iTextCount >= 2 Then
                fWithin += 2 * (iTextCount * fTextSumSq - fTextSum ^ 2) / (iTextCount - 1)
                iAllCount += iTextCount
                fAllSum += fTextSum
                fAllSumSq += fTextSumSq
            End If
        Next
        'Do = fWithin / n and De = 2(n * fAllSumSq - fAllSum^2) / (n(n - 1)); with no variation at all this is 0/0, NaN
        Return 1 - (iAllCount - 1) * fWithin / (2 * (iAllCount * fAllSumSq - fAllSum ^ 2))
    End Function

End Module
