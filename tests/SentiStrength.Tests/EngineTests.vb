' The sentiment engine as the program calls it: tag, translate, score.
Public Class EngineTests

    ''' <summary>
    ''' The data folder and the engine tables are shared state, so each test points the folder at
    ''' the test data and initialises before scoring.
    ''' </summary>
    Sub New()
        sgSentiStrengthFolder = sDataFolder
        InitialiseGlobalVariablesNeededForEmotionDetection()
    End Sub

    Private Shared Function Score(ByVal sText As String) As Integer()
        Dim iPos, iNeg As Integer
        ' The strengths come back through the ByRef arguments, and the report string is ignored.
        s_ClassifyTextAndReport(sText, iPos, iNeg)
        Return New Integer() {iPos, iNeg}
    End Function

    Private Shared Function Tagged(ByVal sText As String) As String
        Dim sTagged As String = s_ParseAndTagComment(sText)
        ' TranslateComment rewrites sTagged in place, so the translated text is what comes back.
        TranslateComment(sTagged, Nothing, Nothing)
        Return sTagged
    End Function

    <Fact>
    Sub Tagger_MarksWordsPunctuationEmoticonsAndSentences()
        ' Runs of spaces collapse to one, and "!!!" is a single punctuation tag. A <br> sentence
        ' mark comes before the text that follows it.
        Assert.Equal("<w>I</w> <w>don't</w> <w>know</w><p>!!!</p> <br><e>:-)</e> <w>ok</w><p>?</p>", s_ParseAndTagComment("I  don't know!!! :-) ok?"))
        ' A leading "." still gets a <br>, and "<" between words is tagged as punctuation.
        Assert.Equal("<p>.</p> <br><w>a</w><p><</p><w>b</w>", s_ParseAndTagComment(". a<b"))
        Assert.Equal("", s_ParseAndTagComment(""))
    End Sub

    <Fact>
    Sub Translation_CutsRepeatedLettersAndReplacesSlang()
        ' Repeated letters are cut back to the word, with the original in o= and the removed
        ' letters in r=.
        Assert.Equal("<w o=Sooooo r=oooo>so</w> <w o=happyyyy r=yyy>happy</w>", Tagged("Sooooo happyyyy"))
        ' Slang that stands for several words tags each of them. The first keeps o= and c=, and
        ' the rest get an empty o=.
        Assert.Equal("<w o=idk c=idk>i</w><w o=>don't</w><w o=>know</w> <w o=luv c=luv>love</w> <w>coffee</w>", Tagged("idk luv coffee"))
        ' Plain-text conversion gives back the original wording, not the translation.
        Assert.Equal("idk luv coffee", s_ConvertTaggedTextToPlainText(Tagged("idk luv coffee")))
    End Sub

    <Fact>
    Sub Readers_GiveEachPartOfTheTags()
        Dim sTagged As String = "<w o=gooood c=good r=oo>great</w><p>?!</p><e>:(</e>"
        Dim iCount As Integer = 0
        Dim sCorrected, sWord, sRepeated, sType, sPunctuation, sPunctuationRepeated, sEmoticon, sStrength As String
        ' iCount is a shared cursor that each reader moves past its tag. The three calls must
        ' therefore follow the tag order, and after the last one iCount equals the string length.
        GetWordFromTaggedText(sTagged, iCount, sCorrected, sWord, sRepeated)
        Assert.Equal({"good", "great", "oo"}, {sCorrected, sWord, sRepeated})
        GetPunctuationFromTaggedText(sTagged, iCount, sType, sPunctuation, sPunctuationRepeated)
        Assert.Equal({"?", "?!"}, {sPunctuation, sPunctuationRepeated})
        GetEmoticonFromTaggedText(sTagged, iCount, sEmoticon, sStrength)
        Assert.Equal({":(", "-1"}, {sEmoticon, sStrength})
        Assert.Equal(sTagged.Length, iCount)
    End Sub

    <Fact>
    Sub Loaders_ReadTheShippedTables()
        InitialiseIdiomLookupTable(True)
        InitialiseSlangLookupTable(True)
        InitialiseDictionary(False, True)
        Assert.Contains("over the moon", sgIdiom)
        ' Strength arrays run parallel to their word arrays and are read with the same index.
        Assert.Equal(3, igIdiomStrength(Array.IndexOf(sgIdiom, "over the moon")))
        Assert.Equal("you", sgSlangStandardEnglish(Array.IndexOf(sgSlangWord, "u")))
        Assert.True(igCorrectWordCount > 50)
        Assert.Equal(2, igEmotionWordStrengthTake1(Array.IndexOf(sgEmotionWord, "love")))
    End Sub

    <Fact>
    Sub SecondaryTable_LoadsFromTheDataFolderAndLongTablesAreSorted()
        ' 100001 entries, last first, in the data folder only (not in the current folder).
        Dim sFile As String = TempFile(String.Join(vbLf, Enumerable.Range(100000, 100001).Reverse().Select(Function(i) "w" & i & vbTab & "2")), "EmotionLookupTableSecondary.txt")
        ' The folder is global, so it is restored in Finally before any assert runs.
        sgSentiStrengthFolder = Path.GetDirectoryName(sFile) & "/"
        Try
            InitialiseSecondaryEmotionDictionary(True)
        Finally
            sgSentiStrengthFolder = sDataFolder
        End Try
        Assert.Equal(100001, igEmotionWordSecondaryCount)
        ' Entries were written in descending order, so the 1-based table holding w100000 first
        ' shows it was sorted on load.
        Assert.Equal("w100000", sgEmotionWordSecondary(1))
    End Sub

    <Fact>
    Sub Scoring_FollowsTheRules()
        Assert.Equal({3, -1}, Score("I love you so much :)"))
        Assert.True(Score("I hate this, it is terrible!!")(1) < -1)
        ' An empty text scores the neutral 1 and -1.
        Assert.Equal({1, -1}, Score(""))
        ' Repeated letters raise the positive strength.
        Assert.True(Score("I am sooooo happy")(0) > Score("I am happy")(0))
        Assert.Equal(3, Score("happiness")(0))
    End Sub

    <Fact>
    Sub Rationale_ShowsTheScoredWords()
        Dim sReport As String = s_ClassifyTextAndReport("I hate it")
        ' The report shows each scored word with its strength in brackets.
        Assert.Contains("hate[-3]", sReport)
    End Sub

    <Fact>
    Sub FormLoad_ReadsDataFolderFromIniAndShowsOptions()
        Dim sIni As String = TempFile("SentStrength_Data\" & vbLf, "SentiStrength.ini")
        Dim sFolder As String = Path.GetDirectoryName(sIni) & "/"
        Try
            Using frm As frmSentiStrengthMain = NewForm()
                ' The ini path is a private instance field, so it is set by reflection to make the
                ' form read the test's file when shown.
                GetType(frmSentiStrengthMain).GetField("sgIniFileLocation", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frm, sIni)
                frm.Show()
                ' A relative folder in the ini is taken from the application's startup path.
                Assert.Equal(System.Windows.Forms.Application.StartupPath & "\SentStrength_Data\", sgSentiStrengthFolder)
                Assert.True(frm.mnuLogResults.Checked)
                Assert.False(frm.cmdQuickTest.Visible)
                File.WriteAllText(sIni, sFolder)
                ' An absolute folder is used as written.
                frm.ReadDataFolderFromIniFile()
                Assert.Equal(sFolder, sgSentiStrengthFolder)
            End Using
        Finally
            ' The shared folder is put back for the other tests.
            sgSentiStrengthFolder = sDataFolder
        End Try
    End Sub

End Class
