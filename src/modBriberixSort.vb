''' <summary>
''' Sorts arrays in place with recursive quicksorts over integers, singles, doubles, strings and
''' dates. A sort either reorders the key array itself, carries one or two parallel arrays through
''' the same swaps, or reorders only an index array that points into a data array it leaves alone.
''' Every sort takes inclusive bounds l and r, so callers that keep data from element 1 leave
''' element 0 alone by passing l = 1. Other routines build on these sorts: shuffling by random keys,
''' ranking with averaged ties, printing frequency lists, inverting permutations, listing files and
''' checking or rewriting a sorted text file. A binary search finds strings in a list ordered
''' through an index.
''' </summary>
Module modBriberixSort

    ''' <summary>
    ''' Ascending sort of iArray(l..r) by Hoare-style partitioning around the middle element's
    ''' value, followed by recursion on the two sides.
    ''' </summary>
    Public Sub QuickSortNumbers(ByRef iArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Starts with iArray(0) only treated as the start if l is set to 0

        Dim i, j, itemp As Integer
        i = l
        j = r

        ' The / operator yields a Double that is converted back with banker's rounding, so l=1,
        ' r=4 gives 2.5 → 2 and l=1, r=6 gives 3.5 → 4, always inside l..r. The pivot value is
        ' copied into x, so later swaps that move that slot do not change what is compared
        ' against.
        Dim x As Integer = iArray((l + r) / 2)
        Do While i <= j
            ' The i < r and j > l tests stop each scan at the edge of the range. An element equal
            ' to x stops the scan.
            Do While iArray(i) < x And i < r
                i = i + 1
            Loop
            Do While x < iArray(j) And j > l
                j = j - 1
            Loop

            ' Elements equal to the pivot are swapped too and both pointers advance, so runs of
            ' duplicates still split near the middle.
            If i <= j Then
                itemp = iArray(i)
                iArray(i) = iArray(j)
                iArray(j) = itemp
                i = i + 1
                j = j - 1
            End If
        Loop

        ' After the loop j < i, l..j holds values <= x and i..r holds values >= x. Recursion
        ' happens only for sub-ranges of two or more elements. l and r are ByRef but never
        ' assigned here, so passing the caller's j and i leaves them unchanged.
        If l < j Then QuickSortNumbers(iArray, l, j)
        If i < r Then QuickSortNumbers(iArray, i, r)
    End Sub

    ''' <summary>
    ''' Same partition scheme for strings, ordered by StrComp. Binary compares character codes, so
    ''' "Z" sorts before "a". Text ignores case. The chosen compare type is passed down every
    ''' recursion.
    ''' </summary>
    Public Sub QuickSortStrings(ByRef sArray() As String, ByRef l As Integer, ByRef r As Integer, Optional ByRef vbCompareType As Integer = CompareMethod.Binary)
        Dim i, j As Integer
        Dim stemp As String
        i = l
        j = r

        Dim x As String = sArray((l + r) / 2)
        Do While i <= j
            ' StrComp returning -1 means strictly less, so equal strings stop the scan just as in
            ' the integer version.
            Do While StrComp(sArray(i), x, vbCompareType) = -1 And i < r
                i = i + 1
            Loop
            Do While StrComp(x, sArray(j), vbCompareType) = -1 And j > l
                j = j - 1
            Loop

            If i <= j Then
                stemp = sArray(i)
                sArray(i) = sArray(j)
                sArray(j) = stemp
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortStrings(sArray, l, j, vbCompareType)
        If i < r Then QuickSortStrings(sArray, i, r, vbCompareType)

    End Sub


    ''' <summary>
    ''' Binary-ordered string sort in which every swap also swaps the same two positions of iArray,
    ''' so iArray(k) stays paired with sArray(k). iArray must be at least as long as sArray over
    ''' l..r.
    ''' </summary>
    Public Sub QuickSortStringsWithNumbers(ByRef sArray() As String, ByRef iArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Sorts Strings but retains links with numbers numbers
        Dim i, iTemp, j As Integer
        Dim sTemp As String
        i = l
        j = r

        Dim sX As String = sArray((l + r) / 2)
        Do While i <= j
            Do While StrComp(sArray(i), sX, CompareMethod.Binary) = -1 And i < r
                i = i + 1
            Loop
            Do While StrComp(sX, sArray(j), CompareMethod.Binary) = -1 And j > l
                j = j - 1
            Loop

            If i <= j Then
                sTemp = sArray(i)
                iTemp = iArray(i)
                sArray(i) = sArray(j)
                iArray(i) = iArray(j)
                sArray(j) = sTemp
                iArray(j) = iTemp
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortStringsWithNumbers(sArray, iArray, l, j)
        If i < r Then QuickSortStringsWithNumbers(sArray, iArray, i, r)

    End Sub

    ''' <summary>
    ''' sArray is never moved. Comparisons read sArray(iIndexArray(k)). On return, iIndexArray(l..r)
    ''' lists the positions of sArray in ascending binary order. The caller must fill iIndexArray
    ''' with valid positions first, usually the identity l..r.
    ''' </summary>
    Public Sub QuickSortStringsViaIndex(ByRef sArray() As String, ByRef iIndexArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Sorts an index reference to Strings
        Dim i, iTemp, j As Integer
        i = l
        j = r

        Dim sX As String = sArray(iIndexArray((l + r) / 2))
        Do While i <= j
            Do While StrComp(sArray(iIndexArray(i)), sX, CompareMethod.Binary) = -1 And i < r
                i = i + 1
            Loop
            Do While StrComp(sX, sArray(iIndexArray(j)), CompareMethod.Binary) = -1 And j > l
                j = j - 1
            Loop

            If i <= j Then
                iTemp = iIndexArray(i)
                iIndexArray(i) = iIndexArray(j)
                iIndexArray(j) = iTemp
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortStringsViaIndex(sArray, iIndexArray, l, j)
        If i < r Then QuickSortStringsViaIndex(sArray, iIndexArray, i, r)

    End Sub

    ''' <summary>
    ''' Despite the name, the &gt; comparisons sort iMainArray in descending order, largest first.
    ''' sArray is carried through each swap so that pairs stay together.
    ''' </summary>
    Public Sub QuickSortNumbersWithStrings(ByRef iMainArray() As Integer, ByRef sArray() As String, ByRef l As Integer, ByRef r As Integer)
        'Sorts the iMainArray Numbers but retains links with sstring
        Dim i, j As Integer
        Dim iTemp As Integer
        Dim sTemp As String
        i = l
        j = r

        Dim x As Integer = iMainArray((l + r) / 2)
        Do While i <= j
            ' Elements greater than the pivot count as belonging on the left, which is what makes
            ' the order descending.
            Do While iMainArray(i) > x And i < r
                i = i + 1
            Loop
            Do While x > iMainArray(j) And j > l
                j = j - 1
            Loop

            If i <= j Then
                sTemp = sArray(i)
                iTemp = iMainArray(i)
                sArray(i) = sArray(j)
                iMainArray(i) = iMainArray(j)
                sArray(j) = sTemp
                iMainArray(j) = iTemp
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortNumbersWithStrings(iMainArray, sArray, l, j)
        If i < r Then QuickSortNumbersWithStrings(iMainArray, sArray, i, r)
    End Sub

    ''' <summary>
    ''' Double overload with the same descending order and the same pairing of sArray.
    ''' </summary>
    Public Sub QuickSortNumbersWithStrings(ByRef fMainArray() As Double, ByRef sArray() As String, ByRef l As Integer, ByRef r As Integer)
        'Sorts the iMainArray Numbers but retains links with sstring
        Dim i, j As Integer
        Dim fTemp As Double
        Dim sTemp As String
        i = l
        j = r

        Dim x As Double = fMainArray((l + r) / 2)
        Do While i <= j
            Do While fMainArray(i) > x And i < r
                i = i + 1
            Loop
            Do While x > fMainArray(j) And j > l
                j = j - 1
            Loop

            If i <= j Then
                sTemp = sArray(i)
                fTemp = fMainArray(i)
                sArray(i) = sArray(j)
                fMainArray(i) = fMainArray(j)
                sArray(j) = sTemp
                fMainArray(j) = fTemp
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortNumbersWithStrings(fMainArray, sArray, l, j)
        If i < r Then QuickSortNumbersWithStrings(fMainArray, sArray, i, r)
    End Sub


    ''' <summary>
    ''' Ascending sort on iMainArray that uses iSecondArray as a tie-break key. Pairs are compared
    ''' lexicographically, so (3,2), (3,1), (1,5) end as (1,5), (3,1), (3,2). Both arrays are
    ''' swapped together.
    ''' </summary>
    Public Sub QuickSortNumbersWithNumbers(ByRef iMainArray() As Integer, ByRef iSecondArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Sorts the iMainArray Numbers but retains links with secondary numbers
        Dim i, j As Integer
        Dim iTempM, iTempS, iM, [iS] As Integer

        i = l
        j = r

        ' Both parts of the pivot pair are read from the same middle position before any swap, so
        ' they describe one real element.
        iM = iMainArray((l + r) / 2)
        [iS] = iSecondArray((l + r) / 2)

        Do While i <= j
            Do While (iMainArray(i) < iM Or (iMainArray(i) = iM And iSecondArray(i) < [iS])) And i < r
                i = i + 1
            Loop
            Do While (iM < iMainArray(j) Or (iMainArray(j) = iM And iSecondArray(j) > [iS])) And j > l
                j = j - 1
            Loop

            If i <= j Then
                iTempS = iSecondArray(i)
                iTempM = iMainArray(i)
                iSecondArray(i) = iSecondArray(j)
                iMainArray(i) = iMainArray(j)
                iSecondArray(j) = iTempS
                iMainArray(j) = iTempM
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortNumbersWithNumbers(iMainArray, iSecondArray, l, j)
        If i < r Then QuickSortNumbersWithNumbers(iMainArray, iSecondArray, i, r)
    End Sub
    ''' <summary>
    ''' Single overload with the same pair ordering. PermuteList relies on this overload because its
    ''' random keys are Single.
    ''' </summary>
    Public Sub QuickSortNumbersWithNumbers(ByRef fMainArray() As Single, ByRef iSecondArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Sorts the iMainArray Numbers but retains links with secondary numbers
        Dim i, j As Integer
        Dim fTempM As Single
        Dim iTempS, [iS] As Integer
        Dim fM As Single

        i = l
        j = r

        fM = fMainArray((l + r) / 2)
        [iS] = iSecondArray((l + r) / 2)

        Do While i <= j
            Do While (fMainArray(i) < fM Or (fMainArray(i) = fM And iSecondArray(i) < [iS])) And i < r
                i = i + 1
            Loop
            Do While (fM < fMainArray(j) Or (fMainArray(j) = fM And iSecondArray(j) > [iS])) And j > l
                j = j - 1
            Loop

            If i <= j Then
                iTempS = iSecondArray(i)
                fTempM = fMainArray(i)
                iSecondArray(i) = iSecondArray(j)
                fMainArray(i) = fMainArray(j)
                iSecondArray(j) = iTempS
                fMainArray(j) = fTempM
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortNumbersWithNumbers(fMainArray, iSecondArray, l, j)
        If i < r Then QuickSortNumbersWithNumbers(fMainArray, iSecondArray, i, r)
    End Sub

    ''' <summary>
    ''' Builds an identity index 1..iLastElement, sorts iFreq ascending with the index carried
    ''' along, then walks backward to print the largest frequencies first. iFreq is left reordered
    ''' for the caller. sArray is not moved; each word is reached through iIndex.
    ''' </summary>
    Public Sub PrintStringFrequencyArrayLargestFirst(ByRef iOutputFileNumber As Integer, ByRef sArray() As String, ByRef iFreq() As Integer, ByRef iLastElement As Integer, Optional ByRef iMinFrequencyToPrint As Integer = 0)

        Dim iIndex(iLastElement), iElement, iWord As Integer
        For iElement = 1 To iLastElement
            iIndex(iElement) = iElement
        Next
        ' Resolves to the Integer overload, so equal frequencies are ordered by ascending index.
        ' Walking backward therefore prints later words first among ties. For example, frequencies
        ' (3,5,3) for words 1..3 sort to pairs (3,1), (3,3), (5,2) and print as 5 word2, 3 word3,
        ' 3 word1.
        QuickSortNumbersWithNumbers(iFreq, iIndex, 1, iLastElement)
        For iElement = iLastElement To 1 Step -1
            'print descending order (largest frequency first)
            iWord = iIndex(iElement) 'find largest frequency
            ' Frequencies only fall from here on, so the first one below the minimum ends
            ' printing. The default of 0 prints every non-negative frequency.
            If iFreq(iElement) < iMinFrequencyToPrint Then Exit Sub
            ' Writes frequency, a tab and the word as one line to the file the caller has already
            ' opened under iOutputFileNumber.
            PrintLine(iOutputFileNumber, Format(iFreq(iElement)) & vbTab & sArray(iWord))
        Next

    End Sub

    ''' <summary>
    ''' Ascending sort by date in which only iIndexArray is reordered. Comparisons read
    ''' dArray(iIndexArray(k)).
    ''' </summary>
    Public Sub QuickSortDatesViaIndex(ByRef dArray() As Date, ByRef iIndexArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Sorts a date array based on an index
        Dim i, iTemp, j As Integer
        i = l
        j = r

        Dim dX As Date = dArray(iIndexArray((l + r) / 2))
        Do While i <= j
            Do While dArray(iIndexArray(i)) < dX And i < r
                i = i + 1
            Loop
            Do While dX < dArray(iIndexArray(j)) And j > l
                j = j - 1
            Loop

            If i <= j Then
                iTemp = iIndexArray(i)
                iIndexArray(i) = iIndexArray(j)
                iIndexArray(j) = iTemp
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortDatesViaIndex(dArray, iIndexArray, l, j)
        If i < r Then QuickSortDatesViaIndex(dArray, iIndexArray, i, r)

    End Sub

    ''' <summary>
    ''' Ascending integer sort through an index. iArray keeps its order, and afterwards
    ''' iIndexArray(l..r) gives the positions from smallest value to largest.
    ''' </summary>
    Public Sub QuickSortNumbersViaIndex(ByRef iArray() As Integer, ByRef iIndexArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Starts with iArray(0) only treated as the start if l is set to 0

        Dim i, j, itemp As Integer
        i = l
        j = r

        Dim x As Integer = iArray(iIndexArray((l + r) / 2))
        Do While i <= j
            Do While iArray(iIndexArray(i)) < x And i < r
                i = i + 1
            Loop
            Do While x < iArray(iIndexArray(j)) And j > l
                j = j - 1
            Loop

            If i <= j Then
                itemp = iIndexArray(i)
                iIndexArray(i) = iIndexArray(j)
                iIndexArray(j) = itemp
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortNumbersViaIndex(iArray, iIndexArray, l, j)
        If i < r Then QuickSortNumbersViaIndex(iArray, iIndexArray, i, r)
    End Sub
    ''' <summary>
    ''' Double overload of the index sort, so values are compared as Doubles.
    ''' </summary>
    Public Sub QuickSortNumbersViaIndex(ByRef fArray() As Double, ByRef iIndexArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Starts with fArray(0) only treated as the start if l is set to 0

        Dim i, j, itemp As Integer
        i = l
        j = r

        Dim x As Double = fArray(iIndexArray((l + r) / 2))
        Do While i <= j
            Do While fArray(iIndexArray(i)) < x And i < r
                i = i + 1
            Loop
            Do While x < fArray(iIndexArray(j)) And j > l
                j = j - 1
            Loop

            If i <= j Then
                itemp = iIndexArray(i)
                iIndexArray(i) = iIndexArray(j)
                iIndexArray(j) = itemp
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortNumbersViaIndex(fArray, iIndexArray, l, j)
        If i < r Then QuickSortNumbersViaIndex(fArray, iIndexArray, i, r)
    End Sub
    ''' <summary>
    ''' Descending index sort. The &gt; comparisons put the largest values first.
    ''' AssignRanksToListOfNumbers relies on this order.
    ''' </summary>
    Public Sub QuickSortNumbersDescendingViaIndex(ByRef iArray() As Integer, ByRef iIndexArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Starts with iArray(0) only treated as the start if l is set to 0

        Dim i, j, itemp As Integer
        i = l
        j = r

        Dim x As Integer = iArray(iIndexArray((l + r) / 2))
        Do While i <= j
            Do While iArray(iIndexArray(i)) > x And i < r
                i = i + 1
            Loop
            Do While x > iArray(iIndexArray(j)) And j > l
                j = j - 1
            Loop

            If i <= j Then
                itemp = iIndexArray(i)
                iIndexArray(i) = iIndexArray(j)
                iIndexArray(j) = itemp
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortNumbersDescendingViaIndex(iArray, iIndexArray, l, j)
        If i < r Then QuickSortNumbersDescendingViaIndex(iArray, iIndexArray, i, r)
    End Sub
    ''' <summary>
    ''' Double overload of the descending index sort.
    ''' </summary>
    Public Sub QuickSortNumbersDescendingViaIndex(ByRef fArray() As Double, ByRef iIndexArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Starts with iArray(0) only treated as the start if l is set to 0

        Dim i, j, itemp As Integer
        i = l
        j = r

        Dim x As Double = fArray(iIndexArray((l + r) / 2))
        Do While i <= j
            Do While fArray(iIndexArray(i)) > x And i < r
                i = i + 1
            Loop
            Do While x > fArray(iIndexArray(j)) And j > l
                j = j - 1
            Loop

            If i <= j Then
                itemp = iIndexArray(i)
                iIndexArray(i) = iIndexArray(j)
                iIndexArray(j) = itemp
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortNumbersDescendingViaIndex(fArray, iIndexArray, l, j)
        If i < r Then QuickSortNumbersDescendingViaIndex(fArray, iIndexArray, i, r)
    End Sub
    ''' <summary>
    ''' For a permutation p on 1..n, sets inv(p(i)) = i so that p(inv(k)) = k. For example, p =
    ''' (_,3,1,2) gives inv(3)=1, inv(1)=2, inv(2)=3, so inv = (_,2,3,1).
    ''' </summary>
    Public Sub PermutationInverse(ByRef iPermutation() As Integer, ByRef iPermutationInverse() As Integer, ByRef iTotalNumbers As Integer)
        'Makes permutation inverse
        Dim i As Integer
        ' UBound on an array that was never allocated raises an error. Resume Next then leaves i
        ' at 0, so the size test below reallocates.
        On Error Resume Next
        i = UBound(iPermutationInverse)
        On Error GoTo 0
        ' ReDim without Preserve discards old contents. An array that is already large enough is
        ' reused with whatever it held.
        If i < iTotalNumbers Then ReDim iPermutationInverse(iTotalNumbers) 'inverse may be smaller than permutation
        For i = 1 To iTotalNumbers
            ' Every value of iPermutation(1..n) must be a valid index of the inverse, or this line
            ' raises an index error.
            iPermutationInverse(iPermutation(i)) = i
        Next
        ' Round-trip check. A repeated value in iPermutation leaves some inverse slot unset or
        ' stale, so the test fails, a message box appears and the inverse is left as computed.
        For i = 1 To iTotalNumbers
            If iPermutation(iPermutationInverse(i)) <> i Then
                MsgBox("Caculation of Permutation inverse failed!")
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Shuffles iNumbers(1..iLastNumber) by giving each element a random Single key and sorting by
    ''' key with the numbers carried along. Element 0 is untouched.
    ''' </summary>
    Public Sub PermuteList(ByRef iNumbers() As Integer, ByVal iLastNumber As Integer)
        'do a shuffle
        If iLastNumber < 2 Then Exit Sub
        Dim i As Integer
        Dim iRandomOrder(iLastNumber) As Single
        ' Randomize seeds the generator from the system timer, so successive runs give different
        ' orders.
        Randomize()
        For i = 1 To iLastNumber
            iRandomOrder(i) = Rnd()
        Next
        ' Picks the Single overload. In the rare case of equal keys, the numbers themselves decide
        ' the order.
        QuickSortNumbersWithNumbers(iRandomOrder, iNumbers, 1, iLastNumber)
    End Sub
    ''' <summary>
    ''' Ascending index sort for Single values, with the same scheme as the other index sorts.
    ''' </summary>
    Public Sub QuickSortSingleViaIndex(ByRef fArray() As Single, ByRef iIndexArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Starts with fArray(0) only treated as the start if l is set to 0

        Dim i, j, itemp As Integer
        i = l
        j = r

        Dim x As Single = fArray(iIndexArray((l + r) / 2))
        Do While i <= j
            Do While fArray(iIndexArray(i)) < x And i < r
                i = i + 1
            Loop
            Do While x < fArray(iIndexArray(j)) And j > l
                j = j - 1
            Loop

            If i <= j Then
                itemp = iIndexArray(i)
                iIndexArray(i) = iIndexArray(j)
                iIndexArray(j) = itemp
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortSingleViaIndex(fArray, iIndexArray, l, j)
        If i < r Then QuickSortSingleViaIndex(fArray, iIndexArray, i, r)
    End Sub

    ''' <summary>
    ''' Lists file names matching a path pattern in two passes of Dir: a first pass counts them to
    ''' size the array, and a second pass fills it from index 1. It then sorts the names by binary
    ''' comparison. Dir returns names only, without the directory.
    ''' </summary>
    Public Sub MakeSortedFileList(ByRef sFileNameWithPattern As String, ByRef sFileNameArray() As String, ByRef iFileCount As Integer)
        'Get files in the directory
        iFileCount = 0
        Dim sFile As String = Dir(sFileNameWithPattern)   ' Retrieve the first entry.
        Do While sFile <> ""
            iFileCount += 1
            sFile = Dir()
        Loop
        ' Element 0 stays unused. With no matches, the sort below gets l=1, r=0: the midpoint 0.5
        ' rounds to 0, the loop test 1 <= 0 fails and neither recursion runs.
        ReDim sFileNameArray(iFileCount)
        iFileCount = 0
        ' Calling Dir with the pattern again restarts the enumeration from the first match.
        sFile = Dir(sFileNameWithPattern)   ' Retrieve the first entry.
        Do While sFile <> ""   ' Start the loop.
            ' Add file name to the array.
            iFileCount += 1
            sFileNameArray(iFileCount) = sFile
            sFile = Dir()
        Loop
        ' The default binary compare orders by character code, so "B.txt" precedes "a.txt".
        QuickSortStrings(sFileNameArray, 1, iFileCount)
    End Sub
    ''' <summary>
    ''' Reads the non-blank lines of a text file and tests whether they are already in ascending
    ''' order. Only when they are not does it sort them and write the result to the second file.
    ''' Input that is already sorted produces no output file.
    ''' </summary>
    Public Sub ReadFileSortFileSaveFile(ByRef sInputFile As String, ByRef sOutputFileIfSorted As String, ByVal bOpenFilesInUTF8 As Boolean)
        'Sort a lexicon file and save it if it is wrong
        Dim iLine, iLineInFile As Integer
        Dim srInputFile As IO.StreamReader
        Dim swOutputFile As IO.StreamWriter
        ' Lines are stored from index 1 with room for 100000, and the buffer doubles when it
        ' fills.
        Dim sLines(100000) As String
        Dim bWrongOrder As Boolean
        bWrongOrder = False
        Try
            If bOpenFilesInUTF8 Then
                srInputFile = New IO.StreamReader(sInputFile, System.Text.Encoding.UTF8)
            Else
                srInputFile = New IO.StreamReader(sInputFile)
            End If
        Catch ex As System.Exception
            ' After the message, End terminates the whole application rather than returning to the
            ' caller.
            MsgBox("Can't open file " & sInputFile & " perhaps it does not exist or has the wrong character type?" & vbNewLine & ex.Message, , "ReadFileSortFileSaveFile")
            End
        End Try
        Dim sLine As String = srInputFile.ReadLine()
        Do While Not sLine Is Nothing
            If sLine <> "" Then
                iLine += 1
                If iLine > UBound(sLines) Then ReDim Preserve sLines(iLine * 2)
                sLines(iLine) = sLine
            End If
            sLine = srInputFile.ReadLine()
        Loop
        srInputFile.Close()

        ' DoEvents lets the application's forms process pending messages before the sort.
        System.Windows.Forms.Application.DoEvents()

        'Sort and save output if wrong 
        For iLineInFile = 2 To iLine 'test sort order
            ' Uses the string > operator, and the first descending pair is enough to require a
            ' rewrite.
            If sLines(iLineInFile - 1) > sLines(iLineInFile) Then
                bWrongOrder = True
                Exit For
            End If
        Next

        If Not bWrongOrder Then Exit Sub

        ' Sorts with binary StrComp. Blank lines were dropped on reading, so they do not reappear
        ' in the output.
        QuickSortStrings(sLines, 1, iLine)
        Try
            If bOpenFilesInUTF8 Then
                ' False means the output file is overwritten rather than appended to.
                swOutputFile = New IO.StreamWriter(sOutputFileIfSorted, False, System.Text.Encoding.UTF8)
            Else
                swOutputFile = New IO.StreamWriter(sOutputFileIfSorted, False)
            End If
        Catch ex As System.Exception
            MsgBox("Can't open file " & sOutputFileIfSorted & " for writing" & vbNewLine & ex.Message, , "ReadFileSortFileSaveFile")
            End
        End Try
        For iLineInFile = 1 To iLine
            swOutputFile.WriteLine(sLines(iLineInFile))
        Next
        swOutputFile.Close()

    End Sub
    ''' <summary>
    ''' Returns -1, the Integer value of True in VB, when iArray(l..r) never decreases. It returns 0
    ''' at the first decrease. Equal neighbours count as ordered, and a range of fewer than two
    ''' elements returns -1.
    ''' </summary>
    Public Function i_ArrayIsInAscendingOrder(ByRef iArray() As Integer, ByRef l As Integer, ByRef r As Integer) As Integer
        'Test if the list is sorted in ascending order from l to r

        For iLoop As Integer = l + 1 To r
            If iArray(iLoop - 1) > iArray(iLoop) Then Return 0  'not sorte
        Next
        Return -1 'true if you get to the end
    End Function
    ''' <summary>
    ''' Binary search over positions l..r of iSortedIndex. sUnsortedArray must be ordered through
    ''' that index by binary StrComp, as QuickSortStringsViaIndex leaves it. The result is a
    ''' position in iSortedIndex; the word itself is sUnsortedArray(iSortedIndex(result)).
    ''' </summary>
    Public Function i_FastFindStringInIndexSortedList(ByRef sStringToMatch As String, ByRef sUnsortedArray() As String, ByRef iSortedIndex() As Integer, ByRef l As Integer, ByRef r As Integer) As Integer
        'Returns index in Iarray wher it matches or 0 otherwise
        'Fast string find works for alphabetically sorted lists on strings
        'will work even if sUnsortedArray starts at 0 or 1
        Dim i As Integer
        Dim iLow As Integer = l
        Dim iHigh As Integer = r

        ' Invariant: a match, if present, lies within positions iLow..iHigh. For example, with
        ' l=1, r=4 and the target at position 4, the midpoint 2.5 rounds to 2 and iLow becomes 2,
        ' then the midpoint 3 gives iLow=3. The gap is now 1, so the loop ends and the end checks
        ' find position 4.
        While (iHigh - iLow) > 1
            ' When the gap exceeds 1 the rounded midpoint falls strictly between iLow and iHigh,
            ' so each pass narrows the range.
            Dim iMid As Integer = (iLow + iHigh) / 2
            Select Case StrComp(sStringToMatch, sUnsortedArray(iSortedIndex(iMid)), CompareMethod.Binary)
                Case 1
                    iLow = iMid
                Case -1
                    iHigh = iMid
                Case 0
                    Return iMid
            End Select
        End While

        ' The loop never compares the final two endpoints, so both are tested here. This also
        ' covers l = r.
        If sStringToMatch = sUnsortedArray(iSortedIndex(iLow)) Then
            i = iLow
        ElseIf sStringToMatch = sUnsortedArray(iSortedIndex(iHigh)) Then
            i = iHigh
        Else
            ' 0 serves as the not-found result.
            Return 0 'null if not found
        End If

        Return i 'index in array of found word
    End Function
    ''' <summary>
    ''' Ranks iArray(l..r) so that the largest value gets the first rank, and equal values share the
    ''' mean of the ranks they span. With l=1, the values (5,7,5,2) get ranks (2.5,1,2.5,4).
    ''' </summary>
    Public Sub AssignRanksToListOfNumbers(ByRef iArray() As Integer, ByRef fRanks() As Single, ByRef l As Integer, ByRef r As Integer)
        'Gives ranks: highest = 1, 2, ... but with same number for equal scores
        'Assumes a list
        'fRanks() will contain ranks
        Dim iLoop As Integer
        Dim fRankSum As Single
        Dim bEqualSeriesOn As Boolean
        Dim iEqualSeriesStartCounter As Integer
        Dim iEndLoop As Integer 'for  loop use
        Dim iSortedIndexArray(r) As Integer

        ' ReDim discards whatever fRanks held and sizes it to r.
        ReDim fRanks(r)
        For iLoop = l To r
            iSortedIndexArray(iLoop) = iLoop
        Next
        QuickSortNumbersDescendingViaIndex(iArray, iSortedIndexArray, l, r)

        'fill in sorted ranks
        For iLoop = l To r
            ' A value's rank is its position in descending order. The index is then reset to the
            ' identity for the next sort.
            fRanks(iSortedIndexArray(iLoop)) = iLoop
            iSortedIndexArray(iLoop) = iLoop
        Next
        ' Ranks are distinct, so sorting by rank lists iSortedIndexArray in rank order again, and
        ' the tie scan below can walk it.
        QuickSortSingleViaIndex(fRanks, iSortedIndexArray, l, r)


        ' Equal values sit next to each other in rank order, so the scan only compares neighbours
        ' to find runs of ties.
        For iLoop = l To r - 1
            If iArray(iSortedIndexArray(iLoop)) = iArray(iSortedIndexArray(iLoop + 1)) Then
                If bEqualSeriesOn Then
                    fRankSum += fRanks(iSortedIndexArray(iLoop))
                Else
                    bEqualSeriesOn = True
                    iEqualSeriesStartCounter = iLoop
                    fRankSum = fRanks(iSortedIndexArray(iLoop))
                End If
            Else
                If bEqualSeriesOn Then
                    ' A run ends at iLoop: the last member's rank is added and the sum divided by
                    ' the member count. In the example above, the two 5s at ranks 2 and 3 give
                    ' (2+3)/2 = 2.5.
                    fRankSum = (fRankSum + fRanks(iSortedIndexArray(iLoop))) / (iLoop - iEqualSeriesStartCounter + 1)
                    For iEndLoop = iEqualSeriesStartCounter To iLoop
                        fRanks(iSortedIndexArray(iEndLoop)) = fRankSum
                    Next
                    bEqualSeriesOn = False
                Else
                    'do nothing
                End If
            End If
        Next

        ' A run that reaches r is never closed inside the loop, so it is averaged here.
        If bEqualSeriesOn Then
            fRankSum = (fRankSum + fRanks(iSortedIndexArray(r))) / (r - iEqualSeriesStartCounter + 1)
            For iEndLoop = iEqualSeriesStartCounter To r
                fRanks(iSortedIndexArray(iEndLoop)) = fRankSum
            Next
        End If
    End Sub
    ''' <summary>
    ''' Ascending sort on iMainArray alone, with the second and third arrays swapped alongside so
    ''' each position's triple stays together. Elements with equal main values end in no defined
    ''' order relative to each other.
    ''' </summary>
    Public Sub QuickSortNumbersWith2NumbersAscending(ByRef iMainArray() As Integer, ByRef iSecondArray() As Integer, ByRef iThirdArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Sorts the iMainArray Numbers but retains links with secondary numbers
        Dim i, j As Integer
        Dim iTempM, iTempS, iM, iTempT As Integer

        i = l
        j = r

        iM = iMainArray((l + r) / 2)

        Do While i <= j
            Do While iMainArray(i) < iM And i < r
                i = i + 1
            Loop
            Do While iM < iMainArray(j) And j > l
                j = j - 1
            Loop

            If i <= j Then
                iTempS = iSecondArray(i)
                iTempT = iThirdArray(i)
                iTempM = iMainArray(i)
                iSecondArray(i) = iSecondArray(j)
                iThirdArray(i) = iThirdArray(j)
                iMainArray(i) = iMainArray(j)
                iSecondArray(j) = iTempS
                iThirdArray(j) = iTempT
                iMainArray(j) = iTempM
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortNumbersWith2NumbersAscending(iMainArray, iSecondArray, iThirdArray, l, j)
        If i < r Then QuickSortNumbersWith2NumbersAscending(iMainArray, iSecondArray, iThirdArray, i, r)
    End Sub
    ''' <summary>
    ''' Overload whose third carried array is Single.
    ''' </summary>
    Public Sub QuickSortNumbersWith2NumbersAscending(ByRef iMainArray() As Integer, ByRef iSecondArray() As Integer, ByRef fThirdArray() As Single, ByRef l As Integer, ByRef r As Integer)
        'Sorts the iMainArray Numbers but retains links with secondary numbers
        Dim i, j As Integer
        Dim iTempM, iTempS, iM As Integer
        Dim fTempT As Single

        i = l
        j = r

        iM = iMainArray((l + r) / 2)

        Do While i <= j
            Do While iMainArray(i) < iM And i < r
                i = i + 1
            Loop
            Do While iM < iMainArray(j) And j > l
                j = j - 1
            Loop

            If i <= j Then
                iTempS = iSecondArray(i)
                fTempT = fThirdArray(i)
                iTempM = iMainArray(i)
                iSecondArray(i) = iSecondArray(j)
                fThirdArray(i) = fThirdArray(j)
                iMainArray(i) = iMainArray(j)
                iSecondArray(j) = iTempS
                fThirdArray(j) = fTempT
                iMainArray(j) = iTempM
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortNumbersWith2NumbersAscending(iMainArray, iSecondArray, fThirdArray, l, j)
        If i < r Then QuickSortNumbersWith2NumbersAscending(iMainArray, iSecondArray, fThirdArray, i, r)
    End Sub
    ''' <summary>
    ''' Boolean counterpart of i_ArrayIsInAscendingOrder. Equal neighbours and ranges of fewer than
    ''' two elements give True.
    ''' </summary>
    Public Function b_ListIsSortedAscending(ByRef iArray() As Integer, ByRef l As Integer, ByRef r As Integer) As Boolean
        For iLoop As Integer = l To r - 1
            If iArray(iLoop) > iArray(iLoop + 1) Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' ReDim replaces the caller's array. Each number 1..n gets a random integer key from 0 to
    ''' 99999 and the list is sorted by key. Equal keys fall back to the number itself as the
    ''' tie-break, and element 0 is left as 0.
    ''' </summary>
    Public Sub MakeRandomOrderedListOfNumbers(ByRef iRandomOrderNumberList() As Integer, ByVal iTotalNumbers As Integer)
        'creates list of 1...iTotalnumbers in random order
        'makes sure that the arrays are allocated the right size
        Dim i As Integer
        ReDim iRandomOrderNumberList(iTotalNumbers)
        Dim iRandomNumbers(iTotalNumbers) As Integer
        Randomize()
        For i = 1 To iTotalNumbers
            ' Int truncates toward negative infinity, so Rnd values in [0,1) give keys 0..99999.
            iRandomNumbers(i) = Int(Rnd() * 100000)
            iRandomOrderNumberList(i) = i
        Next
        QuickSortNumbersWithNumbers(iRandomNumbers, iRandomOrderNumberList, 1, iTotalNumbers)
    End Sub
    ''' <summary>
    ''' Ascending index sort over Doubles, the same as QuickSortNumbersViaIndex except for how swaps
    ''' are guarded.
    ''' </summary>
    Public Sub QuickSortDoubleViaIndex(ByRef fArray() As Double, ByRef iIndexArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'Need overloading to double to ensure comparison works properly (I think the sort was converting to integers before)
        'Starts with fArray(0) only treated as the start if l is set to 0

        Dim i, j, iTemp As Integer
        i = l
        j = r

        Dim x As Double = fArray(iIndexArray((l + r) / 2))
        Do While i <= j
            Do While fArray(iIndexArray(i)) < x And i < r
                i = i + 1
            Loop
            Do While x < fArray(iIndexArray(j)) And j > l
                j = j - 1
            Loop

            ' When i = j a swap would exchange a slot with itself, so it is skipped. The pointers
            ' still step past each other in the next block.
            If i < j Then
                iTemp = iIndexArray(i)
                iIndexArray(i) = iIndexArray(j)
                iIndexArray(j) = iTemp
            End If
            If i <= j Then
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortDoubleViaIndex(fArray, iIndexArray, l, j)
        If i < r Then QuickSortDoubleViaIndex(fArray, iIndexArray, i, r)
    End Sub

    ''' <summary>
    ''' Sorts iIndexArray so the referenced entries ascend by iArray1, with iArray2 deciding between
    ''' equal iArray1 values. Neither data array is moved.
    ''' </summary>
    Public Sub QuickSortNumbersWithNumbersViaIndex(ByRef iArray1() As Integer, ByRef iArray2() As Integer, ByRef iIndexArray() As Integer, ByRef l As Integer, ByRef r As Integer)
        'sort iArray1 and buddy iArray2 via index as array 2 as secondary key
        Dim i, j, iTemp As Integer
        i = l
        j = r
        ' Both pivot keys are read through the same index position before any swap.
        Dim iX As Integer = iArray1(iIndexArray((l + r) / 2))
        Dim iX2 As Integer = iArray2(iIndexArray((l + r) / 2))

        Do While i <= j
            Do While iArray1(iIndexArray(i)) < iX Or (iArray1(iIndexArray(i)) = iX And iArray2(iIndexArray(i)) < iX2) And i < r
                i = i + 1
            Loop
            Do While iArray1(iIndexArray(j)) > iX Or (iArray1(iIndexArray(j)) = iX And iArray2(iIndexArray(j)) > iX2) And j > l
                j = j - 1
            Loop

            If i < j Then
                iTemp = iIndexArray(i)
                iIndexArray(i) = iIndexArray(j)
                iIndexArray(j) = iTemp
            End If

            If i <= j Then
                i = i + 1
                j = j - 1
            End If
        Loop

        If l < j Then QuickSortNumbersWithNumbersViaIndex(iArray1, iArray2, iIndexArray, l, j)
        If i < r Then QuickSortNumbersWithNumbersViaIndex(iArray1, iArray2, iIndexArray, i, r)
    End Sub
End Module
