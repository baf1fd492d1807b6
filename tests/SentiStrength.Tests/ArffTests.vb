' ARFF editing and feature selection jobs of the Data Mining menu, through the routines their
' handlers call.
Public Class ArffTests

    ' Six rows, numeric class last. good, bad and happ* split the classes fully; the n-grams and
    ' "happy" less so.
    Const ARFF_A As String = "% test" & vbLf & "@relation a" & vbLf & vbLf &
        "@attribute good numeric" & vbLf & "@attribute bad numeric" & vbLf & "@attribute not~good numeric" & vbLf &
        "@attribute very~good numeric" & vbLf & "@attribute happ* numeric" & vbLf & "@attribute happy numeric" & vbLf &
        "@attribute class numeric" & vbLf & vbLf & "@data" & vbLf &
        "1,0,0,1,1,1,2" & vbLf & "1,0,0,0,1,1,2" & vbLf & "0,1,1,0,0,0,-2" & vbLf &
        "0,1,1,0,0,0,-2" & vbLf & "1,0,0,1,1,0,1" & vbLf & "0,1,0,0,0,0,-1" & vbLf

    ''' <summary>
    ''' ARFF_B shares only "good" and "class" with ARFF_A and adds "fun", so jobs that match
    ''' attributes by name across two files keep "good" and "class" and drop or append "fun".
    ''' </summary>
    Const ARFF_B As String = "@relation b" & vbLf & "@attribute good numeric" & vbLf & "@attribute fun numeric" & vbLf &
        "@attribute class numeric" & vbLf & "@data" & vbLf & "1,1,2" & vbLf & "0,0,-2" & vbLf

    <Fact>
    Sub CombineTwoARFFs_AddsOnlyNewAttributesOfSecondFile()
        Dim sIn1 As String = TempFile("@relation a" & vbLf & "@attribute good numeric" & vbLf & "@attribute class numeric" & vbLf & "@data" & vbLf & "1,2" & vbLf & "0,-2" & vbLf, "a.arff")
        Dim sOut As String = sIn1 & ".out"
        ' The second file's "fun" column goes after all of the first file's columns, class
        ' included, so the class is no longer last. Row "1,2" takes fun=1 from the matching row of
        ' the second file, giving "1,2,1".
        CombineTwoARFFs(sIn1, TempFile(ARFF_B, "b.arff"), False, sOut)
        Assert.Equal({"good", "class", "fun"}, Attributes(sOut))
        Assert.Equal({"1,2,1", "0,-2,0"}, DataRows(sOut))
    End Sub

    <Fact>
    Sub RemoveAndMoveColumn_EditHeaderAndRowsAlike()
        Dim sIn As String = TempFile("@relation c" & vbLf & "@attribute class numeric" & vbLf & "@attribute id numeric" & vbLf & "@attribute good numeric" & vbLf & "@data" & vbLf & "2,101,1" & vbLf & "-2,102,0" & vbLf, "c.arff")
        ' Delete-and-move: column 2 goes, then the remaining first column moves to the end.
        RemoveColumnFromArff(sIn, 2, sIn & ".del", True)
        ' Column numbers are 1-based: 2 is "id" in class,id,good, and 1 in the next call is
        ' "class".
        Assert.Equal({"class", "good"}, Attributes(sIn & ".del"))
        MoveColumnToEndOfArff(sIn & ".del", 1, sIn & ".out", True)
        Assert.Equal({"good", "class"}, Attributes(sIn & ".out"))
        ' Row "2,101,1" loses 101, then has its class moved last, giving "1,2".
        Assert.Equal({"1,2", "0,-2"}, DataRows(sIn & ".out"))
    End Sub

    <Fact>
    Sub RemoveRareFeatures_KeepsFeaturesPositiveInAtLeastNRows()
        ' f1 is positive in 2 rows (kept at minimum 2), f2 in 1 row; a negative value does not count.
        Dim sIn As String = TempFile("@relation r" & vbLf & "@attribute f1 numeric" & vbLf & "@attribute f2 numeric" & vbLf & "@attribute class numeric" & vbLf & "@data" & vbLf & "1,-1,1" & vbLf & "2,1,2" & vbLf & "0,0,1" & vbLf, "r.arff")
        Dim sOut As String = sIn & ".out"
        ' With a minimum of 2, f1 stays because it is positive in rows 1 and 2. f2 goes because it
        ' is positive only in row 2 and is -1 in row 1. Every row is kept; only the column is cut.
        RemoveRareFeatures(sIn, 2, sOut, True)
        Assert.Equal({"f1", "class"}, Attributes(sOut))
        Assert.Equal({"1,1", "2,2", "0,1"}, DataRows(sOut))
        ' The removed attribute's header line is written to a log named from the output path, with
        ' its extension cut and " log.txt" added.
        Assert.Contains("@attribute f2 numeric", File.ReadAllText(s_ChopFileNameExtension(sOut) & " log.txt"))
    End Sub

    <Fact>
    Sub RemoveFeaturesInArff1OmittedFromArff2_KeepsSharedAttributes()
        Dim sIn As String = TempFile(ARFF_A, "a.arff")
        RemoveFeaturesInArff1OmittedFromArff2(sIn, TempFile(ARFF_B, "b.arff"), sIn & ".out")
        Assert.Equal({"good", "class"}, Attributes(sIn & ".out"))
        ' Only "good" and "class" of ARFF_A appear in ARFF_B, so the first row 1,0,0,1,1,1,2 keeps
        ' just its first and last values.
        Assert.Equal("1,2", DataRows(sIn & ".out")(0))
    End Sub

    <Fact>
    Sub InformationGainAndCorrelationOfFeatures_ScoreEachAttribute()
        Dim sIn As String = TempFile(ARFF_A, "a.arff")
        CalculateInformationGainOfFeatures(sIn, sIn & ".ig")
        Dim sIG() As String = File.ReadAllLines(sIn & ".ig")
        ' The class values 2,2,-2,-2,1,-1 count as four categories, about 1.918 bits. "good"
        ' splits them into {2,2,1} and {-2,-2,-1}, 0.918 bits each, so the gain is 1.0.
        Assert.Contains("1.000000" & vbTab & "@attribute good numeric", sIG)
        ' "happy" splits the rows into {2,2} (0 bits) and {-2,-2,1,-1} (1.5 bits over 4 of 6 rows,
        ' so 1.0). That leaves 1.918 - 1.0 = 0.918296.
        Assert.Contains("0.918296" & vbTab & "@attribute happy numeric", sIG)
        CorrelationBetweenFeaturesAndClass(sIn, sIn & ".cor")
        Dim sCor() As String = File.ReadAllLines(sIn & ".cor")
        ' The value matches Pearson's r. "good" has mean 0.5 and the class mean 0, the cross sum
        ' is 5 and the squared sums are 1.5 and 18, so r = 5 / sqrt(27) = 0.962250. "bad" is 1 -
        ' good, hence the same size with the opposite sign.
        Assert.Contains("0.962250" & vbTab & "@attribute good numeric", sCor)
        Assert.Contains("-0.962250" & vbTab & "@attribute bad numeric", sCor)
        ' A count with a different value in each of 1001 rows splits the classes fully.
        Dim iData(2, 1001) As Integer
        ' The array is indexed (attribute, row) from 1, with attribute 2 as the class and index 0
        ' left unset. Each row of attribute 1 has its own value, so every split is pure and the
        ' gain equals the 1-bit entropy of i Mod 2.
        For i As Integer = 1 To 1001
            iData(1, i) = i
            iData(2, i) = i Mod 2
        Next
        Dim fIG() As Double
        InformationGainBetweenAttributesAndClass(iData, 2, 1001, fIG)
        Assert.Equal(1.0, fIG(1), 5)
    End Sub

    <Fact>
    Sub MakeArffWithTopNFeatures_InformationGainKeepsBestAndClass()
        Dim sIn As String = TempFile(ARFF_A, "a.arff")
        MakeArffWithTopNFeatures(sIn, 4, FEATURE_SELECTION_INFORMATION_GAIN, sIn & ".out", "", "", NewForm())
        ' Gains are 1.0 for good, bad and happ*, 0.918 for happy and not~good, and 0.585 for
        ' very~good. With that tie the top 4 include happy, and the class column is added after
        ' them.
        Assert.Equal({"good", "bad", "happ*", "happy", "class"}, Attributes(sIn & ".out"))
        ' Rows are written back with ", " between values.
        Assert.Equal("1, 0, 1, 1, 2", DataRows(sIn & ".out")(0))
    End Sub

    <Fact>
    Sub SelectTopNAttributes_CorrelationTakesMostNegativeAndOneWordCount()
        Dim bSelect() As Boolean
        ' Ranked 3, 1, 4, 2: the best then the most negative (2), not the next-to-last (4).
        SelectTopNAttributes({0, 0.5, -0.9, 0.8, -0.3, 0}, Nothing, 5, 2, FEATURE_SELECTION_CORRELATION, bSelect)
        ' The arguments give 5 attributes and a top 2. Index 0 takes no rank, and the class at
        ' index 5 is always selected.
        Assert.Equal({False, False, True, True, False, True}, bSelect)
        ' Only one of Words, Bigrams, Trigrams: Bigrams is passed over for the next feature.
        Dim sAttributes() As String = {"@relation x", "@attribute Words numeric", "@attribute Bigrams numeric", "@attribute good numeric", "@attribute bad numeric", "@attribute class numeric"}
        ' sAttributes is indexed like the scores, with the @relation line at 0, so score i belongs
        ' to sAttributes(i).
        SelectTopNAttributes({0, 0.9, 0.8, 0.5, -0.7, 0}, sAttributes, 5, 3, FEATURE_SELECTION_CORRELATION, bSelect)
        ' Words (0.9) and bad (-0.7, the most negative) come first. Bigrams (0.8) is passed over,
        ' so good (0.5) fills the third place.
        Assert.Equal({False, True, False, True, True, True}, bSelect)
        ' Information gain takes from the top only.
        SelectTopNAttributes({0, 0.5, -0.9, 0.8, -0.3, 0}, Nothing, 5, 2, FEATURE_SELECTION_INFORMATION_GAIN, bSelect)
        Assert.Equal({False, True, False, True, False, True}, bSelect)
    End Sub

    <Fact>
    Sub RemoveSubsumedFeatures_DropsNgramsAndWordsCoveredByBetterFeatures()
        Dim sIn As String = TempFile(ARFF_A, "a.arff")
        ' Alpha 0.02: both bigrams fall below "good" and "happy" below "happ*".
        RemoveSubsumedFeatures(sIn, 0.02, FEATURE_SELECTION_INFORMATION_GAIN, sIn & ".out")
        ' Against their parents, not~good (0.918) and very~good (0.585) sit under good (1.0), and
        ' happy (0.918) sits under happ* (1.0). Every gap is 0.082 or more, all above 0.02.
        Assert.Equal({"good", "bad", "happ*", "class"}, Attributes(sIn & ".out"))
        Assert.Equal("1, 0, 1, 2", DataRows(sIn & ".out")(0))
        ' Alpha 0.3: only "very~good" (0.585 against 1.0) is more than alpha below its parent.
        RemoveSubsumedFeatures(sIn, 0.3, FEATURE_SELECTION_INFORMATION_GAIN, sIn & ".out2")
        ' The gaps of 0.082 for not~good and happy stay within 0.3, so both remain.
        Assert.Equal({"good", "bad", "not~good", "happ*", "happy", "class"}, Attributes(sIn & ".out2"))
    End Sub

    <Fact>
    Sub CalculateChiSqOfColNByColMCategories_CountsTextsPerCategory()
        Dim sRaw As String = TempFile("id" & vbTab & "text" & vbTab & "cat" & vbLf & "1" & vbTab & "I love it" & vbTab & "pos" & vbLf & "2" & vbTab & "I hate it" & vbTab & "neg" & vbLf & "3" & vbTab & "love love fun" & vbTab & "pos" & vbLf & "4" & vbTab & "hate" & vbTab & "neg" & vbLf & "5" & vbTab & "love" & vbTab & "other" & vbLf, "raw.txt")
        Dim sOut As String = sRaw & ".out"
        ' The text and category columns are given as 2 and 3, counted from 1. The row in category
        ' "other" is outside the listed categories.
        CalculateChiSqAndFreqOfColNByColMCategories(sRaw, TempFile("pos" & vbLf & "neg" & vbLf, "cats.txt"), 2, 3, 2, sOut)
        Dim sLines() As String = File.ReadAllLines(sOut)
        Assert.Equal("CAT TOTAL" & vbTab & "2" & vbTab & "2", sLines(1).TrimEnd(vbTab))
        ' "love" is in two pos texts and no neg text. Text 3 counts once despite using it twice,
        ' and its use in the "other" row is left out.
        Assert.Contains("love" & vbTab & "2" & vbTab & "0" & vbTab & "1.000" & vbTab & "1.000", sLines)
        ' Words in fewer than 2 texts ("fun") are not listed.
        Assert.DoesNotContain(sLines, Function(s) s.StartsWith("fun"))
    End Sub

    <Fact>
    Sub ReplaceEvalFilesWithOtherFile_RewritesOnlyFoldEvalFiles()
        Dim sEval As String = TempFile("@relation e" & vbLf & "@attribute good numeric" & vbLf & "@attribute bad numeric" & vbLf & "@attribute class numeric" & vbLf & "@data" & vbLf & "1,0,2" & vbLf, "x_1foldeval.arff")
        Dim sFolder As String = Path.GetDirectoryName(sEval)
        File.Copy(sEval, Path.Combine(sFolder, "x_1foldtrain.arff"))
        ' The eval file's rows are replaced by ARFF_B's rows cut to the eval file's own
        ' attributes. good and class come from ARFF_B, and "bad", absent there, is written as 0.
        ReplaceEvalFilesWithOtherFile(TempFile(ARFF_B, "b.arff"), sFolder, NewForm())
        Assert.Equal({"1, 0,2", "0, 0,-2"}, DataRows(sEval))
        ' The matching train file is left as it was.
        Assert.Equal({"1,0,2"}, DataRows(Path.Combine(sFolder, "x_1foldtrain.arff")))
    End Sub

End Class
