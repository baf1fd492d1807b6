' Converts a tab-delimited file of rated texts into files of "rating<tab>text" lines, with each
' rating rescaled to a sentiment scale, and prepares rating-balanced subsets of such files. The
' dialog routine collects column numbers, a rating range, a filter, a split column and a gender
' choice once. It then passes them, with columns made zero-based, to the worker overload, which
' streams the input once and writes the main output plus one extra file per distinct split value.
' Gender filtering uses a helper that loads both name lists into static arrays on its first call
' and classifies each username by its first name. The menu handler passes one file, or every .txt
' file in that folder, to MakeLargestEqualSampleSubset, and the random subset routine reads a file
' twice: once to group lines by leading rating, once to write a shuffled quota of each.
Option Strict On
Option Explicit On
Imports System.IO.StreamReader
Imports System.IO.StreamWriter
Imports System.Windows.Forms.Application

Partial Public Class frmSentiStrengthMain
	Inherits System.Windows.Forms.Form


#Region "Data preparation and selection"
    ''' <summary>
    ''' Dialog front end for the converter: it asks for every setting once, then converts files with
    ''' those settings until the user answers No or cancels a file dialog; iOutputType picks both
    ''' the output scale and the file-name suffix.
    ''' </summary>
    Private Sub ConvertTabDelimitedToSentiStrength(ByVal iOutputType As Integer)

        Try
            ' The default name only preselects a file in the dialog, and any failure to set it is
            ' ignored so the dialog still opens.
            ofdOpenFile.FileName = "E:\data\TripAdvisor\parts 1-2\UK only\TripAdvisorParts1and2UK only_sorted_Hotels-1.0-nodupAuth.txt"
        Catch err As Exception

        End Try
        ofdOpenFile.Title = "Select input file"

        If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return

        Dim sInputFile, sOutputFile As String
        sInputFile = ofdOpenFile.FileName
        Dim iQuestionsUsed As Integer
        Dim iQuestionsTotal As Integer
        Dim iGenderChoice As Integer
        Dim sFemaleNamesFile As String
        Dim sMaleNamesFile As String

        Dim sColumnNames As String
        ' The list is built from the first line of the file and shown in every column prompt,
        ' numbered from 1 as the prompts expect.
        sColumnNames = s_ListColumnHeaders(sInputFile, 0)
        Dim iTextCol As Integer
        ' Columns are entered 1-based; they are reduced by one when passed on, so an entry of 0
        ' becomes -1 and means the column is not used. Cancel or a non-number ends the tool.
        If Not Integer.TryParse(InputBox("Which column contains the text?" & vbCrLf & sColumnNames, , "20"), iTextCol) Then Exit Sub
        Dim iRatingCol As Integer
        If Not Integer.TryParse(InputBox("Which column contains the rating/sentiment?" & vbCrLf & sColumnNames, , "17"), iRatingCol) Then Exit Sub
        Dim fMinRating As Double
        ' Val reads only a leading number and gives 0 for text that does not start with one, so a
        ' blank entry makes this bound 0.
        fMinRating = Val(InputBox("What is the minimum rating/sentiment allowed?", , "10"))
        Dim fMaxRating As Double
        fMaxRating = Val(InputBox("What is the MAXimum rating/sentiment allowed?", , "50"))
        ' The range must be positive because the worker divides by max minus min; equal bounds
        ' would divide by zero there.
        If fMaxRating <= fMinRating Then MsgBox("The minumum rating must be less than the maximum rating") : Exit Sub

        Dim iFilterColumn As Integer
        ' Unlike the text and rating prompts, a non-number here becomes 0 through Val, which skips
        ' the step instead of ending the tool.
        iFilterColumn = CInt(Val(InputBox("Select a column to filter out texts not matching a given string? Enter 0 to skip this step." & vbCrLf & sColumnNames, , "12")))
        Dim sFilterText As String
        sFilterText = ""
        If iFilterColumn > 0 Then

            ' Pipes separate alternatives, and a line passes when its filter column contains any
            ' one of them.
            sFilterText = InputBox("Enter text that all elements of column " & CStr(iFilterColumn) & " should contain (case sensitive). Separate multiple by pipes |" & vbCrLf & sColumnNames, "10 largest cities in the UK", "United Kingdom|Great Britain|London|Birmingham|Leeds|Glasgow|Sheffield|Bradford|Edinburgh|Liverpool|Manchester|Bristol")
        End If
        Dim iSplitColumn As Integer
        iSplitColumn = CInt(Val(InputBox("Select a column to split the texts on. So each separate value of this column (up to 100) will be saved to a separate file. Enter 0 to skip this step." & vbCrLf & sColumnNames, , "9")))

        Dim iUserNameColumn As Integer
        iUserNameColumn = CInt(Val(InputBox("Select a username column if you want to filter by gender. Enter 0 to skip this step." & vbCrLf & sColumnNames, "Can choose male or female but need a gendered list of names", "0")))
        If iUserNameColumn > 0 Then

            Try
                ' iGenderChoice stays 0 when no username column is given; the worker then skips
                ' the gender check because that column arrives as -1.
                iGenderChoice = CInt(Val(InputBox("Which gender should be selected?" & vbCrLf & " MALE  -1" & vbCrLf & " FEMALE = 1" & vbCrLf & " NOGENDER = 0" & vbCrLf & " BOTHGENDERS = 2" & vbCrLf & " Two files: One male, one female = 3" & vbCrLf & " Ignore gender completely = 4", , "1")))
                ' Both name files are requested whenever gender is not ignored, including choice
                ' 3, because the worker loads both lists together.
                If iGenderChoice <> IGNOREGENDER Then

                    ofdOpenFile.FileName = "E:\rss_data\Female Names.txt"
                    ofdOpenFile.Title = "Select list of female names"
                    If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
                    sFemaleNamesFile = ofdOpenFile.FileName
                    ofdOpenFile.FileName = "E:\rss_data\Male Names.txt"
                    ofdOpenFile.Title = "Select list of male names"
                    If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
                    sMaleNamesFile = ofdOpenFile.FileName
                End If

            Catch Excep As Exception
                ' Any failure while choosing the gender or the name files ends the tool without
                ' converting anything.
                Exit Sub
            End Try
        End If

        Dim iFilterLength As Integer
        ' Only the first alternative goes into the output name, so "London|Leeds" becomes
        ' "London-etc."; a single filter is used as is, and an empty filter adds nothing.
        iFilterLength = sFilterText.IndexOf("|")
        Dim sShortFilter As String
        If iFilterLength >= 0 Then sShortFilter = sFilterText.Substring(0, iFilterLength) & "-etc." Else sShortFilter = sFilterText

        ' Each pass converts one file with the fixed settings.
        Do
            ' The worker only adds to these counts, so they start at zero for each file and the
            ' message reports that file alone.
            Dim iLinesUsed As Integer = 0 'number of lines with text and a rating that is not empty
            Dim iMaleLinesUsed As Integer = 0 'number of lines with text and a rating that is not empty
            Dim iFemaleLinesUsed As Integer = 0 'number of lines with text and a rating that is not empty
            iQuestionsTotal = 0
            Dim sMaleOFile As String
            Dim sFemaleOFile As String

            ' The name is made from the input name, the short filter and the type name, so a
            ' second run with the same settings finds the file already there.
            sOutputFile = s_ChopFileNameExtension(sInputFile) & sShortFilter & "_" & s_SentiType(iOutputType) & ".txt"

            ' An existing output is never replaced without a prompt: the user confirms or renames
            ' it, and cancelling ends the loop.
            If System.IO.File.Exists(sOutputFile) Then
                sfdSaveFile.FileName = sOutputFile
                sfdSaveFile.Title = "Enter output file name"
                If sfdSaveFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Do
                sOutputFile = sfdSaveFile.FileName
            End If

            Me.Cursor = Cursors.WaitCursor
            Me.Text = "Processing...." & s_GetFileNameOfFile(sInputFile)
            ' DoEvents lets the caption and cursor repaint before the long, blocking conversion
            ' starts.
            Application.DoEvents()


            If iGenderChoice = 3 Then
                ' Choice 3 runs the conversion twice, once for MALE and once for FEMALE, writing
                ' _M and _F files. Both runs read the same lines, so only the first adds to
                ' iQuestionsTotal.
                ConvertTabDelimitedToSentiStrength(sInputFile, iTextCol - 1, iRatingCol - 1, iFilterColumn - 1, iSplitColumn - 1, iUserNameColumn - 1, fMinRating, fMaxRating, sFilterText, sFemaleNamesFile, sMaleNamesFile, MALE, iOutputType, s_ChopFileNameExtension(sOutputFile) & "_M.txt", iMaleLinesUsed, iQuestionsTotal)
                ConvertTabDelimitedToSentiStrength(sInputFile, iTextCol - 1, iRatingCol - 1, iFilterColumn - 1, iSplitColumn - 1, iUserNameColumn - 1, fMinRating, fMaxRating, sFilterText, sFemaleNamesFile, sMaleNamesFile, FEMALE, iOutputType, s_ChopFileNameExtension(sOutputFile) & "_F.txt", iFemaleLinesUsed, 0)
                Me.Cursor = Cursors.Default
                Me.Text = Application.ProductName
                ' The message shows the base output name with [M/F] because the counts belong to
                ' the two derived _M and _F files.
                If MsgBox("Finished! " & iMaleLinesUsed & " male results and " & iFemaleLinesUsed & " female results  out of " & iQuestionsTotal & " saved in " & sOutputFile & " [M/F]" & vbCrLf & vbCrLf & _
                          "Repeat for another file with the same settings?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Do
            Else
                ' Column numbers become zero-based here, so an optional column entered as 0
                ' arrives as -1, which the worker reads as not set.
                ConvertTabDelimitedToSentiStrength(sInputFile, iTextCol - 1, iRatingCol - 1, iFilterColumn - 1, iSplitColumn - 1, iUserNameColumn - 1, fMinRating, fMaxRating, sFilterText, sFemaleNamesFile, sMaleNamesFile, iGenderChoice, iOutputType, sOutputFile, iLinesUsed, iQuestionsTotal)
                Me.Cursor = Cursors.Default
                Me.Text = Application.ProductName
                If MsgBox("Finished! " & iLinesUsed & " results  out of " & iQuestionsTotal & " saved in " & sOutputFile & vbCrLf & vbCrLf & _
                          "Repeat for another file with the same settings?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Do

            End If

            ' The next file is picked with the same dialog and settings; cancelling ends the loop.
            If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Do
            sInputFile = ofdOpenFile.FileName
        Loop

    End Sub


    ''' <summary>
    ''' Reads sInputFile line by line, skipping the first line as a header, and keeps lines that
    ''' have text and a rating and pass the filter and gender checks. It rescales each kept rating
    ''' into the range chosen by iOutputType and writes "rating&lt;tab&gt;text" to sOutputFile.
    ''' iLinesUsed and iTotalLines are only added to, so callers start them at zero. iTotalLines
    ''' counts every data line read, kept or not. Columns are zero-based, and a negative column
    ''' turns that feature off.
    ''' </summary>
    Public Sub ConvertTabDelimitedToSentiStrength(ByRef sInputFile As String, _
    ByVal iTextCol As Integer, _
    ByVal iRatingCol As Integer, _
    ByVal iFilterCol As Integer, _
    ByVal iSplitCol As Integer, _
    ByVal iUserNameCol As Integer, _
    ByVal fMinRating As Double, _
    ByVal fMaxRating As Double, _
    ByVal sFilterText As String, _
    ByVal sFemaleNames As String, _
    ByVal sMaleNames As String, _
    ByVal iGenderChoice As Integer, _
    ByVal iOutputType As Integer, _
    ByRef sOutputFile As String, _
    ByRef iLinesUsed As Integer, _
    ByRef iTotalLines As Integer)

        ' Split values get writer slots up to MAXCATEGORIES; values indexed above that never get a
        ' file of their own.
        Const MAXCATEGORIES As Integer = 100
        Dim bSplitCategoryOKToKeep(MAXCATEGORIES) As Boolean
        Dim bFilterItems As Boolean = False
        Dim sLines() As String
        Dim sFilterTexts() As String


        ' The text is split only when a pipe appears after the first character; otherwise the
        ' whole text is searched as one piece. An empty filter matches every line, since IndexOf
        ' of an empty string returns 0.
        If sFilterText.IndexOf("|") > 0 Then
            sFilterTexts = sFilterText.Split("|"c)
            bFilterItems = True
        End If

        Dim bCheckGender As Boolean
        If iUserNameCol < 0 OrElse iGenderChoice = IGNOREGENDER Then
            bCheckGender = False
        Else
            bCheckGender = True
            ' The "Test" call makes the static name lists load now from these two files, before
            ' the first data line; its result is discarded.
            i_InferGenderFromNames(sFemaleNames, sMaleNames, "Test")
        End If

        Dim iSplitCatVal As Integer
        Dim iCategories As Integer
        Dim iInferredGender As Integer

        Dim bLineOK As Boolean
        Dim bGenderCheckOK As Boolean
        Dim fRating As Double
        Dim fRatingAdjusted As Double
        Dim iSentiScaleRating As Integer

        Dim isr As System.IO.StreamReader
        isr = New System.IO.StreamReader(sInputFile)
        Dim isw As System.IO.StreamWriter
        ' The writer is created before anything is read, so an existing output file is overwritten
        ' even if no line is kept.
        isw = New System.IO.StreamWriter(sOutputFile)
        ' Indices 0 to MAXCATEGORIES; slots are used from 1, as the closing loop shows.
        Dim iswCat(MAXCATEGORIES) As System.IO.StreamWriter 'allows up to 100 different catgories

        'Simple hashing with no checking of failure but this would show up anyway as an inccorect number of lines in the files

        '2. Now flesh out the category list
        Dim iMaxCatItems As Integer
        ' Parallel arrays of 10001 entries handed to the trie lookup together with iCategories for
        ' storing the distinct split values.
        iMaxCatItems = 10000
        Dim sCatStrings(iMaxCatItems) As String
        Dim iCatHash(iMaxCatItems) As Integer
        Dim iCatCount(iMaxCatItems) As Integer

        Dim iLastColumn As Integer
        ' The highest column in use sets how many fields a line must have; unused columns are -1
        ' and never raise it.
        iLastColumn = System.Math.Max(iRatingCol, iTextCol)
        iLastColumn = System.Math.Max(iLastColumn, iFilterCol)
        iLastColumn = System.Math.Max(iLastColumn, iSplitCol)
        iLastColumn = System.Math.Max(iLastColumn, iUserNameCol)

        Dim fDoubleRange As Double
        ' For example, a minimum of 10 and a maximum of 50 give a range of 40, which maps each
        ' rating onto 0 to 1 below.
        fDoubleRange = fMaxRating - fMinRating

        Dim sLine As String
        sLine = isr.ReadLine
        ' The first line is read and replaced at once, so a header row is never converted and a
        ' one-line file gives no output.
        If Not sLine Is Nothing Then sLine = isr.ReadLine 'read in 1st line if its column headers
        Do While Not sLine Is Nothing
            sLines = sLine.Split(CChar(vbTab))
            iTotalLines = iTotalLines + 1
            ' Every 1000 lines the running count goes into the caption, and DoEvents keeps the
            ' window responsive.
            If iTotalLines Mod 1000 = 0 Then Me.Text = CStr(iTotalLines) : Application.DoEvents()
            ' Lines with too few fields, empty text or an empty rating are counted in the total
            ' but dropped; AndAlso stops the indexing before it runs past the array.
            If iLastColumn <= UBound(sLines) AndAlso sLines(iTextCol) <> "" AndAlso sLines(iRatingCol) <> "" Then 'enough elements and text present
                If iFilterCol < 0 Then
                    bLineOK = True
                Else 'only filter if a filter column is set
                    bLineOK = False
                    If bFilterItems Then 'check at least one of possible texts
                        For iFilterText As Integer = 0 To UBound(sFilterTexts)
                            ' The match is case sensitive, so "london" does not pass a filter of
                            ' "London".
                            If sLines(iFilterCol).IndexOf(sFilterTexts(iFilterText)) >= 0 Then
                                bLineOK = True : Exit For
                            End If
                        Next
                    Else 'look for one piece of text
                        If sLines(iFilterCol).IndexOf(sFilterText) >= 0 Then bLineOK = True
                    End If
                End If

                If bLineOK AndAlso iUserNameCol >= 0 AndAlso iGenderChoice <> IGNOREGENDER Then
                    iInferredGender = i_InferGenderFromNames("", "", sLines(iUserNameCol))
                    ' A match with the chosen gender keeps the line. A male or female name that
                    ' differs is dropped unless the choice is BOTHGENDERS, and an unknown name is
                    ' dropped whenever it differs from the choice.
                    If iInferredGender <> iGenderChoice Then
                        Select Case iInferredGender
                            Case MALE
                                If iGenderChoice <> BOTHGENDERS Then bLineOK = False
                            Case FEMALE
                                If iGenderChoice <> BOTHGENDERS Then bLineOK = False
                            Case UNKNOWNGENDER
                                bLineOK = False
                        End Select
                    End If
                End If
                If bLineOK Then
                    Try
                        ' Val takes the leading number, so "40 stars" gives 40 and non-numeric
                        ' text gives 0; -999 applies only if Val throws.
                        fRating = Val(sLines(iRatingCol))
                    Catch Excep As Exception
                        fRating = -999
                    End Try

                    ' For example, a rating of 40 in the range 10 to 50 gives (40 - 10) / 40 =
                    ' 0.75.
                    fRatingAdjusted = (fRating - fMinRating) / fDoubleRange

                    Select Case iOutputType
                        Case igSCALE
                            ' Ratings inside the range span -4 to 4: 0.75 gives 0.25 * 8 = 2, 10
                            ' gives -4 and 50 gives 4; ratings outside the range go past these
                            ' ends.
                            iSentiScaleRating = CInt(System.Math.Round((fRatingAdjusted - 0.5) * 8))
                        Case igTRINARY
                            ' Math.Round rounds halves to even, so with the range 10 to 50 a
                            ' rating of 20 or 40 lands on ±0.5 and becomes 0; only ratings above
                            ' 40 give 1, and only those below 20 give -1.
                            iSentiScaleRating = CInt(System.Math.Round((fRatingAdjusted - 0.5) * 2))
                        Case igBINARY
                            ' Binary uses the trinary formula, and its neutral 0 results are
                            ' dropped when writing.
                            iSentiScaleRating = CInt(System.Math.Round((fRatingAdjusted - 0.5) * 2))
                    End Select

                    If iOutputType = igBINARY Then
                        ' Only binary output drops zero ratings, so a binary file can hold fewer
                        ' lines than a trinary file from the same input.
                        If iSentiScaleRating <> 0 Then
                            isw.WriteLine(CStr(iSentiScaleRating) & vbTab & sLines(iTextCol))
                            iLinesUsed = iLinesUsed + 1
                        End If
                    Else
                        isw.WriteLine(CStr(iSentiScaleRating) & vbTab & sLines(iTextCol))
                        iLinesUsed = iLinesUsed + 1
                    End If


                    'In additionn if splitting into categories do for each text for each set that it matches
                    If iSplitCol >= 0 Then
                        Dim iPrevCategories As Integer = iCategories
                        ' A rise in iCategories after the call is taken to mean this split value
                        ' is new, which is when its file is opened.
                        iSplitCatVal = modBriberixTrie.i_GetTriePositionForString(sLines(iSplitCol), sCatStrings, iCatHash, iCatCount, iCategories, True)

                        ' Only new values indexed up to MAXCATEGORIES get writers, and
                        ' bSplitCategoryOKToKeep stays False for any index whose file could not be
                        ' opened.
                        If iPrevCategories <> iCategories AndAlso iCategories <= MAXCATEGORIES Then
                            Try
                                bSplitCategoryOKToKeep(iSplitCatVal) = False
                                ' The file is named after the split value, with "&" changed to "n"
                                ' and "/" removed; a name that still cannot be created throws, and
                                ' that is caught here.
                                iswCat(iSplitCatVal) = New System.IO.StreamWriter(s_ChopFileNameExtension(sOutputFile) & sLines(iSplitCol).Replace("&", "n").Replace("/", "") & ".txt")
                                bSplitCategoryOKToKeep(iSplitCatVal) = True
                            Catch Excep As Exception
                            End Try
                            If Not bSplitCategoryOKToKeep(iSplitCatVal) Then
                                Try
                                    bSplitCategoryOKToKeep(iSplitCatVal) = False
                                    ' The fallback name uses the category index instead, for
                                    ' example "_7.txt".
                                    iswCat(iSplitCatVal) = New System.IO.StreamWriter(s_ChopFileNameExtension(sOutputFile) & "_" & CStr(iSplitCatVal) & ".txt")
                                    bSplitCategoryOKToKeep(iSplitCatVal) = True
                                Catch Excep As Exception
                                End Try
                            End If
                        End If
                        'for pre-defined categories just need to see if it is in the list and then process
                        If iSplitCatVal <= MAXCATEGORIES AndAlso bSplitCategoryOKToKeep(iSplitCatVal) Then
                            If iOutputType = igBINARY Then
                                If iSentiScaleRating <> 0 Then
                                    iswCat(iSplitCatVal).WriteLine(CStr(iSentiScaleRating) & vbTab & sLines(iTextCol))
                                End If
                            Else
                                iswCat(iSplitCatVal).WriteLine(CStr(iSentiScaleRating) & vbTab & sLines(iTextCol))
                            End If
                        End If
                    End If

                End If
            End If


            sLine = isr.ReadLine
        Loop

        isr.Close()
        isw.Close()
        If iCategories > 0 Then
            ' Only writers that were opened are closed, so categories that failed or were out of
            ' range are passed over.
            For iCategory As Integer = 1 To Math.Min(MAXCATEGORIES, iCategories)
                If bSplitCategoryOKToKeep(iCategory) Then iswCat(iCategory).Close() : Application.DoEvents()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Classifies a username as MALE, FEMALE or UNKNOWNGENDER by its first name. The lists load
    ''' only while both static counts are below 1, which after a successful load means the first
    ''' call only. Later calls therefore ignore the file arguments and keep the same lists for the
    ''' life of the form.
    ''' </summary>
    Private Function i_InferGenderFromNames(ByRef sFemaleNamesFile As String, ByVal sMaleNamesFile As String, ByRef sUserName As String) As Integer
        Static iMaleNames As Integer
        Static iFemaleNames As Integer
        Static sMaleNames() As String
        Static sFemaleNames() As String
        If iMaleNames < 1 AndAlso iFemaleNames < 1 Then
            iMaleNames = i_CountLinesInFile(sMaleNamesFile)
            iFemaleNames = i_CountLinesInFile(sFemaleNamesFile)
            ' The arrays are sized from the line counts plus one because names are stored from
            ' index 1; skipped blank lines can leave the filled part shorter.
            ReDim sMaleNames(iMaleNames + 1)
            ReDim sFemaleNames(iFemaleNames + 1)
            Dim srNames As System.IO.StreamReader
            srNames = New System.IO.StreamReader(sMaleNamesFile)
            Dim sName As String
            sName = srNames.ReadLine
            iMaleNames = 0
            Do While Not sName Is Nothing
                If sName <> "" Then
                    iMaleNames = iMaleNames + 1
                    ' Names are lower-cased and trimmed so they compare with the lower-cased first
                    ' names extracted below.
                    sMaleNames(iMaleNames) = sName.ToLower.Trim
                End If
                sName = srNames.ReadLine
            Loop
            srNames.Close()
            Application.DoEvents()
            ' Sorting entries 1 to iMaleNames readies the list for
            ' i_FindStringPositionInSortedArray, which is searched over the same range.
            QuickSortStrings(sMaleNames, 1, iMaleNames, 0)

            srNames = New System.IO.StreamReader(sFemaleNamesFile)
            sName = srNames.ReadLine
            iFemaleNames = 0
            Do While Not sName Is Nothing
                If sName <> "" Then
                    iFemaleNames = iFemaleNames + 1
                    sFemaleNames(iFemaleNames) = sName.ToLower.Trim
                End If
                sName = srNames.ReadLine
            Loop
            srNames.Close()
            Application.DoEvents()
            QuickSortStrings(sFemaleNames, 1, iFemaleNames, 0)
        End If
        Dim iSpacePosition As Integer

        iSpacePosition = sUserName.IndexOf(" ")
        ' A leading space would give position 0, so the name is trimmed and searched again;
        ' because sUserName is ByRef, the trimmed value goes back to the caller.
        If iSpacePosition = 0 Then sUserName = sUserName.Trim : iSpacePosition = sUserName.IndexOf(" ")

        Dim sFirstName As String
        Dim bNameOK As Boolean
        ' With no space, the name is cut at its first underscore or inner capital, so "JohnSmith"
        ' gives "john".
        If iSpacePosition < 0 Then
            sFirstName = s_ExtractFirstPartOfCamelCase(sUserName).ToLower
            bNameOK = True
        End If

        ' With a space, the first word is used, so "Mary Jones" gives "mary".
        If iSpacePosition > 0 Then
            sFirstName = sUserName.Substring(0, iSpacePosition).ToLower
            bNameOK = True
        End If

        ' One-letter first names count as unknown. The male list is searched first, so a name on
        ' both lists is classed as male; only a result above 0 counts as a hit.
        If bNameOK AndAlso sFirstName.Length > 1 Then
            If i_FindStringPositionInSortedArray(sFirstName, sMaleNames, 1, iMaleNames) > 0 Then
                Return MALE
            ElseIf i_FindStringPositionInSortedArray(sFirstName, sFemaleNames, 1, iFemaleNames) > 0 Then
                Return FEMALE
            Else
                Return UNKNOWNGENDER
            End If
        Else
            Return UNKNOWNGENDER
        End If

    End Function

    ''' <summary>
    ''' Returns the part of a username before its first underscore (unless the underscore comes
    ''' first), then before its first upper-case letter after position 0. For example,
    ''' "JohnSmith_99" gives "John" and "anna" stays "anna"; Nothing and one-character strings come
    ''' back unchanged.
    ''' </summary>
    Function s_ExtractFirstPartOfCamelCase(ByVal sText As String) As String
        If sText Is Nothing OrElse sText.Length < 2 Then Return sText

        'first split on '_'
        Dim iFirstUnderscorePos As Integer
        iFirstUnderscorePos = sText.IndexOf("_")
        If iFirstUnderscorePos > 0 Then sText = sText.Substring(0, iFirstUnderscorePos)

        Dim c As Integer 'current
        For c = 1 To sText.Length - 1
            ' The scan starts at index 1 so an initial capital is kept, and only a later capital
            ' ends the first part.
            If Char.IsUpper(CChar(sText.Substring(c, 1))) Then
                Return sText.Substring(0, c)
            End If
        Next c
        Return sText
    End Function

    ''' <summary>
    ''' Yes processes every .txt file in the chosen file's folder, No processes the chosen file
    ''' alone, and Cancel does nothing; each output name adds "_eqRatings.txt" to the input name
    ''' passed through s_ChopFileNameExtension.
    ''' </summary>
    Private Sub mnuMakeLargestEqualSampleSubset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMakeLargestEqualSampleSubset.Click

        Try
            ofdOpenFile.FileName = "E:\data\TripAdvisor\parts 1-2\UK only\TripAdvisorParts1and2UK only_sorted_Hotels-1.0-nodupAuth.txt"
        Catch err As Exception

        End Try
        ofdOpenFile.Title = "Select input file"

        If ofdOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return
        Dim sInputFile As String
        sInputFile = ofdOpenFile.FileName
        Dim iLinesPerCategory As Integer
        Dim iLinesSaved As Integer
        Dim sOutputFile As String
        Dim sRatings As String
        Select Case MsgBox("Do the same for all text files in the same folder?", MsgBoxStyle.YesNoCancel)
            Case MsgBoxResult.Cancel
            Case MsgBoxResult.No
                sOutputFile = s_ChopFileNameExtension(sInputFile) & "_eqRatings.txt"
                If System.IO.File.Exists(sOutputFile) Then
                    sfdSaveFile.FileName = sOutputFile
                    sfdSaveFile.Title = "Enter output file name"
                    If sfdSaveFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
                    sOutputFile = sfdSaveFile.FileName
                End If

                Me.Cursor = Cursors.WaitCursor
                Application.DoEvents()
                MakeLargestEqualSampleSubset(sInputFile, sOutputFile, iLinesPerCategory, iLinesSaved, sRatings)
                Me.Cursor = Cursors.Default
                MsgBox("Finished! " & iLinesPerCategory & " lines per rating, a total of " & iLinesSaved & " saved to " & vbCrLf & _
                sOutputFile & vbCrLf & _
                sRatings)


            Case MsgBoxResult.Yes
                Dim sFiles() As String
                Me.Cursor = Cursors.WaitCursor
                Application.DoEvents()
                ' The file list is taken once, before anything is written, so the new _eqRatings
                ' files are not processed in the same run.
                sFiles = System.IO.Directory.GetFiles(s_GetPathOfFile(sInputFile), "*.txt")
                Dim iFile As Integer
                For iFile = 0 To UBound(sFiles)
                    sOutputFile = s_ChopFileNameExtension(sFiles(iFile)) & "_eqRatings.txt"
                    If System.IO.File.Exists(sOutputFile) Then
                        sfdSaveFile.FileName = sOutputFile
                        sfdSaveFile.Title = "Enter output file name"
                        ' Cancelling a rename ends the whole batch, and later files are left
                        ' unprocessed.
                        If sfdSaveFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
                        sOutputFile = sfdSaveFile.FileName
                    End If

                    ' Counters and the rating list are reset before each file, so the final
                    ' message reports the last file only.
                    iLinesSaved = 0
                    iLinesPerCategory = 0
                    sRatings = ""
                    Me.Text = s_GetFileNameOfFile(sFiles(iFile))
                    Application.DoEvents()
                    MakeLargestEqualSampleSubset(sFiles(iFile), sOutputFile, iLinesPerCategory, iLinesSaved, sRatings)
                Next
                Me.Cursor = Cursors.Default
                Me.Text = Application.ProductName
                MsgBox("Finished " & UBound(sFiles) + 1 & " files! For last file, " & iLinesPerCategory & " lines per rating, a total of " & iLinesSaved & " saved to " & vbCrLf & _
                sOutputFile & vbCrLf & _
                sRatings)

        End Select

    End Sub

    'Make equal number pf lines per category
    Friend Sub MakeEqualSampleRandomSubset(ByRef sInputFile As String, ByRef sOutputFile As String, ByRef iMaxPerCategory As Integer, ByRef iLinesSaved As Integer, ByRef sRatings As String)
        ' Keeps at most iMaxPerCategory randomly chosen lines for each distinct leading rating and
        ' writes them in their original order; iLinesSaved is only added to, and sRatings gets the
        ' distinct ratings in order of first appearance.
        Dim iTotalLines As Integer
        ' The line count sizes the per-line arrays before reading, so it must cover every line
        ' that has a tab.
        iTotalLines = i_CountLinesInFile(sInputFile)
        Me.Text = Me.Text & " counted... "
        Application.DoEvents()

        Dim iCategory As Integer
        Dim iTotalCategories As Integer
        Dim bCategoryFound As Boolean

        Dim iaRating(iTotalLines) As Integer
        Dim itemp As Integer
        Dim iLines As Integer
        Dim iTabPos As Integer

        'now read in the lines from the input file and keep a record of the lines in the input file for each category
        Dim iMaxCatItems As Integer
        iMaxCatItems = 10
        ' Category slots are used from 1 and are handed out in order of first appearance.
        Dim iaCatList(iMaxCatItems) As Integer
        Dim iCatCount(iMaxCatItems) As Integer

        Dim srIn As System.IO.StreamReader
        srIn = New System.IO.StreamReader(sInputFile)
        Dim sLine As String = srIn.ReadLine
        Do While Not sLine Is Nothing
            iTabPos = sLine.IndexOf(vbTab)
            ' Only lines with a tab after at least one character are numbered, here and in the
            ' writing pass, so a line gets the same number in both.
            If iTabPos > 0 Then
                ' The rating is the leading field read through Val, so "-1<tab>text" gives -1.
                itemp = CInt(Val(sLine.Substring(0, iTabPos)))
                iLines = iLines + 1
                bCategoryFound = False
                For iCategory = 1 To iTotalCategories
                    If itemp = iaCatList(iCategory) Then
                        iaRating(iLines) = iCategory
                        iCatCount(iCategory) = iCatCount(iCategory) + 1
                        bCategoryFound = True : Exit For
                    End If
                Next
                If Not bCategoryFound Then
                    iTotalCategories = iTotalCategories + 1
                    iaRating(iLines) = iTotalCategories
                    iaCatList(iTotalCategories) = itemp
                    iCatCount(iTotalCategories) = iCatCount(iTotalCategories) + 1
                End If
            End If
            sLine = srIn.ReadLine
        Loop

        srIn.Close()
        Me.Text = Me.Text & " read in..." : Application.DoEvents()

        ' For example, ratings first seen in the order 2, -2, 0 give "2, -2, 0".
        sRatings = CStr(iaCatList(1))
        For iCategory = 2 To iTotalCategories
            sRatings = sRatings & ", " & CStr(iaCatList(iCategory))
        Next
        'next shuffle the indices of the lines in the main file so that they are in a randome order
        Dim iaIndex(iLines) As Integer
        Dim fRandom(iLines) As Double
        Dim bUsed() As Boolean
        ReDim bUsed(iLines)
        For itemp = 1 To iLines
            ' Each line gets a random key, and sorting the keys with iaIndex alongside leaves the
            ' line numbers in random order.
            fRandom(itemp) = Rnd() : iaIndex(itemp) = itemp
        Next
        QuickSortDoubleViaIndex(fRandom, iaIndex, 1, iLines)

        'now read through the file storing the next xx ones in the random list
        Dim iUsed() As Integer
        ReDim iUsed(iTotalCategories)

        Dim iLineCategory As Integer
        ' Walking the shuffled order keeps the first iMaxPerCategory lines met in each category.
        ' For example, with a cap of 2, four lines rated 1 and one rated -1 keep two random
        ' rating-1 lines and the -1 line.
        For itemp = 1 To iLines
            iLineCategory = iaRating(iaIndex(itemp))
            If iUsed(iLineCategory) < iMaxPerCategory Then
                iUsed(iLineCategory) = iUsed(iLineCategory) + 1
                bUsed(iaIndex(itemp)) = True
            Else
                bUsed(iaIndex(itemp)) = False
            End If
        Next

        'finally read through the file again and output the kosher ones
        Dim swOut As System.IO.StreamWriter
        swOut = New System.IO.StreamWriter(sOutputFile)
        Application.DoEvents()

        Me.Text = Me.Text & " writing..." : Application.DoEvents()

        ' The input is reopened to write the kept lines in their original order, matching each
        ' line to bUsed by the same tab test as the first pass.
        srIn = New System.IO.StreamReader(sInputFile)
        sLine = srIn.ReadLine
        iLines = 0
        Do While Not sLine Is Nothing
            iTabPos = sLine.IndexOf(vbTab)
            If iTabPos > 0 Then
                iLines = iLines + 1
                If bUsed(iLines) Then
                    swOut.WriteLine(sLine)
                    iLinesSaved = iLinesSaved + 1
                End If
            End If
            sLine = srIn.ReadLine
        Loop

        srIn.Close()
        swOut.Close()

    End Sub

    Public Function s_ListColumnHeaders(ByRef sFileName As String, ByVal iHeaderLine As Integer) As String
        ' The fields of line iHeaderLine (0 = first) of a tab-delimited file, numbered from 1.
        Dim sLine As String = Nothing
        Dim srIn As New System.IO.StreamReader(sFileName)
        For i As Integer = 0 To iHeaderLine
            sLine = srIn.ReadLine
        Next
        srIn.Close()
        If sLine Is Nothing Then Return ""
        Dim sHeaders() As String = sLine.Split(CChar(vbTab))
        Dim sList As String = ""
        For i As Integer = 0 To UBound(sHeaders)
            sList &= CStr(i + 1) & " " & sHeaders(i) & vbCrLf
        Next
        Return sList
    End Function

    ''' <summary>
    ''' Gives the type's name for output file names; any value other than the three listed gives
    ''' "Dual".
    ''' </summary>
    Public Function s_SentiType(ByVal iOutputType As Integer) As String
        Select Case iOutputType
            Case igSCALE : Return "Scale"
            Case igTRINARY : Return "Trinary"
            Case igBINARY : Return "Binary"
            Case Else : Return "Dual"
        End Select
    End Function

#End Region
End Class
