' Edits ARFF files column by column and scores attributes against a class stored as the last
' attribute. The file-editing routines copy the header and load the attribute list, then stream
' each data row through a Boolean mask indexed from 1 per attribute. RemoveRareFeatures builds
' that mask from non-zero counts, and MoveColumnToEndOfArff and RemoveColumnFromArff build it from
' one chosen column. The scoring and export routines work on Integer arrays indexed (attribute,
' case), both from 1, with the class in row iAttributeCount. Readers are passed between helpers
' and read forward, so header, attributes and data must be handled in that order.
Partial Friend Module DataMining
    ''' <summary>
    ''' Writes one line per attribute from 1 to iAttributeCount: the score with six decimals, a tab,
    ''' then the name; slot 0 of each array is never read.
    ''' </summary>
    Sub PrintAttributeValues(ByRef fIG() As Double, ByRef iDataCount As Integer, ByRef sAttributes() As String, ByRef iAttributeCount As Integer, ByRef swNew As IO.StreamWriter)
        Dim i As Integer
        For i = 1 To iAttributeCount
            swNew.WriteLine(Format(fIG(i), "0.000000") + vbTab + sAttributes(i))
        Next
    End Sub

    ''' <summary>
    ''' Reads the file twice. The first pass counts, for each column, the rows whose value parses
    ''' above zero. A column is kept when that count reaches iMinColsToKeep; for example, with 3 a
    ''' column positive in only 2 rows is dropped. Every column, including the last one, is judged
    ''' this way.
    ''' </summary>
    Sub RemoveRareFeatures(ByVal sArffFile As String, ByVal iMinColsToKeep As Integer, ByVal sNewArffFile As String, Optional ByVal bSilent As Boolean = False)
        'count the number of times each attribute in the data has a non-zero value, and save to array

        Dim srArff As New IO.StreamReader(sArffFile)
        Dim iAttributes As Integer = 0
        Dim sAttributes() As String

        LoadArffAttributes(srArff, sAttributes, iAttributes)

        ' Column c of a row, counted from 0, is tallied at c + 1 so the counts line up with the
        ' 1-based attribute numbers used by bDeleteColArray.
        Dim NonZeroCounts(iAttributes + 1) As Integer
        Dim fValue As Single
        Dim iCountKeep As Integer

        Dim sLine As String = srArff.ReadLine
        While Not sLine Is Nothing
            If sLine <> "" Then
                Dim sCols() As String = sLine.Split(",")
                For c = 0 To UBound(sCols)
                    ' Val gives 0 for text that does not start with a number, so nominal labels
                    ' and negative values never add to a count.
                    fValue = Val(sCols(c))
                    If fValue > 0 Then NonZeroCounts(c + 1) += 1
                Next
            End If
            sLine = srArff.ReadLine
        End While

        srArff.Close()

        'decide which columns to delete

        Dim bDeleteColArray(iAttributes) As Boolean
        For c = 1 To iAttributes
            If NonZeroCounts(c) >= iMinColsToKeep Then
                bDeleteColArray(c) = False
                iCountKeep += 1
            Else
                bDeleteColArray(c) = True
            End If
        Next

        'save file with selected cols

        srArff = New IO.StreamReader(sArffFile)
        iAttributes = 0

        LoadArffAttributes(srArff, sAttributes, iAttributes)
        Dim swNew As New IO.StreamWriter(sNewArffFile)
        Try
            PrintSelectedAttributes(sAttributes, iAttributes, bDeleteColArray, swNew, False)
            ' With both flags False only the kept columns are written and no message box is shown.
            PrintSelectedDataAndOptionalDeletedCols(srArff, bDeleteColArray, iAttributes, swNew, False, False)
        Finally
            swNew.Close()
            srArff.Close()
        End Try

        ' The log is named after the output file with its extension replaced by " log.txt", and
        ' lists the names flagged for deletion.
        LogRemovedFeatures(sAttributes, iAttributes, bDeleteColArray, s_ChopFileNameExtension(sNewArffFile) + " log.txt")
        If bSilent = False Then
            MsgBox("Finished! Results in " + sNewArffFile + vbCrLf + "Kept " & iCountKeep & " out of " & iAttributes)
        End If
    End Sub
    ''' <summary>
    ''' Writes a heading line, then the name of each attribute whose delete flag is set, in
    ''' attribute order; an existing file at sLogFile is overwritten.
    ''' </summary>
    Private Sub LogRemovedFeatures(ByRef sAttributes() As String, ByVal iAttributesCount As Integer, ByRef bDelete() As Boolean, ByRef sLogFile As String)
        Dim swOutput As New IO.StreamWriter(sLogFile)
        swOutput.WriteLine("List of removed features")
        For iAttribute = 1 To iAttributesCount
            If bDelete(iAttribute) Then swOutput.WriteLine(sAttributes(iAttribute))
        Next
        swOutput.Close()
    End Sub

    ''' <summary>
    ''' Copies the header, then rewrites the attribute list without the chosen column and appends
    ''' that column's declaration last. PrintSelectedDataAndOptionalDeletedCols then moves the same
    ''' column to the end of each data row, so declarations and values stay in the same order.
    ''' iColToMove is a 1-based attribute index.
    ''' </summary>
    Sub MoveColumnToEndOfArff(ByVal sArffFile As String, ByVal iColToMove As Integer, ByVal sNewArffFile As String, Optional ByVal bSilent As Boolean = False)
        Dim i_Attributes As Integer = 0
        Dim s_Attributes() As String
        Dim srArff As New IO.StreamReader(sArffFile)
        Dim swArff As New IO.StreamWriter(sNewArffFile)
        i_PrintArffHeader(srArff, swArff, True)
        LoadArffAttributes(srArff, s_Attributes, i_Attributes)

        Dim iResult As Integer
        ' Only a Yes answer proceeds; No and Cancel both abort, and silent mode always proceeds.
        If bSilent = False AndAlso MsgBox("Move attribute to end: " & s_Attributes(iColToMove), MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then
            iResult = 0
        Else
            iResult = 1
        End If

        If iResult Then

            Dim bColsToDelete(i_Attributes) As Boolean
            bColsToDelete(iColToMove) = True
            Try
                PrintSelectedAttributes(s_Attributes, i_Attributes, bColsToDelete, swArff, False)
                ' Written after the other kept declarations so it becomes the last attribute,
                ' matching where the deleted-column values are placed in each row.
                swArff.WriteLine(s_Attributes(iColToMove))
                PrintSelectedDataAndOptionalDeletedCols(srArff, bColsToDelete, i_Attributes, swArff, True, Not bSilent)
            Finally
                swArff.Close()
                srArff.Close()
            End Try
        Else
            ' The StreamWriter already created the output file, so on abort it is closed and
            ' deleted, leaving no partial file.
            swArff.Close()
            IO.File.Delete(sNewArffFile)
        End If
        srArff.Close()

    End Sub

    ''' <summary>
    ''' Same flow as MoveColumnToEndOfArff, but the flagged column is dropped from the declarations
    ''' and every row by PrintSelectedData instead of being moved. When not silent, both printing
    ''' steps may report what they wrote.
    ''' </summary>
    Sub RemoveColumnFromArff(ByVal sArffFile As String, ByVal iColToRemove As Integer, ByVal sNewArffFile As String, Optional ByVal bSilent As Boolean = False)
        Dim i_Attributes As Integer = 0
        Dim s_Attributes() As String
        Dim srArff As New IO.StreamReader(sArffFile)
        Dim swArff As New IO.StreamWriter(sNewArffFile)
        i_PrintArffHeader(srArff, swArff, True)
        LoadArffAttributes(srArff, s_Attributes, i_Attributes)

        Dim iResult As Integer
        If bSilent = False AndAlso MsgBox("Remove attribute: " & s_Attributes(iColToRemove), MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then
            iResult = 0
        Else
            iResult = 1
        End If

        If iResult Then

            Dim bColsToDelete(i_Attributes) As Boolean
            bColsToDelete(iColToRemove) = True
            Try
                PrintSelectedAttributes(s_Attributes, i_Attributes, bColsToDelete, swArff, Not bSilent)
                PrintSelectedData(srArff, bColsToDelete, i_Attributes, swArff, Not bSilent)
            Finally
                swArff.Close()
                srArff.Close()
            End Try
        Else
            swArff.Close()
            IO.File.Delete(sNewArffFile)
        End If
        srArff.Close()

    End Sub

    ''' <summary>
    ''' Both readers are read forward in step: each header is copied, then both attribute lists are
    ''' loaded. PrintNonDuplicateAttributes fills bDeleteAttribute2, which must be passed on so
    ''' PrintDataWithoutDuplicates skips the same second-file columns in the data that were left out
    ''' of the attribute list.
    ''' </summary>
    Sub CombineTwoARFFs(ByVal sArffFile1 As String, ByVal sArffFile2 As String, ByVal bVerbose As Boolean, ByVal sMergedArffFile As String)

        Dim srArff1 As New IO.StreamReader(sArffFile1)
        Dim srArff2 As New IO.StreamReader(sArffFile2)
        Dim swArffOut As New IO.StreamWriter(sMergedArffFile)

        i_PrintArffHeader(srArff1, swArffOut, False)
        i_PrintArffHeader(srArff2, swArffOut, True)

        Dim sAttributes1() As String
        Dim iAttributes1 As Integer = 0
        Dim sAttributes2() As String
        Dim iAttributes2 As Integer = 0

        LoadArffAttributes(srArff1, sAttributes1, iAttributes1)
        LoadArffAttributes(srArff2, sAttributes2, iAttributes2)

        Dim bDeleteAttribute2() As Boolean
        PrintNonDuplicateAttributes(sAttributes1, iAttributes1, sAttributes2, iAttributes2, bVerbose, bDeleteAttribute2, swArffOut)

        Try
            PrintDataWithoutDuplicates(srArff1, srArff2, bDeleteAttribute2, iAttributes2, swArffOut)
        Finally
            srArff1.Close()
            srArff2.Close()
            swArffOut.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes kept columns, then iMissingAttributesCount zeros, then the held penultimate and final
    ''' values. The held columns are forced into the caller's mask so they are not written twice.
    ''' Example: five attributes, none deleted, both held, two missing: a,b,c,d,e becomes
    ''' a,b,c,0,0,d,e.
    ''' </summary>
    Sub PrintSelectedDataAndInsertBlanksBeforeFinalAttributes(ByRef srArff As IO.StreamReader, ByRef bDelete() As Boolean, ByVal iAttributesCount As Integer, ByRef swOutput As IO.StreamWriter, ByVal bVerbose As Boolean, ByVal iMissingAttributesCount As Integer, ByVal bHoldPenultimateAttribute As Boolean, ByVal bHoldFinalAttribute As Boolean)

        If Not bHoldFinalAttribute Then
            ' The warning does not stop the routine; it carries on with whatever flags were
            ' passed.
            MsgBox("Error! Only use PrintSelectedDataAndInsertBlanks if bHoldFinalAttribute=true ")
        End If
        If bHoldPenultimateAttribute Then
            bDelete(iAttributesCount - 1) = True
        End If
        If bHoldFinalAttribute Then
            bDelete(iAttributesCount) = True
        End If

        'work out last attribute to keep
        Dim iAttributeKeep As Integer
        ' iAttributeKeep is the highest attribute not flagged, so the column loop stops there and
        ' skips the flagged tail.
        For iAttribute = 1 To iAttributesCount
            If bDelete(iAttribute) = False Then iAttributeKeep = iAttribute
        Next

        swOutput.WriteLine("@data")

        Dim iLineCount As Integer
        Dim sLine As String = srArff.ReadLine
        While Not sLine Is Nothing
            If sLine <> "" Then
                Dim sCols() As String = sLine.Split(",")
                For iAttribute = 1 To iAttributeKeep
                    If bDelete(iAttribute) = False Then swOutput.Write(sCols(iAttribute - 1) + ",")
                Next
                'print extra cols
                For iCount = 1 To iMissingAttributesCount
                    swOutput.Write("0,")
                Next
                If bHoldPenultimateAttribute Then
                    swOutput.Write(sCols(iAttributesCount - 2) + ",")
                End If
                If bHoldFinalAttribute Then
                    swOutput.WriteLine(sCols(iAttributesCount - 1))
                End If
            End If
            sLine = srArff.ReadLine
            ' Counts every line read, blank ones included, so the reported total can exceed the
            ' number of rows written.
            iLineCount += 1
        End While

        If bVerbose Then
            MsgBox(iLineCount & " lines of data saved", MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Writes kept columns in order. When bPrintDeletedColsAtEnd is set, the flagged columns follow
    ''' after the last kept one, each row keeping its own order. Example: four columns with column 2
    ''' flagged: a,b,c,d gives a,c,d,b, or a,c,d without the flag. At least one column must be kept,
    ''' because the last kept index is used to read sCols.
    ''' </summary>
    Sub PrintSelectedDataAndOptionalDeletedCols(ByRef srArff As IO.StreamReader, ByRef bDelete() As Boolean, ByVal iAttributesCount As Integer, ByRef swOutput As IO.StreamWriter, ByVal bPrintDeletedColsAtEnd As Boolean, ByVal bVerbose As Boolean)

        'work out last column to keep
        Dim iLastColToKeep As Integer
        For iAttribute = 1 To iAttributesCount
            If bDelete(iAttribute) = False Then iLastColToKeep = iAttribute
        Next

        swOutput.WriteLine("@data")

        Dim iLineCount As Integer
        Dim sLine As String = srArff.ReadLine
        While Not sLine Is Nothing
            If sLine <> "" Then
                Dim sOptionalEndCols As String = ""
                Dim sCols() As String = sLine.Split(",")
                For iAttribute = 1 To iLastColToKeep - 1
                    ' Flagged columns before the last kept one are gathered here whether or not
                    ' they will be printed; the string is only used when bPrintDeletedColsAtEnd is
                    ' set.
                    If bDelete(iAttribute) = False Then swOutput.Write(sCols(iAttribute - 1) + ",") Else sOptionalEndCols += sCols(iAttribute - 1) + ","
                Next
                If bPrintDeletedColsAtEnd Then
                    ' Flagged columns after the last kept one are only gathered in this second
                    ' loop.
                    For iAttribute = iLastColToKeep To iAttributesCount
                        If bDelete(iAttribute) Then sOptionalEndCols += sCols(iAttribute - 1) + ","
                    Next
                    If sOptionalEndCols <> "" Then
                        ' Substring drops the trailing comma left by the gathering loops, so the
                        ' line does not end with an empty field.
                        swOutput.WriteLine(sCols(iLastColToKeep - 1) + "," + sOptionalEndCols.Substring(0, sOptionalEndCols.Length - 1))
                    Else
                        swOutput.WriteLine(sCols(iLastColToKeep - 1))
                    End If

                Else
                    'print the last kept col
                    swOutput.WriteLine(sCols(iLastColToKeep - 1))
                End If

            End If
            sLine = srArff.ReadLine
            iLineCount += 1
        End While

        If bVerbose Then
            MsgBox(iLineCount & " lines of data saved", MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Produces the same rows as PrintSelectedData but builds each row in one StringBuilder that is
    ''' reused across rows. The starting capacity of (kept columns + 2) * 3 characters is only an
    ''' initial size and grows as needed.
    ''' </summary>
    Sub PrintSelectedData_SlowerWithStringbuilder(ByRef srArff As IO.StreamReader, ByRef bDelete() As Boolean, ByVal iAttributesCount As Integer, ByRef swOutput As IO.StreamWriter, ByVal bVerbose As Boolean)

        Dim iLastColToKeep As Integer
        Dim iColsToKeep As Integer
        For iAttribute = 1 To iAttributesCount
            If bDelete(iAttribute) = False Then
                iLastColToKeep = iAttribute
                iColsToKeep += 1
            End If
        Next

        'use string builder as more efficient for concatenating many strings
        'http://stackoverflow.com/questions/811665/string-concatenation-speed
        Dim sbLine As New Text.StringBuilder((iColsToKeep + 2) * 3)

        swOutput.WriteLine("@data")

        Dim iLineCount As Integer
        Dim sLine As String = srArff.ReadLine
        While Not sLine Is Nothing
            If sLine <> "" Then
                ' Clear empties the builder so the previous row's text is not carried into the
                ' next row.
                sbLine.Clear()
                Dim sCols() As String = sLine.Split(",")

                For iAttribute = 1 To iLastColToKeep - 1
                    If bDelete(iAttribute) = False Then
                        sbLine.Append(sCols(iAttribute - 1) + ",")
                    End If
                Next
                sbLine.Append(sCols(iLastColToKeep - 1))
                swOutput.WriteLine(sbLine.ToString)
            End If
            sLine = srArff.ReadLine
            iLineCount += 1
        End While
        If bVerbose Then
            MsgBox(iLineCount & " lines of data saved", MsgBoxStyle.Information)
        End If

    End Sub

    Sub PrintSelectedData(ByRef srArff As IO.StreamReader, ByRef bDelete() As Boolean, ByVal iAttributesCount As Integer, ByRef swOutput As IO.StreamWriter, ByVal bVerbose As Boolean)

        Dim iLastColToKeep As Integer
        For iAttribute = 1 To iAttributesCount
            If bDelete(iAttribute) = False Then iLastColToKeep = iAttribute
        Next

        swOutput.WriteLine("@data")

        Dim iLineCount As Integer
        Dim sLine As String = srArff.ReadLine
        While Not sLine Is Nothing
            If sLine <> "" Then
                Dim sCols() As String = sLine.Split(",")
                For iAttribute = 1 To iLastColToKeep - 1
                    If bDelete(iAttribute) = False Then
                        swOutput.Write(sCols(iAttribute - 1) + ",")
                    End If
                Next
                swOutput.WriteLine(sCols(iLastColToKeep - 1))
            End If
            sLine = srArff.ReadLine
            iLineCount += 1
        End While
        If bVerbose Then
            MsgBox(iLineCount & " lines of data saved", MsgBoxStyle.Information)
        End If

    End Sub

    ''' <summary>
    ''' Writes one line per case: the class value from row iAttributeCount, then index:value pairs
    ''' for the non-zero attributes 1 to iAttributeCount - 1. Example: attributes 0,3,0 with class 1
    ''' give "1 2:3 ". Indices keep the 1-based attribute numbers, as SVMlight feature numbers start
    ''' at 1.
    ''' </summary>
    Sub SaveDataToSVMlightFormat(ByRef iData(,) As Integer, ByVal iAttributeCount As Integer, ByRef iDataCount As Integer, ByRef sSVMlightOut As String)
        Dim iAttribute As Integer

        Dim swOutput As New IO.StreamWriter(sSVMlightOut)
        For iCase = 1 To iDataCount
            swOutput.Write(iData(iAttributeCount, iCase) & " ")
            For iAttribute = 1 To iAttributeCount - 1
                If iData(iAttribute, iCase) <> 0 Then
                    swOutput.Write(iAttribute & ":" & iData(iAttribute, iCase) & " ")
                End If
            Next
            swOutput.WriteLine()
        Next
        swOutput.Close()
    End Sub

    ''' <summary>
    ''' ReDim discards fCorr's old contents. Slot 0 and the class slot stay 0, and each other slot
    ''' holds the correlation of that attribute row with the class row, taken across all four arrays
    ''' with each array's own case range.
    ''' </summary>
    Sub CorrelationsBetweenAttributesAndClass_Multi(ByRef iData1(,) As Integer, ByRef iData2(,) As Integer, ByRef iData3(,) As Integer, ByRef iData4(,) As Integer, ByVal iAttributeCount As Integer, ByRef iDataCount1 As Integer, ByRef iDataCount2 As Integer, ByRef iDataCount3 As Integer, ByRef iDataCount4 As Integer, ByRef iDataCountAll As Integer, ByRef bUseDataCol() As Boolean, ByRef fCorr() As Double)
        ReDim fCorr(iAttributeCount)

        'overall calculations
        For iAttribute = 1 To iAttributeCount - 1
            fCorr(iAttribute) = f_PearsonCorrelationBetweenArrayRows_Multi(iData1, iData2, iData3, iData4, iAttribute, iAttributeCount, 1, iDataCount1, 1, iDataCount2, 1, iDataCount3, 1, iDataCount4, bUseDataCol)
        Next
    End Sub

    ''' <summary>
    ''' Fills fCorr from slot 1 to iAttributeCount - 1 with each attribute row's correlation against
    ''' the class row over cases 1 to iDataCount.
    ''' </summary>
    Sub CorrelationsBetweenAttributesAndClass(ByRef iData(,) As Integer, ByVal iAttributeCount As Integer, ByRef iDataCount As Integer, ByRef fCorr() As Double)
        ReDim fCorr(iAttributeCount)

        'overall calculations
        For iAttribute = 1 To iAttributeCount - 1
            fCorr(iAttribute) = f_PearsonCorrelationBetweenArrayRows(iData, iAttribute, iAttributeCount, 1, iDataCount)
        Next
    End Sub
    ''' <summary>
    ''' Same as the overload above, but passes bUseDataCol through to the correlation function.
    ''' </summary>
    Sub CorrelationsBetweenAttributesAndClass(ByRef iData(,) As Integer, ByVal iAttributeCount As Integer, ByRef iDataCount As Integer, ByRef bUseDataCol() As Boolean, ByRef fCorr() As Double)
        ReDim fCorr(iAttributeCount)

        'overall calculations
        For iAttribute = 1 To iAttributeCount - 1
            fCorr(iAttribute) = f_PearsonCorrelationBetweenArrayRows(iData, iAttribute, iAttributeCount, 1, iDataCount, bUseDataCol)
        Next
    End Sub


    ''' <summary>
    ''' For each attribute except the class, the distinct values are found by linear search, and
    ''' class counts are taken for the cases with each value. The entropies of those groups,
    ''' weighted by group size, are subtracted from the overall class entropy. Example: classes
    ''' 0,0,1,1 with values 5,5,7,7 give a gain of 1, while a constant attribute gives 0. Slot 0 and
    ''' the class slot stay 0.
    ''' </summary>
    Sub InformationGainBetweenAttributesAndClass(ByRef iData(,) As Integer, ByVal iAttributeCount As Integer, ByRef iDataCount As Integer, ByRef fIG() As Double)

        'this calculates the change in entropy between caluclating the overall entropy for the data set
        'and the entropy for given attributes, i.e. the information gain for given attributes to being variables of the data.
        Dim iClass() As Integer 'counts the number of times each class occurs, used for calculating overall entropy only
        Dim iFirstClass As Integer
        Dim iLastClass As Integer
        Dim fOverallEntropy As Double

        Dim iAttributeValue() As Integer
        Dim bAttributeValueExists As Boolean

        Dim fEntropyGivenAttribute As Double
        Dim iCount() As Integer
        Dim fAttributeValueProb As Double

        ' An attribute has at most one distinct value per case, indexed from 1.
        ReDim iAttributeValue(iDataCount)
        ReDim fIG(iAttributeCount)
        CalculateClassesAndEntropyOfData(iData, iAttributeCount, iDataCount, iClass, iFirstClass, iLastClass, fOverallEntropy)

        ' One count array covering the full class range is shared across attributes and values,
        ' and is reset before each value is counted.
        ReDim iCount(iLastClass - iFirstClass)

        Dim iUniqueAttributeValues As Integer
        Dim iUnique As Integer
        Dim fEntropyCurrentValue As Double
        For iAttribute = 1 To iAttributeCount - 1

            'get unique attrbute values found in data for given attribute
            iUniqueAttributeValues = 0
            For iCase = 1 To iDataCount
                bAttributeValueExists = False
                ' Distinct values are kept in first-seen order in slots 1 to
                ' iUniqueAttributeValues, and this search makes the pass quadratic in the number
                ' of cases.
                For i = 1 To iUniqueAttributeValues
                    If iAttributeValue(i) = iData(iAttribute, iCase) Then
                        bAttributeValueExists = True
                        Exit For
                    End If
                Next
                If Not bAttributeValueExists Then
                    iUniqueAttributeValues += 1
                    iAttributeValue(iUniqueAttributeValues) = iData(iAttribute, iCase)
                End If
            Next

            'calculate entropy for the data given the unique attribute values - summed over all attribute values 
            fEntropyGivenAttribute = 0
            For iAttributeV = 1 To iUniqueAttributeValues

                'get counts of each class for cases with given attribute value
                iUnique = 0
                For iC = iFirstClass To iLastClass
                    iCount(iC - iFirstClass) = 0
                Next
                For iCase = 1 To iDataCount
                    If iAttributeValue(iAttributeV) = iData(iAttribute, iCase) Then
                        ' Subtracting iFirstClass maps class values, which may be negative, onto
                        ' indexes from 0.
                        iCount(iData(iAttributeCount, iCase) - iFirstClass) += 1
                        iUnique += 1 'total unique data entries for given attribute value
                    End If
                Next

                'calculate entropy for given attribute value - summer over classes
                fEntropyCurrentValue = 0
                For iC = iFirstClass To iLastClass
                    ' iUnique is never zero here because each distinct value was taken from at
                    ' least one case.
                    fAttributeValueProb = iCount(iC - iFirstClass) / iUnique
                    If fAttributeValueProb > 0 Then fEntropyCurrentValue -= fAttributeValueProb * Math.Log(fAttributeValueProb, 2)
                Next

                'the data entropy is the weighted sum of the entropy for the individual attribute values
                fEntropyGivenAttribute += fEntropyCurrentValue * iUnique / iDataCount
            Next

            'information gain of the attribute is the change in entropy when the data is divided by the attribute
            fIG(iAttribute) = fOverallEntropy - fEntropyGivenAttribute

        Next

    End Sub

    ''' <summary>
    ''' Reads the class from row iAttributeCount, sizes iClass to the class range and counts each
    ''' class at offset class - iFirstClass. The entropy is added to the incoming fOverallEntropy,
    ''' so callers pass it as zero, as InformationGainBetweenAttributesAndClass does with a fresh
    ''' local. Example: classes 1,1,1,3 give counts [3,0,1] and entropy of about 0.811.
    ''' </summary>
    Sub CalculateClassesAndEntropyOfData(ByRef iData(,) As Integer, ByVal iAttributeCount As Integer, ByRef iDataCount As Integer, ByRef iClass() As Integer, ByRef iFirstClass As Integer, ByRef iLastClass As Integer, ByRef fOverallEntropy As Double)
        'this calculates the number of each type of CLASS in the data and the entropy of the data

        'find range of classes
        iFirstClass = 99999
        iLastClass = -999999
        Dim fProb As Double

        For iCase = 1 To iDataCount
            If iData(iAttributeCount, iCase) < -4 Or iData(iAttributeCount, iCase) > 99999 Then
                MsgBox("Class out of range -4-99999! " + CStr(iData(iAttributeCount, iCase)))
                End
            End If
            If iData(iAttributeCount, iCase) < iFirstClass Then iFirstClass = iData(iAttributeCount, iCase)
            If iData(iAttributeCount, iCase) > iLastClass Then iLastClass = iData(iAttributeCount, iCase)
        Next
        ReDim iClass(iLastClass - iFirstClass)

        'count occurences of each class
        For iCase = 1 To iDataCount
            iClass(iData(iAttributeCount, iCase) - iFirstClass) += 1
        Next

        'entropy for whole dataset 
        For iC = iFirstClass To iLastClass
            fProb = iClass(iC - iFirstClass) / iDataCount
            'note probability of 0 and entropy of 0
            If fProb > 0 Then fOverallEntropy = fOverallEntropy - fProb * Math.Log(fProb, 2)
        Next
    End Sub

    ''' <summary>
    ''' Splits rows in file order into four arrays: the first iDataCount1 rows go to iData1, the
    ''' next iDataCount2 to iData2, the next iDataCount3 to iData3, and all later rows to iData4.
    ''' For example, with counts 10, 5 and 5, rows 21 to 25 become cases 1 to 5 of iData4. The
    ''' caller must size each array (iAttributeCount, count) beforehand.
    ''' </summary>
    Sub LoadArffData_Multi(ByRef srArff As IO.StreamReader, ByVal iAttributeCount As Integer, ByRef iData1(,) As Integer, ByRef iDataCount1 As Integer, ByRef iData2(,) As Integer, ByRef iDataCount2 As Integer, ByRef iData3(,) As Integer, ByRef iDataCount3 As Integer, ByRef iData4(,) As Integer, ByRef iDataCount4 As Integer)

        Dim iCase As Integer
        Dim iAttribute As Integer
        Dim sLine As String
        Try
            sLine = srArff.ReadLine
            While Not sLine Is Nothing
                If sLine <> "" Then
                    iCase += 1
                    Dim sCols() As String = sLine.Split(",")
                    ' UBound is the field count minus one, so a row must have exactly
                    ' iAttributeCount fields.
                    If UBound(sCols) <> iAttributeCount - 1 Then
                        MsgBox("Error reading data at row " & iCase & " because " & UBound(sCols) + 1 & " cols in data when expecting " & iAttributeCount, , "LoadArffData")
                        End
                    End If
                    If iCase <= iDataCount1 Then
                        For iAttribute = 1 To iAttributeCount
                            ' Val returns a Double that is converted to Integer on assignment, so
                            ' fractional values are rounded.
                            iData1(iAttribute, iCase) = Val(sCols(iAttribute - 1))
                        Next
                    Else
                        If iCase - iDataCount1 <= iDataCount2 Then
                            For iAttribute = 1 To iAttributeCount
                                iData2(iAttribute, iCase - iDataCount1) = Val(sCols(iAttribute - 1))
                            Next
                        Else
                            If iCase - iDataCount1 - iDataCount2 <= iDataCount3 Then
                                For iAttribute = 1 To iAttributeCount
                                    iData3(iAttribute, iCase - iDataCount1 - iDataCount2) = Val(sCols(iAttribute - 1))
                                Next
                            Else
                                For iAttribute = 1 To iAttributeCount
                                    iData4(iAttribute, iCase - iDataCount1 - iDataCount2 - iDataCount3) = Val(sCols(iAttribute - 1))
                                Next
                            End If
                        End If
                    End If
                End If

                sLine = srArff.ReadLine
            End While

        Catch ex As Exception
            ' As with a row of the wrong length, a row that cannot be read ends the program, so no
            ' caller goes on with partly filled arrays.
            MsgBox("Error reading data at row " & iCase & " and col " & iAttribute & vbCrLf & ex.Message, , "LoadArffData_Multi")
            End
        End Try
    End Sub
End Module
