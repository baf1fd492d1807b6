Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Averages a tab-delimited results file with a header: lines whose non-numeric fields are
    ''' equal form one group, written in order of first appearance as its count, then each field
    ''' in place, the text as it is and each number as the group's mean.
    ''' </summary>
    Public Sub ProcessSentiStrengthJavaVariationsResultsFile(ByVal sInputFile As String, ByVal sOutputFile As String)
        Dim srIn As New IO.StreamReader(sInputFile)
        Dim swOut As New IO.StreamWriter(sOutputFile)
        Dim sGroupKey As New Collections.Generic.List(Of String)
        Dim fGroupTotal As New Collections.Generic.List(Of Double())
        Dim sLine As String
        Dim sData(), sKey() As String
        Dim i, iGroup As Integer

        sLine = srIn.ReadLine 'HEADER
        swOut.WriteLine("Count" & vbTab & sLine)
        sLine = srIn.ReadLine
        While sLine IsNot Nothing
            If sLine <> "" Then
                sData = sLine.Split(vbTab)
                ' The key is the line with each numeric field marked by a null character.
                sKey = sData.Clone
                For i = 0 To UBound(sData)
                    If IsNumeric(sData(i)) Then sKey(i) = vbNullChar
                Next i
                iGroup = sGroupKey.IndexOf(Join(sKey, vbTab))
                If iGroup < 0 Then
                    sGroupKey.Add(Join(sKey, vbTab))
                    fGroupTotal.Add(New Double(UBound(sData) + 1) {})
                    iGroup = sGroupKey.Count - 1
                End If
                ' Element 0 counts the lines; element i + 1 sums field i.
                fGroupTotal(iGroup)(0) += 1
                For i = 0 To UBound(sData)
                    If sKey(i) = vbNullChar Then fGroupTotal(iGroup)(i + 1) += Val(sData(i))
                Next i
            End If
            sLine = srIn.ReadLine
        End While

        For iGroup = 0 To sGroupKey.Count - 1
            sKey = sGroupKey(iGroup).Split(vbTab)
            sLine = fGroupTotal(iGroup)(0)
            For i = 0 To UBound(sKey)
                If sKey(i) = vbNullChar Then
                    sLine &= vbTab & Format(fGroupTotal(iGroup)(i + 1) / fGroupTotal(iGroup)(0), "0.0000")
                Else
                    sLine &= vbTab & sKey(i)
                End If
            Next i
            swOut.WriteLine(sLine)
        Next iGroup
        swOut.Close()
        srIn.Close()
    End Sub

End Class
