' Run as a child process of the tests, this starts the program through its own entry point and,
' once its form is shown, plays the steps given on the command line as a user would. It prints the
' form's state when the form closes (which ends the process) or when the steps are done.
Imports RENTAREN

Module Driver
    Private form As frmInterface
    Private reported As Boolean

    Sub Main()
        form = RENTAREN.My.MyProject.Forms.frmInterface
        AddHandler form.Shown, AddressOf Play
        AddHandler form.FormClosing, AddressOf Report
        RENTAREN.My.MyApplication.Main(New String() {})
    End Sub

    Private Sub Play(sender As Object, e As EventArgs)
        For Each stepText In Environment.GetCommandLineArgs().Skip(1)
            Dim parts() As String = stepText.Split(New Char() {":"c}, 2)
            Select Case parts(0)
                Case "pick" : form.lbCustomModels.SelectedItem = parts(1)
                Case "type" : form.txtModelPath.Text = parts(1)
                Case "browse" : form.cmdPath.PerformClick()
                Case "run" : form.cmdRun.PerformClick()
                Case "apply" : form.cmdApply.PerformClick()
                Case "ok" : form.cmdOK.PerformClick()
                Case "cancel" : form.cmdCancel.PerformClick()
                Case "save" : oWB.Save()
                Case "closebook" : oWB.Close()
                Case "cell"
                    Dim cell() As String = parts(1).Split(New Char() {"="c}, 2)
                    inputSheet.Range(cell(0), cell(0)).Value = cell(1)
            End Select
        Next
        Report(Nothing, Nothing)
        Environment.Exit(0)
    End Sub

    Private Sub Report(sender As Object, e As EventArgs)
        If reported Then Return
        reported = True
        Console.WriteLine("project=" & form.lblProjectName.Text)
        Console.WriteLine("scenario=" & form.lblScenarioName.Text)
        Console.WriteLine("component=" & form.lblProjectComponent.Text)
        Console.WriteLine("list=" & String.Join("|", form.lbCustomModels.Items.Cast(Of Object)))
        Console.WriteLine("selected=" & form.lbCustomModels.Text)
        Console.WriteLine("path=" & form.txtModelPath.Text)
        Console.WriteLine("run=" & form.cmdRun.Enabled)
        Console.WriteLine("apply=" & form.cmdApply.Enabled)
        Console.WriteLine("ok=" & form.cmdOK.Enabled)
        Console.WriteLine("excel=" & (oXL IsNot Nothing))
        Console.WriteLine("rows=" & String.Join(",", startEquipRow, startStreamRow, startMatlManhoursAdjustmentsRow, startPipeBulkItemDetailRow, startUnitOperationRow))
        Console.WriteLine("processed=" & Replace(ProjLevCompProcessed, vbCrLf, "|"))
        Console.Out.Flush()
    End Sub
End Module
