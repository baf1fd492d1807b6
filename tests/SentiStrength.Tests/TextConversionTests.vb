''' <summary>
''' Tests for frmSentiStrengthMain's rating-file conversion, counting, sampling, fold-splitting and
''' file-gathering methods, plus one trie lookup. Each test writes its input with TempFile, calls
''' the method on a new form that Using disposes, and reads back the files written. Outputs and
''' split files land beside the input in the same temporary folder, which lets tests find them by
''' name. Calls that can raise message boxes are wrapped in WithDialogsClosed.
''' </summary>
Public Class TextConversionTests

    <Fact>
    Sub CountScaleRatings_CountsEachRatingOfTabbedLines()
        ' The line without a tab is not counted.
        Dim sFile As String = TempFile("-4" & vbTab & "awful" & vbLf & "2" & vbTab & "nice" & vbLf & "2" & vbTab & "good" & vbLf & "no tab here" & vbLf)
        Using frm As frmSentiStrengthMain = NewForm()
            Dim iCounts() As Integer = Nothing
            frm.CountScaleRatings(sFile, iCounts)
            ' The counts run from -4 upward, so -4 lands at index 0 and 2 at index 6.
            Assert.Equal(1, iCounts(0))
            Assert.Equal(2, iCounts(6))
            Assert.Equal(3, iCounts.Sum())
            ' The string form lists each rating with its count, starting from -4.
            Assert.StartsWith("-4:1; -3: 0", frm.s_CountScaleRatings(sFile))
        End Using
    End Sub

    <Fact>
    Sub MakeCopyOfFile2IgnoringFile1_DropsLinesOfFile1AndBlanks()
        Dim sIgnore As String = TempFile("b" & vbLf & "d" & vbLf)
        ' The blank line is dropped, and so are b and d, which are listed in the ignore file.
        Dim sCopy As String = TempFile("a" & vbLf & "b" & vbLf & vbLf & "c" & vbLf & "d" & vbLf & "a" & vbLf)
        Dim sOut As String = sCopy & ".out"
        Using frm As frmSentiStrengthMain = NewForm()
            WithDialogsClosed(Sub() frm.MakeCopyOfFile2IgnoringFile1(sIgnore, sCopy, sOut))
        End Using
        ' Kept lines stay in their order, and the repeated a is kept twice.
        Assert.Equal(New String() {"a", "c", "a"}, File.ReadAllLines(sOut))
    End Sub

    <Fact>
    Sub TrieLookupWithoutAdding_FindsNothingInAnEmptyTrie()
        ' An empty File 1 ignores no line of File 2.
        Dim sCopy As String = TempFile("a" & vbLf & "b" & vbLf & "a" & vbLf)
        Using frm As frmSentiStrengthMain = NewForm()
            WithDialogsClosed(Sub() frm.MakeCopyOfFile2IgnoringFile1(TempFile(""), sCopy, sCopy & ".out"))
        End Using
        Assert.Equal(New String() {"a", "b", "a"}, File.ReadAllLines(sCopy & ".out"))
        Dim iNumbers(2), iLess(2), iMore(2), iCount As Integer
        ' With a count of 0 and adding turned off, the lookup returns -1 and leaves iCount at 0.
        Assert.Equal(-1, i_GetTriePositionForInteger(7, iNumbers, iLess, iMore, iCount, False))
        Assert.Equal(0, iCount)
    End Sub

    <Fact>
    Sub CountNumbersInEachCategory_CountsFirstColumnValues()
        Dim sFile As String = TempFile("1" & vbTab & "x" & vbLf & "2" & vbTab & "y" & vbLf & "1" & vbTab & "z" & vbLf & "none" & vbLf)
        Using frm As frmSentiStrengthMain = NewForm()
            Dim sResult As String = frm.s_CountNumbersInEachCategory(sFile)
            ' Counts come back one per line in no fixed order, so they are sorted before
            ' comparing. The "none" line has no tab and is skipped.
            Assert.Equal({"1: 2", "2: 1"}, sResult.Split({vbNewLine}, StringSplitOptions.RemoveEmptyEntries).OrderBy(Function(s) s).ToArray())
            ' A file with no tabbed line yields an empty string.
            Assert.Equal("", frm.s_CountNumbersInEachCategory(TempFile("no tab" & vbLf)))
        End Using
    End Sub

    ' Header, then text, rating, city, type; ratings 1..5 on a 1..5 range.
    Private Function TabFile() As String
        ' Row f has an empty rating, so it is read but never written to any output.
        Return TempFile("text" & vbTab & "rating" & vbTab & "city" & vbTab & "type" & vbLf &
            "a" & vbTab & "1" & vbTab & "London" & vbTab & "Hotel" & vbLf &
            "b" & vbTab & "2" & vbTab & "Leeds" & vbTab & "B&B" & vbLf &
            "c" & vbTab & "3" & vbTab & "Paris" & vbTab & "Hotel" & vbLf &
            "d" & vbTab & "4" & vbTab & "London" & vbTab & "Hotel" & vbLf &
            "e" & vbTab & "5" & vbTab & "London" & vbTab & "B&B" & vbLf &
            "f" & vbTab & "" & vbTab & "London" & vbTab & "Hotel" & vbLf)
    End Function

    <Fact>
    Sub ConvertTabDelimited_MapsRatingToScaleTrinaryAndBinary()
        Dim sIn As String = TabFile()
        Using frm As frmSentiStrengthMain = NewForm()
            Dim sExpected()() As String = {New String() {"-4" & vbTab & "a", "-2" & vbTab & "b", "0" & vbTab & "c", "2" & vbTab & "d", "4" & vbTab & "e"},
                New String() {"-1" & vbTab & "a", "0" & vbTab & "b", "0" & vbTab & "c", "0" & vbTab & "d", "1" & vbTab & "e"},
                New String() {"-1" & vbTab & "a", "1" & vbTab & "e"}}
            ' The same input is converted once per output type, each time to its own file.
            For iType As Integer = 1 To 3 ' igSCALE, igTRINARY, igBINARY
                Dim sOut As String = sIn & iType & ".txt", iUsed As Integer = 0, iTotal As Integer = 0
                ' The arguments are text column 0 and rating column 1. Filter, split and gender
                ' columns are -1 here, and the rating range is 1 to 5.
                frm.ConvertTabDelimitedToSentiStrength(sIn, 0, 1, -1, -1, -1, 1, 5, "", "", "", 0, iType, sOut, iUsed, iTotal)
                ' Scale maps 1..5 to (r − 3) × 2, giving -4..4. Trinary keeps only 1 and 5 as -1
                ' and 1, with the rest 0. Binary drops every middle rating.
                Assert.Equal(sExpected(iType - 1), File.ReadAllLines(sOut))
                Assert.Equal(sExpected(iType - 1).Length, iUsed)
                ' iTotal counts all six data rows, including row f.
                Assert.Equal(6, iTotal)
            Next
        End Using
    End Sub

    <Fact>
    Sub ConvertTabDelimited_FiltersAndSplitsByColumn()
        Dim sIn As String = TabFile()
        Dim sOut As String = Path.Combine(Path.GetDirectoryName(sIn), "out.txt")
        Using frm As frmSentiStrengthMain = NewForm()
            ' Column 2 is filtered to London or Leeds, which drops the Paris row. Column 3 splits
            ' the output by type.
            frm.ConvertTabDelimitedToSentiStrength(sIn, 0, 1, 2, 3, -1, 1, 5, "London|Leeds", "", "", 0, 1, sOut, 0, 0)
        End Using
        Assert.Equal(New String() {"-4" & vbTab & "a", "-2" & vbTab & "b", "2" & vbTab & "d", "4" & vbTab & "e"}, File.ReadAllLines(sOut))
        ' Each split value gets a file named after the main output plus the value, and & is
        ' dropped from B&B.
        Assert.Equal(New String() {"-4" & vbTab & "a", "2" & vbTab & "d"}, File.ReadAllLines(Path.Combine(Path.GetDirectoryName(sIn), "outHotel.txt")))
        Assert.Equal(New String() {"-2" & vbTab & "b", "4" & vbTab & "e"}, File.ReadAllLines(Path.Combine(Path.GetDirectoryName(sIn), "outBnB.txt")))
    End Sub

    <Fact>
    Sub ConvertTabDelimited_SplitValuesPast100GetNoFile()
        Dim sb As New System.Text.StringBuilder("text" & vbTab & "rating" & vbTab & "split" & vbLf)
        For i As Integer = 1 To 102
            ' 102 lines give 102 distinct split values, v001 to v102.
            sb.Append("t" & vbTab & "3" & vbTab & "v" & i.ToString("000") & vbLf)
        Next
        Dim sIn As String = TempFile(sb.ToString())
        Dim sOut As String = Path.Combine(Path.GetDirectoryName(sIn), "out.txt")
        Using frm As frmSentiStrengthMain = NewForm()
            frm.ConvertTabDelimitedToSentiStrength(sIn, 0, 1, -1, 2, -1, 1, 5, "", "", "", 0, 1, sOut, 0, 0)
        End Using
        ' The main output keeps every line whatever the split.
        Assert.Equal(102, File.ReadAllLines(sOut).Length)
        Assert.Single(File.ReadAllLines(Path.Combine(Path.GetDirectoryName(sIn), "outv100.txt")))
        ' v100, the hundredth value, still gets a file, but v101 does not.
        Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(sIn), "outv101.txt")))
    End Sub

    <Fact>
    Sub ConvertTabDelimited_GenderFilterUsesNameLists()
        Dim sIn As String = TempFile("text" & vbTab & "rating" & vbTab & "user" & vbLf & "x" & vbTab & "5" & vbTab & "Ann Lee" & vbLf &
            "y" & vbTab & "1" & vbTab & "BobSmith" & vbLf & "z" & vbTab & "3" & vbTab & "Zed Q" & vbLf)
        ' The name lists hold Ann and lowercase bob.
        Dim sFemale As String = TempFile("Ann" & vbLf & "Eve" & vbLf), sMale As String = TempFile("bob" & vbLf)
        Using frm As frmSentiStrengthMain = NewForm()
            For Each iChoice As Integer In {1, -1, 2} ' FEMALE, MALE, BOTHGENDERS
                Dim sOut As String = sIn & iChoice & ".txt"
                frm.ConvertTabDelimitedToSentiStrength(sIn, 0, 1, -1, -1, 2, 1, 5, "", sFemale, sMale, iChoice, 1, sOut, 0, 0)
                ' BobSmith matches bob despite case and the missing space. Zed Q matches neither
                ' list, so it is left out even when both genders are chosen.
                Assert.Equal(If(iChoice = 1, {"4" & vbTab & "x"}, If(iChoice = -1, {"-4" & vbTab & "y"}, {"4" & vbTab & "x", "-4" & vbTab & "y"})), File.ReadAllLines(sOut))
            Next
        End Using
    End Sub

    <Fact>
    Sub ConvertPosNegToScaleAndTrinary_WritesDifferenceAndSign()
        ' The neg column is taken as a size: 5 and 1 give 4, 2 and 2 give 0, and 1 and 4 give -3.
        Dim sIn As String = TempFile("pos" & vbTab & "neg" & vbTab & "text" & vbLf & "5" & vbTab & "-1" & vbTab & "great" & vbLf &
            "2" & vbTab & "-2" & vbTab & "meh" & vbLf & "1" & vbTab & "4" & vbTab & "awful" & vbLf & vbLf)
        Dim iLines As Integer
        Using frm As frmSentiStrengthMain = NewForm()
            frm.ConvertPosNegToScaleAndTrinary(sIn, sIn & "_Scale.txt", sIn & "_Trinary.txt", iLines)
        End Using
        ' The header and the trailing blank line are not counted.
        Assert.Equal(3, iLines)
        Assert.Equal(New String() {"4" & vbTab & "great", "0" & vbTab & "meh", "-3" & vbTab & "awful"}, File.ReadAllLines(sIn & "_Scale.txt"))
        ' Trinary keeps only the sign of the scale value.
        Assert.Equal(New String() {"1" & vbTab & "great", "0" & vbTab & "meh", "-1" & vbTab & "awful"}, File.ReadAllLines(sIn & "_Trinary.txt"))
    End Sub

    <Fact>
    Sub MakeTrinaryFileFromFolders_OneLinePerTextFileWithFolderClass()
        ' The input file sits in the main folder, not in a class folder, and adds no line.
        Dim sFolder As String = Path.GetDirectoryName(TempFile("not in a class folder"))
        Directory.CreateDirectory(Path.Combine(sFolder, "-1"))
        Directory.CreateDirectory(Path.Combine(sFolder, "1"))
        File.WriteAllText(Path.Combine(sFolder, "-1", "a_1.txt"), "so bad" & vbCrLf & "really" & vbCrLf)
        File.WriteAllText(Path.Combine(sFolder, "1", "a_2.txt"), "lovely")
        File.WriteAllText(Path.Combine(sFolder, "1", "skip.csv"), "not text")
        Dim iLines As Integer
        Using frm As frmSentiStrengthMain = NewForm()
            frm.MakeTrinaryFileFromFolders(sFolder, sFolder & "_trinary.txt", iLines)
        End Using
        Assert.Equal(2, iLines)
        ' Each class comes from its folder name. A file's lines are joined with a space, and
        ' skip.csv is ignored because only .txt files are read.
        Assert.Equal(New String() {"-1" & vbTab & "so bad really", "1" & vbTab & "lovely"}, File.ReadAllLines(sFolder & "_trinary.txt"))
    End Sub

    <Fact>
    Sub EqualSampleSubsets_KeepRarestCountOrCapPerRating()
        ' Rating 1 appears three times, -1 twice and 0 once, and the no-tab line is ignored.
        Dim sIn As String = TempFile("1" & vbTab & "a" & vbLf & "1" & vbTab & "b" & vbLf & "-1" & vbTab & "c" & vbLf & "1" & vbTab & "d" & vbLf &
            "0" & vbTab & "e" & vbLf & "-1" & vbTab & "f" & vbLf & "no tab" & vbLf)
        Using frm As frmSentiStrengthMain = NewForm()
            Dim iMin, iSaved As Integer, sRatings As String = ""
            frm.MakeLargestEqualSampleSubset(sIn, sIn & ".eq", iMin, iSaved, sRatings)
            Assert.Equal(1, iMin)
            ' Ratings are listed in the order they first appear.
            Assert.Equal("1, -1, 0", sRatings)
            ' The rarest rating has one line, so one line of each rating is kept. The lines are
            ' sorted because which ones are kept is not fixed.
            Assert.Equal(New Integer() {-1, 0, 1}, File.ReadAllLines(sIn & ".eq").Select(Function(s) CInt(Val(s))).OrderBy(Function(i) i).ToArray())
            iSaved = 0
            ' With a cap of 2 per rating, the result is two 1s, two -1s and the single 0.
            frm.MakeEqualSampleRandomSubset(sIn, sIn & ".cut", 2, iSaved, sRatings)
            Assert.Equal(5, iSaved)
            Assert.Equal(New Integer() {-1, -1, 0, 1, 1}, File.ReadAllLines(sIn & ".cut").Select(Function(s) CInt(Val(s))).OrderBy(Function(i) i).ToArray())
        End Using
    End Sub

    <Fact>
    Sub SplitPlainTextFileIntoKRandomNfolds_EachLineInOneEvalFold()
        Dim sIn As String = TempFile("1" & vbTab & "a" & vbLf & "-1" & vbTab & "b" & vbLf & "0" & vbTab & "c" & vbLf & "1" & vbTab & "d" & vbLf, "data.txt")
        ' Fold files are named from the input path without ".txt", plus "_1".
        Dim sPrefix As String = sIn.Substring(0, sIn.Length - 4) & "_1"
        Using frm As frmSentiStrengthMain = NewForm()
            frm.SplitPlainTextFileIntoKRandomNfolds(sIn, False, 4, 2, 1)
            ' A cancelled folds prompt gives 0 folds: nothing is written.
            Dim sNoFolds As String = TempFile("1" & vbTab & "a" & vbLf, "data.txt")
            frm.SplitPlainTextFileIntoKRandomNfolds(sNoFolds, False, 4, 0, 1)
            Assert.False(File.Exists(sNoFolds.Substring(0, sNoFolds.Length - 4) & "ML.bat"))
        End Using
        Dim sEval() As String = File.ReadAllLines(sPrefix & "eval1.txt").Concat(File.ReadAllLines(sPrefix & "eval2.txt")).OrderBy(Function(s) s).ToArray()
        ' Every input line lands in exactly one of the two eval folds.
        Assert.Equal(File.ReadAllLines(sIn).OrderBy(Function(s) s).ToArray(), sEval)
        ' With two folds, the training set for fold 1 is the other fold's eval set.
        Assert.Equal(File.ReadAllLines(sPrefix & "eval2.txt"), File.ReadAllLines(sPrefix & "train1.txt"))
        Assert.Contains(" trinary ", File.ReadAllText(sIn.Substring(0, sIn.Length - 4) & "ML.bat"))
    End Sub

    <Fact>
    Sub RenameAndCopyResultsFiles_PrefixesSubfolderNameAndCopiesToResults()
        Dim sMain As String = Path.GetDirectoryName(TempFile("x"))
        Directory.CreateDirectory(Path.Combine(sMain, "run1"))
        File.WriteAllText(Path.Combine(sMain, "run1", "all_results.txt"), "r")
        File.WriteAllText(Path.Combine(sMain, "run1", "other.txt"), "o")
        Using frm As frmSentiStrengthMain = NewForm()
            frm.RenameAndCopyResultsFilesToResultsFolderAllSubfolders(sMain)
        End Using
        ' all_results.txt is renamed in place with the subfolder name and a space in front.
        Assert.True(File.Exists(Path.Combine(sMain, "run1", "run1 all_results.txt")))
        Assert.Equal("r", File.ReadAllText(Path.Combine(sMain, "Results", "run1 all_results.txt")))
        ' other.txt is not copied to Results.
        Assert.False(File.Exists(Path.Combine(sMain, "Results", "run1 other.txt")))
    End Sub

End Class
