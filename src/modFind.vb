Module modFind
    'MACHINE LEARNING AND DATA MINING

Public Function i_FindStringPositionInSortedArray(ByRef sText As String, ByRef sArray() As String, ByVal iLower As Integer, ByVal iUpper As Integer) As Integer
    'Finds position of sText within sArray() or 0 if not in there
    'Assumes sArray() is sorted low to high
    Dim iMid As Integer


    'Reduce range to at most 2
    While (iUpper - iLower > 2)
        ' VB "/" divides in floating point and rounding to Integer goes to the nearest even value,
        ' so (0+5)/2 gives 2 and (1+6)/2 gives 4. Either way iMid lies strictly inside the range
        ' while the gap exceeds 2, so the loop always narrows.
        iMid = (iLower + iUpper) / 2
        ' The array must be sorted by the same string ordering that "<" uses under the file's
        ' Option Compare setting.
        If sText < sArray(iMid) Then
            iUpper = iMid
        Else
            iLower = iMid
        End If
    End While
    'Linear search remaining
    For iMid = iLower To iUpper
        ' If nothing matches, the function returns the Integer default 0, so a real match at
        ' position 0 cannot be told apart from no match.
        If sArray(iMid) = sText Then
            Return iMid
        End If
    Next

End Function

Public Function i_FindStringPositionInSortedArrayWithWildcardsInArray(ByRef sText As String, ByRef sArray() As String, ByVal iLower As Integer, ByVal iUpper As Integer) As Integer
    'Finds position of sText within sArray() or 0 if not in there
    'Assumes sArray() is sorted low to high
    Dim iMid As Integer
    Dim iOrig As Integer
    Dim iOrigUpper As Integer
    Dim iTextLen As Integer
    Dim iArrayLen As Integer

    iOrig = iLower
    iOrigUpper = iUpper
    'Reduce range to at most 2
    While (iUpper - iLower > 2)
        iMid = (iLower + iUpper) / 2
        If sText < sArray(iMid) Then
            iUpper = iMid
        Else
            iLower = iMid
        End If
    End While
    'Linear search remaining
    For iMid = iLower To iUpper
        If sArray(iMid) = sText Then
            Return iMid
        End If
    Next
    'Now look through the list of sorted items ending "*"
    iTextLen = sText.Length
    'Need to start at an earlier point
    If iLower > iOrig Then iLower -= 1
    If iLower > iOrig Then iLower -= 1
    If iLower > iOrig Then iLower -= 1
    If iUpper < iOrigUpper Then iUpper = iUpper + 1

    'Linear search over sorted list
    For iMid = iUpper To iLower Step -1
        iArrayLen = sArray(iMid).Length
        ' A lone "*" is never treated as a wildcard.
        If (iArrayLen > 1 AndAlso sArray(iMid).Substring(iArrayLen - 1, 1) = "*") Then
            ' This guards Substring, which throws when the text is shorter than the pattern
            ' prefix.
            If iTextLen >= iArrayLen - 1 Then
                ' The text must start with the pattern minus its "*". For example, "good*" has
                ' length 5, so the first 4 characters of "goodness" are compared and they match.
                If sText.Substring(0, iArrayLen - 1) = sArray(iMid).Substring(0, iArrayLen - 1) Then
                    Return iMid
                End If
            End If
        End If
    Next
End Function

Public Function i_FindNumberPositionInSortedArray(ByRef iNumber As Integer, ByRef iArray() As Integer, ByVal iLower As Integer, ByVal iUpper As Integer) As Integer
    'Finds position of iNumber within iArray() or -1 if not in there
    'Assumes iArray() is sorted numerically low to high
    Dim iMid As Integer

    'Reduce range to at most 2
    While (iUpper - iLower > 2)
        iMid = (iLower + iUpper) / 2
        If iNumber < iArray(iMid) Then
            iUpper = iMid
        Else
            iLower = iMid
        End If
    End While
    'Linear search remaining
    For iMid = iLower To iUpper
        If iArray(iMid) = iNumber Then
            Return iMid
        End If
    Next
    Return -1
End Function

Public Function i_FindLowerBoundNumberPositionInSortedArray(ByRef iNumber As Integer, ByRef iArray() As Integer, ByVal iLower As Integer, ByVal iUpper As Integer) As Integer
    'Assumes iArray() is sorted numerically low to high
    'iLower is the lower bound
    Dim iMid As Integer

    'Reduce range to at most 2
    While (iUpper - iLower > 2)
        iMid = (iLower + iUpper) / 2
        If iNumber < iArray(iMid) Then
            iUpper = iMid
        Else
            iLower = iMid
        End If
    End While
    'Linear search remaining
    For iMid = iLower To iUpper
        If iArray(iMid) = iNumber Then
            Return iMid
        ElseIf iArray(iMid) > iNumber Then
            ' The first value above iNumber ends the search, so the index before it holds the last
            ' value not greater. For 1,3,5,7,9 and 6 this returns the index of 5, and a number
            ' below iArray(iLower) returns iLower - 1.
            Return iMid - 1
        End If
    Next
    ' Every remaining value is below iNumber, so the top of the range is the lower bound.
    Return iUpper
End Function

Public Function i_FindNumberPositionInReverseSortedArray(ByRef iNumber As Integer, ByRef iArray() As Integer, ByVal iLower As Integer, ByVal iUpper As Integer) As Integer
    'Finds position of iNumber within iArray() or -1 if not in there
    'Assumes iArray() is sorted numerically high to low
    Dim iMid As Integer

    'Reduce range to at most 2
    While (iUpper - iLower > 2)
        iMid = (iLower + iUpper) / 2
        ' The comparison is reversed because larger values sit at lower indices.
        If iNumber > iArray(iMid) Then
            iUpper = iMid
        Else
            iLower = iMid
        End If
    End While
    'Linear search remaining
    For iMid = iLower To iUpper
        If iArray(iMid) = iNumber Then
            Return iMid
        End If
    Next
    Return -1
End Function


Public Function i_FindIfAnyArrayStringsAreSubstringOfGivenString(ByRef sText As String, ByRef sArray As Object, ByVal iLower As Integer, ByVal iUpper As Integer) As Integer
    'Finds whether any of sArray() is within sText: -1 if so or 0 if not in there
    'This is used to check whether any set of strings are in a set of other strings with InStr - it should probably be less than 10
    'Method: loop through the smaller list, calling InStr() as few times as possible
    Dim iArrayPos As Integer

    For iArrayPos = iLower To iUpper
        ' An empty entry always matches, because InStr returns 1 for an empty search string.
        If InStr(sText, sArray(iArrayPos)) > 0 Then
            Return -1
        End If
    Next
    'No sub-strings
    Return 0
End Function

Public Function i_FindNumberPositionInSortedArrayViaIndex_BROKEN(ByRef iNumber As Integer, ByRef iArray() As Integer, ByRef iArrayIndex() As Integer, ByVal iLower As Integer, ByVal iUpper As Integer) As Integer
    'Finds position of iNumber within iArray(iArrayIndex()) or -1 if not in there
    'Assumes iArray() is sorted numerically low to high + iArrayIndex() sorts the array
    Dim iMid As Integer
    iUpper = iArrayIndex(iUpper)
    iLower = iArrayIndex(iLower)

    'Reduce range to at most 2
    While (iUpper - iLower > 2)
        iMid = (iLower + iUpper) / 2
        If iNumber < iArray(iArrayIndex(iMid)) Then
            iUpper = iMid
        Else
            iLower = iMid
        End If
    End While
    'Linear search remaining
    For iMid = iLower To iUpper
        If iArray(iArrayIndex(iMid)) = iNumber Then
            Return iMid
        End If
    Next
    Return -1
End Function


Public Function i_FindMidPointOfList(ByRef iCut As Integer, ByRef iArray() As Integer, ByVal iLower As Integer, ByVal iUpper As Integer) As Integer
    'Counts values <= iCut before the cut point and values > iCut after it
    'Finds the cut point that divides the list as equally as possible. 

    Dim iCount0, iMaxOptCount As Integer
    Dim iMid, iMidOpt As Integer
    Dim iTemp As Integer

    iMaxOptCount = 0
    ' Starting at iLower - 1 allows a cut before every element, meaning all values fall after it.
    For iMid = iLower - 1 To iUpper
        'Count of correctly placed points for this cut point
        iCount0 = 0
        For iTemp = iLower To iMid
            If iArray(iTemp) <= iCut Then iCount0 += 1
        Next
        For iTemp = iMid + 1 To iUpper
            If iArray(iTemp) > iCut Then iCount0 += 1
        Next
        'Only record cut point if the maximum count so far
        If iCount0 > iMaxOptCount Then
            iMaxOptCount = iCount0
            iMidOpt = iMid
        End If
    Next
    Return iMidOpt
End Function

Public Function f_FindMidProbabilityOfCategoryProbabilityList(ByRef iCut As Integer, ByRef fProbs() As Single, ByRef iCats() As Integer, ByVal iLower As Integer, ByVal iUpper As Integer) As Single
    Dim iMid As Integer
    'Go through the lists in category order (low to high) and find the point at which categories before = categories after
    modBriberixSort.QuickSortNumbersWithNumbers(fProbs, iCats, iLower, iUpper)
    iMid = i_FindMidPointOfList(iCut, iCats, iLower, iUpper)
    If iMid = iUpper Then
        Return fProbs(iMid)
    Else
        ' The result is the midpoint between the last probability of the lower group and the first
        ' of the upper group.
        Return (fProbs(iMid) + fProbs(iMid + 1)) / 2
    End If
End Function

Public Function i_FindMidProbabilitiesForCategoryProbabilityList(ByRef fProbs() As Single, ByRef iCats() As Integer, ByVal iLower As Integer, ByVal iUpper As Integer, ByRef sCategories As String, ByRef sPredictions As String) As Integer

    'Goes through the probabilities for different categories, finds the mid points, outputs the optimum cutpoint for the probability chart.
    'Also classifies using the cutoffs
    'This assumes that the lowest class category in the data set is negative and has a probability >50%, and that the highest probability one is positive and >50%
    Dim iMin, iMax, iMid, iCat, iIndex As Integer
    Dim iCuts() As Integer
    Dim iCatsByIndex() As Integer
    Dim iCorrect As Integer
    Dim sw As System.IO.StreamWriter

    modBriberixSort.QuickSortNumbersWithNumbers(fProbs, iCats, iLower, iUpper)

    'Get min and max categories: algorithm assumes they are not tied - comes from QuickSortNumbersWithNumbers
    iMin = iCats(iLower)
    iMax = iCats(iLower)
    'Get max cat - should be positive
    For iIndex = iLower + 1 To iUpper
        If iCats(iIndex) < iMin Then
            iMin = iCats(iIndex)
        ElseIf iCats(iIndex) > iMax Then
            iMax = iCats(iIndex)
        End If
    Next

    ' There is one cut per category plus a sentinel at index 0, so the category span iMax - iMin
    ' must not exceed iUpper - iLower.
    ReDim iCuts(0 To iUpper - iLower + 1)
    ReDim iCatsByIndex(0 To iUpper - iLower + 1)
    'Need to get cuts in order of category - find the index of the iCatsByIndex's
    For iCat = iMin To iMax
        ' This assumes every integer category from iMin to iMax is present, with rank 1 being
        ' iMin.
        iCatsByIndex(iCat - iMin + 1) = iCat
    Next
    iMid = iLower
    ' The top category takes everything left up to iUpper, so only iMax - iMin cuts are searched.
    iCuts(iMax - iMin + 1) = iUpper
    ' iCuts(k) is the last index of the k-th category's block, and this sentinel makes block 1
    ' start at iLower.
    iCuts(0) = iLower - 1
    For iIndex = 1 To iMax - iMin
        iCuts(iIndex) = i_FindCutPointForSingleCategory(iCatsByIndex(iIndex), iCats, iMid, iUpper)
        ' Each search starts after the previous cut, which keeps the blocks consecutive and
        ' non-overlapping.
        iMid = iCuts(iIndex) + 1
    Next
    'Categories and cut points output
    sw = New System.IO.StreamWriter(sCategories)
    sw.WriteLine("Category" & vbTab & "Cut" & vbTab & "MinProb [add a bit]")
    For iIndex = 1 To iMax - iMin + 1
        sw.WriteLine(iCatsByIndex(iIndex) & vbTab & iCuts(iIndex) & vbTab & fProbs(iCuts(iIndex)))
    Next
    sw.Close()
    'Now break up into the probability ranges and do classifications
    sw = New System.IO.StreamWriter(sPredictions)
    sw.WriteLine("Prob" & vbTab & "Value" & vbTab & "Prediction/Cat" & vbTab & "Correct")
    For iCat = 1 To iMax - iMin + 1
        sw.WriteLine("-" & vbTab & "-" & vbTab & iCatsByIndex(iCat) & vbTab & "-")
        ' Each record is predicted as the category of the block it falls in.
        For iIndex = iCuts(iCat - 1) + 1 To iCuts(iCat)
            sw.Write(fProbs(iIndex) & vbTab & iCats(iIndex) & vbTab & iCatsByIndex(iCat) & vbTab)

            If iCats(iIndex) = iCatsByIndex(iCat) Then
                sw.WriteLine("y")
                iCorrect += 1
            Else
                sw.WriteLine("n")
            End If
        Next
    Next
    sw.WriteLine(iCorrect & " correct classifications")
    sw.Close()

    Return iCorrect
End Function

Public Function i_FindCutPointForSingleCategory(ByRef iCategory As Integer, ByRef iArray() As Integer, ByVal iLower As Integer, ByVal iUpper As Integer) As Integer
    'For a single category - does not assume categories come first in consecutive order
    'Finds the cut point that divides the list as equally as possible. 

    Dim iCount0, iMaxOptCount As Integer
    Dim iMid, iMidOpt As Integer
    Dim iTemp As Integer

    iMaxOptCount = 0
    For iMid = iLower - 1 To iUpper
        'Count of correctly placed points for this cut point
        iCount0 = 0
        For iTemp = iLower To iMid
            ' A cut is scored by matches of iCategory before it plus non-matches after it.
            If iArray(iTemp) = iCategory Then iCount0 += 1
        Next
        For iTemp = iMid + 1 To iUpper
            If iArray(iTemp) <> iCategory Then iCount0 += 1
        Next
        'Only record cut point if the maximum count so far
        If iCount0 > iMaxOptCount Then
            iMaxOptCount = iCount0
            iMidOpt = iMid
        End If
    Next
    Return iMidOpt
End Function

End Module
