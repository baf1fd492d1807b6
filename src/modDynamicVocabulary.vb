''' <summary>
''' Keeps a growable vocabulary in parallel arrays indexed from 1: word text, a count per word, and
''' left and right links that order the words alphabetically. It also keeps a small stop-word set
''' and the Integer flags that control how words are cleaned. InitialiseVocabulary must run first.
''' It loads the stop words, sizes the arrays and can reload a saved vocabulary from three files
''' named after one base path (.txt, .left.dat and .right.dat). It also records that base path,
''' which SaveVocabulary and CopyLastSavedVocabularyToNewLocation later use. Words enter through
''' i_FindWordInVocabularyOrAddIt, which doubles the arrays when needed and passes the shared arrays
''' to a trie routine that returns the word's ID. The word-list methods split text on spaces and
''' feed that routine, and s_ConvertArrayToStringUsingVocabulary turns word IDs back into text.
''' </summary>
Module modDynamicVocabulary

    ''' <summary>
    ''' Word text by ID. Loading and saving both run from index 1 to igVocabTotalWords, so the saved
    ''' files hold nothing from slot 0.
    ''' </summary>
    Public sgVocab() As String
    ''' <summary>
    ''' Count for each word ID, parallel to sgVocab. It is saved as the number after the tab on each
    ''' line of the .txt file.
    ''' </summary>
    Public igVocabCount() As Integer
    Private igLeftVocabArrayPointer() As Integer 'contains the ID in sgVocab of the next left word when the words are in alphabetical order
    Private igRightVocabArrayPointer() As Integer 'contains the ID in sgVocab of the next right word when the words are in alphabetical order
    ''' <summary>
    ''' Number of words held, which is also the highest ID in use. The trie routine receives it by
    ''' reference when words are added.
    ''' </summary>
    Public igVocabTotalWords As Integer
    Private sgVocabSaveFileName As String
    ''' <summary>
    ''' Current upper bound of the four vocabulary arrays. It stays zero until InitialiseVocabulary
    ''' runs, and the early exit there tests for a nonzero value.
    ''' </summary>
    Private igVocabMaxTotalWords As Integer
    ''' <summary>
    ''' The Integer flags from here down are tested directly in If statements, so any nonzero value
    ''' turns an option on. A flag tested with Not, such as
    ''' igIndexWordsContainingNonUKASCIICharacters, needs 0 or -1, because Not on an Integer is
    ''' bitwise: Not 1 is -2, which still counts as true.
    ''' </summary>
    Public igBasicStemmingNoPlurals As Integer
    Public igUseStopWords As Integer
    ''' <summary>
    ''' Storage for the stop-word trie, with bounds 0 to 50. LoadStopWords inserts 42 words.
    ''' </summary>
    Private sgStopWord(50) As String
    ''' <summary>
    ''' The less and more link arrays are always passed to the trie routine together with sgStopWord
    ''' and iStopWordCount.
    ''' </summary>
    Private igStopWordLessPtr(50) As Integer
    Private igStopWordMorePtr(50) As Integer
    ''' <summary>
    ''' Becomes nonzero once LoadStopWords has run, so later calls to LoadStopWords return at once.
    ''' </summary>
    Private iStopWordCount As Integer
    Public igNoTripleLetters As Integer
    Public igPorterWordStemming As Integer
    Public igIgnoreEscapedWords As Integer
    Public igIgnoreWordsContainingNumbers As Integer
    Public igIgnoreWordsContainingURLs As Integer
    Public igOnlyIndexWordsContainingASCIICharacters As Integer
    Public igIndexWordsContainingNonUKASCIICharacters As Integer
    Public igRemovePunctuationFromWords As Integer


    ''' <summary>
    ''' Called from InitialiseVocabulary. Because of the guard on the next line, the list is
    ''' inserted only once per run of the program.
    ''' </summary>
    Private Sub LoadStopWords()
        If iStopWordCount > 0 Then Exit Sub
        Dim sWord As String

        ' Each insertion passes True as the last argument, the opposite of the False lookup in
        ' b_IsStopWord. Every entry is in lower case.
        sWord = "the"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "of"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "to"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "and"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "a"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "in"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "that"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "is"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "it"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "for"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "i"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "on"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "with"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "as"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "are"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "be"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "this"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "you"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "by"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "have"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "was"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "not"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "at"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "but"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "from"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "they"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "or"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "we"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "he"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "an"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "about"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "will"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "more"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "their"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "all"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "if"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "his"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "has"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "what"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "my"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "com"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
        sWord = "www"
        i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, True)
    End Sub

    ''' <summary>
    ''' Looks the word up in the stop-word trie without adding it, and treats any position above 0
    ''' as a stop word.
    ''' </summary>
    Public Function b_IsStopWord(ByVal sWord As String) As Boolean
        If i_GetTriePositionForString(sWord, sgStopWord, igStopWordLessPtr, igStopWordMorePtr, iStopWordCount, False) > 0 Then Return True Else Return False
    End Function

    Public Sub InitialiseVocabulary(ByRef sBaseFileNameAndPath As String, Optional ByRef iExpectedVocabularySize As Integer = 0, Optional ByRef iIgnoreExistingVocabulary As Integer = 0, Optional ByRef iIgnoreIfVocabularyAlreadyLoaded As Integer = 0, Optional ByVal bUseFilesToSaveAndOrLoadVocab As Boolean = True)

        Dim iTab, i As Integer
        Dim sRecord As String
        Dim iVocabLoop As Integer
        Dim iFile As Integer

        ' igVocabMaxTotalWords > 0 yields -1, and -1 And the flag equals the flag. So this returns
        ' early whenever the arrays are already sized and the flag is nonzero.
        If igVocabMaxTotalWords > 0 And iIgnoreIfVocabularyAlreadyLoaded Then Exit Sub
        LoadStopWords()
        ' A missing name only shows a message. Execution carries on, and the empty name is stored
        ' as the save name at the end.
        If sBaseFileNameAndPath = "" And bUseFilesToSaveAndOrLoadVocab Then MsgBox("System error! A filename must be given in InitialiseVocabulary.")
        ' Without a size hint the arrays get bound 100000, which is 100001 slots counting the
        ' unused slot 0.
        If iExpectedVocabularySize > 0 Then igVocabMaxTotalWords = iExpectedVocabularySize Else igVocabMaxTotalWords = 100000
        ' ReDim without Preserve discards any vocabulary already in memory, so a second call
        ' starts empty unless the saved files are reloaded.
        ReDim sgVocab(igVocabMaxTotalWords)
        ReDim igLeftVocabArrayPointer(igVocabMaxTotalWords)
        ReDim igRightVocabArrayPointer(igVocabMaxTotalWords)
        ReDim igVocabCount(igVocabMaxTotalWords)
        igVocabTotalWords = 0
        ' Not on the Integer argument is bitwise. The saved files are skipped only when
        ' iIgnoreExistingVocabulary is -1. A value of 1 gives Not 1 = -2, which is still true, so
        ' the files load.
        If bUseFilesToSaveAndOrLoadVocab And Not iIgnoreExistingVocabulary And IO.File.Exists(sBaseFileNameAndPath & ".txt") Then
            FileOpen(1, sBaseFileNameAndPath & ".txt", OpenMode.Input)
            'load data in
            Do While Not EOF(1)
                sRecord = LineInput(1)
                ' Each line is expected as word, tab, count. Lines without a tab get no ID, so the
                ' k-th line that has a tab becomes ID k. This numbering must match the record
                ' order in the .dat files.
                iTab = InStr(sRecord, vbTab)
                If iTab > 0 Then
                    ' Grows before the slot is needed. With bound 100000 and 100000 words already
                    ' read, the next line first raises the bound to 200000 and then takes ID
                    ' 100001.
                    If igVocabTotalWords = igVocabMaxTotalWords Then
                        igVocabMaxTotalWords = igVocabMaxTotalWords * 2
                        ReDim Preserve sgVocab(igVocabMaxTotalWords)
                        ReDim Preserve igLeftVocabArrayPointer(igVocabMaxTotalWords)
                        ReDim Preserve igRightVocabArrayPointer(igVocabMaxTotalWords)
                        ReDim Preserve igVocabCount(igVocabMaxTotalWords)
                    End If
                    igVocabTotalWords = igVocabTotalWords + 1
                    ' The word is the text before the first tab. Val reads the leading number
                    ' after it, so "cat<TAB>17" gives word "cat" with count 17, and a count that
                    ' is not a number becomes 0.
                    sgVocab(igVocabTotalWords) = Left(sRecord, iTab - 1)
                    igVocabCount(igVocabTotalWords) = Val(Mid(sRecord, iTab + 1))
                End If
            Loop
            FileClose(1)
            ' The link files hold one Integer record per word in ID order, read in binary mode.
            ' IDs and links only agree if all three files come from the same SaveVocabulary call.
            FileOpen(1, sBaseFileNameAndPath & ".left.dat", OpenMode.Binary)
            For iVocabLoop = 1 To igVocabTotalWords
                FileGet(1, igLeftVocabArrayPointer(iVocabLoop))
            Next iVocabLoop
            FileClose(1)
            FileOpen(1, sBaseFileNameAndPath & ".right.dat", OpenMode.Binary)
            For iVocabLoop = 1 To igVocabTotalWords
                FileGet(1, igRightVocabArrayPointer(iVocabLoop))
            Next iVocabLoop
            FileClose(1)
        End If
        ' Stored even when files are not used. SaveVocabulary writes under this name and refuses
        ' to save when it is empty.
        sgVocabSaveFileName = sBaseFileNameAndPath
    End Sub

    Public Sub LoadStartingVocabularyIfExists(ByRef sFileName As String)
        On Error Resume Next
        Exit Sub
        If IO.File.Exists(sFileName) Then
            FileOpen(1, sFileName, OpenMode.Input)
            Dim iTab As Integer
            Dim sRecord As String
            Dim i As Integer
            Do While Not EOF(1)
                sRecord = LineInput(1)
                iTab = InStr(sRecord, vbTab)
                If iTab > 0 Then sRecord = Left(sRecord, iTab - 1)
                If sRecord <> "" Then i = i_FindWordInVocabularyOrAddIt(sRecord, 1)
            Loop
            FileClose(1)
        End If
    End Sub

    Public Function i_FindWordInVocabularyOrAddIt(ByRef sWord As String, ByRef iWordCount As Integer) As Integer
        On Error GoTo LogError
        ' Growth is checked before the lookup, so a word added by the trie routine always lands
        ' inside the arrays. With bound 100000, reaching 99999 words doubles the bound to 200000.
        ' This expects InitialiseVocabulary to have sized the arrays, because doubling a zero
        ' bound leaves it at zero.
        If igVocabTotalWords >= igVocabMaxTotalWords - 1 Then
            igVocabMaxTotalWords = igVocabMaxTotalWords * 2
            ReDim Preserve sgVocab(igVocabMaxTotalWords)
            ReDim Preserve igLeftVocabArrayPointer(igVocabMaxTotalWords)
            ReDim Preserve igRightVocabArrayPointer(igVocabMaxTotalWords)
            ReDim Preserve igVocabCount(igVocabMaxTotalWords)
        End If
        ' The trie routine gets the shared arrays and the running total. Callers use its return
        ' value as the word's index into sgVocab. iWordCount is passed through to be recorded
        ' against the word.
        i_FindWordInVocabularyOrAddIt = i_GetTriePositionForStringAndRecordCount(sWord, iWordCount, sgVocab, igVocabCount, igLeftVocabArrayPointer, igRightVocabArrayPointer, igVocabTotalWords)
        Exit Function
' Any error here, including a failed ReDim, shows the word and then End stops the whole
' application, so vocabulary not yet saved is lost.
LogError:
        MsgBox("System error in i_FindWordInVocabularyOrAddIt at word " & sWord & " and wordcount " & iWordCount & "! Probably not enough memory." & vbCrLf & Err.Description)
        End
    End Function

    Public Sub SaveVocabulary()
        On Error GoTo LogError
        Dim iFile As Integer
        Dim iFile2 As Integer
        Dim iFile3 As Integer
        Dim i As Integer
        ' Set only by InitialiseVocabulary, so a save before that call stops here.
        If sgVocabSaveFileName = "" Then
            MsgBox("Error! Vocabulary save file name not set!")
            Exit Sub
        End If
        ' Existing .txt, .left.dat and .right.dat files are renamed to .bak before the rewrite, so
        ' the previous files remain after a failed save.
        If IO.File.Exists(sgVocabSaveFileName & ".bak") Then
            ' Old backups are deleted first because Rename raises an error when the target name
            ' already exists. The .txt backup is named base.bak, not base.txt.bak.
            Kill(sgVocabSaveFileName & ".bak")
        End If
        If IO.File.Exists(sgVocabSaveFileName & ".left.dat.bak") Then
            Kill(sgVocabSaveFileName & ".left.dat.bak")
        End If
        If IO.File.Exists(sgVocabSaveFileName & ".right.dat.bak") Then
            Kill(sgVocabSaveFileName & ".right.dat.bak")
        End If
        If IO.File.Exists(sgVocabSaveFileName & ".txt") Then
            Rename(sgVocabSaveFileName & ".txt", sgVocabSaveFileName & ".bak")
        End If
        If IO.File.Exists(sgVocabSaveFileName & ".left.dat") Then
            Rename(sgVocabSaveFileName & ".left.dat", sgVocabSaveFileName & ".left.dat.bak")
        End If
        If IO.File.Exists(sgVocabSaveFileName & ".right.dat") Then
            Rename(sgVocabSaveFileName & ".right.dat", sgVocabSaveFileName & ".right.dat.bak")
        End If
        ' The .txt file is written anew. Its line order must match the .left.dat and .right.dat
        ' records written in the same loop.
        Dim swWrite As New IO.StreamWriter(sgVocabSaveFileName & ".txt", False)
        ' FreeFile picks unused file numbers. The earlier renames matter here: opening in Binary
        ' mode does not truncate an existing file, so stale records past the new end would
        ' otherwise remain.
        iFile = FreeFile()
        FileOpen(iFile, sgVocabSaveFileName & ".left.dat", OpenMode.Binary)
        iFile2 = FreeFile()
        FileOpen(iFile2, sgVocabSaveFileName & ".right.dat", OpenMode.Binary)
        For i = 1 To igVocabTotalWords
            ' Format with an empty pattern writes the plain number, for example "cat<TAB>17". A
            ' word containing a tab or line break would be split differently on reload and shift
            ' every later ID.
            swWrite.WriteLine(sgVocab(i) & vbTab & Format(igVocabCount(i), ""))
            ' Each FilePut writes one Integer record, matching the FileGet reads in
            ' InitialiseVocabulary.
            FilePut(iFile, igLeftVocabArrayPointer(i))
            FilePut(iFile2, igRightVocabArrayPointer(i))
        Next i
        FileClose(iFile, iFile2)
        swWrite.Close()
        Exit Sub
' The first error is shown and the save stops, closing the files it opened.
LogError:
        MsgBox("Error with vocabulary!" & vbCrLf & Err.Description)
        ' The file numbers stay 0 until FreeFile assigns them, so only files that were actually
        ' opened get closed.
        If iFile > 0 Then FileClose(iFile)
        If iFile2 > 0 Then FileClose(iFile2)
        If Not swWrite Is Nothing Then swWrite.Close()
    End Sub

    Public Sub CopyLastSavedVocabularyToNewLocation(ByRef sNewFileNameAndPath As String)
        On Error GoTo LogError
        ' The .txt, .left.dat and .right.dat files are copied to the new base name. Errors are
        ' shown and not raised.
        FileCopy(sgVocabSaveFileName & ".txt", sNewFileNameAndPath & ".txt")
        FileCopy(sgVocabSaveFileName & ".left.dat", sNewFileNameAndPath & ".left.dat")
        FileCopy(sgVocabSaveFileName & ".right.dat", sNewFileNameAndPath & ".right.dat")
        Exit Sub
LogError:
        MsgBox("System error trying to copy vocabulary to " & sNewFileNameAndPath & "." & vbCrLf & Err.Description)
    End Sub

    Public Sub AddPlainTextWordListToVocabulary(ByRef sPlainTextWordList As String, ByRef iWordFrequencyToRecordInVocabulary As Integer)
        Dim iStartPos, iEndPos As Integer
        iStartPos = 1
        ' Splits on single spaces, starting each search one character past the word start. "cat
        ' dog" gives "cat" from positions 1 to 3, then "dog" as the tail. With "a  b" the double
        ' space leaves " b" as a word.
        iEndPos = InStr(iStartPos + 1, sPlainTextWordList, " ")
        Do While iEndPos > 0
            ' Words are lower-cased before lookup. No validity check runs here, unlike the
            ' indexing version below, and the returned ID is discarded.
            Dim sWord As String = LCase(Mid(sPlainTextWordList, iStartPos, iEndPos - iStartPos))
            i_FindWordInVocabularyOrAddIt(sWord, iWordFrequencyToRecordInVocabulary)
            iStartPos = iEndPos + 1
            iEndPos = InStr(iStartPos + 1, sPlainTextWordList, " ")
        Loop
        ' The text after the last space is added as the final word. An empty list adds nothing,
        ' because InStr finds no space and the length is zero.
        If Len(sPlainTextWordList) > 0 Then
            Dim sWord As String = LCase(Mid(sPlainTextWordList, iStartPos))
            i_FindWordInVocabularyOrAddIt(sWord, iWordFrequencyToRecordInVocabulary)
        End If
    End Sub

    Public Sub AddPlainTextWordListToVocabularyAndBuildIndex(ByRef sPlainTextWordList As String, ByRef iSourceID As Integer, ByRef iArraySourceID() As Integer, ByRef iArrayWordID() As Integer, ByRef iArrayItemCount As Integer, ByRef iArrayMaxItems As Integer, ByRef iWordFrequencyToRecordInVocabulary As Integer)
        'sPlainTextWordList should contain the list of space separated words
        'iWordFrequencyToRecordInVocabulary should contain 1 if only one instance of each word is to be recorded at the sentence level
        'or should equal iSourceID if the number of occurences is to be recorded at the corpus level
        'iSourceID is the ID of the source in the source array
        'iArraySourceID is updated so that the position iArrayItemCount contains the source ID 
        'iArrayWordID is updated so that the position iArrayItemCount contains the word ID (i.e. its ID in the sgVocabulary array)
        'iArrayItemCount is incremented by 1 and reset if necessary
        'iArrayMaxItems is the max number of items unless the array size is increased
        'This is designed for indexing the position of words in sentences
        Dim iStartPos, iEndPos As Integer
        Dim iWordID As Integer
        ' Skips one leading space. " cat dog" starts at 2, finds the space at 5 and takes "cat".
        If InStr(sPlainTextWordList, " ") = 1 Then
            If Len(sPlainTextWordList) = 1 Then iStartPos = 1 Else iStartPos = 2
        Else
            iStartPos = 1
        End If
        iEndPos = InStr(iStartPos + 1, sPlainTextWordList, " ")
        Do While iEndPos > 0
            Dim sWord As String = LCase(Mid(sPlainTextWordList, iStartPos, iEndPos - iStartPos))
            ' i_WordIsValidToIndex takes the word by reference and may clean or stem it, so the
            ' vocabulary receives the altered form. Rejected words take no array slot.
            If i_WordIsValidToIndex(sWord) Then
                iWordID = i_FindWordInVocabularyOrAddIt(sWord, iWordFrequencyToRecordInVocabulary)
                ' The count rises before storing, so items fill 1 to iArrayItemCount. A capacity
                ' of 1000 becomes 2000 when the 1001st item arrives. iArrayMaxItems must be above
                ' zero, since doubling zero leaves no room.
                iArrayItemCount = iArrayItemCount + 1
                If iArrayItemCount > iArrayMaxItems Then
                    iArrayMaxItems = iArrayMaxItems * 2
                    ReDim Preserve iArraySourceID(iArrayMaxItems)
                    ReDim Preserve iArrayWordID(iArrayMaxItems)
                End If
                iArraySourceID(iArrayItemCount) = iSourceID
                iArrayWordID(iArrayItemCount) = iWordID
            End If
            iStartPos = iEndPos + 1
            iEndPos = InStr(iStartPos + 1, sPlainTextWordList, " ")
        Loop
        ' The tail word after the last space is filtered and stored the same way as words inside
        ' the loop.
        If Len(sPlainTextWordList) > 0 Then
            Dim sWord As String = LCase(Mid(sPlainTextWordList, iStartPos))
            If i_WordIsValidToIndex(sWord) Then
                iWordID = i_FindWordInVocabularyOrAddIt(sWord, iWordFrequencyToRecordInVocabulary)
                iArrayItemCount = iArrayItemCount + 1
                If iArrayItemCount > iArrayMaxItems Then
                    iArrayMaxItems = iArrayMaxItems * 2
                    ReDim Preserve iArraySourceID(iArrayMaxItems)
                    ReDim Preserve iArrayWordID(iArrayMaxItems)
                End If
                iArraySourceID(iArrayItemCount) = iSourceID
                iArrayWordID(iArrayItemCount) = iWordID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Strips a trailing "s" only from words longer than two characters that do not end in is, us,
    ''' ss or as. Examples: "cats" becomes "cat", "its" becomes "it", "john's" loses both characters
    ''' to give "john", while "bus", "glass", "gas" and "is" stay unchanged.
    ''' </summary>
    Public Sub RemovePlurals(ByRef sWord As String)
        Dim sLastLetters As String
        Dim sWordStart As String
        If Right(sWord, 1) = "s" Then
            If Len(sWord) > 2 Then
                If Right(sWord, 2) <> "is" Then
                    If Right(sWord, 2) <> "us" Then
                        If Right(sWord, 2) <> "ss" Then
                            If Right(sWord, 2) <> "as" Then
                                If Right(sWord, 2) = "'s" Then
                                    sWord = Left(sWord, Len(sWord) - 2)
                                Else
                                    sWord = Left(sWord, Len(sWord) - 1)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empties the word when any character appears three times in a row. "zzz" and "aaah" are
    ''' cleared, while "bookkeeper" is kept because it has only pairs. Words shorter than three
    ''' characters are left alone.
    ''' </summary>
    Private Sub BanTripleLetterWords(ByRef sWord As String)
        Dim iLen, i As Integer
        Dim sLetterCandidate As String
        Dim iLetterCount As Integer
        iLen = Len(sWord)
        If iLen < 3 Then Exit Sub
        sLetterCandidate = Left(sWord, 1)
        iLetterCount = 1
        For i = 2 To iLen
            If Mid(sWord, i, 1) = sLetterCandidate Then
                iLetterCount = iLetterCount + 1
                If iLetterCount > 2 Then
                    sWord = ""
                    Exit Sub
                End If
            Else
                ' A different character starts a new run of length 1.
                iLetterCount = 1
                sLetterCandidate = Mid(sWord, i, 1)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Returns 0 through any Exit Function, because that is the default value, and -1 only at the
    ''' end. Callers treat the result as a Boolean, and sWord is returned by reference in its
    ''' cleaned and stemmed form.
    ''' </summary>
    Private Function i_WordIsValidToIndex(ByRef sWord As String) As Integer

        'Return 0 if this is an invalid word
        'Return -1 if this is a valid word that can be indexed
        Dim iLen As Integer
        Dim sLetter As String
        Dim iNeedsCleaning As Integer
        Dim sTestLetter As String

        ' iNeedsCleaning is set only inside this scan. With this flag off, the URL, entity, number
        ' and punctuation handling below never runs, and only stemming applies.
        If igOnlyIndexWordsContainingASCIICharacters Then
            'use this to remove words with weird non-ASCII characters
            For iLen = 1 To Len(sWord)
                sLetter = Mid(sWord, iLen, 1)
                Select Case sLetter
                    ' These characters keep the word but mark it for the cleaning pass. The "0" To
                    ' "9" range compares single characters as strings.
                    Case "'", """", "&", ";", ":", ",", ".", "#", "-", "(", ")", """", """", "?", "0" To "9"
                        'allow quotes, minced words, times, numbers, decimal places, hyphens and brackets, but clean the word later
                        iNeedsCleaning = -1
                    Case "a" To "z"
                        'don't exclude English text! this bit is what makes this a UK English system 
                    Case "a"
                        If Not igIndexWordsContainingNonUKASCIICharacters Then Exit Function
                    ' Accented Latin letters in this range are allowed only when the non-UK flag
                    ' is set, and ÷ and × are rejected even then.
                    Case "¿" To "ÿ"
                        If Not igIndexWordsContainingNonUKASCIICharacters Then Exit Function
                        If sLetter = "÷" Then Exit Function
                        If sLetter = "×" Then Exit Function
                    Case "¡"
                        If Not igIndexWordsContainingNonUKASCIICharacters Then Exit Function
                    ' Any character not listed, such as a space, "@" or "/", rejects the word.
                    Case Else
                        Exit Function
                End Select
            Next iLen
        End If

        If iNeedsCleaning Then
            ' Rejects the word when "://" appears anywhere in it.
            If igIgnoreWordsContainingURLs Then
                'remove words that contain a url
                If InStr(sWord, "://") > 0 Then Exit Function
            End If
            If igIgnoreEscapedWords Then
                'treat escaped HTML characters as word splitters
                If InStr(sWord, "&") > 0 Then Exit Function
                If InStr(sWord, "#") > 0 Then Exit Function
                If InStr(sWord, ";") > 0 Then Exit Function
            Else
                ' In this branch a word may contain "&", "#" or ";" but may not begin with one.
                If Left(sWord, 1) = "&" Then Exit Function
                If Left(sWord, 1) = "#" Then Exit Function
                If Left(sWord, 1) = ";" Then Exit Function
                'try to ignore minced words minimally
                If InStr(sWord, "&") > 0 Then
                    ' Entities are decoded only when both "&" and ";" appear. Most become an
                    ' apostrophe, quote or hyphen. The next lines cut the word at "&lt;",
                    ' "&nbsp;", "&mdash;" or "&#160;", and keep only the text after the last
                    ' "&gt;".
                    If InStr(sWord, ";") > 0 Then
                        If InStr(sWord, "&amp;") > 0 Then sWord = Replace(sWord, "&amp;", "&")
                        If InStr(sWord, "&quot;") > 0 Then sWord = Replace(sWord, "&quot;", "'")
                        ' For example, "it&rsquo;s" becomes "it's", which RemovePlurals can later
                        ' shorten to "it".
                        If InStr(sWord, "&rsquo;") > 0 Then sWord = Replace(sWord, "&rsquo;", "'")
                        If InStr(sWord, "&rdquo;") > 0 Then sWord = Replace(sWord, "&rdquo;", "'")
                        If InStr(sWord, "&apos;") > 0 Then sWord = Replace(sWord, "&apos;", "'")
                        If InStr(sWord, "&#39;") > 0 Then sWord = Replace(sWord, "&#39;", "'")
                        If InStr(sWord, "&#45;") > 0 Then sWord = Replace(sWord, "&#45;", "-")
                        If InStr(sWord, "&#039;") > 0 Then sWord = Replace(sWord, "&#039;", "'")
                        If InStr(sWord, "&#146;") > 0 Then sWord = Replace(sWord, "&#146;", "'")
                        If InStr(sWord, "&#8211;") > 0 Then sWord = Replace(sWord, "&#8211;", "-")
                        If InStr(sWord, "&#8212;") > 0 Then sWord = Replace(sWord, "&#8212;", "-")
                        If InStr(sWord, "&#8217;") > 0 Then sWord = Replace(sWord, "&#8217;", "'")
                        If InStr(sWord, "&#8220;") > 0 Then sWord = Replace(sWord, "&#8220;", """")
                        If InStr(sWord, "&#8221;") > 0 Then sWord = Replace(sWord, "&#8221;", """")
                        If InStr(sWord, "&#8230;") > 0 Then sWord = Replace(sWord, "&#8230;", "")
                        ' "word&lt;b&gt;" is cut at "&lt;" and becomes "word". The "&gt;" step
                        ' then finds nothing to act on.
                        If InStr(sWord, "&lt;") > 0 Then sWord = Left(sWord, InStr(sWord, "&lt;") - 1)
                        If InStr(sWord, "&nbsp;") > 0 Then sWord = Left(sWord, InStr(sWord, "&nbsp;") - 1)
                        If InStr(sWord, "&mdash;") > 0 Then sWord = Left(sWord, InStr(sWord, "&mdash;") - 1)
                        If InStr(sWord, "&#160;") > 0 Then sWord = Left(sWord, InStr(sWord, "&#160;") - 1)
                        If InStr(sWord, "&gt;") > 0 Then sWord = Mid(sWord, InStrRev(sWord, "&gt;") + Len("&gt;"))
                    End If
                End If
            End If

            ' With this flag on, any digit rejects the word. Otherwise only a leading digit does,
            ' so "10:30" and "3.5" are rejected while "mp3" is kept.
            If igIgnoreWordsContainingNumbers Then
                'remove numbers
                If InStr(sWord, "0") > 0 Then Exit Function
                If InStr(sWord, "1") > 0 Then Exit Function
                If InStr(sWord, "2") > 0 Then Exit Function
                If InStr(sWord, "3") > 0 Then Exit Function
                If InStr(sWord, "4") > 0 Then Exit Function
                If InStr(sWord, "5") > 0 Then Exit Function
                If InStr(sWord, "6") > 0 Then Exit Function
                If InStr(sWord, "7") > 0 Then Exit Function
                If InStr(sWord, "8") > 0 Then Exit Function
                If InStr(sWord, "9") > 0 Then Exit Function
            Else
                'remove time and decimals
                sTestLetter = Left(sWord, 1)
                If sTestLetter >= "0" AndAlso sTestLetter <= "9" Then Exit Function
            End If

            ' An empty word at this point, left empty by the entity handling, is rejected.
            If sWord <> "" Then
                'manage quotes and hyphens better, but remove after the final word
                sTestLetter = Left(sWord, 1)
                ' Removes up to three leading quotes, apostrophes or hyphens. "''quoted" becomes
                ' "quoted", and a word made only of such characters, like "---", becomes empty and
                ' is rejected.
                If sTestLetter = """" Or sTestLetter = "'" Or sTestLetter = "-" Then
                    sWord = Mid(sWord, 2)
                    If sWord = "" Then Exit Function
                    sTestLetter = Left(sWord, 1)
                    If sTestLetter = """" Or sTestLetter = "'" Or sTestLetter = "-" Then
                        sWord = Mid(sWord, 2)
                        If sWord = "" Then Exit Function
                        sTestLetter = Left(sWord, 1)
                        If sTestLetter = """" Or sTestLetter = "'" Or sTestLetter = "-" Then
                            sWord = Mid(sWord, 2)
                            If sWord = "" Then Exit Function
                        End If
                    End If
                End If
                ' Keeps the text before the first ")", before the first "--", after the last "("
                ' and after the last ":". So "note)" becomes "note", "well--then" becomes "well",
                ' "(see" becomes "see" and "re:topic" becomes "topic".
                If InStr(sWord, ")") > 0 Then sWord = Left(sWord, InStr(sWord, ")") - 1)
                If InStr(sWord, "--") > 0 Then sWord = Left(sWord, InStr(sWord, "--") - 1)
                If InStr(sWord, "(") > 0 Then
                    If InStr(sWord, "linktocomments") > 0 Then Exit Function
                    sWord = Mid(sWord, InStrRev(sWord, "(") + 1)
                End If
                If InStr(sWord, ":") > 0 Then sWord = Mid(sWord, InStrRev(sWord, ":") + 1)
                If sWord = "" Then Exit Function
            Else
                Exit Function
            End If

            ' Strips up to three trailing marks, so "end.\"" becomes "end". Any , . " ; ? ¿ or ¡
            ' still inside the word then rejects it: "u.s." becomes "u.s" and is rejected. Inner
            ' hyphens and apostrophes survive, as in "don't".
            If igRemovePunctuationFromWords Then
                'remove hanging punctuation in case it is not removed for word recording
                Dim sEndCharacter As String
                'remove from end
                sEndCharacter = Right(sWord, 1)
                If sEndCharacter = "." Or sEndCharacter = "," Or sEndCharacter = ";" Or sEndCharacter = ":" Or sEndCharacter = "-" Or sEndCharacter = "'" Or sEndCharacter = """" Then
                    sWord = Left(sWord, Len(sWord) - 1)
                    If sWord = "" Then Exit Function
                    sEndCharacter = Right(sWord, 1)
                    If sEndCharacter = "." Or sEndCharacter = "," Or sEndCharacter = ";" Or sEndCharacter = ":" Or sEndCharacter = "-" Or sEndCharacter = "'" Or sEndCharacter = """" Then
                        sWord = Left(sWord, Len(sWord) - 1)
                        If sWord = "" Then Exit Function
                        sEndCharacter = Right(sWord, 1)
                        If sEndCharacter = "." Or sEndCharacter = "," Or sEndCharacter = ";" Or sEndCharacter = ":" Or sEndCharacter = "-" Or sEndCharacter = "'" Or sEndCharacter = """" Then
                            sWord = Left(sWord, Len(sWord) - 1)
                            If sWord = "" Then Exit Function
                        End If
                    End If
                End If
                If InStr(sWord, ",") > 0 Then Exit Function
                If InStr(sWord, ".") > 0 Then Exit Function
                If InStr(sWord, """") > 0 Then Exit Function
                If InStr(sWord, ";") > 0 Then Exit Function
                If InStr(sWord, "?") > 0 Then Exit Function
                If InStr(sWord, "¿") > 0 Then Exit Function
                If InStr(sWord, "¡") > 0 Then Exit Function
            End If
        End If

        ' Stemming runs whether or not cleaning ran. Plurals are removed first, then the Porter
        ' step, so both can apply to the same word.
        If igBasicStemmingNoPlurals Then RemovePlurals(sWord)

        If igPorterWordStemming Then PorterAlgorithm(sWord)

        ' Rejects an empty result, which also covers an empty input when no cleaning ran.
        If sWord = "" Then Exit Function

        'the word remains valid
        i_WordIsValidToIndex = -1

    End Function

    Public Function s_ConvertArrayToStringUsingVocabulary(ByRef iWordID() As Integer, ByVal iFirstWord As Integer, ByRef iLastWord As Integer, Optional ByRef iMaxWords As Integer = 0, Optional ByRef iWordIDToHighlight As Integer = 0, Optional ByRef iWordIDToIgnore As Integer = 0) As String
        Dim iWordPos As Integer
        Dim sResultText As String
        Dim iLastWordToUse, i As Integer

        ' Moves the start to eight words before the first match, but only if that is later than
        ' the given start. With start 1 and a match at 20, output begins at 12; with a match at 5
        ' it stays at 1. iFirstWord is ByVal, so the caller's value is unchanged.
        If iWordIDToHighlight > 0 Then
            For iWordPos = iFirstWord To iLastWord
                If iWordIDToHighlight = iWordID(iWordPos) Then
                    If iWordPos - 8 > iFirstWord Then iFirstWord = iWordPos - 8
                    Exit For
                End If
            Next iWordPos
        End If

        ' The first word is added with no separator before it. If iLastWord < iFirstWord, nothing
        ' is added and Nothing is returned, which compares equal to an empty string.
        If iWordIDToIgnore > 0 Then
            If iLastWord >= iFirstWord AndAlso iWordID(iFirstWord) <> iWordIDToIgnore Then sResultText = sgVocab(iWordID(iFirstWord))
        ElseIf iLastWord >= iFirstWord Then
            sResultText = sgVocab(iWordID(iFirstWord))
        End If

        iLastWordToUse = iLastWord

        If iMaxWords > 0 Then
            ' Caps the output by position. Start 12, end 100 and max 30 gives a last position of
            ' 42, so positions 12 to 42, 31 words, are used.
            If iLastWord - iFirstWord > iMaxWords Then iLastWordToUse = iMaxWords + iFirstWord
        End If

        If iWordIDToIgnore > 0 Then
            ' Ignored IDs are skipped but still take positions within the capped range.
            For i = iFirstWord + 1 To iLastWordToUse
                If iWordID(i) <> iWordIDToIgnore Then sResultText = sResultText & " " & sgVocab(iWordID(i))
            Next i
        Else
            For i = iFirstWord + 1 To iLastWordToUse
                sResultText = sResultText & " " & sgVocab(iWordID(i))
            Next i
        End If

        Return sResultText
    End Function

    Public Function s_PorterAlgorithm(ByVal sWord As String) As String
        'Returns the Porter stem of a word, e.g. running -> run
        Dim stemmer As New Lucene.Net.Tartarus.Snowball.Ext.PorterStemmer
        stemmer.SetCurrent(sWord)
        stemmer.Stem()
        Return stemmer.Current
    End Function

    Public Sub PorterAlgorithm(ByRef sWord As String)
        ' Wrapper that replaces the caller's string with its stem. i_WordIsValidToIndex calls it
        ' when igPorterWordStemming is set.
        sWord = s_PorterAlgorithm(sWord)
    End Sub

End Module
