' Reads ARFF and SVMLight data into 1-based integer arrays, copies and merges ARFF header and
' attribute lines, and scores predicted classes against correct ones. The ARFF readers consume the
' header up to and including the "@data" line, so a data reader such as LoadArffData can go on
' with the same StreamReader. For merging, PrintNonDuplicateAttributes fills bDuplicate2, which
' PrintDataWithoutDuplicates then uses so data columns line up with the merged header. For
' scoring, a list or a confusion matrix is turned into the same iCorrect/iPredicted/iConfusion
' arrays, and the statistics and tables are appended to one output file.
Imports System.IO

Partial Module DataMining
    Public Sub LoadArffData(ByRef srArff As StreamReader, ByVal iAttributeCount As Integer, ByRef iData(,) As Integer, ByRef iDataCount As Integer)
        iDataCount = 0
        Dim sDataLine As String
        Dim sDataCols() As String
        Dim iCol As Integer
        Try
            sDataLine = srArff.ReadLine
            While Not sDataLine Is Nothing
                If sDataLine <> "" Then
                    iDataCount += 1
                    sDataCols = sDataLine.Split(",".ToCharArray)
                    ' UBound of the split equals the number of commas, e.g. "1,2,3" gives 2, which
                    ' matches three attributes.
                    If UBound(sDataCols) <> iAttributeCount - 1 Then
                        MsgBox("Error reading data at row " & CStr(iDataCount) & " because " & CStr(UBound(sDataCols) + 1) & " cols in data when expecting " & CStr(iAttributeCount), , "LoadArffData")
                        End
                    End If
                    For iCol = 1 To iAttributeCount
                        ' Split column iCol-1 goes to attribute iCol, so column 0 of iData is
                        ' never filled here.
                        iData(iCol, iDataCount) = CInt(Val(sDataCols(iCol - 1)))
                    Next iCol
                End If
                sDataLine = srArff.ReadLine
            End While
        Catch ex As Exception
            ' As with a row of the wrong length, a row that cannot be read ends the program, so no
            ' caller goes on with partly filled arrays.
            MsgBox("Error reading data at row " & CStr(iDataCount) & " and col " & CStr(iCol) & vbCrLf & ex.Message, , "LoadArffData")
            End
        End Try
    End Sub

    ''' <summary>
    ''' Works in two passes over the same file: the first counts non-blank rows and finds the
    ''' highest feature index, the array is sized, and the second pass fills it. Each line is a
    ''' label token followed by space-separated "index:value" tokens. Doubled spaces give empty
    ''' tokens, which have no colon and are skipped. A token is used only when its colon is not the
    ''' first character.
    ''' </summary>
    Public Sub LoadSVMLightData(ByRef sSVMLightFile As String, ByRef iData(,) As Integer, ByRef iDataCount As Integer, ByRef iAttributeCount As Integer)
        iDataCount = 0
        iAttributeCount = 0

        Try
            Dim srSVMLight As New StreamReader(sSVMLightFile)
            Dim sDataLine As String = srSVMLight.ReadLine
            Dim sDataCols() As String
            Dim iCol As Integer
            Dim iColon As Integer
            While Not sDataLine Is Nothing
                If sDataLine <> "" Then
                    iDataCount += 1
                    sDataCols = sDataLine.Split(" ".ToCharArray)
                    ' Starting at 1 skips the label token at position 0.
                    For iCol = 1 To UBound(sDataCols)
                        iColon = sDataCols(iCol).IndexOf(":")
                        If iColon > 0 Then
                            If Val(sDataCols(iCol).Substring(0, iColon)) > iAttributeCount Then
                                iAttributeCount = CInt(Val(sDataCols(iCol).Substring(0, iColon)))
                            End If
                        End If
                    Next iCol
                End If
                sDataLine = srSVMLight.ReadLine
            End While
            srSVMLight.Close()
            ' DoEvents lets the Windows Forms message loop handle pending messages between the
            ' passes.
            Application.DoEvents()
            Application.DoEvents()
            Application.DoEvents()

            ' Rows and attributes are 1-based. Attributes absent from a sparse line stay 0. The
            ' label takes one more column, after the highest attribute index.
            iAttributeCount += 1
            ReDim iData(iAttributeCount, iDataCount)
            ' The row counter restarts so the second pass numbers rows in the same order as the
            ' first, within the bounds just set.
            iDataCount = 0

            srSVMLight = New StreamReader(sSVMLightFile)
            sDataLine = srSVMLight.ReadLine
            Dim iValueIndex As Integer
            Dim iValue As Integer
            While Not sDataLine Is Nothing
                If sDataLine <> "" Then
                    iDataCount += 1
                    sDataCols = sDataLine.Split(" ".ToCharArray)
                    For iCol = 1 To UBound(sDataCols)
                        iColon = sDataCols(iCol).IndexOf(":")
                        If iColon > 0 Then
                            iValueIndex = CInt(Val(sDataCols(iCol).Substring(0, iColon)))
                            iValue = CInt(Val(sDataCols(iCol).Substring(iColon + 1)))
                            ' The same file is read again, so every index here is at most the
                            ' highest one found in pass one and stays inside the array.
                            iData(iValueIndex, iDataCount) = iValue
                        End If
                    Next iCol
                    ' The label goes in the extra last column. For "2 1:4 3:7", the highest index
                    ' is 3, so the label column is 4 and the row becomes 4, 0, 7, 2.
                    iData(iAttributeCount, iDataCount) = CInt(Val(sDataCols(0)))
                End If
                sDataLine = srSVMLight.ReadLine
            End While
            srSVMLight.Close()
        Catch ex As Exception
            ' The size shown is the product of the counters at the moment of failure, which may
            ' come from either pass.
            MsgBox("Error reading data or making array with " & CStr(iDataCount) & " rows and " & CStr(iAttributeCount) & " attributes. Total memory " & Format(iDataCount * iAttributeCount, "#,###,###,###") & vbCrLf & ex.Message, , "LoadSVMLightData")
            End
        End Try
    End Sub

    'print the data from input file 1, and only the new attributes from input file 2, including only the instances that are also in file 1
    Public Sub PrintDataWithoutDuplicates(ByRef srArff1 As StreamReader, ByRef srArff2 As StreamReader, ByRef bDuplicate2() As Boolean, ByVal iAttributes2Count As Integer, ByRef swMerged As StreamWriter)
        ' Both readers must be positioned at their data rows, and rows are paired by line number.
        ' The loop stops when either file ends. A blank line in file 2 drops the paired file-1
        ' line. Each other file-1 line is written whole, followed by the file-2 columns not
        ' flagged in bDuplicate2, so the columns follow the same order as the header written by
        ' PrintNonDuplicateAttributes.
        swMerged.WriteLine("@data")
        Dim iDataRows As Integer
        Dim sDataLine1 As String = srArff1.ReadLine()
        Dim sDataLine2 As String = srArff2.ReadLine()
        Dim sCols2() As String
        While Not sDataLine1 Is Nothing And Not sDataLine2 Is Nothing
            If sDataLine2 <> "" Then
                swMerged.Write(sDataLine1)
                ' File-2 columns are 0-based in the split but 1-based in bDuplicate2, hence the
                ' iAttribute - 1.
                sCols2 = sDataLine2.Split(",".ToCharArray)
                For iAttribute As Integer = 1 To iAttributes2Count
                    If Not bDuplicate2(iAttribute) Then
                        swMerged.Write("," & sCols2(iAttribute - 1))
                    End If
                Next iAttribute
                swMerged.WriteLine()
            End If
            sDataLine1 = srArff1.ReadLine()
            sDataLine2 = srArff2.ReadLine()
            iDataRows += 1
        End While
    End Sub

    ''' <summary>
    ''' Writes the relation line kept in index 0 when it is present, then each attribute line whose
    ''' bDelete flag is False, keeping the original order. The deleted names shown in the message
    ''' are joined with no separator.
    ''' </summary>
    Public Sub PrintSelectedAttributes(ByRef sAttributes() As String, ByVal iAttributesCount As Integer, ByRef bDelete() As Boolean, ByRef swNew As StreamWriter, Optional ByVal bVerbose As Boolean = True)
        Dim iAttribute As Integer
        Dim iDeleted As Integer
        Dim sDeleted As String
        If sAttributes(0) <> "" Then
            swNew.WriteLine(sAttributes(0))
        End If
        For iAttribute = 1 To iAttributesCount
            If Not bDelete(iAttribute) Then
                swNew.WriteLine(sAttributes(iAttribute))
            Else
                iDeleted += 1
                sDeleted &= sAttributes(iAttribute)
            End If
        Next iAttribute
        If bVerbose Then
            MsgBox(CStr(iDeleted) & " deleted out of " & iAttributesCount & vbCrLf & sDeleted)
        End If
    End Sub


    Public Sub PrintNonDuplicateAttributes(ByRef sAttributes1() As String, ByRef iAttributes1Count As Integer, ByRef sAttributes2() As String, ByRef iAttributes2Count As Integer, ByRef bVerbose As Boolean, ByRef bDuplicate2() As Boolean, ByRef swMerged As StreamWriter)
        ' ReDim clears every flag to False on each call, so a file-2 attribute counts as a
        ' duplicate only if it is matched below.
        ReDim bDuplicate2(iAttributes2Count + 1)
        Dim iAttribute1 As Integer
        Dim iAttribute2 As Integer
        Dim iDuplicates As Integer
        Dim iMatchAttribute1 As Integer
        Dim sDuplicated As String
        'start by copying all of the attributes from the old file
        For iAttribute1 = 1 To iAttributes1Count
            swMerged.WriteLine(sAttributes1(iAttribute1))
        Next iAttribute1
        'then print attributes that don't match the old file and are not duplicates within the new file (they could be later in the file 2)
        For iAttribute2 = 1 To iAttributes2Count
            'match each new attribute against the old list of them
            For iAttribute1 = 1 To iAttributes1Count
                ' Whole declaration lines are compared exactly, so "@attribute x numeric" and
                ' "@attribute x real" do not match. Each file-2 line is compared only with file-1
                ' lines, and the first match ends the search.
                If sAttributes2(iAttribute2) = sAttributes1(iAttribute1) Then
                    If bVerbose Then
                        sDuplicated &= sAttributes1(iAttribute1) & " | "
                    End If
                    bDuplicate2(iAttribute2) = True
                    iDuplicates += 1
                    Exit For
                End If
            Next iAttribute1
            If Not bDuplicate2(iAttribute2) Then
                swMerged.WriteLine(sAttributes2(iAttribute2))
            End If
        Next iAttribute2
        If bVerbose Then
            ' The count of duplicates is reported against the number of file-1 attributes.
            MsgBox(CStr(iDuplicates) & " duplicates found out of " & iAttributes1Count & vbCrLf & sDuplicated)
        End If
    End Sub

    Function i_PrintArffHeader(ByRef srArffIn As StreamReader, ByRef swArffOut As StreamWriter, ByVal bPrintRelation As Boolean) As Integer
        'only occasionally is the @relation statement at the start of the file instead of the header
        Dim sReadLine As String = srArffIn.ReadLine()
        Dim iLine As Integer
        While Not sReadLine Is Nothing AndAlso sReadLine.IndexOf("@relation ") <> 0
            swArffOut.WriteLine(sReadLine)
            sReadLine = srArffIn.ReadLine()
            iLine += 1
        End While
        If bPrintRelation Then
            swArffOut.WriteLine(sReadLine)
        End If
        Return iLine
    End Function

    Public Sub LoadArffAttributesAndSaveToSecondFile(ByRef srArffIn As StreamReader, ByRef sAttributes() As String, ByRef iAttributesCount As Integer, ByRef swOut As StreamWriter)
        'only occasionally is the @relation statement at the start of the file instead of the header
        Dim iStartLength As Integer = 10000
        ReDim sAttributes(iStartLength)
        Dim sReadLine As String = srArffIn.ReadLine()
        While Not sReadLine Is Nothing AndAlso sReadLine.IndexOf("@data") <> 0
            swOut.WriteLine(sReadLine)
            If sReadLine <> "" AndAlso sReadLine.Substring(0, 1) <> "%" Then
                If sReadLine.IndexOf("@relation ") = 0 Then
                    sAttributes(0) = sReadLine
                Else
                    iAttributesCount += 1
                    ' Growth happens when the count reaches the upper bound. At 10000 the array is
                    ' extended to 20000 with its contents kept, so the write just below stays in
                    ' range.
                    If iAttributesCount = iStartLength Then
                        iStartLength *= 2
                        ReDim Preserve sAttributes(iStartLength)
                    End If
                    sAttributes(iAttributesCount) = sReadLine
                End If
            End If
            sReadLine = srArffIn.ReadLine()
        End While
        If Not sReadLine Is Nothing Then
            swOut.WriteLine(sReadLine)
        End If
    End Sub

    Public Sub LoadArffAttributes(ByRef srArffIn As StreamReader, ByRef sAttributes() As String, ByRef iAttributesCount As Integer)
        'only occasionally is the @relation statement at the start of the file instead of the header
        Dim iStartLength As Integer = 10000
        ReDim sAttributes(iStartLength)
        Dim sReadLine As String = srArffIn.ReadLine()
        While Not sReadLine Is Nothing AndAlso sReadLine.IndexOf("@data") <> 0
            If sReadLine <> "" AndAlso sReadLine.Substring(0, 1) <> "%" Then
                If sReadLine.IndexOf("@relation ") = 0 Then
                    sAttributes(0) = sReadLine
                Else
                    iAttributesCount += 1
                    If iAttributesCount = iStartLength Then
                        iStartLength *= 2
                        ReDim Preserve sAttributes(iStartLength)
                    End If
                    sAttributes(iAttributesCount) = sReadLine
                End If
            End If
            sReadLine = srArffIn.ReadLine()
        End While
    End Sub

    Function i_CountLinesInFile(ByRef sFileName As String) As Integer
        ' A missing file returns the default of 0 without opening anything.
        If Not File.Exists(sFileName) Then
            Exit Function
        End If
        Dim sr As StreamReader
        Dim sLine As String
        Dim iLines As Integer
        Try

            sr = New StreamReader(sFileName)
            Do
                sLine = sr.ReadLine
                iLines += 1
            Loop While Not sLine Is Nothing
            ' The loop also counts the final read that returns Nothing, so one is taken off. A
            ' three-line file gives 4 reads and returns 3. If reading fails, the count reached so
            ' far is returned.
            iLines -= 1
            sr.Close()
        Catch ex As Exception
            MsgBox("Can't [open/count lines in/close] file " & sFileName & vbCrLf & ex.Message)
        End Try
        Return iLines
    End Function

    'remove .### from the end of a filename
    Public Function s_ChopFileNameExtension(ByRef sFileName As String) As String
        ' Uses 1-based Mid to test for a dot four or five characters from the end. For "data.txt"
        ' (length 8), Mid at 5 is ".", so "data" is returned. Names under 5 characters, or with
        ' extensions of other lengths such as "a.gz", come back unchanged.
        If Len(sFileName) < 5 Then Return sFileName
        If Mid(sFileName, Len(sFileName) - 3, 1) = "." Then
            Return sFileName.Substring(0, Len(sFileName) - 4)
        ElseIf Mid(sFileName, Len(sFileName) - 4, 1) = "." Then
            Return sFileName.Substring(0, Len(sFileName) - 5)
        End If
        Return sFileName
    End Function

    ''' <summary>
    ''' Reads the correct/predicted list, then passes only the filled confusion matrix and class
    ''' count on for saving.
    ''' </summary>
    Public Sub ConvertListToConfusionMatrix(ByRef sInputFile As String, ByRef sOutputFile As String)
        Dim iClasses As Integer
        Dim iConfusion(,) As Integer
        Dim iCorrect() As Integer
        Dim iPredicted() As Integer
        Dim iDataRows As Integer
        ReadCorrectAndCodedListFromFile(sInputFile, iCorrect, iPredicted, iConfusion, iClasses, iDataRows)
        SaveConfusionMatrix(iConfusion, iClasses, sOutputFile, True)
    End Sub

    ''' <summary>
    ''' Either input form produces the same iCorrect, iPredicted and iConfusion arrays, so every
    ''' statistic below works the same way. All output is appended. swOut is closed before the later
    ''' calls, which write to the same file.
    ''' </summary>
    Public Sub CalculateAccuracyCorrMPEAcc1FromCorrectTabPredictionFile(ByRef sInputFile As String, ByRef sOutputFile As String, ByVal bReadConfusionMatrix As Boolean)
        Dim iClasses As Integer
        Dim iConfusion(,) As Integer
        Dim iCorrect() As Integer
        Dim iPredicted() As Integer
        Dim iDataRows As Integer
        If bReadConfusionMatrix Then
            ReadConfusionMatrixFromFile(sInputFile, iCorrect, iPredicted, iConfusion, iClasses, iDataRows)
        Else
            ReadCorrectAndCodedListFromFile(sInputFile, iCorrect, iPredicted, iConfusion, iClasses, iDataRows)
        End If
        Dim dCorrelation As Double = f_Correlation(iCorrect, iPredicted, iDataRows)
        Dim dAbsMPEr As Double = f_AbsoluteMeanPercentageError(iCorrect, iPredicted, iDataRows)
        Dim iAccuracyCorrect As Integer = i_Correct(iCorrect, iPredicted, iDataRows)
        Dim iAccuracyWithin1 As Integer = i_Within1(iCorrect, iPredicted, iDataRows)
        Dim swOut As New StreamWriter(sOutputFile, True)
        swOut.WriteLine("Input file: " & sInputFile)
        swOut.WriteLine("Correlation: " & Format(dCorrelation, "0.0000"))
        swOut.WriteLine("AbsoluteMeanPercentageError: " & Format(dAbsMPEr, "0.0000"))
        ' The "%" format multiplies by 100, so 45 correct out of 60 prints as "75.000%".
        swOut.WriteLine("Accuracy: " & CStr(iAccuracyCorrect) & " as percentage of " & iDataRows & ": " & Format(iAccuracyCorrect / iDataRows, "0.000%"))
        swOut.WriteLine("Accuracy within 1 class: " & CStr(iAccuracyWithin1) & " as percentage of " & iDataRows & ": " & Format(iAccuracyWithin1 / iDataRows, "0.000%"))
        swOut.WriteLine()
        swOut.Close()
        PrintClassPrecisionRecallFmeasure(iConfusion, iClasses, sOutputFile)
        SaveConfusionMatrix(iConfusion, iClasses, sOutputFile, True)
        SaveDataList(iCorrect, iPredicted, iDataRows, sOutputFile, True)
    End Sub

    ''' <summary>
    ''' Rows of iConfusion are actual classes and columns are predicted classes. Precision divides
    ''' the diagonal cell by its column total, and recall divides it by its row total. An empty
    ''' total gives 0 instead of dividing. With row 1 = [8, 2] and column 1 = [8, 4], precision is
    ''' 8/12 = 0.6667, recall is 8/10 = 0.8000 and F is 0.7273.
    ''' </summary>
    Public Sub PrintClassPrecisionRecallFmeasure(ByRef iConfusion(,) As Integer, ByRef iClasses As Integer, ByRef sOutputfile As String, Optional ByVal bAppend As Boolean = True)
        Dim iActualTotal(iClasses) As Integer
        Dim iGuessedTotal(iClasses) As Integer
        For iActual As Integer = 1 To iClasses
            For iGuessed As Integer = 1 To iClasses
                iActualTotal(iActual) += iConfusion(iActual, iGuessed)
                ' The swapped indices add down column iActual, giving how many times that class
                ' was predicted.
                iGuessedTotal(iActual) += iConfusion(iGuessed, iActual)
            Next
        Next
        Dim swOut As New StreamWriter(sOutputfile, bAppend)
        swOut.WriteLine("Class" & vbTab & "Precision" & vbTab & "Recall" & vbTab & "Fmeasure")
        Dim dPrecision As Double
        Dim dRecall As Double
        Dim dFmeasure As Double
        For iPC As Integer = 1 To iClasses
            If iGuessedTotal(iPC) > 0 Then
                dPrecision = iConfusion(iPC, iPC) / iGuessedTotal(iPC)
            Else
                dPrecision = 0
            End If
            If iActualTotal(iPC) > 0 Then
                dRecall = iConfusion(iPC, iPC) / iActualTotal(iPC)
            Else
                dRecall = 0
            End If
            If dPrecision + dRecall > 0 Then
                dFmeasure = 2 * dPrecision * dRecall / (dPrecision + dRecall)
            Else
                dFmeasure = 0
            End If
            swOut.WriteLine(CStr(iPC) & vbTab & Format(dPrecision, "0.0000") & vbTab & Format(dRecall, "0.0000") & vbTab & Format(dFmeasure, "0.0000"))
        Next iPC
        swOut.WriteLine()
        swOut.Close()
    End Sub

    ''' <summary>
    ''' Compares absolute values, so the sign is ignored. A correct value of -3 with a prediction of
    ''' 2 differs by 1 and counts. The function name is used as a counter starting at 0.
    ''' </summary>
    Public Function i_Within1(ByRef iCorrect() As Integer, ByRef iPredicted() As Integer, ByRef iRows As Integer) As Integer
        For iLine = 1 To iRows
            If Math.Abs(Math.Abs(iPredicted(iLine)) - Math.Abs(iCorrect(iLine))) <= 1 Then
                i_Within1 += 1
            End If
        Next iLine
    End Function

    ''' <summary>
    ''' Also compares absolute values, so -2 and 2 count as a match.
    ''' </summary>
    Public Function i_Correct(ByRef iCorrect() As Integer, ByRef iPredicted() As Integer, ByRef iRows As Integer) As Integer
        For iLine = 1 To iRows
            If Math.Abs(iPredicted(iLine)) = Math.Abs(iCorrect(iLine)) Then
                i_Correct += 1
            End If
        Next iLine
    End Function


    ''' <summary>
    ''' Uses signed values and returns a fraction, not a percentage. A correct value of 4 with a
    ''' prediction of 5 adds 0.25. A correct value of 0 gives an infinite or NaN term under Double
    ''' division.
    ''' </summary>
    Public Function f_AbsoluteMeanPercentageError(ByRef iCorrect() As Integer, ByRef iPredicted() As Integer, ByRef iRows As Integer) As Double
        For iLine = 1 To iRows
            f_AbsoluteMeanPercentageError += Math.Abs(CDbl(iPredicted(iLine) - iCorrect(iLine)) / CDbl(iCorrect(iLine)))
        Next iLine
        Return f_AbsoluteMeanPercentageError / iRows
    End Function

    ''' <summary>
    ''' Averages the plain differences, e.g. pairs (3, 5) and (2, 1) give (2 + 1) / 2 = 1.5.
    ''' </summary>
    Public Function f_MeanAbsoluteDeviation(ByRef iCorrect() As Integer, ByRef iPredicted() As Integer, ByRef iRows As Integer) As Double
        For iLine = 1 To iRows
            f_MeanAbsoluteDeviation += Math.Abs(CDbl(iPredicted(iLine) - iCorrect(iLine)))
        Next iLine
        Return f_MeanAbsoluteDeviation / iRows
    End Function

    ''' <summary>
    ''' Computes the Pearson correlation of the absolute values, using their means, the sum of
    ''' cross-products and the two sums of squares. If either side has no spread, the result is 0/0
    ''' and comes out as NaN.
    ''' </summary>
    Public Function f_Correlation(ByRef iCorrect() As Integer, ByRef iPredicted() As Integer, ByRef iRows As Integer) As Double
        'for numbers centred at 0 (join to positive and negative classes)
        Dim dMeanCorrect As Double
        Dim dMeanPredicted As Double
        For iLine = 1 To iRows
            dMeanCorrect += Math.Abs(iCorrect(iLine))
            dMeanPredicted += Math.Abs(iPredicted(iLine))
        Next iLine
        dMeanCorrect /= iRows
        dMeanPredicted /= iRows

        Dim dTopTotal As Double
        Dim dBottomTotal1 As Double
        Dim dBottomTotal2 As Double
        For iLine = 1 To iRows
            dTopTotal += (Math.Abs(iCorrect(iLine)) - dMeanCorrect) * (Math.Abs(iPredicted(iLine)) - dMeanPredicted)
            dBottomTotal1 += (Math.Abs(iPredicted(iLine)) - dMeanPredicted) ^ 2
            dBottomTotal2 += (Math.Abs(iCorrect(iLine)) - dMeanCorrect) ^ 2
        Next iLine
        Return dTopTotal / (Math.Sqrt(dBottomTotal1) * Math.Sqrt(dBottomTotal2))
    End Function


    ''' <summary>
    ''' Skips lines until the one containing "&lt;-- classified as" and returns with zero counts if
    ''' there is none. A fixed-width header sets the column width from " a ", and a tab-separated
    ''' one sets the class count from its tabs. It then reads one row per actual class and expands
    ''' each cell into that many (correct, predicted) pairs.
    ''' </summary>
    Private Sub ReadConfusionMatrixFromFile(ByRef sInputFile As String, ByRef iCorrect() As Integer, ByRef iPredicted() As Integer, ByRef iConfusion(,) As Integer, ByRef iClasses As Integer, ByRef iRows As Integer)
        Dim iNames(100) As Integer
        Dim sr As StreamReader = New StreamReader(sInputFile)
        Dim sReadLine As String
        iClasses = 0
        iRows = 0
        sReadLine = sr.ReadLine()
        While Not sReadLine Is Nothing AndAlso sReadLine.IndexOf("<-- classified as") < 0
            sReadLine = sr.ReadLine()
        End While
        If sReadLine Is Nothing Then
            sr.Close()
            Exit Sub
        End If

        ' In "   a   b   <-- classified as", " a " is found at 2, so the width is 4. iNames(k) =
        ' 4k is where column k+1 starts, and the loop stops at 12, past the arrow at 11, leaving 2
        ' classes.
        iNames(1) = sReadLine.IndexOf(" a ")
        Dim iSubEnd As Integer
        Dim sParts() As String
        If iNames(1) > 0 Then
            iNames(1) += 2
            iSubEnd = sReadLine.IndexOf("<-- classified as")
            iClasses = 1
            While iNames(iClasses) < iSubEnd
                iClasses += 1
                iNames(iClasses) = iNames(iClasses - 1) + iNames(1)
            End While
            iClasses -= 1
        Else
            sParts = sReadLine.Split(vbTab.ToCharArray)
            ' The number of tabs is used as the class count, e.g. "a<tab>b<tab><-- classified as"
            ' gives 2.
            iClasses = UBound(sParts)
        End If

        ReDim iConfusion(iClasses, iClasses)
        Dim iTotal As Integer
        Dim iRow As Integer
        While Not sReadLine Is Nothing AndAlso iRow < iClasses
            sReadLine = sr.ReadLine()
            If sReadLine Is Nothing Then Exit While
            iRow += 1
            sParts = sReadLine.Split(vbTab.ToCharArray)
            For iColumn As Integer = 1 To iClasses
                If iNames(1) > 0 Then
                    ' Column iColumn is the iNames(1)-wide slice starting at iNames(iColumn - 1).
                    ' iNames(0) is 0, so the first column starts at the beginning of the line.
                    iConfusion(iRow, iColumn) = CInt(Val(sReadLine.Substring(iNames(iColumn - 1), iNames(1))))
                Else
                    iConfusion(iRow, iColumn) = CInt(Val(sParts(iColumn - 1)))
                End If
                iTotal += iConfusion(iRow, iColumn)
            Next iColumn
        End While
        sr.Close()
        ' One slot per counted case, plus the unused slot 0.
        ReDim iCorrect(iTotal), iPredicted(iTotal)

        For iClassCorrect As Integer = 1 To iClasses
            For iClassPredicted As Integer = 1 To iClasses
                ' Pairs come out grouped by actual class, then by predicted class. iRows ends
                ' equal to iTotal.
                For iCount As Integer = 1 To iConfusion(iClassCorrect, iClassPredicted)
                    iRows += 1
                    iCorrect(iRows) = iClassCorrect
                    iPredicted(iRows) = iClassPredicted
                Next
            Next
        Next

    End Sub


End Module
