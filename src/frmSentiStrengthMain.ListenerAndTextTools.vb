' Menu handlers on the main form build subsumption cross-validation files, summarise validation
' results, serve sentiment scores over TCP, count words and characters, test Porter stemming,
' split a data file into one text file per line, and process SentiStrength Java variations
' results. Most handlers follow one pattern: pick a file with the shared ofdOpenFile dialog, show
' the wait cursor and a "Working..." title, call a worker method, then restore the title and
' cursor and beep. The dialog's Title, Filter and DefaultExt keep whatever the last handler set,
' so each handler sets its own Title before showing it. The subsumption handler is the one that
' changes Filter and DefaultExt, and it puts them back to text files at its end. The TCP listener
' keeps looping until an exception stops it, and it releases its socket in its Finally block.
Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

    Private Sub mnuMakeCrossValidationForSubsumed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMakeCrossValidationForSubsumed.Click
        Dim bRunSVMlight As Boolean = False
        Dim bSVMlightOutputFiles As Boolean = False
        Dim dTimed As Date
        Dim dToday As Date

        Dim fAlpha As Double
        Dim iFeatureSelectionMethod As Integer
        Dim iMaxFeatures, iNumberOfFilesPerAlpha As Integer
        Dim iMinFeatures As Integer
        Dim iStep As Integer

        Dim sArffFileOut As String
        Dim sArffFileIn As String
        Dim sOutputFiles As String
        Dim sResultsFileAll As String
        Dim sBatchCommandsFile As String

        Dim sOldTitle As String
        Dim sFileName As String

        ' iFeatureSelectionMethod is tested straight after this call, so the call must set it
        ' before anything else happens; choosing no method ends the handler before any file dialog
        ' is shown.
        ChooseFeatureSelectionMethod(iFeatureSelectionMethod, sFileName)

        If iFeatureSelectionMethod = FEATURE_SELECTION_NONE Then Exit Sub

        ofdOpenFile.DefaultExt = "arff"
        ofdOpenFile.Filter = "arff (*.arff)|*.arff"
        ofdOpenFile.Title = "Select Arff file"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            sArffFileIn = ofdOpenFile.FileName 'so that batch file knowns output
            ' Both the results file and the output folder are named from the chosen arff path
            ' after s_ChopFileNameExtension, so they sit beside the input file.
            sResultsFileAll = s_ChopFileNameExtension(sArffFileIn) & "_sub results.txt"

            sOutputFiles = s_ChopFileNameExtension(sArffFileIn) & " subsumption"
            ' CreateDirectory does nothing if the folder already exists, so a rerun writes into
            ' the same folder and replaces files that have the same names.
            IO.Directory.CreateDirectory(sOutputFiles)
            sArffFileOut = sOutputFiles & "\" & "_ 10fold"
            sBatchCommandsFile = sArffFileOut & ".bat"

            ' Val gives 0 for text it cannot read as a number and for a cancelled box, so either
            ' one requests all three alphas (0.005, 0.01 and 0.02).
            fAlpha = Val(InputBox("Value of alpha for subsumption (e.g., 0.02,0.01,0.005)? - enter 0 for all 3", , "0.02"))

            iMinFeatures = Val(InputBox("Minimum features to be selected", , "100"))
            iMaxFeatures = Val(InputBox("MAX features to be selected", , "1000"))
            ' When the minimum equals the maximum only one feature count is made, so the step
            ' prompt is skipped and step 1 is used.
            If iMinFeatures = iMaxFeatures Then
                iStep = 1
            Else
                iStep = Val(InputBox("Step between features?", , "100"))
            End If
            iNumberOfFilesPerAlpha = Val(InputBox("How many sets of files should be created?", , "30"))
            ' Any answer other than Yes keeps ARFF output.
            If MsgBox("SVMlight rather than ARFF output files?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then bSVMlightOutputFiles = True
            sbpTask.Text = "Subsumed X valid"
            sbpFile.Text = sArffFileIn.Substring(sArffFileIn.LastIndexOf("\") + 1)
            If bSVMlightOutputFiles Then
                ' Only Yes sets bRunSVMlight; No and Cancel both still create the files and the
                ' batch file, but nothing is run.
                If MsgBox("Run SVM light on all the files created now? First copy the two SVMLight multiclass programs to the location of this program" & vbCrLf & System.Windows.Forms.Application.StartupPath & vbCrLf & DataMining.sgSVMLightLearnCommand & vbCrLf & DataMining.sgSVMLightClassifyCommand, MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then bRunSVMlight = True
            Else
                ' The same flag is reused here to mean "run the batch file now", so in the ARFF
                ' branch it starts Weka rather than SVMlight.
                If MsgBox("Run WekaMachineLearning all the files created now? WekaMachineLearning must be in the following location " & vbCrLf & System.Windows.Forms.Application.StartupPath & DataMining.sgWekaMachineLearningCommand, MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then bRunSVMlight = True
            End If

            Me.Cursor = Cursors.WaitCursor

            sOldTitle = Me.Text
            Me.Text = "Working..."
            dTimed = Now
            ' The worker closes the batch file before returning, so by the time it is started
            ' below it holds every command.
            MakeCrossValidationForSubsumedMultipleFiles(sBatchCommandsFile, sArffFileIn, sArffFileOut, bSVMlightOutputFiles, iMinFeatures, iMaxFeatures, iNumberOfFilesPerAlpha, iStep, fAlpha, iFeatureSelectionMethod)

            If bRunSVMlight Then
                If bSVMlightOutputFiles Then
                    Me.Text = "Wating - please do not close until batch file finished ...  " & sBatchCommandsFile
                    Application.DoEvents()
                    ' DoEvents lets the new title paint before WaitForExit blocks the form, and
                    ' the results are summarised from the output folder only after the batch ends,
                    ' so they cover every run it made.
                    Process.Start(sBatchCommandsFile).WaitForExit() 'wait until it has finished to carry on
                    SummariseCrossValidationPairsResultsSVMLight(sOutputFiles, sResultsFileAll) '060513
                Else
                    ' The ARFF/Weka batch runs on its own; the handler does not wait for it and
                    ' makes no results summary.
                    Process.Start(sBatchCommandsFile) 'start it - don't wait as this lets windows with help fix problems
                End If

                'get and save results automatically
            End If
            Me.Cursor = Cursors.Default
            Me.Text = sOldTitle
            Beep()
            dToday = Now
            MsgBox("Finished! Batch file " & sBatchCommandsFile & ". File names created " & sArffFileOut & "..." & vbCrLf & _
            s_TimeTakenBreakdown(dTimed, dToday))
        End If
        ' Reached whether or not a file was chosen, so later handlers open text files by default
        ' again.
        ofdOpenFile.DefaultExt = "txt"
        ofdOpenFile.Filter = "Text (*.txt)|*.txt"

    End Sub

    ''' <summary>
    ''' The worker writes one batch file and makes one call to MakeCrossValidationForSubsumed for
    ''' every pair of feature count and file set, or three calls when fAlpha is 0. Each call gets
    ''' the same StreamWriter so it can add its commands, and the fixed argument 10 is passed each
    ''' time. Output names are the base name, the feature count, the alpha to three decimals and the
    ''' set number; for example, base "_ 10fold", 200 features, alpha 0.02 and set 3 give "_
    ''' 10fold200 0.020 3_".
    ''' </summary>
    Sub MakeCrossValidationForSubsumedMultipleFiles(ByRef sBatchCommandsFile As String, ByRef sArffFileIn As String, ByRef sArffFileBaseOut As String, _
                                                    ByVal bSVMlightOutput As Boolean, _
                                                    ByVal iMinFeatures As Integer, ByVal iMaxFeatures As Integer, ByVal iNumberOfFiles As Integer, ByVal iStep As Integer, _
                                                    ByVal fAlpha As Double, ByVal iFeatureSelectionMethod As Integer)

        ' An existing batch file of this name is overwritten, so a rerun holds only its own commands.
        Dim sbfBatch As New IO.StreamWriter(sBatchCommandsFile)

        Dim iFile As Integer
        Dim iNow As Integer

        Dim iMin As Integer = iMinFeatures

        ' For example 100 to 1000 step 100 gives 10 feature counts; with 30 sets that is 300
        ' calls, or 900 when alpha is 0 and all three alphas are made. A step of 0 makes the
        ' minimum feature count only.
        If iStep = 0 Then iMaxFeatures = iMin : iStep = 1
        ' Counts go from the minimum upward by the step and stop at or below the maximum; for
        ' example, 100 to 950 step 100 ends at 900. If the minimum is above the maximum the loop
        ' does not run at all, and the batch gets only the closing lines.
        For iNow = iMin To iMaxFeatures Step iStep
            For iFile = 1 To iNumberOfFiles
                ' The title shows progress and DoEvents repaints it, because the loop runs on the
                ' form's own thread.
                Me.Text = iNow & "/" & iMaxFeatures & " features, " & iFile & "/" & iNumberOfFiles & " files"
                Application.DoEvents()
                If fAlpha <> 0 Then
                    MakeCrossValidationForSubsumed(sArffFileIn, fAlpha, iFeatureSelectionMethod, iNow, 10, bSVMlightOutput, sArffFileBaseOut & iNow & " " & Format(fAlpha, "0.000") & " " & iFile & "_", sbfBatch, Me)
                Else
                    ' The three alphas are made in ascending order, and their labels use the same
                    ' three-decimal form that Format gives on the single-alpha path, so file names
                    ' match whichever way they were made.
                    Call MakeCrossValidationForSubsumed(sArffFileIn, 0.005, iFeatureSelectionMethod, iNow, 10, bSVMlightOutput, sArffFileBaseOut & iNow & " 0.005 " & iFile & "_", sbfBatch, Me)
                    Call MakeCrossValidationForSubsumed(sArffFileIn, 0.01, iFeatureSelectionMethod, iNow, 10, bSVMlightOutput, sArffFileBaseOut & iNow & " 0.010 " & iFile & "_", sbfBatch, Me)
                    Call MakeCrossValidationForSubsumed(sArffFileIn, 0.02, iFeatureSelectionMethod, iNow, 10, bSVMlightOutput, sArffFileBaseOut & iNow & " 0.020 " & iFile & "_", sbfBatch, Me)
                End If
            Next iFile
        Next iNow
        ' The Pause keeps the console window open; in the SVMlight path the handler is waiting on
        ' this process, so summarising starts only after the user presses a key.
        sbfBatch.WriteLine("REM Press return to close this box and allow SentiStrength to process the results.")
        sbfBatch.WriteLine("Pause")
        sbfBatch.Close()

    End Sub

    ''' <summary>
    ''' The user picks the summary results file, and all of the work is done by
    ''' SummariseCrossValidationPairsResults.
    ''' </summary>
    Private Sub mnuSummariseCrossValidationPairsResults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSummariseCrossValidationPairsResults.Click
        Dim sResultsFileAll As String

        ofdOpenFile.Title = "Select the file containing the validation SUMMARY results"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            sResultsFileAll = ofdOpenFile.FileName

            SummariseCrossValidationPairsResults(sResultsFileAll)

            ofdOpenFile.FileName = sResultsFileAll
            Me.Cursor = Cursors.Default
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the summary handler, but the chosen file goes to
    ''' SummariseCrossValidationPairsFullResults to build tables from the full results.
    ''' </summary>
    Private Sub mnuSummariseCrossValidationPairsResultsTables_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSummariseCrossValidationPairsResultsTables.Click
        Dim sResultsFileAll As String

        ofdOpenFile.Title = "Select the file containing the validation FULL results"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            sResultsFileAll = ofdOpenFile.FileName

            SummariseCrossValidationPairsFullResults(sResultsFileAll)

            ofdOpenFile.FileName = sResultsFileAll
            Me.Cursor = Cursors.Default
            Beep()
        End If
        Exit Sub

    End Sub

    Private Sub mnuAnalyseResultsAllFilesInFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAnalyseResultsAllFilesInFolder.Click
        Dim sOldTitle As String
        ofdOpenFile.Title = "Select any one text file with confusion matrix from Weka in directory to be processed"
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            sOldTitle = Me.Text
            Me.Text = "Working..."
            Application.DoEvents()
            ' The folder is the chosen file's path up to its last backslash or slash.
            AnalyseResultsAllFilesInFolder(s_GetPathOfFile(ofdOpenFile.FileName))
            Me.Cursor = Cursors.Default
            Me.Text = sOldTitle
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Each .txt file directly in the folder is processed, and its statistics are written beside it
    ''' with " stats.txt" added to the name after s_ChopFileNameExtension. The file list is read
    ''' once before the loop, so stats files written during this run are not processed in the same
    ''' run.
    ''' </summary>
    Private Sub AnalyseResultsAllFilesInFolder(ByVal sFolder As String)
        Dim sFileList() As String = IO.Directory.GetFiles(sFolder, "*.txt")

        Dim sResultsFileIn As String
        Dim sResultsFileStats As String
        For Each sResultsFileIn In sFileList
            sResultsFileStats = s_ChopFileNameExtension(sResultsFileIn) & " stats.txt"
            CalculateAccuracyCorrMPEAcc1FromCorrectTabPredictionFile(sResultsFileIn, sResultsFileStats, True)
        Next sResultsFileIn
    End Sub

    ''' <summary>
    ''' The suggested IP address is the first one in this machine's DNS host entry, and the user can
    ''' change it; Val turns an unreadable port into 0.
    ''' </summary>
    Private Sub mnuListenForInternetRequests_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListenForInternetRequests.Click
        Dim ipHostInfo As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName())
        Dim ipAddress As System.Net.IPAddress = ipHostInfo.AddressList(0)

        Dim sIP As String
        Dim iPort As Integer

        sIP = InputBox("Confirm local IP address", , ipAddress.ToString())
        iPort = Val(InputBox("Port to monitor", , "234"))
        TCPListenForTextAndSendSentiment(sIP, iPort)

    End Sub

    ''' <summary>
    ''' Serves one request per connection: the client sends text, optionally wrapped in
    ''' &lt;input&gt; tags, and gets back an &lt;output&gt; block holding the positive score and the
    ''' negative score with its sign flipped. For example, an internal iNegative of -3 is sent as
    ''' &lt;negative&gt;3&lt;/negative&gt;. An empty request is treated as a ping and answered with
    ''' positive 1 and negative 1. The loop runs until an exception ends it.
    ''' </summary>
    Private Sub TCPListenForTextAndSendSentiment(ByRef sIP As String, ByVal iPort As Integer)

        ' A VB array declared with bound 1024 has 1025 elements, and each Read asks for up to
        ' bytes.Length bytes.
        Dim bytes(1024) As [Byte]

        Dim sTaggedText As String
        Dim iJobsDone As Integer

        Dim sEmotionRationale As String
        Dim sTranslation As String
        Dim sGender As String
        Dim sLanguage As String

        Dim iPositive As Integer
        Dim iNegative As Integer

        Dim sChunkReceived As String

        'Initialise stuff required to see assess sentiment (in case it takes a long time to load - client may time out)
        InitialiseSlangLookupTable(False)
        ' The lookup tables are loaded before the port opens, so no client waits while they load.
        InitialiseDictionary(bgOpenFilesInUTF8, False)

        Dim server As System.Net.Sockets.TcpListener = Nothing
        Dim client As System.Net.Sockets.TcpClient = Nothing
        Try
            ' IPAddress.Parse throws a FormatException on a bad address; that exception is not
            ' caught by the SocketException handler below, so it leaves this method after the
            ' Finally block runs.
            Dim ipAddress As System.Net.IPAddress = System.Net.IPAddress.Parse(sIP)

            server = New System.Net.Sockets.TcpListener(ipAddress, iPort)

            ' Enter the listening loop. 
            server.Start()

            ' AcceptTcpClient blocks, so the title and DoEvents refresh only between connections,
            ' and the form does not respond while it waits.
            While True
                Me.Text = "Waiting for a text on port " & iPort & ", IP address: " & ipAddress.ToString & " Jobs done: " & iJobsDone
                Application.DoEvents()

                ' Perform a blocking call to accept requests. 
                ' You could also user server.AcceptSocket() here. 

                client = server.AcceptTcpClient()
                ' Reset for each connection so that text from one client never carries over into
                ' the next.
                sChunkReceived = Nothing
                Dim sbDataToReceive As New System.Text.StringBuilder(1000)

                ' Get a stream object for reading and writing 
                Dim stream As System.Net.Sockets.NetworkStream = client.GetStream()
                Dim iBytesRead As Integer
                ' Loop to receive all the data sent by the client. 
                iBytesRead = stream.Read(bytes, 0, bytes.Length)
                ' The first Read waits for data, but later reads happen only while bytes are
                ' already buffered. A request therefore ends as soon as nothing more is waiting,
                ' not when the client closes its side.
                Do While (iBytesRead <> 0)
                    ' ASCII decoding turns any byte above 127 into '?', so non-ASCII text reaches
                    ' the scorer altered.
                    sChunkReceived = System.Text.Encoding.ASCII.GetString(bytes, 0, iBytesRead)
                    sbDataToReceive.Append(sChunkReceived)

                    If stream.CanRead AndAlso stream.DataAvailable Then
                        'read more data
                        iBytesRead = stream.Read(bytes, 0, bytes.Length)
                    Else

                        iBytesRead = 0
                    End If
                Loop
                Dim sDataToReceive As String
                sDataToReceive = sbDataToReceive.ToString

                'no data received - ping to check still alice
                If sDataToReceive = "" Then
                    iPositive = 1
                    iNegative = -1
                Else 'process text
                    ' The tags are removed wherever they appear, so text sent without tags is
                    ' scored as it is.
                    If (sDataToReceive.IndexOf("<input>") >= 0) Then sDataToReceive = sDataToReceive.Replace("<input>", "")
                    If (sDataToReceive.IndexOf("</input>") >= 0) Then sDataToReceive = sDataToReceive.Replace("</input>", "")

                    sTaggedText = s_ParseAndTagComment(sDataToReceive)
                    'this is to simplify the text into basic terms repeating letters are >2 to =2, u>you, l>like, r>are and n>and etc.
                    'still marks emoticons and exclamation series etc 
                    'has some custom words too, e.g. luv, hv, mins
                    TranslateComment(sTaggedText, sLanguage, sGender) 'sGender not used at moment

                    Dim intEmo() As Integer = Nothing
                    Dim dOverallPos As Double = 0
                    Dim dOverallNeg As Double = 0
                    'all results are stored in the tagging class for access at the end
                    DetectEmotionInText2(sTaggedText, iPositive, iNegative, sEmotionRationale, sTranslation, intEmo, dOverallPos, dOverallNeg)

                    ' Only scored texts are counted; pings leave the count unchanged.
                    iJobsDone += 1

                End If
                ' Send back a response.
                Dim msg() As Byte = System.Text.Encoding.ASCII.GetBytes("<output>" & vbCrLf & vbTab _
                    & "<positive>" & iPositive & "</positive>" & vbCrLf & vbTab & _
                    "<negative>" & -iNegative & "</negative>" _
                    & vbCrLf & "</output>")
                ' The reply carries no length, and closing the connection right after writing is
                ' what marks its end for the client.
                stream.Write(msg, 0, msg.Length)
                client.Close()
            End While

        Catch ex As System.Net.Sockets.SocketException
            ' For example, a port already in use ends up here; the message is shown, the Finally
            ' block releases the socket, and the method returns.
            MsgBox("SocketException: " & ex.Message)
        Finally
            ' Whatever ends the loop, the port and the current client are let go.
            If Not client Is Nothing Then client.Close()
            If Not server Is Nothing Then server.Stop()
        End Try
    End Sub

    Private Sub mnuPreLoadData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPreloadData.Click
        Me.mnuPreloadData.Checked = Not Me.mnuPreloadData.Checked
    End Sub

    ''' <summary>
    ''' The 3 is a 1-based column number and matches the dialog title; CountWordsAndCharsInText
    ''' converts it to an index.
    ''' </summary>
    Private Sub mnuCountWordsAndChars_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCountWordsAndChars.Click
        ofdOpenFile.Title = "Select sentiment raw data file (3 cols, text in col 3)"
        If ofdOpenFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            CountWordsAndCharsInText(ofdOpenFile.FileName, 3, s_ChopFileNameExtension(ofdOpenFile.FileName) & "_stats.txt")
        End If
    End Sub

    ''' <summary>
    ''' Copies every data line that has the text column and adds its word count and character count;
    ''' the header gets two new column names. Each pass that replaces double spaces changes a run of
    ''' n spaces into ceil(n/2), so the three passes reduce runs of up to 8 spaces to one (8→4→2→1).
    ''' Words are the pieces left after splitting on single spaces. An empty text column still
    ''' counts as 1 word with 0 characters.
    ''' </summary>
    Public Sub CountWordsAndCharsInText(ByRef sInputFile As String, ByVal iTextCol As Integer, ByRef sOutputFile As String)
        Dim sLine As String
        Dim astrAll() As String
        Dim srRaw As New IO.StreamReader(sInputFile)
        Dim sbfStats As New IO.StreamWriter(sOutputFile)

        ' Changes the 1-based column number to the 0-based index used by the Split array.
        iTextCol -= 1
        sLine = srRaw.ReadLine 'HEADER
        sbfStats.WriteLine(sLine & vbTab & "Words" & vbTab & "Chars")
        sLine = srRaw.ReadLine 'First line of data
        While Not sLine Is Nothing
            ' Blank lines, and lines without the text column, are dropped, not copied to the output.
            astrAll = sLine.Split(vbTab)
            If sLine <> "" AndAlso UBound(astrAll) >= iTextCol Then

                'deal with any internal double spaces
                If astrAll(iTextCol).IndexOf("  ") >= 0 Then astrAll(iTextCol) = astrAll(iTextCol).Replace("  ", " ")
                If astrAll(iTextCol).IndexOf("  ") >= 0 Then astrAll(iTextCol) = astrAll(iTextCol).Replace("  ", " ")
                If astrAll(iTextCol).IndexOf("  ") >= 0 Then astrAll(iTextCol) = astrAll(iTextCol).Replace("  ", " ")
                astrAll(iTextCol) = astrAll(iTextCol).Trim(" ")


                Dim strWords() = astrAll(iTextCol).Split(" ")

                ' The original line is written unchanged; only the two counts come from the
                ' cleaned text.
                sbfStats.WriteLine(sLine & vbTab & (UBound(strWords) + 1) & vbTab & astrAll(iTextCol).Length)

            End If

            sLine = srRaw.ReadLine
        End While
        sbfStats.Close()
        srRaw.Close()

    End Sub
    ''' <summary>
    ''' Full stops become spaces and double spaces are collapsed twice before the text is split on
    ''' spaces; each piece is then stemmed and joined with a trailing space. sStemResult starts as
    ''' Nothing, which &amp;= treats as an empty string.
    ''' </summary>
    Private Sub mnuPorterStemmingTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPorterStemmingTest.Click
        Dim sTestString As String
        Dim astrPorterResult() As String
        Dim sStemResult As String
        Dim i As Integer

        sTestString = InputBox("Enter a sentence to tranform by porter stemming", , "The quick brown fox jumped over the lazy dog. A little muggy within the ground this morning, which might raise a few eyebrows among our swingers. Spin the main weapon on Friday, but Ian Bell played it well 13 runs needed for his ton. Quick poll on England's final score today?")
        If sTestString.IndexOf(".") > 0 Then sTestString = sTestString.Replace(".", " ")
        If sTestString.IndexOf("  ") > 0 Then sTestString = sTestString.Replace("  ", " ")
        If sTestString.IndexOf("  ") > 0 Then sTestString = sTestString.Replace("  ", " ")
        astrPorterResult = sTestString.Split(" ")
        For i = 0 To UBound(astrPorterResult)
            sStemResult &= s_PorterAlgorithm(astrPorterResult(i)) & " "
        Next i
        MsgBox(sTestString & vbCrLf & "Porter stemmed to:" & vbCrLf & sStemResult)
    End Sub

    Private Sub mnuPorterStemmingFileTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPorterStemmingFileTest.Click
        ofdOpenFile.Title = "Select text file with one word per line"
        Dim strOldTitle As String

        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            strOldTitle = Me.Text
            Me.Text = "Working..."
            Application.DoEvents()

            PorterStemmingFileTest(ofdOpenFile.FileName, ofdOpenFile.FileName & "_porter.txt")

            Me.Cursor = Cursors.Default
            Me.Text = strOldTitle
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Writes one stem for each non-blank input line, so blank lines make the output shorter than
    ''' the input. The output path is the full input name with "_porter.txt" added, so words.txt
    ''' gives words.txt_porter.txt.
    ''' </summary>
    Private Sub PorterStemmingFileTest(ByRef sFileListOfWords As String, ByRef sPorterOutput As String)
        Dim srCols As New IO.StreamReader(sFileListOfWords)
        Dim sbfCols As New IO.StreamWriter(sPorterOutput)

        Dim sLine As String
        sLine = srCols.ReadLine 'First line of data
        While Not sLine Is Nothing
            If sLine <> "" Then
                sbfCols.WriteLine(s_PorterAlgorithm(sLine))
            End If
            sLine = srCols.ReadLine
        End While
        srCols.Close()
        sbfCols.Close()
    End Sub

    Private Sub mnuMakeOneTextFilePerLine_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMakeOneTextFilePerLine.Click
        'need post20080319 file - with "text"

        ofdOpenFile.Title = "Select SentiStrength data file with text in third column and header"
        Dim strOldTitle As String

        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            strOldTitle = Me.Text
            Me.Text = "Working..."
            Application.DoEvents()

            MakeOneTextFilePerLine(ofdOpenFile.FileName)

            Me.Cursor = Cursors.Default
            Me.Text = strOldTitle
            Beep()
        End If
    End Sub

    Private Sub MakeOneTextFilePerLine(ByVal sInputFile As String)
        Dim sLine As String
        Dim astrAll() As String
        Dim srRaw As New IO.StreamReader(sInputFile)

        sLine = srRaw.ReadLine 'HEADER
        sLine = srRaw.ReadLine 'First line of data
        Dim iLineNum As Integer
        While Not sLine Is Nothing
            ' Blank lines, and lines without a third column, get no file.
            astrAll = sLine.Split(vbTab)
            If sLine <> "" AndAlso UBound(astrAll) >= 2 Then
                'make new filename
                iLineNum += 1
                Dim sw As New IO.StreamWriter(s_ChopFileNameExtension(sInputFile) & "_" & iLineNum & ".txt")
                sw.Write(astrAll(2))
                sw.Close()
                Application.DoEvents()
            End If
            sLine = srRaw.ReadLine
        End While
        srRaw.Close()
    End Sub

    Private Sub mnuProcessSentiStrengthJavaVariationsResultsFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProcessSentiStrengthJavaVariationsResultsFile.Click
        ofdOpenFile.Title = "Select SentiStrength Java Variations Results File"
        ' VB compares from left to right, so this reads as (ShowDialog = OK) = False, which is
        ' true whenever the dialog was not confirmed.
        If ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK = False OrElse ofdOpenFile.FileName = "" Then
            Exit Sub
        End If
        Dim strOldTitle As String

        Me.Cursor = Cursors.WaitCursor

        strOldTitle = Me.Text
        Me.Text = "Working..."

        Application.DoEvents()
        ' The averages are written beside the chosen file, with its extension chopped and
        ' "_averages.txt" added.
        ProcessSentiStrengthJavaVariationsResultsFile(ofdOpenFile.FileName, s_ChopFileNameExtension(ofdOpenFile.FileName) & "_averages.txt")

        Me.Cursor = Cursors.Default

        Me.Text = strOldTitle

        Beep()

    End Sub

End Class
