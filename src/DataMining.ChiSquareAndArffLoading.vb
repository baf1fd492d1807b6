' Mines tab-separated text files and ARFF data files. One path reads a category list and a raw
' text file, counts how many texts of each category contain each distinct lower-cased word, and
' writes those counts with a per-category 2x2 chi-squared score to a tab-separated report. The
' ARFF loaders first make a counting pass to size their arrays, then reopen the file and pass one
' reader first to the attribute loader and then to a data loader. The data loader fills a dense
' attribute-by-row matrix, up to four such matrices when one would be too large, or parallel
' arrays of non-zero values. SaveARFF writes a dense matrix back out in ARFF form.
Partial Module DataMining

    Sub CalculateChiSqAndFreqOfColNByColMCategories(ByRef sRawDataFile As String, ByRef sCatFile As String, ByVal iTextCol As Integer, ByVal iCatCol As Integer, ByVal iMinTextsToPrintWord As Integer, ByRef sSaveFile As String)
        'Note 2 files, 1) raw data file (likely split into sentence per line) and 2) list of categories
        'Assumes cats in iCatCol matches to those listed one per row in sCatFile
        Dim iCatIndex As Integer
        ' Highest 0-based column index a line must reach; lines with fewer tab-separated fields
        ' are skipped. It is computed before the two column numbers below are turned from 1-based
        ' into 0-based.
        Dim iMinCol As Integer = Math.Max(iTextCol, iCatCol) - 1
        Dim sCategories() As String
        Dim iCategoryCount As Integer
        ReadLinesIntoArray(sCatFile, sCategories, iCategoryCount)
        iTextCol = iTextCol - 1
        iCatCol = iCatCol - 1
        ' Texts per category, indexed by the 1-based position that i_FindLineInArray returns; slot
        ' 0 is unused.
        Dim iCatFreq(iCategoryCount + 1) As Integer

        ' Initial capacity of the word tables, doubled when full. The position returned by
        ' i_GetTriePositionForString is the word column of iWordCatCount, whose rows are
        ' categories.
        Dim iWordSize As Integer = 10000000
        Dim sWord(iWordSize) As String
        Dim iWordNext(iWordSize) As Integer
        Dim iWordLast(iWordSize) As Integer
        Dim iWordCatCount(iCategoryCount, iWordSize) As Integer
        Dim iWordCount As Integer

        Dim srRaw As System.IO.StreamReader = New System.IO.StreamReader(sRawDataFile, System.Text.Encoding.UTF8)
        Dim sLine As String

        ' The first line is a header and is discarded without being counted.
        sLine = srRaw.ReadLine 'header line
        sLine = srRaw.ReadLine
        While Not sLine Is Nothing
            Dim sLineSplit() As String = sLine.Split(vbTab)

            If UBound(sLineSplit) >= iMinCol Then
                ' The category field is compared exactly, so it must equal a trimmed, non-blank
                ' line of the category file; a field with no match gives -1 and the line
                ' contributes nothing.
                iCatIndex = i_FindLineInArray(sLineSplit(iCatCol), sCategories, iCategoryCount)
                If iCatIndex > 0 Then 'i.e. we have a category for this line
                    Dim sWordsOnLine() As String
                    Dim iWordCountOnLine As Integer
                    ' Declared inside the loop without an initializer, these keep their values
                    ' between iterations in VB, so the word buffer allocated for the first line is
                    ' reused for later lines.
                    Dim iWordsOnLineMax As Integer
                    SplitLineIntoUniqueWordList(sLineSplit(iTextCol), sWordsOnLine, iWordCountOnLine, iWordsOnLineMax)
                    ' A text with no letters adds nothing to its category total, which keeps
                    ' iCatFreq consistent with the word counts used as chi-squared cells.
                    If iWordCountOnLine > 0 Then
                        iCatFreq(iCatIndex) += 1
                    End If
                    For i As Integer = 1 To iWordCountOnLine
                        ' The capacity check runs before each lookup so there is room if the word
                        ' becomes a new entry. All four tables grow together because they share
                        ' one index, and ReDim Preserve on the 2-D table may change only its last
                        ' dimension, which is the word dimension.
                        If iWordSize = iWordCount Then
                            iWordSize = iWordSize * 2
                            ReDim Preserve iWordCatCount(iCategoryCount, iWordSize)
                            ReDim Preserve sWord(iWordSize)
                            ReDim Preserve iWordNext(iWordSize)
                            ReDim Preserve iWordLast(iWordSize)
                        End If
                        ' Words are unique within a line, so each cell counts the texts of that
                        ' category containing the word, not its occurrences.
                        iWordCatCount(iCatIndex, i_GetTriePositionForString(sWordsOnLine(i), sWord, iWordNext, iWordLast, iWordCount, True)) += 1
                    Next
                End If
            End If
            sLine = srRaw.ReadLine
        End While
        srRaw.Close()

        SaveCategoryFrequenciesAndChiSq(iWordCatCount, iCatFreq, sWord, iWordCount, sCategories, iCategoryCount, iMinTextsToPrintWord, sSaveFile)

    End Sub

    ''' <summary>
    ''' Writes a header row, then a CAT TOTAL row of texts per category with blank chi-squared
    ''' cells, then one row for each word found in at least iMinTextsToPrintWord texts.
    ''' </summary>
    Private Sub SaveCategoryFrequenciesAndChiSq(ByRef iWordCatCount As Integer(,), ByRef iCategoryFreq() As Integer, ByRef sWord() As String, ByVal iWordCount As Integer, ByRef sCategories() As String, ByVal iCategoryCount As Integer, ByVal iMinTextsToPrintWord As Integer, ByRef sSaveFile As String)
        Dim iTotalCat As Integer
        Dim fChi As Single
        Dim swOut As IO.StreamWriter = New IO.StreamWriter(sSaveFile)
        Dim iCat, iWord As Integer

        swOut.Write("Word")
        For i As Integer = 1 To iCategoryCount
            swOut.Write(vbTab + sCategories(i))
        Next
        For i As Integer = 1 To iCategoryCount
            swOut.Write(vbTab + sCategories(i) + "_chisq")
        Next
        swOut.WriteLine()
        swOut.Write("CAT TOTAL")
        For i As Integer = 1 To iCategoryCount
            swOut.Write(vbTab & iCategoryFreq(i))
            iTotalCat += iCategoryFreq(i)
        Next
        For i As Integer = 1 To iCategoryCount
            swOut.Write(vbTab)
        Next
        swOut.WriteLine()
        For iWord = 1 To iWordCount
            Dim iTextsContainingWord As Integer = 0
            For iCat = 1 To iCategoryCount
                ' Each text has exactly one category, so this sum is the number of texts
                ' containing the word.
                iTextsContainingWord = iTextsContainingWord + iWordCatCount(iCat, iWord)
            Next
            If iTextsContainingWord >= iMinTextsToPrintWord Then
                swOut.Write(sWord(iWord))
                For iCat = 1 To iCategoryCount
                    swOut.Write(vbTab + CStr(iWordCatCount(iCat, iWord)))
                Next
                For iCat = 1 To iCategoryCount
                    ' Builds the 2x2 table of word against category: a = texts in the category
                    ' with the word, b = in the category without it, c = outside it with the word,
                    ' d = outside it without the word. Example: 100 texts, 20 in the category, and
                    ' the word in 10 texts of which 6 are in the category gives a=6, b=14, c=4,
                    ' d=100-20-10+6=76.
                    fChi = f_ChiSq(iWordCatCount(iCat, iWord), iCategoryFreq(iCat) - iWordCatCount(iCat, iWord), iTextsContainingWord - iWordCatCount(iCat, iWord), iTotalCat - iCategoryFreq(iCat) - iTextsContainingWord + iWordCatCount(iCat, iWord))
                    swOut.Write(vbTab + Format(fChi, "0.000"))
                Next
                swOut.WriteLine()
            End If
        Next
        swOut.Close()
    End Sub

    ''' <summary>
    ''' Pearson chi-squared for a 2x2 table, where each expected count is its row total times its
    ''' column total over N. Continuing the example, the expectations are 2, 18, 8 and 72. Because 2
    ''' &lt; 5 the corrected form applies: 3.5²/2 + 3.5²/18 + 3.5²/8 + 3.5²/72 ≈ 8.51.
    ''' </summary>
    Function f_ChiSq(ByRef iAo As Integer, ByRef iBo As Integer, ByRef iCo As Integer, ByRef iDo As Integer) As Single
        'Returns the Chi-Squared score for a Neyman's 2-cell measure with 1-df
        'Equation (4) page 18

        Dim fEa, fEb, fEc, fEd As Single     'expected frequencies from zeros
        Dim fA, fB, fC, fD As Single         'Input variables
        Dim fTotalCases As Single
        Dim fYates As Single

        fA = iAo : fB = iBo : fC = iCo : fD = iDo    'Assign input values to these variables

        'find total cases
        fTotalCases = iAo + iBo + iCo + iDo

        'find expectations
        fEa = (fA + fB) * (fA + fC) / (fTotalCases)
        fEb = (fA + fB) * (fB + fD) / (fTotalCases)
        fEc = (fC + fD) * (fA + fC) / (fTotalCases)
        fEd = (fC + fD) * (fB + fD) / (fTotalCases)

        'Yates' correction for frequencies in 2-cell measures
        If fEa = 0 Then Return 0
        ' A zero expectation comes from an empty row or column, for example a word present in
        ' every text. It makes the score 0 instead of dividing by zero.
        If fEb = 0 Then Return 0
        If fEc = 0 Then Return 0
        If fEd = 0 Then Return 0
        ' fYates acts only as a flag. Any expectation below 5 switches to the corrected formula,
        ' which subtracts a fixed 0.5 from each absolute deviation.
        If fEa < 5 Then
            fYates = 0.5
        ElseIf fEb < 5 Then
            fYates = 0.5
        ElseIf fEc < 5 Then
            fYates = 0.5
        ElseIf fEd < 5 Then
            fYates = 0.5
        End If
        If fYates > 0 Then
            Return ((Math.Abs(fEa - fA) - 0.5) ^ 2) / fEa + ((Math.Abs(fEb - fB) - 0.5) ^ 2) / fEb + ((Math.Abs(fEc - fC) - 0.5) ^ 2) / fEc + ((Math.Abs(fEd - fD) - 0.5) ^ 2) / fEd   'Yates score with correction
        Else
            Return ((fEa - fA) ^ 2) / fEa + ((fEb - fB) ^ 2) / fEb + ((fEc - fC) ^ 2) / fEc + ((fEd - fD) ^ 2) / fEd   'Chi-Squared score for a Neyman's 2-cell measure with 1-df
        End If
        'Returns Chi-Squared score for a Neyman's 2-cell measure with 1-df
    End Function

    ''' <summary>
    ''' Collects the distinct words of a line into sWordList from index 1. A word is a maximal run
    ''' of Char.IsLetter characters, lower-cased, so digits, apostrophes and punctuation split
    ''' words: "Don't, the The" yields don, t, the.
    ''' </summary>
    Private Sub SplitLineIntoUniqueWordList(ByRef sLine As String, ByRef sWordList() As String, ByRef iWordListCount As Integer, ByRef iWordListMax As Integer)
        Dim i, iFound, j, iStartPos As Integer
        Dim s As String

        ' A buffer is created only when the caller's capacity is zero; otherwise the earlier
        ' buffer is reused and only the count is reset.
        If iWordListMax = 0 Then
            iWordListMax = 1000
            ReDim sWordList(iWordListMax)
        End If
        iWordListCount = 0
        iStartPos = -1
        For i = 0 To sLine.Length - 1
            If Char.IsLetter(sLine(i)) Then
                If iStartPos < 0 Then iStartPos = i
            ElseIf iStartPos >= 0 Then
                j = i - 1
                s = sLine.Substring(iStartPos, j - iStartPos + 1).ToLower
                ' Linear duplicate check: Exit For leaves iFound at the match, while no match
                ' leaves it at iWordListCount + 1, the value tested next.
                For iFound = 1 To iWordListCount
                    If s = sWordList(iFound) Then Exit For
                Next
                If iFound = iWordListCount + 1 Then
                    If iWordListCount = iWordListMax Then
                        iWordListMax = iWordListMax * 2
                        ReDim Preserve sWordList(iWordListMax)
                    End If
                    iWordListCount = iWordListCount + 1
                    sWordList(iWordListCount) = s
                End If
                iStartPos = -1
            End If
        Next i
        ' A word that runs to the end of the line has no closing non-letter, so it is added here
        ' with the same duplicate check.
        If iStartPos >= 0 Then
            s = sLine.Substring(iStartPos).ToLower
            For iFound = 1 To iWordListCount
                If s = sWordList(iFound) Then Exit For
            Next
            If iFound = iWordListCount + 1 Then
                If iWordListCount = iWordListMax Then
                    iWordListMax = iWordListMax * 2
                    ReDim Preserve sWordList(iWordListMax)
                End If
                iWordListCount = iWordListCount + 1
                sWordList(iWordListCount) = s
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the first exact, case-sensitive match. The function name
    ''' itself serves as the loop counter, so Exit Function returns the current position.
    ''' </summary>
    Private Function i_FindLineInArray(ByRef sLine As String, ByRef sArray() As String, ByVal iArrayCount As Integer) As Integer
        'Output: either -1 if line not found or number of row if the line is found in an array
        For i_FindLineInArray = 1 To iArrayCount
            If sArray(i_FindLineInArray) = sLine Then Exit Function
        Next
        i_FindLineInArray = -1
    End Function

    Private Sub ReadLinesIntoArray(ByRef sFile As String, ByRef sLineList() As String, ByRef iLineListCount As Integer)
        ' The array is sized from i_CountLinesInFile plus slack. Kept lines are trimmed and stored
        ' from index 1, so blank or whitespace-only lines are dropped and iLineListCount can be
        ' smaller than the file's line count.
        ReDim sLineList(i_CountLinesInFile(sFile) + 2)
        iLineListCount = 0
        Dim sLine As String

        Dim srIn As New IO.StreamReader(sFile)
        sLine = srIn.ReadLine
        While Not sLine Is Nothing
            If sLine <> "" Then
                sLine = sLine.Trim
                If sLine <> "" Then
                    iLineListCount += 1
                    sLineList(iLineListCount) = sLine
                End If
            End If
            sLine = srIn.ReadLine
        End While
        srIn.Close()
        ' Lets Windows Forms process pending messages after the file pass.
        Application.DoEvents()
    End Sub

    Private Sub CountArffAttributesAndDataLines(ByRef sArffFile As String, ByRef iAttributesCount As Integer, ByRef iDataCount As Integer)
        'Speed checked
        Dim sLine As String
        Dim bData As Boolean = False
        iDataCount = 0
        iAttributesCount = 0

        Dim srIn As IO.StreamReader
        srIn = New IO.StreamReader(sArffFile)
        sLine = srIn.ReadLine
        While Not sLine Is Nothing
            If sLine.Length > 1 Then
                'check first two letters for a data tag
                If bData Then
                    iDataCount += 1
                ElseIf sLine.Substring(0, 2) = "@a" Then
                    iAttributesCount += 1
                ElseIf sLine.Substring(0, 2) = "@d" Then
                    bData = True
                End If
            End If
            sLine = srIn.ReadLine
        End While
        srIn.Close()
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Loads a dense ARFF file into iData(attribute, row), sized by the counting pass.
    ''' </summary>
    Private Sub LoadARFF(ByRef sArffFile As String, ByRef sHeader As String, ByRef sAttributes() As String, ByRef iAttributesLessPtr() As Integer, ByRef iAttributesMorePtr() As Integer, ByRef iAttributesCount As Integer, ByRef iData(,) As Integer, ByRef iDataCount As Integer)
        'Speed checked
        CountArffAttributesAndDataLines(sArffFile, iAttributesCount, iDataCount)
        ReDim sAttributes(iAttributesCount)
        ReDim iAttributesLessPtr(iAttributesCount)
        ReDim iAttributesMorePtr(iAttributesCount)
        Dim iLinesSkippedAtStart As Integer

        ' A failed allocation shows a message, and End stops the whole application. The counts are
        ' zeroed only after a successful allocation, so the loaders below start from zero.
        Try
            ReDim iData(iAttributesCount, iDataCount)
            iAttributesCount = 0
            iDataCount = 0
        Catch ex As Exception
            MsgBox("Error! File " & sArffFile & " too big to load.")
            End
        End Try

        ' Both loaders share one reader, so the data loader continues from wherever the attribute
        ' loader stops reading; the calls must stay in this order.
        Dim srArff As IO.StreamReader = New IO.StreamReader(sArffFile)
        LoadArffAttributes(srArff, sHeader, sAttributes, iAttributesLessPtr, iAttributesMorePtr, iAttributesCount, iLinesSkippedAtStart)
        LoadArffData(srArff, iAttributesCount, iData, iDataCount)
        srArff.Close()
    End Sub

    ''' <summary>
    ''' Sparse variant: stores each non-zero value with its row and attribute in parallel arrays
    ''' instead of a full matrix.
    ''' </summary>
    Private Sub LoadARFFSparse(ByRef sArffFile As String, ByRef sHeader As String, ByRef sAttributes() As String, ByRef iAttributesLessPtr() As Integer, ByRef iAttributesMorePtr() As Integer, ByRef iAttributesCount As Integer, ByRef iNonZeroData() As Integer, ByRef iNonZeroDataRow() As Integer, ByRef iNonZeroDataAttribute() As Integer, ByRef iNonZeroDataAttributeIndex() As Integer, ByRef iNonZeroDataCount As Integer)
        'Speed checked (at least top level)
        'for sparse arff format, only stores non-zero data 
        CountArffAttributesAndNonZeroData(sArffFile, iAttributesCount, iNonZeroDataCount)
        ReDim sAttributes(iAttributesCount)
        ReDim iAttributesLessPtr(iAttributesCount)
        ReDim iAttributesMorePtr(iAttributesCount)

        ' Adds one spare slot beyond the counted non-zero values; stored entries start at index 1.
        iNonZeroDataCount += 1
        Dim iLinesSkippedAtStart As Integer
        'NOTE SOME predictive power added from code that fills the zero slot
        'Shouldn't have to use this line, but otherwise there is a data reading bug with blanks filling value zero
        Try
            ReDim iNonZeroData(iNonZeroDataCount)
            ReDim iNonZeroDataRow(iNonZeroDataCount)
            ReDim iNonZeroDataAttribute(iNonZeroDataCount)
            ReDim iNonZeroDataAttributeIndex(iNonZeroDataCount)
            iAttributesCount = 0
            iNonZeroDataCount = 0
        Catch ex As Exception
            MsgBox("Error! File " & sArffFile & " too big to load.")
            End
        End Try

        Dim srArff As IO.StreamReader = New IO.StreamReader(sArffFile)
        LoadArffAttributes(srArff, sHeader, sAttributes, iAttributesLessPtr, iAttributesMorePtr, iAttributesCount, iLinesSkippedAtStart)
        LoadArffDataSparse(srArff, iAttributesCount, iNonZeroData, iNonZeroDataRow, iNonZeroDataAttribute, iNonZeroDataAttributeIndex, iNonZeroDataCount)
        srArff.Close()
    End Sub

    ''' <summary>
    ''' Each non-blank line is one row, numbered from 1, and must have exactly iAttributeCount
    ''' comma-separated fields or the application ends. Val parses each field and CInt rounds it, so
    ''' "?" or text gives 0 and "2.6" gives 3; only non-zero results are stored.
    ''' </summary>
    Sub LoadArffDataSparse(ByRef srArff As IO.StreamReader, ByVal iAttributeCount As Integer, ByRef iNonZeroData() As Integer, ByRef iNonZeroDataRow() As Integer, ByRef iNonZeroDataAttribute() As Integer, ByRef iNonZeroDataAttributeIndex() As Integer, ByRef iNonZeroDataCount As Integer)
        'assume that index starts from zero
        Dim iRowCount, iAtt, iVal As Integer
        Dim sLine As String
        Dim sSplit() As String
        iNonZeroDataCount = 0

        Try
            sLine = srArff.ReadLine()
            While Not sLine Is Nothing
                If sLine <> "" Then
                    iRowCount += 1
                    sSplit = sLine.Split(",")

                    If UBound(sSplit, 1) <> iAttributeCount - 1 Then
                        MsgBox("Error reading data row " & iRowCount & " because " & UBound(sSplit, 1) + 1 & " cols in data when expecting " & iAttributeCount, , "LoadArffDataSparse")
                        End
                    End If

                    For iAtt = 1 To iAttributeCount
                        iVal = CInt(Val(sSplit(iAtt - 1)))
                        If iVal <> 0 Then
                            iNonZeroDataCount += 1
                            iNonZeroData(iNonZeroDataCount) = iVal
                            iNonZeroDataRow(iNonZeroDataCount) = iRowCount
                            iNonZeroDataAttribute(iNonZeroDataCount) = iAtt
                            ' Starts as the entry's own position. iNonZeroData is not among the
                            ' arrays passed to the sort below, so it keeps its read order.
                            iNonZeroDataAttributeIndex(iNonZeroDataCount) = iNonZeroDataCount
                        End If
                    Next
                End If
                sLine = srArff.ReadLine()
            End While

            ' The sort covers entries 1 to iNonZeroDataCount only.
            QuickSortNumbersWithNumbersViaIndex(iNonZeroDataAttribute, iNonZeroDataRow, iNonZeroDataAttributeIndex, 1, iNonZeroDataCount)
        Catch e As Exception
            ' Any parse or indexing error ends the application, reporting the attribute index
            ' being read.
            MsgBox("Error reading data at col " & iAtt & vbCrLf & e.Message, , "LoadArffDataSparse")
            End
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same tag rules as CountArffAttributesAndDataLines, but counts comma-separated
    ''' fields whose Val is non-zero, giving the size for the sparse arrays.
    ''' </summary>
    Private Sub CountArffAttributesAndNonZeroData(ByRef sArffFile As String, ByRef iAttributesCount As Integer, ByRef iNonZeroDataCount As Integer)
        'Speed checked
        Dim i As Integer
        Dim sLine As String
        Dim bData As Boolean = False
        Dim sSplit() As String
        iNonZeroDataCount = 0
        iAttributesCount = 0

        Dim srIn As IO.StreamReader
        srIn = New IO.StreamReader(sArffFile)
        sLine = srIn.ReadLine
        While Not sLine Is Nothing
            If sLine.Length > 1 Then
                'check first two letters for a data tag
                If bData Then
                    sSplit = sLine.Split(",")
                    For i = 0 To UBound(sSplit)
                        If Val(sSplit(i)) <> 0 Then
                            iNonZeroDataCount += 1
                        End If
                    Next
                ElseIf sLine.Substring(0, 2) = "@a" Then
                    iAttributesCount += 1
                ElseIf sLine.Substring(0, 2) = "@d" Then
                    bData = True
                End If
            End If
            sLine = srIn.ReadLine

        End While
        srIn.Close()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Works like LoadARFF, but when one matrix would reach 2^32-1 cells it spreads the rows over
    ''' up to four matrices that share one maximum row bound.
    ''' </summary>
    Private Sub LoadARFF_Multi(ByRef sArffFile As String, ByRef sHeader As String, ByRef sAttributes() As String, ByRef iAttributesLessPtr() As Integer, ByRef iAttributesMorePtr() As Integer, ByRef iAttributesCount As Integer, ByRef iData1(,) As Integer, ByRef iData2(,) As Integer, ByRef iData3(,) As Integer, ByRef iData4(,) As Integer, ByRef iDataCount1 As Integer, ByRef iDataCount2 As Integer, ByRef iDataCount3 As Integer, ByRef iDataCount4 As Integer, ByRef iDataCountAll As Integer)
        'Speed checked (especially ReDim calls)
        iDataCount1 = 0
        iDataCount2 = 0
        iDataCount3 = 0
        iDataCount4 = 0

        CountArffAttributesAndDataLines(sArffFile, iAttributesCount, iDataCountAll)
        ReDim sAttributes(iAttributesCount)
        ReDim iAttributesLessPtr(iAttributesCount)
        ReDim iAttributesMorePtr(iAttributesCount)

        ' The cell count is computed in Double so the product cannot overflow Integer.
        Dim dbAttributesCount As Double = iAttributesCount
        Dim dbDataCountAll As Double = iDataCountAll
        Dim dbMaxData As Double = 2 ^ 32 - 1   '4294967295;
        Dim iDataCount2Final As Integer
        Dim iLinesSkippedAtStart As Integer
        If ((dbAttributesCount + 1) * (dbDataCountAll + 1) < dbMaxData) Then
            Try
                ReDim iData1(iAttributesCount, iDataCountAll)
                iAttributesCount = 0
            Catch ex As Exception
                MsgBox("Error! File " & sArffFile & " too big to load." & vbCrLf & ex.Message)
                End
            End Try
        Else
            ' Largest row bound that keeps one block under the limit. Example: 999 attributes give
            ' Int(4294967295/1000) = 4294967, minus 1 = 4294966. With 10,000,000 rows, block 2 is
            ' capped at 4294966, block 3 gets 1,410,068 and block 4 gets 0.
            Dim iDataCount1Final As Integer = CInt(Int(dbMaxData / (iAttributesCount + 1)) - 1)
            Try
                ReDim iData1(iAttributesCount, iDataCount1Final)
            Catch ex As Exception
                MsgBox("System error with ReDim iData1(iAttributesCount, iDataCount1Final) on File " & sArffFile & vbCrLf & ex.Message)
                End
            End Try

            iDataCount2Final = iDataCountAll - iDataCount1Final
            If iDataCount2Final > iDataCount1Final Then iDataCount2Final = iDataCount1Final
            Try
                ReDim iData2(iAttributesCount, iDataCount2Final)
            Catch ex As Exception
                MsgBox("System error with ReDim iData2(iAttributesCount, iDataCount2Final) on File " & sArffFile & vbCrLf & ex.Message)
                End
            End Try

            Dim iDataCount3Final As Integer = iDataCountAll - iDataCount1Final - iDataCount2Final
            If iDataCount3Final > iDataCount1Final Then iDataCount3Final = iDataCount1Final
            Try
                ReDim iData3(iAttributesCount, iDataCount3Final)
            Catch ex As Exception
                MsgBox("System error with ReDim iData3(iAttributesCount, iDataCount3Final) on File " & sArffFile & vbCrLf & ex.Message)
                End
            End Try

            Dim iDataCount4Final As Integer = iDataCountAll - iDataCount1Final - iDataCount2Final - iDataCount3Final
            ' Rows beyond four blocks cannot be held, so the application ends.
            If iDataCount4Final > iDataCount1Final Then
                MsgBox("Too much data to load.")
                End
            End If
            Try
                ReDim iData4(iAttributesCount, iDataCount4Final)
            Catch ex As Exception
                MsgBox("System error with ReDim iData4(iAttributesCount, iDataCount4Final) on File " & sArffFile & vbCrLf & ex.Message)
                End
            End Try
            iAttributesCount = 0
        End If

        Dim srArff As IO.StreamReader = New IO.StreamReader(sArffFile)
        LoadArffAttributes(srArff, sHeader, sAttributes, iAttributesLessPtr, iAttributesMorePtr, iAttributesCount, iLinesSkippedAtStart)
        ' iDataCount2Final stays 0 when everything fits in one block, and that selects the
        ' single-array loader.
        If iDataCount2Final = 0 Then
            LoadArffData(srArff, iAttributesCount, iData1, iDataCount1)
        Else
            LoadArffData_Multi(srArff, iAttributesCount, iData1, iDataCount1, iData2, iDataCount2, iData3, iDataCount3, iData4, iDataCount4)
        End If
        srArff.Close()
    End Sub


    Private Sub SaveARFF(ByRef sHeader As String, ByRef sAttributes() As String, ByRef iAttributesCount As Integer, ByRef iDataValue(,) As Integer, ByRef iDataCount As Integer, ByRef sArffFile As String)
        'iDataValue is data values
        'iDataCount is instance count
        'iAttributesCount is feature count

        Dim i, iDataPoint As Integer
        Dim swArff As IO.StreamWriter
        swArff = New IO.StreamWriter(sArffFile)
        If Not sHeader Is Nothing AndAlso sHeader <> "" Then swArff.WriteLine(sHeader)
        swArff.WriteLine(sAttributes(0))
        For i = 1 To iAttributesCount
            swArff.WriteLine(sAttributes(i))
        Next
        swArff.WriteLine("@data")
        For iDataPoint = 1 To iDataCount
            For i = 1 To iAttributesCount - 1
                swArff.Write(CStr(iDataValue(i, iDataPoint)) & ",")
            Next i
            swArff.WriteLine(iDataValue(iAttributesCount, iDataPoint))
        Next
        swArff.Close()
    End Sub

End Module
