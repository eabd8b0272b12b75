' One test a job of the program, each run as the program starts itself on its own copy of the sample.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Each test works on its own temporary copy of the sample, because xUnit builds a new instance of
''' this class, and so a new Sample, for every Fact.
''' </summary>
Public Class Jobs
    ''' <summary>
    ''' These are the ObjectName values of two components in the sample project file, used both for
    ''' the Component entries of CustomModel.xml and for reading slots back through data.Slot.
    ''' </summary>
    Private Const Pump As String = "ProjComponent:P-101"
    Private Const Cooler As String = "ProjComponent:E-201"
    Private ReadOnly data As New Sample
    ''' <summary>
    ''' The Driver turns this step into selecting the item of that text in the template list, so it
    ''' works only while that file name is listed.
    ''' </summary>
    Private ReadOnly pick As String = "pick:" & Sample.Template

    ''' <summary>
    ''' An empty Older.xls is enough to be listed, while notes.txt must stay out of the list; the
    ''' config's start rows come back in the order equipment, stream, material manhours, pipe item,
    ''' unit operation.
    ''' </summary>
    <Fact> Public Sub StartShowsTheProjectComponentTemplatesAndConfiguredRows()
        File.WriteAllText(Path.Combine(data.Root, "templates", "Older.xls"), "")
        File.WriteAllText(Path.Combine(data.Root, "templates", "notes.txt"), "")
        data.UseConfig("<API version=""13.1""><Equipment><StartRow>6</StartRow><StartColumn>2</StartColumn></Equipment><ConnectionStream><StartRow>42</StartRow><StartColumn>2</StartColumn></ConnectionStream><MaterialManhourAdjustments><StartRow>71</StartRow><StartColumn>2</StartColumn></MaterialManhourAdjustments><PipeItemDetails><StartRow>101</StartRow><StartColumn>2</StartColumn></PipeItemDetails><UnitOperationInfo><StartRow>141</StartRow><StartColumn>2</StartColumn></UnitOperationInfo></API>")
        Dim state = data.Run({})
        Assert.Equal("Sample", state("project"))
        Assert.Equal("Base", state("scenario"))
        Assert.Equal("Feed pump P-101", state("component"))
        ' The list is sorted here, so this test fixes which names are listed but not their order.
        Assert.Equal({"Older.xls", Sample.Template}, state("list").Split("|"c).OrderBy(Function(n) n))
        Assert.Equal("6,42,71,101,141", state("rows"))
        Assert.Equal("False", state("run"))
    End Sub

    <Fact> Public Sub ChoosingATemplateInTheListOrByBrowseEnablesRun()
        Dim state = data.Run({pick})
        Assert.Equal(Path.Combine(data.Root, "templates") & "\" & Sample.Template, state("path"))
        Assert.Equal("True", state("run"))

        Dim other As String = Path.Combine(data.Root, "other")
        Directory.CreateDirectory(other)
        File.Copy(Path.Combine(data.Root, "templates", Sample.Template), Path.Combine(other, "mine.xlsx"))
        ' The answer holds a space, so the Harness runs it as an xdotool command: it types the
        ' full path into the file dialog and presses Return.
        state = data.Run({"browse"}, "Select Custom Model File=type %w '" & Path.Combine(other, "mine.xlsx") & "' && xdotool key %w Return")
        Assert.Equal("mine.xlsx", state("list"))
        Assert.Equal("mine.xlsx", state("selected"))
        Assert.Equal("True", state("run"))
    End Sub

    <Fact> Public Sub RunFillsTheInputSheetWithTheComponentsData()
        ' The save step is needed because data.Cells reads the working copy from disk, and filled
        ' cells reach the file only when it is saved.
        Dim state = data.Run({pick, "run", "save"})
        Assert.Equal("True", state("apply"))
        Assert.Equal("True", state("ok"))
        Dim cell = data.Cells("Input")
        Assert.Equal("Feed pump", cell("C5"))
        Assert.Equal(120.0, cell("C6"))
        Assert.Equal("DEG F", cell("D6"))
        Assert.Equal("SS316", cell("C8"))
        Assert.Equal("3,4", cell("C10"))
        Assert.Equal({"FEED", "Input", 80.0, "PUMPED", "Output", 65.0}, {cell("C41"), cell("C42"), cell("C43"), cell("E41"), cell("E42"), cell("E44")})
        Assert.Equal({110.0, 95.0}, {cell("C71"), cell("C72")})
        Assert.Equal({"Suction line", "Discharge line", 4.0, 45.0}, {cell("C100"), cell("D100"), cell("C101"), cell("D102")})
        Assert.Equal({65.0, 0.7}, {cell("C140"), cell("C141")})

        ' With Edit mode given for the pump in CustomModel.xml, a second run must still fill the
        ' sheet and enable Apply.
        data.CustomModel("Edit", "Name=""" & Pump & """")
        Assert.Equal("True", data.Run({pick, "run"})("apply"))
    End Sub

    <Fact> Public Sub ApplyWritesTheOutputSheetBackIntoTheProject()
        ' The cell steps act as a user editing the input sheet before Apply: rows 100 to 102 of
        ' column E add a drain line of length 10, and C72 changes the manhour adjustment to 90.
        data.Run({pick, "run", "cell:E100=Drain line", "cell:E101=2", "cell:E102=10", "cell:C72=90", "apply"})
        ' The template's results come back as slots: input 120 gives a design temperature of 130
        ' here, and 150 gives 160 further down.
        Assert.Equal("130", data.Slot(Pump, "Design temperature"))
        Assert.Equal("55", data.Slot(Pump, "Liquid flow rate"))
        Assert.Equal(Sample.Template, data.Slot(Pump, "Custom Model"))
        Assert.Equal("90", data.Slot(Pump, "Manhour adjustment"))
        Assert.Equal("45", data.Slot("Discharge line", "Length"))
        Assert.Equal("10", data.Slot("Drain line", "Length"))
        Assert.Equal("20", data.Slot("S1", "Pressure"))
        Assert.Equal("70", data.Slot("S2", "Pressure"))

        ' The pump's element is renamed to EMLComponent, and only the first closing
        ' ProjectComponent tag is renamed, so the pump must be the first ProjectComponent in the
        ' sample file.
        Dim project As String = File.ReadAllText(data.ProjectFile).Replace("<ProjectComponent ObjectName=""" & Pump & """", "<EMLComponent ObjectName=""" & Pump & """")
        File.WriteAllText(data.ProjectFile, New Regex("</ProjectComponent>").Replace(project, "</EMLComponent>", 1))
        ' For this kind of component the program asks before updating, and the answer clicks OK so
        ' that the new value of 160 is written.
        data.Run({pick, "run", "cell:C6=150", "apply"}, "Update Project Component=OK")
        Assert.Equal("160", data.Slot(Pump, "Design temperature"))
    End Sub

    <Fact> Public Sub OkAppliesAndClosesCancelLeavesTheProject()
        ' Cancel must leave the project file byte for byte as it was; both Cancel and OK remove
        ' the working copy of the template.
        Dim before As String = File.ReadAllText(data.ProjectFile)
        data.Run({pick, "run", "cancel"})
        Assert.Equal(before, File.ReadAllText(data.ProjectFile))
        Assert.False(File.Exists(Path.Combine(data.Work, "Copy of " & Sample.Template)))

        data.Run({pick, "run", "ok"})
        Assert.Equal("130", data.Slot(Pump, "Design temperature"))
        Assert.False(File.Exists(Path.Combine(data.Work, "Copy of " & Sample.Template)))
    End Sub

    <Fact> Public Sub ALinkedComponentStartsWithItsTemplateSelected()
        ' An appended Custom Model slot links the pump to the template, so at start it is already
        ' selected and Run is enabled.
        data.SetSlot(Pump, "Custom Model", Sample.Template)
        Dim state = data.Run({})
        Assert.Equal(Sample.Template, state("selected"))
        Assert.Equal("True", state("run"))
    End Sub

    <Fact> Public Sub SeveralComponentsYesRunsTheChosenTemplateOnEach()
        data.CustomModel("Native", "Name=""" & Pump & """", "Name=""" & Cooler & """")
        ' Yes takes the template picked in the list for every component, and each one processed is
        ' listed in order, the pump before the cooler.
        Dim state = data.Run({pick, "run"}, "Custom Model Run Options=Yes", "Custom Model Process=OK")
        Assert.Equal({"Custom Model Run Options", "Custom Model Process"}, data.Answered)
        Assert.Equal(Pump & "|" & Cooler, state("processed"))
        Assert.Equal(Sample.Template, data.Slot(Cooler, "Custom Model"))
        Assert.Equal("210", data.Slot(Cooler, "Design temperature"))
    End Sub

    <Fact> Public Sub SeveralComponentsNoRunsEachLinkedTemplateCancelEnds()
        data.CustomModel("Native", "Name=""" & Pump & """", "Name=""" & Cooler & """")
        Dim before As String = File.ReadAllText(data.ProjectFile)
        ' Cancelling the run options box writes nothing and processes no component.
        Dim state = data.Run({}, "Custom Model Run Options=Cancel")
        Assert.Equal(before, File.ReadAllText(data.ProjectFile))
        Assert.Equal({"Custom Model Run Options"}, data.Answered)
        Assert.Equal("", state("processed"))

        data.SetSlot(Cooler, "Custom Model", Sample.Template)
        ' No runs only the components that already have a linked template, so the cooler is
        ' processed and the pump's temperature stays at 120.
        state = data.Run({}, "Custom Model Run Options=No", "Custom Model Process=OK")
        Assert.Equal({"Custom Model Run Options", "Custom Model Process"}, data.Answered)
        Assert.Equal(Cooler, state("processed"))
        Assert.Equal("210", data.Slot(Cooler, "Design temperature"))
        Assert.Equal("120", data.Slot(Pump, "Design temperature"))
    End Sub

    <Fact> Public Sub SizeSelectionRunsAndCommitsWithoutTheUser()
        ' In Sizing mode the template comes from SizeSelection, and the program runs and commits
        ' with no steps and no message box answered.
        data.CustomModel("Sizing", "Name=""" & Pump & """ SizeSelection=""" & Sample.Template & """ ShowExcel=""False""")
        data.Run({})
        Assert.Equal("130", data.Slot(Pump, "Design temperature"))
        Assert.Equal(Sample.Template, data.Slot(Pump, "Custom Model"))

        data.CustomModel("Sizing", "Name=""" & Pump & """ SizeSelection=""" & Sample.Template & """ ShowExcel=""False""", "Name=""" & Cooler & """ SizeSelection=""" & Sample.Template & """ ShowExcel=""False""")
        Dim state = data.Run({})
        Assert.Equal(Pump & "|" & Cooler, state("processed"))
        Assert.Equal("210", data.Slot(Cooler, "Design temperature"))
    End Sub

    <Fact> Public Sub ClosingTheWorkbookQuitsExcelAndDisablesApply()
        ' Closing the book sends WorkbookBeforeClose to the application, after which the program
        ' is expected to drop Excel and disable Apply.
        Dim state = data.Run({pick, "run", "closebook"})
        Assert.Equal("False", state("apply"))
        Assert.Equal("False", state("excel"))
    End Sub
End Class
