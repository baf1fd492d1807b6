Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

    ' Returns the coded file chosen, or "" when the dialog is cancelled.
    Private Function s_AskForCodedTextsFile() As String
        ofdOpenFile.Title = "Select the coded texts: header, then correct positive<tab>correct negative<tab>text"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then Return ofdOpenFile.FileName
        Return ""
    End Function

    Private Sub mnuTestEmotionDictionaryWeights_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTestEmotionDictionaryWeights.Click
        Dim sCodedFile As String = s_AskForCodedTextsFile()
        Dim sReportFile As String
        Dim iChanges As Integer
        If sCodedFile = "" Then Exit Sub
        sReportFile = s_ChopFileNameExtension(sCodedFile) & " weight changes.txt"
        Me.Cursor = Cursors.WaitCursor
        iChanges = i_TestEmotionDictionaryWeights(sCodedFile, sReportFile, mnuPreloadData.Checked)
        Me.Cursor = Cursors.Default
        MsgBox(iChanges & " weight changes improve the results, listed in " & sReportFile, , "Test weights")
    End Sub

    Private Sub mnuOptimiseEmotionDictionaryWeights_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptimiseEmotionDictionaryWeights.Click
        Dim sCodedFile As String = s_AskForCodedTextsFile()
        Dim sTableFile As String
        Dim iRightBefore, iRightAfter, iStrengths As Integer
        If sCodedFile = "" Then Exit Sub
        sTableFile = s_ChopFileNameExtension(sCodedFile) & " optimised " & s_GetFileNameOfFile(sgSentimentLookupTable)
        Me.Cursor = Cursors.WaitCursor
        OptimiseEmotionDictionaryWeights(sCodedFile, sTableFile, mnuPreloadData.Checked, iRightBefore, iRightAfter, iStrengths)
        Me.Cursor = Cursors.Default
        MsgBox("Strengths right of " & iStrengths & ": " & iRightBefore & " before, " & iRightAfter & " after. Table saved as " & sTableFile, , "Optimise weights")
    End Sub

    Private Sub mnuRun10foldCrossValidation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRun10foldCrossValidation.Click
        Dim sCodedFile As String = s_AskForCodedTextsFile()
        Dim sReportFile As String
        Dim iRuns As Integer
        Dim fAccuracy, fWithin1 As Double
        If sCodedFile = "" Then Exit Sub
        iRuns = Val(InputBox("Runs of " & igTotalFolds & "-fold cross-validation?", , "1"))
        If iRuns < 1 Then Exit Sub
        sReportFile = s_ChopFileNameExtension(sCodedFile) & " cross-validation.txt"
        Me.Cursor = Cursors.WaitCursor
        fAccuracy = f_CrossValidateWeightOptimisation(sCodedFile, igTotalFolds, iRuns, mnuPreloadData.Checked, sReportFile, fWithin1, Me)
        Me.Cursor = Cursors.Default
        MsgBox("Mean accuracy " & Format(fAccuracy, "0.0000") & ", within 1 " & Format(fWithin1, "0.0000") & ". Folds in " & sReportFile, , "Cross-validation")
    End Sub

    Private Sub mnuRun10foldCrossValidationForEachOption_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRun10foldCrossValidationForEachOption.Click
        Dim sCodedFile As String = s_AskForCodedTextsFile()
        Dim sReportFile As String
        Dim iRuns As Integer
        If sCodedFile = "" Then Exit Sub
        iRuns = Val(InputBox("Runs of each " & igTotalFolds & "-fold validation?", , "1"))
        If iRuns < 1 Then Exit Sub
        sReportFile = s_ChopFileNameExtension(sCodedFile) & " cross-validation by options.txt"
        Me.Cursor = Cursors.WaitCursor
        CrossValidateForEachOptionCombination(sCodedFile, igTotalFolds, iRuns, mnuPreloadData.Checked, sReportFile, , Me)
        Me.Cursor = Cursors.Default
        MsgBox("Results for each combination of options are in " & sReportFile, , "Cross-validation")
    End Sub

    Private Sub mnuSetNumberOfFolds_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSetNumberOfFolds.Click
        Dim iFolds As Integer = Val(InputBox("Number of folds (2 or more)?", , CStr(igTotalFolds)))
        ' An empty or cancelled answer leaves the number unchanged.
        If iFolds >= 2 Then igTotalFolds = iFolds
    End Sub

    Private Sub mnuOptimisationOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptimisationOptions.Click
        MsgBox(s_ListCurrentOptions(), , "Optimisation and cross-validation options")
    End Sub

End Class
