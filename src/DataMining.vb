' Reduces ARFF and SVMlight feature files to a chosen subset of their attributes. It offers two
' ways to do this: dropping n-grams or words that a higher-scoring shorter phrase or wildcard stem
' already covers, or keeping the top N features by information gain or class correlation. Every
' file path follows the same order: count lines, copy the header, load the attribute declarations,
' then load the integer data matrix indexed (attribute, row). It then scores each attribute
' against the class, fills a Boolean selection array and writes the selected columns back out. In
' these arrays attributes 1 to count-1 are features and the last attribute is the class.
Option Strict On
Option Explicit On
Imports System.Math
Imports System.IO

Partial Module DataMining
    ''' <summary>
    ''' Classification scheme codes. None of the code shown here reads them.
    ''' </summary>
    Public Const CLASSIFY_POS_NEG As Integer = 1
    Public Const CLASSIFY_SCALE As Integer = 2
    Public Const CLASSIFY_BINARY As Integer = 3
    Public Const CLASSIFY_TRINARY As Integer = 4
    Public Const CLASSIFY_TRIPADVISOR As Integer = 5

    ''' <summary>
    ''' Command-line prefixes for the external learners; callers append the file arguments to these.
    ''' </summary>
    Public sgWekaMachineLearningCommand As String = "java -jar -Xmx4096m WekaMachineLearning.jar "
    Public sgSVMLightLearnCommand As String = "svm_multiclass_learn -c 5000 -v 0 "
    Public sgSVMLightClassifyCommand As String = "svm_multiclass_classify "

    Public Const FEATURE_SELECTION_NONE As Integer = 0
    Public Const FEATURE_SELECTION_INFORMATION_GAIN As Integer = 1
    Public Const FEATURE_SELECTION_CORRELATION As Integer = 2
    ''' <summary>
    ''' Asks the user for a scoring method and returns both its code and a suffix (" IG", " Cor" or
    ''' "") for building file names. Val turns a blank, cancelled or non-numeric reply into 0, so
    ''' any answer other than 1 or 2 gives FEATURE_SELECTION_NONE with an empty suffix.
    ''' </summary>
    Public Sub ChooseFeatureSelectionMethod(ByRef iFeatureSelectionMethod As Integer, ByRef sFeatureSelectionMethod As String)
        Select Case Val(InputBox("Which feature selection method for file(s)? 1=information gain, 2=correlation [equal features with highest positive and negative correlations with class; only one of Words, Bigrams, Trigrams for ARFF]", "Correlation is better for numerical classes", CStr(FEATURE_SELECTION_CORRELATION)))
            Case FEATURE_SELECTION_INFORMATION_GAIN : iFeatureSelectionMethod = FEATURE_SELECTION_INFORMATION_GAIN : sFeatureSelectionMethod = " IG"
            Case FEATURE_SELECTION_CORRELATION : iFeatureSelectionMethod = FEATURE_SELECTION_CORRELATION : sFeatureSelectionMethod = " Cor"
            Case Else : iFeatureSelectionMethod = FEATURE_SELECTION_NONE : sFeatureSelectionMethod = ""
        End Select
    End Sub
    'Choose significant features (mark subsumed).  Note this only applies to the single training file so very similar code in SentiStrengthWekaPreClassify.prg
    Public Sub RemoveSubsumedFeatures(ByVal sInputArff As String, ByVal fAlpha As Double, ByVal iFeatureSelectionMethod As Integer, ByVal sOutputArff As String)
        Dim bSelectAttribute() As Boolean

        Dim fIG() As Double

        Dim iAttributeCount As Integer
        Dim iData(,) As Integer
        ' Starts as the total line count; the header and attribute lines are subtracted below, and
        ' the remainder is the row bound used to size the data matrix.
        Dim iDataCount As Integer = i_CountLinesInFile(sInputArff)
        Dim sAttributes() As String
        Dim sFeatureScoringMethod As String

        Dim swNew As New System.IO.StreamWriter(sOutputArff)
        Dim sr As New System.IO.StreamReader(sInputArff)
        ' The second argument True opens the log for appending, so repeated runs add to the same
        ' "<output name>work.log".
        Dim swLog As New System.IO.StreamWriter(s_ChopFileNameExtension(sOutputArff) & "work.log", True)
        ' The header is read past and handed the output writer, so the new file's header comes
        ' before the attribute lines written later.
        iDataCount -= i_PrintArffHeader(sr, swNew, True)

        LoadArffAttributes(sr, sAttributes, iAttributeCount)
        If iAttributeCount < 1 Then
            MsgBox("File seems to be empty! No attributes found!")
            sr.Close()
            swNew.Close()
            swLog.Close()
            Return
        End If
        ' Arrays are dimensioned with upper bounds, so index 0 in both dimensions goes unused and
        ' data is read into 1..iAttributeCount by 1..iDataCount.
        iDataCount -= iAttributeCount
        ReDim iData(iAttributeCount, iDataCount)

        LoadArffData(sr, iAttributeCount, iData, iDataCount)
        ' The reader is closed as soon as the data is in memory; every later step works on iData
        ' alone.
        sr.Close()
        Select Case iFeatureSelectionMethod
            Case FEATURE_SELECTION_INFORMATION_GAIN
                InformationGainBetweenAttributesAndClass(iData, iAttributeCount, iDataCount, fIG)
                sFeatureScoringMethod = "IG"
            Case FEATURE_SELECTION_CORRELATION
                CorrelationsBetweenAttributesAndClass(iData, iAttributeCount, iDataCount, fIG)
                sFeatureScoringMethod = "Cor"
        End Select
        ' fAlpha is the margin by which a covering feature must outscore a longer one before the
        ' longer one is dropped; with 0, any strictly higher score is enough.
        MarkSubsumedFeatures(fIG, sAttributes, iAttributeCount, fAlpha, sFeatureScoringMethod, swLog, bSelectAttribute)

        SaveSelectedArffAttributesAndData(iData, iDataCount, sAttributes, iAttributeCount, bSelectAttribute, swNew)

        swNew.Close()
        swLog.Close()
    End Sub
    ''' <summary>
    ''' Decides which features survive, setting bSelectAttribute(i) False for each one judged
    ''' redundant and logging the pair that caused it. First it splits each feature name into up to
    ''' five "~"-separated words. Next, working from the longest n-grams down to bigrams, it drops
    ''' an n-gram when an (n-1)-gram inside it scores more than fAlpha higher. Last, unless
    ''' wildcards are disabled, it drops a plain word when a higher-scoring stem such as "happ*"
    ''' covers it.
    ''' </summary>
    Public Sub MarkSubsumedFeatures(ByRef fIG() As Double, ByRef sAttributes() As String, ByVal iAttributeCount As Integer, ByVal fAlpha As Double, ByRef sFeatureScoringMethod As String, ByRef swLog As System.IO.StreamWriter, ByRef bSelectAttribute() As Boolean, Optional ByRef bUseStarAsWildcard As Boolean = True)
        ' Word slots 1 to 5 of each feature's n-gram; column 0 is left empty.
        Dim sNgram(iAttributeCount, 5) As String
        Dim iWordCountInNgram(iAttributeCount) As Integer
        Dim iMaxNgramWordCount As Integer
        Dim bContinueWChild As Boolean
        Dim i, j, [iN], jChildN, jParentN As Integer
        Dim iPos As Integer
        Dim sSplit() As String
        Dim sWord As String
        swLog.WriteLine("Attribute" & vbTab & "IG" & vbTab & "Words")
        ' The loop stops before iAttributeCount because the last attribute is the class and has no
        ' n-gram to split.
        For i = 1 To iAttributeCount - 1
            sWord = sAttributes(i)
            sSplit = sWord.Split(" "c)
            ' Attribute lines have the form "@attribute name type", so token 1 is the name; a name
            ' such as "not~very~good" then splits on "~" into three words.
            sWord = sSplit(1)
            sSplit = sWord.Split("~"c)
            iWordCountInNgram(i) = UBound(sSplit) + 1
            If iWordCountInNgram(i) > 5 Then
                ' A sixth word would overflow the five columns of sNgram, so the whole program
                ' stops here.
                MsgBox("N-gram to large! 5 is maximum: " & sAttributes(i), , sWord)
                End
            End If
            If iMaxNgramWordCount < iWordCountInNgram(i) Then iMaxNgramWordCount = iWordCountInNgram(i)
            For j = 0 To iWordCountInNgram(i) - 1
                sNgram(i, j + 1) = sSplit(j)
            Next
            swLog.WriteLine(sAttributes(i) & vbTab & Format(fIG(i), "0.000000") & vbTab & CStr(iWordCountInNgram(i)))
        Next
        ' Every attribute starts selected, the class at index iAttributeCount included, and is
        ' only ever switched off below.
        ReDim bSelectAttribute(iAttributeCount)
        For i = 1 To iAttributeCount
            bSelectAttribute(i) = True
        Next
        swLog.WriteLine()
        swLog.WriteLine("Attributes" & vbTab & sFeatureScoringMethod & vbTab & "Words" & vbTab & "Subsumed by" & vbTab & sFeatureScoringMethod & vbTab & "Words")

        ' Passes run from the longest n-gram length down to 2. An (n-1)-gram is only deselected in
        ' its own later pass, so every possible parent is still flagged True when pass n tests it.
        For [iN] = iMaxNgramWordCount To 2 Step -1
            For i = 1 To iAttributeCount - 1
                If iWordCountInNgram(i) = [iN] Then
                    For jParentN = 1 To iAttributeCount - 1
                        If i <> jParentN AndAlso iWordCountInNgram(jParentN) = [iN] - 1 Then
                            ' The child must score below the parent by more than fAlpha. For
                            ' example, with fAlpha 0.01 a child at 0.05 is dropped for a parent at
                            ' 0.07 but kept for a parent at 0.055.
                            If bSelectAttribute(jParentN) AndAlso fIG(i) < (fIG(jParentN) - fAlpha) Then
                                bContinueWChild = False
                                ' Looks for the first word of the child that equals the parent's
                                ' first word. Only this first occurrence is tried as the start of
                                ' the match.
                                For iPos = 1 To iWordCountInNgram(i)
                                    If sNgram(i, iPos) = sNgram(jParentN, 1) Then
                                        bContinueWChild = True
                                        Exit For
                                    End If
                                Next
                                ' The parent's n-1 words must fit inside the child from iPos
                                ' onward. For a trigram child and a bigram parent, iPos must be at
                                ' most 3-1 = 2.
                                If bContinueWChild AndAlso iPos <= (iWordCountInNgram(i) - (([iN] - 2))) Then
                                    For jChildN = 2 To [iN] - 1
                                        ' Compares the parent's remaining words with the words
                                        ' that follow iPos in the child. For the child
                                        ' not~very~good and the parent very~good, the match is
                                        ' found at iPos 2 and child word 3 "good" equals parent
                                        ' word 2, so the trigram is dropped. The parent not~good
                                        ' fails here because "very" is not "good".
                                        If sNgram(i, iPos + jChildN - 1) <> sNgram(jParentN, jChildN) Then
                                            bContinueWChild = False
                                            Exit For
                                        End If
                                    Next
                                    If bContinueWChild Then
                                        bSelectAttribute(i) = False
                                        swLog.WriteLine(sAttributes(i) & vbTab & Format(fIG(i), "0.000000") & vbTab & CStr(iWordCountInNgram(i)) & vbTab & sAttributes(jParentN) & vbTab & Format(fIG(jParentN), "0.000000") & vbTab & CStr(iWordCountInNgram(jParentN)))
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Next

        'Word~* word* etc
        If Not bUseStarAsWildcard Then Return
        Dim sStartOfWord As String
        ' Only single words without a "*" can be dropped here; wildcard stems themselves are never
        ' removed by this loop.
        For i = 1 To iAttributeCount - 1
            If iWordCountInNgram(i) = 1 Then
                If sNgram(i, 1).IndexOf("*") < 0 Then
                    For j = 1 To iAttributeCount - 1
                        If bSelectAttribute(j) Then
                            If i <> j Then
                                If iWordCountInNgram(j) = 1 Then
                                    ' The test "> 0" demands at least one character before the
                                    ' "*", so the stem compared below is never empty.
                                    If sNgram(j, 1).IndexOf("*") > 0 Then
                                        If fIG(i) < (fIG(j) - fAlpha) Then
                                            sStartOfWord = sNgram(j, 1).Substring(0, sNgram(j, 1).IndexOf("*"))
                                            ' The length check stops Substring from throwing when
                                            ' the stem is longer than the word. For example, the
                                            ' stem "happ" from "happ*" matches "happy" and
                                            ' "happen", and each is dropped if it scores more than
                                            ' fAlpha below the stem.
                                            If sStartOfWord.Length <= sNgram(i, 1).Length AndAlso sNgram(i, 1).Substring(0, sStartOfWord.Length) = sStartOfWord Then
                                                bSelectAttribute(i) = False
                                                swLog.WriteLine(sAttributes(i) & vbTab & Format(fIG(i), "0.000000") & vbTab & CStr(iWordCountInNgram(i)) & vbTab & sAttributes(j) & vbTab & Format(fIG(j), "0.000000") & vbTab & CStr(iWordCountInNgram(j)))
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Multi-dataset form of the top-N selection: correlation is computed over four data matrices
    ''' together, with bUseDataRow choosing the rows that take part. The information-gain option is
    ''' not available here and ends the program after a message.
    ''' </summary>
    Public Sub SelectAttributesToKeep_Multi(ByRef sAttributes() As String, ByRef iData1(,) As Integer, ByRef iData2(,) As Integer, ByRef iData3(,) As Integer, ByRef iData4(,) As Integer, ByRef bUseDataRow() As Boolean, ByRef iDataCount1 As Integer, ByRef iDataCount2 As Integer, ByRef iDataCount3 As Integer, ByRef iDataCount4 As Integer, ByRef iDataCountAll As Integer, ByVal iAttributesCount As Integer, ByVal iFeaturesToSelect As Integer, ByVal iFeatureSelectionMethod As Integer, ByRef bUseAttribute() As Boolean, ByRef frmForm As Form)
        Dim fIG() As Double
        ' The form's caption serves as a progress display; the original title is saved so it can
        ' be restored at the end. DoEvents lets the new caption repaint before each long
        ' calculation.
        Dim sTitle As String = frmForm.Text

        Select Case iFeatureSelectionMethod
            Case FEATURE_SELECTION_INFORMATION_GAIN
                frmForm.Text = sTitle + " Calculating information gain"
                Application.DoEvents()
                MsgBox("Not done, sorry.")
                End
            Case FEATURE_SELECTION_CORRELATION
                frmForm.Text = sTitle + " Calculating correlation"
                Application.DoEvents()
                CorrelationsBetweenAttributesAndClass_Multi(iData1, iData2, iData3, iData4, iAttributesCount, iDataCount1, iDataCount2, iDataCount3, iDataCount4, iDataCountAll, bUseDataRow, fIG)
        End Select

        frmForm.Text = sTitle + " Selecting top " & CStr(iFeaturesToSelect) & " features"
        Application.DoEvents()
        SelectTopNAttributes(fIG, sAttributes, iAttributesCount, iFeaturesToSelect, iFeatureSelectionMethod, bUseAttribute)
        frmForm.Text = sTitle
    End Sub
    ''' <summary>
    ''' Single-dataset form of the top-N selection. Only the rows flagged in bUseDataRow count
    ''' towards correlation, while information gain is computed over all iDataCount rows.
    ''' </summary>
    Public Sub SelectAttributesToKeep(ByRef sAttributes() As String, ByRef iData(,) As Integer, ByRef bUseDataRow() As Boolean, ByVal iDataCount As Integer, ByVal iAttributesCount As Integer, ByVal iFeaturesToSelect As Integer, ByVal iFeatureSelectionMethod As Integer, ByRef bUseAttribute() As Boolean, ByRef frmForm As frmSentiStrengthMain)
        Dim fIG() As Double
        Dim sTitle As String = frmForm.Text
        Select Case iFeatureSelectionMethod
            Case FEATURE_SELECTION_INFORMATION_GAIN
                frmForm.Text = sTitle + " Calculating information gain"
                Application.DoEvents()
                InformationGainBetweenAttributesAndClass(iData, iAttributesCount, iDataCount, fIG)
            Case FEATURE_SELECTION_CORRELATION
                frmForm.Text = sTitle + " Calculating correlation"
                Application.DoEvents()
                CorrelationsBetweenAttributesAndClass(iData, iAttributesCount, iDataCount, bUseDataRow, fIG)
        End Select

        frmForm.Text = sTitle + " Selecting top " & CStr(iFeaturesToSelect) & " features"
        Application.DoEvents()
        SelectTopNAttributes(fIG, sAttributes, iAttributesCount, iFeaturesToSelect, iFeatureSelectionMethod, bUseAttribute)
        frmForm.Text = sTitle
    End Sub
    ''' <summary>
    ''' Reads an ARFF file, keeps the top iFeaturesToSelect features, and writes them to
    ''' sOutputArff. When both parallel paths are given, it then copies the same columns from a
    ''' second ARFF, so that the training and test files end up with matching attributes.
    ''' </summary>
    Public Sub MakeArffWithTopNFeatures(ByRef sInputArff As String, ByVal iFeaturesToSelect As Integer, ByVal iFeatureSelectionMethod As Integer, ByRef sOutputArff As String, ByRef sInputParallelArff As String, ByRef sOutputParallelArff As String, ByRef frmForm As Form)
        frmForm.Text = "Reading " & sInputArff
        Application.DoEvents()

        Dim bSelectAttribute() As Boolean
        Dim fIG() As Double

        Dim iAttributeCount As Integer
        Dim iData(,) As Integer
        Dim iDataCount As Integer = i_CountLinesInFile(sInputArff)
        Dim sAttributes() As String

        Dim sr As New System.IO.StreamReader(sInputArff)
        Dim swNew As New System.IO.StreamWriter(sOutputArff)
        iDataCount -= i_PrintArffHeader(sr, swNew, True)

        LoadArffAttributes(sr, sAttributes, iAttributeCount)
        If iAttributeCount < 1 Then
            MsgBox("File seems to be empty! No attributes found!" & vbCrLf & sInputArff)
            sr.Close()
            swNew.Close()
            Return
        End If

        iDataCount -= iAttributeCount
        ' Dimensioning attributes by rows can need a very large block of memory; if this fails,
        ' the program reports the sizes and ends instead of carrying on.
        Try
            ReDim iData(iAttributeCount, iDataCount)
        Catch ex As Exception
            MsgBox("Fatal error. Too much data to process: " & CStr(iAttributeCount) & " attributes and " & CStr(iDataCount) & " rows of data." & vbCrLf & ex.Message, , "Possible to get round this problem but would be very slow")
            End
        End Try

        LoadArffData(sr, iAttributeCount, iData, iDataCount)
        sr.Close()
        Select Case iFeatureSelectionMethod
            Case FEATURE_SELECTION_INFORMATION_GAIN
                frmForm.Text = "Calculating information gain for " & sInputArff
                Application.DoEvents()
                InformationGainBetweenAttributesAndClass(iData, iAttributeCount, iDataCount, fIG)
            Case FEATURE_SELECTION_CORRELATION
                frmForm.Text = "Calculating correlation for " & sInputArff
                Application.DoEvents()
                CorrelationsBetweenAttributesAndClass(iData, iAttributeCount, iDataCount, fIG)
        End Select
        frmForm.Text = "Selecting top " & CStr(iFeaturesToSelect) & " features for " & sInputArff
        Application.DoEvents()
        ' bSelectAttribute is filled from the first file only and is reused unchanged for the
        ' parallel file below.
        SelectTopNAttributes(fIG, sAttributes, iAttributeCount, iFeaturesToSelect, iFeatureSelectionMethod, bSelectAttribute)

        frmForm.Text = "Saving top " & CStr(iFeaturesToSelect) & " features from " & sInputArff
        Application.DoEvents()
        SaveSelectedArffAttributesAndData(iData, iDataCount, sAttributes, iAttributeCount, bSelectAttribute, swNew)
        swNew.Close()

        ' The parallel file is filtered by attribute position with the first file's selection
        ' array, so it must declare the same attributes in the same order; a larger attribute
        ' count would index past the end of bSelectAttribute.
        If sInputParallelArff <> "" AndAlso sOutputParallelArff <> "" Then
            iDataCount = i_CountLinesInFile(sInputParallelArff)
            sr = New System.IO.StreamReader(sInputParallelArff)
            swNew = New System.IO.StreamWriter(sOutputParallelArff)
            iDataCount -= i_PrintArffHeader(sr, swNew, True)

            iAttributeCount = 0
            LoadArffAttributes(sr, sAttributes, iAttributeCount)
            If iAttributeCount < 1 Then
                MsgBox("File seems to be empty! No attributes found!" & vbCrLf & sInputParallelArff)
                sr.Close()
                swNew.Close()
                Return
            End If
            iDataCount -= iAttributeCount
            ReDim iData(iAttributeCount, iDataCount)

            LoadArffData(sr, iAttributeCount, iData, iDataCount)
            sr.Close()
            SaveSelectedArffAttributesAndData(iData, iDataCount, sAttributes, iAttributeCount, bSelectAttribute, swNew)
            swNew.Close()
        End If
    End Sub
    ''' <summary>
    ''' SVMlight version of the top-N filter. SVMlight data carries no attribute names, so
    ''' sAttributes stays Nothing; SelectTopNAttributes then takes its nameless path, and the output
    ''' keeps the original feature numbers.
    ''' </summary>
    Public Sub MakeSVMLightWithTopNFeatures(ByVal sInputSVMLight As String, ByVal iFeaturesToSelect As Integer, ByVal iFeatureSelectionMethod As Integer, ByVal sOutputSVMLight As String)
        Dim bSelectAttribute() As Boolean
        Dim fIG() As Double

        Dim iAttributeCount As Integer
        Dim iData(,) As Integer
        Dim iDataCount As Integer
        Dim sAttributes() As String


        LoadSVMLightData(sInputSVMLight, iData, iDataCount, iAttributeCount)
        If iAttributeCount < 1 OrElse iDataCount < 1 Then
            MsgBox("File seems to be empty! No attributes/data found!")
            Return
        End If
        Select Case iFeatureSelectionMethod
            Case FEATURE_SELECTION_CORRELATION : CorrelationsBetweenAttributesAndClass(iData, iAttributeCount, iDataCount, fIG)
            Case FEATURE_SELECTION_INFORMATION_GAIN : InformationGainBetweenAttributesAndClass(iData, iAttributeCount, iDataCount, fIG)
            ' Any method code other than correlation or information gain ends the program here,
            ' since no scores would exist to rank.
            Case Else
                MsgBox("MakeSVMLightWithTopNFeatures System error!")
                End
        End Select
        SelectTopNAttributes(fIG, sAttributes, iAttributeCount, iFeaturesToSelect, iFeatureSelectionMethod, bSelectAttribute)

        SaveSelectedSVMLightAttributesAndData(iData, iAttributeCount, iDataCount, bSelectAttribute, sOutputSVMLight)
    End Sub
    ''' <summary>
    ''' Ranks the features by score and marks the top iFeaturesToSelect of them, plus the class, in
    ''' bSelectAttribute. For information gain it takes the highest scores. For correlation it takes
    ''' the highest first and then alternates between the most negative remaining and the next most
    ''' positive, so that strong predictors of both signs are kept.
    ''' </summary>
    Public Sub SelectTopNAttributes(ByRef fFeatureScore() As Double, ByRef sAttributes() As String, ByVal iAttributeCount As Integer, ByVal iFeaturesToSelect As Integer, ByVal iFeatureSelectionMethod As Integer, ByRef bSelectAttribute() As Boolean)
        Dim iIndex() As Integer
        ReDim iIndex(iAttributeCount)
        Dim i As Integer
        Dim bAttributeIsWordBigramTrigram As Boolean
        Dim bHaveSelectedAnNgramAlready As Boolean = False
        ' iIndex starts as the identity mapping, 1..iAttributeCount.
        For i = 1 To iAttributeCount
            iIndex(i) = i
        Next
        ' Only positions 1 to count-1 are sorted, leaving the class last. Afterwards iIndex(1)
        ' holds the attribute with the highest score and iIndex(iAttributeCount-1) the one with
        ' the lowest.
        QuickSortNumbersDescendingViaIndex(fFeatureScore, iIndex, 1, iAttributeCount - 1)
        ReDim bSelectAttribute(iAttributeCount)
        ' The class is always kept, even when no features are requested.
        bSelectAttribute(iAttributeCount) = True
        If iFeaturesToSelect < 1 Then
            Return
        Else
            ' The top-ranked feature is always taken first, whatever the method; if it is a Words,
            ' Bigrams or Trigrams attribute, that counts as the one n-gram allowed by the
            ' correlation branch.
            bSelectAttribute(iIndex(1)) = True
            iFeaturesToSelect -= 1
            bHaveSelectedAnNgramAlready = sAttributes IsNot Nothing AndAlso b_AttributeIsWordsBigramsOrTrigrams(sAttributes, iIndex(1))
        End If

        Select Case iFeatureSelectionMethod
            Case FEATURE_SELECTION_CORRELATION
                If sAttributes Is Nothing Then
                    'select from top
                    For i = 2 To iAttributeCount - 1
                        If iFeaturesToSelect < 1 Then
                            Exit For
                        Else
                            ' Takes the lowest remaining score before the next highest. For
                            ' example, with 5 features ranked A>B>C>D>E and 3 requested, the picks
                            ' are A, then E, then B.
                            bSelectAttribute(iIndex(iAttributeCount - i + 1)) = True
                            iFeaturesToSelect -= 1
                        End If
                        If iFeaturesToSelect < 1 Then
                            Exit For
                        Else
                            bSelectAttribute(iIndex(i)) = True
                            iFeaturesToSelect -= 1
                        End If
                    Next
                Else
                    'select from top
                    For i = 2 To iAttributeCount - 1
                        If iFeaturesToSelect < 1 Then
                            Exit For
                        Else
                            'don't worry about selecting lots of words, just bigrams - ensure bigrams etc are selected
                            bAttributeIsWordBigramTrigram = b_AttributeIsWordsBigramsOrTrigrams(sAttributes, iIndex(iAttributeCount - i + 1))
                            If bAttributeIsWordBigramTrigram Then
                                If Not bHaveSelectedAnNgramAlready Then
                                    bSelectAttribute(iIndex(iAttributeCount - i + 1)) = True
                                    iFeaturesToSelect -= 1
                                    bHaveSelectedAnNgramAlready = True
                                End If
                            Else
                                bSelectAttribute(iIndex(iAttributeCount - i + 1)) = True
                                iFeaturesToSelect -= 1
                            End If
                        End If
                        If iFeaturesToSelect < 1 Then
                            Exit For
                        Else
                            bAttributeIsWordBigramTrigram = b_AttributeIsWordsBigramsOrTrigrams(sAttributes, iIndex(i))
                            If bAttributeIsWordBigramTrigram Then
                                If Not bHaveSelectedAnNgramAlready Then
                                    bSelectAttribute(iIndex(i)) = True
                                    iFeaturesToSelect -= 1
                                    bHaveSelectedAnNgramAlready = True
                                End If
                            Else
                                bSelectAttribute(iIndex(i)) = True
                                iFeaturesToSelect -= 1
                            End If
                        End If
                    Next
                End If
            Case FEATURE_SELECTION_INFORMATION_GAIN
                'select from top
                For i = 2 To iAttributeCount - 1
                    If iFeaturesToSelect < 1 Then
                        Exit For
                    Else
                        bSelectAttribute(iIndex(i)) = True
                        iFeaturesToSelect -= 1
                    End If
                Next
            Case Else
                MsgBox("System error! Selecting features without feature selection method!", , "SelectTopNAttributes")
                End
        End Select
    End Sub

    ''' <summary>
    ''' Tells SelectTopNAttributes whether an attribute is one of the Words, Bigrams or Trigrams
    ''' attributes, so that only one of them is kept.
    ''' </summary>
    Private Function b_AttributeIsWordsBigramsOrTrigrams(ByRef sAttributes() As String, ByVal iAttribute As Integer) As Boolean
        ' The name is the second word of the stored "@attribute Name type" line; the match is
        ' exact and case-sensitive.
        Dim sInitialAttributeName As String = sAttributes(iAttribute).Split(" "c)(1)
        Select Case sInitialAttributeName
            Case "Words", "Bigrams", "Trigrams" : Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Writes each attribute's correlation with the class to a text file. The header pass is handed
    ''' the same writer, so anything it writes comes before the score list.
    ''' </summary>
    Public Sub CorrelationBetweenFeaturesAndClass(ByVal sArffFile As String, ByVal sOutputTextFile As String)
        Dim fCOR() As Double
        Dim iAttributeCount As Integer
        Dim iData(,) As Integer
        Dim iDataCount As Integer = i_CountLinesInFile(sArffFile)
        Dim sAttributes() As String

        Dim sw As New System.IO.StreamWriter(sOutputTextFile)
        Dim sr As New System.IO.StreamReader(sArffFile)
        iDataCount -= i_PrintArffHeader(sr, sw, True)

        LoadArffAttributes(sr, sAttributes, iAttributeCount)
        iDataCount -= iAttributeCount
        ReDim iData(iAttributeCount, iDataCount)

        LoadArffData(sr, iAttributeCount, iData, iDataCount)
        sr.Close()

        CorrelationsBetweenAttributesAndClass(iData, iAttributeCount, iDataCount, fCOR)
        PrintAttributeValues(fCOR, iDataCount, sAttributes, iAttributeCount, sw)
        sw.Close()
    End Sub
    ''' <summary>
    ''' Information-gain counterpart of CorrelationBetweenFeaturesAndClass, with the same read
    ''' sequence and the same output layout.
    ''' </summary>
    Public Sub CalculateInformationGainOfFeatures(ByVal sArffFile As String, ByVal sOutputTextFile As String)
        Dim fIG() As Double

        Dim iAttributeCount As Integer
        Dim iData(,) As Integer
        Dim iDataCount As Integer = i_CountLinesInFile(sArffFile)
        Dim sAttributes() As String

        Dim sw As New System.IO.StreamWriter(sOutputTextFile)
        Dim sr As New System.IO.StreamReader(sArffFile)

        iDataCount -= i_PrintArffHeader(sr, sw, True)

        LoadArffAttributes(sr, sAttributes, iAttributeCount)
        iDataCount -= iAttributeCount
        ReDim iData(iAttributeCount, iDataCount)

        LoadArffData(sr, iAttributeCount, iData, iDataCount)
        sr.Close()

        InformationGainBetweenAttributesAndClass(iData, iAttributeCount, iDataCount, fIG)
        PrintAttributeValues(fIG, iDataCount, sAttributes, iAttributeCount, sw)
        sw.Close()
    End Sub
    ''' <summary>
    ''' Writes one SVMlight line per row: the class value, then "index:value" for each selected
    ''' feature whose value is above zero. Original attribute numbers are kept, so indices stay
    ''' ascending. For example, class 2 with features 3 and 7 holding 1 and 2 becomes "2 3:1 7:2 ".
    ''' </summary>
    Public Sub SaveSelectedSVMLightAttributesAndData(ByRef iData(,) As Integer, ByRef iAttributeCount As Integer, ByRef iDataCount As Integer, ByRef bSelectAttribute() As Boolean, ByRef sSVMlightFile As String)
        Dim iLine As Integer
        Dim iAttribute As Integer

        Dim sw As New System.IO.StreamWriter(sSVMlightFile)

        For iLine = 1 To iDataCount
            sw.Write(iData(iAttributeCount, iLine) & " ")
            ' Zero and negative values are left out, since the sparse format treats missing
            ' features as absent.
            For iAttribute = 1 To iAttributeCount - 1
                If bSelectAttribute(iAttribute) AndAlso iData(iAttribute, iLine) > 0 Then sw.Write(CStr(iAttribute) & ":" & iData(iAttribute, iLine) & " ")
            Next
            sw.WriteLine()
        Next
        sw.Close()
    End Sub
    Public Sub SaveSelectedArffAttributesAndData(ByRef iData(,) As Integer, ByRef iDataCount As Integer, ByRef sAttributes() As String, ByRef iAttributeCount As Integer, ByRef bSelectAttribute() As Boolean, ByRef swNew As System.IO.StreamWriter)
        Dim iLine As Integer
        Dim iAttribute As Integer
        Dim iClass As Integer
        ' Declarations are written in their original order. iClass ends as the last selected
        ' index, which is iAttributeCount when SelectTopNAttributes made the selection.
        For iAttribute = 1 To iAttributeCount
            If bSelectAttribute(iAttribute) Then
                swNew.WriteLine(sAttributes(iAttribute))
                iClass = iAttribute
            End If
        Next
        swNew.WriteLine("@data")
        For iLine = 1 To iDataCount
            ' Each data line lists the selected features before iClass separated by ", ", and ends
            ' with the class value, so it has the same column order as the declarations above.
            For iAttribute = 1 To iClass - 1
                If bSelectAttribute(iAttribute) Then
                    swNew.Write(CStr(iData(iAttribute, iLine)) & ", ")
                End If
            Next
            swNew.WriteLine(CStr(iData(iClass, iLine)))
        Next
    End Sub
End Module
