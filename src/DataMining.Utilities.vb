' Writes ARFF files that keep only flagged attributes and rows, reads the header part of an ARFF
' file into an attribute list, rewrites cross-validation eval files with data from another corpus,
' and splits file paths. In the writers the data arrays are indexed (attribute, row) from 1, and
' sAttributes(0) holds the @relation line. ReplaceEvalFilesWithOtherFile loads the replacement
' corpus once with LoadARFF. It then passes that corpus to
' SaveReplacementDataForFeaturesFoundInPatternFile for each matching eval file, writing a ".temp"
' copy that replaces the original.
Imports System.IO
Partial Module DataMining

#Region "Utilities"



    ''' <summary>
    ''' Writes up to four data blocks into one ARFF file. bSaveData indexes all blocks as one
    ''' running row list: block 2 row r is flag iDataCount1 + r, block 3 adds iDataCount2 as well,
    ''' and so on. For example, with counts 3 and 2, block 2 row 1 uses bSaveData(4).
    ''' </summary>
    Private Sub SaveARFFSelectedRowsAndAttributes_Multi( _
ByRef sHeader As String, _
ByRef sAttributes() As String, _
ByRef bSaveAttribute() As Boolean, _
ByRef iAttributesCount As Integer, _
ByRef iData1(,) As Integer, _
ByRef iData2(,) As Integer, _
ByRef iData3(,) As Integer, _
ByRef iData4(,) As Integer, _
ByRef bSaveData() As Boolean, _
ByRef iDataCount1 As Integer, _
ByRef iDataCount2 As Integer, _
ByRef iDataCount3 As Integer, _
ByRef iDataCount4 As Integer, _
ByRef iDataCountAll As Integer, _
ByRef sArffFile As String)
        Dim iAtt As Integer
        Dim iRow As Integer
        Dim OUT As System.IO.StreamWriter
        Dim iA As Integer
        Dim iR As Integer
        Dim iR0 As Integer
        Dim iA0 As Integer
        Dim iR2 As Integer
        Dim iA2 As Integer
        Dim iR3 As Integer
        Dim iA3 As Integer
        Dim iR4 As Integer
        Dim iA4 As Integer

        ' The data loops write the last attribute for every saved row whatever its flag, while the
        ' attribute list honours the flag. This message only warns, and writing still goes ahead.
        If bSaveAttribute(iAttributesCount) = False Then MsgBox("System error! Last atttribute will always be saved" + vbCrLf + sArffFile, MsgBoxStyle.OkOnly, "SaveARFFSelectedRowsAndAttributes")

        OUT = New System.IO.StreamWriter(sArffFile)
        ' iA0 is used here as a flag before it becomes a loop counter: nonzero counts as True in
        ' the If below, so a header that is Nothing or "" writes no line.
        If sHeader Is Nothing OrElse sHeader = "" Then iA0 = 0 Else iA0 = 1
        If iA0 Then OUT.WriteLine(sHeader)
        ' The relation line is written unconditionally, before the attribute lines.
        OUT.WriteLine(sAttributes(0))
        For iAtt = 1 To iAttributesCount
            If bSaveAttribute(iAtt) Then OUT.WriteLine(sAttributes(iAtt))
        Next
        OUT.WriteLine("@data")

        For iR0 = 1 To iDataCount1
            If bSaveData(iR0) Then
                ' Each flagged column before the last is followed by a comma, and the last column
                ' ends the line without one. With three attributes flagged True, False, True, a
                ' row prints as "v1,v3".
                For iA0 = 1 To iAttributesCount - 1
                    If bSaveAttribute(iA0) Then OUT.Write(iData1(iA0, iR0) & ",")
                Next

                OUT.WriteLine(iData1(iAttributesCount, iR0))
            End If
        Next

        If iDataCount2 >= 1 Then
            For iR2 = 1 To iDataCount2
                ' Offset by block 1's row count so this block reads its own slice of bSaveData.
                If bSaveData(iR2 + iDataCount1) Then
                    For iA2 = 1 To iAttributesCount - 1
                        If bSaveAttribute(iA2) Then OUT.Write(iData2(iA2, iR2) & ",")
                    Next
                    OUT.WriteLine(iData2(iAttributesCount, iR2))
                End If
            Next
        End If
        If iDataCount3 >= 1 Then

            For iR3 = 1 To iDataCount3
                ' Offset by the row counts of blocks 1 and 2.
                If bSaveData(iR3 + iDataCount1 + iDataCount2) Then
                    For iA3 = 1 To iAttributesCount - 1
                        If bSaveAttribute(iA3) Then OUT.Write(iData3(iA3, iR3) & ",")
                    Next
                    OUT.WriteLine(iData3(iAttributesCount, iR3))
                End If
            Next
        End If
        If iDataCount4 >= 1 Then

            For iR4 = 1 To iDataCount4
                ' Offset by the row counts of blocks 1 to 3; bSaveData must hold at least the
                ' total row count.
                If bSaveData(iR4 + iDataCount1 + iDataCount2 + iDataCount3) Then
                    For iA4 = 1 To iAttributesCount - 1
                        If bSaveAttribute(iA4) Then OUT.Write(iData4(iA4, iR4) & ",")
                    Next
                    OUT.WriteLine(iData4(iAttributesCount, iR4))
                End If
            Next
        End If
        ' Closing flushes the buffered writes; until then the file may be incomplete on disk.
        OUT.Close()

    End Sub

    ''' <summary>
    ''' Single-block form of the writer above, with the same header, attribute and row format;
    ''' bSaveData is indexed directly by row.
    ''' </summary>
    Private Sub SaveARFFSelectedRowsAndAttributes(ByRef sHeader As String, ByRef sAttributes() As String, ByRef bSaveAttribute() As Boolean, ByRef iAttributesCount As Integer, ByRef iDataValue(,) As Integer, ByRef bSaveData() As Boolean, ByRef iDataCount As Integer, ByRef sArffFile As String)
        Dim iAtt As Integer
        Dim iRow As Integer
        Dim OUT As System.IO.StreamWriter
        Dim iA As Integer
        Dim iR As Integer

        If bSaveAttribute(iAttributesCount) = False Then MsgBox("System error! Last atttribute will always be saved" + vbCrLf + sArffFile, MsgBoxStyle.OkOnly, "SaveARFFSelectedRowsAndAttributes")

        OUT = New System.IO.StreamWriter(sArffFile)
        ' iA doubles as the header flag before it is reused as the column counter.
        If sHeader Is Nothing OrElse sHeader = "" Then iA = 0 Else iA = 1
        If iA Then OUT.WriteLine(sHeader)
        OUT.WriteLine(sAttributes(0))
        For iAtt = 1 To iAttributesCount
            If bSaveAttribute(iAtt) Then OUT.WriteLine(sAttributes(iAtt))
        Next
        OUT.WriteLine("@data")
        For iR = 1 To iDataCount
            If bSaveData(iR) Then
                For iA = 1 To iAttributesCount - 1
                    If bSaveAttribute(iA) Then OUT.Write(iDataValue(iA, iR) & ",")
                Next
                OUT.WriteLine(iDataValue(iAttributesCount, iR))
            End If
        Next
        OUT.Close()

    End Sub


    Public Sub LoadArffAttributes(ByRef srArffIn As System.IO.StreamReader, ByRef sHeader As String, ByRef sAttributes() As String, ByRef iAttributesLessPtr() As Integer, ByRef iAttributesMorePtr() As Integer, ByRef iAttributesCount As Integer, ByRef iLinesSkippedAtStart As Integer)
        Dim sLine As String
        Dim iOldAttributesCount As Integer

        iAttributesCount = 0
        sHeader = ""
        sLine = srArffIn.ReadLine
        ' IndexOf(...) = 0 means the line starts with the text. The match is case-sensitive, so
        ' "@DATA" does not end the header.
        While Not sLine Is Nothing AndAlso sLine.IndexOf("@data") <> 0
            If sLine <> "" AndAlso sLine.Substring(0, 1) <> "%" Then
                If sLine.IndexOf("@relation ") = 0 Then
                    sAttributes(0) = sLine
                ElseIf sLine.IndexOf("@attribute ") = 0 Then
                    ' A duplicate is detected only by the attribute count being unchanged after
                    ' the trie call.
                    iOldAttributesCount = iAttributesCount
                    i_GetTriePositionForString(sLine, sAttributes, iAttributesLessPtr, iAttributesMorePtr, iAttributesCount, True)
                    If iOldAttributesCount = iAttributesCount Then MsgBox("Fatal error! Attribute found twice in file: " + sLine)
                ElseIf iAttributesCount = 0 Then
                    If sHeader = "" Then
                        sHeader = sLine
                    Else
                        ' Several header lines are joined with CRLF, so the writers output them as
                        ' separate lines again.
                        sHeader = sHeader + vbCrLf + sLine
                    End If
                End If
            End If
            sLine = srArffIn.ReadLine
        End While
    End Sub
    ''' <summary>
    ''' Loads the replacement corpus once, then rewrites each eval file in the folder from it. The
    ''' caller's form shows progress in its title and progress bar.
    ''' </summary>
    Public Sub ReplaceEvalFilesWithOtherFile(ByRef sReplacementFile As String, ByRef sTrainAndEvalFolder As String, ByRef frmForm As frmSentiStrengthMain)
        Dim sEvalFiles() As String
        Dim iFile As Integer
        Dim tStart As DateTime
        Dim sTitleStart As String
        Dim iFilePos As Integer
        Dim iCorpusAttributesCount As Integer
        Dim sCorpusAttributes() As String
        Dim iCorpusAttributesLessPtr() As Integer
        Dim iCorpusAttributesMorePtr() As Integer
        Dim iCorpusDataValues(,) As Integer
        Dim iCorpusDataCount As Integer
        Dim sCorpusHeader As String
        Dim sNewFile As String
        Dim sArffPart As String
        Dim sTitle As String

        '******Get replacement corpus
        frmForm.Text = "Loading " + sReplacementFile
        Application.DoEvents()
        LoadARFF(sReplacementFile, sCorpusHeader, sCorpusAttributes, iCorpusAttributesLessPtr, iCorpusAttributesMorePtr, iCorpusAttributesCount, iCorpusDataValues, iCorpusDataCount)

        '******For all 10-fold files in the proposed eval corpus find the replcement data
        'must account for attributes out of order
        sEvalFiles = Directory.GetFiles(sTrainAndEvalFolder, "*.arff")
        ' An empty folder gives an empty array, whose UBound is -1.
        If UBound(sEvalFiles) < 0 Then
            MsgBox("No arff files found in " + sTrainAndEvalFolder)
            Exit Sub
        End If

        frmForm.pbProgress.Visible = True
        ' Maximum is the last index rather than the count, so Value = iFile reaches it exactly on
        ' the final file.
        frmForm.pbProgress.Maximum = UBound(sEvalFiles)
        frmForm.pbProgress.Value = 0
        sTitleStart = frmForm.Text
        tStart = Now
        For iFile = 0 To UBound(sEvalFiles)
            frmForm.pbProgress.Value = iFile
            ' For the 2nd of 4 files the title reads "<elapsed> 2/4 50%: <original title>".
            frmForm.Text = s_TimeTakenBreakdownShort(tStart, Now()) + " " + CStr(iFile + 1) + "/" + CStr(UBound(sEvalFiles) + 1) + " " + Format(CDbl(iFile + 1) / CDbl(UBound(sEvalFiles) + 1), "0%") + ": " + sTitleStart
            ' Lets the form repaint and respond between files, since the work runs on the UI
            ' thread.
            Application.DoEvents()
            sArffPart = s_GetFileNameOfFile(sEvalFiles(iFile))
            ' IndexOf > 0 needs "foldeval" after the first character, case-sensitively. A name
            ' starting with it, or lacking it, is left untouched.
            If sArffPart.IndexOf("foldeval") > 0 Then
                SaveReplacementDataForFeaturesFoundInPatternFile(sCorpusAttributes, iCorpusAttributesLessPtr, iCorpusAttributesMorePtr, _
                                              iCorpusAttributesCount, iCorpusDataValues, iCorpusDataCount, sEvalFiles(iFile), _
                                              sEvalFiles(iFile) + ".temp", frmForm)
                ' The original is deleted first because File.Move throws if the destination
                ' already exists.
                File.Delete(sEvalFiles(iFile))
                Application.DoEvents()
                File.Move(sEvalFiles(iFile) + ".temp", sEvalFiles(iFile))
            End If
        Next

        frmForm.pbProgress.Visible = False
    End Sub

    ''' <summary>
    ''' Same loop as above, but passes the replacement file name rather than a loaded corpus, so the
    ''' replacement file is handled again for each eval file.
    ''' </summary>
    Public Sub ReplaceEvalFilesWithOtherFile_old_doesNotPreserveAttributeOrder(ByRef sReplacementFile As String, ByRef sTrainAndEvalFolder As String, ByRef frmForm As frmSentiStrengthMain)
        Dim sEvalFiles() As String
        Dim iFile As Integer
        Dim tStart As Date
        Dim sTitleStart As String
        Dim iFilePos As Integer
        Dim sTitle As String
        Dim sArffPart As String
        sEvalFiles = Directory.GetFiles(sTrainAndEvalFolder, "*.arff")
        If UBound(sEvalFiles) < 0 Then
            MsgBox("No arff files found in " + sTrainAndEvalFolder)
            Exit Sub
        End If

        frmForm.pbProgress.Visible = True
        frmForm.pbProgress.Maximum = UBound(sEvalFiles)
        frmForm.pbProgress.Value = 0
        sTitleStart = frmForm.Text
        tStart = Now
        For iFile = 0 To UBound(sEvalFiles)
            frmForm.pbProgress.Value = iFile
            frmForm.Text = s_TimeTakenBreakdownShort(tStart, Now()) + " " + CStr(iFile + 1) + "/" + CStr(UBound(sEvalFiles) + 1) + " " + Format(CDbl(iFile + 1) / CDbl(UBound(sEvalFiles) + 1), "0%") + ": " + sTitleStart
            Application.DoEvents()
            sArffPart = s_GetFileNameOfFile(sEvalFiles(iFile))
            ' Same name test as the newer routine: "foldeval" must occur after the first
            ' character.
            If sArffPart.IndexOf("foldeval") > 0 Then
                RemoveFeaturesInArff1OmittedFromArff2AndInsertBlankDataForMissingAttributes(sReplacementFile, sEvalFiles(iFile), sEvalFiles(iFile) + ".temp", frmForm)
                ' Delete then move, for the same reason as in the newer routine.
                File.Delete(sEvalFiles(iFile))
                Application.DoEvents()
                File.Move(sEvalFiles(iFile) + ".temp", sEvalFiles(iFile))
            End If
        Next

        frmForm.pbProgress.Visible = False
    End Sub
#End Region
#Region "File operations"

    Public Function s_GetFileNameOfFile(ByRef sFileNameAndPath As String) As String
        Dim iPos As Integer
        ' Only a separator (\ or /) after the first character splits the name: "C:\data\a.arff"
        ' gives "a.arff". A name with none, or one only at index 0, is returned whole.
        iPos = sFileNameAndPath.LastIndexOfAny("\/".ToCharArray)
        If iPos > 0 Then
            Return sFileNameAndPath.Substring(iPos + 1)
        Else
            Return sFileNameAndPath
        End If
    End Function

    Public Function s_GetPathOfFile(ByRef sFileNameAndPath As String) As String
        Dim iPos As Integer
        ' "C:\data\a.arff" gives "C:\data". With no usable separator the whole input is returned,
        ' not an empty path.
        iPos = sFileNameAndPath.LastIndexOfAny("\/".ToCharArray)
        If iPos > 0 Then
            Return sFileNameAndPath.Substring(0, iPos)
        Else
            Return sFileNameAndPath
        End If
    End Function
#End Region
End Module
