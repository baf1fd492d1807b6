' Jobs of the Test and File menus in frmSentiStrengthMain.5: stemming, averages, counts,
' one file per line, subsumed cross-validation, summaries and the listener.
Public Class ListenerAndTextToolsTests

    Sub New()
        ' Points the folder global at the test data before each test.
        sgSentiStrengthFolder = sDataFolder
    End Sub

    ' Runs one of the form's Private routines.
    Private Shared Sub CallForm(ByVal sName As String, ParamArray oArgs() As Object)
        ' Looks the routine up by name among the form's non-public instance methods and invokes it
        ' on a new form, which is disposed afterwards. Results are read from the files the routine
        ' writes. An exception inside the routine arrives wrapped in a TargetInvocationException.
        Using frm As frmSentiStrengthMain = NewForm()
            GetType(frmSentiStrengthMain).GetMethod(sName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, oArgs)
        End Using
    End Sub

    <Fact>
    Sub PorterStemming_WordsAndFileOneWordALine()
        ' These are the stemmer's results: "ponies" and "happiness" end in "i", "generalizations"
        ' loses several suffixes down to "gener", and "sky" is left as it is.
        Assert.Equal({"run", "caress", "poni", "happi", "gener", "sky"}, {"running", "caresses", "ponies", "happiness", "generalizations", "sky"}.Select(Function(s) s_PorterAlgorithm(s)).ToArray())
        Dim sWord As String = "jumped"
        ' This routine changes its argument in place instead of returning the stem.
        PorterAlgorithm(sWord)
        Assert.Equal("jump", sWord)
        ' The empty middle line does not appear in the output, so two input words give two stems.
        Dim sIn As String = TempFile("loving" & vbLf & vbLf & "eyebrows" & vbLf)
        CallForm("PorterStemmingFileTest", sIn, sIn & "_porter.txt")
        Assert.Equal({"love", "eyebrow"}, File.ReadAllLines(sIn & "_porter.txt"))
    End Sub

    <Fact>
    Sub JavaVariationsResults_GroupsLinesWithEqualTextFieldsAndAveragesNumbers()
        ' Lines group on all their text fields together, here Variation and Note. That gives "A x"
        ' twice, "B x" once and "A y" once; "A y" stays apart from "A x".
        Dim sIn As String = TempFile("Variation" & vbTab & "Pos" & vbTab & "Note" & vbTab & "Neg" & vbLf &
            "A" & vbTab & "0.5" & vbTab & "x" & vbTab & "2" & vbLf &
            "B" & vbTab & "0.7" & vbTab & "x" & vbTab & "1" & vbLf & vbLf &
            "A" & vbTab & "0.6" & vbTab & "x" & vbTab & "3" & vbLf &
            "A" & vbTab & "0.9" & vbTab & "y" & vbTab & "3" & vbLf)
        Using frm As frmSentiStrengthMain = NewForm()
            frm.ProcessSentiStrengthJavaVariationsResultsFile(sIn, sIn & "_averages.txt")
        End Using
        ' Numbers are averaged per group to four decimals, for example Pos (0.5 + 0.6) / 2 =
        ' 0.5500 and Neg (2 + 3) / 2 = 2.5000. A Count column goes first, groups keep the order
        ' they were first met, and the blank line is skipped.
        Assert.Equal({"Count" & vbTab & "Variation" & vbTab & "Pos" & vbTab & "Note" & vbTab & "Neg",
                      "2" & vbTab & "A" & vbTab & "0.5500" & vbTab & "x" & vbTab & "2.5000",
                      "1" & vbTab & "B" & vbTab & "0.7000" & vbTab & "x" & vbTab & "1.0000",
                      "1" & vbTab & "A" & vbTab & "0.9000" & vbTab & "y" & vbTab & "3.0000"}, File.ReadAllLines(sIn & "_averages.txt"))
    End Sub

    <Fact>
    Sub CountWordsAndChars_AddsWordAndCharCountsOfColumn3()
        Dim sIn As String = TempFile("Pos" & vbTab & "Neg" & vbTab & "Text" & vbLf & "2" & vbTab & "-1" & vbTab & " I  love   it " & vbLf & vbLf & "1" & vbTab & "-1" & vbTab & "" & vbLf)
        Using frm As frmSentiStrengthMain = NewForm()
            ' The column number 3 counts from 1, so it names the Text column.
            frm.CountWordsAndCharsInText(sIn, 3, sIn & "_stats.txt")
        End Using
        Dim sOut() As String = File.ReadAllLines(sIn & "_stats.txt")
        Assert.Equal(3, sOut.Length)
        Assert.EndsWith(vbTab & "Words" & vbTab & "Chars", sOut(0))
        Assert.EndsWith(vbTab & "3" & vbTab & "9", sOut(1))
        ' An empty text still reports one word with 0 characters, and the blank input line
        ' produces no output line.
        Assert.EndsWith(vbTab & "1" & vbTab & "0", sOut(2))
    End Sub

    <Fact>
    Sub MakeOneTextFilePerLine_Column3OfEachDataLine()
        Dim sIn As String = TempFile("Pos" & vbTab & "Neg" & vbTab & "Text" & vbLf & "2" & vbTab & "-1" & vbTab & "I love it" & vbLf & vbLf & "1" & vbTab & "-4" & vbTab & "I hate it" & vbLf, "d.txt")
        ' Each data line's third column goes to its own file, named after the input without its
        ' extension plus "_1", "_2" and so on. The header gets no file, and the blank line takes
        ' no number.
        CallForm("MakeOneTextFilePerLine", sIn)
        Dim sBase As String = s_ChopFileNameExtension(sIn)
        Assert.Equal("I love it", File.ReadAllText(sBase & "_1.txt"))
        Assert.Equal("I hate it", File.ReadAllText(sBase & "_2.txt"))
        Assert.False(File.Exists(sBase & "_3.txt"))
    End Sub

    <Fact>
    Sub MakeCrossValidationForSubsumedMultipleFiles_AlphaZeroMakesAllThreeAndEndsBatchWithPause()
        ' Twenty rows with good = i Mod 3, bad = i Mod 2 and class 1 + (i Mod 2), since Mod binds
        ' tighter than +. So the classes alternate 2, 1, 2, and so on.
        Dim sArff As String = "@relation t" & vbLf & "@attribute good numeric" & vbLf & "@attribute bad numeric" & vbLf & "@attribute class numeric" & vbLf & "@data" & vbLf
        For i As Integer = 1 To 20
            sArff &= (i Mod 3) & "," & (i Mod 2) & "," & (1 + i Mod 2) & vbLf
        Next
        Dim sIn As String = TempFile(sArff, "d.arff")
        ' The base name "_ 10fold" sits in the temporary folder and is joined with a backslash.
        Dim sBase As String = Path.GetDirectoryName(sIn) & "\_ 10fold"
        Using frm As frmSentiStrengthMain = NewForm()
            ' Any dialogs the routine shows are closed, and the form is disposed once the batch
            ' file and the ARFF files are written.
            WithDialogsClosed(Sub() frm.MakeCrossValidationForSubsumedMultipleFiles(sBase & ".bat", sIn, sBase, False, 2, 2, 1, 1, 0, FEATURE_SELECTION_CORRELATION))
        End Using
        For Each sAlpha As String In {"0.005", "0.010", "0.020"}
            ' Each alpha gets a training file named from the base, "2", the alpha to three
            ' decimals, "1" and "_train10".
            Assert.True(File.Exists(sBase & "2 " & sAlpha & " 1_train10.arff"), sAlpha)
        Next
        Assert.Equal("Pause", File.ReadAllLines(sBase & ".bat").Last())
    End Sub

    <Fact>
    Sub SummariseCrossValidationPairsResults_FoldsAveragedPerFileThenPerRepetition()
        ' Two result lines for each of two files, with accuracies 80 and 84, then 90 and 92.
        Dim sIn As String = TempFile("SMO" & vbTab & "80%" & vbTab & "x" & vbTab & "r 10fold250 0.050001.arff" & vbLf &
            "SMO" & vbTab & "84%" & vbTab & "x" & vbTab & "r 10fold250 0.050001.arff" & vbLf &
            "SMO" & vbTab & "90%" & vbTab & "x" & vbTab & "r 10fold250 0.050002.arff" & vbLf &
            "SMO" & vbTab & "92%" & vbTab & "x" & vbTab & "r 10fold250 0.050002.arff" & vbLf)
        SummariseCrossValidationPairsResults(sIn)
        Dim sSum() As String = File.ReadAllLines(sIn & ".sum.txt")
        ' The per-file summary averages the folds: (80 + 84) / 2 = 82 and (90 + 92) / 2 = 91.
        Assert.Equal({"82.0000", "91.0000"}, sSum.Select(Function(s) s.Split(vbTab)(3)).ToArray())
        ' The second summary averages the two file results, (82 + 91) / 2 = 86.5, and counts 2
        ' files. It takes 250 and 0.050 from the file name and ends with the method and the last
        ' file name.
        Assert.Equal({"SMO", "250", "0.050", "86.5000", "2", "SMO r 10fold250 0.050002.arff"}, File.ReadAllLines(sIn & ".sum av.txt").Single().Split(vbTab))
    End Sub

    <Fact>
    Sub SummariseCrossValidationPairsFullResults_SumsMatricesOfEachMethodAlphaFeaturesAndFile()
        Dim sBlock As String = "r 10fold250 0.050001.arff" & vbLf & "@relation r" & vbLf & "Scheme: SMO" & vbLf & "Correctly Classified Instances 7" & vbLf &
            "=== Confusion Matrix ===" & vbLf & " a b <-- classified as" & vbLf & " 3 1 | a = 1" & vbLf & " 0 4 | b = 2" & vbLf
        ' The same block appears twice, the second time with the first matrix row changed from 3 1
        ' to 2 2.
        Dim sIn As String = TempFile(sBlock & sBlock.Replace(" 3 1 |", " 2 2 |"), "full.txt")
        SummariseCrossValidationPairsFullResults(sIn)
        ' The summed matrix goes into a folder named after the input plus " temp", in a file named
        ' by method, alpha, feature count and 1.
        Dim sOut As String = File.ReadAllText(Path.Combine(s_ChopFileNameExtension(sIn) & " temp", "SMO 0.050 250 1.txt"))
        ' Rows are summed cell by cell: 3 + 2 = 5 and 1 + 2 = 3 for class 1, and 0 + 0 = 0 and 4 +
        ' 4 = 8 for class 2.
        Assert.Contains("5" & vbTab & "3" & vbTab & "[ 1]", sOut)
        Assert.Contains("0" & vbTab & "8" & vbTab & "[ 2]", sOut)
    End Sub

    <Fact>
    Sub AnalyseResultsAllFilesInFolder_OneStatsFileForEachTextFile()
        Dim sMatrix As String = "=== Confusion Matrix ===" & vbLf & "  a  b   <-- classified as" & vbLf & "  3  1 |  a = 1" & vbLf & "  0  4 |  b = 2" & vbLf
        Dim sIn As String = TempFile(sMatrix, "a.txt")
        File.WriteAllText(Path.Combine(Path.GetDirectoryName(sIn), "b.txt"), sMatrix.Replace("  3  1 |", "  4  0 |"))
        ' Every text file in the folder is read as results, and each gets a stats file named after
        ' it plus " stats.txt".
        CallForm("AnalyseResultsAllFilesInFolder", Path.GetDirectoryName(sIn))
        ' The diagonal gives 3 + 4 = 7 correct of 8 for a.txt, and 4 + 4 = 8 for b.txt.
        Assert.Contains("Accuracy: 7 as percentage of 8", File.ReadAllText(s_ChopFileNameExtension(sIn) & " stats.txt"))
        Assert.Contains("Accuracy: 8 as percentage of 8", File.ReadAllText(Path.Combine(Path.GetDirectoryName(sIn), "b stats.txt")))
    End Sub

    ' The listener never returns, so it runs on a background thread of its own, on 127.0.0.1 only.
    <Fact>
    Sub Listener_RepliesWithStrengthsAndNeutralForEmptyRequest()
        ' Binding port 0 lets the system choose a free port; the probe is stopped at once so the
        ' listener can take that port.
        Dim probe As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim iPort As Integer = CType(probe.LocalEndpoint, System.Net.IPEndPoint).Port
        probe.Stop()
        ' A background thread does not keep the test process alive, and CallForm's Using never
        ' reaches its end while the listener loops.
        Dim listener As New Threading.Thread(Sub() CallForm("TCPListenForTextAndSendSentiment", "127.0.0.1", iPort)) With {.IsBackground = True}
        listener.Start()
        ' The reply is this exact XML block, with CRLF line ends and a tab before each strength.
        Assert.Equal("<output>" & vbCrLf & vbTab & "<positive>3</positive>" & vbCrLf & vbTab & "<negative>1</negative>" & vbCrLf & "</output>", s_AskListener(iPort, "<input>I love it</input>"))
        Assert.Contains("<negative>4</negative>", s_AskListener(iPort, "<input>I hate it</input>"))
        ' An empty request still gets an answer: the neutral 1 and 1.
        Assert.Contains("<positive>1</positive>" & vbCrLf & vbTab & "<negative>1</negative>", s_AskListener(iPort, ""))
        ' The first 1025 bytes fill one read and "ve lo" comes in a second: taken once, it holds no "love".
        Assert.Contains("<positive>1</positive>", s_AskListener(iPort, "<input>" & String.Concat(Enumerable.Repeat("a. ", 339)) & " ve lo</input>"))
    End Sub

    Private Shared Function s_AskListener(ByVal iPort As Integer, ByVal sRequest As String) As String
        Dim client As New System.Net.Sockets.TcpClient
        ' The listener starts on another thread, so connecting is retried up to 100 times, 100 ms
        ' apart, about ten seconds in all.
        For iTry As Integer = 1 To 100
            Try
                client.Connect("127.0.0.1", iPort)
                Exit For
            Catch ex As System.Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        ' If every try failed, the client is still unconnected and GetStream throws
        ' InvalidOperationException.
        Dim stream As System.Net.Sockets.NetworkStream = client.GetStream()
        Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(sRequest)
        stream.Write(bytes, 0, bytes.Length)
        ' Shutting down only the sending side marks the end of the request while the reply can
        ' still be read. ReadToEnd then waits until the listener closes the connection.
        client.Client.Shutdown(System.Net.Sockets.SocketShutdown.Send)
        Dim sReply As String = New StreamReader(stream).ReadToEnd()
        client.Close()
        Return sReply
    End Function

End Class
