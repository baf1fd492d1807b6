' Declares a Windows Forms window as a set of designer-style fields: a main menu bar with its menu
' items, a status bar with four panels, open, save and folder dialogs, and a few plain settings
' fields. Every control field is declared WithEvents, so event handlers can bind to it with
' Handles clauses, and the binding follows whatever object the field currently holds. No field
' holds an object until code assigns it: each reference field starts as Nothing, each Integer at
' zero and the Boolean at False.
Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' MainMenu is the classic menu-bar component. It appears on the form only once it is assigned
    ''' to the form's Menu property, and the MenuItem fields below become visible only by being
    ''' added to its item collections.
    ''' </summary>
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    ''' <summary>
    ''' Friend access exposes this field and the other control fields to any code in the same
    ''' assembly, not only to this form, so renaming one means finding its uses across the assembly.
    ''' </summary>
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new MenuItem to it detaches Handles-declared
    ''' handlers from the old item and attaches them to the new one. Changing the menu's collection
    ''' without also assigning the field leaves those handlers on the old item.
    ''' </summary>
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' StatusBar shows its panels, such as the four StatusBarPanel fields further down, only when
    ''' its ShowPanels property is True; otherwise it displays only its own Text.
    ''' </summary>
    Friend WithEvents stbStatusBar As System.Windows.Forms.StatusBar
    ''' <summary>
    ''' OpenFileDialog and SaveFileDialog give the chosen path through FileName after ShowDialog
    ''' returns DialogResult.OK. On Cancel, FileName keeps its previous value, so a path from an
    ''' earlier use of the same dialog can remain.
    ''' </summary>
    Friend WithEvents ofdOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents sfdSaveFile As System.Windows.Forms.SaveFileDialog
    Friend WithEvents mnuTagAComment As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTagAllCommentsInFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGetTranslatedTextFromTaggedText As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGetStandardEnglishEquivalentFromTaggedText As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTagAllCommentsInFileAndTranslate As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' FolderBrowserDialog reports its choice through SelectedPath, which is likewise meaningful
    ''' only after ShowDialog returns OK.
    ''' </summary>
    Friend WithEvents fbdFolderBrowser As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents MenuItem24 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Menu items used as on/off options show a mark through their Checked property. MenuItem does
    ''' not toggle Checked on click by itself, so whatever handles the click must set it.
    ''' </summary>
    Friend WithEvents mnuUseAverageEmotionOfAllSentences As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUseStrongestEmotionOfAllSentences As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem25 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUseAverageEmotionOfAllWords As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUseStrongestEmotionOfAllWords As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTagAllCommentsInFileAndTranslateAndEmotions As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAllowMultiplePositiveWordsToIncreasePositiveEmotion As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAllowMultipleNegativeWordsToIncreaseNegativeEmotion As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCountNeutralEmotionsAsPositiveForEmphasis As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem31 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem32 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCalculateAverageEmotionForPairsOfFriends As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRepeatedLettersBoostEmotion As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNegateWordsFlipEmotion As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBoosterWordsIncreaseEmotion As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMissCountsAsPlus2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExclamationCountsAsPlus2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuWhatsUpIsPlus2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCorrectSpellingsWithRepeatedLetters As System.Windows.Forms.MenuItem
    Friend WithEvents mnuIgnoreNegativeEmotionInQuestionSentences As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSetMinRepeatedLetters As System.Windows.Forms.MenuItem
    Friend WithEvents mnuYouOrYourIsPlus2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem26 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRegisterNewLocationSentiStrengthDataFiles As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUseEmoticons As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDetectSentimentInMozdehData As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExportTermsForDataMining As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExportBigramsForDataMining As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExportTrigramsForDataMining As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCombineTwoARFFs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRemoveColumnFromArff As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMoveColumnToEndOfArff As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCalculateInformationGainOfFeatures As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSelectTopNFeatures As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRemoveSubsumedFeatures As System.Windows.Forms.MenuItem
    Friend WithEvents mnuIncludeEmoticons As System.Windows.Forms.MenuItem
    Friend WithEvents mnuIncludeNonstandardPunctuation As System.Windows.Forms.MenuItem
    Friend WithEvents mnuIncludeCorrectedSpellings As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAnalyseResults As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvertListToConfusionMatrix As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvertARFFintoCrossValidation As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRemoveFeaturesInArff1OmittedFromArff2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMakeCrossValidationForSubsumed As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSummariseCrossValidationPairsResults As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSummariseCrossValidationPairsResultsTables As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAnalyseResultsAllFilesInFolder As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListenForInternetRequests As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPreloadData As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCountWordsAndChars As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' This Public Boolean has no initializer, so it reads False until some code sets it.
    ''' </summary>
    Public bgDevelopmentVersion As Boolean
    ''' <summary>
    ''' Dim at class level declares a Private field. It holds Nothing until assigned, so calling
    ''' String methods on it before then throws NullReferenceException, while the &amp; operator and
    ''' String.IsNullOrEmpty treat it as empty.
    ''' </summary>
    Dim sgIniFileLocation As String
    ''' <summary>
    ''' Each StatusBarPanel appears only after it is added to the status bar's Panels collection.
    ''' Its text is set through the panel's own Text property rather than the StatusBar's.
    ''' </summary>
    Friend WithEvents sbpTask As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpFile As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpIteration As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpFold As System.Windows.Forms.StatusBarPanel
    Friend WithEvents MenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPorterStemmingTest As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPorterStemmingFileTest As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMakeOneTextFilePerLine As System.Windows.Forms.MenuItem
    Friend WithEvents mnuProcessSentiStrengthJavaVariationsResultsFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem23 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMakeTrinaryFileFromFolders As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem35 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExportAllAsArff As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteAndMoveColumn As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSummariseMLAccuracyFromSummaryResults As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSetDuplicateLetters As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCorrectRepeatedLetters As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvertArffToSVMlight As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvertArffBatchToSVMLightBatch As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSummariseCrossValidationPairsResultsSVMLight As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvertAllArffToSVMlight As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvertARFFintoCrossValidationInformationGain As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSummariseMLAccuracyFromRawResults As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSummariseMLAccuracyFromRawResultsAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAverageSummariseMLAccuracyFromRawResultsAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUseUTF8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem30 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCalculate95CIForColsInFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem34 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem33 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExportArffAsBinary As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExportARFFAsTrinary As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExportAsTrinary As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvertPosNegToScaleAndTrinary As System.Windows.Forms.MenuItem
    Friend WithEvents mnuClassifyColumnInFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuClassifyColumnInAllFiles As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTagAllCommentsInFileAndTranslateAndEmotionsALL As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAverageSentimentInTweetsFromSameTweeter As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCalculateChisqOfColNByColMCategories As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCalculate95ConfIntervalByMethod As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUseTotalOfAllSentimentWords As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUseTotalSentimentOfAllSentences As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvert As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvertTabDelimitedToScale As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvertTabDelimitedToTrinary As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvertTabDelimitedToBinary As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem36 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMakeLargestEqualSampleSubset As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSplitPlainTextFileIntoKRandomNfolds As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem37 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCutEqualSampleSubset As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' This Public Integer has no initializer, so it reads zero until assigned. Any division or
    ''' loop bound that uses it must allow for that starting value.
    ''' </summary>
    Public igTotalFolds As Integer
    ''' <summary>
    ''' These four are mutable Integer fields, not Const values, so each begins at zero and all four
    ''' compare equal to one another until code gives them distinct values.
    ''' </summary>
    Private igSCALE As Integer
    Private igTRINARY As Integer
    Private igBINARY As Integer
    Private igDUAL As Integer

    ''' <summary>
    ''' The five gender fields follow the same pattern: they are ordinary Private Integers that all
    ''' start at zero and hold whatever values code later assigns.
    ''' </summary>
    Private MALE As Integer
    Private FEMALE As Integer
    Private UNKNOWNGENDER As Integer
    Private BOTHGENDERS As Integer
    Private IGNOREGENDER As Integer

#End Region

End Class
