' The Sentiment Strength Analysis menu's file jobs: every text of a file through the engine.
Public Class ClassifyFileTests

    ''' <summary>
    ''' sgSentiStrengthFolder is shared state, so it is pointed at the test data before the engine
    ''' is initialised.
    ''' </summary>
    Sub New()
        sgSentiStrengthFolder = sDataFolder
        InitialiseGlobalVariablesNeededForEmotionDetection()
    End Sub

    <Fact>
    Sub ClassifyAllTextsInFile_SkipsHeaderAndBlanksAndLogsTheRun()
        Dim sIn As String = TempFile("my header" & vbLf & "I love you" & vbLf & vbLf & "I hate it" & vbLf)
        Dim sOut As String = sIn & ".out"
        Dim iTexts As Integer
        Using frm As frmSentiStrengthMain = NewForm()
            ' The first line is taken as a header and the blank line is skipped, so two texts are
            ' counted.
            frm.ClassifyAllTextsInFile(sIn, sOut, iTexts)
            ' Both word-list menu items are enabled once a file has been classified.
            Assert.True(frm.mnuEmotionWordFreq.Enabled And frm.mnuSaveUsedWordsListInSentimentTable.Enabled)
        End Using
        Assert.Equal(2, iTexts)
        ' Each output line is the text, a tab, and the report that s_ClassifyTextAndReport gives
        ' for that text alone. The header row uses s_ReportColumnNames.
        Assert.Equal(New String() {"Text" & vbTab & s_ReportColumnNames(), "I love you" & vbTab & s_ClassifyTextAndReport("I love you"), "I hate it" & vbTab & s_ClassifyTextAndReport("I hate it")}, File.ReadAllLines(sOut))
        Assert.StartsWith("I love you" & vbTab & "3" & vbTab & "-1", File.ReadAllLines(sOut)(1))
        ' The run is appended to log.txt in the data folder as input path, output path and text
        ' count.
        Assert.EndsWith(sIn & vbTab & sOut & vbTab & "2 texts", File.ReadAllLines(sDataFolder & "log.txt").Last)
    End Sub

    <Fact>
    Sub ClassifyAllTextsInFolder_SkipsItsOwnOutputFiles()
        Dim sA As String = TempFile("h" & vbLf & "so good" & vbLf, "a.txt")
        Dim sFolder As String = Path.GetDirectoryName(sA)
        File.WriteAllText(Path.Combine(sFolder, "b.txt"), "h" & vbLf & "bad" & vbLf & "nice" & vbLf)
        Using frm As frmSentiStrengthMain = NewForm()
            For iRun As Integer = 1 To 2
                Dim iFiles As Integer = 0, iTexts As Integer = 0
                ' The second pass finds a_out.txt and b_out.txt from the first pass yet still
                ' counts 2 files and 3 texts, so _out files are not classified again.
                frm.ClassifyAllTextsInFolder(sFolder, -1, -1, iFiles, iTexts)
                Assert.Equal({2, 3}, {iFiles, iTexts})
            Next
        End Using
        Assert.Equal(3, File.ReadAllLines(Path.Combine(sFolder, "b_out.txt")).Length)
        ' No a_out_out.txt is written, so the first pass's outputs were not taken as input.
        Assert.False(File.Exists(Path.Combine(sFolder, "a_out_out.txt")))
    End Sub

    <Fact>
    Sub ClassifyColumnInFile_WritesColumnsNAndMWithStrengths()
        Dim sIn As String = TempFile("id" & vbTab & "user" & vbTab & "text" & vbLf & "1" & vbTab & "ann" & vbTab & "I love it" & vbLf & "2" & vbTab & "short line" & vbLf & "3" & vbTab & "bob" & vbTab & "awful" & vbLf)
        Dim sOut As String = sIn & ".out"
        Dim iTexts As Integer
        Using frm As frmSentiStrengthMain = NewForm()
            ' Columns are 0-based here: 2 is "text" and 1 is "user". The text leads each output
            ' row, then the other column, then the strengths. Row 2 has only two fields and is
            ' dropped, leaving 2 texts.
            frm.ClassifyColumnInFile(sIn, 2, 1, sOut, iTexts)
        End Using
        Assert.Equal(New String() {"text" & vbTab & "user" & vbTab & "Positive" & vbTab & "Negative", "I love it" & vbTab & "ann" & vbTab & "3" & vbTab & "-1", "awful" & vbTab & "bob" & vbTab & "1" & vbTab & "-4"}, File.ReadAllLines(sOut))
        Assert.Equal(2, iTexts)
    End Sub

    <Fact>
    Sub ClassifyColumnInFile_WholeLinesForTweets()
        Dim sIn As String = TempFile("when" & vbTab & "tweet" & vbLf & "9am" & vbTab & "so happy" & vbLf)
        Dim sOut As String = sIn & ".out"
        Using frm As frmSentiStrengthMain = NewForm()
            ' With -1 as the second column the whole input line is kept, and the two strengths
            ' follow it. The text count is passed as a literal 0.
            frm.ClassifyColumnInFile(sIn, 1, -1, sOut, 0)
        End Using
        Assert.Equal(New String() {"when" & vbTab & "tweet" & vbTab & "Positive" & vbTab & "Negative", "9am" & vbTab & "so happy" & vbTab & "4" & vbTab & "-1"}, File.ReadAllLines(sOut))
    End Sub

    <Fact>
    Sub TagAllCommentsInFile_TagsAndTranslatesLinesAfterTheFirst()
        Dim sIn As String = TempFile("header" & vbLf & "luv u!" & vbLf)
        Dim iTexts As Integer
        Using frm As frmSentiStrengthMain = NewForm()
            ' Without translation, words and punctuation runs are only tagged. With it, the tags
            ' carry the original (o) and slang (c) forms, and a third column holds the plain
            ' translation.
            frm.TagAllCommentsInFile(sIn, sIn & ".tag", False, iTexts)
            frm.TagAllCommentsInFile(sIn, sIn & ".tr", True, iTexts)
        End Using
        Assert.Equal("luv u!" & vbTab & "<w>luv</w> <w>u</w><p>!</p>", File.ReadAllLines(sIn & ".tag")(1))
        Assert.Equal("luv u!" & vbTab & "<w o=luv c=luv>love</w> <w o=u c=u>you</w><p>!</p>" & vbTab & "love you !", File.ReadAllLines(sIn & ".tr")(1))
        Assert.Equal(2, iTexts)
    End Sub

    <Fact>
    Sub GetStandardEnglishFromTaggedTextFile_OneLineATaggedText()
        Dim sIn As String = TempFile("<w>luv</w> <w>u</w>" & vbLf & "<w o=Sooo>so</w> <w>happy</w>" & vbLf)
        Dim iTexts As Integer
        Using frm As frmSentiStrengthMain = NewForm()
            ' Unlike the other file jobs this one has no header, so both lines are converted.
            frm.GetStandardEnglishFromTaggedTextFile(sIn, sIn & ".out", iTexts)
        End Using
        Assert.Equal(New String() {"love you", "so happy"}, File.ReadAllLines(sIn & ".out"))
    End Sub

    <Fact>
    Sub UsedWords_FrequenciesAndTableOfUsedWordsOnly()
        Dim sIn As String = TempFile("h" & vbLf & "love love" & vbLf & "good" & vbLf)
        Dim sFreq As String = sIn & ".freq"
        Dim sTable As String = sIn & ".table"
        ' The dictionary is loaded before the run and again in Finally. Word use counts start from
        ' a fresh load, and the shared table is reloaded even if an assert fails.
        InitialiseEmotionDictionary(True)
        Try
            Using frm As frmSentiStrengthMain = NewForm()
                frm.ClassifyAllTextsInFile(sIn, sIn & ".out", 0)
                ' "love love" gives two uses of a strength-3 word, and "good" gives one use of
                ' strength 2.
                Assert.Contains("Strength 3: 2 uses", frm.s_SaveEmotionWordFrequencies(sFreq))
            End Using
            Dim sLines() As String = File.ReadAllLines(sFreq)
            Assert.Equal(3, sLines.Length)
            Assert.Contains("love" & vbTab & "3" & vbTab & "2", sLines)
            Assert.Contains("good" & vbTab & "2" & vbTab & "1", sLines)
            ' Only words used in the classified texts are saved, each with its strength.
            SaveEmotionLookupTable(sTable, True)
            Assert.Equal(New String() {"good" & vbTab & "2", "love" & vbTab & "3"}, File.ReadAllLines(sTable).OrderBy(Function(s) s).ToArray)
        Finally
            InitialiseEmotionDictionary(True)
        End Try
    End Sub

    <Fact>
    Sub AverageSentimentForEachGroup_MeansPerOrderedPairAndPerTweeter()
        Dim sIn As String = TempFile("from" & vbTab & "to" & vbTab & "comment" & vbLf & "ann" & vbTab & "bob" & vbTab & "love it" & vbLf & "bob" & vbTab & "ann" & vbTab & "awful" & vbLf & "ann" & vbTab & "bob" & vbTab & "ok" & vbLf)
        Dim iGroups As Integer
        Using frm As frmSentiStrengthMain = NewForm()
            ' Columns 0 and 1 group texts by ordered (from, to) pair. ann→bob has "love it" (3,-1)
            ' and "ok" (1,-1), so its means are 2.000 and -1.000. bob→ann is a separate group.
            frm.AverageSentimentForEachGroup(sIn, 0, 1, 2, sIn & ".pairs", iGroups)
            Assert.Equal(2, iGroups)
            ' With -1 as the second column, texts are grouped by the sender column only.
            frm.AverageSentimentForEachGroup(sIn, 0, -1, 2, sIn & ".tweeters", iGroups)
        End Using
        Assert.Equal(New String() {"from" & vbTab & "to" & vbTab & "Texts" & vbTab & "Mean positive" & vbTab & "Mean negative", "ann" & vbTab & "bob" & vbTab & "2" & vbTab & "2.000" & vbTab & "-1.000", "bob" & vbTab & "ann" & vbTab & "1" & vbTab & "1.000" & vbTab & "-4.000"}, File.ReadAllLines(sIn & ".pairs"))
        Assert.Equal(New String() {"from" & vbTab & "Texts" & vbTab & "Mean positive" & vbTab & "Mean negative", "ann" & vbTab & "2" & vbTab & "2.000" & vbTab & "-1.000", "bob" & vbTab & "1" & vbTab & "1.000" & vbTab & "-4.000"}, File.ReadAllLines(sIn & ".tweeters"))
    End Sub

End Class
