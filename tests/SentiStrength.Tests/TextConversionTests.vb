Public Class TextConversionTests

    <Fact>
    Sub CountScaleRatings_CountsEachRatingOfTabbedLines()
        Dim sFile As String = TempFile("-4" & vbTab & "awful" & vbLf & "2" & vbTab & "nice" & vbLf & "2" & vbTab & "good" & vbLf & "no tab here" & vbLf)
        Using frm As frmSentiStrengthMain = NewForm()
            Dim iCounts() As Integer = Nothing
            frm.CountScaleRatings(sFile, iCounts)
            Assert.Equal(1, iCounts(0))
            Assert.Equal(2, iCounts(6))
            Assert.Equal(3, iCounts.Sum())
            Assert.StartsWith("-4:1; -3: 0", frm.s_CountScaleRatings(sFile))
        End Using
    End Sub

    <Fact>
    Sub MakeCopyOfFile2IgnoringFile1_DropsLinesOfFile1AndBlanks()
        Dim sIgnore As String = TempFile("b" & vbLf & "d" & vbLf)
        Dim sCopy As String = TempFile("a" & vbLf & "b" & vbLf & vbLf & "c" & vbLf & "d" & vbLf & "a" & vbLf)
        Dim sOut As String = sCopy & ".out"
        Using frm As frmSentiStrengthMain = NewForm()
            WithDialogsClosed(Sub() frm.MakeCopyOfFile2IgnoringFile1(sIgnore, sCopy, sOut))
        End Using
        Assert.Equal(New String() {"a", "c", "a"}, File.ReadAllLines(sOut))
    End Sub

    <Fact>
    Sub CountNumbersInEachCategory_CountsFirstColumnValues()
        Dim sFile As String = TempFile("1" & vbTab & "x" & vbLf & "2" & vbTab & "y" & vbLf & "1" & vbTab & "z" & vbLf & "none" & vbLf)
        Using frm As frmSentiStrengthMain = NewForm()
            Dim sResult As String = frm.s_CountNumbersInEachCategory(sFile)
            Assert.Contains("1: 2", sResult)
            Assert.Contains("2: 1", sResult)
        End Using
    End Sub

End Class
