<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Shared by the tests: temporary files and a form whose message boxes close by themselves.
Module TestHelpers

    ' The shipped tables, copied beside the test assembly; every test that scores texts points the engine at them.
    Friend ReadOnly sDataFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SentStrength_Data") & "/"

    Function TempFile(ByVal sContents As String, Optional ByVal sName As String = "input.txt") As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        Dim sFile As String = Path.Combine(sFolder, sName)
        File.WriteAllText(sFile, sContents.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf))
        Return sFile
    End Function

    ''' <summary>Runs the action while a timer closes each modal dialog it opens (MsgBox).</summary>
    Sub WithDialogsClosed(ByVal action As Action)
        Dim tmr As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                                     If f.Modal Then f.Close() : Exit For
                                 Next
                             End Sub
        tmr.Start()
        Try
            action()
        Finally
            tmr.Stop()
            tmr.Dispose()
        End Try
    End Sub

    ' The attribute names, and the data rows, of an ARFF file.
    Function Attributes(ByVal sFile As String) As String()
        Dim sNames As New List(Of String)
        For Each sLine As String In File.ReadAllLines(sFile)
            If sLine.StartsWith("@attribute ") Then sNames.Add(sLine.Split(" "c)(1))
        Next
        Return sNames.ToArray()
    End Function

    Function DataRows(ByVal sFile As String) As String()
        Dim sRows As New List(Of String)
        Dim bData As Boolean = False
        For Each sLine As String In File.ReadAllLines(sFile)
            If bData And sLine <> "" Then sRows.Add(sLine)
            If sLine = "@data" Then bData = True
        Next
        Return sRows.ToArray()
    End Function

    Function NewForm() As frmSentiStrengthMain
        Return New frmSentiStrengthMain()
    End Function

End Module
