<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Shared by the tests: temporary files and a form whose message boxes close by themselves.
Module TestHelpers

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

    Function NewForm() As frmSentiStrengthMain
        Return New frmSentiStrengthMain()
    End Function

End Module
