Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

#Region "Classifying texts in files"
    Private Sub mnuTagAllCommentsInFileAndTranslateAndEmotions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTagAllCommentsInFileAndTranslateAndEmotions.Click
        ofdOpenFile.Title = "Select file of texts, one per line (the first line is ignored)"
        If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim sInputFile As String = ofdOpenFile.FileName
        Dim iTexts As Integer
        Me.Cursor = Cursors.WaitCursor
        ' No save dialog is shown: the output path comes from the input name with _out.txt, and
        ' StreamWriter replaces any file of that name. iTexts starts at 0, so the count covers
        ' only this file.
        ClassifyAllTextsInFile(sInputFile, s_ChopFileNameExtension(sInputFile) & "_out.txt", iTexts)
        Me.Cursor = Cursors.Default
        MsgBox("Finished! " & iTexts & " texts classified and saved to " & vbCrLf & s_ChopFileNameExtension(sInputFile) & "_out.txt")
    End Sub

    Private Sub mnuTagAllCommentsInFileAndTranslateAndEmotionsALL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTagAllCommentsInFileAndTranslateAndEmotionsALL.Click
        ofdOpenFile.Title = "Select any one .txt file in the folder to be processed"
        If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim iFiles, iTexts As Integer
        Me.Cursor = Cursors.WaitCursor
        ' Passing -1 for both columns makes ClassifyAllTextsInFolder classify whole lines. Only
        ' the folder of the chosen file is used, not the file itself.
        ClassifyAllTextsInFolder(IO.Path.GetDirectoryName(ofdOpenFile.FileName), -1, -1, iFiles, iTexts)
        Me.Cursor = Cursors.Default
        MsgBox("Finished! " & iTexts & " texts in " & iFiles & " files classified and saved to _out.txt files")
    End Sub

    Private Sub mnuClassifyColumnInFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuClassifyColumnInFile.Click
        ofdOpenFile.Title = "Select tab-delimited file with a header line"
        If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim sInputFile As String = ofdOpenFile.FileName
        Dim iTextCol, iKeepCol, iTexts As Integer
        If Not b_AskTextAndKeptColumns(sInputFile, iTextCol, iKeepCol) Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        ' The user's 1-based answers become 0-based indexes here.
        ClassifyColumnInFile(sInputFile, iTextCol - 1, iKeepCol - 1, s_ChopFileNameExtension(sInputFile) & "_out.txt", iTexts)
        Me.Cursor = Cursors.Default
        MsgBox("Finished! " & iTexts & " texts classified and saved to " & vbCrLf & s_ChopFileNameExtension(sInputFile) & "_out.txt")
    End Sub

    Private Sub mnuClassifyColumnInAllFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuClassifyColumnInAllFiles.Click
        ofdOpenFile.Title = "Select any one tab-delimited .txt file in the folder to be processed"
        If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim iTextCol, iKeepCol, iFiles, iTexts As Integer
        If Not b_AskTextAndKeptColumns(ofdOpenFile.FileName, iTextCol, iKeepCol) Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        ' These are the same 1-based-to-0-based conversions as for a single file, applied to every
        ' .txt file in the folder.
        ClassifyAllTextsInFolder(IO.Path.GetDirectoryName(ofdOpenFile.FileName), iTextCol - 1, iKeepCol - 1, iFiles, iTexts)
        Me.Cursor = Cursors.Default
        MsgBox("Finished! " & iTexts & " texts in " & iFiles & " files classified and saved to _out.txt files")
    End Sub

    Private Function b_AskTextAndKeptColumns(ByVal sFile As String, ByRef iTextCol As Integer, ByRef iKeepCol As Integer) As Boolean
        ' The header names are joined onto one line for the prompts by replacing line breaks with
        ' two spaces.
        Dim sColumnNames As String = s_ListColumnHeaders(sFile, 0).Replace(vbCrLf, "  ")
        ' Val gives 0 for non-numeric text or a cancelled box. That fails the check, so the caller
        ' stops before any file is touched.
        iTextCol = CInt(Val(InputBox("Column n to classify? " & sColumnNames, , "1")))
        If iTextCol < 1 Then Return False
        iKeepCol = CInt(Val(InputBox("Column m to keep beside it? " & sColumnNames, , "2")))
        ' A kept column is always required here, so callers going through this function never get
        ' the whole-line output that an iKeepCol of -1 would give.
        Return iKeepCol >= 1
    End Function

    Private Sub mnuTagAllCommentsInFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTagAllCommentsInFile.Click
        ' This calls the private one-argument overload below, which prompts for the file. It then
        ' hands over to the public four-argument version that does the work.
        TagAllCommentsInFile(False)
    End Sub

    Private Sub mnuTagAllCommentsInFileAndTranslate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTagAllCommentsInFileAndTranslate.Click
        TagAllCommentsInFile(True)
    End Sub

    Private Sub TagAllCommentsInFile(ByVal bTranslate As Boolean)
        ofdOpenFile.Title = "Select file of texts, one per line (the first line is ignored)"
        If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        ' For example, tagging only gives a name ending _tagged.txt, and tagging with translation
        ' gives _translated.txt.
        Dim sOutputFile As String = s_ChopFileNameExtension(ofdOpenFile.FileName) & If(bTranslate, "_translated.txt", "_tagged.txt")
        Dim iTexts As Integer
        TagAllCommentsInFile(ofdOpenFile.FileName, sOutputFile, bTranslate, iTexts)
        MsgBox("Finished! " & iTexts & " texts tagged and saved to " & vbCrLf & sOutputFile)
    End Sub

    Private Sub mnuGetTranslatedTextFromTaggedText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGetTranslatedTextFromTaggedText.Click
        ' Static keeps the last text entered as the next default for the rest of the session.
        Static sTagged As String = "<w>idk</w> <w>luv</w> <w>u</w><p>!</p>"
        sTagged = InputBox("Enter a tagged text", "Get translated text", sTagged)
        If sTagged = "" Then Exit Sub
        ' s_StandardEnglishFromTaggedText takes its argument ByRef and replaces it with the
        ' translated tags. Passing a copy keeps the static sTagged as the user typed it.
        Dim sTranslated As String = sTagged
        MsgBox(s_StandardEnglishFromTaggedText(sTranslated), , "Translated text")
    End Sub

    Private Sub mnuGetStandardEnglishEquivalentFromTaggedText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGetStandardEnglishEquivalentFromTaggedText.Click
        ofdOpenFile.Title = "Select file of tagged texts, one per line"
        If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim sOutputFile As String = s_ChopFileNameExtension(ofdOpenFile.FileName) & "_standard.txt"
        Dim iTexts As Integer
        GetStandardEnglishFromTaggedTextFile(ofdOpenFile.FileName, sOutputFile, iTexts)
        MsgBox("Finished! " & iTexts & " texts saved to " & vbCrLf & sOutputFile)
    End Sub

    Private Sub mnuEmotionWordFreq_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEmotionWordFreq.Click
        ' This is a fixed name in the data folder, replaced on each use.
        Dim sOutputFile As String = sgSentiStrengthFolder & "EmotionWordFrequencies.txt"
        MsgBox(s_SaveEmotionWordFrequencies(sOutputFile) & vbCrLf & "Uses of each term saved to " & sOutputFile, , "Uses of sentiment strengths")
    End Sub

    Private Sub mnuSaveUsedWordsListInSentimentTable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveUsedWordsListInSentimentTable.Click
        sfdSaveFile.Title = "Save lookup table of used words as"
        sfdSaveFile.FileName = sgSentiStrengthFolder & "EmotionLookupTableUsedWords.txt"
        If sfdSaveFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        ' The True flag is passed to SaveEmotionLookupTable as it stands.
        SaveEmotionLookupTable(sfdSaveFile.FileName, True)
        MsgBox("Lookup table of used words saved to " & vbCrLf & sfdSaveFile.FileName)
    End Sub

    Private Sub mnuDetectSentimentInMozdehData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDetectSentimentInMozdehData.Click
        ofdOpenFile.Title = "Select tab-delimited file of tweets with a header line"
        If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim sInputFile As String = ofdOpenFile.FileName
        Dim iTexts As Integer
        Dim iTextCol As Integer = CInt(Val(InputBox("Tweet text column? " & s_ListColumnHeaders(sInputFile, 0).Replace(vbCrLf, "  "), , "1")))
        If iTextCol < 1 Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        ' An iKeepCol of -1 makes each whole input line be written with the two strengths
        ' appended.
        ClassifyColumnInFile(sInputFile, iTextCol - 1, -1, s_ChopFileNameExtension(sInputFile) & "_out.txt", iTexts)
        Me.Cursor = Cursors.Default
        MsgBox("Finished! " & iTexts & " tweets classified and saved to " & vbCrLf & s_ChopFileNameExtension(sInputFile) & "_out.txt")
    End Sub

    Private Sub mnuCalculateAverageEmotionForPairsOfFriends_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCalculateAverageEmotionForPairsOfFriends.Click
        ofdOpenFile.Title = "Select file of from<tab>to<tab>comment lines with a header line"
        If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim sOutputFile As String = s_ChopFileNameExtension(ofdOpenFile.FileName) & "_pairs.txt"
        Dim iGroups As Integer
        Me.Cursor = Cursors.WaitCursor
        ' Columns 0 and 1 together form the key "from TAB to", so A to B and B to A count as two
        ' different pairs. Column 2 holds the comment.
        AverageSentimentForEachGroup(ofdOpenFile.FileName, 0, 1, 2, sOutputFile, iGroups)
        Me.Cursor = Cursors.Default
        MsgBox("Finished! Mean sentiment of " & iGroups & " pairs saved to " & vbCrLf & sOutputFile)
    End Sub

    Private Sub mnuAverageSentimentInTweetsFromSameTweeter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAverageSentimentInTweetsFromSameTweeter.Click
        ofdOpenFile.Title = "Select tab-delimited file of tweets with a header line"
        If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim sInputFile As String = ofdOpenFile.FileName
        Dim sColumnNames As String = s_ListColumnHeaders(sInputFile, 0).Replace(vbCrLf, "  ")
        Dim iTweeterCol As Integer = CInt(Val(InputBox("Tweeter column? " & sColumnNames, , "1")))
        If iTweeterCol < 1 Then Exit Sub
        Dim iTextCol As Integer = CInt(Val(InputBox("Tweet text column? " & sColumnNames, , "2")))
        If iTextCol < 1 Then Exit Sub
        Dim iGroups As Integer
        Me.Cursor = Cursors.WaitCursor
        ' A second group column of -1 groups the tweets by the tweeter column alone.
        AverageSentimentForEachGroup(sInputFile, iTweeterCol - 1, -1, iTextCol - 1, s_ChopFileNameExtension(sInputFile) & "_tweeters.txt", iGroups)
        Me.Cursor = Cursors.Default
        MsgBox("Finished! Mean sentiment of " & iGroups & " tweeters saved to " & vbCrLf & s_ChopFileNameExtension(sInputFile) & "_tweeters.txt")
    End Sub

    ''' <summary>
    ''' Each line after the first is one text (blank lines skipped): text TAB what the Reporting
    ''' Options ask for.
    ''' </summary>
    Public Sub ClassifyAllTextsInFile(ByVal sInputFile As String, ByVal sOutputFile As String, ByRef iTexts As Integer)
        Dim iFileTexts As Integer
        Dim srIn As New System.IO.StreamReader(sInputFile)
        Dim swOut As New System.IO.StreamWriter(sOutputFile)
        ' The input's own header is read and discarded; a new header row replaces it.
        Dim sLine As String = srIn.ReadLine 'header
        swOut.WriteLine("Text" & vbTab & s_ReportColumnNames())
        sLine = srIn.ReadLine
        Do While Not sLine Is Nothing
            If sLine.Trim <> "" Then
                ' The line is copied as it stands, followed by the report columns. Blank lines are
                ' neither written nor counted.
                swOut.WriteLine(sLine & vbTab & s_ClassifyTextAndReport(sLine))
                iFileTexts += 1
            End If
            sLine = srIn.ReadLine
        Loop
        srIn.Close()
        swOut.Close()
        ' iTexts is added to rather than set, so a folder run sums the counts over its files.
        ' FileRunDone gets only this file's count.
        iTexts += iFileTexts
        FileRunDone(sInputFile, sOutputFile, iFileTexts)
    End Sub

    ''' <summary>
    ''' Each .txt file of sFolder except the _out.txt results: whole lines with iTextCol -1,
    ''' otherwise the columns (0-based) as ClassifyColumnInFile.
    ''' </summary>
    Public Sub ClassifyAllTextsInFolder(ByVal sFolder As String, ByVal iTextCol As Integer, ByVal iKeepCol As Integer, ByRef iFiles As Integer, ByRef iTexts As Integer)
        ' The list is taken once, so _out.txt files written during the loop are not picked up. The
        ' ordinal sort gives the same processing order on every run.
        Dim sFiles() As String = System.IO.Directory.GetFiles(sFolder, "*.txt")
        Array.Sort(sFiles, StringComparer.Ordinal)
        For Each sFile As String In sFiles
            ' Skipping earlier results keeps them from being classified again as inputs. The test
            ' is case-sensitive.
            If Not sFile.EndsWith("_out.txt") Then
                ' A negative iTextCol selects whole-line classification, and iKeepCol is then not
                ' used.
                If iTextCol < 0 Then
                    ClassifyAllTextsInFile(sFile, s_ChopFileNameExtension(sFile) & "_out.txt", iTexts)
                Else
                    ClassifyColumnInFile(sFile, iTextCol, iKeepCol, s_ChopFileNameExtension(sFile) & "_out.txt", iTexts)
                End If
                iFiles += 1
                ' DoEvents between files lets the form repaint during a long folder run.
                Application.DoEvents()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tab-delimited with a header. Columns are 0-based; writes column iTextCol, column iKeepCol and
    ''' the two strengths of iTextCol, or with iKeepCol -1 the whole line and the strengths. Lines
    ''' without the columns are skipped.
    ''' </summary>
    Public Sub ClassifyColumnInFile(ByVal sInputFile As String, ByVal iTextCol As Integer, ByVal iKeepCol As Integer, ByVal sOutputFile As String, ByRef iTexts As Integer)
        Dim iFileTexts, iPos, iNeg As Integer
        Dim sData() As String
        Dim srIn As New System.IO.StreamReader(sInputFile)
        Dim swOut As New System.IO.StreamWriter(sOutputFile)
        Dim sLine As String = srIn.ReadLine
        Dim sScores As String
        ' bHeader is true only for the first line and is cleared after it whatever happened. So
        ' the first line gets the strength titles instead of scores and is not counted.
        Dim bHeader As Boolean = True
        Do While Not sLine Is Nothing
            sData = sLine.Split(CChar(vbTab))
            ' Every column used must exist; for example, iTextCol 2 with iKeepCol 0 needs at least
            ' three fields (UBound 2). With iKeepCol -1 only the text column matters. Blank and
            ' short lines are skipped without output.
            If UBound(sData) >= Math.Max(iTextCol, iKeepCol) And sLine.Trim <> "" Then
                If bHeader Then
                    sScores = "Positive" & vbTab & "Negative"
                Else
                    ' This call is made for its ByRef strengths; the report string it returns is
                    ' not used.
                    s_ClassifyTextAndReport(sData(iTextCol), iPos, iNeg)
                    sScores = iPos & vbTab & iNeg
                    iFileTexts += 1
                End If
                If iKeepCol < 0 Then
                    swOut.WriteLine(sLine & vbTab & sScores)
                Else
                    swOut.WriteLine(sData(iTextCol) & vbTab & sData(iKeepCol) & vbTab & sScores)
                End If
            End If
            bHeader = False
            sLine = srIn.ReadLine
        Loop
        srIn.Close()
        swOut.Close()
        iTexts += iFileTexts
        FileRunDone(sInputFile, sOutputFile, iFileTexts)
    End Sub
    ''' <summary>
    ''' Each line after the first: text TAB tagged text, and with bTranslate the translated tags TAB
    ''' the standard English.
    ''' </summary>
    Public Sub TagAllCommentsInFile(ByVal sInputFile As String, ByVal sOutputFile As String, ByVal bTranslate As Boolean, ByRef iTexts As Integer)
        Dim sTagged As String
        Dim srIn As New System.IO.StreamReader(sInputFile)
        Dim swOut As New System.IO.StreamWriter(sOutputFile)
        Dim sLine As String = srIn.ReadLine 'header
        ' The header gains a third column only when translating, so it matches the rows below.
        swOut.WriteLine("Text" & vbTab & "Tagged text" & If(bTranslate, vbTab & "Translation", ""))
        sLine = srIn.ReadLine
        Do While Not sLine Is Nothing
            If sLine.Trim <> "" Then
                sTagged = s_ParseAndTagComment(sLine)
                If bTranslate Then
                    Dim sTranslation As String = s_StandardEnglishFromTaggedText(sTagged)
                    swOut.WriteLine(sLine & vbTab & sTagged & vbTab & sTranslation)
                Else
                    swOut.WriteLine(sLine & vbTab & sTagged)
                End If
                ' iTexts is added to, not reset. No FileRunDone call is made, so the word-use menu
                ' items and the log are left as they were.
                iTexts += 1
            End If
            sLine = srIn.ReadLine
        Loop
        srIn.Close()
        swOut.Close()
    End Sub

    ''' <summary>
    ''' Translates the tags (sTaggedText returns them translated) and gives the translation the
    ''' Reporting Options show: the words, punctuation and emoticons separated by spaces.
    ''' </summary>
    Public Function s_StandardEnglishFromTaggedText(ByRef sTaggedText As String) As String
        Dim iPos, iNeg As Integer
        Dim sRationale As String = ""
        Dim sTranslation As String = ""
        ' TranslateComment rewrites sTaggedText ByRef, and that rewritten text is what the caller
        ' gets back. The two Nothing arguments are passed as they stand.
        TranslateComment(sTaggedText, Nothing, Nothing)
        ' Classification runs here only to fill sTranslation; the strengths and the rationale are
        ' discarded.
        DetectEmotionInText2(sTaggedText, iPos, iNeg, sRationale, sTranslation)
        ' Trim removes the spaces left at either end by joining the tokens with spaces.
        Return sTranslation.Trim
    End Function

    ''' <summary>
    ''' One tagged text a line in, its standard English a line out.
    ''' </summary>
    Public Sub GetStandardEnglishFromTaggedTextFile(ByVal sInputFile As String, ByVal sOutputFile As String, ByRef iTexts As Integer)
        Dim srIn As New System.IO.StreamReader(sInputFile)
        Dim swOut As New System.IO.StreamWriter(sOutputFile)
        ' No header is skipped, and blank lines also produce an output line, so line k of the
        ' output matches line k of the input.
        Dim sLine As String = srIn.ReadLine
        Do While Not sLine Is Nothing
            swOut.WriteLine(s_StandardEnglishFromTaggedText(sLine))
            iTexts += 1
            sLine = srIn.ReadLine
        Loop
        srIn.Close()
        swOut.Close()
    End Sub

    ''' <summary>
    ''' Saves term TAB strength TAB uses for each lookup table term used since the table was loaded;
    ''' returns the uses of each strength, one a line.
    ''' </summary>
    Public Function s_SaveEmotionWordFrequencies(ByVal sOutputFile As String) As String
        ' Index = strength + 5; for example, strength -3 is stored at index 2.
        Dim iStrengthUses(10) As Integer 'strengths -5 to 5 at 0 to 10
        Dim iStrength As Integer
        Dim sReport As String = ""
        Dim swOut As New System.IO.StreamWriter(sOutputFile)
        swOut.WriteLine("Term" & vbTab & "Strength" & vbTab & "Uses")
        ' The word arrays are read from index 1 to igEmotionWordCount; index 0 is never read.
        For i As Integer = 1 To igEmotionWordCount
            If igEmotionWordFreq(i) > 0 Then
                ' Undoes the load offset as SaveEmotionLookupTable does
                iStrength = i_TableWeight(igEmotionWordStrengthTake1(i))
                swOut.WriteLine(sgEmotionWord(i) & vbTab & iStrength & vbTab & igEmotionWordFreq(i))
                ' This relies on every table strength lying between -5 and 5. For example, a term
                ' of strength -3 used 4 times adds 4 to iStrengthUses(2).
                iStrengthUses(iStrength + 5) += igEmotionWordFreq(i)
            End If
        Next
        swOut.Close()
        For iStrength = -5 To 5
            ' Strength 0 is left out of the summary, even though uses of such terms are counted in
            ' the array.
            If iStrength <> 0 Then sReport &= "Strength " & iStrength & ": " & iStrengthUses(iStrength + 5) & " uses" & vbCrLf
        Next
        Return sReport
    End Function

    ''' <summary>
    ''' Tab-delimited with a header; columns 0-based, iGroupCol2 -1 for a one-column group. Each
    ''' text of column iTextCol is classified; one line a group (in order of first appearance) with
    ''' its number of texts and mean positive and negative strength.
    ''' </summary>
    Public Sub AverageSentimentForEachGroup(ByVal sInputFile As String, ByVal iGroupCol As Integer, ByVal iGroupCol2 As Integer, ByVal iTextCol As Integer, ByVal sOutputFile As String, ByRef iGroups As Integer)
        ' iMaxCol is the highest index a data line must reach. A group column of -1 never raises
        ' it.
        Dim iMaxCol As Integer = Math.Max(Math.Max(iGroupCol, iGroupCol2), iTextCol)
        Dim htGroupIndex As New Hashtable
        ' The arrays start with 101 slots. Groups use indexes 1 to iGroups, and index 0 stays
        ' unused.
        Dim sGroup(100) As String
        Dim iTexts(100), iPosTotal(100), iNegTotal(100) As Integer
        Dim sKey As String
        Dim i, iPos, iNeg, iAllTexts As Integer
        Dim srIn As New System.IO.StreamReader(sInputFile)
        ' Padding the header up to iMaxCol means the titles read for the output exist even when
        ' the header line is short. The added entries are Nothing and concatenate as empty text.
        Dim sHeader() As String = srIn.ReadLine.Split(CChar(vbTab))
        ReDim Preserve sHeader(Math.Max(UBound(sHeader), iMaxCol))
        Dim sLine As String = srIn.ReadLine
        Dim sData() As String
        iGroups = 0
        Do While Not sLine Is Nothing
            sData = sLine.Split(CChar(vbTab))
            ' Lines without every needed column are skipped and not counted in iAllTexts.
            If UBound(sData) >= iMaxCol Then
                sKey = sData(iGroupCol) & If(iGroupCol2 >= 0, vbTab & sData(iGroupCol2), "")
                If Not htGroupIndex.ContainsKey(sKey) Then
                    iGroups += 1
                    ' When full, the arrays grow to twice the new count; for example, the 101st
                    ' group resizes them to 202 entries, so resizing stays rare.
                    If iGroups > UBound(sGroup) Then
                        ReDim Preserve sGroup(iGroups * 2) : ReDim Preserve iTexts(iGroups * 2)
                        ReDim Preserve iPosTotal(iGroups * 2) : ReDim Preserve iNegTotal(iGroups * 2)
                    End If
                    sGroup(iGroups) = sKey
                    ' The Hashtable maps each key to its group number. The stored Object is
                    ' converted back to Integer when it is read below.
                    htGroupIndex(sKey) = iGroups
                End If
                i = htGroupIndex(sKey)
                s_ClassifyTextAndReport(sData(iTextCol), iPos, iNeg)
                iTexts(i) += 1 : iPosTotal(i) += iPos : iNegTotal(i) += iNeg
                iAllTexts += 1
            End If
            sLine = srIn.ReadLine
        Loop
        srIn.Close()
        Dim swOut As New System.IO.StreamWriter(sOutputFile)
        swOut.WriteLine(sHeader(iGroupCol) & If(iGroupCol2 >= 0, vbTab & sHeader(iGroupCol2), "") & vbTab & "Texts" & vbTab & "Mean positive" & vbTab & "Mean negative")
        For i = 1 To iGroups
            ' Every group has at least one text, because a group is only created when a text is
            ' counted, so the division never meets zero. Example: two texts with positive
            ' strengths 3 and 2 give 2.500. Groups come out in order of first appearance.
            swOut.WriteLine(sGroup(i) & vbTab & iTexts(i) & vbTab & Format(iPosTotal(i) / iTexts(i), "0.000") & vbTab & Format(iNegTotal(i) / iTexts(i), "0.000"))
        Next
        swOut.Close()
        FileRunDone(sInputFile, sOutputFile, iAllTexts)
    End Sub

    ''' <summary>
    ''' After a classifying file run: the word use items work, and with Log all results on the run is
    ''' added to log.txt in the data folder.
    ''' </summary>
    Private Sub FileRunDone(ByVal sInputFile As String, ByVal sOutputFile As String, ByVal iTexts As Integer)
        ' Word use counts only exist after a classifying run, so the two menu items are enabled
        ' here.
        mnuEmotionWordFreq.Enabled = True
        mnuSaveUsedWordsListInSentimentTable.Enabled = True
        If Not bgLogResults Then Exit Sub
        ' True opens log.txt for appending, so each run adds one line and earlier lines are kept.
        Dim swLog As New System.IO.StreamWriter(sgSentiStrengthFolder & "log.txt", True)
        ' Each log line holds the time, the input, the output and the count, separated by tabs.
        swLog.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & sInputFile & vbTab & sOutputFile & vbTab & iTexts & " texts")
        swLog.Close()
    End Sub
#End Region

End Class
