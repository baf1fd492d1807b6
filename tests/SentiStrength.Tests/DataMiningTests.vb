Public Class DataMiningTests

    <Fact>
    Sub CalculateAccuracy_FromCorrectTabPredictionList()
        Dim sFile As String = TempFile("Correct" & vbTab & "Predicted" & vbLf & "1" & vbTab & "1" & vbLf & "2" & vbTab & "2" & vbLf & "3" & vbTab & "2" & vbLf & "3" & vbTab & "3" & vbLf)
        Dim sOut As String = sFile & " stats.txt"
        CalculateAccuracyCorrMPEAcc1FromCorrectTabPredictionFile(sFile, sOut, False)
        Dim sReport As String = File.ReadAllText(sOut)
        Assert.Contains("Accuracy: 3 as percentage of 4", sReport)
        Assert.Contains("Accuracy within 1 class: 4 as percentage of 4", sReport)
    End Sub

End Class
