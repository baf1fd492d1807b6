' Export for data mining: texts to ARFF feature vectors, read back by the program's own ARFF jobs.
Public Class ExportTests
    Implements IDisposable
    ''' <summary>
    ''' Field initializers run before the constructor body, so this keeps the folder global as it
    ''' was before New points it at the test data; Dispose puts it back.
    ''' </summary>
    ReadOnly sOldFolder As String = sgSentiStrengthFolder
    ''' <summary>
    ''' One form per test instance, made in New and disposed in Dispose.
    ''' </summary>
    ReadOnly frm As frmSentiStrengthMain

    Sub New()
        ' The folder is set first, so the initialisation and the new form both run with the test
        ' data folder in the global.
        sgSentiStrengthFolder = sDataFolder
        InitialiseGlobalVariablesNeededForEmotionDetection()
        frm = NewForm()
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        ' xUnit makes a new instance for each test and calls Dispose after it, so each test gets
        ' its own form and the folder is restored even when an assertion fails.
        frm.Dispose()
        sgSentiStrengthFolder = sOldFolder
    End Sub

    ' The value of the named attribute in each row.
    Private Function Column(ByVal sFile As String, ByVal sName As String) As String()
        ' Finds the attribute's position in the header, then splits each data row on commas and
        ' takes that field. A name that is not an attribute gives -1, and the indexing throws. For
        ' example, "love" in the emotion export gives {"2", "0"}.
        Dim iCol As Integer = Array.IndexOf(Attributes(sFile), sName)
        Return DataRows(sFile).Select(Function(s) s.Split(","c)(iCol)).ToArray()
    End Function

    Private Function Export(ByVal sTexts As String, ByVal iMinN As Integer, ByVal iMaxN As Integer, ByVal iClassType As Integer, Optional ByVal bEmoticons As Boolean = True, Optional ByVal bPunctuation As Boolean = True, Optional ByVal bSpellings As Boolean = False) As String
        ' The texts go to a temporary file, and the export writes beside it under the same name
        ' plus "_out", to which it adds ".arff". Emoticons and punctuation are on and spelling
        ' variants off unless a test says otherwise.
        Dim sIn As String = TempFile(sTexts)
        frm.ExportNgramsAsArff(sIn, iMinN, iMaxN, iClassType, bEmoticons, bPunctuation, bSpellings, sIn & "_out")
        Return sIn & "_out.arff"
    End Function

    <Fact>
    Sub Vocabulary_SaveKeepsBackupsStopsAtAnErrorAndCopiesEachFile()
        ' Only the directory of a temporary file is used, so the vocabulary files are vocab.txt,
        ' vocab.bak, vocab.left.dat and so on in that folder.
        Dim sBase As String = Path.Combine(Path.GetDirectoryName(TempFile("")), "vocab")
        InitialiseVocabulary(sBase)
        Assert.True(b_IsStopWord("the"))
        Assert.False(b_IsStopWord("good"))
        ' The first save writes good and bad. The second, after ugly is added, keeps the previous
        ' list as .bak, with one word, a tab and its count per line.
        AddPlainTextWordListToVocabulary("good bad", 1)
        SaveVocabulary()
        AddPlainTextWordListToVocabulary("ugly", 1)
        SaveVocabulary()
        Assert.Equal(New String() {"good" & vbTab & "1", "bad" & vbTab & "1"}, File.ReadAllLines(sBase & ".bak"))
        ' The copy gives a second set of files whose word list and right pointer file match the
        ' saved ones byte for byte.
        WithDialogsClosed(Sub() CopyLastSavedVocabularyToNewLocation(sBase & "2"))
        Assert.Equal(File.ReadAllLines(sBase & ".txt"), File.ReadAllLines(sBase & "2.txt"))
        Assert.Equal(File.ReadAllBytes(sBase & ".right.dat"), File.ReadAllBytes(sBase & "2.right.dat"))
        ' A .txt that cannot be written (a folder has its name) stops the save before the pointer files.
        Directory.CreateDirectory(sBase & "3.txt")
        ' The vocabulary is started again on a new base; because "vocab3.txt" is a folder, writing
        ' the list fails and no .left.dat appears.
        InitialiseVocabulary(sBase & "3")
        AddPlainTextWordListToVocabulary("good", 1)
        WithDialogsClosed(AddressOf SaveVocabulary)
        Assert.False(File.Exists(sBase & "3.left.dat"))
    End Sub

    <Fact>
    Sub ExportTerms_GivesDenseRowsReadBackByInformationGainAndSVMlight()
        ' Two rated texts under a header line, exported as single words on the -4 to 4 scale.
        Dim sArff As String = Export("Rating" & vbTab & "Text" & vbLf & "3" & vbTab & "I love it" & vbLf & "-2" & vbTab & "I hate it" & vbLf, 1, 1, CLASSIFY_SCALE)
        ' Terms are numbered in the order first met ("i", "love", "it" from the first text, then
        ' "hate"), followed by the Words count and the class.
        Assert.Equal({"i", "love", "it", "hate", "Words", "sentiment_class"}, Attributes(sArff))
        ' Rows are dense: "1,0,1,1,3,-2" is i=1, love=0, it=1, hate=1, three words and class -2.
        Assert.Equal({"1,1,1,0,3,3", "1,0,1,1,3,-2"}, DataRows(sArff))
        ' On the scale the class attribute lists every value from -4 to 4, whichever ratings
        ' occur.
        Assert.Contains("@attribute sentiment_class {-4,-3,-2,-1,0,1,2,3,4}", File.ReadAllLines(sArff))
        CalculateInformationGainOfFeatures(sArff, sArff & ".ig.txt")
        Assert.Contains("love", File.ReadAllText(sArff & ".ig.txt"))
        ConvertArffToSVMlightWithoutLoadingIntoMemory(sArff, sArff & ".svm")
        ' SVMlight keeps only non-zero features, with 1-based positions, so Words becomes "5:3".
        ' The class leads the line, and each line ends with a space.
        Assert.Equal({"3 1:1 2:1 3:1 5:3 ", "-2 1:1 3:1 4:1 5:3 "}, File.ReadAllLines(sArff & ".svm"))
        ' A negative file with a -5 text is read back too.
        Dim sIn As String = TempFile("1" & vbTab & "-5" & vbTab & "I hate it" & vbLf & "3" & vbTab & "-1" & vbTab & "I love it" & vbLf)
        ' With two rating columns and CLASSIFY_POS_NEG, the output base is the input path itself,
        ' and the negative file is that path plus "_neg.arff".
        frm.ExportNgramsAsArff(sIn, 1, 1, CLASSIFY_POS_NEG, True, True, False, sIn)
        CalculateInformationGainOfFeatures(sIn & "_neg.arff", sIn & ".ig.txt")
        Assert.Contains("hate", File.ReadAllText(sIn & ".ig.txt"))
    End Sub

    <Fact>
    Sub ExportNgrams_JoinTermsWithTildeWithinSentencesAndCountThem()
        ' The full stop splits the text into "very good day" and "bad", so no n-gram reaches into
        ' "bad".
        Dim sTexts As String = "1" & vbTab & "very good day. bad" & vbLf
        Dim sBigrams As String = Export(sTexts, 2, 2, CLASSIFY_SCALE)
        Assert.Equal({"very~good", "good~day", "Bigrams", "sentiment_class"}, Attributes(sBigrams))
        ' "1,1,2,1" means each bigram occurs once, the Bigrams count is 2 and the class is 1.
        Assert.Equal({"1,1,2,1"}, DataRows(sBigrams))
        Dim sTrigrams As String = Export(sTexts, 3, 3, CLASSIFY_SCALE)
        ' Three words in the first sentence give the one trigram; the second sentence is too short
        ' for any.
        Assert.Equal({"very~good~day", "Trigrams", "sentiment_class"}, Attributes(sTrigrams))
        Assert.Equal({"1,1,1"}, DataRows(sTrigrams))
    End Sub

    <Fact>
    Sub ExportAll_WritesThreeFilesAndMergedOneWithAllLengths()
        Dim sIn As String = TempFile("2" & vbTab & "so good" & vbLf & "-4" & vbTab & "so bad" & vbLf, "texts.txt")
        ' Cutting the four characters ".txt" gives the base that the export names its files after.
        Dim sBase As String = sIn.Substring(0, sIn.Length - 4)
        Dim sFiles As String = frm.ExportAllNgramArffs(sIn, CLASSIFY_TRIPADVISOR, True, True, False)
        For Each sSuffix As String In {"_words", "_bigrams", "_trigrams", "_1-3grams"}
            Assert.Contains(sBase & sSuffix & ".arff", sFiles)
        Next
        ' The merged file lists words and n-grams together in the order first met, then the Words,
        ' Bigrams and Trigrams counts.
        Assert.Equal({"so", "good", "so~good", "bad", "so~bad", "Words", "Bigrams", "Trigrams", "sentiment_class"}, Attributes(sBase & "_1-3grams.arff"))
        ' Under CLASSIFY_TRIPADVISOR the ratings 2 and -4 come out as classes 4 and 1. Each row
        ' has two words, one bigram and no trigram.
        Assert.Equal({"1,1,1,0,0,2,1,0,4", "1,0,0,1,1,2,1,0,1"}, DataRows(sBase & "_1-3grams.arff"))
        CalculateInformationGainOfFeatures(sBase & "_1-3grams.arff", sBase & ".ig.txt")
        Assert.Contains("so~bad", File.ReadAllText(sBase & ".ig.txt"))
    End Sub

    <Fact>
    Sub ExportEmotionWords_CountsEachLookupTableTerm()
        Dim sIn As String = TempFile("3" & vbTab & "love love and hate" & vbLf & "0" & vbTab & "a chair" & vbLf)
        Dim sFiles As String = frm.ExportEmotionWordsAsArff(sIn, CLASSIFY_SCALE, sIn & "_emo")
        Dim sArff As String = sIn & "_emo.arff"
        ' The returned list is just the one path followed by CRLF.
        Assert.Equal(sArff & vbCrLf, sFiles)
        ' There is one column per lookup-table term plus the class column, whether or not a term
        ' occurs.
        Assert.Equal(igEmotionWordCount + 1, Attributes(sArff).Length)
        ' "love love and hate" counts love twice and hate once; "a chair" has neither.
        Assert.Equal({"2", "0"}, Column(sArff, "love"))
        Assert.Equal({"1", "0"}, Column(sArff, "hate"))
        Assert.Equal({"3", "0"}, Column(sArff, "sentiment_class"))
        ConvertArffToSVMlightWithoutLoadingIntoMemory(sArff, sArff & ".svm")
        ' One SVMlight line per data row.
        Assert.Equal(2, File.ReadAllLines(sArff & ".svm").Length)
    End Sub

    <Fact>
    Sub IncludeOptions_AddEmoticonsPunctuationAndIncorrectSpellings()
        Dim sTexts As String = "1" & vbTab & "luv it :) !!!" & vbLf
        ' "luv" is written as "love". The emoticon and the punctuation get their own attributes,
        ' and "!!!" also adds "puncEmph_!!!".
        Assert.Equal({"love", "it", "emo_1", "punc_!", "puncEmph_!!!", "Words", "sentiment_class"}, Attributes(Export(sTexts, 1, 1, CLASSIFY_SCALE)))
        ' With spelling variants on, the corrected "love" comes first and the original "luv" after
        ' it. The emoticon and punctuation attributes are gone.
        Assert.Equal({"love", "luv", "it", "Words", "sentiment_class"}, Attributes(Export(sTexts, 1, 1, CLASSIFY_SCALE, False, False, True)))
        ' Names Weka would misread are quoted.
        Assert.Contains("@attribute 'don\'t' numeric", File.ReadAllLines(Export("1" & vbTab & "don't", 1, 1, CLASSIFY_SCALE)))
    End Sub

    <Fact>
    Sub ClassMapping_FollowsTheExportAsChoice()
        ' The last two lines have a non-numeric rating and no tab; neither gives a row in any of
        ' the three exports below.
        Dim sTexts As String = "-4" & vbTab & "a" & vbLf & "0" & vbTab & "b" & vbLf & "2" & vbTab & "c" & vbLf & "x" & vbTab & "d" & vbLf & "e" & vbLf
        ' Binary drops the neutral 0 row: -4 gives -1 and 2 gives 1.
        Assert.Equal({"-1", "1"}, Column(Export(sTexts, 1, 1, CLASSIFY_BINARY), "sentiment_class"))
        Assert.Equal({"-1", "0", "1"}, Column(Export(sTexts, 1, 1, CLASSIFY_TRINARY), "sentiment_class"))
        Dim sTrip As String = Export(sTexts, 1, 1, CLASSIFY_TRIPADVISOR)
        ' TripAdvisor maps -4, 0 and 2 to 1, 3 and 4 on a 1 to 5 range.
        Assert.Equal({"1", "3", "4"}, Column(sTrip, "sentiment_class"))
        Assert.Contains("@attribute sentiment_class {1,2,3,4,5}", File.ReadAllLines(sTrip))
        ' With no Export as choice, positive and negative columns give two files; the negative
        ' strength loses its sign whether it is written -4 or 4.
        Dim sIn As String = TempFile("3" & vbTab & "-1" & vbTab & "nice" & vbLf & "1" & vbTab & "-4" & vbTab & "awful" & vbLf & "2" & vbTab & "5" & vbTab & "worst" & vbLf)
        ' Three columns: positive, negative, text. The positive column goes to "_pos.arff" as it
        ' is.
        frm.ExportNgramsAsArff(sIn, 1, 1, CLASSIFY_POS_NEG, True, True, False, sIn)
        Assert.Equal({"3", "1", "2"}, Column(sIn & "_pos.arff", "sentiment_class"))
        ' -1, -4 and 5 give 1, 4 and 5.
        Assert.Equal({"1", "4", "5"}, Column(sIn & "_neg.arff", "sentiment_class"))
        Assert.Contains("@attribute sentiment_class {1,2,3,4,5}", File.ReadAllLines(sIn & "_neg.arff"))
    End Sub

    <Fact>
    Sub ExportAsOptions_LeaveOneCheckedAtMost()
        frm.mnuExportArffAsBinary.PerformClick()
        frm.mnuExportAsTrinary.PerformClick()
        ' After Binary and then the trinary item, only Trinary is checked.
        Assert.Equal({False, True}, {frm.mnuExportArffAsBinary.Checked, frm.mnuExportARFFAsTrinary.Checked})
        frm.mnuExportARFFAsScale.PerformClick()
        frm.mnuExportArffAsBinary.PerformClick()
        ' Clicking Binary after Scale leaves only Binary checked.
        Assert.Equal({True, False, False}, {frm.mnuExportArffAsBinary.Checked, frm.mnuExportARFFAsTrinary.Checked, frm.mnuExportARFFAsScale.Checked})
        frm.mnuExportArffAsBinary.PerformClick()
        ' A second click on the checked item unchecks it, so no item has to stay checked.
        Assert.False(frm.mnuExportArffAsBinary.Checked)
        frm.mnuIncludeEmoticons.PerformClick()
        ' Include Emoticons starts checked on a new form, so one click clears it.
        Assert.False(frm.mnuIncludeEmoticons.Checked)
    End Sub

End Class
