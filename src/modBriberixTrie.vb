Imports System.IO

''' <summary>
''' Each tree is a set of parallel arrays: one or more key arrays, an optional count array, and
''' Less/More child links. Index 0 is the null link and the root is always index 1. Entries are only
''' ever appended, never moved, so a returned position stays valid for the life of the arrays and
''' can index side arrays.
''' </summary>
Module modBriberixTrie

    ''NEW trie functions to speed up the previous trie search and storage functionality: slight speed up 300 words = 59 500 times against 300 = 63000
    Public Function i_GetTriePositionForString(ByRef sText As String, ByRef sArray() As String, _
                                       ByRef iLessPointer() As Integer, ByRef iMorePointer() As Integer, _
                                       ByRef iLastElement As Integer, Optional ByVal bAddNew As Boolean = True) As Integer

        'this returns the trie position for a string and will ADD A NEW ENTRY AND POINTERS for a word unless told not to add

        'EXAMPLE Dim iResult As Integer = i_GetTriePositionForString("ended", lsbaselineList, iBaseLineListLessPtr, iBaseLineListMorePtr, iBaseLineListCount, False)
        'TEST iResult -1 indicates that the "ended" is NOT IN the trie so not found, 
        'iResult > 0 means the "ended" was FOUND in the trie, 

        'if the word is not in the Trie then if bAddNew then we add the word to the Trie
        'iLastElement is the number of the last element in the arrays, 

        'position 0 is never used

        'if the trie is empty then add the word (unless told not to) and exit in position 1
        If iLastElement = 0 Then
            If bAddNew = False Then Return -1
            'Add the first word to the trie and exit
            iLastElement = 1
            ' No bounds check is made anywhere, so the caller must size every array to at least
            ' the final entry count plus one. Otherwise an append raises IndexOutOfRangeException.
            sArray(iLastElement) = sText
            iLessPointer(iLastElement) = 0
            iMorePointer(iLastElement) = 0
            Return 1 'i.e. the new posn is 1
        End If

        ' The tree is never rebalanced. Keys added in sorted order, such as a sorted word list,
        ' form one chain of More links, and each lookup then walks every earlier entry.
        Dim i As Integer = 1 'start with the first element
        Dim iPrevious As Integer

        Do 'we know there is at least 1 element in the array
            ' The parent is kept because i is overwritten by the child link before it is known to
            ' be 0, and a new entry must be linked from that parent.
            iPrevious = i

            ' String order follows this file's Option Compare setting. Under Option Compare Text,
            ' "Good" and "good" compare equal and share one entry. A Nothing string compares as
            ' "".
            If sText < sArray(i) Then
                'check if it is there and go lower
                i = iLessPointer(i)
                If i = 0 Then
                    ' A miss with bAddNew False returns -1 rather than 0, since 0 is the null
                    ' link. The arrays and iLastElement are left unchanged.
                    If bAddNew = False Then
                        Return -1
                    End If
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    sArray(iLastElement) = sText
                    ' Child links are cleared because the slot may hold links left from an earlier
                    ' use of the same arrays. Without this, the new leaf could point into old
                    ' entries.
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0
                    ' iLastElement has already been advanced, so this links the parent's Less side
                    ' to the slot just filled.
                    iLessPointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            ElseIf sText > sArray(i) Then
                'check if its there and go higher
                i = iMorePointer(i)
                If i = 0 Then
                    If bAddNew = False Then
                        Return -1
                    End If
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    sArray(iLastElement) = sText
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0
                    iMorePointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            Else
                'the word is already in the trie
                Return i
                Exit Do
            End If
        Loop

    End Function

    'find the trie position for a string and if not found add a new entry; the frequency is added to the count
    Public Function i_GetTriePositionForStringAndRecordCount(ByRef sText As String, ByRef iFrequency As Integer, ByRef sArray() As String, _
                                                    ByRef iCountArray() As Integer, _
                                                  ByRef iLessPointer() As Integer, ByRef iMorePointer() As Integer, _
                                                  ByRef iLastElement As Integer) As Integer

        'if the word is not in the Trie then we add the word to the Trie
        'iLastElement is the number of the last element in the arrays, 

        'position 0 is never used

        'if the trie is empty then add the word and exit in position 1
        If iLastElement = 0 Then
            'Add the first word to the trie and exit
            iLastElement = 1
            sArray(iLastElement) = sText
            iCountArray(iLastElement) = iFrequency
            iLessPointer(iLastElement) = 0
            iMorePointer(iLastElement) = 0
            Return 1 'i.e. the new posn is 1
        End If

        Dim i As Integer = 1 'start with the first element
        Dim iPrevious As Integer

        Do 'we know there is at least 1 element in the array
            iPrevious = i

            ' A repeated key adds iFrequency to its count without range checks. A frequency of 0
            ' registers the key without raising its count, and a negative one lowers it.
            If sText < sArray(i) Then
                'check if it is there and go lower
                i = iLessPointer(i)
                If i = 0 Then
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    sArray(iLastElement) = sText
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0
                    ' The count of a new entry is set, not added, so any value left in the slot is
                    ' discarded. Example: adding "happy" with frequency 3 and then again with 2
                    ' leaves one entry with a count of 5.
                    iCountArray(iLastElement) = iFrequency

                    iLessPointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            ElseIf sText > sArray(i) Then
                'check if its there and go higher
                i = iMorePointer(i)
                If i = 0 Then
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    sArray(iLastElement) = sText
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0
                    iCountArray(iLastElement) = iFrequency

                    iMorePointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            Else
                'the word is already in the trie
                iCountArray(i) = iCountArray(i) + iFrequency
                Return i
                Exit Do
            End If
        Loop

    End Function

    'find the trie position for an integer and if not found add a new entry
    Public Function i_GetTriePositionForIntegerAndRecordCount(ByRef iNumber As Integer, ByRef iFrequency As Integer, ByRef iArray() As Integer, _
                                                    ByRef iCountArray() As Integer, _
                                                  ByRef iLessPointer() As Integer, ByRef iMorePointer() As Integer, _
                                                  ByRef iLastElement As Integer) As Integer
        'if the word is not in the Trie then we add the word to the Trie
        'iLastElement is the number of the last element in the arrays, 

        'position 0 is never used

        'if the thie is empty then add the word and exit in position 1
        If iLastElement = 0 Then
            'Add the first word to the trie and exit
            iLastElement = 1
            iArray(iLastElement) = iNumber
            iCountArray(iLastElement) = iFrequency
            iLessPointer(iLastElement) = 0
            iMorePointer(iLastElement) = 0
            Return 1 'i.e. the new posn is 1
        End If

        Dim i As Integer = 1 'start with the first element
        Dim iPrevious As Integer

        Do 'we know there is at least 1 element in the array
            iPrevious = i

            ' Any Integer is a valid key, including 0 and negatives, because 0 is special only in
            ' the link arrays, not in the key array.
            If iNumber < iArray(i) Then
                'check if it is there and go lower
                i = iLessPointer(i)
                If i = 0 Then
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    iArray(iLastElement) = iNumber
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0
                    iCountArray(iLastElement) = iFrequency

                    iLessPointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            ElseIf iNumber > iArray(i) Then
                'check if its there and go higher
                i = iMorePointer(i)
                If i = 0 Then
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    iArray(iLastElement) = iNumber
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0
                    iCountArray(iLastElement) = iFrequency

                    iMorePointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            Else
                'the word is already in the trie
                iCountArray(i) = iCountArray(i) + iFrequency
                Return i
                Exit Do
            End If
        Loop

    End Function

    'find the trie position for an integer and if not found add a new entry and return this one
    Public Function i_GetTriePositionForInteger(ByRef iNumber As Integer, _
                                                   ByRef iArray() As Integer, _
                                                 ByRef iLessPointer() As Integer, ByRef iMorePointer() As Integer, _
                                                 ByRef iLastElement As Integer, Optional ByVal bAddNew As Boolean = True) As Integer

        'if the word is not in the Trie then if bAddNew then we add the word to the Trie
        'iLastElement is the number of the last element in the arrays, 

        'position 0 is never used

        'if the trie is empty then add the word (unless told not to) and exit in position 1
        If iLastElement = 0 Then
            If bAddNew = False Then Return -1
            'Add the first word to the trie and exit
            iLastElement = 1
            iArray(iLastElement) = iNumber
            iLessPointer(iLastElement) = 0
            iMorePointer(iLastElement) = 0
            Return 1 'i.e. the new posn is 1
        End If

        Dim i As Integer = 1 'start with the first element
        Dim iPrevious As Integer

        Do 'we know there is at least 1 element in the array
            iPrevious = i

            If iNumber < iArray(i) Then
                'check if it is there and go lower
                i = iLessPointer(i)
                ' This variant checks bAddNew only on a miss, so a found key is returned whatever
                ' the flag.
                If i = 0 Then
                    'if there is no more to go then add a new element
                    If bAddNew = False Then
                        Return -1
                    End If
                    iLastElement += 1
                    iArray(iLastElement) = iNumber
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0
                    iLessPointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            ElseIf iNumber > iArray(i) Then
                'check if its there and go higher
                i = iMorePointer(i)
                If i = 0 Then
                    If bAddNew = False Then
                        Return -1
                    End If
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    iArray(iLastElement) = iNumber
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0
                    iMorePointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            Else
                Return i
                'the word is already in the trie
                Exit Do
            End If
        Loop

    End Function

    'Same as i_GetTriePositionForStringAndRecordCount but uses arrays set at iArrayFirstIndex (allows use of array from multiple arrays (version 2.x.y)
    Public Function i_GetTriePositionForStringAndRecordCount_DoubleArray(ByRef sText As String, ByRef iFrequency As Integer, ByRef sArray(,) As String, _
                                                    ByRef iCountArray(,) As Integer, ByRef iArrayFirstIndex As Integer, _
                                                  ByRef iLessPointer(,) As Integer, ByRef iMorePointer(,) As Integer, _
                                                  ByRef iLastElement As Integer) As Integer


        'if the word is not in the Trie then we add the word to the Trie, iArrayFirstIndex defines the position in the first demension of the array of arrays
        'iLastElement is the number of the last element in the arrays, 

        'if the trie is empty then add the word and exit in position 1
        If iLastElement = 0 Then
            'Add the first word to the trie and exit
            iLastElement = 1
            ' The first entry of a row goes to column 1 of that row, and other rows are untouched.
            sArray(iArrayFirstIndex, iLastElement) = sText
            iCountArray(iArrayFirstIndex, iLastElement) = iFrequency
            iLessPointer(iArrayFirstIndex, iLastElement) = 0
            iMorePointer(iArrayFirstIndex, iLastElement) = 0
            Return 1 'i.e. the new posn is 1
        End If

        Dim i As Integer = 1 'start with the first element
        Dim iPrevious As Integer

        Do 'we know there is at least 1 element in the array
            iPrevious = i

            ' iArrayFirstIndex picks one row of the 2-D arrays. Each row is a separate tree with
            ' its own root at column 1, so iLastElement must be that row's own count, not a shared
            ' one.
            If sText < sArray(iArrayFirstIndex, i) Then
                'check if it is there and go lower
                i = iLessPointer(iArrayFirstIndex, i)
                If i = 0 Then
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    sArray(iArrayFirstIndex, iLastElement) = sText
                    iLessPointer(iArrayFirstIndex, iLastElement) = 0
                    iMorePointer(iArrayFirstIndex, iLastElement) = 0
                    iCountArray(iArrayFirstIndex, iLastElement) = iFrequency

                    iLessPointer(iArrayFirstIndex, iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            ElseIf sText > sArray(iArrayFirstIndex, i) Then
                'check if its there and go higher
                i = iMorePointer(iArrayFirstIndex, i)
                If i = 0 Then
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    sArray(iArrayFirstIndex, iLastElement) = sText
                    iLessPointer(iArrayFirstIndex, iLastElement) = 0
                    iMorePointer(iArrayFirstIndex, iLastElement) = 0
                    iCountArray(iArrayFirstIndex, iLastElement) = iFrequency

                    iMorePointer(iArrayFirstIndex, iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            Else
                'the word is already in the trie
                iCountArray(iArrayFirstIndex, i) = iCountArray(iArrayFirstIndex, i) + iFrequency
                Return i
                Exit Do
            End If
        Loop

    End Function

    ''' <summary>
    ''' Keys are ordered by iNumber1, then by iNumber2 on a tie. Example: with (3, 9) stored, (3, 7)
    ''' goes to the Less side and (4, 0) to the More side.
    ''' </summary>
    Public Function i_GetTriePositionForTwoIntegerArraysAndRecordCount(ByRef iNumber1 As Integer, ByRef iNumber2 As Integer, ByRef iFrequency As Integer, ByRef iArray1() As Integer, ByRef iArray2() As Integer, _
                                                    ByRef iCountArray() As Integer, _
                                                  ByRef iLessPointer() As Integer, ByRef iMorePointer() As Integer, _
                                                  ByRef iLastElement As Integer) As Integer


        'if the word is not in the Trie then we add the word to the Trie
        'iLastElement is the number of the last element in the arrays, 

        'if the trie is empty then add the word and exit in position 1
        If iLastElement = 0 Then
            'Add the first word to the trie and exit
            iLastElement = 1
            iArray1(1) = iNumber1
            iArray2(1) = iNumber2
            iCountArray(1) = iFrequency
            iLessPointer(1) = 0
            iMorePointer(1) = 0
            Return 1 'i.e. the new posn is 1
        End If

        Dim i As Integer = 1 'start with the first element
        Dim iPrevious, iCompare1, iCompare2 As Integer

        Do 'we know there is at least 1 element in the array
            iPrevious = i

            ' iCompare1 = -1 means go lower and iCompare2 = -1 means go higher, since -1 is True
            ' when tested as a Boolean. If both stay 0, every part matched and the key is already
            ' present.
            iCompare1 = 0
            iCompare2 = 0
            If iNumber1 < iArray1(i) Then
                iCompare1 = -1
            ElseIf iNumber1 > iArray1(i) Then
                iCompare2 = -1
            ElseIf iNumber2 < iArray2(i) Then
                iCompare1 = -1
            ElseIf iNumber2 > iArray2(i) Then
                iCompare2 = -1
            End If

            If iCompare1 Then
                'check if it is there and go lower
                i = iLessPointer(i)
                If i = 0 Then
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    iArray1(iLastElement) = iNumber1
                    iArray2(iLastElement) = iNumber2
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0
                    iCountArray(iLastElement) = iFrequency

                    iLessPointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            ElseIf iCompare2 Then
                'check if its there and go higher
                i = iMorePointer(i)
                If i = 0 Then
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    iArray1(iLastElement) = iNumber1
                    iArray2(iLastElement) = iNumber2
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0
                    iCountArray(iLastElement) = iFrequency

                    iMorePointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            Else
                'the word is already in the trie
                iCountArray(i) = iCountArray(i) + iFrequency
                Return i
                Exit Do
            End If
        Loop
    End Function

    ''' <summary>
    ''' Keys are ordered by iNumber1, then iNumber2, then iNumber3. Example: (2, 5, 1) against a
    ''' stored (2, 5, 4) ties twice and then goes to the Less side.
    ''' </summary>
    Public Function i_GetTriePositionForThreeIntegerArraysAndRecordCount(ByRef iNumber1 As Integer, ByRef iNumber2 As Integer, ByRef iNumber3 As Integer, ByRef iFrequency As Integer, ByRef iArray1() As Integer, ByRef iArray2() As Integer, ByRef iArray3() As Integer, _
                                                    ByRef iCountArray() As Integer, _
                                                  ByRef iLessPointer() As Integer, ByRef iMorePointer() As Integer, _
                                                  ByRef iLastElement As Integer) As Integer


        'if the word is not in the Trie then we add the word to the Trie
        'iLastElement is the number of the last element in the arrays, 

        'if the trie is empty then add the word and exit in position 1
        If iLastElement = 0 Then
            'Add the first word to the trie and exit
            iLastElement = 1
            iArray1(1) = iNumber1
            iArray2(1) = iNumber2
            iArray3(1) = iNumber3
            iCountArray(1) = iFrequency
            iLessPointer(1) = 0
            iMorePointer(1) = 0
            Return 1 'i.e. the new posn is 1
        End If

        Dim i As Integer = 1 'start with the first element
        Dim iPrevious, iCompare1, iCompare2 As Integer

        Do 'we know there is at least 1 element in the array
            iPrevious = i

            iCompare1 = 0
            iCompare2 = 0
            If iNumber1 < iArray1(i) Then
                iCompare1 = -1
            ElseIf iNumber1 > iArray1(i) Then
                iCompare2 = -1
            ElseIf iNumber2 < iArray2(i) Then
                iCompare1 = -1
            ElseIf iNumber2 > iArray2(i) Then
                iCompare2 = -1
            ElseIf iNumber3 < iArray3(i) Then
                iCompare1 = -1
            ElseIf iNumber3 > iArray3(i) Then
                iCompare2 = -1
            End If

            If iCompare1 Then
                'check if it is there and go lower
                i = iLessPointer(i)
                If i = 0 Then
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    iArray1(iLastElement) = iNumber1
                    iArray2(iLastElement) = iNumber2
                    iArray3(iLastElement) = iNumber3
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0
                    iCountArray(iLastElement) = iFrequency

                    iLessPointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            ElseIf iCompare2 Then
                'check if its there and go higher
                i = iMorePointer(i)
                If i = 0 Then
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    iArray1(iLastElement) = iNumber1
                    iArray2(iLastElement) = iNumber2
                    iArray3(iLastElement) = iNumber3
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0
                    iCountArray(iLastElement) = iFrequency

                    iMorePointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            Else
                'the word is already in the trie
                iCountArray(i) = iCountArray(i) + iFrequency
                Return i
                Exit Do
            End If
        Loop
    End Function

    'find the trie position for an integer and if not found add a new entry and return this one
    Public Function i_GetTriePositionForTwoIntegerArrays(ByRef iNumber1 As Integer, ByRef iNumber2 As Integer, _
                                                   ByRef iArray1() As Integer, ByRef iArray2() As Integer, _
                                                 ByRef iLessPointer() As Integer, ByRef iMorePointer() As Integer, _
                                                 ByRef iLastElement As Integer) As Integer

        'if the word is not in the Trie then we add the word to the Trie
        'iLastElement is the number of the last element in the arrays, 

        'if the thie is empty then add the word and exit in position 1
        If iLastElement = 0 Then
            'Add the first word to the trie and exit
            iLastElement = 1
            iArray1(1) = iNumber1
            iArray2(1) = iNumber2
            iLessPointer(1) = 0
            iMorePointer(1) = 0
            Return 1 'i.e. the new posn is 1
        End If

        Dim i As Integer = 1 'start with the first element
        Dim iPrevious, iCompare1, iCompare2 As Integer

        ' This variant has no count array, so a repeated pair only returns its existing position
        ' and changes nothing.
        Do 'we know there is at least 1 element in the array
            iPrevious = i

            iCompare1 = 0
            iCompare2 = 0
            If iNumber1 < iArray1(i) Then
                iCompare1 = -1
            ElseIf iNumber1 > iArray1(i) Then
                iCompare2 = -1
            ElseIf iNumber2 < iArray2(i) Then
                iCompare1 = -1
            ElseIf iNumber2 > iArray2(i) Then
                iCompare2 = -1
            End If

            If iCompare1 Then
                'check if it is there and go lower
                i = iLessPointer(i)
                If i = 0 Then
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    iArray1(iLastElement) = iNumber1
                    iArray2(iLastElement) = iNumber2
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0

                    iLessPointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            ElseIf iCompare2 Then
                'check if its there and go higher
                i = iMorePointer(i)
                If i = 0 Then
                    'if there is no more to go then add a new element
                    iLastElement += 1
                    iArray1(iLastElement) = iNumber1
                    iArray2(iLastElement) = iNumber2
                    iLessPointer(iLastElement) = 0
                    iMorePointer(iLastElement) = 0

                    iMorePointer(iPrevious) = iLastElement
                    Return iLastElement
                    Exit Do 'just added a new one so exit
                End If
            Else
                'the word is already in the trie
                Return i
                Exit Do
            End If
        Loop

    End Function


    ''End NEW trie functions

    'reads each non-empty line of the file into the trie
    Public Sub ReadFileIntoTrie(ByRef sTextFile As String, ByRef sBaseLineList() As String, _
                                ByRef iBaseLineListLessPtr() As Integer, ByRef iBaseLineListMorePtr() As Integer, _
                                ByRef iBaseLineListCount As Integer, ByRef iBaseLineListMax As Integer)


        ' The arrays get one slot per counted line plus two: position 0 is never used and one more
        ' is slack. Empty and repeated lines take no slot, so this is an upper bound. Example: a
        ' 100-line file gives indexes 0 to 102.
        iBaseLineListMax = DataMining.i_CountLinesInFile(sTextFile) + 2
        ' ReDim drops any earlier contents of the passed arrays, and the count is reset below, so
        ' the file replaces the list rather than extending it.
        ReDim sBaseLineList(iBaseLineListMax)
        ReDim iBaseLineListLessPtr(iBaseLineListMax)
        ReDim iBaseLineListMorePtr(iBaseLineListMax)
        iBaseLineListCount = 0

        ' A StreamReader with no encoding argument reads UTF-8 unless a byte order mark says
        ' otherwise.
        Dim sr As New StreamReader(sTextFile)
        Dim sLine As String
        sLine = sr.ReadLine

        Do Until sLine Is Nothing
            ' Lines are stored exactly as read, so leading or trailing spaces make distinct
            ' entries. A repeated line keeps its first position, and the returned position is not
            ' needed here.
            If sLine <> "" Then i_GetTriePositionForString(sLine, sBaseLineList, iBaseLineListLessPtr, iBaseLineListMorePtr, iBaseLineListCount)
            sLine = sr.ReadLine
        Loop
        sr.Close()
    End Sub

End Module
