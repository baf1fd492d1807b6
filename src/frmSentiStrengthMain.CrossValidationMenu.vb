Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' False means no feature selection, so the worker keeps every feature.
    ''' </summary>
    Private Sub mnuConvertARFFintoCrossValidation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvertARFFintoCrossValidation.Click
        MakeCrossValidationPairsFromMenu(False)
    End Sub

    Private Sub mnuConvertARFFintoCrossValidationInformationGain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvertARFFintoCrossValidationInformationGain.Click
        MakeCrossValidationPairsFromMenu(True)
    End Sub

    ''' <summary>
    ''' Writes n sets of 10-fold train/eval pairs and their batch file into a folder beside the
    ''' chosen ARFF file. SVMlight pairs are cut from an SVMlight copy of the ARFF file. Without
    ''' feature selection every feature is kept (0 features).
    ''' </summary>
    Private Sub MakeCrossValidationPairsFromMenu(ByVal bFeatureSelection As Boolean)
        Dim bRunBatch As Boolean = False
        Dim bSVMlightOutputFiles As Boolean = False
        Dim dTimed As Date
        Dim iFeatureSelectionMethod As Integer = FEATURE_SELECTION_NONE
        Dim iMinFeatures, iMaxFeatures, iNumberOfSets As Integer
        Dim iStep As Integer = 1
        Dim sFeatureSelectionMethod As String = ""
        Dim sArffFileIn, sSVMlightFileIn, sFileBaseOut, sOutputFolder, sBatchCommandsFile, sOldTitle As String
        Dim swBatchCommandsAll, swBatchCommandsSmoBayes As IO.StreamWriter

        ' The run ends before any file dialog when the method is still FEATURE_SELECTION_NONE
        ' after the choice.
        If bFeatureSelection Then
            ChooseFeatureSelectionMethod(iFeatureSelectionMethod, sFeatureSelectionMethod)
            If iFeatureSelectionMethod = FEATURE_SELECTION_NONE Then Exit Sub
        End If

        ofdOpenFile.DefaultExt = "arff"
        ofdOpenFile.Filter = "arff (*.arff)|*.arff"
        ofdOpenFile.Title = "Select Arff file"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            sArffFileIn = ofdOpenFile.FileName
            ' The output folder sits beside the ARFF file and is named after it:
            ' "C:\d\tweets.arff" gives "C:\d\tweets 10fold" plus the method text. CreateDirectory
            ' does not fail when the folder already exists.
            sOutputFolder = s_ChopFileNameExtension(sArffFileIn) & " 10fold" & sFeatureSelectionMethod
            IO.Directory.CreateDirectory(sOutputFolder)
            ' Every generated file name is built from this path inside the new folder. The batch
            ' file takes the same name with .bat.
            sFileBaseOut = sOutputFolder & "\" & IO.Path.GetFileName(sArffFileIn)
            sBatchCommandsFile = s_ChopFileNameExtension(sFileBaseOut) & ".bat"

            If bFeatureSelection Then
                ' Val's Double is narrowed to Integer here, and empty or non-numeric input gives
                ' 0. Without feature selection the minimum and maximum stay 0, which the worker
                ' treats as keeping all features.
                iMinFeatures = Val(InputBox("Minimum features to be selected", , "100"))
                iMaxFeatures = Val(InputBox("MAX features to be selected", , "1000"))
                ' The step is asked for only when a range is given; otherwise it stays 1.
                If iMinFeatures <> iMaxFeatures Then iStep = Val(InputBox("Step between features?", , "100"))
            End If
            iNumberOfSets = Val(InputBox("How many sets of files should be created?", , "30"))
            If MsgBox("SVMlight rather than ARFF output files?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then bSVMlightOutputFiles = True
            If bSVMlightOutputFiles Then
                ' Only Yes sets bRunBatch. No and Cancel both still create the files, just without
                ' running them.
                If MsgBox("Run SVM light on all the files created now? First copy the two SVMLight multiclass programs to the location of this program" & vbCrLf & Application.StartupPath & vbCrLf & DataMining.sgSVMLightLearnCommand & vbCrLf & DataMining.sgSVMLightClassifyCommand, MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then bRunBatch = True
            Else
                ' The batch names the ARFF files without their folder, so it runs in that folder.
                If MsgBox("Run WekaMachineLearning on all the files created now? WekaMachineLearning must be in the folder of the files " & vbCrLf & sOutputFolder & vbCrLf & DataMining.sgWekaMachineLearningCommand, MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then bRunBatch = True
            End If
            sbpTask.Text = "X valid"
            sbpFile.Text = IO.Path.GetFileName(sArffFileIn)

            Me.Cursor = Cursors.WaitCursor
            sOldTitle = Me.Text
            Me.Text = "Working..."
            dTimed = Now
            ' The main batch file is opened before the pairs are generated because the generating
            ' routines write their commands into it.
            swBatchCommandsAll = New IO.StreamWriter(sBatchCommandsFile)
            If bSVMlightOutputFiles Then
                ' The SVMlight copy is written beside the ARFF file with "_SVMlight" appended and
                ' no extension. The pairs are cut from that copy, and no separate SMO/Bayes batch
                ' is written in this branch.
                sSVMlightFileIn = s_ChopFileNameExtension(sArffFileIn) & "_SVMlight"
                ConvertArffToSVMlightWithoutLoadingIntoMemory(sArffFileIn, sSVMlightFileIn)
                MakeCrossValidationFilePairsMultiple(sSVMlightFileIn, 10, iMinFeatures, iMaxFeatures, iStep, iFeatureSelectionMethod, iNumberOfSets, sFileBaseOut, swBatchCommandsAll, Nothing, True, Me)
                ' Pause keeps the console open until a key is pressed. Because the process is
                ' waited on further down, the results summary starts only after that key press.
                swBatchCommandsAll.WriteLine("REM Press return to close this box and allow SentiStrength to process the results.")
                swBatchCommandsAll.WriteLine("Pause")
            Else
                ' ARFF output also gets a second batch file, ending "_smo_bayes.bat", which is
                ' filled alongside the main one.
                swBatchCommandsSmoBayes = New IO.StreamWriter(s_ChopFileNameExtension(sFileBaseOut) & "_smo_bayes.bat")
                ' The preloading routine writes ARFF only.
                If bFeatureSelection And mnuPreloadData.Checked Then
                    ' The preloading routine takes one extra argument, passed here as 0, before
                    ' the feature range.
                    MakeCrossValidationFilePairsMultiplePreloadArff(sArffFileIn, 10, 0, iMinFeatures, iMaxFeatures, iStep, iFeatureSelectionMethod, iNumberOfSets, sFileBaseOut, swBatchCommandsAll, swBatchCommandsSmoBayes, False, Me)
                Else
                    MakeCrossValidationFilePairsMultiple(sArffFileIn, 10, iMinFeatures, iMaxFeatures, iStep, iFeatureSelectionMethod, iNumberOfSets, sFileBaseOut, swBatchCommandsAll, swBatchCommandsSmoBayes, False, Me)
                End If
                swBatchCommandsSmoBayes.Close()
            End If
            ' The batch file is closed before it can be started, so its commands are flushed to
            ' disk first.
            swBatchCommandsAll.Close()

            If bRunBatch Then
                If bSVMlightOutputFiles Then
                    ' DoEvents lets the new title paint before WaitForExit blocks the form's
                    ' thread for the whole batch run.
                    Me.Text = "Wating - please do not close until batch file finished ...  " & sBatchCommandsFile
                    Application.DoEvents()
                    Process.Start(sBatchCommandsFile).WaitForExit()
                    ' The summary file goes beside the output folder: "C:\d\tweets 10fold" gives
                    ' "C:\d\tweets 10fold results.txt".
                    SummariseCrossValidationPairsResultsSVMLight(sOutputFolder, sOutputFolder & " results.txt")
                Else
                    ' The Weka batch is started without waiting, with the output folder as its
                    ' working directory so file names without a folder resolve. No summary is
                    ' produced in this case.
                    Process.Start(New ProcessStartInfo(sBatchCommandsFile) With {.WorkingDirectory = sOutputFolder})
                End If
            End If
            Me.Cursor = Cursors.Default
            Me.Text = sOldTitle
            Beep()
            MsgBox("Finished! Batch file " & sBatchCommandsFile & ". File names created " & s_ChopFileNameExtension(sFileBaseOut) & "..." & vbCrLf & _
            s_TimeTakenBreakdown(dTimed, Now))
        End If
        ' The open dialog is shared with other menus, so its text-file defaults are restored on
        ' every path, including cancel.
        ofdOpenFile.DefaultExt = "txt"
        ofdOpenFile.Filter = "Text (*.txt)|*.txt"
    End Sub

    Private Sub mnuConvertArffToSVMlight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvertArffToSVMlight.Click
        Dim sSVMlightFile As String
        ofdOpenFile.DefaultExt = "arff"
        ofdOpenFile.Filter = "arff (*.arff)|*.arff"
        ofdOpenFile.Title = "Select Arff file to convert to SVMlight"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            ' The output takes the input path without its extension plus "_SVMlight": "a.arff"
            ' gives "a_SVMlight", with no extension.
            sSVMlightFile = s_ChopFileNameExtension(ofdOpenFile.FileName) & "_SVMlight"
            ConvertArffToSVMlightWithoutLoadingIntoMemory(ofdOpenFile.FileName, sSVMlightFile)
            Me.Cursor = Cursors.Default
            Beep()
            MsgBox("Finished! SVMlight file " & sSVMlightFile)
        End If
        ofdOpenFile.DefaultExt = "txt"
        ofdOpenFile.Filter = "Text (*.txt)|*.txt"
    End Sub

    Private Sub mnuConvertAllArffToSVMlight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvertAllArffToSVMlight.Click
        Dim iFiles As Integer
        Dim sFolder, sOldTitle As String
        ofdOpenFile.DefaultExt = "arff"
        ofdOpenFile.Filter = "arff (*.arff)|*.arff"
        ofdOpenFile.Title = "Select any one Arff file in the folder to be converted to SVMlight"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            sOldTitle = Me.Text
            sFolder = IO.Path.GetDirectoryName(ofdOpenFile.FileName)
            ' Every ARFF file in the chosen file's folder is converted, not just the one picked.
            ' The outputs have no .arff extension, so they never match this pattern.
            For Each sArffFile As String In IO.Directory.GetFiles(sFolder, "*.arff")
                Me.Text = "Converting " & sArffFile
                ' DoEvents lets the title show the current file before each conversion blocks the
                ' form.
                Application.DoEvents()
                ConvertArffToSVMlightWithoutLoadingIntoMemory(sArffFile, s_ChopFileNameExtension(sArffFile) & "_SVMlight")
                iFiles += 1
            Next
            Me.Cursor = Cursors.Default
            Me.Text = sOldTitle
            Beep()
            MsgBox("Finished! " & iFiles & " Arff files in " & sFolder & " converted to SVMlight files (name_SVMlight)")
        End If
        ofdOpenFile.DefaultExt = "txt"
        ofdOpenFile.Filter = "Text (*.txt)|*.txt"
    End Sub

    Private Sub mnuConvertArffBatchToSVMLightBatch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvertArffBatchToSVMLightBatch.Click
        Dim sBatchIn, sBatchOut, sFolder, sOldFolder, sOldTitle As String
        ofdOpenFile.DefaultExt = "bat"
        ofdOpenFile.Filter = "Batch (*.bat)|*.bat"
        ofdOpenFile.Title = "Select Weka Arff batch file to convert to SVMlight batch file"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            sBatchIn = ofdOpenFile.FileName
            sBatchOut = s_ChopFileNameExtension(sBatchIn) & "_SVMlight.bat"
            sFolder = IO.Path.GetDirectoryName(sBatchIn)
            Me.Cursor = Cursors.WaitCursor
            sOldTitle = Me.Text
            ' The batch names its files relative to its own folder.
            sOldFolder = CurDir()
            ChDir(sFolder)
            ConvertArffBatchToSVMLightBatch(sBatchIn, sBatchOut, Me)
            ChDir(sOldFolder)
            Me.Cursor = Cursors.Default
            Me.Text = sOldTitle
            Beep()
            If MsgBox("Run SVM light batch file now? The two SVMLight multiclass programs must be in the folder " & vbCrLf & sFolder & vbCrLf & sBatchOut, MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
                ' The SVMlight batch is started without waiting, in its own folder. The finished
                ' message therefore appears while it may still be running.
                Process.Start(New ProcessStartInfo(sBatchOut) With {.WorkingDirectory = sFolder})
            End If
            MsgBox("Finished! SVMlight batch file " & sBatchOut)
        End If
        ofdOpenFile.DefaultExt = "txt"
        ofdOpenFile.Filter = "Text (*.txt)|*.txt"
    End Sub

    Private Sub mnuSummariseCrossValidationPairsResultsSVMLight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSummariseCrossValidationPairsResultsSVMLight.Click
        Dim sFolder, sResultsFile As String
        ofdOpenFile.Filter = "All files (*.*)|*.*"
        ofdOpenFile.Title = "Select any one SVMlight _prediction file in the folder to be summarised"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            sFolder = IO.Path.GetDirectoryName(ofdOpenFile.FileName)
            ' The results file is named after the folder and placed beside it. The message then
            ' names the averages file by chopping ".txt" from this name and adding "_av.txt".
            sResultsFile = sFolder & " results.txt"
            SummariseCrossValidationPairsResultsSVMLight(sFolder, sResultsFile)
            Me.Cursor = Cursors.Default
            Beep()
            MsgBox("Finished! Results " & sResultsFile & " and averages " & s_ChopFileNameExtension(sResultsFile) & "_av.txt")
        End If
        ' Only the filter is restored here; DefaultExt is left as it was before this menu ran.
        ofdOpenFile.Filter = "Text (*.txt)|*.txt"
    End Sub

End Class
