Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the data folder from the ini file, then ticks each option menu to match its current
    ''' global, and shows the development-only controls when bgDevelopmentVersion is set.
    ''' </summary>
    Private Sub frmSentiStrengthMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs before the menus are synced; if the ini file is missing or its first line is blank,
        ' the data folder keeps its previous value.
        ReadDataFolderFromIniFile()

        'Each option shows the value of the global that it sets
        mnuUseAverageEmotionOfAllSentences.Checked = (igEmotionParagraphCombineMethod = EmotionParagraphCombineAverage)
        mnuUseStrongestEmotionOfAllSentences.Checked = (igEmotionParagraphCombineMethod = EmotionParagraphCombineMax)
        mnuUseTotalSentimentOfAllSentences.Checked = (igEmotionParagraphCombineMethod = EmotionParagraphCombineTotal)
        ' As with the paragraph options, these three compare one global against three constants,
        ' so at most one is ticked, and none is ticked if the global holds some other value.
        mnuUseAverageEmotionOfAllWords.Checked = (igEmotionSentenceCombineMethod = EmotionSentenceCombineAverage)
        mnuUseStrongestEmotionOfAllWords.Checked = (igEmotionSentenceCombineMethod = EmotionSentenceCombineMax)
        mnuUseTotalOfAllSentimentWords.Checked = (igEmotionSentenceCombineMethod = EmotionSentenceCombineTotal)
        mnuIgnoreNegativeEmotionInQuestionSentences.Checked = bgIgnoreNegativeEmotionInQuestionSentences
        mnuAllowMultiplePositiveWordsToIncreasePositiveEmotion.Checked = bgAllowMultiplePositiveWordsToIncreasePositiveEmotion
        mnuAllowMultipleNegativeWordsToIncreaseNegativeEmotion.Checked = bgAllowMultipleNegativeWordsToIncreaseNegativeEmotion
        mnuBoosterWordsIncreaseEmotion.Checked = bgBoosterWordsIncreaseEmotion
        mnuCountNeutralEmotionsAsPositiveForEmphasis.Checked = bgCountNeutralEmotionsAsPositiveForEmphasis
        mnuRepeatedLettersBoostEmotion.Checked = bgCountMultipleLettersAsEmotionBoosters
        mnuMissCountsAsPlus2.Checked = bgMissCountsAsPlus2
        mnuExclamationCountsAsPlus2.Checked = bgExclamationCountsAsPlus2
        mnuCorrectSpellingsWithRepeatedLetters.Checked = bgCorrectSpellingsWithRepeatedLetter
        mnuYouOrYourIsPlus2.Checked = bgYouOrYourIsPlus2UnlessSentenceNegative
        mnuUseEmoticons.Checked = bgUseEmoticons
        mnuUseMultiplePunctuationExclamationMarks.Checked = bgUseMultiplePunctuationExclamationMarks
        mnuUseIdiomLookupTable.Checked = bgUseIdiomLookupTable
        mnuNegateWordsFlipEmotion.Checked = bgNegatingWordsFlipEmotion
        mnuIgnoreBoosterWordsAfterNegatives.Checked = bgIgnoreBoosterWordsAfterNegatives
        mnuCorrectRepeatedLetters.Checked = bgCorrectRepeatedLetters
        mnuReportClassificationRationale.Checked = bgReportClassificationRationale
        mnuReportTranslation.Checked = bgReportTranslation
        mnuReportTags.Checked = bgReportTaggedText
        mnuReportTextConvertedFromTags.Checked = bgReportTextConvertedFromTags
        mnuReportSentimentStrengthClassifications.Checked = bgReportSentimentStrengthClassifications
        mnuLogResults.Checked = bgLogResults
        mnuUseUTF8.Checked = bgOpenFilesInUTF8

        ' The label and the quick test button are shown only in the development version.
        lblDevelopmentVersion.Visible = bgDevelopmentVersion
        cmdQuickTest.Visible = bgDevelopmentVersion
    End Sub

    Public Sub ReadDataFolderFromIniFile()
        'The first line of the ini file names the data folder; a relative folder is taken from the program's own folder
        If Not System.IO.File.Exists(sgIniFileLocation) Then Exit Sub
        Dim sr As New System.IO.StreamReader(sgIniFileLocation)
        Dim sFolder As String = sr.ReadLine
        sr.Close()
        ' ReadLine gives Nothing for an empty file, and a whitespace-only line is treated the same
        ' way, so neither changes the folder.
        If sFolder Is Nothing OrElse sFolder.Trim = "" Then Exit Sub
        sFolder = sFolder.Trim
        ' IsPathRooted is true for forms such as "C:\x" or "\x", and these are used as they stand.
        If Not System.IO.Path.IsPathRooted(sFolder) Then sFolder = Application.StartupPath & "\" & sFolder
        ' A trailing separator is added so file names can be appended directly; for example, a
        ' line "data" gives StartupPath & "\data\".
        If Not sFolder.EndsWith("\") And Not sFolder.EndsWith("/") Then sFolder &= "\"
        sgSentiStrengthFolder = sFolder
    End Sub

    Private Sub mnuTagAComment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTagAComment.Click
        ' Static keeps the last text entered across clicks, so the box opens with it; a cancelled
        ' box returns an empty string, which is then stored and classified.
        Static sText As String = "I love you so much :)"
        sText = InputBox("Enter a text to classify", "Analyse ONE text", sText)
        ShowClassificationOfText(sText)
    End Sub

    Private Sub cmdQuickTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdQuickTest.Click
        ShowClassificationOfText("I am sooooo happy :) but not good, it is terrible!! Isn't it?")
    End Sub

    ''' <summary>
    ''' Column names and values are paired by position, so the report must have at least as many
    ''' tab-separated fields as the names; each pair becomes one line of the message.
    ''' </summary>
    Private Sub ShowClassificationOfText(ByVal sText As String)
        Dim sNames() As String = s_ReportColumnNames().Split(CChar(vbTab))
        Dim sValues() As String = s_ClassifyTextAndReport(sText).Split(CChar(vbTab))
        Dim sMessage As String = "Text: " & sText & vbCrLf
        For i As Integer = 0 To UBound(sNames)
            sMessage &= sNames(i) & ": " & sValues(i) & vbCrLf
        Next
        MsgBox(sMessage, , "Analyse ONE text")
    End Sub

End Class
