' File, Sentiment Analysis Options, Reporting Options: each item sets its global, and the scoring follows it.
Public Class OptionMenuTests

    Sub New()
        sgSentiStrengthFolder = sDataFolder
        InitialiseGlobalVariablesNeededForEmotionDetection()
    End Sub

    Private Shared Function Score(ByVal sText As String) As Integer()
        ' Tags the text, passes the tagged text through TranslateComment and then scores it.
        ' Positive strengths come back positive and negative ones negative, for example {3, -1}.
        Dim sTagged As String = s_ParseAndTagComment(sText)
        Dim iPos, iNeg As Integer
        TranslateComment(sTagged, Nothing, Nothing)
        DetectEmotionInText2(sTagged, iPos, iNeg, "", "")
        Return New Integer() {iPos, iNeg}
    End Function

    Private Shared Function GlobalField(ByVal sName As String) As Reflection.FieldInfo
        ' Gets a public field of EmotionDetectionTagged by name. A wrong name returns Nothing, and
        ' the next GetValue throws.
        Return GetType(EmotionDetectionTagged).GetField(sName)
    End Function

    ' Shown, so that Load sets each check mark from its global
    Private Shared Function LoadedForm() As frmSentiStrengthMain
        Dim frm As frmSentiStrengthMain = NewForm()
        frm.Show()
        ' The folder global is set again after Show, so scoring reads the test data whatever Load
        ' left in it.
        sgSentiStrengthFolder = sDataFolder
        Return frm
    End Function

    ' Each item is clicked twice: the check mark and the global follow it, and end as they began.
    Private Shared Sub ClickTogglesTwice(ByVal items As Object(,))
        ' Each row pairs a menu item with the name of its global. The names need not match; for
        ' example, mnuRepeatedLettersBoostEmotion sets bgCountMultipleLettersAsEmotionBoosters.
        For i As Integer = 0 To items.GetUpperBound(0)
            Dim mnu As MenuItem = items(i, 0)
            Dim bWas As Boolean = GlobalField(items(i, 1)).GetValue(Nothing)
            Try
                ' The loaded check mark must already agree with the global before any click.
                Assert.Equal(bWas, mnu.Checked)
                mnu.PerformClick()
                Assert.Equal(Not bWas, mnu.Checked)
                Assert.Equal(mnu.Checked, GlobalField(items(i, 1)).GetValue(Nothing))
                mnu.PerformClick()
                Assert.Equal({bWas, bWas}, {mnu.Checked, GlobalField(items(i, 1)).GetValue(Nothing)})
            Finally
                ' Runs even when an assertion fails, so a global left flipped cannot change the
                ' tests that follow.
                GlobalField(items(i, 1)).SetValue(Nothing, bWas)
            End Try
        Next
    End Sub

    <Fact>
    Sub SentimentOptions_TogglesSetTheirGlobals()
        Using frm As frmSentiStrengthMain = LoadedForm()
            ClickTogglesTwice(New Object(,) {{frm.mnuIgnoreNegativeEmotionInQuestionSentences, "bgIgnoreNegativeEmotionInQuestionSentences"},
                {frm.mnuAllowMultiplePositiveWordsToIncreasePositiveEmotion, "bgAllowMultiplePositiveWordsToIncreasePositiveEmotion"},
                {frm.mnuAllowMultipleNegativeWordsToIncreaseNegativeEmotion, "bgAllowMultipleNegativeWordsToIncreaseNegativeEmotion"},
                {frm.mnuBoosterWordsIncreaseEmotion, "bgBoosterWordsIncreaseEmotion"},
                {frm.mnuCountNeutralEmotionsAsPositiveForEmphasis, "bgCountNeutralEmotionsAsPositiveForEmphasis"},
                {frm.mnuRepeatedLettersBoostEmotion, "bgCountMultipleLettersAsEmotionBoosters"},
                {frm.mnuMissCountsAsPlus2, "bgMissCountsAsPlus2"}, {frm.mnuExclamationCountsAsPlus2, "bgExclamationCountsAsPlus2"},
                {frm.mnuCorrectSpellingsWithRepeatedLetters, "bgCorrectSpellingsWithRepeatedLetter"},
                {frm.mnuYouOrYourIsPlus2, "bgYouOrYourIsPlus2UnlessSentenceNegative"}, {frm.mnuUseEmoticons, "bgUseEmoticons"},
                {frm.mnuUseMultiplePunctuationExclamationMarks, "bgUseMultiplePunctuationExclamationMarks"},
                {frm.mnuUseIdiomLookupTable, "bgUseIdiomLookupTable"}, {frm.mnuNegateWordsFlipEmotion, "bgNegatingWordsFlipEmotion"},
                {frm.mnuIgnoreBoosterWordsAfterNegatives, "bgIgnoreBoosterWordsAfterNegatives"}, {frm.mnuCorrectRepeatedLetters, "bgCorrectRepeatedLetters"}})
        End Using
    End Sub

    <Fact>
    Sub SentimentOptions_RadioGroupsSetMethodsByName()
        Using frm As frmSentiStrengthMain = LoadedForm()
            Try
                ' Total of sentences, then Average of words. Each click sets one group's method
                ' and clears only that group's other items.
                frm.mnuUseTotalSentimentOfAllSentences.PerformClick()
                frm.mnuUseAverageEmotionOfAllWords.PerformClick()
                Assert.Equal(EmotionParagraphCombineTotal, igEmotionParagraphCombineMethod)
                Assert.Equal(EmotionSentenceCombineAverage, igEmotionSentenceCombineMethod)
                Assert.Equal({False, False, True, True, False, False}, {frm.mnuUseAverageEmotionOfAllSentences.Checked, frm.mnuUseStrongestEmotionOfAllSentences.Checked, frm.mnuUseTotalSentimentOfAllSentences.Checked,
                                                                        frm.mnuUseAverageEmotionOfAllWords.Checked, frm.mnuUseStrongestEmotionOfAllWords.Checked, frm.mnuUseTotalOfAllSentimentWords.Checked})
                ' The codes differ between the groups (Average is 2 for sentences, 1 for words)
                frm.mnuUseAverageEmotionOfAllSentences.PerformClick()
                ' A second click on an item that is already checked leaves it checked, unlike the
                ' toggles above.
                frm.mnuUseAverageEmotionOfAllSentences.PerformClick()
                frm.mnuUseTotalOfAllSentimentWords.PerformClick()
                Assert.Equal(EmotionParagraphCombineAverage, igEmotionParagraphCombineMethod)
                Assert.Equal(EmotionSentenceCombineTotal, igEmotionSentenceCombineMethod)
                Assert.True(frm.mnuUseAverageEmotionOfAllSentences.Checked)
                Assert.False(frm.mnuUseTotalSentimentOfAllSentences.Checked Or frm.mnuUseAverageEmotionOfAllWords.Checked)
            Finally
                ' Strongest in both groups, the Max methods, is what the form is left with.
                frm.mnuUseStrongestEmotionOfAllSentences.PerformClick()
                frm.mnuUseStrongestEmotionOfAllWords.PerformClick()
            End Try
        End Using
    End Sub

    <Fact>
    Sub SentimentOptions_InputBoxKeepsValueOnEmptyAnswer()
        Using frm As frmSentiStrengthMain = LoadedForm()
            WithDialogsClosed(Sub()
                                  ' With dialogs closed the input boxes get an empty answer, and
                                  ' both values stay as they were: 1 word and the letter list.
                                  frm.mnuMaxWordsForNegative.PerformClick()
                                  frm.mnuSetDuplicateLetters.PerformClick()
                              End Sub)
            Assert.Equal(1, igMaxWordsSinceNegativeToFlip)
            Assert.Equal("ahijkquvxyz", sgLettersThatCantOccurTwiceWithinWords)
        End Using
    End Sub

    <Theory>
    <InlineData("bgNegatingWordsFlipEmotion", "not good", 1, -2, 2, -1)>
    <InlineData("bgUseEmoticons", "hello :)", 2, -1, 1, -1)>
    <InlineData("bgBoosterWordsIncreaseEmotion", "very happy", 4, -1, 3, -1)>
    <InlineData("bgAllowMultiplePositiveWordsToIncreasePositiveEmotion", "happy love", 4, -1, 3, -1)>
    <InlineData("bgAllowMultipleNegativeWordsToIncreaseNegativeEmotion", "sad hate", 1, -5, 1, -4)>
    <InlineData("bgCountNeutralEmotionsAsPositiveForEmphasis", "hello!!!", 2, -1, 1, -1)>
    <InlineData("bgCountMultipleLettersAsEmotionBoosters", "happyyyy", 4, -1, 3, -1)>
    <InlineData("bgMissCountsAsPlus2", "I miss you", 2, -2, 1, -2)>
    <InlineData("bgExclamationCountsAsPlus2", "hello!", 2, -1, 1, -1)>
    <InlineData("bgCorrectSpellingsWithRepeatedLetter", "goodd", 2, -1, 1, -1)>
    <InlineData("bgYouOrYourIsPlus2UnlessSentenceNegative", "you are here", 2, -1, 1, -1)>
    <InlineData("bgUseMultiplePunctuationExclamationMarks", "happy!!", 4, -1, 3, -1)>
    <InlineData("bgUseIdiomLookupTable", "I am over the moon", 3, -1, 1, -1)>
    <InlineData("bgIgnoreBoosterWordsAfterNegatives", "not very very good", 1, -3, 3, -1)>
    <InlineData("bgCorrectRepeatedLetters", "gooood", 3, -1, 1, -1)>
    <InlineData("bgIgnoreNegativeEmotionInQuestionSentences", "Are you sad?", 1, -1, 1, -3)>
    Sub SentimentOption_SwitchesItsRule(ByVal sGlobal As String, ByVal sText As String, ByVal iPosOn As Integer, ByVal iNegOn As Integer, ByVal iPosOff As Integer, ByVal iNegOff As Integer)
        ' Each row gives the global, a text and the expected {positive, negative} with the option
        ' on and off. For example, negation flipping turns "not good" from {2, -1} into {1, -2}.
        Dim bWas As Boolean = GlobalField(sGlobal).GetValue(Nothing)
        Try
            GlobalField(sGlobal).SetValue(Nothing, True)
            Assert.Equal({iPosOn, iNegOn}, Score(sText))
            GlobalField(sGlobal).SetValue(Nothing, False)
            Assert.Equal({iPosOff, iNegOff}, Score(sText))
        Finally
            ' The global gets its starting value back whatever the assertions did.
            GlobalField(sGlobal).SetValue(Nothing, bWas)
        End Try
    End Sub

    <Fact>
    Sub SentimentOptions_ValuesChangeTheirRules()
        Try
            ' With a limit of 0, the one word between "not" and "good" stops the flip; with 1 the
            ' strength is flipped.
            igMaxWordsSinceNegativeToFlip = 0
            Assert.Equal({2, -1}, Score("not a good"))
            igMaxWordsSinceNegativeToFlip = 1
            Assert.Equal({1, -2}, Score("not a good"))
            ' A minimum of 4 gives "happyyyy" a positive 3, against the 4 the theory above
            ' expects.
            igMinRepeatedLettersForBoost = 4
            Assert.Equal({3, -1}, Score("happyyyy"))
            bgCorrectSpellingsWithRepeatedLetter = False
            ' Without "a" in the list, the double "a" of "haappy" stays and the text scores 1.
            ' With "a" back in, it reads as "happy" and scores 3.
            sgLettersThatCantOccurTwiceWithinWords = "hijkquvxyz"
            Assert.Equal({1, -1}, Score("haappy"))
            sgLettersThatCantOccurTwiceWithinWords = "ahijkquvxyz"
            Assert.Equal({3, -1}, Score("haappy"))
        Finally
            ' Sets the four values back to 1, 2, True and the full letter list whether or not an
            ' assertion failed.
            igMaxWordsSinceNegativeToFlip = 1
            igMinRepeatedLettersForBoost = 2
            bgCorrectSpellingsWithRepeatedLetter = True
            sgLettersThatCantOccurTwiceWithinWords = "ahijkquvxyz"
        End Try
    End Sub

    <Fact>
    Sub SentimentOptions_SentenceAndWordMethodsCombineAsNamed()
        Const sText As String = "I love it. It is good. I hate it."
        Try
            ' Under the default Max method, the strongest sentence strengths are 3 and -4.
            Assert.Equal({3, -4}, Score(sText))
            igEmotionParagraphCombineMethod = EmotionParagraphCombineAverage
            ' Average divides the three sentences' totals by three: 6 / 3 = 2 and -6 / 3 = -2.
            Assert.Equal({2, -2}, Score(sText))
            igEmotionParagraphCombineMethod = EmotionParagraphCombineTotal
            Assert.Equal({6, -6}, Score(sText))
            igEmotionParagraphCombineMethod = EmotionParagraphCombineMax
            igEmotionSentenceCombineMethod = EmotionSentenceCombineTotal
            ' With the word method Total, "happy and good" gets a positive 6; with Average it gets
            ' 2.
            Assert.Equal(6, Score("happy and good")(0))
            igEmotionSentenceCombineMethod = EmotionSentenceCombineAverage
            Assert.Equal(2, Score("happy and good")(0))
        Finally
            ' Both methods go back to Max, the setting the first assertion above relies on.
            igEmotionParagraphCombineMethod = EmotionParagraphCombineMax
            igEmotionSentenceCombineMethod = EmotionSentenceCombineMax
        End Try
    End Sub

    <Fact>
    Sub ReportingOptions_TogglesChooseTheColumns()
        Using frm As frmSentiStrengthMain = LoadedForm()
            ' The six reporting toggles are checked the same way as the sentiment ones.
            ClickTogglesTwice(New Object(,) {{frm.mnuReportClassificationRationale, "bgReportClassificationRationale"}, {frm.mnuReportTranslation, "bgReportTranslation"},
                {frm.mnuReportTags, "bgReportTaggedText"}, {frm.mnuReportTextConvertedFromTags, "bgReportTextConvertedFromTags"},
                {frm.mnuReportSentimentStrengthClassifications, "bgReportSentimentStrengthClassifications"}, {frm.mnuLogResults, "bgLogResults"}})
            Try
                ' Each click flips one option. After these two flips the rationale column is gone
                ' and the tagged text column is present.
                frm.mnuReportClassificationRationale.PerformClick()
                frm.mnuReportTags.PerformClick()
                Assert.Equal("Positive" & vbTab & "Negative" & vbTab & "Translation" & vbTab & "Tagged text", s_ReportColumnNames())
                ' The report line follows the same column order, with each word wrapped in <w>
                ' tags.
                Assert.Equal("3" & vbTab & "-1" & vbTab & "I love it" & vbTab & "<w>I</w> <w>love</w> <w>it</w>", s_ClassifyTextAndReport("I love it"))
            Finally
                ' Clicking again flips both options back.
                frm.mnuReportClassificationRationale.PerformClick()
                frm.mnuReportTags.PerformClick()
            End Try
        End Using
    End Sub

    <Fact>
    Sub FileOptions_RegisterFolderSelectDictionaryAndUTF8()
        Dim sIni As String = TempFile("", "SentiStrength.ini")
        Dim sDictionary As String = TempFile("nice" & vbTab & "4" & vbLf & "wonderful" & vbTab & "5" & vbLf, "MyDictionary.txt")
        Using frm As frmSentiStrengthMain = LoadedForm()
            Try
                ClickTogglesTwice(New Object(,) {{frm.mnuUseUTF8, "bgOpenFilesInUTF8"}})
                ' The ini location is a private field of the form, so reflection sets it to a
                ' temporary file.
                GetType(frmSentiStrengthMain).GetField("sgIniFileLocation", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frm, sIni)
                ' Any trailing "/" is trimmed before registering; the first line of the ini then
                ' holds the folder with "\" added.
                frm.RegisterDataFolder(sDataFolder.TrimEnd("/"c))
                Assert.Equal(sDataFolder.TrimEnd("/"c) & "\", File.ReadAllLines(sIni)(0))
                ' A different folder is set first, so reading the ini file visibly brings the
                ' registered folder back.
                sgSentiStrengthFolder = "C:\elsewhere\"
                frm.ReadDataFolderFromIniFile()
                Assert.Equal(sDataFolder.TrimEnd("/"c) & "\", sgSentiStrengthFolder)
                ' A chosen dictionary is a full path with "/" separators under Mono
                sgSentimentLookupTable = sDictionary
                ' The chosen table holds two words, so the word count becomes 2, and "wonderful"
                ' scores 5 from it.
                InitialiseEmotionDictionary(True)
                Assert.Equal(2, igEmotionWordCount)
                Assert.Equal({5, -1}, Score("a wonderful day"))
            Finally
                ' Puts the folder, the default table name and its weights back for the other
                ' tests.
                sgSentiStrengthFolder = sDataFolder
                sgSentimentLookupTable = "EmotionLookupTable.txt"
                InitialiseEmotionDictionary(True)
            End Try
        End Using
    End Sub

End Class
