Module EmotionDetectionTagged

    ''' <summary>
    ''' Parallel arrays start at index 1 and leave index 0 unused. Count is the number of entries in
    ''' use and Max is the current upper bound.
    ''' </summary>
    Public sgEmotionWord() As String
    ''' <summary>
    ''' Strengths are held one step nearer zero than in the lookup file.
    ''' </summary>
    Public igEmotionWordStrengthTake1() As Integer
    ''' <summary>
    ''' Hit counts per dictionary entry, added to during scoring.
    ''' </summary>
    Public igEmotionWordFreq() As Integer
    Public igEmotionWordCount As Integer
    Public igEmotionWordMax As Integer

    Public sgEmotionWordSecondary() As String
    Public igEmotionWordSecondaryStrengthTake1() As Integer
    Public igEmotionWordSecondaryFreq() As Integer
    Public igEmotionWordSecondaryCount As Integer
    Public igEmotionWordSecondaryMax As Integer

    Public sgEmoticon() As String
    Public igEmoticonStrength() As Integer
    Public igEmoticonCount As Integer
    Public igEmoticonMax As Integer

    Public sgNegatingWord() As String
    Public igNegatingWordCount As Integer
    Public igNegatingWordMax As Integer

    Public sgBoosterWord() As String
    Public igBoosterWordStrength() As Integer
    Public igBoosterWordCount As Integer
    Public igBoosterWordMax As Integer

    Public sgQuestionWord() As String
    Public igQuestionWordCount As Integer
    Public igQuestionWordMax As Integer

    Public sgIdiom() As String
    Public igIdiomStrength() As Integer
    Public igIdiomCount As Integer
    Public igIdiomMax As Integer

    Public sgSlangWord() As String
    Public sgSlangStandardEnglish() As String
    Public igSlangWordCount As Integer
    Public igSlangWordMax As Integer

    Public sgCorrectWord() As String
    Public igCorrectWordCount As Integer
    Public igCorrectWordMax As Integer

    ''' <summary>
    ''' Must end with a separator (\ or /), because file names are appended to it with no separator.
    ''' </summary>
    Public sgSentiStrengthFolder As String = "C:\SentStrength_Data\"

    Public sgSentimentLookupTable As String = "EmotionLookupTable.txt"
    Public sgSentimentLookupTable2 As String = "SentimentLookupTable.txt"
    Public sgEmotionLookupTableSecondary As String = "EmotionLookupTableSecondary.txt"
    Public sgEmoticonLookupTable As String = "EmoticonLookupTable.txt"
    Public sgBoosterWordList As String = "BoosterWordList.txt"
    Public sgQuestionWordList As String = "QuestionWords.txt"
    Public sgNegatingWordList As String = "NegatingWordList.txt"

    Public sgDictionary As String = "EnglishWordList.txt" 'used to suggest possible typo corrections to non-dictionary words
    Public sgDictionary2 As String = "Dictionary.txt"
    Public sgSlangLookupTable As String = "SlangLookupTable.txt"
    Public sgIdiomLookupTable As String = "IdiomLookupTable.txt" 'Format: IdiomSentiment<tab>Idiom1<tab>Idiom2...

    Public bgOpenFilesInUTF8 As Boolean = False

    ''' <summary>
    ''' The method codes are compared by value with igEmotionParagraphCombineMethod. They are
    ''' variables, so changing one changes which method matches.
    ''' </summary>
    Public EmotionParagraphCombineMax As Integer = 1
    Public EmotionParagraphCombineAverage As Integer = 2
    Public EmotionParagraphCombineTotal As Integer = 3
    Public igEmotionParagraphCombineMethod As Integer = EmotionParagraphCombineMax

    Public EmotionSentenceCombineAverage As Integer = 1
    Public EmotionSentenceCombineMax As Integer = 2
    Public EmotionSentenceCombineTotal As Integer = 3
    Public igEmotionSentenceCombineMethod As Integer = EmotionSentenceCombineMax

    Public bgAllowMultiplePositiveWordsToIncreasePositiveEmotion As Boolean = True
    Public bgAllowMultipleNegativeWordsToIncreaseNegativeEmotion As Boolean = True
    Public bgIgnoreNegativeEmotionInQuestionSentences As Boolean = False
    Public bgCountNeutralEmotionsAsPositiveForEmphasis As Boolean = True
    Public bgCountMultipleLettersAsEmotionBoosters As Boolean = True
    Public bgNegatingWordsFlipEmotion As Boolean = True
    Public bgIgnoreBoosterWordsAfterNegatives As Boolean = True
    ''' <summary>
    ''' Words after a negator are flipped while their distance is at most this value; with 1, the
    ''' next two words can flip.
    ''' </summary>
    Public igMaxWordsSinceNegativeToFlip As Integer = 1
    Public bgBoosterWordsIncreaseEmotion As Boolean = True
    Public bgMissCountsAsPlus2 As Boolean = True
    Public bgExclamationCountsAsPlus2 As Boolean = False
    Public bgCorrectSpellingsWithRepeatedLetter As Boolean = True
    Public bgYouOrYourIsPlus2UnlessSentenceNegative As Boolean = False
    Public igMinRepeatedLettersForBoost As Integer = 2
    Public bgUseEmoticons As Boolean = True
    Public bgUseMultiplePunctuationExclamationMarks As Boolean = True
    Public bgUseIdiomLookupTable As Boolean = True
    Public bgCorrectRepeatedLetters As Boolean = True
    Public sgLettersThatCantOccurTwiceWithinWords As String = "ahijkquvxyz"
    Public sgLettersThatCantOccurTwiceAtWordEndings As String = "achijkmnpqruvwxyz"

    'Report options
    Public bgReportSentimentStrengthClassifications As Boolean = True
    Public bgReportTranslation As Boolean = True
    Public bgReportTaggedText As Boolean = False
    Public bgReportTextConvertedFromTags As Boolean = False
    Public bgReportClassificationRationale As Boolean = True
    Public bgLogResults As Boolean = True
    Public bgDebugLogResults As Boolean = False

    Function s_ListCurrentOptions() As String
        Dim sReport As String

        sReport = "SentiStrengthFolder=" & sgSentiStrengthFolder & vbCrLf
        sReport = sReport & "EmotionLookupTable=" & sgSentimentLookupTable & " or " & sgSentimentLookupTable2 & vbCrLf
        If igEmotionSentenceCombineMethod = EmotionSentenceCombineAverage Then
            sReport = sReport & "EmotionSentenceCombineMethod =EmotionSentenceCombineAverage" & vbCrLf
        ElseIf igEmotionSentenceCombineMethod = EmotionSentenceCombineTotal Then
            sReport = sReport & "EmotionSentenceCombineMethod =EmotionSentenceCombineTotal" & vbCrLf
        Else
            sReport = sReport & "EmotionSentenceCombineMethod =EmotionSentenceCombineMax" & vbCrLf
        End If
        If igEmotionParagraphCombineMethod = EmotionParagraphCombineAverage Then
            sReport = sReport & "EmotionParagraphCombineMethod =EmotionParagraphCombineAverage" & vbCrLf
        ElseIf igEmotionParagraphCombineMethod = EmotionParagraphCombineTotal Then
            sReport = sReport & "EmotionParagraphCombineMethod =EmotionParagraphCombineTotal" & vbCrLf
        Else
            sReport = sReport & "EmotionParagraphCombineMethod =EmotionParagraphCombineMax" & vbCrLf
        End If
        sReport = sReport & "AllowMultiplePositiveWordsToIncreasePositiveEmotion=" & bgAllowMultiplePositiveWordsToIncreasePositiveEmotion & vbCrLf
        sReport = sReport & "AllowMultipleNegativeWordsToIncreaseNegativeEmotion=" & bgAllowMultipleNegativeWordsToIncreaseNegativeEmotion & vbCrLf
        sReport = sReport & "IgnoreNegativeEmotionInQuestionSentences=" & bgIgnoreNegativeEmotionInQuestionSentences & vbCrLf
        sReport = sReport & "CountNeutralEmotionsAsPositiveForEmphasis=" & bgCountNeutralEmotionsAsPositiveForEmphasis & vbCrLf
        sReport = sReport & "CountMultipleLettersAsEmotionBoosters=" & bgCountMultipleLettersAsEmotionBoosters & vbCrLf
        sReport = sReport & "NegatingWordsFlipEmotion=" & bgNegatingWordsFlipEmotion & vbCrLf
        sReport = sReport & "BoosterWordsIncreaseEmotion=" & bgBoosterWordsIncreaseEmotion & vbCrLf
        sReport = sReport & "MissCountsAsPlus2=" & bgMissCountsAsPlus2 & vbCrLf
        sReport = sReport & "ExclamationCountsAsPlus2=" & bgExclamationCountsAsPlus2 & vbCrLf
        sReport = sReport & "CorrectSpellingsWithRepeatedLetters=" & bgCorrectSpellingsWithRepeatedLetter & vbCrLf
        sReport = sReport & "YouOrYourIsPlus2UnlessSentenceNegative=" & bgYouOrYourIsPlus2UnlessSentenceNegative & vbCrLf
        sReport = sReport & "MinRepeatedLettersForBoost=" & igMinRepeatedLettersForBoost & vbCrLf
        sReport = sReport & "UseEmoticons=" & bgUseEmoticons & vbCrLf
        sReport = sReport & "UseMultiplePunctuationExclamationMarks=" & bgUseMultiplePunctuationExclamationMarks & vbCrLf
        sReport = sReport & "UseIdiomLookupTable=" & bgUseIdiomLookupTable
        s_ListCurrentOptions = sReport
    End Function
    Sub InitialiseEmotionDictionary(ByVal bOverrideAllLoadedData As Boolean)
        'Introduction: This procedure loads a list of words and associated emotion strengths into global variables
        'Inputs: Emotion Lookup Table location defined globally
        '        bOverrideAllLoadedData = false if this is a subsequent call to the procedure where data already loaded
        'Outputs: Global variables containing the dictionary of word and associated emotions
        'Relevant global variables: Emotion word lists + whole lot more to do with classification options

        Static bEmotionDictionaryAlreadyLoaded As Boolean

        Dim sEmotionDataFile As String 'location of the emotion data lookup table
        Dim sLine As String
        Dim sTokens() As String
        Dim reader As System.IO.StreamReader

        ' The Static flag makes later calls do nothing unless bOverrideAllLoadedData is True. An
        ' override reloads from disk and resets the counts and hit frequencies.
        If bEmotionDictionaryAlreadyLoaded And Not bOverrideAllLoadedData Then
            Exit Sub
        End If

        ' A backslash (or slash) after the first character marks a full path; otherwise the name is joined to
        ' sgSentiStrengthFolder.
        If Not sgSentimentLookupTable Is Nothing AndAlso sgSentimentLookupTable.LastIndexOfAny("\/".ToCharArray) > 0 Then
            If System.IO.File.Exists(sgSentimentLookupTable) Then
                sEmotionDataFile = sgSentimentLookupTable
            Else
                ' The fallback name is used exactly as given, without the folder.
                sEmotionDataFile = sgSentimentLookupTable2
            End If
        Else
            'If not file name passed with path, then assume in same folder
            If System.IO.File.Exists(sgSentiStrengthFolder & sgSentimentLookupTable) Then
                sEmotionDataFile = sgSentiStrengthFolder & sgSentimentLookupTable
            Else
                sEmotionDataFile = sgSentiStrengthFolder & sgSentimentLookupTable2
            End If
        End If

        If Not System.IO.File.Exists(sEmotionDataFile) Then
            ' End terminates the whole application once the message box is closed.
            MsgBox("Can't find sentiment lookup table! Program will close.", , sEmotionDataFile)
            End
        End If

        'Check for a UTF8 file, and if UTF8 detected, load as UTF8. Sort by length and save for efficiency when using wildcards.
        ReadFileSortFileSaveFile(sEmotionDataFile, sEmotionDataFile, bgOpenFilesInUTF8)

        ' Capacity starts at 5000 and doubles whenever the count passes it.
        igEmotionWordMax = 5000
        igEmotionWordCount = 0
        ReDim sgEmotionWord(igEmotionWordMax)
        ReDim igEmotionWordStrengthTake1(igEmotionWordMax)
        ReDim igEmotionWordFreq(igEmotionWordMax)

        'Load lists of words and associated emotions into global variables
        reader = New System.IO.StreamReader(sEmotionDataFile)
        sLine = reader.ReadLine
        While Not sLine Is Nothing
            If Not sLine = "" Then
                sTokens = sLine.Split(CType(vbTab, Char))
                If UBound(sTokens) >= 1 Then 'Ignore lines without a tab (or without a strength after a tab)
                    igEmotionWordCount = igEmotionWordCount + 1
                    If igEmotionWordCount > igEmotionWordMax Then
                        igEmotionWordMax = igEmotionWordMax * 2
                        ReDim Preserve sgEmotionWord(igEmotionWordMax)
                        ReDim Preserve igEmotionWordStrengthTake1(igEmotionWordMax)
                        ReDim Preserve igEmotionWordFreq(igEmotionWordMax)
                    End If
                    ' Only the emotion word lists trim the word; booster, emoticon and negating
                    ' entries are stored as read.
                    sgEmotionWord(igEmotionWordCount) = sTokens(0).Trim
                    ' Val reads the leading number. The value is then moved one step toward zero
                    ' for storage: 3 is kept as 2 and -4 as -3. SaveEmotionLookupTable adds the
                    ' step back when it writes.
                    igEmotionWordStrengthTake1(igEmotionWordCount) = CInt(Val(sTokens(1)))
                    If igEmotionWordStrengthTake1(igEmotionWordCount) > 0 Then
                        igEmotionWordStrengthTake1(igEmotionWordCount) -= 1 'positive words reduced by one
                    Else
                        igEmotionWordStrengthTake1(igEmotionWordCount) += 1 'negative words increased by one
                    End If
                End If
            End If
            sLine = reader.ReadLine
        End While
        reader.Close()
        bEmotionDictionaryAlreadyLoaded = True

    End Sub

    Sub InitialiseSecondaryEmotionDictionary(ByVal bOverrideAllLoadedData As Boolean)
        'Introduction: This procedure loads a list of words and associated emotion strengths into global variables
        'Inputs: Emotion Lookup Table location defined globally
        '        bOverrideAllLoadedData = false if this is a subsequent call to the procedure where data already loaded
        'Outputs: Global variables containing the dictionary of word and associated emotions
        'Relevant global variables: Emotion word lists + whole lot more to do with classification options

        Static bSecondaryEmotionDictionaryAlreadyLoaded As Boolean

        Dim sEmotionDataFile As String 'location of the emotion data lookup table
        Dim sLine As String
        Dim sTokens() As String
        Dim reader As System.IO.StreamReader

        If bSecondaryEmotionDictionaryAlreadyLoaded And Not bOverrideAllLoadedData Then
            Exit Sub
        End If

        ' The secondary table follows the primary table's rule: the bare name when the primary
        ' name holds a path, and the folder-joined name otherwise.
        If Not sgSentimentLookupTable Is Nothing AndAlso sgSentimentLookupTable.LastIndexOfAny("\/".ToCharArray) > 0 Then
            sEmotionDataFile = sgEmotionLookupTableSecondary
        Else
            'If not file name passed with path, then assume in same folder
            sEmotionDataFile = sgSentiStrengthFolder & sgEmotionLookupTableSecondary
        End If

        ' If this name is not found, the secondary list keeps its previous contents and the loaded
        ' flag stays unset.
        If Not System.IO.File.Exists(sEmotionDataFile) Then Exit Sub

        'Check for a UTF8 file, and if UTF8 detected, load as UTF8. Sort by length and save for efficiency when using wildcards.
        ReadFileSortFileSaveFile(sEmotionDataFile, sEmotionDataFile, bgOpenFilesInUTF8)

        igEmotionWordSecondaryMax = 100
        igEmotionWordSecondaryCount = 0
        ReDim sgEmotionWordSecondary(igEmotionWordSecondaryMax)
        ReDim igEmotionWordSecondaryStrengthTake1(igEmotionWordSecondaryMax)
        ReDim igEmotionWordSecondaryFreq(igEmotionWordSecondaryMax)

        'Load lists of words and associated emotions into global variables
        reader = New System.IO.StreamReader(sEmotionDataFile)
        sLine = reader.ReadLine
        While Not sLine Is Nothing
            If Not sLine = "" Then
                sTokens = sLine.Split(CType(vbTab, Char))
                If UBound(sTokens) >= 1 Then 'Ignore lines without a tab (or without a strength after a tab)
                    igEmotionWordSecondaryCount = igEmotionWordSecondaryCount + 1
                    If igEmotionWordSecondaryCount > igEmotionWordSecondaryMax Then
                        igEmotionWordSecondaryMax = igEmotionWordSecondaryMax * 2
                        ReDim Preserve sgEmotionWordSecondary(igEmotionWordSecondaryMax)
                        ReDim Preserve igEmotionWordSecondaryStrengthTake1(igEmotionWordSecondaryMax)
                        ReDim Preserve igEmotionWordSecondaryFreq(igEmotionWordSecondaryMax)
                    End If
                    sgEmotionWordSecondary(igEmotionWordSecondaryCount) = sTokens(0).Trim
                    igEmotionWordSecondaryStrengthTake1(igEmotionWordSecondaryCount) = CInt(Val(sTokens(1)))
                    If igEmotionWordSecondaryStrengthTake1(igEmotionWordSecondaryCount) > 0 Then
                        igEmotionWordSecondaryStrengthTake1(igEmotionWordSecondaryCount) -= 1 'positive words reduced by one
                    Else
                        igEmotionWordSecondaryStrengthTake1(igEmotionWordSecondaryCount) += 1 'negative words increased by one
                    End If
                End If
            End If
            sLine = reader.ReadLine
        End While
        reader.Close()
        bSecondaryEmotionDictionaryAlreadyLoaded = True

    End Sub
    ''' <summary>
    ''' sFileName is ByRef, so an empty name is replaced in the caller's variable by the path
    ''' actually written.
    ''' </summary>
    Sub SaveEmotionLookupTable(ByRef sFileName As String, Optional ByVal bOnlySaveUsedWords As Boolean = False)
        'Introduction: This procedure saves an updated emotion list to disk
        'Inputs: Emotion Lookup Table location defined globally
        'Relevant global variables: Emotion word lists + whole lot more to do with classification options

        Dim writer As System.IO.StreamWriter
        Dim i As Integer

        If sFileName = "" Then
            If Not sgSentimentLookupTable Is Nothing AndAlso sgSentimentLookupTable.LastIndexOfAny("\/".ToCharArray) > 0 Then
                sFileName = sgSentimentLookupTable
            Else
                'If not file name passed with path, then assume in same folder
                sFileName = sgSentiStrengthFolder & sgSentimentLookupTable
            End If
        End If

        ' False overwrites any existing file.
        writer = New System.IO.StreamWriter(sFileName, False)
        For i = 1 To igEmotionWordCount
            ' With bOnlySaveUsedWords, only words matched since the table was last loaded are
            ' written.
            If Not bOnlySaveUsedWords OrElse igEmotionWordFreq(i) > 0 Then
                If igEmotionWordStrengthTake1(i) >= 0 Then
                    ' Undoes the load offset: a stored 2 is written as 3 and a stored -3 as -4.
                    writer.WriteLine(sgEmotionWord(i) & vbTab & CStr(igEmotionWordStrengthTake1(i) + 1))
                Else
                    writer.WriteLine(sgEmotionWord(i) & vbTab & CStr(igEmotionWordStrengthTake1(i) - 1))
                End If
            End If
        Next
        writer.Close()

    End Sub

    Sub InitialiseBoosterWordList(ByVal bOverrideAllLoadedData As Boolean)
        'Introduction: This procedure loads a list of words and associated emotion strengths into global variables
        'Inputs: Emotion Lookup Table location defined globally
        'Outputs: Global variables containing the booster list
        'Relevant global variables: Emotion word lists + whole lot more to do with classification options

        Static bBoosterWordListAlreadyLoaded As Boolean

        Dim sLine As String
        Dim sTokens() As String
        Dim reader As System.IO.StreamReader

        If bBoosterWordListAlreadyLoaded And Not bOverrideAllLoadedData Then
            Exit Sub
        End If

        If Not System.IO.File.Exists(sgSentiStrengthFolder & sgBoosterWordList) Then
            MsgBox("Can't find Booster word list! Program will close.", , sgBoosterWordList)
            End
        End If

        'Check for a UTF8 file, and if UTF8 detected, load as UTF8. Sort by length and save for efficiency when using wildcards.
        ReadFileSortFileSaveFile(sgSentiStrengthFolder & sgBoosterWordList, sgSentiStrengthFolder & sgBoosterWordList, bgOpenFilesInUTF8)

        igBoosterWordMax = 5000
        igBoosterWordCount = 0
        ReDim sgBoosterWord(igBoosterWordMax)
        ReDim igBoosterWordStrength(igBoosterWordMax)

        'Load lists of words and associated emotions into global variables
        reader = New System.IO.StreamReader(sgSentiStrengthFolder & sgBoosterWordList)
        sLine = reader.ReadLine
        While Not sLine Is Nothing
            If Not sLine = "" Then
                sTokens = sLine.Split(CType(vbTab, Char))
                If UBound(sTokens) >= 1 Then 'Ignore lines without a tab (or without a strength after a tab)
                    igBoosterWordCount += 1
                    If igBoosterWordCount > igBoosterWordMax Then
                        igBoosterWordMax = igBoosterWordMax * 2
                        ReDim Preserve sgBoosterWord(igBoosterWordMax)
                        ReDim Preserve igBoosterWordStrength(igBoosterWordMax)
                    End If
                    sgBoosterWord(igBoosterWordCount) = sTokens(0)
                    ' Val returns a Double, which is rounded into the Integer array.
                    igBoosterWordStrength(igBoosterWordCount) = Val(sTokens(1))
                End If
            End If
            sLine = reader.ReadLine
        End While
        reader.Close()
        bBoosterWordListAlreadyLoaded = True
    End Sub

    Sub InitialiseQuestionWords(ByVal bOverrideAllLoadedData As Boolean)
        'Introduction: This procedure loads the question words list into global variables
        'Inputs: Question Word List location defined globally
        'Outputs: Global variables containing the question word list
        'Relevant global variables: Emotion word lists + whole lot more to do with classification options

        Static bQuestionWordsAlreadyLoaded As Boolean

        Dim sLine As String
        Dim reader As System.IO.StreamReader

        If bQuestionWordsAlreadyLoaded And Not bOverrideAllLoadedData Then
            Exit Sub
        End If

        igQuestionWordMax = 10
        igQuestionWordCount = 0
        ReDim sgQuestionWord(igQuestionWordMax)

        ' Slot 0 always holds "?" and sits outside the counted range; the question check scans
        ' from 0.
        sgQuestionWord(0) = "?"
        If Not System.IO.File.Exists(sgSentiStrengthFolder & sgQuestionWordList) Then
            igQuestionWordCount += 1
            sgQuestionWord(igQuestionWordCount) = "what's"
            igQuestionWordCount += 1
            ' These defaults carry a trailing space, so they match only when another token
            ' follows.
            sgQuestionWord(igQuestionWordCount) = "whats "
            igQuestionWordCount += 1
            sgQuestionWord(igQuestionWordCount) = "what "
        Else
            'Check for a UTF8 file, and if UTF8 detected, load as UTF8. Sort by length and save for efficiency when using wildcards.
            ReadFileSortFileSaveFile(sgSentiStrengthFolder & sgQuestionWordList, sgSentiStrengthFolder & sgQuestionWordList, bgOpenFilesInUTF8)

            'Load lists of words and associated emotions into global variables
            reader = New System.IO.StreamReader(sgSentiStrengthFolder & sgQuestionWordList)
            sLine = reader.ReadLine
            While Not sLine Is Nothing
                If Not sLine = "" AndAlso sLine.Length > 0 Then
                    igQuestionWordCount += 1
                    If igQuestionWordCount > igQuestionWordMax Then
                        igQuestionWordMax *= 2
                        ReDim Preserve sgQuestionWord(igQuestionWordMax)
                    End If
                    ' Lines are stored untrimmed and later matched as substrings of lowercase
                    ' text.
                    sgQuestionWord(igQuestionWordCount) = sLine
                End If
                sLine = reader.ReadLine
            End While
            reader.Close()
        End If
        bQuestionWordsAlreadyLoaded = True

    End Sub

    Sub InitialiseNegatingWordList(ByVal bOverrideAllLoadedData As Boolean)
        'Introduction: This procedure loads a list of words and associated emotion strengths into global variables
        'Inputs: Emotion Lookup Table location defined globally
        'Outputs: Global variables containing the negating word list
        'Relevant global variables: Emotion word lists + whole lot more to do with classification options

        Static bNegatingWordListAlreadyLoaded As Boolean

        Dim sLine As String
        Dim sTokens() As String
        Dim reader As System.IO.StreamReader

        If bNegatingWordListAlreadyLoaded And Not bOverrideAllLoadedData Then
            Exit Sub
        End If

        If Not System.IO.File.Exists(sgSentiStrengthFolder & sgNegatingWordList) Then
            MsgBox("Can't find negating word list! Program will close.", , sgNegatingWordList)
            End
        End If

        'Check for a UTF8 file, and if UTF8 detected, load as UTF8. Sort by length and save for efficiency when using wildcards.
        ReadFileSortFileSaveFile(sgSentiStrengthFolder & sgNegatingWordList, sgSentiStrengthFolder & sgNegatingWordList, bgOpenFilesInUTF8)

        igNegatingWordMax = 5000
        igNegatingWordCount = 0
        ReDim sgNegatingWord(igNegatingWordMax)

        'Load lists of words and associated emotions into global variables
        reader = New System.IO.StreamReader(sgSentiStrengthFolder & sgNegatingWordList)
        sLine = reader.ReadLine
        While Not sLine Is Nothing
            If Not sLine = "" Then
                sTokens = sLine.Split(CType(vbTab, Char))
                ' Unlike the other tables, no tab is required. The text before the first tab, or
                ' the whole line, becomes the negating word.
                igNegatingWordCount += 1
                If igNegatingWordCount > igNegatingWordMax Then
                    igNegatingWordMax = igNegatingWordMax * 2
                    ReDim Preserve sgNegatingWord(igNegatingWordMax)
                End If
                sgNegatingWord(igNegatingWordCount) = sTokens(0)
            End If
            sLine = reader.ReadLine
        End While
        reader.Close()
        bNegatingWordListAlreadyLoaded = True

    End Sub

    Sub InitialiseEmoticonLookupTable(ByVal bOverrideAllLoadedData As Boolean)
        'Introduction: This procedure loads a list of emoticons and associated emotion strengths into global variables
        'Inputs: Emotion Lookup Table location defined globally
        'Outputs: Global variables containing the dictionary of emoticons and associated emotions
        'Relevant global variables: Emotion word lists + whole lot more to do with classification options

        Static bEmoticonDictionaryAlreadyLoaded As Boolean

        Dim sLine As String
        Dim sTokens() As String
        Dim reader As System.IO.StreamReader

        If bEmoticonDictionaryAlreadyLoaded And Not bOverrideAllLoadedData Then
            Exit Sub
        End If

        If Not System.IO.File.Exists(sgSentiStrengthFolder & sgEmoticonLookupTable) Then
            MsgBox("Can't find emoticon dictionary :-( Program will close.")
            End
        End If

        'Check for a UTF8 file, and if UTF8 detected, load as UTF8. Sort by length and save for efficiency when using wildcards.
        ReadFileSortFileSaveFile(sgSentiStrengthFolder & sgEmoticonLookupTable, sgSentiStrengthFolder & sgEmoticonLookupTable, bgOpenFilesInUTF8)

        igEmoticonMax = 5000
        igEmoticonCount = 0
        ReDim sgEmoticon(igEmoticonMax)
        ReDim igEmoticonStrength(igEmoticonMax)

        'Load lists of words and associated emotions into global variables
        reader = New System.IO.StreamReader(sgSentiStrengthFolder & sgEmoticonLookupTable)
        sLine = reader.ReadLine
        While Not sLine Is Nothing
            If Not sLine = "" Then
                sTokens = sLine.Split(CType(vbTab, Char))
                If UBound(sTokens) >= 1 Then 'Ignore lines without a tab (or without a strength after a tab)
                    igEmoticonCount += 1
                    If igEmoticonCount > igEmoticonMax Then
                        igEmoticonMax = igEmoticonMax * 2
                        ReDim Preserve sgEmoticon(igEmoticonMax)
                        ReDim Preserve igEmoticonStrength(igEmoticonMax)
                    End If
                    sgEmoticon(igEmoticonCount) = sTokens(0)
                    ' Val returns a Double, which is rounded into the Integer array.
                    igEmoticonStrength(igEmoticonCount) = Val(sTokens(1))
                End If
            End If
            sLine = reader.ReadLine
        End While
        reader.Close()
        bEmoticonDictionaryAlreadyLoaded = True

    End Sub


    ''' <summary>
    ''' The secondary emotion table is not loaded here.
    ''' </summary>
    Sub InitialiseGlobalVariablesNeededForEmotionDetection(Optional ByVal bOverrideAllLoadedData As Boolean = False)

        'Load lookup tables
        InitialiseEmotionDictionary(bOverrideAllLoadedData)
        InitialiseEmoticonLookupTable(bOverrideAllLoadedData)
        InitialiseBoosterWordList(bOverrideAllLoadedData)
        InitialiseNegatingWordList(bOverrideAllLoadedData)
        InitialiseIdiomLookupTable(bOverrideAllLoadedData)
        InitialiseQuestionWords(bOverrideAllLoadedData)
    End Sub


    ''' <summary>
    ''' Splits the text on "&lt;br&gt;", scores each sentence and combines them with
    ''' igEmotionParagraphCombineMethod. Results are 1 to 5 and -1 to -5, except under Total, where
    ''' they can go beyond that range.
    ''' </summary>
    Sub DetectEmotionInText2(ByRef sTaggedText As String, ByRef iPositive As Integer, ByRef iNegative As Integer, _
                             ByRef sEmotionRationale As String, ByRef sTranslation As String, _
                             Optional ByRef iEmotionWordFreq() As Integer = Nothing, Optional ByRef fPositive As Double = 0, Optional ByRef fNegative As Double = 0)
        'Intro: input a sentence tagged for negation etc and return an emotion classification (+ve and -ve integer number)
        'Inputs:
        ' sTaggedText = text to be classified as output from the ExtractFromTagLookupTable
        ' sEmotionRationale = string listing the reasons for the emotion classification (returned)
        ' iEmotionWordFreq() = counts of the emotion word used or nothing (returned)

        Dim iMinNegative As Integer
        Dim iTotalNegative As Integer
        Dim iMaxPositive As Integer
        Dim iTotalPositive As Integer
        Dim iParagraphSentenceCount As Integer
        Dim i As Integer
        Dim iStartSearchAt As Integer
        Dim iEndSentenceAt As Integer
        Dim iSentenceNegative() As Integer
        Dim iSentencePositive() As Integer
        Dim sRationaleLine As String
        Dim sTranslationLine As String

        ReDim iSentenceNegative(1000)
        ReDim iSentencePositive(1000)

        ' Empty text returns the neutral 1 and -1 with an empty rationale and translation.
        iPositive = 1
        iNegative = -1
        sEmotionRationale = ""
        sTranslation = ""
        If sTaggedText = "" Then Exit Sub

        ' Tables load on first use. Only the emotion word count is checked, so all lists load
        ' together through this call.
        If igEmotionWordCount < 1 Then
            InitialiseGlobalVariablesNeededForEmotionDetection()
        End If

        ' The search starts at index 1, so a "<br>" at the very start is not a sentence break. For
        ' non-empty text this value is always above 0, so the loop runs at least once and the
        ' sentence count used as a divisor below is at least 1.
        iEndSentenceAt = sTaggedText.IndexOf("<br>", iEndSentenceAt + 1)
        If iEndSentenceAt < 0 Then iEndSentenceAt = sTaggedText.Length

        'Find start and end of sentences
        iStartSearchAt = 0
        ' 1000 matches the upper bound of the sentence arrays, which are filled from index 1.
        ' Sentences beyond that are not scored.
        While iEndSentenceAt > 0 And iParagraphSentenceCount < 1000
            'get a sentence +ve and -ve scores and tagged text sRationaleLine
            iParagraphSentenceCount += 1
            If bgDebugLogResults Then Debug.WriteLine(sTaggedText.Substring(iStartSearchAt, iEndSentenceAt - iStartSearchAt))

            DetectEmotionInSentence(sTaggedText, iStartSearchAt, iEndSentenceAt, iSentencePositive(iParagraphSentenceCount), iSentenceNegative(iParagraphSentenceCount), sRationaleLine, sTranslationLine, iEmotionWordFreq)
            If bgReportClassificationRationale Then
                sEmotionRationale = sEmotionRationale & sRationaleLine
            End If
            sTranslation = sTranslation & sTranslationLine

            ' Skips the four characters of "<br>".
            iStartSearchAt = iEndSentenceAt + 4
            If iEndSentenceAt < sTaggedText.Length Then
                iEndSentenceAt = sTaggedText.IndexOf("<br>", iEndSentenceAt + 1)
                ' Text ending in "<br>" leaves this at -1, which ends the loop without scoring an
                ' empty final sentence.
                If iEndSentenceAt < 0 AndAlso iStartSearchAt < sTaggedText.Length Then iEndSentenceAt = sTaggedText.Length
            Else
                ' The sentence just scored reached the end of the text.
                iEndSentenceAt = 0 'end the loop
            End If
        End While

        iPositive = 0
        iNegative = 0
        For i = 1 To iParagraphSentenceCount
            iTotalNegative += iSentenceNegative(i)
            ' The minimum starts at 0, so a sentence with no scored words, whose negative is 0,
            ' never lowers it.
            If iMinNegative > iSentenceNegative(i) Then iMinNegative = iSentenceNegative(i) 'Favours minimum score - can be adjusted for other options e.g. total or median sentence score
            iTotalPositive += iSentencePositive(i)
            If iMaxPositive < iSentencePositive(i) Then iMaxPositive = iSentencePositive(i)
        Next
        ' These are plain averages, and sentences with no scored words count as 0. Sentence
        ' positives 3 and 0 give 1.5.
        fPositive = iTotalPositive / iParagraphSentenceCount
        fNegative = iTotalNegative / iParagraphSentenceCount

        If igEmotionParagraphCombineMethod = EmotionParagraphCombineAverage Then
            ' 0.5 is added before dividing, and Int rounds toward minus infinity. Totals 7 and -7
            ' over 2 sentences give 3 and -4.
            iPositive = Int((iTotalPositive + 0.5) / iParagraphSentenceCount)
            iNegative = Int((iTotalNegative + 0.5) / iParagraphSentenceCount)
            sEmotionRationale = sEmotionRationale & "[[[" & iPositive & "," & iNegative & " av of " & iParagraphSentenceCount & " sentences]]]"
        ElseIf igEmotionParagraphCombineMethod = EmotionParagraphCombineMax Then
            iPositive = iMaxPositive
            iNegative = iMinNegative
            sEmotionRationale = sEmotionRationale & "[[[" & iPositive & "," & iNegative & " max of sentences]]]"
        ElseIf igEmotionParagraphCombineMethod = EmotionParagraphCombineTotal Then
            iPositive = iTotalPositive
            iNegative = iTotalNegative
            sEmotionRationale = sEmotionRationale & "[[[" & iPositive & "," & iNegative & " total of sentences]]]"
        End If

        ' Max and Average map a zero result to the neutral pair 1 and -1; Total keeps 0.
        If iPositive = 0 And igEmotionParagraphCombineMethod <> EmotionParagraphCombineTotal Then iPositive = 1
        If iNegative = 0 And igEmotionParagraphCombineMethod <> EmotionParagraphCombineTotal Then iNegative = -1
    End Sub

    Private Sub DetectEmotionInSentence(ByRef sTaggedSentence As String, _
              ByVal iStart As Integer, _
              ByVal iEnd As Integer, _
              ByRef iPositive As Integer, _
              ByRef iNegative As Integer, _
              ByRef sSentenceEmotionRationale As String, _
              ByRef sSentenceTranslation As String, _
              ByRef iEmotionWordFreq() As Integer)
        'Introduction: This procedure extracts the list of words and associated emotions to calculate the sentence emotion
        'Inputs: tagged sentence, start and end character positions of the sentence
        'Outputs: integer variables containing the classification of the sentence
        'Calls: GetEmotionWordList

        Dim fWordEmotion(1000) As Single 'array storing the list of emotion words and associated emotions detected in the sentence
        Dim iWordEmotionCount As Integer 'the number of emotion words found in the sentence
        Dim iCount As Integer 'count variable for loop
        Dim iMinNonPositive As Integer, iMaxNonNegative As Integer
        Dim iTotalNonPositive As Integer, iTotalNonNegative As Integer
        Dim sLowerCase As String

        ' iWordEmotionCount starts at 0 because GetEmotionWordList adds to the value it is given.
        Call GetEmotionWordList(sTaggedSentence, iStart, iEnd, fWordEmotion, iWordEmotionCount, sSentenceEmotionRationale, sSentenceTranslation, iEmotionWordFreq)

        ' A sentence with no scored words returns 0 and 0 rather than 1 and -1. The paragraph step
        ' treats this as neutral, except under the Total method.
        If iWordEmotionCount = 0 Then
            iPositive = 0
            iNegative = 0
            Exit Sub
        End If

        'Collate the positive and negative emotions into overall counts for the sentence
        For iCount = 1 To iWordEmotionCount
            If fWordEmotion(iCount) < 0 Then
                ' Each addition is rounded into this Integer, so a word's fractional part does not
                ' carry over. A word at -2.6 adds -3.
                iTotalNonPositive += fWordEmotion(iCount)
                ' Math.Round keeps one decimal, but the result goes into an Integer, so it ends up
                ' a whole number. For example, 2.6 becomes 3.
                If iMinNonPositive > fWordEmotion(iCount) Then iMinNonPositive = Math.Round(fWordEmotion(iCount), 1) 'Favours minimum score - can be adjusted for other options e.g. total or median sentence score
            ElseIf fWordEmotion(iCount) > 0 Then
                iTotalNonNegative += fWordEmotion(iCount)
                If iMaxNonNegative < fWordEmotion(iCount) Then iMaxNonNegative = Math.Round(fWordEmotion(iCount), 1)
            End If
        Next
        ' Word scores are stored one step nearer zero than in the lookup file, so the extremes
        ' move back by one here. A strongest word of 2 gives a sentence positive of 3, and a
        ' sentence with no negative word gets -1.
        iMinNonPositive -= 1 'Shifts from a count of 1 to a count of 0 for total
        iMaxNonNegative += 1
        ' The totals shift by the count of all scored words, not just the words of one sign. Word
        ' scores 2 and -2 give totals 4 and -4.
        iTotalNonPositive -= iWordEmotionCount 'Shifts from a count of 1 to a count of 0 for total
        iTotalNonNegative += iWordEmotionCount

        'Combine to generate a sentence emotion classification
        If igEmotionSentenceCombineMethod = EmotionSentenceCombineAverage Then
            iPositive = Int((iTotalNonNegative + 0.5) / iWordEmotionCount)
            iNegative = Int((iTotalNonPositive + 0.5) / iWordEmotionCount)
            If bgReportClassificationRationale Then sSentenceEmotionRationale = sSentenceEmotionRationale & " [[Sentence=" & iNegative & "," & iPositive & "=word average, 1-5]]"
        ElseIf igEmotionSentenceCombineMethod = EmotionSentenceCombineMax Then
            iPositive = iMaxNonNegative
            iNegative = iMinNonPositive
            If bgReportClassificationRationale Then sSentenceEmotionRationale = sSentenceEmotionRationale & " [[Sentence=" & iNegative & "," & iPositive & "=word max, 1-5]]"
        ElseIf igEmotionSentenceCombineMethod = EmotionSentenceCombineTotal Then
            iPositive = iTotalNonNegative
            iNegative = iTotalNonPositive
            If bgReportClassificationRationale Then sSentenceEmotionRationale = sSentenceEmotionRationale & " [[Sentence=" & iNegative & "," & iPositive & "=word total]]"
        End If


        'Post-processing option variables - may want to add other options here if needed.
        sLowerCase = sSentenceTranslation.ToLower
        ' This is a substring test on the lowercased translation, so question words must be stored
        ' in lowercase. Only negatives stronger than -1 are capped.
        If bgIgnoreNegativeEmotionInQuestionSentences AndAlso iNegative < -1 Then
            ' The scan starts at 0 because slot 0 holds "?", so any question mark in the
            ' translation caps the negative.
            For iCount = 0 To igQuestionWordCount
                If sLowerCase.IndexOf(sgQuestionWord(iCount)) >= 0 Then
                    iNegative = -1
                    If bgReportClassificationRationale Then sSentenceEmotionRationale &= " [[capped to -1 due to question]]"
                    Exit For
                End If
            Next
        End If
        If iPositive = 1 AndAlso bgMissCountsAsPlus2 Then
            ' The translation puts a space before every token, so this matches "miss" only when
            ' another token follows it.
            If sLowerCase.IndexOf(" miss ") >= 0 Then
                iPositive = 2
                If bgReportClassificationRationale Then sSentenceEmotionRationale &= " [[changed to +2 due to 'miss']]"
            End If
        End If
        If igEmotionWordSecondaryCount > 0 Then
            'Use this location to adjust the strength of positive or negative emotion from secondary classifications
        End If

        'Only applies if the sentence is still neutral
        If iPositive = 1 AndAlso iNegative = -1 AndAlso bgExclamationCountsAsPlus2 Then
            If sLowerCase.IndexOf("!") >= 0 Then
                iPositive = 2
                If bgReportClassificationRationale Then sSentenceEmotionRationale &= " [[changed to +2 due to '!']]"
            End If
        End If
        If iPositive = 1 AndAlso iNegative = -1 AndAlso bgYouOrYourIsPlus2UnlessSentenceNegative Then
            'Require the space to avoid words like youngster
            If sLowerCase.IndexOf(" you") >= 0 Then
                iPositive = 2
                If bgReportClassificationRationale Then sSentenceEmotionRationale &= " [[changed to +2 due to 'you'/you*]]"
            End If
        End If


        'Always done last - replaces the emotion strength found in a sentence by the idiom strength
        If bgUseIdiomLookupTable Then AdjustSentenceEmotionForIdioms(sLowerCase, iPositive, iNegative, sSentenceEmotionRationale)

        ' Scores are clamped to 5 and -5 except under Total, where sums can exceed the 1 to 5
        ' scale.
        If iPositive > 5 And igEmotionSentenceCombineMethod <> EmotionSentenceCombineTotal Then iPositive = 5
        If iNegative < -5 And igEmotionSentenceCombineMethod <> EmotionSentenceCombineTotal Then iNegative = -5
    End Sub
    ''' <summary>
    ''' Every matching idiom is applied in list order, so a later match overwrites an earlier one of
    ''' the same sign. Matching is a plain substring test on lowercased text, so idioms must be
    ''' stored in lowercase.
    ''' </summary>
    Private Sub AdjustSentenceEmotionForIdioms(ByRef sExtract As String, ByRef iPositive As Integer, ByRef iNegative As Integer, ByRef sSentenceEmotionRationale As String)
        Dim iCount As Integer
        For iCount = 1 To igIdiomCount
            If sExtract.IndexOf(sgIdiom(iCount)) >= 0 Then
                If igIdiomStrength(iCount) > 0 Then
                    iPositive = igIdiomStrength(iCount)
                Else
                    iNegative = igIdiomStrength(iCount)
                End If
                If bgReportClassificationRationale Then sSentenceEmotionRationale &= " [[changed to " & igIdiomStrength(iCount) & " due to idiom]]"
            End If
        Next
    End Sub

#Region "GetEmotionWordList"
    ''' <summary>
    ''' Each word is processed in a fixed order: dictionary score, elongation, the previous word's
    ''' booster, negation flip, then chaining with the previous word. Because the booster is added
    ''' before the flip, the flip reverses the boosted value. With "very" as a booster of 1, "not
    ''' very good" scores good's stored 2 as -3.
    ''' </summary>
    Sub GetEmotionWordList(ByRef sTaggedSentence As String, _
             ByVal iStart As Integer, _
             ByVal iEnd As Integer, _
             ByRef fWordEmotion() As Single, _
             ByRef iWordTotal As Integer, _
             Optional ByRef sEmotionInterpretation As String = "", _
             Optional ByRef sSentenceTranslation As String = "", _
             Optional ByRef iEmotionWordFreq() As Integer = Nothing)
        'Introduction: Take a sentence and detect the emotion words in it, possibly after detecting negation etc in a prior function
        'Inputs: sTaggedSentence - the sentence tagged for course idea units
        'Outputs:
        ' fWordEmotion = emotion word strengths in the sentence
        ' iWordTotal = number of emotional words in the sentence
        ' sEmotionInterpretation = list of the detected emotion words
        'Relevant global variables:
        ' Emotion words + associated emotions
        ' Boolean variables determining classification options


        Dim sType As String
        Dim sWord As String
        Dim sCorrectedSpelling As String
        Dim sPunctuation As String
        Dim sPunctuationRepeatedLetters As String
        Dim sEmoticon As String
        Dim sEmoticonStrength As String
        Dim iLastWordBoosterStrength As Integer
        Dim bLastWordNegated As Boolean
        Dim iCount As Integer, sRepeatedLetters As String
        Dim sLowerCase As String, i As Integer
        Dim iWordsSinceNegative As Integer

        sRepeatedLetters = ""
        sPunctuationRepeatedLetters = ""
        sEmoticonStrength = ""
        iCount = iStart
        bLastWordNegated = False
        sEmotionInterpretation = ""
        sSentenceTranslation = ""
        ' Words past the hundredth are not scored, while fWordEmotion has room for 1000.
        ' iWordTotal is not reset here, so callers pass 0 for a fresh sentence.
        While iCount < iEnd AndAlso iWordTotal < 100
            Select Case sTaggedSentence.Substring(iCount, 1)
                Case "<"
                    Select Case sTaggedSentence.Substring(iCount + 1, 1)
                        Case "w"
                            ' This branch does not advance iCount itself, so the call must move it
                            ' past the tag for the loop to progress.
                            GetWordFromTaggedText(sTaggedSentence, iCount, sCorrectedSpelling, sWord, sRepeatedLetters)
                            If Not sWord = "" Then
                                iWordTotal = iWordTotal + 1
                                sSentenceTranslation = sSentenceTranslation & " " & sWord
                                sLowerCase = sWord.ToLower
                                ' The emotion words are looked up in the order left by
                                ' ReadFileSortFileSaveFile at load time.
                                i = i_FindStringPositionInSortedArrayWithWildcardsInArray(sLowerCase, sgEmotionWord, 1, igEmotionWordCount)

                                If i > 0 Then
                                    fWordEmotion(iWordTotal) = igEmotionWordStrengthTake1(i)
                                    ' This global count feeds the used-words option of
                                    ' SaveEmotionLookupTable. It accumulates over every text
                                    ' scored since the table was loaded.
                                    igEmotionWordFreq(i) += 1
                                    ' The caller's array is indexed by dictionary position, so it
                                    ' needs at least igEmotionWordCount + 1 elements.
                                    If Not iEmotionWordFreq Is Nothing Then iEmotionWordFreq(i) += 1
                                Else
                                    fWordEmotion(iWordTotal) = 0
                                End If

                                If sCorrectedSpelling = sWord Then
                                    If bgReportClassificationRationale Then
                                        sEmotionInterpretation &= " " & sCorrectedSpelling & "[" & fWordEmotion(iWordTotal) & "]"
                                    End If
                                Else
                                    If bgReportClassificationRationale Then sEmotionInterpretation &= " " & sCorrectedSpelling & "/" & sWord & "[" & fWordEmotion(iWordTotal) & "]"
                                End If

                                'Checks for elongated letters
                                If bgCountMultipleLettersAsEmotionBoosters AndAlso sRepeatedLetters.Length >= igMinRepeatedLettersForBoost Then
                                    If fWordEmotion(iWordTotal) < 0 Then
                                        fWordEmotion(iWordTotal) -= 0.6
                                        If bgReportClassificationRationale Then sEmotionInterpretation &= "[-0.6MultipleLetters]"
                                    ElseIf bgCountNeutralEmotionsAsPositiveForEmphasis OrElse fWordEmotion(iWordTotal) > 1 Then
                                        ' Elongation boosts a non-negative word only when the
                                        ' repeated letters contain neither "xx" nor "ww", and do
                                        ' not contain both "h" and "a".
                                        If sRepeatedLetters.IndexOf("xx") < 0 AndAlso sRepeatedLetters.IndexOf("ww") < 0 AndAlso (sRepeatedLetters.IndexOf("h") < 0 OrElse sRepeatedLetters.IndexOf("a") < 0) Then
                                            fWordEmotion(iWordTotal) += 0.6
                                            If bgReportClassificationRationale Then sEmotionInterpretation &= "[+0.6 MultipleLetters]"
                                        End If
                                    End If
                                End If

                                ' The booster applied here is the one found on the previous word.
                                ' It is replaced below, so it only ever reaches the next word.
                                ' Negative words are pushed further below zero instead.
                                If iLastWordBoosterStrength <> 0 AndAlso bgBoosterWordsIncreaseEmotion Then
                                    If fWordEmotion(iWordTotal) < 0 Then
                                        fWordEmotion(iWordTotal) = fWordEmotion(iWordTotal) - iLastWordBoosterStrength
                                        If bgReportClassificationRationale Then sEmotionInterpretation &= "[-" & iLastWordBoosterStrength & " LastWordBoosterStrength]"
                                    ElseIf fWordEmotion(iWordTotal) > 0 Then
                                        fWordEmotion(iWordTotal) = fWordEmotion(iWordTotal) + iLastWordBoosterStrength
                                        If bgReportClassificationRationale Then sEmotionInterpretation &= "[" & iLastWordBoosterStrength & " LastWordBoosterStrength]"
                                    End If
                                End If

                                'Look for booster word
                                sLowerCase = sWord.ToLower
                                i = i_FindStringPositionInSortedArrayWithWildcardsInArray(sLowerCase, sgBoosterWord, 1, igBoosterWordCount)
                                If i > 0 Then
                                    iLastWordBoosterStrength = igBoosterWordStrength(i)
                                Else
                                    iLastWordBoosterStrength = 0
                                End If

                                'Look for negating word
                                'The positive or negative is changed here to take negation into account. e.g.
                                'if happy is found to be positive then *(-1) changes it to negative
                                If fWordEmotion(iWordTotal) <> 0 AndAlso bLastWordNegated AndAlso bgNegatingWordsFlipEmotion AndAlso iWordsSinceNegative <= igMaxWordsSinceNegativeToFlip Then
                                    fWordEmotion(iWordTotal) = -fWordEmotion(iWordTotal)
                                    If bgReportClassificationRationale Then sEmotionInterpretation &= "[NegatedDueToPreviousWord]"
                                End If

                                'Is the word in the list of negating words?
                                sLowerCase = sWord.ToLower
                                i = i_FindStringPositionInSortedArrayWithWildcardsInArray(sLowerCase, sgNegatingWord, 1, igNegatingWordCount)
                                If i > 0 Then
                                    bLastWordNegated = True
                                    iWordsSinceNegative = 0
                                ElseIf iLastWordBoosterStrength = 0 Or Not bgIgnoreBoosterWordsAfterNegatives Then
                                    iWordsSinceNegative = iWordsSinceNegative + 1
                                    'leave last negative true as two words after a negative can still be negated
                                End If

                                'Check for successive positive or negative words and adjust accordingly
                                If iWordTotal > 1 Then
                                    ' Compares against the previous word's final score, after its
                                    ' own boosts and flips. Only scores above 1 or below -1 chain,
                                    ' so a stored 1 qualifies only once a boost lifts it.
                                    If fWordEmotion(iWordTotal) > 1 AndAlso fWordEmotion(iWordTotal - 1) > 1 Then
                                        If bgAllowMultiplePositiveWordsToIncreasePositiveEmotion Then
                                            fWordEmotion(iWordTotal) = fWordEmotion(iWordTotal) + 1
                                            If bgReportClassificationRationale Then sEmotionInterpretation &= "[+1 MultiplePositiveWords]"
                                        End If
                                    ElseIf fWordEmotion(iWordTotal) < -1 AndAlso fWordEmotion(iWordTotal - 1) < -1 Then
                                        If bgAllowMultipleNegativeWordsToIncreaseNegativeEmotion Then
                                            fWordEmotion(iWordTotal) = fWordEmotion(iWordTotal) - 1
                                            If bgReportClassificationRationale Then sEmotionInterpretation &= "[-1 MultipleNegativeWords]"
                                        End If
                                    End If
                                End If
                            End If
                        Case "p"
                            ' As with words, only this call moves iCount past the punctuation tag.
                            GetPunctuationFromTaggedText(sTaggedSentence, iCount, sType, sPunctuation, sPunctuationRepeatedLetters)

                            If bgUseMultiplePunctuationExclamationMarks AndAlso sPunctuationRepeatedLetters <> "" AndAlso sPunctuationRepeatedLetters.IndexOf("!") >= 0 Then
                                ' Punctuation emphasis changes the latest word's score. Before any
                                ' word, iWordTotal is 0, so the change goes to slot 0, which
                                ' sentence collation never reads.
                                If fWordEmotion(iWordTotal) < 0 Then
                                    fWordEmotion(iWordTotal) -= 0.6
                                    If bgReportClassificationRationale Then sEmotionInterpretation &= "[-0.6 EmphasisInPunctuation]"
                                ElseIf bgCountNeutralEmotionsAsPositiveForEmphasis OrElse fWordEmotion(iWordTotal) > 1 Then
                                    fWordEmotion(iWordTotal) += 0.6
                                    If bgReportClassificationRationale Then sEmotionInterpretation &= "[+0.6 EmphasisInPunctuation]"
                                End If
                            End If

                            sSentenceTranslation = sSentenceTranslation & " " & sPunctuation

                        ' Only the "<" is skipped here; the outer Case Else then passes over the
                        ' rest of the tag one character at a time.
                        Case "b", "B"
                            iCount += 1

                        Case "e"
                            'Given a substring beginning "<e" return an emoticon + the text the emoticon represents
                            GetEmoticonFromTaggedText(sTaggedSentence, iCount, sEmoticon, sEmoticonStrength)
                            ' An emoticon with no word before it opens slot 1 so the sentence
                            ' still gets a score. Otherwise it adjusts the latest word rather than
                            ' taking a slot of its own.
                            If iWordTotal = 0 Then iWordTotal = 1 'so that system can respond to emoticons only
                            If Not sEmoticonStrength = "" Then
                                'Assign emotion value to emotion word
                                If sEmoticonStrength.IndexOf("-", 0, 1) >= 0 Then
                                    fWordEmotion(iWordTotal) = fWordEmotion(iWordTotal) - 1
                                    If bgReportClassificationRationale Then sEmotionInterpretation &= "[-1 Emoticon]"
                                Else
                                    fWordEmotion(iWordTotal) = fWordEmotion(iWordTotal) + 1
                                    If bgReportClassificationRationale Then sEmotionInterpretation &= "[+1 Emoticon]"
                                End If
                                sSentenceTranslation = sSentenceTranslation & " " & sEmoticon
                            End If

                        Case Else
                            ' Each unknown tag raises a modal message box and skips a single
                            ' character.
                            MsgBox("Error or unknown tag at" & vbCrLf & sTaggedSentence.Substring(iCount))
                            iCount += 1
                    End Select

                Case Else
                    iCount += 1
            End Select
        End While

    End Sub
#End Region

    ''' <summary>
    ''' Appends to iWordIDList after the incoming iWordTotal; the list starts at index 1.
    ''' </summary>
    Sub GetWordList(ByRef sTaggedSentence As String, _
             ByVal iStart As Integer, _
             ByVal iEnd As Integer, _
             ByRef iWordIDList() As Integer, _
             ByRef iWordTotal As Integer, _
             ByVal bIncludeEmoticons As Boolean, _
             ByVal bIncludeNonstandardPunctuation As Boolean, _
             ByVal bIncludeCorrectedSpellings As Boolean)
        'Introduction: Extract the word list + emoticons from a tagged sentence
        'Inputs: sTaggedSentence - the sentence tagged for course idea units
        'Outputs: iWordIDList = list of the detected word IDs (correct spellings), variations of punctuation = "punc_" + char(s) e.g. punc_! and "puncEmph_" + repeated char e.g. puncEmph_!

        Dim iCount As Integer
        Dim iSizeOfWordIDList As Integer, sCorrectedSpelling As String, sWord As String
        Dim sType As String, sRepeatedLetters As String, sPunctuation As String, sPunctuationRepeatedLetters As String
        Dim sEmoticon As String, sEmoticonStrength As String
        Dim bLastWordNegated As Boolean


        sRepeatedLetters = ""
        sPunctuationRepeatedLetters = ""
        sEmoticonStrength = ""
        iSizeOfWordIDList = 1000
        iCount = iStart
        bLastWordNegated = False
        ' Guarantees at least 1001 slots; a larger array passed in is reused as it is.
        If iWordIDList Is Nothing OrElse UBound(iWordIDList) < iSizeOfWordIDList Then
            ReDim Preserve iWordIDList(iSizeOfWordIDList)
        Else
            iSizeOfWordIDList = UBound(iWordIDList)
        End If

        While iCount < iEnd AndAlso iWordTotal < 100
            Select Case sTaggedSentence.Substring(iCount, 1)
                Case "<"

                    Select Case sTaggedSentence.Substring(iCount + 1, 1)
                        Case "w"
                            GetWordFromTaggedText(sTaggedSentence, iCount, sCorrectedSpelling, sWord, sRepeatedLetters)
                            If Not sWord = "" Then
                                iWordTotal = iWordTotal + 1
                                ' The array grows when the new index reaches the upper bound, so
                                ' each write stays in range.
                                If iWordTotal = iSizeOfWordIDList Then
                                    iSizeOfWordIDList *= 2
                                    ReDim Preserve iWordIDList(iSizeOfWordIDList)
                                End If
                                iWordIDList(iWordTotal) = i_FindWordInVocabularyOrAddIt(sWord.ToLower, 1)

                                ' When the corrected spelling differs from the typed one, both are
                                ' added.
                                If bIncludeCorrectedSpellings AndAlso sCorrectedSpelling <> sWord AndAlso sCorrectedSpelling <> "" Then
                                    'keep both corrected spellings if they were corrected (adds duplicates which helps id subjectivivity)
                                    iWordTotal = iWordTotal + 1
                                    If iWordTotal = iSizeOfWordIDList Then
                                        iSizeOfWordIDList *= 2
                                        ReDim Preserve iWordIDList(iSizeOfWordIDList)
                                    End If
                                    iWordIDList(iWordTotal) = i_FindWordInVocabularyOrAddIt(sCorrectedSpelling.ToLower, 1)
                                End If
                            End If

                        Case "p"
                            ' This is called even when punctuation is excluded, so that iCount
                            ' still moves past the tag.
                            GetPunctuationFromTaggedText(sTaggedSentence, iCount, sType, sPunctuation, sPunctuationRepeatedLetters)

                            If bIncludeNonstandardPunctuation Then
                                ' Only "?" and "!" get a "punc_" entry. Repeated punctuation adds
                                ' a separate "puncEmph_" entry.
                                If sPunctuation = "?" OrElse sPunctuation = "!" Then
                                    iWordTotal = iWordTotal + 1
                                    If iWordTotal = iSizeOfWordIDList Then
                                        iSizeOfWordIDList *= 2
                                        ReDim Preserve iWordIDList(iSizeOfWordIDList)
                                    End If
                                    iWordIDList(iWordTotal) = i_FindWordInVocabularyOrAddIt("punc_" & sPunctuation, 1)
                                End If
                                If sPunctuationRepeatedLetters <> "" Then
                                    iWordTotal = iWordTotal + 1
                                    If iWordTotal = iSizeOfWordIDList Then
                                        iSizeOfWordIDList *= 2
                                        ReDim Preserve iWordIDList(iSizeOfWordIDList)
                                    End If
                                    iWordIDList(iWordTotal) = i_FindWordInVocabularyOrAddIt("puncEmph_" & sPunctuationRepeatedLetters, 1)
                                End If
                            End If

                        Case "b", "B"
                            iCount += 1

                        Case "e"
                            ' This is called even when emoticons are excluded, so that iCount
                            ' still moves past the tag.
                            GetEmoticonFromTaggedText(sTaggedSentence, iCount, sEmoticon, sEmoticonStrength)
                            If bIncludeEmoticons Then
                                iWordTotal = iWordTotal + 1
                                If iWordTotal = iSizeOfWordIDList Then
                                    iSizeOfWordIDList *= 2
                                    ReDim Preserve iWordIDList(iSizeOfWordIDList)
                                End If
                                ' Emoticons are keyed by strength, not by their text, so all
                                ' emoticons of one strength share an ID.
                                iWordIDList(iWordTotal) = i_FindWordInVocabularyOrAddIt("emo_" & sEmoticonStrength, 1)
                            End If

                        Case Else
                            MsgBox("Error or unknown tag at" & vbCrLf & sTaggedSentence.Substring(iCount))
                            iCount += 1
                    End Select

                Case Else
                    iCount += 1
            End Select

        End While
    End Sub

    Sub LoadCorrectSpellingWords(ByRef sCorrectSpellingFileName As String)
        'Intro: Load words with correct spellings - just normally correct spelling of a word and words with normally repeated letters spelt correctly e.g. good and goood
        'Output: all good words loaded into the array of correct words

        Dim Line As String
        Dim reader As System.IO.StreamReader

        ' A missing file leaves the previously loaded words and count untouched.
        If Not System.IO.File.Exists(sCorrectSpellingFileName) Then
            Exit Sub
        End If

        ' The array is allocated once, with 100000 slots; later loads reuse and overwrite it.
        If igCorrectWordMax = 0 Then
            igCorrectWordMax = 100000
            ReDim sgCorrectWord(igCorrectWordMax)
        End If

        ' A reload replaces the list rather than appending to it.
        igCorrectWordCount = 0

        Try
            'Load lists of words into global variables
            reader = New System.IO.StreamReader(sCorrectSpellingFileName)
            Line = reader.ReadLine
            While Not Line Is Nothing
                If igCorrectWordCount = igCorrectWordMax Then
                    igCorrectWordMax = igCorrectWordMax * 2
                    ReDim Preserve sgCorrectWord(igCorrectWordMax)
                End If
                igCorrectWordCount = igCorrectWordCount + 1
                ' Lines are stored trimmed. Blank lines become empty entries and are counted.
                sgCorrectWord(igCorrectWordCount) = Line.Trim
                Line = reader.ReadLine
            End While
            reader.Close()
        Catch ex As Exception
            ' After a read error, the words read so far stay loaded and counted.
            MsgBox("Error reading file " & sCorrectSpellingFileName & vbCrLf & ex.Message)
        End Try
    End Sub

    Sub InitialiseIdiomLookupTable(ByVal bOverrideAllLoadedData As Boolean)
        'Introduction: This procedure loads a list of idioms and associated emotion strengths into global variables
        'Inputs: Idiom Lookup Table location defined globally, one line a strength followed by its idioms: strength<tab>idiom1<tab>idiom2...
        'Outputs: Global variables containing the idioms and their strengths

        Static bIdiomLookupTableAlreadyLoaded As Boolean

        Dim sLine As String
        Dim sTokens() As String
        Dim reader As System.IO.StreamReader
        Dim i As Integer

        If bIdiomLookupTableAlreadyLoaded And Not bOverrideAllLoadedData Then
            Exit Sub
        End If

        If Not System.IO.File.Exists(sgSentiStrengthFolder & sgIdiomLookupTable) Then
            MsgBox("Can't find idiom lookup table! Program will close.", , sgIdiomLookupTable)
            End
        End If

        ReadFileSortFileSaveFile(sgSentiStrengthFolder & sgIdiomLookupTable, sgSentiStrengthFolder & sgIdiomLookupTable, bgOpenFilesInUTF8)

        igIdiomMax = 1000
        igIdiomCount = 0
        ReDim sgIdiom(igIdiomMax)
        ReDim igIdiomStrength(igIdiomMax)

        reader = New System.IO.StreamReader(sgSentiStrengthFolder & sgIdiomLookupTable)
        sLine = reader.ReadLine
        While Not sLine Is Nothing
            sTokens = sLine.Split(CType(vbTab, Char))
            For i = 1 To UBound(sTokens)
                If sTokens(i).Trim <> "" Then
                    igIdiomCount += 1
                    If igIdiomCount > igIdiomMax Then
                        igIdiomMax = igIdiomMax * 2
                        ReDim Preserve sgIdiom(igIdiomMax)
                        ReDim Preserve igIdiomStrength(igIdiomMax)
                    End If
                    ' Idioms are matched against lowercase text, so they are stored in lowercase.
                    sgIdiom(igIdiomCount) = sTokens(i).Trim.ToLower
                    igIdiomStrength(igIdiomCount) = CInt(Val(sTokens(0)))
                End If
            Next
            sLine = reader.ReadLine
        End While
        reader.Close()
        bIdiomLookupTableAlreadyLoaded = True
    End Sub

    Sub InitialiseSlangLookupTable(ByVal bOverrideAllLoadedData As Boolean)
        'Introduction: This procedure loads a list of slang words and their standard English into global variables
        'Inputs: Slang Lookup Table location defined globally, one line a slang word<tab>standard English

        Static bSlangLookupTableAlreadyLoaded As Boolean

        Dim sLine As String
        Dim sTokens() As String
        Dim reader As System.IO.StreamReader

        If bSlangLookupTableAlreadyLoaded And Not bOverrideAllLoadedData Then
            Exit Sub
        End If

        If Not System.IO.File.Exists(sgSentiStrengthFolder & sgSlangLookupTable) Then
            MsgBox("Can't find slang lookup table! Program will close.", , sgSlangLookupTable)
            End
        End If

        ' Sorted, because words are looked up by binary search.
        ReadFileSortFileSaveFile(sgSentiStrengthFolder & sgSlangLookupTable, sgSentiStrengthFolder & sgSlangLookupTable, bgOpenFilesInUTF8)

        igSlangWordMax = 1000
        igSlangWordCount = 0
        ReDim sgSlangWord(igSlangWordMax)
        ReDim sgSlangStandardEnglish(igSlangWordMax)

        reader = New System.IO.StreamReader(sgSentiStrengthFolder & sgSlangLookupTable)
        sLine = reader.ReadLine
        While Not sLine Is Nothing
            sTokens = sLine.Split(CType(vbTab, Char))
            If UBound(sTokens) >= 1 Then 'Ignore lines without a tab
                igSlangWordCount += 1
                If igSlangWordCount > igSlangWordMax Then
                    igSlangWordMax = igSlangWordMax * 2
                    ReDim Preserve sgSlangWord(igSlangWordMax)
                    ReDim Preserve sgSlangStandardEnglish(igSlangWordMax)
                End If
                sgSlangWord(igSlangWordCount) = sTokens(0)
                sgSlangStandardEnglish(igSlangWordCount) = sTokens(1).Trim
            End If
            sLine = reader.ReadLine
        End While
        reader.Close()
        bSlangLookupTableAlreadyLoaded = True
    End Sub

    Sub InitialiseDictionary(ByVal bOpenFilesInUTF8 As Boolean, ByVal bOverrideAllLoadedData As Boolean)
        'Introduction: Loads the list of correctly spelt words used to correct words with repeated letters
        'Inputs: sgDictionary, or sgDictionary2 if it is missing, in the data folder; one word a line

        Static bDictionaryAlreadyLoaded As Boolean
        Dim sDictionaryFile As String

        If bDictionaryAlreadyLoaded And Not bOverrideAllLoadedData Then
            Exit Sub
        End If

        sDictionaryFile = sgSentiStrengthFolder & sgDictionary
        If Not System.IO.File.Exists(sDictionaryFile) Then sDictionaryFile = sgSentiStrengthFolder & sgDictionary2
        ' Without a dictionary, spellings are still corrected by the repeated letter rules.
        If Not System.IO.File.Exists(sDictionaryFile) Then Exit Sub

        ' Sorted, because words are looked up by binary search.
        ReadFileSortFileSaveFile(sDictionaryFile, sDictionaryFile, bOpenFilesInUTF8)
        LoadCorrectSpellingWords(sDictionaryFile)
        bDictionaryAlreadyLoaded = True
    End Sub

#Region "Tagging"
    'Tagged text: <w>word</w>, <p>punctuation</p>, <e>emoticon</e>, and <br> between sentences.
    'After TranslateComment a word tag may carry the original text (o=), the spelling after repeated letters were
    'removed (c=) and the letters removed (r=), e.g. <w o=Sooooo c=so r=oooo>so</w>. Text between tags is spacing.

    Function s_ParseAndTagComment(ByVal sText As String) As String
        'Turns plain text into tagged text: words (letters, digits and apostrophes), emoticons from the emoticon table,
        'runs of other punctuation, and a sentence break after punctuation that ends a sentence.
        Dim sbTagged As New System.Text.StringBuilder
        Dim iPos As Integer
        Dim iEnd As Integer
        Dim sEmoticon As String
        Dim bSentenceEnded As Boolean

        InitialiseEmoticonLookupTable(False)
        If sText Is Nothing Then Return ""
        sText = sText.Replace(vbCr, " ").Replace(vbLf, " ").Replace(vbTab, " ")
        iPos = 0
        While iPos < sText.Length
            If sText.Chars(iPos) = " " Then
                iEnd = iPos + 1
                While iEnd < sText.Length AndAlso sText.Chars(iEnd) = " "
                    iEnd += 1
                End While
                If sbTagged.Length > 0 And iEnd < sText.Length Then sbTagged.Append(" ")
            Else
                If bSentenceEnded Then sbTagged.Append("<br>") : bSentenceEnded = False
                sEmoticon = s_EmoticonAtPosition(sText, iPos)
                If sEmoticon <> "" Then
                    iEnd = iPos + sEmoticon.Length
                    sbTagged.Append("<e>" & sEmoticon & "</e>")
                ElseIf Char.IsLetterOrDigit(sText.Chars(iPos)) Then
                    iEnd = iPos + 1
                    While iEnd < sText.Length AndAlso (Char.IsLetterOrDigit(sText.Chars(iEnd)) OrElse (sText.Chars(iEnd) = "'" AndAlso iEnd + 1 < sText.Length AndAlso Char.IsLetter(sText.Chars(iEnd + 1))))
                        iEnd += 1
                    End While
                    sbTagged.Append("<w>" & sText.Substring(iPos, iEnd - iPos) & "</w>")
                Else
                    'A run of punctuation ends at a space, a word or an emoticon
                    iEnd = iPos + 1
                    While iEnd < sText.Length AndAlso sText.Chars(iEnd) <> " " AndAlso Not Char.IsLetterOrDigit(sText.Chars(iEnd)) AndAlso s_EmoticonAtPosition(sText, iEnd) = ""
                        iEnd += 1
                    End While
                    sbTagged.Append("<p>" & sText.Substring(iPos, iEnd - iPos) & "</p>")
                    If sText.Substring(iPos, iEnd - iPos).IndexOfAny(".!?".ToCharArray) >= 0 Then bSentenceEnded = True
                End If
            End If
            iPos = iEnd
        End While
        Return sbTagged.ToString
    End Function

    Private Function s_EmoticonAtPosition(ByRef sText As String, ByVal iPos As Integer) As String
        'Returns the longest emoticon of the table starting at iPos, or "" - one ending in a letter or digit must not run into a word
        Dim i As Integer
        Dim iEnd As Integer
        Dim sLongest As String = ""
        For i = 1 To igEmoticonCount
            If sgEmoticon(i).Length > sLongest.Length AndAlso String.CompareOrdinal(sText, iPos, sgEmoticon(i), 0, sgEmoticon(i).Length) = 0 AndAlso iPos + sgEmoticon(i).Length <= sText.Length Then
                iEnd = iPos + sgEmoticon(i).Length
                If iEnd = sText.Length OrElse Not (Char.IsLetterOrDigit(sText.Chars(iEnd)) AndAlso Char.IsLetterOrDigit(sText.Chars(iEnd - 1))) Then sLongest = sgEmoticon(i)
            End If
        Next
        Return sLongest
    End Function

    Sub TranslateComment(ByRef sTaggedText As String, ByVal sLanguage As String, ByVal sGender As String)
        'Puts each tagged word into standard form: repeated letters cut down and slang replaced by standard English.
        'sLanguage and sGender are not used.
        Dim sbTranslated As New System.Text.StringBuilder
        Dim iPos As Integer
        Dim iTagStart As Integer
        Dim sAttributes As String = ""
        Dim sOriginal As String
        Dim sCorrected As String
        Dim sRepeatedLetters As String
        Dim sStandardWords() As String
        Dim i As Integer

        InitialiseSlangLookupTable(False)
        InitialiseDictionary(bgOpenFilesInUTF8, False)
        iPos = 0
        iTagStart = sTaggedText.IndexOf("<w", iPos)
        While iTagStart >= 0
            sbTranslated.Append(sTaggedText.Substring(iPos, iTagStart - iPos))
            iPos = iTagStart
            sOriginal = s_ReadTag(sTaggedText, iPos, sAttributes)
            sCorrected = sOriginal
            sRepeatedLetters = ""
            If bgCorrectRepeatedLetters Then CorrectRepeatedLetters(sCorrected, sRepeatedLetters)
            i = i_FindStringPositionInSortedArray(sCorrected.ToLower, sgSlangWord, 1, igSlangWordCount)
            If i > 0 Then
                sStandardWords = sgSlangStandardEnglish(i).Split(" "c)
            Else
                sStandardWords = New String() {sCorrected}
            End If
            sbTranslated.Append("<w")
            If sOriginal <> sCorrected Or i > 0 Then sbTranslated.Append(" o=" & sOriginal)
            If sCorrected <> sStandardWords(0) Then sbTranslated.Append(" c=" & sCorrected)
            If sRepeatedLetters <> "" Then sbTranslated.Append(" r=" & sRepeatedLetters)
            sbTranslated.Append(">" & sStandardWords(0) & "</w>")
            'Further words of a slang translation are marked as having no original text of their own
            For i = 1 To UBound(sStandardWords)
                sbTranslated.Append("<w o=>" & sStandardWords(i) & "</w>")
            Next
            iTagStart = sTaggedText.IndexOf("<w", iPos)
        End While
        sbTranslated.Append(sTaggedText.Substring(iPos))
        sTaggedText = sbTranslated.ToString
    End Sub

    Private Sub CorrectRepeatedLetters(ByRef sWord As String, ByRef sRepeatedLetters As String)
        'Cuts letters repeated more than twice to two, and doubles that can't occur (sgLettersThatCantOccurTwice...) to one;
        'if the result is not in the dictionary, a letter of a double is removed where that gives a dictionary word.
        'sRepeatedLetters returns the letters removed. Words in the dictionary are left as they are.
        Dim sLower As String = sWord.ToLower
        Dim sbCut As New System.Text.StringBuilder
        Dim i As Integer
        Dim iRun As Integer
        Dim c As Char

        If i_FindStringPositionInSortedArray(sLower, sgCorrectWord, 1, igCorrectWordCount) > 0 Then Exit Sub
        For i = 0 To sLower.Length - 1
            c = sLower.Chars(i)
            If i > 0 AndAlso c = sLower.Chars(i - 1) Then iRun += 1 Else iRun = 1
            If Char.IsLetter(c) AndAlso (iRun > 2 OrElse (iRun = 2 AndAlso (If(i = sLower.Length - 1, sgLettersThatCantOccurTwiceAtWordEndings, sgLettersThatCantOccurTwiceWithinWords).IndexOf(c) >= 0))) Then
                sRepeatedLetters &= c
            Else
                sbCut.Append(c)
            End If
        Next
        sLower = sbCut.ToString
        If bgCorrectSpellingsWithRepeatedLetter AndAlso i_FindStringPositionInSortedArray(sLower, sgCorrectWord, 1, igCorrectWordCount) < 1 Then
            For i = 1 To sLower.Length - 1
                If sLower.Chars(i) = sLower.Chars(i - 1) AndAlso i_FindStringPositionInSortedArray(sLower.Remove(i, 1), sgCorrectWord, 1, igCorrectWordCount) > 0 Then
                    sRepeatedLetters &= sLower.Chars(i)
                    sLower = sLower.Remove(i, 1)
                    Exit For
                End If
            Next
        End If
        If sRepeatedLetters <> "" Then sWord = sLower
    End Sub

    Private Function s_ReadTag(ByRef sTaggedText As String, ByRef iCount As Integer, ByRef sAttributes As String) As String
        'Returns the content of the tag that starts at iCount (e.g. <w c=so>so</w>) and moves iCount past its end tag
        Dim sTagLetter As String = sTaggedText.Substring(iCount + 1, 1)
        Dim iContentStart As Integer = sTaggedText.IndexOf(">", iCount) + 1
        Dim iEndTag As Integer = sTaggedText.IndexOf("</" & sTagLetter & ">", iContentStart)
        sAttributes = sTaggedText.Substring(iCount + 2, iContentStart - iCount - 3)
        s_ReadTag = sTaggedText.Substring(iContentStart, iEndTag - iContentStart)
        iCount = iEndTag + 4
    End Function

    Private Function s_TagAttribute(ByRef sAttributes As String, ByVal sName As String, ByVal sDefault As String) As String
        For Each sAttribute As String In sAttributes.Split(" "c)
            If sAttribute.StartsWith(sName & "=") Then Return sAttribute.Substring(sName.Length + 1)
        Next
        Return sDefault
    End Function

    Sub GetWordFromTaggedText(ByRef sTaggedText As String, ByRef iCount As Integer, ByRef sCorrectedSpelling As String, ByRef sWord As String, ByRef sRepeatedLetters As String)
        Dim sAttributes As String = ""
        sWord = s_ReadTag(sTaggedText, iCount, sAttributes)
        sCorrectedSpelling = s_TagAttribute(sAttributes, "c", sWord)
        sRepeatedLetters = s_TagAttribute(sAttributes, "r", "")
    End Sub

    Sub GetPunctuationFromTaggedText(ByRef sTaggedText As String, ByRef iCount As Integer, ByRef sType As String, ByRef sPunctuation As String, ByRef sPunctuationRepeatedLetters As String)
        Dim sAttributes As String = ""
        Dim sRun As String = s_ReadTag(sTaggedText, iCount, sAttributes)
        sType = "p"
        sPunctuation = sRun.Substring(0, 1)
        If sRun.Length > 1 Then sPunctuationRepeatedLetters = sRun Else sPunctuationRepeatedLetters = ""
    End Sub

    Sub GetEmoticonFromTaggedText(ByRef sTaggedText As String, ByRef iCount As Integer, ByRef sEmoticon As String, ByRef sEmoticonStrength As String)
        Dim sAttributes As String = ""
        Dim i As Integer
        sEmoticon = s_ReadTag(sTaggedText, iCount, sAttributes)
        sEmoticonStrength = ""
        If Not bgUseEmoticons Then Exit Sub
        For i = 1 To igEmoticonCount
            If sgEmoticon(i) = sEmoticon Then sEmoticonStrength = CStr(igEmoticonStrength(i)) : Exit Sub
        Next
    End Sub

    Function s_ConvertTaggedTextToPlainText(ByVal sTaggedText As String) As String
        'The text as it was before tagging: each tag's original text, with the spacing between tags
        Dim sbPlain As New System.Text.StringBuilder
        Dim sAttributes As String = ""
        Dim sContent As String
        Dim iCount As Integer = 0
        While iCount < sTaggedText.Length
            If String.CompareOrdinal(sTaggedText, iCount, "<br>", 0, 4) = 0 Then
                iCount += 4
            ElseIf sTaggedText.Chars(iCount) = "<" Then
                sContent = s_ReadTag(sTaggedText, iCount, sAttributes)
                sbPlain.Append(s_TagAttribute(sAttributes, "o", sContent))
            Else
                sbPlain.Append(sTaggedText.Chars(iCount))
                iCount += 1
            End If
        End While
        Return sbPlain.ToString
    End Function

    Function s_TagAndTranslate(ByVal sText As String) As String
        Dim sTaggedText As String = s_ParseAndTagComment(sText)
        TranslateComment(sTaggedText, Nothing, Nothing)
        Return sTaggedText
    End Function

    Function s_ClassifyTextAndReport(ByVal sText As String, Optional ByRef iPositive As Integer = 0, Optional ByRef iNegative As Integer = 0) As String
        'Tags, translates and scores a plain text; returns what the report options ask for, tab separated, in the order of s_ReportColumnNames
        Dim sTaggedText As String
        Dim sRationale As String = ""
        Dim sTranslation As String = ""
        Dim sReport As String = ""

        InitialiseGlobalVariablesNeededForEmotionDetection()
        sTaggedText = s_TagAndTranslate(sText)
        DetectEmotionInText2(sTaggedText, iPositive, iNegative, sRationale, sTranslation)
        If bgReportSentimentStrengthClassifications Then sReport &= vbTab & iPositive & vbTab & iNegative
        If bgReportTranslation Then sReport &= vbTab & sTranslation.Trim
        If bgReportTaggedText Then sReport &= vbTab & sTaggedText
        If bgReportTextConvertedFromTags Then sReport &= vbTab & s_ConvertTaggedTextToPlainText(sTaggedText)
        If bgReportClassificationRationale Then sReport &= vbTab & sRationale.Trim
        If sReport = "" Then Return ""
        Return sReport.Substring(1)
    End Function

    Function s_ReportColumnNames() As String
        Dim sNames As String = ""
        If bgReportSentimentStrengthClassifications Then sNames &= vbTab & "Positive" & vbTab & "Negative"
        If bgReportTranslation Then sNames &= vbTab & "Translation"
        If bgReportTaggedText Then sNames &= vbTab & "Tagged text"
        If bgReportTextConvertedFromTags Then sNames &= vbTab & "Text converted from tags"
        If bgReportClassificationRationale Then sNames &= vbTab & "Rationale"
        If sNames = "" Then Return ""
        Return sNames.Substring(1)
    End Function
#End Region

#Region "Optimisation"
    'Texts coded by people, from index 1: tagged and translated when preloaded, else plain and tagged at each scoring
    Private sgCodedText() As String
    Private igCodedPositive() As Integer
    Private igCodedNegative() As Integer
    Private igCodedTextCount As Integer
    Private bgCodedTextTagged As Boolean

    Private Function i_LoadCodedTexts(ByVal sCodedFile As String, ByVal bPreloadData As Boolean) As Integer
        'Reads a header line, then lines of correct positive<tab>correct negative<tab>text; returns the number of texts
        Dim sLines() As String = System.IO.File.ReadAllLines(sCodedFile)
        Dim sData() As String
        Dim i As Integer
        InitialiseGlobalVariablesNeededForEmotionDetection()
        igCodedTextCount = 0
        bgCodedTextTagged = bPreloadData
        ReDim sgCodedText(sLines.Length)
        ReDim igCodedPositive(sLines.Length)
        ReDim igCodedNegative(sLines.Length)
        For i = 1 To UBound(sLines)
            sData = sLines(i).Split(CChar(vbTab))
            If UBound(sData) >= 2 Then
                igCodedTextCount += 1
                igCodedPositive(igCodedTextCount) = CInt(Val(sData(0)))
                igCodedNegative(igCodedTextCount) = CInt(Val(sData(1)))
                sgCodedText(igCodedTextCount) = sData(2)
                If bPreloadData Then sgCodedText(igCodedTextCount) = s_TagAndTranslate(sData(2))
            End If
        Next
        Return igCodedTextCount
    End Function

    Private Function i_RightForTexts(ByRef iTextList() As Integer, ByVal iListCount As Integer, Optional ByRef iWithin1 As Integer = 0, Optional ByRef iWordFreq() As Integer = Nothing) As Integer
        'Scores the coded texts iTextList(1..iListCount) with the current weights; returns the positive plus negative strengths scored right
        Dim iCorrectPos(iListCount), iCorrectNeg(iListCount), iPos(iListCount), iNeg(iListCount) As Integer
        Dim sTaggedText As String
        Dim sRationale As String = ""
        Dim sTranslation As String = ""
        Dim i As Integer
        For i = 1 To iListCount
            sTaggedText = sgCodedText(iTextList(i))
            If Not bgCodedTextTagged Then sTaggedText = s_TagAndTranslate(sTaggedText)
            DetectEmotionInText2(sTaggedText, iPos(i), iNeg(i), sRationale, sTranslation, iWordFreq)
            iCorrectPos(i) = igCodedPositive(iTextList(i))
            iCorrectNeg(i) = igCodedNegative(iTextList(i))
        Next
        iWithin1 = i_Within1(iCorrectPos, iPos, iListCount) + i_Within1(iCorrectNeg, iNeg, iListCount)
        Return i_Correct(iCorrectPos, iPos, iListCount) + i_Correct(iCorrectNeg, iNeg, iListCount)
    End Function

    Function i_TableWeight(ByVal iStrengthTake1 As Integer) As Integer
        'The weight as SaveEmotionLookupTable writes it
        If iStrengthTake1 >= 0 Then Return iStrengthTake1 + 1
        Return iStrengthTake1 - 1
    End Function

    Private Function i_OptimiseWeights(ByRef iTextList() As Integer, ByVal iListCount As Integer, ByVal bKeepChanges As Boolean, Optional ByRef swReport As System.IO.StreamWriter = Nothing) As Integer
        'Tries adding and subtracting 1 from the weight of each dictionary word found in the texts. A change that raises the number
        'right is reported and, with bKeepChanges, kept, passing again until none helps (each kept change raises the number, so this ends).
        'Returns the number right at the end.
        Dim iWordFreq(igEmotionWordCount) As Integer
        Dim iRight, iNewRight, iWord, iChange As Integer
        Dim bImproved As Boolean
        iRight = i_RightForTexts(iTextList, iListCount, , iWordFreq)
        Do
            bImproved = False
            For iWord = 1 To igEmotionWordCount
                If iWordFreq(iWord) > 0 Then
                    For iChange = 1 To -1 Step -2
                        'Weights stay within the table's -5 to 5
                        If Math.Abs(igEmotionWordStrengthTake1(iWord) + iChange) > 4 Then Continue For
                        igEmotionWordStrengthTake1(iWord) += iChange
                        iNewRight = i_RightForTexts(iTextList, iListCount)
                        If iNewRight > iRight Then
                            If Not swReport Is Nothing Then swReport.WriteLine(sgEmotionWord(iWord) & vbTab & i_TableWeight(igEmotionWordStrengthTake1(iWord) - iChange) & vbTab & i_TableWeight(igEmotionWordStrengthTake1(iWord)) & vbTab & iRight & vbTab & iNewRight)
                            If bKeepChanges Then
                                iRight = iNewRight
                                bImproved = True
                                Exit For
                            End If
                        End If
                        igEmotionWordStrengthTake1(iWord) -= iChange
                    Next
                End If
            Next
        Loop While bImproved
        Return iRight
    End Function

    Function i_TestEmotionDictionaryWeights(ByVal sCodedFile As String, ByVal sReportFile As String, ByVal bPreloadData As Boolean) As Integer
        'Lists in sReportFile each +1 or -1 change to one word's weight that raises the number of strengths scored right; the weights
        'are left as they were. Returns the number of such changes.
        Dim iTextList() As Integer
        Dim writer As New System.IO.StreamWriter(sReportFile, False)
        MakeRandomOrderedListOfNumbers(iTextList, i_LoadCodedTexts(sCodedFile, bPreloadData))
        writer.WriteLine("Word" & vbTab & "Weight" & vbTab & "New weight" & vbTab & "Strengths right" & vbTab & "Right with new weight")
        i_OptimiseWeights(iTextList, igCodedTextCount, False, writer)
        writer.Close()
        Return System.IO.File.ReadAllLines(sReportFile).Length - 1
    End Function

    Sub OptimiseEmotionDictionaryWeights(ByVal sCodedFile As String, ByVal sOptimisedTable As String, ByVal bPreloadData As Boolean, ByRef iRightBefore As Integer, ByRef iRightAfter As Integer, ByRef iStrengths As Integer)
        'Keeps the weight changes that help until none does and saves the table; the optimised weights stay in use.
        'Right counts are of the iStrengths positive and negative strengths coded.
        Dim iTextList() As Integer
        MakeRandomOrderedListOfNumbers(iTextList, i_LoadCodedTexts(sCodedFile, bPreloadData))
        iStrengths = 2 * igCodedTextCount
        iRightBefore = i_RightForTexts(iTextList, igCodedTextCount)
        iRightAfter = i_OptimiseWeights(iTextList, igCodedTextCount, True)
        SaveEmotionLookupTable(sOptimisedTable)
    End Sub

    Function f_CrossValidateWeightOptimisation(ByVal sCodedFile As String, ByVal iFolds As Integer, ByVal iRuns As Integer, ByVal bPreloadData As Boolean, ByVal sReportFile As String, ByRef fWithin1 As Double, Optional ByRef frmSenti As frmSentiStrengthMain = Nothing) As Double
        'Each run splits the texts at random into iFolds folds and scores each fold with the table's weights optimised on the other folds.
        'Returns the share of held-out strengths scored right over all runs, fWithin1 the share within 1; the table's weights are restored.
        Dim iOrder() As Integer
        Dim iTrain(), iTest() As Integer
        Dim iTextCount, iTrainCount, iTestCount, iRun, iFold, i As Integer
        Dim iRight, iWithin1, iFoldRight, iFoldWithin1 As Integer
        Dim writer As New System.IO.StreamWriter(sReportFile, False)
        iTextCount = i_LoadCodedTexts(sCodedFile, bPreloadData)
        ReDim iTrain(iTextCount)
        ReDim iTest(iTextCount)
        writer.WriteLine("Run" & vbTab & "Fold" & vbTab & "Texts" & vbTab & "Strengths right" & vbTab & "Strengths within 1")
        For iRun = 1 To iRuns
            MakeRandomOrderedListOfNumbers(iOrder, iTextCount)
            For iFold = 1 To iFolds
                If Not frmSenti Is Nothing Then
                    frmSenti.sbpIteration.Text = "Run " & iRun & " of " & iRuns
                    frmSenti.sbpFold.Text = "Fold " & iFold & " of " & iFolds
                    Application.DoEvents()
                End If
                iTrainCount = 0
                iTestCount = 0
                For i = 1 To iTextCount
                    If i Mod iFolds = iFold Mod iFolds Then
                        iTestCount += 1
                        iTest(iTestCount) = iOrder(i)
                    Else
                        iTrainCount += 1
                        iTrain(iTrainCount) = iOrder(i)
                    End If
                Next
                InitialiseEmotionDictionary(True)
                i_OptimiseWeights(iTrain, iTrainCount, True)
                iFoldRight = i_RightForTexts(iTest, iTestCount, iFoldWithin1)
                writer.WriteLine(iRun & vbTab & iFold & vbTab & iTestCount & vbTab & iFoldRight & vbTab & iFoldWithin1)
                iRight += iFoldRight
                iWithin1 += iFoldWithin1
            Next
        Next
        InitialiseEmotionDictionary(True)
        fWithin1 = iWithin1 / (2 * iTextCount * iRuns)
        f_CrossValidateWeightOptimisation = iRight / (2 * iTextCount * iRuns)
        writer.WriteLine("Mean accuracy" & vbTab & f_CrossValidateWeightOptimisation & vbTab & "Mean within 1" & vbTab & fWithin1)
        writer.Close()
    End Function

    Private Function b_SetBooleanOption(ByVal iOption As Integer, ByVal bValue As Boolean) As Boolean
        'Sets the iOption-th on/off option of s_ListCurrentOptions and returns its previous value
        Select Case iOption
            Case 1 : b_SetBooleanOption = bgAllowMultiplePositiveWordsToIncreasePositiveEmotion : bgAllowMultiplePositiveWordsToIncreasePositiveEmotion = bValue
            Case 2 : b_SetBooleanOption = bgAllowMultipleNegativeWordsToIncreaseNegativeEmotion : bgAllowMultipleNegativeWordsToIncreaseNegativeEmotion = bValue
            Case 3 : b_SetBooleanOption = bgIgnoreNegativeEmotionInQuestionSentences : bgIgnoreNegativeEmotionInQuestionSentences = bValue
            Case 4 : b_SetBooleanOption = bgCountNeutralEmotionsAsPositiveForEmphasis : bgCountNeutralEmotionsAsPositiveForEmphasis = bValue
            Case 5 : b_SetBooleanOption = bgCountMultipleLettersAsEmotionBoosters : bgCountMultipleLettersAsEmotionBoosters = bValue
            Case 6 : b_SetBooleanOption = bgNegatingWordsFlipEmotion : bgNegatingWordsFlipEmotion = bValue
            Case 7 : b_SetBooleanOption = bgBoosterWordsIncreaseEmotion : bgBoosterWordsIncreaseEmotion = bValue
            Case 8 : b_SetBooleanOption = bgMissCountsAsPlus2 : bgMissCountsAsPlus2 = bValue
            Case 9 : b_SetBooleanOption = bgExclamationCountsAsPlus2 : bgExclamationCountsAsPlus2 = bValue
            Case 10 : b_SetBooleanOption = bgCorrectSpellingsWithRepeatedLetter : bgCorrectSpellingsWithRepeatedLetter = bValue
            Case 11 : b_SetBooleanOption = bgYouOrYourIsPlus2UnlessSentenceNegative : bgYouOrYourIsPlus2UnlessSentenceNegative = bValue
            Case 12 : b_SetBooleanOption = bgUseEmoticons : bgUseEmoticons = bValue
            Case 13 : b_SetBooleanOption = bgUseMultiplePunctuationExclamationMarks : bgUseMultiplePunctuationExclamationMarks = bValue
            Case 14 : b_SetBooleanOption = bgUseIdiomLookupTable : bgUseIdiomLookupTable = bValue
        End Select
    End Function

    Sub CrossValidateForEachOptionCombination(ByVal sCodedFile As String, ByVal iFolds As Integer, ByVal iRuns As Integer, ByVal bPreloadData As Boolean, ByVal sReportFile As String, Optional ByVal iOptionCount As Integer = 14, Optional ByRef frmSenti As frmSentiStrengthMain = Nothing)
        'Cross-validates with each on/off combination of the first iOptionCount options of s_ListCurrentOptions, one line each:
        'the options, tab separated, then the accuracy and within 1. The folds of the latest combination are in the " folds.txt" file.
        Dim bSaved(iOptionCount) As Boolean
        Dim iCombination, iOption As Integer
        Dim fAccuracy, fWithin1 As Double
        Dim writer As New System.IO.StreamWriter(sReportFile, False)
        For iOption = 1 To iOptionCount
            bSaved(iOption) = b_SetBooleanOption(iOption, False)
        Next
        For iCombination = 0 To CInt(2 ^ iOptionCount) - 1
            For iOption = 1 To iOptionCount
                b_SetBooleanOption(iOption, ((iCombination >> (iOption - 1)) And 1) = 1)
            Next
            If Not frmSenti Is Nothing Then frmSenti.sbpTask.Text = "Options " & iCombination + 1 & " of " & CInt(2 ^ iOptionCount)
            fAccuracy = f_CrossValidateWeightOptimisation(sCodedFile, iFolds, iRuns, bPreloadData, s_ChopFileNameExtension(sReportFile) & " folds.txt", fWithin1, frmSenti)
            writer.WriteLine(s_ListCurrentOptions().Replace(vbCrLf, vbTab) & vbTab & "Accuracy=" & fAccuracy & vbTab & "Within1=" & fWithin1)
        Next
        writer.Close()
        For iOption = 1 To iOptionCount
            b_SetBooleanOption(iOption, bSaved(iOption))
        Next
    End Sub
#End Region

End Module
