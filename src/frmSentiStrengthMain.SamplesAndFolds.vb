' Builds training and evaluation files for sentiment classification experiments from tab-separated
' text files whose leading field is a numeric rating. One path splits a file into k random folds
' for several replications and writes four batch files of SentiStrength command lines that
' optimise on each training fold and then evaluate. Another path trims a file to equal numbers of
' lines per rating, and s_CountScaleRatings/CountScaleRatings report the rating counts it shows
' first. The remaining menu handlers collect file choices through dialogs and hand ARFF work to
' routines outside this file. Several handlers switch the shared open/save dialogs to the arff
' filter and then set them back to txt.
Imports System.IO

Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Keeps a random subset with the same number of lines for every rating, sized to the rarest
    ''' rating, in two passes. For example, counts of 5, 3 and 8 give iMinRatingCount 3 and 9 lines
    ''' saved. Chosen lines keep their original order. iLinesSaved is only added to, so callers
    ''' start it at zero. At most ten distinct ratings fit in the value and count arrays.
    ''' </summary>
    Friend Sub MakeLargestEqualSampleSubset(ByRef sInputFile As String, ByRef sOutputFile As String, ByRef iMinRatingCount As Integer, ByRef iLinesSaved As Integer, ByRef sRatings As String)
        Dim iLines As Integer = i_CountLinesInFile(sInputFile)
        Text &= " counted... "
        Application.DoEvents()
        ' Holds one slot per physical line, which is enough because only some lines are counted as
        ' data lines.
        Dim iLineRating(iLines) As Integer

        Dim iMaxRatings As Integer = 10
        Dim iRatingValues(iMaxRatings) As Integer
        Dim iRatingCounts(iMaxRatings) As Integer

        Dim iDistinctRatings As Integer
        Dim iLineCount As Integer
        Dim sLine As String
        Dim srIn As New StreamReader(sInputFile)
        sLine = srIn.ReadLine
        While Not sLine Is Nothing
            Dim iTabPos As Integer = sLine.IndexOf(vbTab)
            ' A line counts only if it has a tab after a non-empty rating field. The write pass
            ' uses the same test so that its line numbers match the indexes used here.
            If iTabPos > 0 Then
                Dim iRating As Integer = Val(sLine.Substring(0, iTabPos))
                iLineCount += 1
                Dim bFound As Boolean = False
                ' Ratings get 1-based indexes in the order they first appear, so iLineRating
                ' stores that index and not the rating value itself.
                For i As Integer = 1 To iDistinctRatings
                    If iRating = iRatingValues(i) Then
                        iLineRating(iLineCount) = i
                        iRatingCounts(i) += 1
                        bFound = True
                        Exit For
                    End If
                Next
                If Not bFound Then
                    iDistinctRatings += 1
                    iLineRating(iLineCount) = iDistinctRatings
                    iRatingValues(iDistinctRatings) = iRating
                    iRatingCounts(iDistinctRatings) += 1
                End If
            End If
            sLine = srIn.ReadLine
        End While
        srIn.Close()
        Text &= " read in..."
        Application.DoEvents()
        ' Seeds the minimum and the rating list from the first distinct rating, then folds in the
        ' rest. Because the test is >=, ties do no harm.
        iMinRatingCount = iRatingCounts(1)
        sRatings = iRatingValues(1)
        For i As Integer = 2 To iDistinctRatings
            sRatings &= ", " & iRatingValues(i)
            If iMinRatingCount >= iRatingCounts(i) Then iMinRatingCount = iRatingCounts(i)
        Next

        Dim iSortOrder(iLineCount) As Integer
        Dim rRand(iLineCount) As Double
        Dim bChosen(iLineCount) As Boolean
        ' Pairs each data line with a random key. Sorting the keys and carrying the indexes along
        ' gives a random permutation of the line numbers.
        For i As Integer = 1 To iLineCount
            rRand(i) = Rnd()
            iSortOrder(i) = i
        Next i
        'generate random sort
        QuickSortDoubleViaIndex(rRand, iSortOrder, 1, iLineCount)
        Dim swOut As StreamWriter
        Dim iCurRating(iDistinctRatings) As Integer
        ' Walks the lines in shuffled order and accepts each line until its rating has
        ' iMinRatingCount lines. This takes a uniform random sample of that size from each rating.
        For i As Integer = 1 To iLineCount
            Dim iRating As Integer = iLineRating(iSortOrder(i))
            If iCurRating(iRating) < iMinRatingCount Then
                iCurRating(iRating) += 1
                bChosen(iSortOrder(i)) = True
            Else
                bChosen(iSortOrder(i)) = False
            End If
        Next
        swOut = New StreamWriter(sOutputFile)
        Application.DoEvents()
        Text &= " writing..."
        Application.DoEvents()
        ' Reopens the input and counts data lines again, so each one can be matched to its bChosen
        ' flag.
        srIn = New StreamReader(sInputFile)
        sLine = srIn.ReadLine
        iLineCount = 0
        While Not sLine Is Nothing
            Dim iTabPos As Integer = sLine.IndexOf(vbTab)
            If iTabPos > 0 Then
                iLineCount += 1
                If bChosen(iLineCount) Then
                    swOut.WriteLine(sLine)
                    iLinesSaved += 1
                End If
            End If
            sLine = srIn.ReadLine
        End While
        srIn.Close()
        swOut.Close()
    End Sub

    Private Sub mnuSplitPlainTextFileIntoKRandomNfolds_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSplitPlainTextFileIntoKRandomNfolds.Click
        Try
            ofdOpenFile.FileName = "E:\data\TripAdvisor\AllPart1_FilteredByTweeter\Lodges\TripAdvisorCrawl2Mozdeh_FilteredByTweeterUnited Kingdom_ScaleLodges.txt"
        Catch ex As Exception
        End Try
        ofdOpenFile.Title = "Select plain text file [NO HEADER LINE]"
        If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If
        ' Always false, which matches the dialog title's request for a file without a header line.
        Dim bInputFileHasHeaderLine As Boolean = False
        ' Cancelling an InputBox returns an empty string, which Val turns into 0; no folds ends the
        ' tool.
        Dim iSentimentAnalysisType As Integer = Val(InputBox("Which type of sentiment analysis? 1=dual, 2=scale, 3=binary, 4=trinary", "", "2"))
        Dim iFolds As Integer = Val(InputBox("How many folds should be used?", "", "10"))
        If iFolds < 1 Then Exit Sub
        ' If this prompt is cancelled it returns 0 replications, so no fold files are made, but
        ' the four batch files are still written holding only their closing lines.
        Dim iReplications As Integer = Val(InputBox("How many replications of the " & iFolds & "-folds?", "", "30"))
        ' Loops over further input files, reusing the same analysis type, fold count and
        ' replication count.
        Do
            SplitPlainTextFileIntoKRandomNfolds(ofdOpenFile.FileName, bInputFileHasHeaderLine, iSentimentAnalysisType, iFolds, iReplications)
            If MsgBox("Batch files created - if not already done, change ""FILE2"" in other batchfile to evaluate on a different file." & vbCrLf & "Repeat for another file?", MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then Exit Do
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        Loop

    End Sub


    ''' <summary>
    ''' Reads every non-empty line into memory. For each replication it deals a fresh random shuffle
    ''' round-robin into iFoldsCount eval/train file pairs. It also appends one command per fold to
    ''' each of four batch files: ML, SelfEval, OtherEval and RenameEval.
    ''' </summary>
    Public Sub SplitPlainTextFileIntoKRandomNfolds(ByRef sFileName As String, ByVal bFileHasHeaderLine As Boolean, ByVal iSentimentAnalysisType As Integer, ByVal iFoldsCount As Integer, ByVal iReplications As Integer)
        Dim iLines As Integer = i_CountLinesInFile(sFileName)
        ' With no folds, or fewer lines than folds, neither fold files nor batch files are written.
        If iFoldsCount < 1 OrElse iLines < iFoldsCount Then Exit Sub
        ' Slot 0 holds the optional header, and data lines start at 1. The extra slot receives the
        ' final Nothing read.
        Dim sLine(iLines + 1) As String
        Dim rRand(iLines + 1) As Double
        Dim iUseOrder(iLines + 1) As Integer
        Application.DoEvents()
        Dim sOutputFiles As String
        sOutputFiles = s_ChopFileNameExtension(sFileName) & "_"
        Dim ToReadIn As New StreamReader(sFileName)
        Dim fwTrainOut(iFoldsCount) As StreamWriter
        Dim fwEvalOut(iFoldsCount) As StreamWriter
        Dim sTrainFile As String
        If bFileHasHeaderLine Then
            sLine(0) = ToReadIn.ReadLine
        End If
        Dim iReadLine As Integer = 1
        sLine(iReadLine) = ToReadIn.ReadLine
        ' A blank line read after the first is dropped by stepping the index back, so the next
        ' read overwrites it. When the loop ends, iReadLine points at the Nothing slot, and the
        ' decrement after the loop turns it into the count of kept lines.
        While Not sLine(iReadLine) Is Nothing
            iReadLine += 1
            sLine(iReadLine) = ToReadIn.ReadLine
            If sLine(iReadLine) IsNot Nothing AndAlso sLine(iReadLine) = "" Then iReadLine -= 1
        End While
        iReadLine -= 1
        ToReadIn.Close()
        Dim sSentimentTypeSuffix As String
        ' If the type matches none of these cases, the suffix stays Nothing, which VB concatenates
        ' as an empty string.
        Select Case iSentimentAnalysisType
            Case CLASSIFY_POS_NEG
                sSentimentTypeSuffix = ""
            Case CLASSIFY_SCALE
                sSentimentTypeSuffix = " scale"
            Case CLASSIFY_BINARY
                sSentimentTypeSuffix = " binary"
            Case CLASSIFY_TRINARY
                sSentimentTypeSuffix = " trinary"
        End Select
        Dim sOtherFile, sEvalFile As String
        ' The OtherEval batch file evaluates against whichever other .txt file is found in the
        ' same folder. The RenameEval batch file always uses the literal FILE2, which the user is
        ' asked to replace by hand.
        sOtherFile = s_GetNameOfAnotherFileInSameFolder(sFileName)
        If sOtherFile = "" Then sOtherFile = "FILE2"
        Dim sRenameFile As String = "FILE2"

        Dim swProvisionalML As New StreamWriter(s_ChopFileNameExtension(sFileName) & "ML.bat")
        Dim swProvisionalSelfEval As New StreamWriter(s_ChopFileNameExtension(sFileName) & "SelfEval.bat")
        Dim swProvisionalOtherEval As New StreamWriter(s_ChopFileNameExtension(sFileName) & "OtherEval.bat")
        Dim swProvisionalRenameEval As New StreamWriter(s_ChopFileNameExtension(sFileName) & "RenameEval.bat")

        ' Each replication rebuilds the random keys and indexes from scratch, so replications are
        ' shuffled independently.
        For iRep As Integer = 1 To iReplications
            'generate random sort
            For i As Integer = 1 To iReadLine
                rRand(i) = Rnd()
                iUseOrder(i) = i
            Next i

            For i As Integer = 1 To iFoldsCount
                sTrainFile = sOutputFiles & iRep & "train" & i & ".txt"
                ' Each writer is opened with the native path. After that the path is switched to
                ' forward slashes for use in the batch command lines.
                fwTrainOut(i) = New StreamWriter(sTrainFile)

                sTrainFile = sTrainFile.Replace("\", "/")
                sEvalFile = sOutputFiles & iRep & "eval" & i & ".txt"
                fwEvalOut(i) = New StreamWriter(sEvalFile)
                sEvalFile = sEvalFile.Replace("\", "/")

                ' The optimised lookup table is named after the train file, so each fold's
                ' evaluation commands pick up the table made by its own ML command.
                Dim sOptimisedSentimentTable As String = s_ChopFileNameExtension(sTrainFile) & "OptimisedSentimentLookupTable.txt"
                swProvisionalML.WriteLine("java -jar D:/downloads/SentiStrength.jar sentidata D:/SentiStrength_Data/TripAdvisor/ noheaderline" & sSentimentTypeSuffix & " optimise """ & sOptimisedSentimentTable & """ input """ & sTrainFile & """")
                swProvisionalSelfEval.WriteLine("java -jar D:/downloads/SentiStrength.jar sentidata D:/SentiStrength_Data/TripAdvisor/ noheaderline" & sSentimentTypeSuffix & " input """ & sEvalFile & """ EmotionLookupTable """ & sOptimisedSentimentTable & """ statsfile """ & s_ChopFileNameExtension(sFileName).Replace("\", "/") & "StatsSelf.txt""")
                swProvisionalOtherEval.WriteLine("java -jar D:/downloads/SentiStrength.jar sentidata D:/SentiStrength_Data/TripAdvisor/ noheaderline" & sSentimentTypeSuffix & " input """ & sOtherFile & """ EmotionLookupTable """ & sOptimisedSentimentTable & """ statsfile """ & s_ChopFileNameExtension(sFileName).Replace("\", "/") & "StatsFILE2.txt""")
                swProvisionalRenameEval.WriteLine("java -jar D:/downloads/SentiStrength.jar sentidata D:/SentiStrength_Data/TripAdvisor/ noheaderline" & sSentimentTypeSuffix & " input """ & sRenameFile & """ EmotionLookupTable """ & sOptimisedSentimentTable & """ statsfile """ & s_ChopFileNameExtension(sFileName).Replace("\", "/") & "StatsFILE2.txt""")
            Next i
            If bFileHasHeaderLine Then
                For i As Integer = 1 To iFoldsCount
                    fwTrainOut(i).WriteLine(sLine(0))
                    fwEvalOut(i).WriteLine(sLine(0))
                Next
            End If
            'write lines into folds
            Dim iFold As Integer
            ' Sorting happens after the fold files are opened, but before any data line is
            ' written.
            QuickSortDoubleViaIndex(rRand, iUseOrder, 1, iReadLine)
            For i As Integer = 1 To iReadLine
                iFold = i Mod iFoldsCount + 1
                For j As Integer = 1 To iFoldsCount
                    If j = iFold Then
                        fwEvalOut(j).WriteLine(sLine(iUseOrder(i)))
                    Else
                        fwTrainOut(j).WriteLine(sLine(iUseOrder(i)))
                    End If
                Next j
            Next i
            ' Writers are closed after every replication, because the next replication reuses the
            ' arrays for new file names.
            For i As Integer = 1 To iFoldsCount
                fwTrainOut(i).Close()
                fwEvalOut(i).Close()
            Next i
        Next
        ' The batch files stay open across all replications and get their closing echo and pause
        ' lines only once, at the end.
        swProvisionalML.WriteLine("ECHO Machine learning finished")
        swProvisionalSelfEval.WriteLine("ECHO Self evaluation finished")
        swProvisionalOtherEval.WriteLine("ECHO Other file evaluation finished")
        swProvisionalRenameEval.WriteLine("ECHO Renamed file evaluation finished")
        swProvisionalML.WriteLine("Pause")
        swProvisionalSelfEval.WriteLine("Pause")
        swProvisionalOtherEval.WriteLine("Pause")
        swProvisionalRenameEval.WriteLine("Pause")
        swProvisionalML.Close()
        swProvisionalSelfEval.Close()
        swProvisionalOtherEval.Close()
        swProvisionalRenameEval.Close()
    End Sub

    ''' <summary>
    ''' Returns the first path listed by Directory.GetFiles that differs from the given path as a
    ''' string, or an empty string when the folder has no other match. GetFiles does not promise any
    ''' particular order.
    ''' </summary>
    Public Function s_GetNameOfAnotherFileInSameFolder(ByRef sFileNameAndPath As String, Optional ByRef sFilenamePattern As String = "*.txt") As String
        Dim sPath As String = s_GetPathOfFile(sFileNameAndPath)
        Dim sFileList() As String = System.IO.Directory.GetFiles(sPath, sFilenamePattern)
        For i As Integer = 0 To UBound(sFileList)
            If sFileList(i) <> sFileNameAndPath Then Return sFileList(i)
        Next
        Return ""
    End Function

    Private Sub mnuCutEqualSampleSubset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCutEqualSampleSubset.Click
        Dim iTextsPerRating As Integer
        Try
            ofdOpenFile.FileName = "E:\data\TripAdvisor\parts 1-2\UK only\scale\eqRat\TripAdvisorParts1and2UK only_sorted_Hotels-1.0-nodupAuth_Scale_F_eqRatings.txt"
        Catch ex As Exception
        End Try
        Do
            ofdOpenFile.Title = "Select input file"
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            Dim sInputFile As String = ofdOpenFile.FileName
            Dim sRatingCountsString As String = s_CountScaleRatings(sInputFile)
            Try
                ' CInt throws if the prompt is cancelled or given non-numeric text, and the Catch
                ' then ends the loop. An answer of 0 just shows the counts and offers another
                ' file.
                iTextsPerRating = CInt(InputBox("How many texts per rating (0 to skip)? The file currently contains:" & vbCrLf & sRatingCountsString, sInputFile, "0"))
            Catch ex As Exception
                Exit Do
            End Try
            If iTextsPerRating > 0 Then

                ' The default output name carries the per-rating count. A save dialog appears only
                ' when that name already exists.
                Dim sOutputFile As String = s_ChopFileNameExtension(sInputFile) & "_cut" & iTextsPerRating & ".txt"
                If System.IO.File.Exists(sOutputFile) Then
                    sfdSaveFile.FileName = sOutputFile
                    sfdSaveFile.Title = "Enter output file name"
                    If sfdSaveFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
                    sOutputFile = sfdSaveFile.FileName
                End If

                Text = CStr(iTextsPerRating) & " " & sInputFile : Cursor = Cursors.WaitCursor : Application.DoEvents()
                Dim iLinesSaved As Integer = 0
                Dim sRatings As String = ""
                MakeEqualSampleRandomSubset(sInputFile, sOutputFile, iTextsPerRating, iLinesSaved, sRatings)
                Text = Application.ProductName
                Me.Cursor = Cursors.Default
                If MsgBox("Finished! " & iTextsPerRating & " lines per rating, a total of " & iLinesSaved & " saved to " & vbCrLf & sOutputFile & vbCrLf & sRatings & vbCrLf & "Process another file?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Do
            Else
                If MsgBox("Process another file? Last was" & vbCrLf & sInputFile & vbCrLf & sRatingCountsString, MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Do
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Builds a readable summary of the rating counts. Index 0 is shown as -4, and indexes 1 to 8
    ''' as -3 to 4. Index 9, rating 5, is counted but not shown. For example, it gives "-4:0; -3: 2;
    ''' ...; 4: 7".
    ''' </summary>
    Public Function s_CountScaleRatings(ByRef sInputFile As String) As String
        Dim iRatingCount() As Integer
        CountScaleRatings(sInputFile, iRatingCount)
        Dim sRatingCounts As String = "-4:" & iRatingCount(0)
        For i As Integer = -3 To +4
            sRatingCounts &= "; " & i & ": " & iRatingCount(i + 4)
        Next
        Return sRatingCounts.Replace("  ", " ")
    End Function

    ''' <summary>
    ''' Tallies the leading rating of every line that has a tab after a non-empty field, shifted by
    ''' 4 so ratings from -4 to 5 land on indexes 0 to 9. A rating outside that range has no slot in
    ''' the array.
    ''' </summary>
    Public Sub CountScaleRatings(ByRef sInputFile As String, ByRef iRatingCount() As Integer)
        ReDim iRatingCount(9)
        Dim sLine As String
        Dim srIn As New StreamReader(sInputFile)
        sLine = srIn.ReadLine
        While Not sLine Is Nothing
            Dim iTabPos As Integer = sLine.IndexOf(vbTab)
            If iTabPos > 0 Then
                iRatingCount(Val(sLine.Substring(0, iTabPos)) + 4) += 1
            End If
            sLine = srIn.ReadLine
        End While
        srIn.Close()
    End Sub

    Private Sub mnuExportARFFAsScale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportARFFAsScale.Click
        ' This handler and the next keep the ARFF export format checks mutually exclusive.
        ' Checking one clears the others, while unchecking leaves none selected.
        mnuExportARFFAsScale.Checked = Not mnuExportARFFAsScale.Checked
        If mnuExportARFFAsScale.Checked = True Then
            mnuExportArffAsBinary.Checked = False
            mnuExportARFFAsTrinary.Checked = False
            mnuExportARFFAsScaleTripAdvisor.Checked = False
        End If
    End Sub

    Private Sub mnuExportARFFAsScaleTripAdvisor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportARFFAsScaleTripAdvisor.Click
        mnuExportARFFAsScaleTripAdvisor.Checked = Not mnuExportARFFAsScaleTripAdvisor.Checked
        If mnuExportARFFAsScaleTripAdvisor.Checked = True Then
            mnuExportArffAsBinary.Checked = False
            mnuExportARFFAsTrinary.Checked = False
            mnuExportARFFAsScale.Checked = False
        End If
    End Sub

    Private Sub mnuReplaceEvalFilesWithOtherFile_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles mnuReplaceEvalFilesWithOtherFile.Click
        Try
            fbdFolderBrowser.SelectedPath = "E:\data\TripAdvisor\parts 1-2\UK only\scale\eqRat"
        Catch ex As Exception
        End Try
        Do
            fbdFolderBrowser.Description = "Select folder with eval arff files to be replaced"
            If fbdFolderBrowser.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            ' The dialog is set to arff just for this pick and is put back to txt on both the
            ' cancel path and the success path, so later dialogs see their usual filter.
            ofdOpenFile.DefaultExt = "arff"
            ofdOpenFile.Filter = "arff (*.arff)|*.arff"
            ofdOpenFile.Title = "Select Arff file to replace eval files in " & s_GetFileNameOfFile(fbdFolderBrowser.SelectedPath.Trim({"\"c}))
            ofdOpenFile.Title = "Select file to replace eval files in " & fbdFolderBrowser.SelectedPath & " with"
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then
                ofdOpenFile.DefaultExt = "txt"
                ofdOpenFile.Filter = "Text (*.txt)|*.txt"
                Exit Do
            End If
            ofdOpenFile.DefaultExt = "txt"
            ofdOpenFile.Filter = "Text (*.txt)|*.txt"

            Me.Cursor = Cursors.WaitCursor
            sbpIteration.Text = s_GetFileNameOfFile(fbdFolderBrowser.SelectedPath)
            sbpFile.Text = ofdOpenFile.FileName
            Me.Text = "Replacing eval Arff files in " & fbdFolderBrowser.SelectedPath & " with " & s_GetFileNameOfFile(ofdOpenFile.FileName)
            Application.DoEvents()
            ' Writes an about.txt note into the chosen folder, recording the replacement source,
            ' before the replacement runs.
            Dim swOut As New StreamWriter(fbdFolderBrowser.SelectedPath & "\about.txt")
            swOut.WriteLine("Replaced Eval files in folder " & vbCrLf & fbdFolderBrowser.SelectedPath & vbCrLf & "with feature data from" & vbCrLf & ofdOpenFile.FileName)
            swOut.Close()
            Call ReplaceEvalFilesWithOtherFile(ofdOpenFile.FileName, fbdFolderBrowser.SelectedPath, Me)
            Me.Cursor = Cursors.Default
            Text = Application.ProductName
            If MsgBox("Finished converting eval Arff files in" & vbCrLf & fbdFolderBrowser.SelectedPath & vbCrLf & " with " & vbCrLf & ofdOpenFile.FileName & vbCrLf & "Process another?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Do
        Loop
    End Sub

    Private Sub mnuCalculateCorrelationOfFeatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCalculateCorrelationOfFeatures.Click
        ofdOpenFile.DefaultExt = "arff"
        ofdOpenFile.Filter = "arff (*.arff)|*.arff"

        ofdOpenFile.Title = "Select Arff file to calculate correlation for, or cancel to finish"
        Dim sOutputFile As String
        Do
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            Dim sInputFile As String = ofdOpenFile.FileName

            sfdSaveFile.Title = "Filename for results of " & sInputFile
            sfdSaveFile.FileName = s_ChopFileNameExtension(sInputFile) & "Cor.txt"
            ' The save dialog is shown only when the default Cor.txt name already exists.
            ' Otherwise that name is used without asking.
            If System.IO.File.Exists(sfdSaveFile.FileName) Then
                If sfdSaveFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            End If
            sOutputFile = sfdSaveFile.FileName

            Me.Cursor = Cursors.WaitCursor
            Dim sPreviousText As String = Me.Text
            Me.Text = "Working..."
            Call CorrelationBetweenFeaturesAndClass(sInputFile, sOutputFile)
            Me.Cursor = Cursors.Default
            Me.Text = sPreviousText
            Beep()
        Loop
        sfdSaveFile.DefaultExt = "txt"
        sfdSaveFile.Filter = "Text (*.txt)|*.txt"
        ofdOpenFile.DefaultExt = "txt"
        ofdOpenFile.Filter = "Text (*.txt)|*.txt"
        ' sOutputFile holds only the last file processed. If nothing was processed it is Nothing,
        ' File.Exists returns False, and no message appears.
        If System.IO.File.Exists(sOutputFile) Then
            MsgBox("Finished! Results in files like: " & sOutputFile)
        End If
    End Sub

    Private Sub mnuSelectTopNFeaturesCorrelation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelectTopNFeaturesCorrelation.Click
        Dim iFeatures As Integer = 1000
        ofdOpenFile.DefaultExt = "arff"
        ofdOpenFile.Filter = "arff (*.arff)|*.arff"
        sfdSaveFile.DefaultExt = "arff"
        sfdSaveFile.Filter = "arff (*.arff)|*.arff"

        ofdOpenFile.Title = "Arff file to select features from, or cancel to quit"
        sfdSaveFile.Title = "Filename for new ARFF file, or cancel to quit"
        Dim sOutputFile As String
        Do
            If ofdOpenFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            Dim sInputFile As String = ofdOpenFile.FileName
            ' The previous answer becomes the next default. A cancelled prompt gives 0 through
            ' Val.
            iFeatures = Val(InputBox("Features to select?", "", iFeatures))
            sfdSaveFile.FileName = s_ChopFileNameExtension(sInputFile) & "CorN~" & iFeatures & ".arff"
            If System.IO.File.Exists(sfdSaveFile.FileName) Then
                If sfdSaveFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do
            End If
            sOutputFile = sfdSaveFile.FileName

            Me.Cursor = Cursors.WaitCursor
            Dim sPreviousText As String = Me.Text
            Me.Text = "Selecting top features with correlation..."

            Call MakeArffWithTopNFeatures(sInputFile, iFeatures, FEATURE_SELECTION_CORRELATION, sOutputFile, "", "", Me)
            Me.Cursor = Cursors.Default
            Me.Text = sPreviousText
            Beep()
        Loop
        sfdSaveFile.DefaultExt = "txt"
        sfdSaveFile.Filter = "Text (*.txt)|*.txt"
        ofdOpenFile.DefaultExt = "txt"
        ofdOpenFile.Filter = "Text (*.txt)|*.txt"
        ' In VB, comparing Nothing with "" gives True for equality, so no message appears when no
        ' file was processed.
        If sOutputFile <> "" Then
            MsgBox("Finished! Results in files like " & sOutputFile & vbCrLf & "Note that the total features may be larger as tied ranks are kept.")
        End If

    End Sub

End Class
