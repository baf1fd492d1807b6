' Sets the main form's shared settings, such as the settings-file path, fold count, output-mode
' codes and gender codes, before building its controls, and frees the component container on
' disposal.
Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        bgDevelopmentVersion = False
        ' The settings file is looked for in the program's own folder.
        sgIniFileLocation = Application.StartupPath & "\SentiStrength.ini"
        igTotalFolds = 10
        ' Each set of codes (modes 1 to 4, and the five gender values) is distinct within that
        ' set.
        igSCALE = 1
        igTRINARY = 2
        igBINARY = 3
        igDUAL = 4
        MALE = -1
        FEMALE = 1
        UNKNOWNGENDER = 0
        BOTHGENDERS = 2
        IGNOREGENDER = 4
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
