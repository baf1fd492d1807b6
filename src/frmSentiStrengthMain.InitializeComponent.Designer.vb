Partial Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSentiStrengthMain))
        Me.mnuMain = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuRegisterNewLocationSentiStrengthDataFiles = New System.Windows.Forms.MenuItem
        Me.mnuSelectNewSentimentStrengthDictionary = New System.Windows.Forms.MenuItem
        Me.mnuReloadEmotionLookupTables = New System.Windows.Forms.MenuItem
        Me.mnuListenForInternetRequests = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuUseUTF8 = New System.Windows.Forms.MenuItem
        Me.MenuItem30 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.MenuItem31 = New System.Windows.Forms.MenuItem
        Me.mnuTagAComment = New System.Windows.Forms.MenuItem
        Me.mnuGetTranslatedTextFromTaggedText = New System.Windows.Forms.MenuItem
        Me.mnuTagAllCommentsInFile = New System.Windows.Forms.MenuItem
        Me.mnuTagAllCommentsInFileAndTranslate = New System.Windows.Forms.MenuItem
        Me.mnuGetStandardEnglishEquivalentFromTaggedText = New System.Windows.Forms.MenuItem
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.mnuTagAllCommentsInFileAndTranslateAndEmotions = New System.Windows.Forms.MenuItem
        Me.mnuTagAllCommentsInFileAndTranslateAndEmotionsALL = New System.Windows.Forms.MenuItem
        Me.mnuClassifyColumnInFile = New System.Windows.Forms.MenuItem
        Me.mnuClassifyColumnInAllFiles = New System.Windows.Forms.MenuItem
        Me.MenuItem32 = New System.Windows.Forms.MenuItem
        Me.mnuTestEmotionDictionaryWeights = New System.Windows.Forms.MenuItem
        Me.mnuOptimiseEmotionDictionaryWeights = New System.Windows.Forms.MenuItem
        Me.mnuRun10foldCrossValidation = New System.Windows.Forms.MenuItem
        Me.mnuRun10foldCrossValidationForEachOption = New System.Windows.Forms.MenuItem
        Me.mnuSetNumberOfFolds = New System.Windows.Forms.MenuItem
        Me.mnuPreloadData = New System.Windows.Forms.MenuItem
        Me.MenuItem29 = New System.Windows.Forms.MenuItem
        Me.mnuOptimisationOptions = New System.Windows.Forms.MenuItem
        Me.mnuEmotionWordFreq = New System.Windows.Forms.MenuItem
        Me.mnuSaveUsedWordsListInSentimentTable = New System.Windows.Forms.MenuItem
        Me.MenuItem28 = New System.Windows.Forms.MenuItem
        Me.mnuCalculateAverageEmotionForPairsOfFriends = New System.Windows.Forms.MenuItem
        Me.mnuDetectSentimentInMozdehData = New System.Windows.Forms.MenuItem
        Me.MenuItem24 = New System.Windows.Forms.MenuItem
        Me.mnuUseAverageEmotionOfAllSentences = New System.Windows.Forms.MenuItem
        Me.mnuUseStrongestEmotionOfAllSentences = New System.Windows.Forms.MenuItem
        Me.mnuUseTotalSentimentOfAllSentences = New System.Windows.Forms.MenuItem
        Me.MenuItem25 = New System.Windows.Forms.MenuItem
        Me.mnuUseAverageEmotionOfAllWords = New System.Windows.Forms.MenuItem
        Me.mnuUseStrongestEmotionOfAllWords = New System.Windows.Forms.MenuItem
        Me.mnuUseTotalOfAllSentimentWords = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.mnuIgnoreNegativeEmotionInQuestionSentences = New System.Windows.Forms.MenuItem
        Me.mnuAllowMultiplePositiveWordsToIncreasePositiveEmotion = New System.Windows.Forms.MenuItem
        Me.mnuAllowMultipleNegativeWordsToIncreaseNegativeEmotion = New System.Windows.Forms.MenuItem
        Me.mnuBoosterWordsIncreaseEmotion = New System.Windows.Forms.MenuItem
        Me.mnuCountNeutralEmotionsAsPositiveForEmphasis = New System.Windows.Forms.MenuItem
        Me.mnuRepeatedLettersBoostEmotion = New System.Windows.Forms.MenuItem
        Me.mnuMissCountsAsPlus2 = New System.Windows.Forms.MenuItem
        Me.mnuExclamationCountsAsPlus2 = New System.Windows.Forms.MenuItem
        Me.mnuWhatsUpIsPlus2 = New System.Windows.Forms.MenuItem
        Me.mnuCorrectSpellingsWithRepeatedLetters = New System.Windows.Forms.MenuItem
        Me.mnuYouOrYourIsPlus2 = New System.Windows.Forms.MenuItem
        Me.mnuUseEmoticons = New System.Windows.Forms.MenuItem
        Me.mnuUseMultiplePunctuationExclamationMarks = New System.Windows.Forms.MenuItem
        Me.mnuUseIdiomLookupTable = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.mnuNegateWordsFlipEmotion = New System.Windows.Forms.MenuItem
        Me.mnuMaxWordsForNegative = New System.Windows.Forms.MenuItem
        Me.mnuIgnoreBoosterWordsAfterNegatives = New System.Windows.Forms.MenuItem
        Me.mnuCorrectRepeatedLetters = New System.Windows.Forms.MenuItem
        Me.MenuItem26 = New System.Windows.Forms.MenuItem
        Me.mnuSetMinRepeatedLetters = New System.Windows.Forms.MenuItem
        Me.mnuSetDuplicateLetters = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuReportLogicInSentimentResults = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuReportClassificationRationale = New System.Windows.Forms.MenuItem
        Me.mnuReportTranslation = New System.Windows.Forms.MenuItem
        Me.mnuReportTags = New System.Windows.Forms.MenuItem
        Me.mnuReportTextConvertedFromTags = New System.Windows.Forms.MenuItem
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
        Me.mnuReportSentimentStrengthClassifications = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuLogResults = New System.Windows.Forms.MenuItem
        Me.MenuItem27 = New System.Windows.Forms.MenuItem
        Me.mnuReportAccuracy = New System.Windows.Forms.MenuItem
        Me.mnuConvert = New System.Windows.Forms.MenuItem
        Me.mnuConvertTabDelimitedToScale = New System.Windows.Forms.MenuItem
        Me.mnuConvertTabDelimitedToTrinary = New System.Windows.Forms.MenuItem
        Me.mnuConvertTabDelimitedToBinary = New System.Windows.Forms.MenuItem
        Me.MenuItem36 = New System.Windows.Forms.MenuItem
        Me.mnuMakeLargestEqualSampleSubset = New System.Windows.Forms.MenuItem
        Me.mnuCutEqualSampleSubset = New System.Windows.Forms.MenuItem
        Me.mnuCutEqualSampleSubsetAllFiles = New System.Windows.Forms.MenuItem
        Me.mnuCopyFile2ExceptLinesInFile1 = New System.Windows.Forms.MenuItem
        Me.mnuCountNumbersInEachCategory = New System.Windows.Forms.MenuItem
        Me.mnuCountNumbersInEachCategoryAllFiles = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.mnuExportForDataMining = New System.Windows.Forms.MenuItem
        Me.mnuExportTermsForDataMining = New System.Windows.Forms.MenuItem
        Me.mnuExportBigramsForDataMining = New System.Windows.Forms.MenuItem
        Me.mnuExportTrigramsForDataMining = New System.Windows.Forms.MenuItem
        Me.mnuExportAllAsArff = New System.Windows.Forms.MenuItem
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.mnuIncludeEmoticons = New System.Windows.Forms.MenuItem
        Me.mnuIncludeNonstandardPunctuation = New System.Windows.Forms.MenuItem
        Me.mnuIncludeCorrectedSpellings = New System.Windows.Forms.MenuItem
        Me.mnuExportArffAsBinary = New System.Windows.Forms.MenuItem
        Me.mnuExportARFFAsTrinary = New System.Windows.Forms.MenuItem
        Me.mnuExportARFFAsScale = New System.Windows.Forms.MenuItem
        Me.mnuExportARFFAsScaleTripAdvisor = New System.Windows.Forms.MenuItem
        Me.MenuItem35 = New System.Windows.Forms.MenuItem
        Me.MenuItem38 = New System.Windows.Forms.MenuItem
        Me.mnuCombineTwoARFFs = New System.Windows.Forms.MenuItem
        Me.mnuRemoveColumnFromArff = New System.Windows.Forms.MenuItem
        Me.mnuMoveColumnToEndOfArff = New System.Windows.Forms.MenuItem
        Me.mnuDeleteAndMoveColumn = New System.Windows.Forms.MenuItem
        Me.mnuRemoveRareFeatures = New System.Windows.Forms.MenuItem
        Me.mnuRemoveFeaturesInArff1OmittedFromArff2 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.mnuCalculateInformationGainOfFeatures = New System.Windows.Forms.MenuItem
        Me.mnuCalculateCorrelationOfFeatures = New System.Windows.Forms.MenuItem
        Me.mnuSelectTopNFeatures = New System.Windows.Forms.MenuItem
        Me.mnuSelectTopNFeaturesCorrelation = New System.Windows.Forms.MenuItem
        Me.mnuRemoveSubsumedFeatures = New System.Windows.Forms.MenuItem
        Me.mnuCalculateChisqOfColNByColMCategories = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.mnuAnalyseResults = New System.Windows.Forms.MenuItem
        Me.mnuConvertListToConfusionMatrix = New System.Windows.Forms.MenuItem
        Me.mnuAnalyseResultsAllFilesInFolder = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.mnuConvertARFFintoCrossValidation = New System.Windows.Forms.MenuItem
        Me.mnuConvertARFFintoCrossValidationInformationGain = New System.Windows.Forms.MenuItem
        Me.mnuReplaceEvalFilesWithOtherFile = New System.Windows.Forms.MenuItem
        Me.mnuMakeCrossValidationForSubsumed = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.mnuConvertArffToSVMlight = New System.Windows.Forms.MenuItem
        Me.mnuConvertAllArffToSVMlight = New System.Windows.Forms.MenuItem
        Me.mnuConvertArffBatchToSVMLightBatch = New System.Windows.Forms.MenuItem
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.mnuSummariseCrossValidationPairsResults = New System.Windows.Forms.MenuItem
        Me.mnuSummariseCrossValidationPairsResultsTables = New System.Windows.Forms.MenuItem
        Me.mnuSummariseCrossValidationPairsResultsSVMLight = New System.Windows.Forms.MenuItem
        Me.MenuItem34 = New System.Windows.Forms.MenuItem
        Me.mnuRenameAndCopyResultsFiles = New System.Windows.Forms.MenuItem
        Me.mnuSummariseMLAccuracyFromSummaryResults = New System.Windows.Forms.MenuItem
        Me.mnuSummariseMLAccuracyFromRawResults = New System.Windows.Forms.MenuItem
        Me.mnuSummariseMLAccuracyFromRawResultsAll = New System.Windows.Forms.MenuItem
        Me.mnuAverageSummariseMLAccuracyFromRawResultsAll = New System.Windows.Forms.MenuItem
        Me.mnuCalculate95ConfIntervalByMethod = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.mnuCountWordsAndChars = New System.Windows.Forms.MenuItem
        Me.MenuItem23 = New System.Windows.Forms.MenuItem
        Me.MenuItem33 = New System.Windows.Forms.MenuItem
        Me.mnuCalculate95CIForColsInFile = New System.Windows.Forms.MenuItem
        Me.MenuItem37 = New System.Windows.Forms.MenuItem
        Me.mnuSplitPlainTextFileIntoKRandomNfolds = New System.Windows.Forms.MenuItem
        Me.mnuTest = New System.Windows.Forms.MenuItem
        Me.mnuFindIntegerListMidpoint = New System.Windows.Forms.MenuItem
        Me.mnuFindNumberCategoryListMidpoint = New System.Windows.Forms.MenuItem
        Me.mnuFindOptimalProbsForCategoryList = New System.Windows.Forms.MenuItem
        Me.mnuFindOptimalProbsForCategoryListPickCols = New System.Windows.Forms.MenuItem
        Me.mnuFindOptimalProbsForCategoryListMain = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.mnuProcessSentiStrengthJavaVariationsResultsFile = New System.Windows.Forms.MenuItem
        Me.MenuItem20 = New System.Windows.Forms.MenuItem
        Me.mnuPorterStemmingTest = New System.Windows.Forms.MenuItem
        Me.mnuPorterStemmingFileTest = New System.Windows.Forms.MenuItem
        Me.MenuItem21 = New System.Windows.Forms.MenuItem
        Me.mnuMakeOneTextFilePerLine = New System.Windows.Forms.MenuItem
        Me.mnuMakeTrinaryFileFromFolders = New System.Windows.Forms.MenuItem
        Me.mnuConvertPosNegToScaleAndTrinary = New System.Windows.Forms.MenuItem
        Me.MenuItem22 = New System.Windows.Forms.MenuItem
        Me.mnuKrippendorffAlpha = New System.Windows.Forms.MenuItem
        Me.mnuAverageSentimentInTweetsFromSameTweeter = New System.Windows.Forms.MenuItem
        Me.mnuTest1 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.mnuVisitWebSite = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.stbStatusBar = New System.Windows.Forms.StatusBar
        Me.sbpTask = New System.Windows.Forms.StatusBarPanel
        Me.sbpFile = New System.Windows.Forms.StatusBarPanel
        Me.sbpIteration = New System.Windows.Forms.StatusBarPanel
        Me.sbpFold = New System.Windows.Forms.StatusBarPanel
        Me.ofdOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.sfdSaveFile = New System.Windows.Forms.SaveFileDialog
        Me.fbdFolderBrowser = New System.Windows.Forms.FolderBrowserDialog
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblInstructions = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.llbLIWC = New System.Windows.Forms.LinkLabel
        Me.lblDevelopmentVersion = New System.Windows.Forms.Label
        Me.cmdQuickTest = New System.Windows.Forms.Button
        Me.mnuExportAsTrinary = New System.Windows.Forms.MenuItem
        Me.pbProgress = New System.Windows.Forms.ProgressBar
        CType(Me.sbpTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpFile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpIteration, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpFold, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem31, Me.MenuItem24, Me.MenuItem4, Me.mnuConvert, Me.MenuItem11, Me.mnuTest, Me.MenuItem6})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuRegisterNewLocationSentiStrengthDataFiles, Me.mnuSelectNewSentimentStrengthDictionary, Me.mnuReloadEmotionLookupTables, Me.mnuListenForInternetRequests, Me.MenuItem2, Me.mnuUseUTF8, Me.MenuItem30, Me.mnuExit})
        Me.MenuItem1.Text = "&File"
        '
        'mnuRegisterNewLocationSentiStrengthDataFiles
        '
        Me.mnuRegisterNewLocationSentiStrengthDataFiles.Index = 0
        Me.mnuRegisterNewLocationSentiStrengthDataFiles.Text = "Register new location for SentiStrength Data files - Defaut = C:\SentStrength_Dat" & _
            "a\"
        '
        'mnuSelectNewSentimentStrengthDictionary
        '
        Me.mnuSelectNewSentimentStrengthDictionary.Index = 1
        Me.mnuSelectNewSentimentStrengthDictionary.Text = "Select new sentiment strength dictionary [please make sure all words are in lower" & _
            " case]"
        '
        'mnuReloadEmotionLookupTables
        '
        Me.mnuReloadEmotionLookupTables.Index = 2
        Me.mnuReloadEmotionLookupTables.Text = "Reload all lookup tables used in emotion classifications"
        '
        'mnuListenForInternetRequests
        '
        Me.mnuListenForInternetRequests.Index = 3
        Me.mnuListenForInternetRequests.Text = "Listen for Internet Requests for sentiment classification"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 4
        Me.MenuItem2.Text = "-"
        '
        'mnuUseUTF8
        '
        Me.mnuUseUTF8.Index = 5
        Me.mnuUseUTF8.Text = "Load and save all files in UTF8 format rather than system default [not fully test" & _
            "ed yet]"
        '
        'MenuItem30
        '
        Me.MenuItem30.Index = 6
        Me.MenuItem30.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 7
        Me.mnuExit.Text = "Exit"
        '
        'MenuItem31
        '
        Me.MenuItem31.Index = 1
        Me.MenuItem31.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuTagAComment, Me.mnuGetTranslatedTextFromTaggedText, Me.mnuTagAllCommentsInFile, Me.mnuTagAllCommentsInFileAndTranslate, Me.mnuGetStandardEnglishEquivalentFromTaggedText, Me.MenuItem18, Me.mnuTagAllCommentsInFileAndTranslateAndEmotions, Me.mnuTagAllCommentsInFileAndTranslateAndEmotionsALL, Me.mnuClassifyColumnInFile, Me.mnuClassifyColumnInAllFiles, Me.MenuItem32, Me.mnuTestEmotionDictionaryWeights, Me.mnuOptimiseEmotionDictionaryWeights, Me.mnuRun10foldCrossValidation, Me.mnuRun10foldCrossValidationForEachOption, Me.mnuSetNumberOfFolds, Me.mnuPreloadData, Me.MenuItem29, Me.mnuOptimisationOptions, Me.mnuEmotionWordFreq, Me.mnuSaveUsedWordsListInSentimentTable, Me.MenuItem28, Me.mnuCalculateAverageEmotionForPairsOfFriends, Me.mnuDetectSentimentInMozdehData})
        Me.MenuItem31.Text = "&Sentiment Strength Analysis"
        '
        'mnuTagAComment
        '
        Me.mnuTagAComment.Index = 0
        Me.mnuTagAComment.Text = "Analyse ONE text -Reporting tagged and standard English versions, plus emotion ca" & _
            "tegories"
        '
        'mnuGetTranslatedTextFromTaggedText
        '
        Me.mnuGetTranslatedTextFromTaggedText.Index = 1
        Me.mnuGetTranslatedTextFromTaggedText.Text = ">>Get Translated Text From Tagged Comment (test)"
        Me.mnuGetTranslatedTextFromTaggedText.Visible = False
        '
        'mnuTagAllCommentsInFile
        '
        Me.mnuTagAllCommentsInFile.Index = 2
        Me.mnuTagAllCommentsInFile.Text = "Tag all comments in file (after the first line)"
        Me.mnuTagAllCommentsInFile.Visible = False
        '
        'mnuTagAllCommentsInFileAndTranslate
        '
        Me.mnuTagAllCommentsInFileAndTranslate.Index = 3
        Me.mnuTagAllCommentsInFileAndTranslate.Text = "Tag all comments in file and report translated text (translation includes myspace " & _
            "to standard english conversion, e.g. l8r -> later"
        Me.mnuTagAllCommentsInFileAndTranslate.Visible = False
        '
        'mnuGetStandardEnglishEquivalentFromTaggedText
        '
        Me.mnuGetStandardEnglishEquivalentFromTaggedText.Index = 4
        Me.mnuGetStandardEnglishEquivalentFromTaggedText.Text = "Get Standard English equivalent from tagged text in a file (one per line)"
        Me.mnuGetStandardEnglishEquivalentFromTaggedText.Visible = False
        '
        'MenuItem18
        '
        Me.MenuItem18.Index = 5
        Me.MenuItem18.Text = "-"
        '
        'mnuTagAllCommentsInFileAndTranslateAndEmotions
        '
        Me.mnuTagAllCommentsInFileAndTranslateAndEmotions.Index = 6
        Me.mnuTagAllCommentsInFileAndTranslateAndEmotions.Text = "Analyse ALL Texts in File [each line separately] **Reporting all information sele" & _
            "cted in the Reporting Option menu"
        '
        'mnuTagAllCommentsInFileAndTranslateAndEmotionsALL
        '
        Me.mnuTagAllCommentsInFileAndTranslateAndEmotionsALL.Index = 7
        Me.mnuTagAllCommentsInFileAndTranslateAndEmotionsALL.Text = "-As above for ALL files in folder (first line of all files is ignored)"
        '
        'mnuClassifyColumnInFile
        '
        Me.mnuClassifyColumnInFile.Index = 8
        Me.mnuClassifyColumnInFile.Text = "Classify column n in file, save column n and column m to new file"
        '
        'mnuClassifyColumnInAllFiles
        '
        Me.mnuClassifyColumnInAllFiles.Index = 9
        Me.mnuClassifyColumnInAllFiles.Text = "-As above, all files in folder"
        '
        'MenuItem32
        '
        Me.MenuItem32.Index = 10
        Me.MenuItem32.Text = "-"
        '
        'mnuTestEmotionDictionaryWeights
        '
        Me.mnuTestEmotionDictionaryWeights.Index = 11
        Me.mnuTestEmotionDictionaryWeights.Text = "[old] Try adding and subtracting 1 from weights of all words in Emotion Dictionar" & _
            "y to see which improve the results"
        '
        'mnuOptimiseEmotionDictionaryWeights
        '
        Me.mnuOptimiseEmotionDictionaryWeights.Index = 12
        Me.mnuOptimiseEmotionDictionaryWeights.Text = "Optimise the emotion dictionary weights"
        '
        'mnuRun10foldCrossValidation
        '
        Me.mnuRun10foldCrossValidation.Index = 13
        Me.mnuRun10foldCrossValidation.Text = "Run 10-fold cross-validation to assess above optimisation algorithm [n times]"
        '
        'mnuRun10foldCrossValidationForEachOption
        '
        Me.mnuRun10foldCrossValidationForEachOption.Index = 14
        Me.mnuRun10foldCrossValidationForEachOption.Text = "Run a 10-fold cross-validation for each possible combination of options (very long" & _
            ")"
        '
        'mnuSetNumberOfFolds
        '
        Me.mnuSetNumberOfFolds.Index = 15
        Me.mnuSetNumberOfFolds.Text = "[Change number of folds in cross-validation]"
        '
        'mnuPreloadData
        '
        Me.mnuPreloadData.Checked = True
        Me.mnuPreloadData.Index = 16
        Me.mnuPreloadData.Text = "[Speed algorithm by pre-loading whole data set]"
        '
        'MenuItem29
        '
        Me.MenuItem29.Index = 17
        Me.MenuItem29.Text = "-"
        '
        'mnuOptimisationOptions
        '
        Me.mnuOptimisationOptions.Index = 18
        Me.mnuOptimisationOptions.Text = "Optimisation and cross-validation options"
        Me.mnuOptimisationOptions.Visible = False
        '
        'mnuEmotionWordFreq
        '
        Me.mnuEmotionWordFreq.Enabled = False
        Me.mnuEmotionWordFreq.Index = 19
        Me.mnuEmotionWordFreq.Text = "Report frequency of use of sentiment strengths in terms in Emotion List in all pr" & _
            "evious texts"
        '
        'mnuSaveUsedWordsListInSentimentTable
        '
        Me.mnuSaveUsedWordsListInSentimentTable.Enabled = False
        Me.mnuSaveUsedWordsListInSentimentTable.Index = 20
        Me.mnuSaveUsedWordsListInSentimentTable.Text = "Save a version of sentiment strength lookup table only for used words in last proc" & _
            "essed text"
        '
        'MenuItem28
        '
        Me.MenuItem28.Index = 21
        Me.MenuItem28.Text = "-"
        '
        'mnuCalculateAverageEmotionForPairsOfFriends
        '
        Me.mnuCalculateAverageEmotionForPairsOfFriends.Index = 22
        Me.mnuCalculateAverageEmotionForPairsOfFriends.Text = "YouTube Networks - Calculate sentiment of all comments to colour network arrows"
        '
        'mnuDetectSentimentInMozdehData
        '
        Me.mnuDetectSentimentInMozdehData.Index = 23
        Me.mnuDetectSentimentInMozdehData.Text = "Detect Sentiment in all Mozdeh Tweets"
        '
        'MenuItem24
        '
        Me.MenuItem24.Index = 2
        Me.MenuItem24.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuUseAverageEmotionOfAllSentences, Me.mnuUseStrongestEmotionOfAllSentences, Me.mnuUseTotalSentimentOfAllSentences, Me.MenuItem25, Me.mnuUseAverageEmotionOfAllWords, Me.mnuUseStrongestEmotionOfAllWords, Me.mnuUseTotalOfAllSentimentWords, Me.MenuItem9, Me.mnuIgnoreNegativeEmotionInQuestionSentences, Me.mnuAllowMultiplePositiveWordsToIncreasePositiveEmotion, Me.mnuAllowMultipleNegativeWordsToIncreaseNegativeEmotion, Me.mnuBoosterWordsIncreaseEmotion, Me.mnuCountNeutralEmotionsAsPositiveForEmphasis, Me.mnuRepeatedLettersBoostEmotion, Me.mnuMissCountsAsPlus2, Me.mnuExclamationCountsAsPlus2, Me.mnuWhatsUpIsPlus2, Me.mnuCorrectSpellingsWithRepeatedLetters, Me.mnuYouOrYourIsPlus2, Me.mnuUseEmoticons, Me.mnuUseMultiplePunctuationExclamationMarks, Me.mnuUseIdiomLookupTable, Me.MenuItem8, Me.mnuNegateWordsFlipEmotion, Me.mnuMaxWordsForNegative, Me.mnuIgnoreBoosterWordsAfterNegatives, Me.mnuCorrectRepeatedLetters, Me.MenuItem26, Me.mnuSetMinRepeatedLetters, Me.mnuSetDuplicateLetters, Me.MenuItem3, Me.mnuReportLogicInSentimentResults})
        Me.MenuItem24.Text = "Sentiment Analysis &Options"
        '
        'mnuUseAverageEmotionOfAllSentences
        '
        Me.mnuUseAverageEmotionOfAllSentences.Index = 0
        Me.mnuUseAverageEmotionOfAllSentences.Text = "Use Average Emotion of All Sentences in Comment"
        '
        'mnuUseStrongestEmotionOfAllSentences
        '
        Me.mnuUseStrongestEmotionOfAllSentences.Checked = True
        Me.mnuUseStrongestEmotionOfAllSentences.Index = 1
        Me.mnuUseStrongestEmotionOfAllSentences.Text = "Use Strongest Emotion of All Sentences in Comment"
        '
        'mnuUseTotalSentimentOfAllSentences
        '
        Me.mnuUseTotalSentimentOfAllSentences.Index = 2
        Me.mnuUseTotalSentimentOfAllSentences.Text = "Use Total Sentiment of All Sentences in Comment"
        '
        'MenuItem25
        '
        Me.MenuItem25.Index = 3
        Me.MenuItem25.Text = "-"
        '
        'mnuUseAverageEmotionOfAllWords
        '
        Me.mnuUseAverageEmotionOfAllWords.Index = 4
        Me.mnuUseAverageEmotionOfAllWords.Text = "Use Average of All Sentiment Words in a Sentence"
        '
        'mnuUseStrongestEmotionOfAllWords
        '
        Me.mnuUseStrongestEmotionOfAllWords.Checked = True
        Me.mnuUseStrongestEmotionOfAllWords.Index = 5
        Me.mnuUseStrongestEmotionOfAllWords.Text = "Use Strongest of All Sentiment Words in a Sentence"
        '
        'mnuUseTotalOfAllSentimentWords
        '
        Me.mnuUseTotalOfAllSentimentWords.Index = 6
        Me.mnuUseTotalOfAllSentimentWords.Text = "Use Total of all Sentiment Terms in a Sentence"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 7
        Me.MenuItem9.Text = "-"
        '
        'mnuIgnoreNegativeEmotionInQuestionSentences
        '
        Me.mnuIgnoreNegativeEmotionInQuestionSentences.Index = 8
        Me.mnuIgnoreNegativeEmotionInQuestionSentences.Text = "Ignore negative emotions in question sentences (except versions of are you good? " & _
            "whats good)"
        '
        'mnuAllowMultiplePositiveWordsToIncreasePositiveEmotion
        '
        Me.mnuAllowMultiplePositiveWordsToIncreasePositiveEmotion.Checked = True
        Me.mnuAllowMultiplePositiveWordsToIncreasePositiveEmotion.Index = 9
        Me.mnuAllowMultiplePositiveWordsToIncreasePositiveEmotion.Text = "Allow multiple +ve words to increase+ve emotion"
        '
        'mnuAllowMultipleNegativeWordsToIncreaseNegativeEmotion
        '
        Me.mnuAllowMultipleNegativeWordsToIncreaseNegativeEmotion.Checked = True
        Me.mnuAllowMultipleNegativeWordsToIncreaseNegativeEmotion.Index = 10
        Me.mnuAllowMultipleNegativeWordsToIncreaseNegativeEmotion.Text = "Allow multiple -ve words to increase -ve emotion"
        '
        'mnuBoosterWordsIncreaseEmotion
        '
        Me.mnuBoosterWordsIncreaseEmotion.Checked = True
        Me.mnuBoosterWordsIncreaseEmotion.Index = 11
        Me.mnuBoosterWordsIncreaseEmotion.Text = "Booster words (e.g., very) increase emotion or decrease (e.g., some) -may fail for" & _
            " +ve"
        '
        'mnuCountNeutralEmotionsAsPositiveForEmphasis
        '
        Me.mnuCountNeutralEmotionsAsPositiveForEmphasis.Checked = True
        Me.mnuCountNeutralEmotionsAsPositiveForEmphasis.Index = 12
        Me.mnuCountNeutralEmotionsAsPositiveForEmphasis.Text = "Count neutral emotions as positive for emphasis (e.g., !!! and sooo)"
        '
        'mnuRepeatedLettersBoostEmotion
        '
        Me.mnuRepeatedLettersBoostEmotion.Checked = True
        Me.mnuRepeatedLettersBoostEmotion.Index = 13
        Me.mnuRepeatedLettersBoostEmotion.Text = "Repeated letters boost emotion"
        '
        'mnuMissCountsAsPlus2
        '
        Me.mnuMissCountsAsPlus2.Checked = True
        Me.mnuMissCountsAsPlus2.Index = 14
        Me.mnuMissCountsAsPlus2.Text = "Miss and derivative words count as +2"
        '
        'mnuExclamationCountsAsPlus2
        '
        Me.mnuExclamationCountsAsPlus2.Index = 15
        Me.mnuExclamationCountsAsPlus2.Text = "Exclamation mark counts as +2 unless sentence has negative emotion"
        '
        'mnuWhatsUpIsPlus2
        '
        Me.mnuWhatsUpIsPlus2.Checked = True
        Me.mnuWhatsUpIsPlus2.Index = 16
        Me.mnuWhatsUpIsPlus2.Text = "What's up or Whats up or how are you count as +2 [now in idioms]"
        Me.mnuWhatsUpIsPlus2.Visible = False
        '
        'mnuCorrectSpellingsWithRepeatedLetters
        '
        Me.mnuCorrectSpellingsWithRepeatedLetters.Checked = True
        Me.mnuCorrectSpellingsWithRepeatedLetters.Index = 17
        Me.mnuCorrectSpellingsWithRepeatedLetters.Text = "Correct spellings due to repeated letters"
        '
        'mnuYouOrYourIsPlus2
        '
        Me.mnuYouOrYourIsPlus2.Index = 18
        Me.mnuYouOrYourIsPlus2.Text = "You or Your counts as a min of +2 unless sentence has -ve emotion"
        '
        'mnuUseEmoticons
        '
        Me.mnuUseEmoticons.Checked = True
        Me.mnuUseEmoticons.Index = 19
        Me.mnuUseEmoticons.Text = "Use emoticons"
        '
        'mnuUseMultiplePunctuationExclamationMarks
        '
        Me.mnuUseMultiplePunctuationExclamationMarks.Enabled = False
        Me.mnuUseMultiplePunctuationExclamationMarks.Index = 20
        Me.mnuUseMultiplePunctuationExclamationMarks.Text = "Use multiple punctuation including >=1  exclamation marks as a strength booster (+" & _
            "/-1)"
        '
        'mnuUseIdiomLookupTable
        '
        Me.mnuUseIdiomLookupTable.Checked = True
        Me.mnuUseIdiomLookupTable.Index = 21
        Me.mnuUseIdiomLookupTable.Text = "Use Idiom Lookup Table to Override Matching Word Strengths"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 22
        Me.MenuItem8.Text = "-"
        '
        'mnuNegateWordsFlipEmotion
        '
        Me.mnuNegateWordsFlipEmotion.Checked = True
        Me.mnuNegateWordsFlipEmotion.Index = 23
        Me.mnuNegateWordsFlipEmotion.Text = "Negative words (e.g, not) flip emotion of the following word (carried across boos" & _
            "ter words)"
        '
        'mnuMaxWordsForNegative
        '
        Me.mnuMaxWordsForNegative.Index = 24
        Me.mnuMaxWordsForNegative.Text = "Maximum number of additional words since negative for negative to flip emotion (d" & _
            "efault=1; ignore one intervening word)"
        '
        'mnuIgnoreBoosterWordsAfterNegatives
        '
        Me.mnuIgnoreBoosterWordsAfterNegatives.Checked = True
        Me.mnuIgnoreBoosterWordsAfterNegatives.Index = 25
        Me.mnuIgnoreBoosterWordsAfterNegatives.Text = "Never count booster words when counting intervening words after negative"
        '
        'mnuCorrectRepeatedLetters
        '
        Me.mnuCorrectRepeatedLetters.Checked = True
        Me.mnuCorrectRepeatedLetters.Index = 26
        Me.mnuCorrectRepeatedLetters.Text = "Correct repeated letter spelling differences"
        '
        'MenuItem26
        '
        Me.MenuItem26.Index = 27
        Me.MenuItem26.Text = "-"
        '
        'mnuSetMinRepeatedLetters
        '
        Me.mnuSetMinRepeatedLetters.Index = 28
        Me.mnuSetMinRepeatedLetters.Text = "Set min repeated letters to boost sentiment - default=2"
        '
        'mnuSetDuplicateLetters
        '
        Me.mnuSetDuplicateLetters.Index = 29
        Me.mnuSetDuplicateLetters.Text = "Set letters that can occur twice within words"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 30
        Me.MenuItem3.Text = "-"
        '
        'mnuReportLogicInSentimentResults
        '
        Me.mnuReportLogicInSentimentResults.Enabled = False
        Me.mnuReportLogicInSentimentResults.Index = 31
        Me.mnuReportLogicInSentimentResults.Text = "Report the logic in the sentiment results"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 3
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuReportClassificationRationale, Me.mnuReportTranslation, Me.mnuReportTags, Me.mnuReportTextConvertedFromTags, Me.MenuItem17, Me.mnuReportSentimentStrengthClassifications, Me.MenuItem5, Me.mnuLogResults, Me.MenuItem27, Me.mnuReportAccuracy})
        Me.MenuItem4.Text = "&Reporting Options"
        '
        'mnuReportClassificationRationale
        '
        Me.mnuReportClassificationRationale.Checked = True
        Me.mnuReportClassificationRationale.Index = 0
        Me.mnuReportClassificationRationale.Text = "Report Classification Rationale"
        '
        'mnuReportTranslation
        '
        Me.mnuReportTranslation.Checked = True
        Me.mnuReportTranslation.Index = 1
        Me.mnuReportTranslation.Text = "Report Translation (From Abbreviations etc.)"
        '
        'mnuReportTags
        '
        Me.mnuReportTags.Index = 2
        Me.mnuReportTags.Text = "Report Internal Text Tagging"
        '
        'mnuReportTextConvertedFromTags
        '
        Me.mnuReportTextConvertedFromTags.Index = 3
        Me.mnuReportTextConvertedFromTags.Text = "Report Text Translated Back From Internal Text Tagging"
        '
        'MenuItem17
        '
        Me.MenuItem17.Index = 4
        Me.MenuItem17.Text = "-"
        '
        'mnuReportSentimentStrengthClassifications
        '
        Me.mnuReportSentimentStrengthClassifications.Checked = True
        Me.mnuReportSentimentStrengthClassifications.Index = 5
        Me.mnuReportSentimentStrengthClassifications.Text = "Report Sentiment Strength Classifications [don't uncheck this normally ever]"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 6
        Me.MenuItem5.Text = "-"
        '
        'mnuLogResults
        '
        Me.mnuLogResults.Index = 7
        Me.mnuLogResults.Text = "Log all results to log file in main directory"
        '
        'MenuItem27
        '
        Me.MenuItem27.Index = 8
        Me.MenuItem27.Text = "-"
        '
        'mnuReportAccuracy
        '
        Me.mnuReportAccuracy.Enabled = False
        Me.mnuReportAccuracy.Index = 9
        Me.mnuReportAccuracy.Text = "Assuming Correct +ve in Col 1 and Correct -ve in Col 2 Report Accuracy"
        '
        'mnuConvert
        '
        Me.mnuConvert.Index = 4
        Me.mnuConvert.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuConvertTabDelimitedToScale, Me.mnuConvertTabDelimitedToTrinary, Me.mnuConvertTabDelimitedToBinary, Me.MenuItem36, Me.mnuMakeLargestEqualSampleSubset, Me.mnuCutEqualSampleSubset, Me.mnuCutEqualSampleSubsetAllFiles, Me.mnuCopyFile2ExceptLinesInFile1, Me.mnuCountNumbersInEachCategory, Me.mnuCountNumbersInEachCategoryAllFiles})
        Me.mnuConvert.Text = "Convert text"
        '
        'mnuConvertTabDelimitedToScale
        '
        Me.mnuConvertTabDelimitedToScale.Index = 0
        Me.mnuConvertTabDelimitedToScale.Text = "Convert Tab-delimited file to Scale text file (with column filtering)"
        '
        'mnuConvertTabDelimitedToTrinary
        '
        Me.mnuConvertTabDelimitedToTrinary.Index = 1
        Me.mnuConvertTabDelimitedToTrinary.Text = "Convert Tab-delimited file to Trinary text file (with column filtering)"
        '
        'mnuConvertTabDelimitedToBinary
        '
        Me.mnuConvertTabDelimitedToBinary.Index = 2
        Me.mnuConvertTabDelimitedToBinary.Text = "Convert Tab-delimited file to Binary text file (with column filtering)"
        '
        'MenuItem36
        '
        Me.MenuItem36.Index = 3
        Me.MenuItem36.Text = "-"
        '
        'mnuMakeLargestEqualSampleSubset
        '
        Me.mnuMakeLargestEqualSampleSubset.Index = 4
        Me.mnuMakeLargestEqualSampleSubset.Text = "Make largest possible equal sample size subset"
        '
        'mnuCutEqualSampleSubset
        '
        Me.mnuCutEqualSampleSubset.Index = 5
        Me.mnuCutEqualSampleSubset.Text = "Cut down sample sizes in each category to a common maximum [at random] [scale only" & _
            "]"
        '
        'mnuCutEqualSampleSubsetAllFiles
        '
        Me.mnuCutEqualSampleSubsetAllFiles.Index = 6
        Me.mnuCutEqualSampleSubsetAllFiles.Text = "-as above for all files in folder"
        '
        'mnuCopyFile2ExceptLinesInFile1
        '
        Me.mnuCopyFile2ExceptLinesInFile1.Index = 7
        Me.mnuCopyFile2ExceptLinesInFile1.Text = "Copy file 2 except for lines present in file 1"
        '
        'mnuCountNumbersInEachCategory
        '
        Me.mnuCountNumbersInEachCategory.Index = 8
        Me.mnuCountNumbersInEachCategory.Text = "Count numbers in each category (first col)"
        '
        'mnuCountNumbersInEachCategoryAllFiles
        '
        Me.mnuCountNumbersInEachCategoryAllFiles.Index = 9
        Me.mnuCountNumbersInEachCategoryAllFiles.Text = "-as above for all files in folder"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 5
        Me.MenuItem11.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuExportForDataMining, Me.mnuExportTermsForDataMining, Me.mnuExportBigramsForDataMining, Me.mnuExportTrigramsForDataMining, Me.mnuExportAllAsArff, Me.MenuItem13, Me.mnuIncludeEmoticons, Me.mnuIncludeNonstandardPunctuation, Me.mnuIncludeCorrectedSpellings, Me.mnuExportArffAsBinary, Me.mnuExportARFFAsTrinary, Me.mnuExportARFFAsScale, Me.mnuExportARFFAsScaleTripAdvisor, Me.MenuItem35, Me.MenuItem38, Me.MenuItem10, Me.mnuCalculateInformationGainOfFeatures, Me.mnuCalculateCorrelationOfFeatures, Me.mnuSelectTopNFeatures, Me.mnuSelectTopNFeaturesCorrelation, Me.mnuRemoveSubsumedFeatures, Me.mnuCalculateChisqOfColNByColMCategories, Me.MenuItem14, Me.mnuAnalyseResults, Me.mnuConvertListToConfusionMatrix, Me.mnuAnalyseResultsAllFilesInFolder, Me.MenuItem15, Me.mnuConvertARFFintoCrossValidation, Me.mnuConvertARFFintoCrossValidationInformationGain, Me.mnuReplaceEvalFilesWithOtherFile, Me.mnuMakeCrossValidationForSubsumed, Me.MenuItem12, Me.mnuConvertArffToSVMlight, Me.mnuConvertAllArffToSVMlight, Me.mnuConvertArffBatchToSVMLightBatch, Me.MenuItem16, Me.mnuSummariseCrossValidationPairsResults, Me.mnuSummariseCrossValidationPairsResultsTables, Me.mnuSummariseCrossValidationPairsResultsSVMLight, Me.MenuItem34, Me.mnuRenameAndCopyResultsFiles, Me.mnuSummariseMLAccuracyFromSummaryResults, Me.mnuSummariseMLAccuracyFromRawResults, Me.mnuSummariseMLAccuracyFromRawResultsAll, Me.mnuAverageSummariseMLAccuracyFromRawResultsAll, Me.mnuCalculate95ConfIntervalByMethod, Me.MenuItem19, Me.mnuCountWordsAndChars, Me.MenuItem23, Me.MenuItem33, Me.mnuCalculate95CIForColsInFile, Me.MenuItem37, Me.mnuSplitPlainTextFileIntoKRandomNfolds})
        Me.MenuItem11.Text = "Data &Mining"
        '
        'mnuExportForDataMining
        '
        Me.mnuExportForDataMining.Index = 0
        Me.mnuExportForDataMining.Text = "Export Classified Text as *emotion words* feature vector for data mining (ARFF) [" & _
            "not for binary/trinary]"
        '
        'mnuExportTermsForDataMining
        '
        Me.mnuExportTermsForDataMining.Index = 1
        Me.mnuExportTermsForDataMining.Text = "Export all texts as term feature vectors for data mining (ARFF) -including length" & _
            " (#words)"
        '
        'mnuExportBigramsForDataMining
        '
        Me.mnuExportBigramsForDataMining.Index = 2
        Me.mnuExportBigramsForDataMining.Text = "Export all texts as (term) bigram feature vectors for data mining (ARFF) -includin" & _
            "g length (#bigrams)"
        '
        'mnuExportTrigramsForDataMining
        '
        Me.mnuExportTrigramsForDataMining.Index = 3
        Me.mnuExportTrigramsForDataMining.Text = "Export all texts as (term) trigram feature vectors for data mining (ARFF) -includ" & _
            "ing length (#trigrams)"
        '
        'mnuExportAllAsArff
        '
        Me.mnuExportAllAsArff.Index = 4
        Me.mnuExportAllAsArff.Text = "** Export text files to ARFF 1-3grams in separate files and merged 1-3grams"
        '
        'MenuItem13
        '
        Me.MenuItem13.Enabled = False
        Me.MenuItem13.Index = 5
        Me.MenuItem13.Text = "Options for term feature vector option"
        '
        'mnuIncludeEmoticons
        '
        Me.mnuIncludeEmoticons.Checked = True
        Me.mnuIncludeEmoticons.Index = 6
        Me.mnuIncludeEmoticons.Text = "+Include emoticons"
        '
        'mnuIncludeNonstandardPunctuation
        '
        Me.mnuIncludeNonstandardPunctuation.Checked = True
        Me.mnuIncludeNonstandardPunctuation.Index = 7
        Me.mnuIncludeNonstandardPunctuation.Text = "+Include all non-standard punctuation and ! and ?"
        '
        'mnuIncludeCorrectedSpellings
        '
        Me.mnuIncludeCorrectedSpellings.Index = 8
        Me.mnuIncludeCorrectedSpellings.Text = "+Include incorrect spellings"
        '
        'mnuExportArffAsBinary
        '
        Me.mnuExportArffAsBinary.Index = 9
        Me.mnuExportArffAsBinary.Text = "Export as binary [-1,1]"
        '
        'mnuExportARFFAsTrinary
        '
        Me.mnuExportARFFAsTrinary.Index = 10
        Me.mnuExportARFFAsTrinary.Text = "Export as Trinary [-1,0,1]"
        '
        'mnuExportARFFAsScale
        '
        Me.mnuExportARFFAsScale.Index = 11
        Me.mnuExportARFFAsScale.Text = "Export as scale [-4 to 4]"
        '
        'mnuExportARFFAsScaleTripAdvisor
        '
        Me.mnuExportARFFAsScaleTripAdvisor.Index = 12
        Me.mnuExportARFFAsScaleTripAdvisor.Text = "Export as TripAdvisor scale [-4, -2, 0, 2, 4 converted to 1,2,3,4,5]"
        '
        'MenuItem35
        '
        Me.MenuItem35.Index = 13
        Me.MenuItem35.Text = "-"
        '
        'MenuItem38
        '
        Me.MenuItem38.Index = 14
        Me.MenuItem38.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCombineTwoARFFs, Me.mnuRemoveColumnFromArff, Me.mnuMoveColumnToEndOfArff, Me.mnuDeleteAndMoveColumn, Me.mnuRemoveRareFeatures, Me.mnuRemoveFeaturesInArff1OmittedFromArff2})
        Me.MenuItem38.Text = "ARFF files merging and editing"
        '
        'mnuCombineTwoARFFs
        '
        Me.mnuCombineTwoARFFs.Index = 0
        Me.mnuCombineTwoARFFs.Text = "Combine two ARFF files - automatically removing duplicate attributes and associat" & _
            "ed data"
        '
        'mnuRemoveColumnFromArff
        '
        Me.mnuRemoveColumnFromArff.Index = 1
        Me.mnuRemoveColumnFromArff.Text = "Remove data column From ARFF file"
        '
        'mnuMoveColumnToEndOfArff
        '
        Me.mnuMoveColumnToEndOfArff.Index = 2
        Me.mnuMoveColumnToEndOfArff.Text = "Move data column from ARFF file to last column"
        '
        'mnuDeleteAndMoveColumn
        '
        Me.mnuDeleteAndMoveColumn.Index = 3
        Me.mnuDeleteAndMoveColumn.Text = "Delete data column from ARFF and move remaining 1st col to end"
        '
        'mnuRemoveRareFeatures
        '
        Me.mnuRemoveRareFeatures.Index = 4
        Me.mnuRemoveRareFeatures.Text = "Remove ARFF features occuring in less than n rows"
        '
        'mnuRemoveFeaturesInArff1OmittedFromArff2
        '
        Me.mnuRemoveFeaturesInArff1OmittedFromArff2.Index = 5
        Me.mnuRemoveFeaturesInArff1OmittedFromArff2.Text = "Remove features in ARFF file 1 omitted from ARFF file 2"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 15
        Me.MenuItem10.Text = "-"
        '
        'mnuCalculateInformationGainOfFeatures
        '
        Me.mnuCalculateInformationGainOfFeatures.Index = 16
        Me.mnuCalculateInformationGainOfFeatures.Text = "Calculate Information Gain of Features in ARFF with respect to class [results to ." & _
            "txt]"
        '
        'mnuCalculateCorrelationOfFeatures
        '
        Me.mnuCalculateCorrelationOfFeatures.Index = 17
        Me.mnuCalculateCorrelationOfFeatures.Text = "Calcluate correlations bertween features and class in ARFF [results to .txt] - bet" & _
            "ter than information gain for numerical features"
        '
        'mnuSelectTopNFeatures
        '
        Me.mnuSelectTopNFeatures.Index = 18
        Me.mnuSelectTopNFeatures.Text = "Select top N features according to Information Gain [results to ARFF]"
        '
        'mnuSelectTopNFeaturesCorrelation
        '
        Me.mnuSelectTopNFeaturesCorrelation.Index = 19
        Me.mnuSelectTopNFeaturesCorrelation.Text = "Select top N features according to correlation [results to ARFF]"
        '
        'mnuRemoveSubsumedFeatures
        '
        Me.mnuRemoveSubsumedFeatures.Index = 20
        Me.mnuRemoveSubsumedFeatures.Text = "Remove subsumed features according to Information Gain/Correlation"
        '
        'mnuCalculateChisqOfColNByColMCategories
        '
        Me.mnuCalculateChisqOfColNByColMCategories.Index = 21
        Me.mnuCalculateChisqOfColNByColMCategories.Text = "Calculate chisquare of all words in col n by categories in col m in plain text tab" & _
            "-separated"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 22
        Me.MenuItem14.Text = "-"
        '
        'mnuAnalyseResults
        '
        Me.mnuAnalyseResults.Index = 23
        Me.mnuAnalyseResults.Text = "Calculate accuracy, accuracy +/-1, correlation, mean % error, class precision, cl" & _
            "ass recall [from confusion matrix anywhere in file]"
        '
        'mnuConvertListToConfusionMatrix
        '
        Me.mnuConvertListToConfusionMatrix.Index = 24
        Me.mnuConvertListToConfusionMatrix.Text = "-As above but from Correct-tab-Predict list"
        '
        'mnuAnalyseResultsAllFilesInFolder
        '
        Me.mnuAnalyseResultsAllFilesInFolder.Index = 25
        Me.mnuAnalyseResultsAllFilesInFolder.Text = "Calculate accuracy etc. for all text files in folder"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 26
        Me.MenuItem15.Text = "-"
        '
        'mnuConvertARFFintoCrossValidation
        '
        Me.mnuConvertARFFintoCrossValidation.Index = 27
        Me.mnuConvertARFFintoCrossValidation.Text = "Make n 10-fold cross-validation pairs of files - ARFF or SVMLight [Optional: run a" & _
            "nd process results]"
        '
        'mnuConvertARFFintoCrossValidationInformationGain
        '
        Me.mnuConvertARFFintoCrossValidationInformationGain.Index = 28
        Me.mnuConvertARFFintoCrossValidationInformationGain.Text = "-As above with information gain or correlation"
        '
        'mnuReplaceEvalFilesWithOtherFile
        '
        Me.mnuReplaceEvalFilesWithOtherFile.Index = 29
        Me.mnuReplaceEvalFilesWithOtherFile.Text = "Replace every Eval file created by above with a matching copy of separate file (e." & _
            "g., for Male eval, Female training)"
        '
        'mnuMakeCrossValidationForSubsumed
        '
        Me.mnuMakeCrossValidationForSubsumed.Index = 30
        Me.mnuMakeCrossValidationForSubsumed.Text = "[fix like information gain] Make n 10-fold cross-validation pairs of files from AR" & _
            "FF with feature subsumption via Info Gain /Corr (ARFF or SVMLight Out) [Optional" & _
            ": run and process results]"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 31
        Me.MenuItem12.Text = "-"
        '
        'mnuConvertArffToSVMlight
        '
        Me.mnuConvertArffToSVMlight.Index = 32
        Me.mnuConvertArffToSVMlight.Text = "Convert ARFF to SVMLight multi-class input file"
        '
        'mnuConvertAllArffToSVMlight
        '
        Me.mnuConvertAllArffToSVMlight.Index = 33
        Me.mnuConvertAllArffToSVMlight.Text = "Convert *all* ARFF files in folder to SVMLight multi-class input files"
        '
        'mnuConvertArffBatchToSVMLightBatch
        '
        Me.mnuConvertArffBatchToSVMLightBatch.Index = 34
        Me.mnuConvertArffBatchToSVMLightBatch.Text = "Convert ARFF Batch File to SVMLight Batch File Plus All Files"
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 35
        Me.MenuItem16.Text = "-"
        '
        'mnuSummariseCrossValidationPairsResults
        '
        Me.mnuSummariseCrossValidationPairsResults.Index = 36
        Me.mnuSummariseCrossValidationPairsResults.Text = "Summarise 10-fold cross-validation pairs results from Weka program - just accuracy" & _
            " [for subsumption]"
        '
        'mnuSummariseCrossValidationPairsResultsTables
        '
        Me.mnuSummariseCrossValidationPairsResultsTables.Index = 37
        Me.mnuSummariseCrossValidationPairsResultsTables.Text = "Summarise 10-fold cross-validation pairs results from Weka program - tables [for s" & _
            "ubsumption]"
        '
        'mnuSummariseCrossValidationPairsResultsSVMLight
        '
        Me.mnuSummariseCrossValidationPairsResultsSVMLight.Index = 38
        Me.mnuSummariseCrossValidationPairsResultsSVMLight.Text = "Summarise 10-fold cross validation pairs results from SVMLight"
        '
        'MenuItem34
        '
        Me.MenuItem34.Index = 39
        Me.MenuItem34.Text = "-"
        '
        'mnuRenameAndCopyResultsFiles
        '
        Me.mnuRenameAndCopyResultsFiles.Index = 40
        Me.mnuRenameAndCopyResultsFiles.Text = "[special]Rename about, results and summary files in subfolders with folder name a" & _
            "nd copy to Results subfolder"
        '
        'mnuSummariseMLAccuracyFromSummaryResults
        '
        Me.mnuSummariseMLAccuracyFromSummaryResults.Index = 41
        Me.mnuSummariseMLAccuracyFromSummaryResults.Text = "Summarise average ML accuracy for different feature sets and different algorithms " & _
            "from SUMMARY file"
        '
        'mnuSummariseMLAccuracyFromRawResults
        '
        Me.mnuSummariseMLAccuracyFromRawResults.Index = 42
        Me.mnuSummariseMLAccuracyFromRawResults.Text = "Summarise average ML accuracy, corr, MPE, MAD, +/-1 for different feature sets and" & _
            " different algorithms from RESULTS file"
        '
        'mnuSummariseMLAccuracyFromRawResultsAll
        '
        Me.mnuSummariseMLAccuracyFromRawResultsAll.Index = 43
        Me.mnuSummariseMLAccuracyFromRawResultsAll.Text = "-As above for all files in folder"
        '
        'mnuAverageSummariseMLAccuracyFromRawResultsAll
        '
        Me.mnuAverageSummariseMLAccuracyFromRawResultsAll.Index = 44
        Me.mnuAverageSummariseMLAccuracyFromRawResultsAll.Text = "Average results of above"
        '
        'mnuCalculate95ConfIntervalByMethod
        '
        Me.mnuCalculate95ConfIntervalByMethod.Index = 45
        Me.mnuCalculate95ConfIntervalByMethod.Text = "Calculate 95% confidence intervals for Summarise average ML accuracy, corr, ..."
        '
        'MenuItem19
        '
        Me.MenuItem19.Index = 46
        Me.MenuItem19.Text = "-"
        '
        'mnuCountWordsAndChars
        '
        Me.mnuCountWordsAndChars.Index = 47
        Me.mnuCountWordsAndChars.Text = "Count words [by spaces] and chars in input data"
        '
        'MenuItem23
        '
        Me.MenuItem23.Enabled = False
        Me.MenuItem23.Index = 48
        Me.MenuItem23.Text = "[More options in Mozdeh Analyse|Emotion Analysis form]"
        '
        'MenuItem33
        '
        Me.MenuItem33.Index = 49
        Me.MenuItem33.Text = "-"
        '
        'mnuCalculate95CIForColsInFile
        '
        Me.mnuCalculate95CIForColsInFile.Index = 50
        Me.mnuCalculate95CIForColsInFile.Text = "Calculate 95% confidence intervals for data in all columns of file (e.g., SentiStr" & _
            "ength Java machine learning outputs)"
        '
        'MenuItem37
        '
        Me.MenuItem37.Index = 51
        Me.MenuItem37.Text = "-"
        '
        'mnuSplitPlainTextFileIntoKRandomNfolds
        '
        Me.mnuSplitPlainTextFileIntoKRandomNfolds.Index = 52
        Me.mnuSplitPlainTextFileIntoKRandomNfolds.Text = "Split plain text file into k random n-folds (and make sentistrength batch files to" & _
            " train and evaluate on self and one other file in folder)"
        '
        'mnuTest
        '
        Me.mnuTest.Index = 6
        Me.mnuTest.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFindIntegerListMidpoint, Me.mnuFindNumberCategoryListMidpoint, Me.mnuFindOptimalProbsForCategoryList, Me.mnuFindOptimalProbsForCategoryListPickCols, Me.mnuFindOptimalProbsForCategoryListMain, Me.MenuItem7, Me.mnuProcessSentiStrengthJavaVariationsResultsFile, Me.MenuItem20, Me.mnuPorterStemmingTest, Me.mnuPorterStemmingFileTest, Me.MenuItem21, Me.mnuMakeOneTextFilePerLine, Me.mnuMakeTrinaryFileFromFolders, Me.mnuConvertPosNegToScaleAndTrinary, Me.MenuItem22, Me.mnuKrippendorffAlpha, Me.mnuAverageSentimentInTweetsFromSameTweeter, Me.mnuTest1})
        Me.mnuTest.Text = "&Test"
        '
        'mnuFindIntegerListMidpoint
        '
        Me.mnuFindIntegerListMidpoint.Index = 0
        Me.mnuFindIntegerListMidpoint.Text = "Find midpoint of list of integers"
        Me.mnuFindIntegerListMidpoint.Visible = False
        '
        'mnuFindNumberCategoryListMidpoint
        '
        Me.mnuFindNumberCategoryListMidpoint.Index = 1
        Me.mnuFindNumberCategoryListMidpoint.Text = "Find midpoint of list of numbers and numerical categories"
        Me.mnuFindNumberCategoryListMidpoint.Visible = False
        '
        'mnuFindOptimalProbsForCategoryList
        '
        Me.mnuFindOptimalProbsForCategoryList.Index = 2
        Me.mnuFindOptimalProbsForCategoryList.Text = "Find optimal category boundaries for probabilities and numerical categories (incor" & _
            "rect for tied probas)"
        '
        'mnuFindOptimalProbsForCategoryListPickCols
        '
        Me.mnuFindOptimalProbsForCategoryListPickCols.Index = 3
        Me.mnuFindOptimalProbsForCategoryListPickCols.Text = "As above but pick cols for data"
        '
        'mnuFindOptimalProbsForCategoryListMain
        '
        Me.mnuFindOptimalProbsForCategoryListMain.Index = 4
        Me.mnuFindOptimalProbsForCategoryListMain.Text = "Find optimal category boundaries for probabilities and numerical categories"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 5
        Me.MenuItem7.Text = "-"
        '
        'mnuProcessSentiStrengthJavaVariationsResultsFile
        '
        Me.mnuProcessSentiStrengthJavaVariationsResultsFile.Index = 6
        Me.mnuProcessSentiStrengthJavaVariationsResultsFile.Text = "Process SentiStrength Java Variations Results File"
        '
        'MenuItem20
        '
        Me.MenuItem20.Index = 7
        Me.MenuItem20.Text = "-"
        '
        'mnuPorterStemmingTest
        '
        Me.mnuPorterStemmingTest.Index = 8
        Me.mnuPorterStemmingTest.Text = "Porter stemming quick test"
        '
        'mnuPorterStemmingFileTest
        '
        Me.mnuPorterStemmingFileTest.Index = 9
        Me.mnuPorterStemmingFileTest.Text = "Porter stemming file test"
        '
        'MenuItem21
        '
        Me.MenuItem21.Index = 10
        Me.MenuItem21.Text = "-"
        '
        'mnuMakeOneTextFilePerLine
        '
        Me.mnuMakeOneTextFilePerLine.Index = 11
        Me.mnuMakeOneTextFilePerLine.Text = "Make One Text File Per Line"
        '
        'mnuMakeTrinaryFileFromFolders
        '
        Me.mnuMakeTrinaryFileFromFolders.Index = 12
        Me.mnuMakeTrinaryFileFromFolders.Text = "Convert classified folders of text files into a single trinary input file."
        '
        'mnuConvertPosNegToScaleAndTrinary
        '
        Me.mnuConvertPosNegToScaleAndTrinary.Index = 13
        Me.mnuConvertPosNegToScaleAndTrinary.Text = "Convert Pos-Neg file to Scale and Trinary"
        '
        'MenuItem22
        '
        Me.MenuItem22.Index = 14
        Me.MenuItem22.Text = "-"
        '
        'mnuKrippendorffAlpha
        '
        Me.mnuKrippendorffAlpha.Index = 15
        Me.mnuKrippendorffAlpha.Text = "Calculate Krippendorff's alpha for data coded 1-n from multiple coders [1 col per" & _
            " coder EITHER pos OR neg OR scale 1-n]"
        '
        'mnuAverageSentimentInTweetsFromSameTweeter
        '
        Me.mnuAverageSentimentInTweetsFromSameTweeter.Index = 16
        Me.mnuAverageSentimentInTweetsFromSameTweeter.Text = "Average Sentiment in Tweets from Same Tweeter"
        '
        'mnuTest1
        '
        Me.mnuTest1.Index = 17
        Me.mnuTest1.Text = "test"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 7
        Me.MenuItem6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuVisitWebSite, Me.mnuAbout})
        Me.MenuItem6.Text = "&Help"
        '
        'mnuVisitWebSite
        '
        Me.mnuVisitWebSite.Index = 0
        Me.mnuVisitWebSite.Text = "SentiStrength web site"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 1
        Me.mnuAbout.Text = "About"
        '
        'stbStatusBar
        '
        Me.stbStatusBar.Location = New System.Drawing.Point(0, 499)
        Me.stbStatusBar.Name = "stbStatusBar"
        Me.stbStatusBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpTask, Me.sbpFile, Me.sbpIteration, Me.sbpFold})
        Me.stbStatusBar.ShowPanels = True
        Me.stbStatusBar.Size = New System.Drawing.Size(976, 22)
        Me.stbStatusBar.TabIndex = 5
        '
        'sbpTask
        '
        Me.sbpTask.Name = "sbpTask"
        Me.sbpTask.ToolTipText = "Task selected"
        '
        'sbpFile
        '
        Me.sbpFile.Name = "sbpFile"
        Me.sbpFile.ToolTipText = "File selected for processing"
        Me.sbpFile.Width = 600
        '
        'sbpIteration
        '
        Me.sbpIteration.Name = "sbpIteration"
        Me.sbpIteration.ToolTipText = "Iteration - normally number of times 10-fold validation is performed"
        Me.sbpIteration.Width = 200
        '
        'sbpFold
        '
        Me.sbpFold.Name = "sbpFold"
        Me.sbpFold.ToolTipText = "Fold currently working on"
        '
        'ofdOpenFile
        '
        Me.ofdOpenFile.Filter = "Text (*.txt)|*.txt"
        '
        'sfdSaveFile
        '
        Me.sfdSaveFile.Filter = "Text (*.txt)|*.txt"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(296, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(280, 40)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "SentiStrength v2.3"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(224, 104)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(424, 24)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Sentiment strength detection for short informal text"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInstructions
        '
        Me.lblInstructions.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstructions.Location = New System.Drawing.Point(168, 304)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(544, 104)
        Me.lblInstructions.TabIndex = 8
        Me.lblInstructions.Text = resources.GetString("lblInstructions.Text")
        Me.lblInstructions.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(192, 200)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(472, 56)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Individual texts can be classified by selecting Analyse One Text from the Sentime" & _
            "nt Strength Analysis menu."
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(216, 440)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(376, 16)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "The terms used in the English sentiment dictionary are partly derived from"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'llbLIWC
        '
        Me.llbLIWC.Location = New System.Drawing.Point(592, 440)
        Me.llbLIWC.Name = "llbLIWC"
        Me.llbLIWC.Size = New System.Drawing.Size(44, 24)
        Me.llbLIWC.TabIndex = 11
        Me.llbLIWC.TabStop = True
        Me.llbLIWC.Text = "LIWC"
        '
        'lblDevelopmentVersion
        '
        Me.lblDevelopmentVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDevelopmentVersion.Location = New System.Drawing.Point(768, 16)
        Me.lblDevelopmentVersion.Name = "lblDevelopmentVersion"
        Me.lblDevelopmentVersion.Size = New System.Drawing.Size(184, 56)
        Me.lblDevelopmentVersion.TabIndex = 12
        Me.lblDevelopmentVersion.Text = "DEVELOPMENT VERSION"
        '
        'cmdQuickTest
        '
        Me.cmdQuickTest.Location = New System.Drawing.Point(824, 432)
        Me.cmdQuickTest.Name = "cmdQuickTest"
        Me.cmdQuickTest.Size = New System.Drawing.Size(120, 56)
        Me.cmdQuickTest.TabIndex = 13
        Me.cmdQuickTest.Text = "Quick Test"
        '
        'mnuExportAsTrinary
        '
        Me.mnuExportAsTrinary.Index = -1
        Me.mnuExportAsTrinary.Text = "Export as Trinary"
        '
        'pbProgress
        '
        Me.pbProgress.Location = New System.Drawing.Point(12, 267)
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Size = New System.Drawing.Size(952, 23)
        Me.pbProgress.TabIndex = 14
        Me.pbProgress.Visible = False
        '
        'frmSentiStrengthMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(976, 521)
        Me.Controls.Add(Me.pbProgress)
        Me.Controls.Add(Me.cmdQuickTest)
        Me.Controls.Add(Me.lblDevelopmentVersion)
        Me.Controls.Add(Me.llbLIWC)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblInstructions)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.stbStatusBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mnuMain
        Me.Name = "frmSentiStrengthMain"
        Me.Text = "SentiStrength v2.2"
        CType(Me.sbpTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpFile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpIteration, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpFold, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub


End Class
