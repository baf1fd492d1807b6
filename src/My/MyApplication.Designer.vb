Namespace My

    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SentiStrength.frmSentiStrengthMain
        End Sub

    End Class

End Namespace
