Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three tab-delimited menu items differ only in the output type they pass on, which sets
    ''' whether ratings become the -4..+4 scale, -1/0/+1, or -1/+1 with neutral lines dropped.
    ''' </summary>
    Private Sub mnuConvertTabDelimitedToScale_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvertTabDelimitedToScale.Click
        ConvertTabDelimitedToSentiStrength(igSCALE)
    End Sub

    Private Sub mnuConvertTabDelimitedToTrinary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvertTabDelimitedToTrinary.Click
        ConvertTabDelimitedToSentiStrength(igTRINARY)
    End Sub

    Private Sub mnuConvertTabDelimitedToBinary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvertTabDelimitedToBinary.Click
        ConvertTabDelimitedToSentiStrength(igBINARY)
    End Sub

    Private Sub mnuConvertPosNegToScaleAndTrinary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvertPosNegToScaleAndTrinary.Click
        ofdOpenFile.Title = "Select file with header, positive (1 to 5) in column 1, negative in column 2, text in column 3"
        If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim sInputFile As String = ofdOpenFile.FileName
        Dim iLinesSaved As Integer
        Me.Cursor = Cursors.WaitCursor
        ' Both output names come from the input path without its extension, so "reviews.txt" gives
        ' "reviews_Scale.txt" and "reviews_Trinary.txt" in the same folder. iLinesSaved starts at
        ' 0 and is only added to by the worker.
        ConvertPosNegToScaleAndTrinary(sInputFile, s_ChopFileNameExtension(sInputFile) & "_Scale.txt", s_ChopFileNameExtension(sInputFile) & "_Trinary.txt", iLinesSaved)
        Me.Cursor = Cursors.Default
        MsgBox("Finished! " & iLinesSaved & " lines saved to " & vbCrLf & s_ChopFileNameExtension(sInputFile) & "_Scale.txt and _Trinary.txt")
    End Sub

    ''' <summary>
    ''' Skips the header; scale = positive - Abs(negative), trinary = its sign. Lines value TAB text.
    ''' </summary>
    Public Sub ConvertPosNegToScaleAndTrinary(ByVal sInputFile As String, ByVal sScaleFile As String, ByVal sTrinaryFile As String, ByRef iLinesSaved As Integer)
        Dim srIn As New System.IO.StreamReader(sInputFile)
        Dim swScale As New System.IO.StreamWriter(sScaleFile)
        Dim swTrinary As New System.IO.StreamWriter(sTrinaryFile)
        ' The first line is read and thrown away as the header. If the file is empty, the next
        ' ReadLine also returns Nothing and the loop never runs.
        Dim sLine As String = srIn.ReadLine 'header
        sLine = srIn.ReadLine
        Do While Not sLine Is Nothing
            Dim sData() As String = sLine.Split(vbTab)
            ' Lines with fewer than three tab fields are skipped and not counted. Fields after the
            ' third are ignored.
            If UBound(sData) >= 2 Then
                ' Val takes the leading number and gives 0 when there is none. Abs accepts the
                ' negative strength as either 3 or -3. Positive 4 and negative -2 give 2, so
                ' trinary 1; positive 2 and negative 2 give 0, so trinary 0.
                Dim iScale As Integer = CInt(Val(sData(0)) - Math.Abs(Val(sData(1))))
                swScale.WriteLine(iScale & vbTab & sData(2))
                swTrinary.WriteLine(Math.Sign(iScale) & vbTab & sData(2))
                iLinesSaved += 1
            End If
            sLine = srIn.ReadLine
        Loop
        srIn.Close()
        swScale.Close()
        swTrinary.Close()
    End Sub

    Private Sub mnuMakeTrinaryFileFromFolders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMakeTrinaryFileFromFolders.Click
        fbdFolderBrowser.Description = "Select folder whose subfolders (named by class, e.g. -1, 0, 1) each hold .txt files of one class"
        If fbdFolderBrowser.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        ' The output goes beside the chosen folder, not inside it: "C:\data\reviews" gives
        ' "C:\data\reviews_trinary.txt".
        Dim sOutputFile As String = fbdFolderBrowser.SelectedPath & "_trinary.txt"
        Dim iLinesSaved As Integer
        Me.Cursor = Cursors.WaitCursor
        MakeTrinaryFileFromFolders(fbdFolderBrowser.SelectedPath, sOutputFile, iLinesSaved)
        Me.Cursor = Cursors.Default
        MsgBox("Finished! " & iLinesSaved & " texts saved to " & vbCrLf & sOutputFile)
    End Sub

    ''' <summary>
    ''' Each .txt file in a subfolder of sFolder becomes one line: subfolder name TAB text.
    ''' </summary>
    Public Sub MakeTrinaryFileFromFolders(ByVal sFolder As String, ByVal sOutputFile As String, ByRef iLinesSaved As Integer)
        Dim sSubFolders() As String = System.IO.Directory.GetDirectories(sFolder)
        ' The ordinal sort fixes the output order by character code, so the subfolder "-1" comes
        ' before "0" and "1" whatever order the file system returns.
        Array.Sort(sSubFolders, StringComparer.Ordinal)
        Dim swOut As New System.IO.StreamWriter(sOutputFile)
        For Each sSubFolder As String In sSubFolders
            Dim sFiles() As String = System.IO.Directory.GetFiles(sSubFolder, "*.txt")
            Array.Sort(sFiles, StringComparer.Ordinal)
            For Each sFile As String In sFiles
                ' CRLF pairs are replaced before lone LFs, so a Windows line break becomes one
                ' space rather than two. This keeps each text on a single output line.
                swOut.WriteLine(System.IO.Path.GetFileName(sSubFolder) & vbTab & System.IO.File.ReadAllText(sFile).Replace(vbCrLf, " ").Replace(vbLf, " ").Trim)
                iLinesSaved += 1
            Next
            ' Messages are pumped once per subfolder so the form keeps repainting during long
            ' runs.
            Application.DoEvents()
        Next
        swOut.Close()
    End Sub

End Class
