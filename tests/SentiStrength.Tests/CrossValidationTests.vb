''' <summary>
''' Cross-validation file pairs are built from one ARFF file, in ARFF or SVMlight form and with or
''' without feature selection, together with the batch files that run them. MakeArff gives 24 rows
''' whose id column makes every row distinct. That lets DataRows and CheckPairs test fold coverage
''' with plain string set operations on the data lines. Jobs that may show dialogs run inside
''' WithDialogsClosed. SVMlight prediction files for ten folds are then pooled into a results file
''' and an averages file.
''' </summary>
Public Class CrossValidationTests

    ' 24 rows: a unique id, two counts and a class of 1-3.
    Private Function MakeArff() As String
        Dim sArff As String = "@relation t" & vbLf & "@attribute id numeric" & vbLf & "@attribute good numeric" & vbLf & "@attribute bad numeric" & vbLf & "@attribute class numeric" & vbLf & "@data" & vbLf
        For i As Integer = 1 To 24
            ' Mod binds tighter than +, so the class is 1 + (i Mod 3). For example, row 3 is
            ' "3,0,2,1".
            sArff &= i & "," & (i Mod 3) & "," & (i Mod 2) * 2 & "," & (1 + i Mod 3) & vbLf
        Next
        Return TempFile(sArff, "data.arff")
    End Function

    Private Function DataRows(ByVal sFile As String) As String()
        ' Blank lines are dropped first. If the first line starts with "@" the file is ARFF, and
        ' only the lines after the first "@data" line are returned. Otherwise, as in SVMlight,
        ' every line is a data row.
        Dim sLines() As String = File.ReadAllLines(sFile).Where(Function(s) s <> "").ToArray()
        If sLines(0).StartsWith("@") Then Return sLines.SkipWhile(Function(s) s.IndexOf("@data") < 0).Skip(1).ToArray()
        Return sLines
    End Function

    ' Each set of 10 pairs: every row once in an eval file and in the other nine train files.
    Private Sub CheckPairs(ByVal sBase As String, ByVal sExt As String, ByVal iRows As Integer)
        Dim sAllEval As New List(Of String)
        For iFold As Integer = 1 To 10
            Dim sTrain() As String = DataRows(sBase & "train" & iFold & sExt)
            Dim sEval() As String = DataRows(sBase & "eval" & iFold & sExt)
            ' 24 rows over 10 folds gives eval sets of 2 or 3 rows.
            Assert.InRange(sEval.Length, 2, 3)
            Assert.Equal(iRows, sTrain.Length + sEval.Length)
            ' Rows compare as whole strings, and the unique id makes equal strings mean the same
            ' row.
            Assert.Empty(sTrain.Intersect(sEval))
            sAllEval.AddRange(sEval)
        Next
        ' All iRows rows appear among the eval rows, so every row is evaluated in some fold.
        Assert.Equal(iRows, sAllEval.Distinct().Count())
    End Sub

    <Fact>
    Sub MakeCrossValidationFilePairsMultiple_ArffSetsAndBatches()
        Dim sArff As String = MakeArff()
        Dim sBase As String = Path.GetDirectoryName(sArff) & "\data.arff"
        Dim swAll As New StreamWriter(sArff & ".bat"), swSmoBayes As New StreamWriter(sArff & "_sb.bat")
        ' The final count of 2 makes two sets, _1 and _2, each of 10 folds.
        MakeCrossValidationFilePairsMultiple(sArff, 10, 0, 0, 1, 0, 2, sBase, swAll, swSmoBayes, False, NewForm())
        swAll.Close() : swSmoBayes.Close()
        CheckPairs(s_ChopFileNameExtension(sBase) & "_1 10fold", ".arff", 24)
        CheckPairs(s_ChopFileNameExtension(sBase) & "_2 10fold", ".arff", 24)
        ' The all-classifier batch has one line per fold: 2 sets × 10 folds.
        Assert.Equal(20, File.ReadAllLines(sArff & ".bat").Length)
        ' The SMO/Bayes batch names each train and eval file by its quoted file name.
        Assert.Contains("classifier smo,bayes pre arffTrain ""data_2 10foldtrain10.arff"" arffEval ""data_2 10foldeval10.arff""", File.ReadAllText(sArff & "_sb.bat"))
    End Sub

    <Fact>
    Sub MakeCrossValidationFilePairsMultiple_SVMlightFromConvertedArff()
        Dim sArff As String = MakeArff()
        Dim sSVMlight As String = s_ChopFileNameExtension(sArff) & "_SVMlight"
        ' The SVMlight copy is made first and passed with the final True, and its folds are
        ' written without an extension.
        ConvertArffToSVMlightWithoutLoadingIntoMemory(sArff, sSVMlight)
        Dim sBase As String = Path.GetDirectoryName(sArff) & "\data.arff"
        Dim swAll As New StreamWriter(sArff & ".bat")
        MakeCrossValidationFilePairsMultiple(sSVMlight, 10, 0, 0, 1, 0, 1, sBase, swAll, Nothing, True, NewForm())
        swAll.Close()
        CheckPairs(s_ChopFileNameExtension(sBase) & "_1 10fold", "", 24)
        For Each sLine As String In DataRows(s_ChopFileNameExtension(sBase) & "_1 10foldtrain1")
            ' Each line is a class label then index:value pairs, ending with a space. The id
            ' feature is never 0, so every line has at least one pair.
            Assert.Matches("^[1-3]( [1-3]:\d+)+ $", sLine)
        Next
        Assert.Equal(20, File.ReadAllLines(sArff & ".bat").Length)
    End Sub

    <Fact>
    Sub MakeCrossValidationFilePairsMultiplePreloadArff_SelectedFeaturesInTrainAndEval()
        Dim sArff As String = MakeArff()
        Dim sBase As String = Path.GetDirectoryName(sArff) & "\data.arff"
        Dim swAll As New StreamWriter(sArff & ".bat")
        ' The folder name carries the feature count and set number ("_2_1"). Each train and eval
        ' file must hold 2 selected features plus the class.
        WithDialogsClosed(Sub() MakeCrossValidationFilePairsMultiplePreloadArff(sArff, 10, 0, 2, 2, 1, FEATURE_SELECTION_INFORMATION_GAIN, 1, sBase, swAll, Nothing, False, NewForm()))
        swAll.Close()
        Dim sFold As String = s_ChopFileNameExtension(sBase) & "_2_1 10fold"
        For iFold As Integer = 1 To 10
            Dim sTrainAttributes = File.ReadAllLines(sFold & "train" & iFold & ".arff").Where(Function(s) s.StartsWith("@attribute")).ToArray()
            Assert.Equal(3, sTrainAttributes.Length)
            Assert.Equal(sTrainAttributes, File.ReadAllLines(sFold & "eval" & iFold & ".arff").Where(Function(s) s.StartsWith("@attribute")).ToArray())
        Next
        Assert.Equal(24, DataRows(sFold & "train1.arff").Length + DataRows(sFold & "eval1.arff").Length)
    End Sub

    <Fact>
    Sub MakeCrossValidationFilePairsMultiplePreloadArff_WindowsOfRequestedFoldsAndStepZero()
        ' 4 folds, each training on a window of 6 of the 24 rows; a feature step of 0 makes the
        ' minimum feature count only.
        Dim sArff As String = MakeArff()
        Dim sBase As String = Path.GetDirectoryName(sArff) & "\data.arff"
        WithDialogsClosed(Sub() MakeCrossValidationFilePairsMultiplePreloadArff(sArff, 4, 6, 5, 6, 0, FEATURE_SELECTION_INFORMATION_GAIN, 1, sBase, Nothing, Nothing, False, NewForm()))
        Dim sFold As String = s_ChopFileNameExtension(sBase) & "_5_1 4fold"
        Dim sAllTrain As New List(Of String)
        For iFold As Integer = 1 To 4
            Dim sTrain() As String = DataRows(sFold & "train" & iFold & ".arff")
            ' Each fold trains on a window of 6 rows and evaluates on the other 18.
            Assert.Equal(6, sTrain.Length)
            Assert.Equal(18, DataRows(sFold & "eval" & iFold & ".arff").Length)
            sAllTrain.AddRange(sTrain)
        Next
        ' The four windows are disjoint and together cover all 24 rows.
        Assert.Equal(24, sAllTrain.Distinct().Count())
        Assert.False(File.Exists(sFold & "train5.arff"))
        ' Step 0 stops after the minimum count of 5, so no 6-feature set is written.
        Assert.False(File.Exists(s_ChopFileNameExtension(sBase) & "_6_1 4foldtrain1.arff"))
    End Sub

    <Fact>
    Sub MakeSVMLightWithTopNFeatures_KeepsHighestFeatureAndLabelOfLineWithoutFeatures()
        Dim sIn As String = TempFile("2 1:1 3:2" & vbLf & "-2 2:1" & vbLf & "1" & vbLf, "in")
        ' The three features fit under the cap of 5, so all are kept. The label-only line "1"
        ' stays, and each line ends with a space.
        MakeSVMLightWithTopNFeatures(sIn, 5, FEATURE_SELECTION_INFORMATION_GAIN, sIn & ".out")
        Assert.Equal({"2 1:1 3:2 ", "-2 2:1 ", "1 "}, File.ReadAllLines(sIn & ".out"))
    End Sub

    <Fact>
    Sub ConvertArffToSVMlight_LabelFirstThenNonZeroColumns()
        Dim sArff As String = TempFile("@relation t" & vbLf & "@attribute a numeric" & vbLf & "@attribute b numeric" & vbLf & "@attribute c numeric" & vbLf & "@attribute class numeric" & vbLf & "@data" & vbLf & "0,3,0,1" & vbLf & vbLf & "2,0,1,3" & vbLf, "x.arff")
        ' The class, last in the ARFF, becomes the label. Only non-zero values follow, numbered
        ' from 1, so "0,3,0,1" gives "1 2:3 ". The blank line yields nothing.
        ConvertArffToSVMlightWithoutLoadingIntoMemory(sArff, sArff & ".svm")
        Assert.Equal({"1 2:3 ", "3 1:2 3:1 "}, File.ReadAllLines(sArff & ".svm"))
    End Sub

    <Fact>
    Sub ConvertArffBatchToSVMLightBatch_FilesNamedRelativeToBatchFolder()
        Dim sArff As String = MakeArff()
        Dim sFolder As String = Path.GetDirectoryName(sArff)
        File.Copy(sArff, Path.Combine(sFolder, "e.arff"))
        ' The batch line is the program's Weka command naming train, eval and results files
        ' relative to the batch folder, followed by a blank line.
        Dim sBatch As String = TempFile(sgWekaMachineLearningCommand & "pre arffTrain ""data.arff"" arffEval ""e.arff"" results ""all_results.txt""" & vbLf & vbLf, "w.bat")
        File.Move(sBatch, Path.Combine(sFolder, "w.bat"))
        Dim sOldFolder As String = CurDir()
        ChDir(sFolder)
        ' The current folder is switched to the batch folder for the conversion and then set back.
        ConvertArffBatchToSVMLightBatch(Path.Combine(sFolder, "w.bat"), Path.Combine(sFolder, "w_SVMlight.bat"), NewForm())
        ChDir(sOldFolder)
        ' One Weka line becomes a learn line and a classify line. Names lose ".arff" and gain
        ' "_SVMlight", and the model and prediction files are named from the train file.
        Assert.Equal({"svm_multiclass_learn -c 5000 -v 0 ""data_SVMlight"" ""data_SVMlight_model""", "svm_multiclass_classify ""e_SVMlight"" ""data_SVMlight_model"" ""data_SVMlight_prediction"""}, File.ReadAllLines(Path.Combine(sFolder, "w_SVMlight.bat")))
        ' The eval ARFF is converted too, one line for each of its 24 rows.
        Assert.Equal(24, File.ReadAllLines(Path.Combine(sFolder, "e_SVMlight")).Length)
    End Sub

    <Fact>
    Sub SummariseCrossValidationPairsResultsSVMLight_PoolsTenFoldsAndAveragesWithFilesCount()
        Dim sFolder As String = Path.GetDirectoryName(TempFile("", "x"))
        For iFold As Integer = 1 To 10
            ' Each fold has eval labels 1 and 2 and predictions 1 and 3: one exact match, and both
            ' within one of their label.
            File.WriteAllLines(Path.Combine(sFolder, "r 10foldeval" & iFold), {"1 1:1 ", "2 1:2 "})
            File.WriteAllLines(Path.Combine(sFolder, "r 10foldeval" & iFold & "_prediction"), {"1 0.5 0.1", "3 0.1 0.5"})
        Next
        Dim sResults As String = sFolder & " results.txt"
        SummariseCrossValidationPairsResultsSVMLight(sFolder, sResults)
        Dim sRow() As String = File.ReadAllLines(sResults)(1).Split(vbTab)
        ' Pooled over 10 folds, 10 of 20 predictions are exact (50.000%). 20 (100.000%) fits the
        ' within-one count.
        Assert.Equal({"10", "50.000%", "20", "100.000%"}, sRow.Skip(1).Take(4).ToArray())
        Assert.Equal("20", sRow(7))
        Dim sAverage() As String = File.ReadAllLines(s_ChopFileNameExtension(sResults) & "_av.txt")(1).Split(vbTab)
        ' The averages row ends with 1, the number of results files averaged.
        Assert.Equal(11, sAverage.Length)
        Assert.Equal("1", sAverage(10))
    End Sub

    <Fact>
    Sub MakeCrossValidationForSubsumed_ArffOrSVMlightPairsAndBatchLines()
        For Each bSVMlight As Boolean In {False, True}
            Dim sArff As String = MakeArff()
            Dim sBase As String = Path.GetDirectoryName(sArff) & "\_ 10fold2 0.020 1_"
            Dim swBatch As New StreamWriter(sArff & ".bat")
            WithDialogsClosed(Sub() MakeCrossValidationForSubsumed(sArff, 0.02, FEATURE_SELECTION_CORRELATION, 2, 10, bSVMlight, sBase, swBatch, NewForm()))
            swBatch.Close()
            Dim sExt As String = If(bSVMlight, "", ".arff")
            Assert.Equal(24, DataRows(sBase & "train3" & sExt).Length + DataRows(sBase & "eval3" & sExt).Length)
            Assert.Equal(Not bSVMlight, File.Exists(sBase & "train3.arff"))
            ' SVMlight mode writes a learn and a classify line per fold, while ARFF mode writes
            ' one line per fold.
            Assert.Equal(If(bSVMlight, 20, 10), File.ReadAllLines(sArff & ".bat").Length)
        Next
    End Sub

    <Fact>
    Sub MakeCrossValidationForSubsumed_NoFeatureCapStillDropsSubsumedFeatures()
        ' "very~good" is on in one row only, so "good" subsumes it in every fold.
        Dim sArff As String = "@relation s" & vbLf & "@attribute good numeric" & vbLf & "@attribute very~good numeric" & vbLf & "@attribute class numeric" & vbLf & "@data" & vbLf & "1,1,2" & vbLf
        For i As Integer = 1 To 3
            sArff &= "1,0,2" & vbLf & "0,0,-2" & vbLf
        Next
        ' The file has 8 rows, four of class 2 and four of -2, and very~good is 1 in the first row
        ' only.
        sArff = TempFile(sArff & "0,0,-2" & vbLf, "s.arff")
        Dim sBase As String = Path.GetDirectoryName(sArff) & "\_ 4fold0 0.020 1_"
        Dim swBatch As New StreamWriter(sArff & ".bat")
        ' A feature count of 0 sets no cap, yet subsumed features are still removed.
        WithDialogsClosed(Sub() MakeCrossValidationForSubsumed(sArff, 0.02, FEATURE_SELECTION_INFORMATION_GAIN, 0, 4, False, sBase, swBatch, NewForm()))
        swBatch.Close()
        For iFold As Integer = 1 To 4
            Assert.Equal({"good", "class"}, Attributes(sBase & "train" & iFold & ".arff"))
        Next
    End Sub

End Class
