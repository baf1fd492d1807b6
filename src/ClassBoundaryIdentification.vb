Module ClassBoundaryIdentification
    'iCorrectCount is the size of iCorrect
    'iCorrect is ordered highest to lowest probability of correct classification
    'iCorrect(i)=A indicates that the i-th correct result has probability of fProb(A)
    'fProb is ordered smallest to largest probability

    'iBoundaries is size iBoundaryCount+2

    'take each inner boundary (1,2,3, etc) and:
    '   decrease it in all ways that do not put it before the next lowest
    '   increase it in all ways that do not put it after the next highest
    '   for each, count the number of correctly classified samples with these inner boundaries
    '   pick the combination that maximimses this accuracy and resets the inner boundaries
    '   repeat until converge

    Public Sub FindOptimalClassBoundaries(ByRef fProbAscending() As Double, ByRef iCorrect() As Integer, ByVal iCorrectCount As Integer, ByVal iBoundaries() As Integer, ByVal iBoundaryCount As Integer)
        Dim iB As Integer
        Dim iLoops As Integer
        Dim iAccuracy As Integer
        Dim iLastAccuracy As Integer

        SetUpInitialClassBoundaries(iBoundaryCount, iCorrectCount, iBoundaries)
        'this +1 because correct counts and boundaries start from 1
        fProbAscending(iCorrectCount + 1) = 1.1

        Do
            iLastAccuracy = iAccuracy
            For iB = 1 To iBoundaryCount
                AdjustClassBoundary(fProbAscending, iCorrect, iCorrectCount, iBoundaries, iBoundaryCount, iB, iAccuracy)
            Next
            iLoops += 1
        Loop While iLastAccuracy < iAccuracy

        MsgBox("Accuracy " + CStr(iAccuracy) + " at iteration " + CStr(iLoops))
    End Sub

    Public Sub AdjustClassBoundary(ByRef fProb() As Double, ByRef iCorrect() As Integer, ByVal iCorrectCount As Integer, ByVal iBoundaries() As Integer, ByVal iBoundaryCount As Integer, ByVal iBoundaryToChange As Integer, ByRef iAccuracy As Integer)
        Dim iB As Integer
        Dim iMaxAccuracy As Integer
        Dim iOptimalBoundary As Integer
        Dim iMinimumBoundary As Integer
        Dim iMaximumBoundary As Integer

        iOptimalBoundary = iBoundaries(iBoundaryToChange)
        iMinimumBoundary = iBoundaries(iBoundaryToChange - 1)
        iMaximumBoundary = iBoundaries(iBoundaryToChange + 1)

        ' The range includes both neighbours, so a class may end up empty. It also includes the
        ' current position, so accuracy never drops and the outer loop must stop.
        For iB = iMinimumBoundary To iMaximumBoundary
            iBoundaries(iBoundaryToChange) = iB
            iAccuracy = i_NumberCorrectlyClassified(fProb, iCorrect, iCorrectCount, iBoundaries, iBoundaryCount)
            ' Because the test is strict, a tie keeps the lowest boundary that reached the
            ' maximum.
            If iAccuracy > iMaxAccuracy Then
                iMaxAccuracy = iAccuracy
                iOptimalBoundary = iB
            End If
        Next iB

        iAccuracy = iMaxAccuracy
        iBoundaries(iBoundaryToChange) = iOptimalBoundary
    End Sub

    Public Function i_NumberCorrectlyClassified(ByRef fProb() As Double, ByRef iCorrect() As Integer, ByVal iCorrectCount As Integer, ByVal iBoundaries() As Integer, ByVal iBoundaryCount As Integer) As Integer
        Dim iSample As Integer
        Dim iCorrectClassification As Integer
        Dim iClass As Integer

        iClass = 1
        iSample = 1
        Do
            ' A sample falls in class iClass while its probability is below the probability at
            ' boundary iClass. Ties go to a later class.
            If fProb(iSample) < fProb(iBoundaries(iClass)) Then
                If iCorrect(iSample) = iClass Then iCorrectClassification += 1
                iSample = iSample + 1
            Else
                iClass = iClass + 1
            End If
        Loop While iSample <= iCorrectCount And iClass <= 1000

        Return iCorrectClassification
    End Function

    Public Sub SetUpInitialClassBoundaries(ByVal iBoundaryCount As Integer, ByVal iCorrectCount As Integer, ByRef iBoundaries() As Integer)
        'always leave 1+ samples in the previous class
        Dim iBoundary As Integer

        iBoundaries(0) = 1
        For iBoundary = 1 To iBoundaryCount
            ' Int truncates. For example, 10 samples and 3 boundaries give 2, 5 and 7.
            iBoundaries(iBoundary) = CInt(Int((iCorrectCount * iBoundary) / (iBoundaryCount + 1)))
        Next
        iBoundaries(iBoundaryCount + 1) = iCorrectCount + 1
    End Sub


End Module
