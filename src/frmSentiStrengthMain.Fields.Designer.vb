Partial Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuExportARFFAsScale As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExportARFFAsScaleTripAdvisor As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem38 As System.Windows.Forms.MenuItem
    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents mnuReplaceEvalFilesWithOtherFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCalculateCorrelationOfFeatures As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSelectTopNFeaturesCorrelation As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTest1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCutEqualSampleSubsetAllFiles As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCopyFile2ExceptLinesInFile1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCountNumbersInEachCategory As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCountNumbersInEachCategoryAllFiles As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRenameAndCopyResultsFiles As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRemoveRareFeatures As System.Windows.Forms.MenuItem
End Class
