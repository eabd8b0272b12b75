Namespace My
    ' The program starts with frmInterface as its main form, the default instance that modCommon
    ' updates.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.RENTAREN.frmInterface
        End Sub
    End Class
End Namespace
