' Several menu commands of the main form run batch jobs on text files: cutting an equal-sized
' random sample for each rating, copying one file minus the lines found in another, counting the
' values in the first column, and gathering result files from subfolders into one folder. The
' click handlers pick files or folders through the form's dialogs and pass the paths to worker
' methods that do the file work. Several handlers repeat until the user cancels a dialog or
' declines to go on. The line filter and the category counter both keep strings in parallel trie
' arrays, read through i_GetTriePositionForString.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form


    Private Sub mnuTest1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTest1.Click
        ' Shows a message and then ends the whole application with End.
        MsgBox("hello-" & 3 + 3 & "-world")
        End
        ' Each block below tries to allocate a smaller two-dimensional Integer array and reports
        ' success. A failed allocation is caught and ignored, so the next, smaller size is tried.
        ' ReDim without Preserve throws away the previous array each time.
        Dim iData As Integer(,)
        Try
            Me.Text = "iData(271620, 7411)"
            ' Lets the form repaint its new title before the allocation, which may take a long
            ' time.
            System.Windows.Forms.Application.DoEvents()
            ReDim iData(271620, 15811)
            MsgBox("OK 1")
        Catch oException As Exception

        End Try
        Try
            Me.Text = "iData(271620, 6000)"
            System.Windows.Forms.Application.DoEvents()
            ReDim iData(271620, 6000)
            MsgBox("OK 2")
        Catch oException As Exception

        End Try

        Try
            Me.Text = "iData(271620, 4000)"
            System.Windows.Forms.Application.DoEvents()
            ReDim iData(271620, 4000)
            MsgBox("OK 3")
        Catch oException As Exception

        End Try

        Try
            Me.Text = "iData(271620, 2000)"
            System.Windows.Forms.Application.DoEvents()
            ReDim iData(271620, 2000)
            MsgBox("OK 4")
        Catch oException As Exception

        End Try

        Try
            Me.Text = "iData(271620, 1000)"
            System.Windows.Forms.Application.DoEvents()
            ReDim iData(271620, 1000)
            MsgBox("OK 5")
        Catch oException As Exception

        End Try

        Try
            Me.Text = "iData(271620, 1)"
            System.Windows.Forms.Application.DoEvents()
            ReDim iData(271620, 1)
            MsgBox("OK 6")
        Catch oException As Exception

        End Try


    End Sub

    Private Sub mnuCutEqualSampleSubsetAllFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCutEqualSampleSubsetAllFiles.Click
        Dim sFileName, sOutputFileName, sFileNames() As String
        Dim nSampleSize As Integer = 200
        Dim nEntries As Integer
        Dim sRatings As String
        Dim sRatingCounts As String

        Try
            ' Sets a starting folder for the browser. Any failure is ignored, so the dialog opens
            ' at its default location.
            fbdFolderBrowser.SelectedPath = "E:\data\TripAdvisor\parts 1-2\UK only\scale\eqRat"
        Catch oException As Exception

        End Try

        While True

            fbdFolderBrowser.Description = "Select folder with .txt scale files"
            If fbdFolderBrowser.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            sFileNames = System.IO.Directory.GetFiles(fbdFolderBrowser.SelectedPath, "*.txt")
            If UBound(sFileNames) < 0 Then
                MsgBox("No .txt files found in " & fbdFolderBrowser.SelectedPath)
                Exit Sub
            End If

            ' The counts from the first file are shown in the prompt to help choose a sample size
            ' that every rating can supply.
            sRatingCounts = s_CountScaleRatings(sFileNames(0))
            Try
                ' With Option Strict Off, the InputBox string is converted to Integer. Cancelling
                ' returns an empty string and non-numeric input also fails to convert, and both
                ' cases throw and leave the sub.
                nSampleSize = InputBox("How many texts per rating (>0)? The first file currently contains:" & vbNewLine & sRatingCounts, sFileNames(0), nSampleSize)
            Catch exception As Exception
                Exit Sub
            End Try
            If nSampleSize = 0 Then Exit Sub

            For i As Integer = 0 To UBound(sFileNames)
                ' The output file sits beside the input and carries the sample size in its name,
                ' for example a size of 200 gives the suffix _cut200.txt.
                sOutputFileName = s_ChopFileNameExtension(sFileNames(i)) & "_cut" & nSampleSize & ".txt"
                ' An output that already exists is not overwritten silently: the user confirms or
                ' renames it, and cancelling abandons the remaining files.
                If System.IO.File.Exists(sOutputFileName) Then
                    sfdSaveFile.FileName = sOutputFileName
                    sfdSaveFile.Title = "Enter output file name"
                    If sfdSaveFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                        Exit Sub
                    Else
                        sOutputFileName = sfdSaveFile.FileName
                    End If
                End If
                Me.Text = nSampleSize & sFileNames(i)
                Me.Cursor = Cursors.WaitCursor
                System.Windows.Forms.Application.DoEvents()
                ' These are reset before each file, so the final message reports only the values
                ' left after the last file.
                nEntries = 0
                sRatings = ""
                MakeEqualSampleRandomSubset(sFileNames(i), sOutputFileName, nSampleSize, nEntries, sRatings)
                Me.Text = System.Windows.Forms.Application.ProductName
                Me.Cursor = Cursors.Default
            Next i

            ' Answering Yes goes back to the folder dialog. nSampleSize keeps its last value and
            ' becomes the default in the next prompt.
            If MsgBox("Finished! " & nSampleSize & " lines per rating, a total of " & nEntries & " saved from last file to " & vbNewLine & sOutputFileName & vbNewLine & sRatings & vbNewLine & "Process another folder?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                Exit While
            End If
        End While

    End Sub


    Private Sub mnuCopyFile2ExceptLinesInFile1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopyFile2ExceptLinesInFile1.Click
        Dim sFileName1ToIgnore, sFileName2ToCopy, sFilteredFileName As String
        While True

            ofdOpenFile.Title = "Select File 1 to be ignored, or canel to quit."
            If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
            sFileName1ToIgnore = ofdOpenFile.FileName
            ' Cleared so the second dialog does not preselect File 1.
            ofdOpenFile.FileName = ""
            ofdOpenFile.Title = "Select File 2 to be copied, ignoring lines in File 1: " & s_GetFileNameOfFile(sFileName1ToIgnore)
            If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
            sFileName2ToCopy = ofdOpenFile.FileName
            ' The output is written beside File 2 with _filtered.txt in place of its extension,
            ' and the loop then asks for another pair.
            sFilteredFileName = s_ChopFileNameExtension(sFileName2ToCopy) & "_filtered.txt"
            Me.Text = "Working..."
            Me.Cursor = Cursors.WaitCursor
            MakeCopyOfFile2IgnoringFile1(sFileName1ToIgnore, sFileName2ToCopy, sFilteredFileName)
            Me.Text = System.Windows.Forms.Application.ProductName
            Me.Cursor = Cursors.Arrow

        End While
    End Sub
    Public Sub MakeCopyOfFile2IgnoringFile1(ByRef sFileName1ToIgnore As String, ByRef sFileName2ToCopy As String, ByRef sFilteredFileName As String)
        Dim sTermsInTrie() As String
        Dim nCountInTrie() As Integer
        Dim nFirstCharIndex() As Integer
        Dim nLastPosUsedInTrie As Integer
        Dim nMaxCharCode As Integer
        ' The trie arrays start unallocated and are passed with File 1 to ReadFileIntoTrie. The
        ' same arrays then serve every lookup below.
        ReadFileIntoTrie(sFileName1ToIgnore, sTermsInTrie, nCountInTrie, nFirstCharIndex, nLastPosUsedInTrie, nMaxCharCode)

        'open file 2 and the output file, then read line by line filtering out file 1 lines
        Dim sr As New System.IO.StreamReader(sFileName2ToCopy)
        Dim swFiltered As System.IO.StreamWriter = Nothing
        Dim sLine As String
        Dim nFilteredLinesCount As Integer
        ' The reader is opened before this Try, so if the writer cannot be created, the Finally
        ' block still closes the reader.
        Try
            swFiltered = New System.IO.StreamWriter(sFilteredFileName)
            sLine = sr.ReadLine
            Do Until sLine Is Nothing
                ' Empty lines in File 2 are never written, even when File 1 has none.
                If sLine <> "" Then
                    ' False is passed as the last argument here, while the counter passes True. A
                    ' position below 1 means the line is absent from File 1, so only those lines
                    ' are copied.
                    If i_GetTriePositionForString(sLine, sTermsInTrie, nCountInTrie, nFirstCharIndex, nLastPosUsedInTrie, False) < 1 Then
                        swFiltered.WriteLine(sLine)
                        nFilteredLinesCount += 1
                    End If
                End If
                sLine = sr.ReadLine
            Loop
        Finally
            ' Closed however the copy ends, so neither file is left open.
            sr.Close()
            If Not swFiltered Is Nothing Then swFiltered.Close()
        End Try
        MsgBox(nFilteredLinesCount & " lines from " & sFileName2ToCopy & " but not " & sFileName1ToIgnore & " saved to " & sFilteredFileName)
    End Sub

    Private Sub mnuCountNumbersInEachCategory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCountNumbersInEachCategory.Click
        Dim sCategoryCountResults, sOutputText As String
        ' Results from every file chosen are added to one text, which is shown when the user
        ' answers No or Cancel.
        While True
            ofdOpenFile.Title = "Select File with classifications in first column"
            If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
            sCategoryCountResults = s_CountNumbersInEachCategory(ofdOpenFile.FileName)
            sOutputText = sOutputText & sCategoryCountResults
            If MsgBox("Categories found in " & ofdOpenFile.FileName & vbNewLine & sCategoryCountResults & vbNewLine & "Another file?", MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then Exit While
        End While
        ' This line is reached only after at least one file was counted, because cancelling the
        ' first dialog leaves the sub.
        MsgBox(sOutputText.Trim)
    End Sub

    Public Function s_CountNumbersInEachCategory(ByRef sFilename As String) As String
        Dim nLastPosUsedInTrie As Integer
        Dim sResults As String = ""
        Dim i As Integer
        Dim nLines As Integer = i_CountLinesInFile(sFilename)
        Dim iTabPos As Integer
        ' Each line adds at most one category, so arrays sized from the line count cannot
        ' overflow.
        Dim sCategoriesInTrie(nLines) As String
        Dim nCountInTrie(nLines) As Integer
        Dim nFirstCharIndex(nLines) As Integer
        Dim nCategoryFrequency(nLines) As Integer
        Dim sLine As String
        Dim sr As New System.IO.StreamReader(sFilename)
        sLine = sr.ReadLine
        Do Until sLine Is Nothing
            iTabPos = sLine.IndexOf(vbTab)
            ' Lines with no tab, or with a tab as the first character, have no first-column value
            ' and are skipped.
            If iTabPos > 0 Then
                ' With True, the lookup gives the category's trie position, and that position
                ' indexes the parallel frequency array.
                nCategoryFrequency(i_GetTriePositionForString(sLine.Substring(0, iTabPos), sCategoriesInTrie, nCountInTrie, nFirstCharIndex, nLastPosUsedInTrie, True)) += 1
            End If
            sLine = sr.ReadLine
        Loop
        sr.Close()

        ' Lists the positions from 1 up to the last one used, in trie-position order. For a file
        ' whose first column holds 1 twice and -2 once, the result has the lines "1: 2" and "-2:
        ' 1".
        For i = 1 To nLastPosUsedInTrie
            sResults = sResults & sCategoriesInTrie(i) & ": " & nCategoryFrequency(i) & vbNewLine
        Next i
        Return sResults
    End Function

    Private Sub mnuCountNumbersInEachCategoryAllFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCountNumbersInEachCategoryAllFiles.Click
        Dim sAggResults As String
        fbdFolderBrowser.Description = "Select folder of files with classifications in first column"
        If fbdFolderBrowser.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

        Dim sFileNames() As String = System.IO.Directory.GetFiles(fbdFolderBrowser.SelectedPath, "*.txt")
        If UBound(sFileNames) < 0 Then MsgBox("No txt files found in " & fbdFolderBrowser.SelectedPath) : Exit Sub

        For i As Integer = 0 To UBound(sFileNames)
            Dim sName As String = s_GetFileNameOfFile(sFileNames(i))

            ' Each file gives a line with its name without the extension, then a line with its
            ' counts joined by "; ", for example "1: 2; -2: 1; ".
            sAggResults = sAggResults & s_ChopFileNameExtension(sName) & vbNewLine & s_CountNumbersInEachCategory(sFileNames(i)).Replace(vbNewLine, "; ") & vbNewLine
        Next

        ' The caption shows the path of the first file, which is the chosen folder.
        MsgBox(sAggResults.Trim, MsgBoxStyle.OkOnly, s_GetPathOfFile(sFileNames(0)))

    End Sub

    Private Sub mnuRenameAndCopyResultsFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRenameAndCopyResultsFiles.Click
        If System.IO.Directory.Exists("E:\data\TripAdvisor\parts 1-2\UK only\scale\eqRat\1k2 200") Then fbdFolderBrowser.SelectedPath = "E:\data\TripAdvisor\parts 1-2\UK only\scale\eqRat\1k2 200"
        fbdFolderBrowser.Description = "Select a folder containing subfolders, each with a different results and summary file"
        If fbdFolderBrowser.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        RenameAndCopyResultsFilesToResultsFolderAllSubfolders(fbdFolderBrowser.SelectedPath)
        Me.Cursor = Cursors.Default
        Me.Text = System.Windows.Forms.Application.ProductName
        MsgBox("Finished RenameAndCopyResults for " & fbdFolderBrowser.SelectedPath)
    End Sub
    Public Sub RenameAndCopyResultsFilesToResultsFolderAllSubfolders(ByRef sMainFolder As String)

        Dim sResultsFolder As String
        ' Stays -1 when no existing subfolder matches, so no subfolder is skipped.
        Dim iResultsFolder As Integer = -1
        Dim sSubFolders() As String = System.IO.Directory.GetDirectories(sMainFolder)
        For i As Integer = 0 To UBound(sSubFolders)
            ' The first subfolder whose name contains "Results" (case-sensitive) becomes the
            ' destination and is left out of the copying.
            If s_GetFileNameOfFile(sSubFolders(i)).IndexOf("Results") >= 0 Then sResultsFolder = sSubFolders(i) : iResultsFolder = i : Exit For
        Next
        ' sResultsFolder is still Nothing when no match was found, and VB treats Nothing as equal
        ' to "". The new folder was created after the subfolder list was read, so it is not
        ' processed as a data folder.
        If sResultsFolder = "" Then sResultsFolder = sMainFolder & "\Results" : System.IO.Directory.CreateDirectory(sResultsFolder)
        For i As Integer = 0 To UBound(sSubFolders)
            If i <> iResultsFolder Then RenameAndCopyResultsFilesToResultsFolder(sSubFolders(i), sResultsFolder)
        Next

    End Sub

    Private Sub RenameAndCopyResultsFilesToResultsFolder(ByRef sDataFolder As String, ByRef sResultsFolder As String)
        ' The file list is read before any renaming, so renamed files are not visited again in
        ' this loop.
        Dim sFiles() As String = System.IO.Directory.GetFiles(sDataFolder, "*.txt")
        For i As Integer = 0 To UBound(sFiles)
            Dim sOriginalName As String = s_GetFileNameOfFile(sFiles(i))
            If ((sOriginalName.IndexOf("all_results.txt") >= 0) OrElse (sOriginalName.IndexOf("results_summary.txt") >= 0) OrElse (sOriginalName.IndexOf("about.txt") >= 0)) Then

                ' The subfolder name and a space are put in front of the file name, so a folder
                ' "run1" turns all_results.txt into "run1 all_results.txt". This keeps files from
                ' different subfolders distinct in the shared results folder.
                Dim sNewName As String = sDataFolder & "\" & s_GetFileNameOfFile(sDataFolder) & " " & sOriginalName
                System.IO.File.Move(sFiles(i), sNewName)
                System.Windows.Forms.Application.DoEvents()
                Dim sCopyName As String = sResultsFolder & "\" & s_GetFileNameOfFile(sNewName)
                ' File.Copy is called without overwrite, so a file with the same name already in
                ' the results folder raises an exception.
                System.IO.File.Copy(sNewName, sCopyName)
                System.Windows.Forms.Application.DoEvents()

            End If
        Next

    End Sub

End Class
