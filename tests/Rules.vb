' The rules and error paths that the jobs rest on.
Imports System.IO
Imports System.Reflection
Imports AspenTech.Interop.AspenIcarus
Imports ClosedXML.Excel
Imports RENTAREN
Imports Xunit

Public Class Rules
    ''' <summary>
    ''' xUnit builds a new Rules instance for each test, so every test starts from its own fresh
    ''' Sample.
    ''' </summary>
    Private ReadOnly data As New Sample

    <Fact> Public Sub GetSlotInfoReadsEachKindOfSlot()
        Environment.SetEnvironmentVariable("ProjectsDir", Path.Combine(data.Root, "projects"))
        ' Inserts a Seals slot holding an Item list ahead of Material, so the list kind of slot is
        ' read too.
        File.WriteAllText(data.ProjectFile, File.ReadAllText(data.ProjectFile).Replace("<Slot Name=""Material"" Value=""SS316"" />", "<Slot Name=""Seals""><Item>2</Item></Slot><Slot Name=""Material"" Value=""SS316"" />"))
        Dim proj As New ICAPICOM.Project
        proj.Open(New ICAPICOM.System, "Sample", "Base")
        Dim pump As New ICAPICOM.ICObject
        pump.Open("ProjComponent:P-101", ICAPICOM.icObjectClassType.icClassProjectComponent, proj)
        ' A list slot comes back as its items joined by commas, with no unit.
        Assert.Equal({"Nozzle sizes", "3,4", ""}, GetSlotInfo(pump, "Nozzle sizes", ""))
        Assert.Equal({"Seals", "2", ""}, GetSlotInfo(pump, "Seals", ""))
        Assert.Equal({"Driver power", "15", "HP"}, GetSlotInfo(pump, "Driver power", ""))
        ' Asking for DEG C still returns the stored 120 with its own unit DEG F.
        Assert.Equal({"Design temperature", "120", "DEG F"}, GetSlotInfo(pump, "Design temperature", "DEG C"))
        Assert.Equal({"Material", "SS316", ""}, GetSlotInfo(pump, "Material", ""))
        ' A failed unit conversion puts the error text in the value position and the requested
        ' unit in the third.
        Assert.Equal({"Material", "<ERROR : No algorithm found to convert from  to KG>", "KG"}, GetSlotInfo(pump, "Material", "KG"))
        Assert.Equal({"Number of identical items", "1", ""}, GetSlotInfo(pump, "Number of identical items", ""))
        ' A Spare slot yields three empty strings even when a unit is requested.
        Assert.True(GetSlotInfo(pump, "Spare", "DEG F").All(Function(s) s = ""))
    End Sub

    ' Names in B5:B9 and values in C5:C9, as a sheet of the template would have them.
    Private Function Sheet(name As String, ParamArray cells() As String) As Microsoft.Office.Interop.Excel.Worksheet
        ' Every call overwrites the same rules.xlsx, so only the latest sheet is on disk.
        Dim file As String = Path.Combine(data.Root, "rules.xlsx")
        Using book As New XLWorkbook()
            Dim ws = book.AddWorksheet(name)
            For i As Integer = 0 To cells.Length - 1
                ' Cells fill in pairs: index i goes to row 5 + i \ 2 and column 2 + i Mod 2, so i
                ' = 3 lands in C6. A leading "=" makes the rest a formula.
                If cells(i).StartsWith("=") Then ws.Cell(5 + i \ 2, 2 + i Mod 2).FormulaA1 = cells(i).Substring(1) Else ws.Cell(5 + i \ 2, 2 + i Mod 2).Value = cells(i)
            Next
            book.SaveAs(file)
        End Using
        ' The workbook is reopened through Excel interop because the code under test takes an
        ' interop worksheet.
        Return New Microsoft.Office.Interop.Excel.Application().Workbooks.Open(file).Worksheets(name)
    End Function

    <Fact> Public Sub FillSlotArrayStopsAtABlankOrErrorCell()
        ' Column B holds A, B, blank, C in rows 5 to 8, and the blank at B7 ends the list before
        ' C.
        Assert.Equal({"A", "B"}, fillSlotArray(Sheet("Input", "A", "", "B", "", "", "", "C", ""), 5, 2))
        ' The =1/0 error at B6 ends the list right after A.
        Assert.Equal({"A"}, fillSlotArray(Sheet("Input", "A", "", "=1/0", "", "C", ""), 5, 2))
    End Sub

    <Fact> Public Sub FillEquipArrayNormalisesNumbersAndBlanksErrors()
        ' The sheet is set as outputSheet because fillEquipArray reads from it. Column C holds
        ' 1.50, =2.25, =1/0 and SS316 in rows 5 to 8.
        outputSheet = Sheet("Output", "", "1.50", "", "=2.25", "", "=1/0", "", "SS316")
        ' fillEquipArray is a private instance method, so it is reached by reflection.
        Dim fill = GetType(frmInterface).GetMethod("fillEquipArray", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Numbers come back as " 1.5" and " 2.25", the error as "", and text unchanged. The fifth
        ' element stays Nothing.
        Assert.Equal({" 1.5", " 2.25", "", "SS316", Nothing}, fill.Invoke(RENTAREN.My.MyProject.Forms.frmInterface, New Object() {5, 3, 5}))
    End Sub

    <Fact> Public Sub StreamsWithOneNameGetSuffixedLabelsAndUnconvertedValuesTheirReason()
        Dim project As String = File.ReadAllText(data.ProjectFile)
        ' Renames PUMPED so both streams are called FEED, and replaces the 65 PSIA pressure with
        ' "high", which has no unit.
        File.WriteAllText(data.ProjectFile, project.Replace("Name=""PUMPED""", "Name=""FEED""").Replace("Value=""65"" Units=""PSIA"" />" & vbLf & "    <Slot Name=""Phase""", "Value=""high"" />" & vbLf & "    <Slot Name=""Phase"""))
        data.Run({"pick:" & Sample.Template, "run", "save", "cell:E43=90", "apply"})
        Dim cell = data.Cells("Input")
        ' The second stream with the same name gets the suffix 1.
        Assert.Equal({"FEED", "FEED1"}, {cell("C41"), cell("E41")})
        Assert.Equal("  to PSIA>", cell("E44"))
        ' The edit to E43 reaches only S2, and S1 keeps its 80.
        Assert.Equal("90", data.Slot("S2", "Temperature"))
        Assert.Equal("80", data.Slot("S1", "Temperature"))
    End Sub

    <Fact> Public Sub StartRowsFallBackWhenAPIConfigIsMissingOrOld()
        ' With no API config, the error dialog is shown and the default start rows are used.
        data.UseConfig(Nothing)
        Dim state = data.Run({}, "Icarus API Error=OK")
        Assert.Equal({"Icarus API Error"}, data.Answered)
        ' The start rows are joined by commas.
        Assert.Equal("5,41,70,100,140", state("rows"))
        Assert.Equal("Sample", state("project"))

        ' A version 12.0 config moves the first two start rows to 6 and 42, but the reported rows
        ' keep 70, 100 and 140.
        data.UseConfig("<API version=""12.0""><Equipment><StartRow>6</StartRow><StartColumn>2</StartColumn></Equipment><ConnectionStream><StartRow>42</StartRow><StartColumn>2</StartColumn></ConnectionStream><MaterialManhourAdjustments><StartRow>71</StartRow><StartColumn>2</StartColumn></MaterialManhourAdjustments></API>")
        state = data.Run({}, "apiConfig.xml=OK")
        Assert.Equal({"apiConfig.xml"}, data.Answered)
        Assert.Equal("6,42,70,100,140", state("rows"))
    End Sub

    <Fact> Public Sub AMissingOrBrokenCustomModelProjectOrComponentIsReported()
        Dim customModel As String = Path.Combine(data.Work, "CustomModel.xml")
        Dim text As String = File.ReadAllText(customModel)
        File.Delete(customModel)
        data.Run({}, "Custom Model Error=OK")
        Assert.Equal({"Custom Model Error"}, data.Answered)

        ' Keeps only the first 80 characters, so the file no longer parses.
        File.WriteAllText(customModel, text.Substring(0, 80))
        data.Run({}, "Custom Model Error=OK")
        Assert.Equal({"Custom Model Error"}, data.Answered)

        ' Points the custom model at a project that does not exist.
        File.WriteAllText(customModel, text.Replace("""Sample""", """Nowhere"""))
        data.Run({}, "Open Project Error=OK")
        Assert.Equal({"Open Project Error"}, data.Answered)

        ' A Native custom model is reported, leaves run False and does not touch the project file.
        data.CustomModel("Native")
        Dim project As String = File.ReadAllText(data.ProjectFile)
        Dim state = data.Run({}, "Custom Model=OK")
        Assert.Equal({"Custom Model"}, data.Answered)
        Assert.Equal("False", state("run"))
        Assert.Equal(project, File.ReadAllText(data.ProjectFile))
    End Sub

    <Fact> Public Sub RunWithATemplateThatDoesNotExistIsReported()
        ' The typed template path names a file that does not exist, so apply stays False.
        Dim state = data.Run({"pick:" & Sample.Template, "type:" & Path.Combine(data.Root, "templates") & "\Gone.xlsx", "run"}, "File access error=OK")
        Assert.Equal({"File access error"}, data.Answered)
        Assert.Equal("False", state("apply"))
    End Sub
End Class
