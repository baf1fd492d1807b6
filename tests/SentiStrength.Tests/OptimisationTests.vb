' Weight optimisation and its cross-validation on a few coded texts; the table's weights are reloaded after each test.
Public Class OptimisationTests

    Sub New()
        sgSentiStrengthFolder = sDataFolder
        ' Loads the dictionary and the other globals from the test data folder, because Weight and
        ' the optimisers read the loaded tables.
        InitialiseGlobalVariablesNeededForEmotionDetection()
    End Sub

    Private Shared Function Coded(ByVal ParamArray sLines() As String) As String
        ' Writes a header of Positive, Negative and Text, then the given lines with "|" turned
        ' into tabs, so "3|-1|nice day" is one text coded 3 and -1.
        Return TempFile("Positive" & vbTab & "Negative" & vbTab & "Text" & vbLf & String.Join(vbLf, sLines).Replace("|", vbTab), "coded.txt")
    End Function

    Private Shared Function Weight(ByVal sWord As String) As Integer
        ' Reads the loaded weight for the word by its position in sgEmotionWord. A word not in the
        ' table gives -1, and the index throws.
        Return igEmotionWordStrengthTake1(Array.IndexOf(sgEmotionWord, sWord))
    End Function

    Private Shared Function Beside(ByVal sFile As String, ByVal sName As String) As String
        Return Path.Combine(Path.GetDirectoryName(sFile), sName)
    End Function

    <Fact>
    Sub TestWeights_ListsOnlyTheChangeThatHelps()
        Dim sCoded As String = Coded("3|-1|nice day", "3|-1|nice one", "1|-3|bad day")
        Dim sReport As String = Beside(sCoded, "changes.txt")
        Try
            ' Only one change to the table improves these coded texts, so one change is counted
            ' and the report's second line is about "nice".
            Assert.Equal(1, i_TestEmotionDictionaryWeights(sCoded, sReport, True))
            Assert.Equal("nice" & vbTab & "2" & vbTab & "3" & vbTab & "4" & vbTab & "6", File.ReadAllLines(sReport)(1))
            ' Testing the changes leaves the loaded weights as they were.
            Assert.Equal(1, Weight("nice"))
        Finally
            ' Reloading from the table file undoes any change for the tests that follow.
            InitialiseEmotionDictionary(True)
        End Try
    End Sub

    <Fact>
    Sub Optimise_RepeatsChangesUntilNoneHelpsAndSavesTheTable()
        ' nice 2 -> 3 puts the first text right, a second pass's 3 -> 4 the other two instead.
        Dim sCoded As String = Coded("3|-1|nice day", "4|-1|nice one", "4|-1|nice cat")
        Dim sTable As String = Beside(sCoded, "optimised.txt")
        Dim iBefore, iAfter, iStrengths As Integer
        Try
            OptimiseEmotionDictionaryWeights(sCoded, sTable, False, iBefore, iAfter, iStrengths)
            ' Three texts give six strengths. Three are right at the start (the three -1s) and
            ' five at the end, when nice at 4 fits the two 4s but the 3 no longer.
            Assert.Equal({3, 5, 6}, {iBefore, iAfter, iStrengths})
            Assert.Contains("nice" & vbTab & "4", File.ReadAllLines(sTable))
            Assert.Contains("bad" & vbTab & "-3", File.ReadAllLines(sTable))
            ' The optimised weights go only to the new file; the table in the data folder keeps
            ' nice at 2.
            Assert.Contains("nice" & vbTab & "2", File.ReadAllLines(sDataFolder & "EmotionLookupTable.txt"))
        Finally
            InitialiseEmotionDictionary(True)
        End Try
    End Sub

    <Fact>
    Sub CrossValidation_LearnsFromTheOtherFoldsAndRestoresTheWeights()
        Dim sCoded As String = Coded("3|-1|nice day", "3|-1|nice one", "3|-1|nice cat", "3|-1|nice dog")
        Dim sReport As String = Beside(sCoded, "cv.txt")
        Dim fWithin1 As Double
        Using frm As frmSentiStrengthMain = NewForm()
            ' All four texts are coded alike, so whatever is learnt on the other fold scores the
            ' held-out texts right: accuracy 1.
            Assert.Equal(1.0, f_CrossValidateWeightOptimisation(sCoded, 2, 2, True, sReport, fWithin1, frm))
            ' The status bar is left showing the last fold.
            Assert.Equal("Fold 2 of 2", frm.sbpFold.Text)
        End Using
        Assert.Equal(1.0, fWithin1)
        Assert.Equal(6, File.ReadAllLines(sReport).Length)
        ' The weights are back as loaded without any reload in this test.
        Assert.Equal(1, Weight("nice"))
    End Sub

    <Fact>
    Sub CrossValidation_NeverScoresATextWithWeightsTrainedOnIt()
        ' Each text has its own word, coded one off the table: trained on itself it would be right, otherwise it stays wrong.
        Dim sCoded As String = Coded("3|-1|nice", "4|-1|great", "1|-4|sad", "1|-4|bad")
        Dim fWithin1 As Double
        ' With either set of arguments, each text scores one of its two strengths right but never
        ' its own word's, so 4 of 8 gives 0.5.
        Assert.Equal(0.5, f_CrossValidateWeightOptimisation(sCoded, 2, 3, True, Beside(sCoded, "cv.txt"), fWithin1))
        Assert.Equal(0.5, f_CrossValidateWeightOptimisation(sCoded, 4, 1, False, Beside(sCoded, "cv.txt"), fWithin1))
    End Sub

    <Fact>
    Sub CrossValidationForEachOption_WritesEachCombinationAndRestoresTheOptions()
        Dim sCoded As String = Coded("3|-1|nice day", "3|-1|nice one")
        Dim sReport As String = Beside(sCoded, "options.txt")
        CrossValidateForEachOptionCombination(sCoded, 2, 1, True, sReport, 2)
        Dim sLines() As String = File.ReadAllLines(sReport)
        ' Two options, each False or True, give four lines, one per combination.
        Assert.Equal(4, sLines.Length)
        Assert.Contains("AllowMultiplePositiveWordsToIncreasePositiveEmotion=False" & vbTab & "AllowMultipleNegativeWordsToIncreaseNegativeEmotion=False", sLines(0))
        Assert.Contains("AllowMultiplePositiveWordsToIncreasePositiveEmotion=True" & vbTab & "AllowMultipleNegativeWordsToIncreaseNegativeEmotion=False", sLines(1))
        Assert.Contains(vbTab & "Accuracy=1" & vbTab & "Within1=1", sLines(3))
        ' Both options are True again once the run ends.
        Assert.True(bgAllowMultiplePositiveWordsToIncreasePositiveEmotion And bgAllowMultipleNegativeWordsToIncreaseNegativeEmotion)
    End Sub

End Class
