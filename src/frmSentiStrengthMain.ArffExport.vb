Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Toggles the item. Checking it clears the other three export types, so at most one is ever
    ''' checked. Unchecking it leaves none checked, which i_ExportArffClassType reads as
    ''' CLASSIFY_POS_NEG.
    ''' </summary>
    Private Sub mnuExportArffAsBinary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportArffAsBinary.Click
        mnuExportArffAsBinary.Checked = Not mnuExportArffAsBinary.Checked
        If mnuExportArffAsBinary.Checked = True Then
            mnuExportARFFAsTrinary.Checked = False
            mnuExportARFFAsScale.Checked = False
            mnuExportARFFAsScaleTripAdvisor.Checked = False
        End If
    End Sub

    ' mnuExportAsTrinary sits in no menu; clicking it acts on mnuExportARFFAsTrinary.
    Private Sub mnuExportARFFAsTrinary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportARFFAsTrinary.Click, mnuExportAsTrinary.Click
        ' Same toggle rule as the binary item. Checking it clears binary, scale and TripAdvisor.
        mnuExportARFFAsTrinary.Checked = Not mnuExportARFFAsTrinary.Checked
        If mnuExportARFFAsTrinary.Checked = True Then
            mnuExportArffAsBinary.Checked = False
            mnuExportARFFAsScale.Checked = False
            mnuExportARFFAsScaleTripAdvisor.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' One handler serves three independent options. It flips only the item that was clicked, and
    ''' the cast means every handled item must be a MenuItem. ExportNgramsOfChosenFile and
    ''' mnuExportAllAsArff read the checked states when they run.
    ''' </summary>
    Private Sub mnuIncludeOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuIncludeEmoticons.Click, mnuIncludeNonstandardPunctuation.Click, mnuIncludeCorrectedSpellings.Click
        CType(sender, MenuItem).Checked = Not CType(sender, MenuItem).Checked
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order, and the first checked item wins. With none checked the
    ''' result is CLASSIFY_POS_NEG, which later makes two output files (_pos and _neg) instead of
    ''' one.
    ''' </summary>
    Private Function i_ExportArffClassType() As Integer
        If mnuExportArffAsBinary.Checked Then Return CLASSIFY_BINARY
        If mnuExportARFFAsTrinary.Checked Then Return CLASSIFY_TRINARY
        If mnuExportARFFAsScale.Checked Then Return CLASSIFY_SCALE
        If mnuExportARFFAsScaleTripAdvisor.Checked Then Return CLASSIFY_TRIPADVISOR
        Return CLASSIFY_POS_NEG
    End Function

    ''' <summary>
    ''' The dialog title names the column layout that b_ReadArffClassOfLine expects for the current
    ''' class type. Callers use ofdOpenFile.FileName only when this returns True, which happens only
    ''' on OK.
    ''' </summary>
    Private Function b_ChooseTextFileToExport() As Boolean
        SetFileDialogsToArff(False)
        If i_ExportArffClassType() = CLASSIFY_POS_NEG Then
            ofdOpenFile.Title = "Text file, lines positive<tab>negative<tab>text (no Export as option checked), or cancel"
        Else
            ofdOpenFile.Title = "Text file, lines rating<tab>text, or cancel"
        End If
        Return ofdOpenFile.ShowDialog = Windows.Forms.DialogResult.OK
    End Function

    Private Sub mnuExportForDataMining_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportForDataMining.Click
        If Not b_ChooseTextFileToExport() Then Exit Sub
        StartWork("Exporting...")
        ' The output base is the input path without its extension plus "_emotionWords". The
        ' returned string lists every file written, one per line.
        Dim sFiles As String = ExportEmotionWordsAsArff(ofdOpenFile.FileName, i_ExportArffClassType(), s_ChopFileNameExtension(ofdOpenFile.FileName) & "_emotionWords")
        EndWork()
        MsgBox("Finished! ARFF saved to" & vbCrLf & sFiles)
    End Sub

    Private Sub mnuExportTermsForDataMining_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportTermsForDataMining.Click
        ' Equal minimum and maximum sizes give one n-gram length per file.
        ExportNgramsOfChosenFile(1, 1, "_words")
    End Sub

    Private Sub mnuExportBigramsForDataMining_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportBigramsForDataMining.Click
        ExportNgramsOfChosenFile(2, 2, "_bigrams")
    End Sub

    Private Sub mnuExportTrigramsForDataMining_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportTrigramsForDataMining.Click
        ExportNgramsOfChosenFile(3, 3, "_trigrams")
    End Sub

    ''' <summary>
    ''' Shared path for the single-size menu items. The class type and include options are read when
    ''' the export starts, not when the dialog opens.
    ''' </summary>
    Private Sub ExportNgramsOfChosenFile(ByVal iMinN As Integer, ByVal iMaxN As Integer, ByVal sSuffix As String)
        If Not b_ChooseTextFileToExport() Then Exit Sub
        StartWork("Exporting...")
        Dim sFiles As String = ExportNgramsAsArff(ofdOpenFile.FileName, iMinN, iMaxN, i_ExportArffClassType(), mnuIncludeEmoticons.Checked, mnuIncludeNonstandardPunctuation.Checked, mnuIncludeCorrectedSpellings.Checked, s_ChopFileNameExtension(ofdOpenFile.FileName) & sSuffix)
        EndWork()
        MsgBox("Finished! ARFF saved to" & vbCrLf & sFiles)
    End Sub

    Private Sub mnuExportAllAsArff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportAllAsArff.Click
        Dim sFiles As String = ""
        ' The dialog repeats until it is cancelled. Each chosen text file adds its four n-gram
        ' ARFFs (eight for CLASSIFY_POS_NEG) to the list. The message shows only if at least one
        ' file was exported.
        Do
            If Not b_ChooseTextFileToExport() Then Exit Do
            StartWork("Exporting...")
            sFiles &= ExportAllNgramArffs(ofdOpenFile.FileName, i_ExportArffClassType(), mnuIncludeEmoticons.Checked, mnuIncludeNonstandardPunctuation.Checked, mnuIncludeCorrectedSpellings.Checked)
            EndWork()
        Loop
        If sFiles <> "" Then MsgBox("Finished! ARFF files" & vbCrLf & sFiles)
    End Sub

    ''' <summary>
    ''' The words, bigrams and trigrams files of the text file, then one with all three (1-3grams).
    ''' </summary>
    Public Function ExportAllNgramArffs(ByVal sInputFile As String, ByVal iClassType As Integer, ByVal bIncludeEmoticons As Boolean, ByVal bIncludeNonstandardPunctuation As Boolean, ByVal bIncludeCorrectedSpellings As Boolean) As String
        Dim sBase As String = s_ChopFileNameExtension(sInputFile)
        Dim sFiles As String = ""
        ' Index 0 is left empty so that the index equals the n-gram size in the loop below.
        Dim sSuffix() As String = {"", "_words", "_bigrams", "_trigrams"}
        Dim iSize As Integer
        For iSize = 1 To 3
            sFiles &= ExportNgramsAsArff(sInputFile, iSize, iSize, iClassType, bIncludeEmoticons, bIncludeNonstandardPunctuation, bIncludeCorrectedSpellings, sBase & sSuffix(iSize))
        Next
        ' The combined file reads the input again and builds its own columns from words, bigrams
        ' and trigrams together.
        Return sFiles & ExportNgramsAsArff(sInputFile, 1, 3, iClassType, bIncludeEmoticons, bIncludeNonstandardPunctuation, bIncludeCorrectedSpellings, sBase & "_1-3grams")
    End Function

    ''' <summary>
    ''' Each text of the file becomes a dense ARFF row: the count of each lookup table term
    ''' (DetectEmotionInText2's per-term counts), then the class. Returns the files written.
    ''' </summary>
    Public Function ExportEmotionWordsAsArff(ByVal sInputFile As String, ByVal iClassType As Integer, ByVal sArffFileBase As String) As String
        Dim swArff() As IO.StreamWriter
        Dim sClass() As String
        Dim sText As String = ""
        Dim sTagged As String
        Dim sRationale As String = ""
        Dim sTranslation As String = ""
        Dim iPositive, iNegative As Integer
        Dim iFreq() As Integer

        ' This must run before igEmotionWordCount and sgEmotionWord are read for the header.
        InitialiseGlobalVariablesNeededForEmotionDetection()
        Dim sFiles As String = s_WriteArffHeaders(sArffFileBase, iClassType, sgEmotionWord, igEmotionWordCount, swArff)
        Dim srIn As New IO.StreamReader(sInputFile)
        Dim sLine As String = srIn.ReadLine
        Do While Not sLine Is Nothing
            If b_ReadArffClassOfLine(sLine, iClassType, sClass, sText) Then
                ' A new array is allocated for each text, so counts start at zero. Index 0 is
                ' unused, and terms fill 1 to igEmotionWordCount.
                ReDim iFreq(igEmotionWordCount)
                sTagged = s_TagAndTranslate(sText)
                DetectEmotionInText2(sTagged, iPositive, iNegative, sRationale, sTranslation, iFreq)
                ' The same counts go to every open file; only the class value differs between
                ' them.
                WriteArffRow(swArff, iFreq, igEmotionWordCount, sClass)
            End If
            sLine = srIn.ReadLine
        Loop
        srIn.Close()
        CloseArffFiles(swArff)
        Return sFiles
    End Function

    ''' <summary>
    ''' Each text of the file becomes a dense ARFF row: the count of each n-gram of iMinN to iMaxN
    ''' terms (GetWordList per sentence, terms joined with ~), then the number of n-grams of each
    ''' length (attributes Words, Bigrams, Trigrams), then the class. Returns the files written.
    ''' </summary>
    Public Function ExportNgramsAsArff(ByVal sInputFile As String, ByVal iMinN As Integer, ByVal iMaxN As Integer, ByVal iClassType As Integer, _
                                       ByVal bIncludeEmoticons As Boolean, ByVal bIncludeNonstandardPunctuation As Boolean, ByVal bIncludeCorrectedSpellings As Boolean, _
                                       ByVal sArffFileBase As String) As String
        Dim iTextGram()() As Integer
        Dim iTextGramCount() As Integer
        Dim iTextLength(,) As Integer
        Dim sTextClass(,) As String
        Dim iTexts As Integer
        Dim iGram() As Integer
        Dim iGrams As Integer
        Dim iWordID() As Integer
        Dim iWordTotal As Integer
        Dim sClass() As String
        Dim sText As String = ""
        Dim sTagged As String
        Dim sGram As String
        Dim iStart, iEnd, iSize, i, j, k As Integer

        InitialiseGlobalVariablesNeededForEmotionDetection()
        ' The vocabulary is set up before any n-gram is added, because gram IDs come from it
        ' below.
        InitialiseVocabulary("", , , , False)
        ' Per-text arrays start with room for 100 texts. Index 0 is unused.
        ReDim iTextGram(100)
        ReDim iTextGramCount(100)
        ReDim iTextLength(3, 100)
        ReDim sTextClass(2, 100)
        Dim srIn As New IO.StreamReader(sInputFile)
        Dim sLine As String = srIn.ReadLine
        Do While Not sLine Is Nothing
            If b_ReadArffClassOfLine(sLine, iClassType, sClass, sText) Then
                iTexts += 1
                ' Capacity doubles when it runs out: text 101 grows the arrays to 202. ReDim
                ' Preserve may change only the last dimension, which is why texts sit in the last
                ' index of the 2-D arrays.
                If iTexts > UBound(iTextGramCount) Then
                    ReDim Preserve iTextGram(iTexts * 2)
                    ReDim Preserve iTextGramCount(iTexts * 2)
                    ReDim Preserve iTextLength(3, iTexts * 2)
                    ReDim Preserve sTextClass(2, iTexts * 2)
                End If
                sTextClass(1, iTexts) = sClass(1)
                sTextClass(2, iTexts) = sClass(2)
                sTagged = s_TagAndTranslate(sText)
                ' A new array is needed for each text, because iTextGram(iTexts) keeps a reference
                ' to it. Reusing one array would make every text share the same list.
                ReDim iGram(100)
                iGrams = 0
                iStart = 0
                ' N-grams stay within a sentence.
                Do While iStart < sTagged.Length
                    ' "<br>" marks sentence breaks in the tagged text. Without one, the sentence
                    ' runs to the end of the text.
                    iEnd = sTagged.IndexOf("<br>", iStart)
                    If iEnd < 0 Then iEnd = sTagged.Length
                    iWordTotal = 0
                    GetWordList(sTagged, iStart, iEnd, iWordID, iWordTotal, bIncludeEmoticons, bIncludeNonstandardPunctuation, bIncludeCorrectedSpellings)
                    For iSize = iMinN To iMaxN
                        ' A sentence of 4 words with size 2 gives i = 1 to 3, which is three
                        ' bigrams. With fewer words than iSize, the loop does not run.
                        For i = 1 To iWordTotal - iSize + 1
                            sGram = sgVocab(iWordID(i))
                            For j = 1 To iSize - 1
                                ' Terms are joined with "~", so the words not and good make the
                                ' gram "not~good".
                                sGram &= "~" & sgVocab(iWordID(i + j))
                            Next j
                            iGrams += 1
                            If iGrams > UBound(iGram) Then ReDim Preserve iGram(iGrams * 2)
                            ' The same gram string gets the same ID in every text, which lets
                            ' texts share a column.
                            iGram(iGrams) = i_FindWordInVocabularyOrAddIt(sGram, 1)
                            ' For one 4-word sentence, sizes 1 to 3 add 4, 3 and 2 to the Words,
                            ' Bigrams and Trigrams counts.
                            iTextLength(iSize, iTexts) += 1
                        Next i
                    Next iSize
                    ' Steps past the 4 characters of "<br>". A text ending in "<br>" sets iStart
                    ' to the length, which ends the loop.
                    iStart = iEnd + 4
                Loop
                iTextGram(iTexts) = iGram
                iTextGramCount(iTexts) = iGrams
            End If
            sLine = srIn.ReadLine
        Loop
        srIn.Close()

        ' Columns in order of first use, then one length column per n.
        Dim iColumnOfGram(igVocabTotalWords) As Integer
        ' iColumnOfGram is sized after all grams were added, so every gram ID fits. A value of 0
        ' means the gram has no column yet, and columns start at 1. The 3 extra names leave room
        ' for up to three length columns.
        Dim sColumnName(igVocabTotalWords + 3) As String
        Dim iColumns As Integer
        For k = 1 To iTexts
            For i = 1 To iTextGramCount(k)
                If iColumnOfGram(iTextGram(k)(i)) = 0 Then
                    iColumns += 1
                    iColumnOfGram(iTextGram(k)(i)) = iColumns
                    sColumnName(iColumns) = sgVocab(iTextGram(k)(i))
                End If
            Next i
        Next k
        Dim sLengthName() As String = {"", "Words", "Bigrams", "Trigrams"}
        ' Length columns follow the gram columns. With iMinN 1, iMaxN 3 and 50 gram columns, the
        ' length columns are 51 Words, 52 Bigrams and 53 Trigrams.
        For iSize = iMinN To iMaxN
            sColumnName(iColumns + iSize - iMinN + 1) = sLengthName(iSize)
        Next iSize
        Dim iValues As Integer = iColumns + iMaxN - iMinN + 1

        Dim swArff() As IO.StreamWriter
        Dim sFiles As String = s_WriteArffHeaders(sArffFileBase, iClassType, sColumnName, iValues, swArff)
        Dim iRow() As Integer
        For k = 1 To iTexts
            ' A new row for each text starts all counts at zero. Index 0 stays unused, to match
            ' WriteArffRow.
            ReDim iRow(iValues)
            For i = 1 To iTextGramCount(k)
                ' A gram that occurs twice in the text counts 2 in its column.
                iRow(iColumnOfGram(iTextGram(k)(i))) += 1
            Next i
            For iSize = iMinN To iMaxN
                iRow(iColumns + iSize - iMinN + 1) = iTextLength(iSize, k)
            Next iSize
            ' Index 0 is left empty so that sClass(k) pairs with output file k in WriteArffRow.
            ' Outside CLASSIFY_POS_NEG, only sClass(1) is used.
            sClass = New String() {"", sTextClass(1, k), sTextClass(2, k)}
            WriteArffRow(swArff, iRow, iValues, sClass)
        Next k
        CloseArffFiles(swArff)
        Return sFiles
    End Function

    ''' <summary>
    ''' Reads a line rating TAB text, or positive TAB negative TAB text for CLASSIFY_POS_NEG (class 1
    ''' positive, class 2 the negative strength without its sign, 1..5, given as -1..-5 or 1..5).
    ''' Binary and trinary take the sign of the rating, binary skipping 0; TripAdvisor maps -4,-2,0,2,4 to 1..5. False for a line to skip: too few columns or a rating
    ''' that is not a number (a header line).
    ''' </summary>
    Public Function b_ReadArffClassOfLine(ByVal sLine As String, ByVal iClassType As Integer, ByRef sClass() As String, ByRef sText As String) As Boolean
        Dim sCols() As String = sLine.Split(vbTab)
        Dim iTextCol As Integer = 1
        If iClassType = CLASSIFY_POS_NEG Then iTextCol = 2
        ' CLASSIFY_POS_NEG needs at least three columns, and other types need two. Only column
        ' iTextCol is taken as the text, so any later tab-separated columns are dropped.
        If UBound(sCols) < iTextCol OrElse Not IsNumeric(sCols(0)) Then Return False
        ' CInt rounds a fractional rating, so "3.6" becomes 4.
        Dim iRating As Integer = CInt(Val(sCols(0)))
        ReDim sClass(2)
        sText = sCols(iTextCol)
        Select Case iClassType
            Case CLASSIFY_POS_NEG
                sClass(1) = CStr(iRating)
                ' A negative rating of -3 (or 3) is stored as 3.
                sClass(2) = CStr(Math.Abs(CInt(Val(sCols(1)))))
            Case CLASSIFY_BINARY
                ' Neutral texts are left out of binary files entirely, not given a class.
                If iRating = 0 Then Return False
                sClass(1) = CStr(Math.Sign(iRating))
            Case CLASSIFY_TRINARY
                sClass(1) = CStr(Math.Sign(iRating))
            Case CLASSIFY_TRIPADVISOR
                ' Integer division maps -4 to 1, 0 to 3 and 4 to 5. An odd rating such as -3 gives
                ' 1 \ 2 + 1 = 1.
                sClass(1) = CStr((iRating + 4) \ 2 + 1)
            Case Else
                sClass(1) = CStr(iRating)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' The nominal list in the header must include every class value that b_ReadArffClassOfLine can
    ''' produce for the same type.
    ''' </summary>
    Private Function s_ArffClassValues(ByVal iClassType As Integer) As String
        Select Case iClassType
            Case CLASSIFY_POS_NEG, CLASSIFY_TRIPADVISOR : Return "{1,2,3,4,5}"
            Case CLASSIFY_BINARY : Return "{-1,1}"
            Case CLASSIFY_TRINARY : Return "{-1,0,1}"
            Case Else : Return "{-4,-3,-2,-1,0,1,2,3,4}"
        End Select
    End Function

    ' Weka reads a name holding a space, quote, comma, brace or % only inside quotes.
    Private Function s_ArffName(ByVal sName As String) As String
        ' "not~good" is written as it stands, while "don't" becomes 'don\'t'. Backslashes are
        ' escaped first, so the backslash added before a quote is not doubled.
        If sName.IndexOfAny(" ,'""%{}\".ToCharArray) < 0 Then Return sName
        Return "'" & sName.Replace("\", "\\").Replace("'", "\'") & "'"
    End Function

    ''' <summary>
    ''' Opens one ARFF (two for CLASSIFY_POS_NEG: _pos and _neg) and writes its header up to @data,
    ''' the attributes 1 to iAttributes numeric and the class last. Returns the file names.
    ''' </summary>
    Private Function s_WriteArffHeaders(ByVal sArffFileBase As String, ByVal iClassType As Integer, ByRef sAttributeName() As String, ByVal iAttributes As Integer, ByRef swArff() As IO.StreamWriter) As String
        Dim sFiles As String = ""
        Dim sFile As String
        Dim i, k As Integer
        ' Slots start at 1. Slot 1 is _pos and slot 2 is _neg, matching sClass(1) and sClass(2).
        If iClassType = CLASSIFY_POS_NEG Then ReDim swArff(2) Else ReDim swArff(1)
        For k = 1 To UBound(swArff)
            sFile = sArffFileBase & ".arff"
            If iClassType = CLASSIFY_POS_NEG Then sFile = sArffFileBase & IIf(k = 1, "_pos", "_neg") & ".arff"
            swArff(k) = New IO.StreamWriter(sFile)
            ' The relation name is the file-name part of the base path, without its folder.
            swArff(k).WriteLine("@relation " & s_ArffName(s_GetFileNameOfFile(sArffFileBase)))
            swArff(k).WriteLine()
            For i = 1 To iAttributes
                swArff(k).WriteLine("@attribute " & s_ArffName(sAttributeName(i)) & " numeric")
            Next i
            swArff(k).WriteLine("@attribute sentiment_class " & s_ArffClassValues(iClassType))
            swArff(k).WriteLine()
            swArff(k).WriteLine("@data")
            ' Names are joined with line breaks for the finish message.
            sFiles &= sFile & vbCrLf
        Next k
        Return sFiles
    End Function

    ''' <summary>
    ''' The row text is built once and shared by all files. Values 1 to iValues each end with a
    ''' comma, and the class comes last with no trailing comma.
    ''' </summary>
    Private Sub WriteArffRow(ByRef swArff() As IO.StreamWriter, ByRef iValue() As Integer, ByVal iValues As Integer, ByRef sClass() As String)
        Dim sbRow As New System.Text.StringBuilder
        Dim i, k As Integer
        For i = 1 To iValues
            sbRow.Append(iValue(i)).Append(",")
        Next i
        For k = 1 To UBound(swArff)
            swArff(k).WriteLine(sbRow.ToString & sClass(k))
        Next k
    End Sub

    ''' <summary>
    ''' Closing each writer flushes its buffered rows to disk. Slot 0 is never opened and so is
    ''' skipped.
    ''' </summary>
    Private Sub CloseArffFiles(ByRef swArff() As IO.StreamWriter)
        Dim k As Integer
        For k = 1 To UBound(swArff)
            swArff(k).Close()
        Next k
    End Sub

End Class
