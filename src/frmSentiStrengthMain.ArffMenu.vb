Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

    ' The open and save dialogs take arff files while a job runs, then go back to text.
    Private Sub SetFileDialogsToArff(ByVal bArff As Boolean)
        Dim sExt As String = IIf(bArff, "arff", "txt")
        Dim sFilter As String = IIf(bArff, "arff (*.arff)|*.arff", "Text (*.txt)|*.txt")
        ofdOpenFile.DefaultExt = sExt
        ofdOpenFile.Filter = sFilter
        sfdSaveFile.DefaultExt = sExt
        sfdSaveFile.Filter = sFilter
    End Sub

    ' The default output name is used unless that file exists; then the save dialog asks, and
    ' False means it was cancelled.
    Private Function b_ChooseOutputFile(ByVal sDefaultFile As String, ByRef sOutputFile As String) As Boolean
        sfdSaveFile.Title = "Filename for results, or cancel to quit"
        sfdSaveFile.FileName = sDefaultFile
        ' AndAlso means the save dialog only appears when the default file already exists. A new
        ' name is taken without asking. An existing file is only reused after the user clicks OK,
        ' and cancelling returns False with sOutputFile left as it was.
        If File.Exists(sDefaultFile) AndAlso sfdSaveFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Return False
        sOutputFile = sfdSaveFile.FileName
        Return True
    End Function

    Private Sub StartWork(ByVal sTitle As String)
        ' DoEvents lets the form repaint the wait cursor and the new caption before the job that
        ' follows holds the UI thread.
        Me.Cursor = Cursors.WaitCursor
        Me.Text = sTitle
        Application.DoEvents()
    End Sub

    Private Sub EndWork()
        Me.Cursor = Cursors.Default
        ' Restores the caption and the normal cursor, then beeps to signal that one pass of a loop
        ' has finished.
        Me.Text = Application.ProductName
        Beep()
    End Sub

    Private Sub FinishArffJob(ByVal sOutputFile As String)
        ' Puts both dialogs back on text filters for the other menu items. sOutputFile holds only
        ' the last output chosen in the loop. If no output was ever chosen it is still Nothing,
        ' File.Exists gives False for that, and no message appears.
        SetFileDialogsToArff(False)
        If File.Exists(sOutputFile) Then MsgBox("Finished! Results in files like " & sOutputFile)
    End Sub

    Private Sub mnuCombineTwoARFFs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCombineTwoARFFs.Click
        Dim sOutputFile As String
        SetFileDialogsToArff(True)
        ' Each pass runs one merge. The loop repeats until one of the dialogs is cancelled, and
        ' that is its only way out.
        Do
            ofdOpenFile.Title = "First Arff file (all its attributes kept), or cancel to finish"
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            Dim sArffFile1 As String = ofdOpenFile.FileName
            ofdOpenFile.Title = "Second Arff file (only attributes not in the first added), or cancel to finish"
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            ' The default output name is built from the first file's name plus _merged.arff, so
            ' the second file's name plays no part in it.
            If Not b_ChooseOutputFile(s_ChopFileNameExtension(sArffFile1) & "_merged.arff", sOutputFile) Then Exit Do
            ' ofdOpenFile.FileName still holds the second file, because the open dialog is not
            ' shown again before the merge.
            StartWork("Combining " & sArffFile1 & " and " & ofdOpenFile.FileName)
            CombineTwoARFFs(sArffFile1, ofdOpenFile.FileName, True, sOutputFile)
            EndWork()
        Loop
        FinishArffJob(sOutputFile)
    End Sub

    ' Shared by the three column jobs: iJob 1 removes column n, 2 moves it to the end, 3 removes
    ' it and then moves the remaining first column to the end.
    Private Sub EditArffColumn(ByVal iJob As Integer, ByVal sJob As String, ByVal sSuffix As String)
        ' iCol keeps its value across passes, so the last column entered becomes the next default.
        Dim iCol As Integer = 1
        Dim sOutputFile As String
        SetFileDialogsToArff(True)
        ofdOpenFile.Title = "Arff file to " & sJob & ", or cancel to finish"
        Do
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            Dim sInputFile As String = ofdOpenFile.FileName
            ' Val turns non-numeric text into 0, and also the empty string a cancelled InputBox
            ' returns. The check below then ends the loop.
            iCol = Val(InputBox("Column (attribute number, from 1) to " & sJob & "?", "", iCol))
            If iCol < 1 Then Exit Do
            ' The column number goes into the default name; for example, column 3 in the remove
            ' job gives a name ending _del3.arff.
            If Not b_ChooseOutputFile(s_ChopFileNameExtension(sInputFile) & sSuffix & iCol & ".arff", sOutputFile) Then Exit Do
            StartWork("Editing " & sInputFile)
            Select Case iJob
                Case 1 : RemoveColumnFromArff(sInputFile, iCol, sOutputFile)
                Case 2 : MoveColumnToEndOfArff(sInputFile, iCol, sOutputFile)
                ' Worked example: columns A,B,C,D with n = 2 become A,C,D after the removal, then
                ' C,D,A once column 1 is moved. The temp file sits beside the output and is only
                ' moved and deleted if the removal created it.
                Case 3
                    RemoveColumnFromArff(sInputFile, iCol, sOutputFile & ".temp")
                    If File.Exists(sOutputFile & ".temp") Then
                        MoveColumnToEndOfArff(sOutputFile & ".temp", 1, sOutputFile)
                        File.Delete(sOutputFile & ".temp")
                    End If
            End Select
            EndWork()
        Loop
        FinishArffJob(sOutputFile)
    End Sub

    Private Sub mnuRemoveColumnFromArff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoveColumnFromArff.Click
        EditArffColumn(1, "remove", "_del")
    End Sub

    Private Sub mnuMoveColumnToEndOfArff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMoveColumnToEndOfArff.Click
        EditArffColumn(2, "move to the end", "_toend")
    End Sub

    Private Sub mnuDeleteAndMoveColumn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteAndMoveColumn.Click
        EditArffColumn(3, "remove (then the first column goes to the end)", "_del1stToEnd")
    End Sub

    Private Sub mnuRemoveRareFeatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoveRareFeatures.Click
        ' Three is only the first default; later passes offer the last value entered.
        Dim iMinRows As Integer = 3
        Dim sOutputFile As String
        SetFileDialogsToArff(True)
        ofdOpenFile.Title = "Arff file to remove rare features from, or cancel to finish"
        Do
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            Dim sInputFile As String = ofdOpenFile.FileName
            ' No range check is made; the number is passed on as typed, and blank or non-numeric
            ' text gives 0.
            iMinRows = Val(InputBox("Keep features that are non-zero in at least how many rows?", "", iMinRows))
            If Not b_ChooseOutputFile(s_ChopFileNameExtension(sInputFile) & "_min" & iMinRows & ".arff", sOutputFile) Then Exit Do
            StartWork("Removing rare features from " & sInputFile)
            ' The routine closes with its own message giving the features kept.
            RemoveRareFeatures(sInputFile, iMinRows, sOutputFile)
            EndWork()
        Loop
        ' Restores the text filters without the Finished message that FinishArffJob would add.
        SetFileDialogsToArff(False)
    End Sub

    Private Sub mnuRemoveFeaturesInArff1OmittedFromArff2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoveFeaturesInArff1OmittedFromArff2.Click
        Dim sOutputFile As String
        SetFileDialogsToArff(True)
        Do
            ofdOpenFile.Title = "Arff file 1 to copy, or cancel to finish"
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            Dim sArffFile1 As String = ofdOpenFile.FileName
            ofdOpenFile.Title = "Arff file 2 with the features to keep, or cancel to finish"
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            If Not b_ChooseOutputFile(s_ChopFileNameExtension(sArffFile1) & "_in2.arff", sOutputFile) Then Exit Do
            StartWork("Removing features of " & sArffFile1 & " not in " & ofdOpenFile.FileName)
            RemoveFeaturesInArff1OmittedFromArff2(sArffFile1, ofdOpenFile.FileName, sOutputFile)
            EndWork()
        Loop
        FinishArffJob(sOutputFile)
    End Sub

    Private Sub mnuCalculateInformationGainOfFeatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCalculateInformationGainOfFeatures.Click
        Dim sOutputFile As String
        SetFileDialogsToArff(True)
        ofdOpenFile.Title = "Select Arff file to calculate information gain for, or cancel to finish"
        Do
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            Dim sInputFile As String = ofdOpenFile.FileName
            ' The results are text, so only the save dialog switches to text filters while the
            ' open dialog stays on arff. The switch is repeated on every pass.
            sfdSaveFile.DefaultExt = "txt"
            sfdSaveFile.Filter = "Text (*.txt)|*.txt"
            If Not b_ChooseOutputFile(s_ChopFileNameExtension(sInputFile) & "IG.txt", sOutputFile) Then Exit Do
            StartWork("Working...")
            CalculateInformationGainOfFeatures(sInputFile, sOutputFile)
            EndWork()
        Loop
        FinishArffJob(sOutputFile)
    End Sub

    Private Sub mnuSelectTopNFeatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelectTopNFeatures.Click
        Dim iFeatures As Integer = 1000
        Dim sOutputFile As String
        SetFileDialogsToArff(True)
        ofdOpenFile.Title = "Arff file to select features from, or cancel to quit"
        Do
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            Dim sInputFile As String = ofdOpenFile.FileName
            ' The count entered becomes the next default and goes into the name after "IGN~".
            iFeatures = Val(InputBox("Features to select?", "", iFeatures))
            If Not b_ChooseOutputFile(s_ChopFileNameExtension(sInputFile) & "IGN~" & iFeatures & ".arff", sOutputFile) Then Exit Do
            StartWork("Selecting top features with information gain...")
            ' Information gain is fixed as the ranking method here. The two empty strings and the
            ' form itself are passed through as they stand.
            MakeArffWithTopNFeatures(sInputFile, iFeatures, FEATURE_SELECTION_INFORMATION_GAIN, sOutputFile, "", "", Me)
            EndWork()
        Loop
        FinishArffJob(sOutputFile)
    End Sub

    Private Sub mnuRemoveSubsumedFeatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoveSubsumedFeatures.Click
        Dim iFeatureSelectionMethod As Integer
        Dim sFeatureSelectionMethod As String
        Dim fAlpha As Double = 0.02
        Dim sOutputFile As String
        ' The method is chosen once, before the loop, and used for every file. Both its number and
        ' its name come back ByRef.
        ChooseFeatureSelectionMethod(iFeatureSelectionMethod, sFeatureSelectionMethod)
        ' Leaving before the dialogs are switched to arff means nothing has to be restored.
        If iFeatureSelectionMethod = FEATURE_SELECTION_NONE Then Exit Sub
        SetFileDialogsToArff(True)
        ofdOpenFile.Title = "Arff file to remove subsumed features from, or cancel to finish"
        Do
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            Dim sInputFile As String = ofdOpenFile.FileName
            ' fAlpha is a Double, so values such as 0.005 are kept. Val always reads a dot as the
            ' decimal point. The method name and alpha both go into the default output name.
            fAlpha = Val(InputBox("Value of alpha for subsumption (e.g., 0.02,0.01,0.005)?", "", fAlpha))
            If Not b_ChooseOutputFile(s_ChopFileNameExtension(sInputFile) & sFeatureSelectionMethod & " sub" & fAlpha & ".arff", sOutputFile) Then Exit Do
            StartWork("Removing subsumed features from " & sInputFile)
            RemoveSubsumedFeatures(sInputFile, fAlpha, iFeatureSelectionMethod, sOutputFile)
            EndWork()
        Loop
        FinishArffJob(sOutputFile)
    End Sub

    Private Sub mnuCalculateChisqOfColNByColMCategories_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCalculateChisqOfColNByColMCategories.Click
        Dim iTextCol As Integer = 1
        Dim iCatCol As Integer = 2
        Dim iMinTexts As Integer = 1
        Dim sOutputFile As String
        ' The inputs here are a tab-separated text file and a plain category list, so both dialogs
        ' use text filters.
        SetFileDialogsToArff(False)
        Do
            ofdOpenFile.Title = "Tab-separated text file (header line first), or cancel to finish"
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            Dim sRawDataFile As String = ofdOpenFile.FileName
            ofdOpenFile.Title = "File listing the categories, one per line, or cancel to finish"
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            ' The defaults are columns 1 and 2; each answer becomes the default on the next pass.
            iTextCol = Val(InputBox("Which column contains the text?", "", iTextCol))
            iCatCol = Val(InputBox("Which column contains the category?", "", iCatCol))
            iMinTexts = Val(InputBox("Minimum texts containing a word to list it?", "", iMinTexts))
            ' The column check only runs after all three prompts have been answered, and iMinTexts
            ' is not checked at all.
            If iTextCol < 1 Or iCatCol < 1 Then Exit Do
            If Not b_ChooseOutputFile(s_ChopFileNameExtension(sRawDataFile) & " chisq.txt", sOutputFile) Then Exit Do
            StartWork("Calculating chisquare for " & sRawDataFile)
            ' ofdOpenFile.FileName still holds the categories file, the second choice of this
            ' pass.
            CalculateChiSqAndFreqOfColNByColMCategories(sRawDataFile, ofdOpenFile.FileName, iTextCol, iCatCol, iMinTexts, sOutputFile)
            EndWork()
        Loop
        ' The dialogs are already on text here. The Finished message names only the last output
        ' file.
        FinishArffJob(sOutputFile)
    End Sub

End Class
