' Bridges an Icarus COM project and Excel custom-model workbooks, moving slot values from the
' project into a template's Input sheet and from its Output sheet back into the project. Load
' reads spreadsheet start cells from APIConfig.xml and the project, scenario, mode and component
' list from CustomModel.xml, then logs in, opens the project and collects unit operations. Run
' copies the chosen template, opens the copy and has PopulateEquipmentInfo fill equipment, stream,
' adjustment, pipe-item and unit-operation blocks. Apply has UpdateEquipentSpecs read the Output
' sheet and pass values to the Write* methods, which commit them. Start and end rows, numStreams,
' numPipeItemDetails, streamMaps and the open workbook are shared fields set during Run and read
' during Apply, so Run must come first; closing the form saves and deletes the copy, quits Excel
' and ends the process.
Imports Microsoft.Office.Interop.Excel
Imports System.Globalization
Imports AspenTech.Interop.AspenIcarus
Partial Friend Class frmInterface
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Folder whose .xls* files fill the list box. It comes from the API's APICustomModelsDir entry
	''' or from the folder of a file picked in the dialog, and it is cleared whenever the path box
	''' changes while no list entry is selected. It is not the same as strCustomModelPath (the
	''' ClipboardDir entry), which holds CustomModel.xml and the working copy of the template.
	''' </summary>
	Private strCustomModelsPath As String
    ''' <summary>
    ''' Shared output variable for every Decimal.TryParse in the Fill* methods; its value only means
    ''' something right after a parse succeeds.
    ''' </summary>
    Dim number As Decimal
    ''' <summary>
    ''' Allows surrounding spaces and a decimal point but no sign, thousands separator or exponent.
    ''' So "-5" or "1,200" fail both parses and are written to the sheet as text.
    ''' </summary>
    Dim style As NumberStyles = NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowDecimalPoint
    ''' <summary>
    ''' Field initializers run when the form is constructed, before Load switches the thread to
    ''' en-US. This keeps the machine's own culture for the first parse attempt, and invariant
    ''' culture is the fallback. For example, "12,5" parses to 12.5 under a comma-decimal culture.
    ''' </summary>
    Dim culture As CultureInfo = CultureInfo.CurrentCulture

    ''' <summary>
    ''' Startup sequence: read layout, start Excel, update the registry product, log in, open the
    ''' project, then either hand a single component to the user, run it automatically, or process
    ''' every component at project level. Each failure branch closes the form, and its message box
    ''' is suppressed in size-selection mode.
    ''' </summary>
    Private Sub frmInterface_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        'init
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture("en-US")
        strGUID = "00000000-0000-0000-0000-000000000000" 'this value never changes
        ' Dispmapper has to exist before GetIDMapper fills it and before any label lookup uses it.
        Dispmapper = New Dictionary(Of String, String)
        Dim startApp As Integer
        Dim bolReturn As Boolean
        Dim lngErr As Integer
        updateProgress(0, "Ready...")
        Cursor.Current = Cursors.WaitCursor

        ' Start rows and columns must be set before any sheet is read or written; setStartPoints
        ' falls back to fixed defaults on any error.
        setStartPoints()
        txtModelPath.Text = ""
        lbCustomModels.SelectedIndex = -1
        strCustomModelsPath = ""

        ' The current directory is replaced by the path GetShortName returns for it. GetIDMapper
        ' later looks for dispid.dat relative to this directory.
        Dim c_dir As String = CurDir()
        Dim sDir As String
        sDir = GetShortName(c_dir)
        ChDir(sDir)

        'creating the API obj model
        Icarus = New AspenTech.Interop.AspenIcarus.ICAPICOM.System
        Proj = New AspenTech.Interop.AspenIcarus.ICAPICOM.Project
        ' If Excel cannot be started, Load returns here, before login, project open or any
        ' progress beyond zero.
        If Not CreateExcelAppInstance() Then
            Exit Sub
        End If
        ' While this flag is True, AppEvent_WorkbookBeforeClose quits Excel. closeSpreadsheet
        ' clears it around its own workbook close so that close does not quit Excel.
        bCloseExcelApp = True

        ' These two loops only advance the progress bar: 31 steps each take it from 0 to 62 before
        ' the fixed value of 70 is set below.
        For startApp = 0 To 30
            updateProgress(pgbProgress.Value + 1, "Negotiating security protocol...")
        Next startApp

        'set the GUID
        Icarus.KeyCode = strGUID

        'initializing
        For startApp = 0 To 30
            updateProgress(pgbProgress.Value + 1, "Initializing...")
        Next startApp

        ' GetCommandLineArgs puts the executable path at index 0, so a length of 3 means two
        ' arguments, and the second one is taken as the product name.
        Dim command As String() = Environment.GetCommandLineArgs()
        Dim productName As String = ""

        ' capture current product
        If command.Length = 3 Then
            productName = command(2)
        End If

        ' The product-name update only happens when the key exists, an argument was given, and the
        ' argument differs from the stored value. A registry failure shows a message, and Load
        ' then carries on.
        Dim keyPath As String = String.Format("Software\AspenTech\Aspen Icarus Products\{0}\", "40.0")
        Try
            Dim keyLocal As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyPath, True)
            If keyLocal IsNot Nothing Then
                Dim currentProductName As String = keyLocal.GetValue("Current Product")
                If currentProductName <> productName And productName <> "" Then
                    keyLocal.SetValue("Current Product", productName)
                End If
                keyLocal.Close()
                keyLocal = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Registry Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        ' Fills Dispmapper so components can be shown by their display labels instead of their
        ' object names.
        GetIDMapper()

        'init API and log in
        If Icarus.Initialize() <> 0 Then
            bolReturn = (Icarus.Login("Sam Sample", lngErr) <> 0)
            If bolReturn Then
                'location of 'mimic' .mbd on server for this .exe
                setStartDir()

                updateProgress(70, "Determining handle mode...")

                ' Sets ProjName, ScenarioName, ModeName, EquipmentList, ECMMap, the size-selection
                ' lists and EquipName, all of which the project open and the branches below depend
                ' on.
                determineHandleMode()

                'get component's handle
                updateProgress(90, "Determining handle...")

                If Proj.Open(Icarus, ProjName, ScenarioName) <> 0 Then
                    Proj.LoadUnits()
                    ' Builds UnitOpList from the simulator case; FillUnitOperationData matches
                    ' components against it.
                    GetUnitOps()

                    updateProgress(95, "Opening project...")
                    ' determineHandleMode sets EquipName only when CustomModel.xml lists exactly
                    ' one component, so an empty name means project level.
                    If EquipName <> "" Then
                        updateProgress(97, "Checking custom model link...")
                        checkCustomModel()

                        ' Native size selection runs without user input. OK applies changes only
                        ' if Apply is enabled, and PopulateEquipmentInfo enables Apply only when
                        ' it finds the component.
                        If ModeName = "Native" And sizeSelectionMode Then
                            cmdRun_Click(cmdRun, New System.EventArgs)
                            cmdOK_Click(cmdOK, New System.EventArgs)
                        Else
                            'handles "create"
                            If ECMMap.ContainsKey(EquipName) Then
                                ' The inner value is the ShowExcel text for this component and
                                ' model. "False" runs and applies without showing anything, and
                                ' any other value keeps the form up for the user.
                                If ECMMap.Item(EquipName)(CustomModelName) = "False" Then
                                    cmdRun_Click(cmdRun, New System.EventArgs)
                                    cmdOK_Click(cmdOK, New System.EventArgs)
                                Else
                                    Me.Activate()
                                End If
                            End If
                        End If
                        updateProgress(100, "Ready...")
                        ' Briefly shows the bar full, then resets it for the next action.
                        updateProgress(0, "Ready...")
                        Cursor.Current = Cursors.Arrow
                    Else
                        'Project level.  Do process for all components.
                        'Equipment Name = "" or no ProjectComponent is requested.
                        Dim equipList() As String
                        equipList = EquipmentList
                        ' projectLevel marks that the form is working across many components
                        ' rather than one.
                        projectLevel = True
                        ' Choosing Yes in the run-options dialog leaves the form waiting for a
                        ' template. cmdRun then applies that one template to every component in
                        ' EquipmentList.
                        If performForAll Then
                            updateProgress(0, "#")

                            Cursor.Current = Cursors.Arrow
                            lblStatus.Text = "Select template and click Run."
                            Me.Show()
                        Else
                            Me.Hide()
                            ' Otherwise each component is processed with the template already
                            ' linked to it. In size-selection mode the template is instead the
                            ' entry at the same index in customModelList, which is filled in the
                            ' same Component order as EquipmentList.
                            For startApp = 0 To UBound(equipList)
                                EquipName = equipList(startApp)
                                If sizeSelectionMode Then
                                    sizeSelectCustomModel = customModelList(startApp)
                                End If
                                checkCustomModel()
                                'set the display label...
                                If Dispmapper.ContainsKey(EquipName) Then
                                    lblProjectComponent.Text = Dispmapper(EquipName)
                                Else
                                    lblProjectComponent.Text = EquipName
                                End If
                                'display results for each component
                                'only process if there is a custom model exist.
                                If strCustomModelFile <> "" Then
                                    cmdRun_Click(cmdRun, New System.EventArgs)
                                    cmdApply_Click(cmdApply, New System.EventArgs)
                                    'keep a record of components processed for final listing.
                                    AddEntryToList(ProjLevCompProcessed, EquipName)
                                    closeSpreadsheet()
                                    'reset GUI for next comp selection
                                    lbCustomModels.SelectedIndex = -1
                                    txtModelPath.Text = ""
                                    strCustomModelsPath = Icarus.GetDirEntry("APICustomModelsDir")
                                    strCustomModelFile = ""
                                End If
                            Next
                            ' The empty Then branch means the summary is shown only when neither
                            ' performForAll nor size selection is active.
                            If performForAll Or sizeSelectionMode Then
                            Else
                                MsgBox("The following project components were processed:" & vbCrLf & vbCrLf & getProcessComponentsProcessed() & vbCrLf & vbCrLf & "Please click below to return to the main application.", MsgBoxStyle.Information, "Custom Model Process")
                            End If

                            ' Closing raises FormClosed, which tears everything down and ends the
                            ' process.
                            Me.Close()
                        End If
                    End If
                Else
                    If sizeSelectionMode = False Then MsgBox("Could not Open Project", MsgBoxStyle.Critical, "Open Project Error")
                    Me.Close()
                End If

            Else
                If sizeSelectionMode = False Then MsgBox("Could not Log in to API", MsgBoxStyle.Critical, "API Login")
                Me.Close()
            End If
        Else
            If sizeSelectionMode = False Then MsgBox("Could not Initialize API", MsgBoxStyle.Critical, "API Initialization")
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' When the flag is set, quits Excel and disables Apply, because there is no longer a sheet to
    ''' read back from.
    ''' </summary>
    Public Sub AppEvent_WorkbookBeforeClose(ByVal Wb As Workbook, ByRef Cancel As Boolean)
        If bCloseExcelApp Then
            killSpreadsheet()
            cmdApply.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Fills the list box from the API's custom-model folder and records the clipboard folder where
    ''' CustomModel.xml and working copies live. On error the remaining steps are skipped and the
    ''' user is asked to pick a file.
    ''' </summary>
    Private Sub setStartDir()
        On Error GoTo L0
        strCustomModelsPath = Icarus.GetDirEntry("APICustomModelsDir")
        populateListBox()
        strCustomModelPath = Icarus.GetDirEntry("ClipboardDir")

        Exit Sub
L0:
        If sizeSelectionMode = False Then MsgBox("Could not retrieve custom model directory location.  Please select file manually.", MsgBoxStyle.Exclamation, "Icarus API Error")
    End Sub

    ''' <summary>
    ''' Reads block start positions from APIConfig.xml beside the executable. Any error anywhere,
    ''' such as a missing file, a missing node or non-numeric text, jumps to L0, which resets all
    ''' twelve positions to defaults, including ones already read.
    ''' </summary>
    Private Sub setStartPoints()
        On Error GoTo L0
        xml2 = New Xml.XmlDocument
        Dim str_version As String
        Dim filedir As String = My.Application.Info.DirectoryPath + "\APIConfig.xml"
        xml2.Load(filedir)

        'Select root node
        Dim subtypedoc As Xml.XmlNode = xml2.SelectSingleNode("API/Equipment")

        ' SelectSingleNode returns Nothing for a missing node, so the InnerText access raises and
        ' sends control to the defaults at L0.
        startEquipCol = CInt(subtypedoc.SelectSingleNode("StartColumn").InnerText)
        startEquipRow = CInt(subtypedoc.SelectSingleNode("StartRow").InnerText)

        ' subtypedoc is handed to selectNode with the block path, and the two getBlockValue reads
        ' after it take StartColumn and StartRow from subtypedoc.
        selectNode(xml2, subtypedoc, "API/ConnectionStream")

        startStreamCol = CInt(getBlockValue(subtypedoc, "StartColumn"))
        startStreamRow = CInt(getBlockValue(subtypedoc, "StartRow"))

        str_version = getXMLVersion(xml2)

        ' Val reads the leading number, so "12.1" gives 12.1 and text that does not start with a
        ' number gives 0. Version 13.0 reads the adjustment and pipe-item blocks but uses the
        ' fixed unit-operation position; anything below 12.1 uses defaults for all three and says
        ' so.
        If Val(str_version) >= 12.1 Then
            selectNode(xml2, subtypedoc, "API/MaterialManhourAdjustments")
            startMatlManhoursAdjustmentsCol = CInt(getBlockValue(subtypedoc, "StartColumn"))
            startMatlManhoursAdjustmentsRow = CInt(getBlockValue(subtypedoc, "StartRow"))

            selectNode(xml2, subtypedoc, "API/PipeItemDetails")
            startPipeBulkItemDetailCol = CInt(getBlockValue(subtypedoc, "StartColumn"))
            startPipeBulkItemDetailRow = CInt(getBlockValue(subtypedoc, "StartRow"))

            If Val(str_version) >= 13.1 Then
                selectNode(xml2, subtypedoc, "API/UnitOperationInfo")
                startUnitOperationCol = CInt(getBlockValue(subtypedoc, "StartColumn"))
                startUnitOperationRow = CInt(getBlockValue(subtypedoc, "StartRow"))
            Else
                startUnitOperationRow = 140
                startUnitOperationCol = 2
            End If
        Else
            startMatlManhoursAdjustmentsRow = 70
            startMatlManhoursAdjustmentsCol = 2
            startPipeBulkItemDetailRow = 100
            startPipeBulkItemDetailCol = 2
            startUnitOperationRow = 140
            startUnitOperationCol = 2
            MsgBox("XML Configuration file version < 12.1" & vbNewLine & vbNewLine & _
                   "The xml file 'apiconfig.xml' does not contain spreadsheet starting points " & vbNewLine & _
                   "for Material and Manhour Adjustment nor Pipe Bulk Item Detail. " & vbNewLine & vbNewLine & _
                   "Default spreadsheet values are:" & vbNewLine & vbNewLine & _
                   "Material and Manhour Adjustment starting row: 70" & vbNewLine & _
                   "Material and Manhour Adjustment starting column: 2" & vbNewLine & _
                   "Pipe Bulk Item Detail starting row: 100" & vbNewLine & _
                   "Pipe Bulk Item Detail starting column: 2" & vbNewLine & _
                   "Unit Operation Information starting row: 140" & vbNewLine & _
                   "Unit Operation Information starting column: 2" & vbNewLine, _
                   MsgBoxStyle.Information, "apiConfig.xml")
        End If
        ' Drops the document references; the start positions are kept in plain integer fields.
        subtypedoc = Nothing
        xml2 = Nothing
        Exit Sub
L0:
        If sizeSelectionMode = False Then MsgBox("Error reading file: APIConfig.xml" & vbNewLine & vbNewLine & _
            "Default spreadsheet values are:" & vbNewLine & vbNewLine & _
            "Equipment starting row: 5" & vbNewLine & _
            "Equipment starting column: 2" & vbNewLine & _
            "Stream starting row: 41" & vbNewLine & _
            "Stream starting column: 2" & vbNewLine & _
            "Material and Manhour Adjustment starting row: 70" & vbNewLine & _
            "Material and Manhour Adjustment starting column: 2" & vbNewLine & _
            "Pipe Bulk Item Detail starting row: 100" & vbNewLine & _
            "Pipe Bulk Item Detail starting column: 2" & vbNewLine & _
            "Unit Operation Information starting row: 140" & vbNewLine & _
            "Unit Operation Information starting column: 2" & vbNewLine, _
                                                             MsgBoxStyle.Exclamation, "Icarus API Error")
        ' The same defaults listed in the message above, applied to all six blocks.
        startStreamRow = 41
        startStreamCol = 2
        startEquipRow = 5
        startEquipCol = 2

        startMatlManhoursAdjustmentsRow = 70
        startMatlManhoursAdjustmentsCol = 2
        startPipeBulkItemDetailRow = 100
        startPipeBulkItemDetailCol = 2
        startUnitOperationRow = 140
        startUnitOperationCol = 2

        subtypedoc = Nothing
        xml2 = Nothing
    End Sub

    ''' <summary>
    ''' Reads CustomModel.xml from strCustomModelPath to learn the project, scenario, mode and
    ''' components, and builds ECMMap and the size-selection list. For more than one component it
    ''' also settles performForAll. Any error (missing file, missing node, missing attribute) shows
    ''' a message and closes the form.
    ''' </summary>
    Private Sub determineHandleMode()
        On Error GoTo L0

        xml2 = New Xml.XmlDocument
        xml2.Load(strCustomModelPath & "\CustomModel.xml")

        Dim xmlDOM As Xml.XmlNodeList
        Dim xmltr As New Xml.XmlTextReader(strCustomModelPath & "\CustomModel.xml")
        Dim root As String = ""

        ' Skips the XML declaration (local name "xml") and nameless nodes such as whitespace,
        ' stopping at the first element. For "<?xml ...?><Root>" the loop ends with root = "Root",
        ' which prefixes every XPath below.
        Do Until root <> "" And root <> "xml"
            xmltr.Read()
            root = xmltr.LocalName
        Loop
        xmltr.Close()

        ' ECMMap maps a component name to a dictionary of model name to ShowExcel text, and it is
        ' rebuilt on each call.
        ECMMap = New Dictionary(Of String, Dictionary(Of String, String))

        ProjName = xml2.SelectSingleNode(root & "/Project/@Name").InnerText
        ScenarioName = xml2.SelectSingleNode(root & "/Project/Scenario/@Name").InnerText
        lblProjectName.Text = ProjName
        lblScenarioName.Text = ScenarioName

        ' ModeName "Native" later decides whether the form and Excel are shown.
        ModeName = xml2.SelectSingleNode(root & "/Project/Scenario/Mode/@Name").InnerText
        EquipmentList = getNodeList(xml2, root & "/Project/Scenario/Component")

        xmlDOM = xml2.SelectNodes(root & "/Project/Scenario/Component")
        Dim sizeSelStr As String = ""
        Dim k As MsgBoxResult

        ' Size-selection mode turns on when a SizeSelection attribute is found on the Component
        ' path. After that, every Component must carry both SizeSelection and ShowExcel, or the
        ' InnerText access fails and control goes to L0.
        If Len(getCurrentNodeAttribute(xml2, root & "/Project/Scenario/Component/@SizeSelection")) > 0 Then
            sizeSelectionMode = True
            Dim I As Integer
            For I = 0 To xmlDOM.Count - 1
                ' customModelList is later built by splitting sizeSelStr on vbNewLine, so its
                ' entries line up by index with EquipmentList only if AddEntryToList separates
                ' entries with vbNewLine.
                AddEntryToList(sizeSelStr, xmlDOM.Item(I).SelectSingleNode("@SizeSelection").InnerText)

                Dim xStr As String = xmlDOM.Item(I).SelectSingleNode("@SizeSelection").InnerText
                Dim eStr As String = xmlDOM.Item(I).SelectSingleNode("@ShowExcel").InnerText
                Dim modName As String = EquipmentList(I)
                Dim modValue As Dictionary(Of String, String)
                ' A component listed twice with different models gets two inner entries. Listing
                ' the same component and model pair twice makes Add throw, which sends control to
                ' L0.
                If Not ECMMap.ContainsKey(modName) Then
                    modValue = New Dictionary(Of String, String)
                    modValue.Add(xStr, eStr)
                    ECMMap.Add(modName, modValue)
                Else
                    modValue = ECMMap(modName)
                    modValue.Add(xStr, eStr)
                End If
            Next I
            customModelList = Split(sizeSelStr, vbNewLine)
        End If

        ' UBound of an empty list is -1, meaning no Component nodes were found.
        If UBound(EquipmentList) < 0 Then
            MsgBox("Project Component not specified", MsgBoxStyle.Critical, "Custom Model")
            Me.Close()
        End If

        If ModeName = "Native" Then
            Me.Show()
        End If

        ' With a single component, its display label is chosen here and CustomModelName is set
        ' from the only size-selection entry, or "" when there are several.
        If UBound(EquipmentList) = 0 Then
            EquipName = EquipmentList(0)
            If Dispmapper.ContainsKey(EquipName) Then
                lblProjectComponent.Text = Dispmapper(EquipName)
            Else
                lblProjectComponent.Text = EquipName
            End If
            If sizeSelectionMode Then
                If UBound(customModelList) = 0 Then
                    CustomModelName = customModelList(0)
                Else
                    CustomModelName = ""
                End If
            End If
            'shows the GUI if we are in native mode or (if we are creating a new component or updating one that has ShowExcel flag = TRUE)
            If ECMMap.ContainsKey(EquipName) Then
                ' Show only when the component has exactly one model entry and its ShowExcel text
                ' is "True"; otherwise the form stays hidden for an automatic run.
                If ECMMap.ContainsKey(EquipName) And ECMMap(EquipName).Count = 1 And ECMMap.Item(EquipName)(CustomModelName) = "True" Then
                    Me.Show()
                End If
            End If
        Else
            ' With several components, the user picks the run style. Size selection always acts as
            ' No, so each component uses its own model.
            EquipName = ""
            If sizeSelectionMode = False Then
                k = MsgBox("Click Yes to run the Custom Model" & vbCrLf & " on all selected project components using" & vbCrLf & " a chosen custom model template." & vbCrLf & vbCrLf & "Click No to run the custom model on project components" & vbCrLf & " currently linked to a custom model template." & vbCrLf & vbCrLf & "Click Cancel to exit.", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation Or MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Critical, "Custom Model Run Options")
            Else
                k = MsgBoxResult.No
            End If
            Select Case k
                Case MsgBoxResult.Yes
                    performForAll = True
                Case MsgBoxResult.No
                    performForAll = False
                Case MsgBoxResult.Cancel
                    Me.Close()
            End Select
        End If

        ' Both names empty means the Project and Scenario attributes held no text.
        If ProjName = "" And ScenarioName = "" Then
            MsgBox("No Project and Scenario specified.", MsgBoxStyle.Critical, "Required Parameters")
            Me.Close()
        End If
        Exit Sub

L0:
        If sizeSelectionMode = False Then MsgBox("Could not obtain project information", MsgBoxStyle.Critical, "Custom Model Error")
        Me.Close()
    End Sub

    ''' <summary>
    ''' Starts a run for the selected template. Any previous working copy is saved and removed
    ''' first, and Excel is recreated if it was quit. Excel stays hidden while cells are filled, and
    ''' is shown afterwards only when the mode and ShowExcel call for it.
    ''' </summary>
    Private Sub cmdRun_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRun.Click
        closeSpreadsheet()

        If IsNothing(oXL) Then
            If Not CreateExcelAppInstance() Then Exit Sub
        End If

        oXL.Visible = False

        ' For project-level runs, every component in EquipmentList uses the one chosen template:
        ' fill, apply, record, close the copy. The form then closes.
        If performForAll Then
            Dim ct As Integer
            'run all components using selected custom model
            For ct = 0 To UBound(EquipmentList)
                EquipName = EquipmentList(ct)
                'set the display label...
                If Dispmapper.ContainsKey(EquipName) Then
                    lblProjectComponent.Text = Dispmapper(EquipName)
                Else
                    lblProjectComponent.Text = EquipName
                End If
                'display results for each component
                'only process if there is a custom model exist.
                If strCustomModelFile <> "" Then
                    processRunRequest()
                    cmdApply_Click(cmdApply, New System.EventArgs)
                    'keep a record of components processed for final listing.
                    AddEntryToList(ProjLevCompProcessed, EquipName)
                    closeSpreadsheet()
                End If
            Next
            If sizeSelectionMode = False Then MsgBox("The following project components were processed:" & vbCrLf & vbCrLf & getProcessComponentsProcessed() & vbCrLf & vbCrLf & "Please click below to return to the main application.", MsgBoxStyle.Information, "Custom Model Process")
            Me.Close()
            Exit Sub
        Else
            ' Dir$ returns just the file name when the path exists and "" otherwise. A
            ' case-insensitive match with strCustomModelFile confirms that the path box points at
            ' the selected file; for example "C:\m\Pump.xlsx" gives "Pump.xlsx".
            If LCase(Dir$(Me.txtModelPath.Text)) = LCase(strCustomModelFile) Then
                ' The template is copied to "Copy of <name>" in strCustomModelPath, and only the
                ' copy is opened. closeSpreadsheet later saves and deletes it, so the original
                ' template is never changed.
                FileCopy(Me.txtModelPath.Text, strCustomModelPath & "\Copy of " & lbCustomModels.Text)
                updateProgress(15, "Caching template file...")
                oWB = oXL.Workbooks.Open(strCustomModelPath & "\Copy of " & lbCustomModels.Text)
                ' The workbook must contain sheets named "Input" and "Output". Project values go
                ' to Input, and UpdateEquipentSpecs reads results back from Output.
                inputSheet = oWB.Worksheets("Input")
                outputSheet = oWB.Worksheets("Output")
                inputSheet.Select()

                lblStatus.Text = "Retrieving Equipment Information..."
                PopulateEquipmentInfo()
                ' Excel is shown only while the form itself is visible, so hidden automatic runs
                ' never display the workbook.
                If Me.Visible Then
                    'shows the GUI if we are in native mode or (if we are creating a new component or updating one that has ShowExcel flag = TRUE)
                    If ModeName <> "Native" Then
                        If ECMMap.ContainsKey(EquipName) AndAlso (ECMMap.Item(EquipName))(CustomModelName) = "True" Then
                            oXL.Visible = True
                            Me.Activate()
                        End If
                    Else
                        oXL.Visible = True
                        Me.Activate()
                    End If
                End If
            Else
                MsgBox("The file " & Me.txtModelPath.Text & " does not exist.", MsgBoxStyle.Critical, "File access error")
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same fill steps as the single-component path of cmdRun, without any visibility change, for
    ''' use inside loops. Any error shows a message and closes the form.
    ''' </summary>
    Private Sub processRunRequest()
        On Error GoTo L0
        If LCase(Dir$(Me.txtModelPath.Text)) = LCase(strCustomModelFile) Then
            FileCopy(Me.txtModelPath.Text, strCustomModelPath & "\Copy of " & lbCustomModels.Text)
            updateProgress(15, "Caching template file...")
            oWB = oXL.Workbooks.Open(strCustomModelPath & "\Copy of " & lbCustomModels.Text)
            inputSheet = oWB.Worksheets("Input")
            outputSheet = oWB.Worksheets("Output")
            inputSheet.Select()

            updateProgress(30, "Accessing worksheet...")
            lblStatus.Text = "Retrieving Equipment Information..."
            PopulateEquipmentInfo()
        End If
        Exit Sub
L0:
        MsgBox("There was a problem accessing the Excel worksheet", MsgBoxStyle.Critical, "Custom Model Error")
        Me.Close()
    End Sub

    Private Function getProcessComponentsProcessed() As String
        If ProjLevCompProcessed <> "" Then
            getProcessComponentsProcessed = ProjLevCompProcessed
        Else
            getProcessComponentsProcessed = "<none>"
        End If
    End Function
    Private Sub lbCustomModels_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lbCustomModels.DoubleClick
        Call cmdRun_Click(cmdRun, New EventArgs())
    End Sub

    ''' <summary>
    ''' Writes the Output sheet back only while Excel exists. Apply is then disabled, so OK does not
    ''' write the same values again.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        If Not IsNothing(oXL) Then
            UpdateEquipentSpecs()
        End If
        cmdApply.Enabled = False
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        'save changes and close
        If cmdApply.Enabled Then
            Call cmdApply_Click(cmdApply, New System.EventArgs())
        End If
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Lets the user pick a template anywhere. The list switches to that file's folder and selects
    ''' the matching entry, which enables Run. Because populateListBox clears the list, a file that
    ''' is not found there leaves no selection, and the path box is then emptied by
    ''' txtModelPath_TextChanged. Errors skip to the end.
    ''' </summary>
    Private Sub cmdPath_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPath.Click
        On Error GoTo L0
        dlgCustomModelOpen.ShowReadOnly = False
        dlgCustomModelOpen.FilterIndex = 1
        dlgCustomModelOpen.InitialDirectory = strCustomModelsPath
        dlgCustomModelOpen.ShowDialog()
        cmdRun.Enabled = False

        If dlgCustomModelOpen.FileName <> "" Then
            strCustomModelsPath = PathOf(dlgCustomModelOpen.FileName)
            populateListBox()

            strCustomModelFile = dlgCustomModelOpen.SafeFileName
            Dim i As Integer
            For i = 0 To lbCustomModels.Items.Count - 1
                If lbCustomModels.Items(i).ToString = strCustomModelFile Then
                    ' Selecting the entry fires lbCustomModels_SelectedIndexChanged, which fills
                    ' the path box and strCustomModelFile before the line below overwrites the
                    ' path.
                    lbCustomModels.SelectedIndex = i
                    cmdRun.Enabled = True
                End If
            Next
            txtModelPath.Text = dlgCustomModelOpen.FileName
        End If
L0:
    End Sub
    Private Sub RetrieveAPIData()
        PopulateEquipmentInfo()
    End Sub

    ''' <summary>
    ''' Reads the slot names of each block from the Input sheet, works out where each block ends,
    ''' then finds EquipName among all project areas and writes its data into the sheet. Apply and
    ''' OK are enabled only if the component is found.
    ''' </summary>
    Private Sub PopulateEquipmentInfo()
        Dim haveCompObj As Boolean
        Dim compObj As ICAPICOM.ICObject
        Dim compObjs As ICAPICOM.ICObjects

        'current object obj
        Dim currObj As ICAPICOM.ICObject
        Dim currObjs As ICAPICOM.ICObjects
        Dim slotList() As String
        Dim unitSlotList() As String
        Dim streamSlotList() As String
        Dim streamUnitSlotList() As String
        Dim matlManhoursAdjustmentsSlots() As String
        Dim pipeBlkItemDetailSlots() As String
        Dim unitOperationSlotList() As String
        Dim unitOperationUnitSlotList() As String

        Dim currName As String
        Dim haveCurrObj As Boolean

        Cursor.Current = Cursors.WaitCursor

        ' Each block's unit list is read from two columns to the right of its slot names, with the
        ' same number of rows as the name list.
        slotList = fillSlotArray(inputSheet, startEquipRow, startEquipCol)
        updateProgress(20, "Reading equipment specifications...")

        unitSlotList = fillEquipUnitsArray(startEquipRow, startEquipCol + 2, UBound(slotList) + 1)
        updateProgress(30, "Reading equipment unit specifications...")

        streamSlotList = fillSlotArray(inputSheet, startStreamRow, startStreamCol)
        updateProgress(40, "Reading stream specifications...")

        streamUnitSlotList = fillEquipUnitsArray(startStreamRow, startStreamCol + 2, UBound(streamSlotList) + 1)
        updateProgress(50, "Reading stream unit specifications...")

        matlManhoursAdjustmentsSlots = fillSlotArray(inputSheet, startMatlManhoursAdjustmentsRow, startMatlManhoursAdjustmentsCol)
        updateProgress(60, "Reading material & man-hour specifications...")

        pipeBlkItemDetailSlots = fillSlotArray(inputSheet, startPipeBulkItemDetailRow, startPipeBulkItemDetailCol)
        updateProgress(65, "Reading pipe item specifications...")

        unitOperationSlotList = fillSlotArray(inputSheet, startUnitOperationRow, startUnitOperationCol)
        updateProgress(70, "Reading unit operation specifications...")

        unitOperationUnitSlotList = fillEquipUnitsArray(startUnitOperationRow, startUnitOperationCol + 2, UBound(unitOperationSlotList) + 1)
        updateProgress(75, "Reading unit operation unit specifications...")

        ' The end row is the start row plus the last index. For example, 12 equipment slots
        ' starting at row 5 end at row 16. An empty list (UBound -1) would give start-1, so the
        ' lines below reset it to the start row.
        endEquipRow = startEquipRow + UBound(slotList)
        endStreamRow = startStreamRow + UBound(streamSlotList)
        endMatlManhoursAdjustmentsRow = startMatlManhoursAdjustmentsRow + UBound(matlManhoursAdjustmentsSlots)
        endPipeBulkItemDetailRow = startPipeBulkItemDetailRow + UBound(pipeBlkItemDetailSlots)
        endUnitOperationRow = startUnitOperationRow + UBound(unitOperationSlotList)

        'added 8/25/2011
        If UBound(slotList) = -1 Then endEquipRow = startEquipRow
        If UBound(streamSlotList) = -1 Then endStreamRow = startStreamRow
        If UBound(matlManhoursAdjustmentsSlots) = -1 Then endMatlManhoursAdjustmentsRow = startMatlManhoursAdjustmentsRow
        If UBound(pipeBlkItemDetailSlots) = -1 Then endPipeBulkItemDetailRow = startPipeBulkItemDetailRow
        If UBound(unitOperationSlotList) = -1 Then endUnitOperationRow = startUnitOperationRow

        'writes to excelsheet if the object matched i otherwise keeps the current value.
        currObjs = Proj.Areas
        ' Every area that opens is searched. Each component is opened as a project component, or
        ' failing that as an EML component, and only the one whose ObjectName equals EquipName is
        ' written.
        For Each currObj In currObjs
            currName = currObj.ObjectName
            haveCurrObj = (currObj.Open(currName, ICAPICOM.icObjectClassType.icClassProjectArea, Proj) <> 0)
            If haveCurrObj Then
                compObjs = currObj.ProjectComponents
                For Each compObj In compObjs
                    currName = compObj.ObjectName
                    haveCompObj = (compObj.Open(currName, ICAPICOM.icObjectClassType.icClassProjectComponent, currObj) <> 0)
                    If Not haveCompObj Then haveCompObj = (compObj.Open(currName, ICAPICOM.icObjectClassType.icClassEMLComponent, currObj) <> 0)
                    If haveCompObj Then
                        updateProgress(75, "Opening project component...")
                        If compObj.ObjectName = EquipName Then
                            FillEquipmentSpecs(compObj, slotList, unitSlotList)
                            updateProgress(80, "Populating equipment specifications...")

                            FillConnectionStreamSpecs(compObj, streamSlotList, streamUnitSlotList)
                            updateProgress(85, "Populating stream specifications...")

                            FillMatlManhoursAdjustmentsSpecs(compObj, matlManhoursAdjustmentsSlots)
                            updateProgress(90, "Populating material & man-hour specifications...")

                            FillPipeBulkItemDetailSpecs(compObj, pipeBlkItemDetailSlots)
                            updateProgress(95, "Populating pipe item specifications...")

                            FillUnitOperationData(compObj, unitOperationSlotList, unitOperationUnitSlotList)
                            updateProgress(100, "Populating unit operation data...")

                            cmdApply.Enabled = True
                            cmdOK.Enabled = True
                        End If
                    End If
                Next
            End If
        Next

        ' Resizes columns A through Z on both sheets to fit the values just written.
        oRng = inputSheet.Range("A1", "Z1")
        oRng.EntireColumn.AutoFit()
        oRng = outputSheet.Range("A1", "Z1")
        oRng.EntireColumn.AutoFit()
        Cursor.Current = Cursors.Arrow

        updateProgress(0, "Ready...")
    End Sub

    ''' <summary>
    ''' Row 0 of the block gets the component's name. Each later row gets the value at index 1 of
    ''' GetSlotInfo's result in the column after the slot name, and index 2 (the description) two
    ''' columns after it. Numbers are stored as Decimal so Excel treats them as numbers.
    ''' </summary>
    Private Sub FillEquipmentSpecs(ByRef component As ICAPICOM.ICObject, ByRef slotList() As String, ByRef unitSlotList() As String)
        Dim i As Integer
        Dim slotDataList() As String

        For i = 0 To UBound(slotList)
            'COL B CONTAINS BLOCK NAME
            'COL C CONTAINS UNITS
            If i = 0 Then
                inputSheet.Cells(startEquipRow + i, startEquipCol + 1).Value = component.Name
            Else
                slotDataList = GetSlotInfo(component, slotList(i), unitSlotList(i))
                If UBound(slotDataList) >= 1 Then
                    ''verify decimal separator installed on the system.
                    If Decimal.TryParse(slotDataList(1), style, culture, number) Then
                        inputSheet.Cells(startEquipRow + i, startEquipCol + 1).Value = number
                    ElseIf Decimal.TryParse(slotDataList(1), style, CultureInfo.InvariantCulture, number) Then
                        inputSheet.Cells(startEquipRow + i, startEquipCol + 1).Value = number
                    Else
                        inputSheet.Cells(startEquipRow + i, startEquipCol + 1).Value = slotDataList(1)
                    End If

                    If UBound(slotDataList) >= 2 Then
                        'COL D CONTAINS SLOT DESCRIPTION
                        If Trim(slotDataList(2)) <> "" And Len(Trim(slotDataList(2))) > 0 Then
                            inputSheet.Cells(startEquipRow + i, startEquipCol + 2).Value = slotDataList(2)
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes inbound streams first, then outbound ones. Each stream takes two columns (value,
    ''' description) starting one column past the slot names, in the order the API returns them.
    ''' numStreams ends as the total count, which UpdateEquipentSpecs uses to read the same column
    ''' pairs back. Errors resume at the next statement.
    ''' </summary>
    Private Sub FillConnectionStreamSpecs(ByRef component As ICAPICOM.ICObject, ByRef slotList() As String, ByRef unitSlotList() As String)
        Dim esmCurrCol As Integer
        On Error GoTo L0

        Dim i As Integer
        Dim slotDataList() As String
        Dim strmObjs As ICAPICOM.ICObjects
        Dim strmObj As ICAPICOM.ICObject
        Dim haveStreamObj As Boolean

        strmObjs = component.ConnectedObjects(ICAPICOM.icTypeConnection.icConnectionStream, ICAPICOM.icDirection.icIN)

        If strmObjs Is Nothing Then
            numStreams = 0
        Else
            numStreams = strmObjs.Count
        End If

        If numStreams > 0 Then
            For Each strmObj In strmObjs
                ' A stream is tried as user, simulator, premap and then utility class, and the
                ' first class that opens is used.
                haveStreamObj = (strmObj.Open(strmObj.ObjectName, ICAPICOM.icObjectClassType.icClassStreamUser, Proj) <> 0)
                If Not haveStreamObj Then haveStreamObj = (strmObj.Open(strmObj.ObjectName, ICAPICOM.icObjectClassType.icClassStreamSimulator, Proj) <> 0)
                If Not haveStreamObj Then haveStreamObj = (strmObj.Open(strmObj.ObjectName, ICAPICOM.icObjectClassType.icClassStreamPremap, Proj) <> 0)
                If Not haveStreamObj Then haveStreamObj = (strmObj.Open(strmObj.ObjectName, ICAPICOM.icObjectClassType.icClassStreamUtility, Proj) <> 0)
                If haveStreamObj Then
                    For i = 0 To UBound(slotList)
                        If i = 0 Then
                            'enter stream name
                            Dim strmName As String
                            ' streamMaps links the name shown in the sheet to the stream's
                            ' ObjectName, so Apply can find the stream again. Repeated names get a
                            ' numeric suffix: if "S1" is taken, "S11" is tried, then "S12", and so
                            ' on.
                            Dim haveNewEntry As Boolean = streamMaps.ContainsKey(strmObj.Name)
                            If Not haveNewEntry Then
                                strmName = strmObj.Name
                                streamMaps.Add(strmName, strmObj.ObjectName)
                            Else
                                'add in some suffix to make unique map entry
                                Dim indx As Integer = 1
                                Dim suffix As String
                                Do Until haveNewEntry = False
                                    suffix = strmObj.Name & indx
                                    haveNewEntry = streamMaps.ContainsKey(suffix)
                                    indx = indx + 1
                                Loop
                                strmName = suffix
                                streamMaps.Add(strmName, strmObj.ObjectName)
                            End If
                            ' Layout per stream column: row 0 is the name, row 1 is the direction,
                            ' and rows 2 onward are slot data.
                            inputSheet.Cells(startStreamRow + i, startStreamCol + 1 + esmCurrCol).Value = strmName
                        ElseIf i = 1 Then
                            'row#2
                            inputSheet.Cells(startStreamRow + i, startStreamCol + 1 + esmCurrCol).Value = "Input"
                        Else
                            'enter stream data
                            slotDataList = GetSlotInfo(strmObj, slotList(i), unitSlotList(i))
                            If UBound(slotDataList) >= 1 Then
                                If Decimal.TryParse(slotDataList(1), style, culture, number) Then 'using current culture value
                                    inputSheet.Cells(startStreamRow + i, startStreamCol + 1 + esmCurrCol).Value = number

                                ElseIf Decimal.TryParse(slotDataList(1), style, CultureInfo.InvariantCulture, number) Then 'using invariantculture as default value
                                    inputSheet.Cells(startStreamRow + i, startStreamCol + 1 + esmCurrCol).Value = number

                                Else
                                    inputSheet.Cells(startStreamRow + i, startStreamCol + 1 + esmCurrCol).Value = slotDataList(1).Substring(43) 'remove "<ERROR : No algorithm found to convert from" from string
                                End If
                                If UBound(slotDataList) >= 2 Then
                                    If Trim(slotDataList(2)) <> "" And Len(Trim(slotDataList(2))) > 0 Then
                                        inputSheet.Cells(startStreamRow + i, startStreamCol + 2 + esmCurrCol).Value = slotDataList(2)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                ' The column advances even when a stream fails to open, so column pair k always
                ' matches the k-th stream returned by the API.
                esmCurrCol = esmCurrCol + 2
                CObj(strmObj).Close()
            Next
        End If

        'now fill in those streams that are 'out'
        strmObjs = component.ConnectedObjects(ICAPICOM.icTypeConnection.icConnectionStream, ICAPICOM.icDirection.icOUT)
        ' The outbound count is added to the inbound count so numStreams covers every column pair
        ' written.
        If strmObjs Is Nothing Then
            numStreams = numStreams + 0
        Else
            numStreams = numStreams + strmObjs.Count
        End If

        If Not strmObjs Is Nothing Then
            For Each strmObj In strmObjs
                haveStreamObj = (strmObj.Open(strmObj.ObjectName, ICAPICOM.icObjectClassType.icClassStreamUser, Proj) <> 0)
                If Not haveStreamObj Then haveStreamObj = (strmObj.Open(strmObj.ObjectName, ICAPICOM.icObjectClassType.icClassStreamSimulator, Proj) <> 0)
                If Not haveStreamObj Then haveStreamObj = (strmObj.Open(strmObj.ObjectName, ICAPICOM.icObjectClassType.icClassStreamPremap, Proj) <> 0)
                If Not haveStreamObj Then haveStreamObj = (strmObj.Open(strmObj.ObjectName, ICAPICOM.icObjectClassType.icClassStreamUtility, Proj) <> 0)

                If haveStreamObj Then
                    For i = 0 To UBound(slotList)
                        If i = 0 Then
                            'enter stream name
                            Dim strmName As String
                            Dim haveNewEntry As Boolean = streamMaps.ContainsKey(strmObj.Name)
                            If Not haveNewEntry Then
                                strmName = strmObj.Name
                                streamMaps.Add(strmName, strmObj.ObjectName)
                            Else
                                'add in some suffix to make unique map entry
                                Dim indx As Integer = 1
                                Dim suffix As String
                                Do Until haveNewEntry = False
                                    suffix = strmObj.Name & indx
                                    haveNewEntry = streamMaps.ContainsKey(suffix)
                                    indx = indx + 1
                                Loop
                                strmName = suffix
                                streamMaps.Add(strmName, strmObj.ObjectName)
                            End If
                            inputSheet.Cells(startStreamRow + i, startStreamCol + 1 + esmCurrCol).Value = strmName
                        ElseIf i = 1 Then
                            'row#2
                            inputSheet.Cells(startStreamRow + i, startStreamCol + 1 + esmCurrCol).Value = "Output"
                        Else
                            'enter stream data
                            slotDataList = GetSlotInfo(strmObj, slotList(i), unitSlotList(i))
                            If UBound(slotDataList) >= 1 Then
                                If Decimal.TryParse(slotDataList(1), style, culture, number) Then 'using current culture value
                                    inputSheet.Cells(startStreamRow + i, startStreamCol + 1 + esmCurrCol).Value = number

                                ElseIf Decimal.TryParse(slotDataList(1), style, CultureInfo.InvariantCulture, number) Then 'using invariantculture as default value
                                    inputSheet.Cells(startStreamRow + i, startStreamCol + 1 + esmCurrCol).Value = number

                                Else
                                    inputSheet.Cells(startStreamRow + i, startStreamCol + 1 + esmCurrCol).Value = slotDataList(1).Substring(43) 'remove "<ERROR : No algorithm found to convert from" from string
                                End If

                                If UBound(slotDataList) >= 2 Then
                                    If Trim(slotDataList(2)) <> "" And Len(Trim(slotDataList(2))) > 0 Then
                                        inputSheet.Cells(startStreamRow + i, startStreamCol + 2 + esmCurrCol).Value = slotDataList(2)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                esmCurrCol = esmCurrCol + 2
            Next
        End If
        Exit Sub
L0:
        Resume Next
    End Sub

    ''' <summary>
    ''' Unlike the equipment block, row 0 is also treated as a slot here. Each value from
    ''' getBulkSlotInfo goes one column right of its slot name, using the same
    ''' culture-then-invariant parse.
    ''' </summary>
    Private Sub FillMatlManhoursAdjustmentsSpecs(ByRef component As ICAPICOM.ICObject, ByRef slotList() As String)
        Dim i As Integer
        Dim slotDataList() As String

        For i = 0 To UBound(slotList)
            slotDataList = getBulkSlotInfo(component, ICAPICOM.icObjectClassType.icClassInstallBulkAdjustment, slotList(i))
            If UBound(slotDataList) >= 1 Then
                If Decimal.TryParse(slotDataList(1), style, culture, number) Then 'using current culture value
                    inputSheet.Cells(startMatlManhoursAdjustmentsRow + i, startMatlManhoursAdjustmentsCol + 1).Value = number

                ElseIf Decimal.TryParse(slotDataList(1), style, CultureInfo.InvariantCulture, number) Then 'using invariantculture as default value
                    inputSheet.Cells(startMatlManhoursAdjustmentsRow + i, startMatlManhoursAdjustmentsCol + 1).Value = number

                Else
                    inputSheet.Cells(startMatlManhoursAdjustmentsRow + i, startMatlManhoursAdjustmentsCol + 1).Value = slotDataList(1)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the component's pipe-item bulk set and gives each entry its own column. Row 0 holds
    ''' the entry name and later rows hold slot values read through the entry's indexer.
    ''' numPipeItemDetails records how many columns belong to existing entries, so Apply treats any
    ''' columns beyond them as new entries.
    ''' </summary>
    Private Sub FillPipeBulkItemDetailSpecs(ByRef component As ICAPICOM.ICObject, ByRef slotList() As String)
        '12.1 compability
        Dim i As Integer
        Dim j As Integer
        Dim tObj As ICAPICOM.ICObject = New ICAPICOM.ICObject
        Dim classType As ICAPICOM.icObjectClassType = ICAPICOM.icObjectClassType.icClassInstallBulkSetPipeItem
        Dim pipeItemList As ICAPICOM.ICObjects
        Dim pipeItem As ICAPICOM.ICObject
        Dim pipeItemName As String
        Dim numPI As Integer
        Dim havePI As Boolean
        With tObj
            havePI = (.Open("", classType, component) <> 0)
        End With

        pipeItemList = tObj.Entries
        numPI = pipeItemList.Count
        numPipeItemDetails = numPI

        For Each pipeItem In pipeItemList
            havePI = (pipeItem.Open() <> 0)

            If havePI Then
                pipeItemName = pipeItem.Name
                For i = 0 To UBound(slotList)
                    If i = 0 Then
                        inputSheet.Cells(startPipeBulkItemDetailRow + i, startPipeBulkItemDetailCol + 1 + j).Value = pipeItemName
                    Else
                        inputSheet.Cells(startPipeBulkItemDetailRow + i, startPipeBulkItemDetailCol + 1 + j).Value = pipeItem(slotList(i)).Value
                    End If
                Next
            End If
            ' j advances even when an entry fails to open, keeping entry order and column order
            ' aligned.
            j = j + 1
        Next
    End Sub

    ''' <summary>
    ''' Takes the component's ObjectName minus its first 14 characters and compares it, ignoring
    ''' case, with each unit operation collected by GetUnitOps. The first match is opened under the
    ''' simulator case, and its slots fill one column of the unit-operation block. For example, a
    ''' 20-character ObjectName is compared by its last 6 characters.
    ''' </summary>
    Private Sub FillUnitOperationData(ByRef component As ICAPICOM.ICObject, ByRef slotList() As String, ByRef unitSlotList() As String)
        Dim i As Integer
        Dim slotDataList() As String
        Dim obj As ICAPICOM.IICObject = Nothing
        Dim objName As String
        Dim tMatch As Boolean = False
        Dim cName As String

        cName = component.ObjectName
        Dim unitOpName As String = cName.Substring(14)
        If UnitOpList IsNot Nothing Then
            If UnitOpList.Count > 0 Then
                'check and see if unitop in list
                For Each obj In UnitOpList
                    objName = obj.ObjectName
                    If String.Compare(unitOpName, objName, True) = 0 Then
                        tMatch = (obj.Open(objName, ICAPICOM.icObjectClassType.icClassUnitOperation, Sim) <> 0)
                        Exit For
                    End If
                Next
            End If
        End If
        ' Nothing is written unless a name matched and the open succeeded.
        If Not obj Is Nothing And tMatch = True Then
            For i = 0 To UBound(slotList)
                'enter slot and unitOP data
                slotDataList = GetSlotInfo(obj, slotList(i), unitSlotList(i))
                If UBound(slotDataList) >= 1 Then
                    If Decimal.TryParse(slotDataList(1), style, culture, number) Then 'using current culture value
                        inputSheet.Cells(startUnitOperationRow + i, startUnitOperationCol + 1).Value = number

                    ElseIf Decimal.TryParse(slotDataList(1), style, CultureInfo.InvariantCulture, number) Then 'using invariantculture as default value
                        inputSheet.Cells(startUnitOperationRow + i, startUnitOperationCol + 1).Value = number

                    Else
                        inputSheet.Cells(startUnitOperationRow + i, startUnitOperationCol + 1).Value = slotDataList(1)
                    End If

                    If UBound(slotDataList) >= 2 Then
                        If Trim(slotDataList(2)) <> "" And Len(Trim(slotDataList(2))) > 0 Then
                            inputSheet.Cells(startUnitOperationRow + i, startUnitOperationCol + 2).Value = slotDataList(2)
                        End If
                    End If
                End If
            Next
            obj = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Copies the two-column stream block, starting one row above startRow and one column left of
    ''' startCol, two columns to the right on both sheets. Only the Input copy is then cleared from
    ''' startRow down. For example, startRow 42 and startCol 4 copy rows 41 to endStreamRow of
    ''' columns 3 and 4 into columns 5 and 6.
    ''' </summary>
    Private Sub PrepareNewStreamCols(ByRef startRow As Integer, ByRef startCol As Integer)
        On Error GoTo L0
        Dim xlsGlbl As Microsoft.Office.Interop.Excel.[Global] = New Microsoft.Office.Interop.Excel.[Global]
        inputSheet.Range(xlsGlbl.Cells(startRow - 1, startCol - 1), xlsGlbl.Cells(endStreamRow, startCol)).Copy(inputSheet.Range(xlsGlbl.Cells(startRow - 1, startCol + 1), xlsGlbl.Cells(endStreamRow, startCol + 2)))
        inputSheet.Range(xlsGlbl.Cells(startRow, startCol + 1), xlsGlbl.Cells(endStreamRow, startCol + 2)).ClearContents()

        ' Output is selected while it is copied and Input is selected again afterwards. Unlike the
        ' Input copy, the Output copy is not cleared.
        outputSheet.Select()
        outputSheet.Range(xlsGlbl.Cells(startRow - 1, startCol - 1), xlsGlbl.Cells(endStreamRow, startCol)).Copy(outputSheet.Range(xlsGlbl.Cells(startRow - 1, startCol + 1), xlsGlbl.Cells(endStreamRow, startCol + 2)))
        inputSheet.Select()
        Exit Sub
L0:
        MsgBox("There was an error accessing the worksheet", MsgBoxStyle.Critical, "Worksheet Access Error")
    End Sub


    ''' <summary>
    ''' Reads the Output sheet and writes back into the project in this order: component slots, the
    ''' template link, material and man-hour adjustments, existing pipe items, new pipe items, then
    ''' streams. It relies on numPipeItemDetails, numStreams and streamMaps left by the last fill.
    ''' If any writer set bErrors, the form closes.
    ''' </summary>
    Private Sub UpdateEquipentSpecs()
        Dim slotList() As String
        Dim equipSpecSlotList() As String
        Dim equipSpecSlotUnitList() As String
        Dim i As Integer
        Dim compName As String
        Dim customModelSlot() As String
        Dim customModelValue() As String
        Dim customModelUnits() As String
        Dim matlManhoursAdjustmentsSlots() As String
        Dim matlManhoursAdjustmentsSlotVals() As String
        Dim pipeBlkItemDetailSlots() As String
        Dim pipeBlkItemDetailSlotVals() As String
        Dim strmSlotList() As String
        Dim strmSlotDataList() As String
        Dim strmSlotUnitDataList() As String

        updateProgress(10, "Preparing to update Aspen Icarus...")

        Cursor.Current = Cursors.WaitCursor

        ' The three lists share one row count: slot names, then values one column right, then
        ' units two columns right.
        slotList = fillSlotArray(outputSheet, startEquipRow, startEquipCol)
        updateProgress(20, "Retrieving component specifications...")

        equipSpecSlotList = fillEquipArray(startEquipRow, startEquipCol + 1, UBound(slotList) + 1)
        updateProgress(30, "Retrieving component specification values...")

        equipSpecSlotUnitList = fillEquipUnitsArrayForUpdate(startEquipRow, startEquipCol + 2, UBound(slotList) + 1)
        updateProgress(40, "Retrieving component specification units...")

        compName = EquipName
        If Len(Trim(compName)) > 0 Then
            WriteEquipmentSlot(compName, slotList, equipSpecSlotList, equipSpecSlotUnitList)
        End If

        ' Arrays of size 3 with only index 1 set, because WriteEquipmentSlot starts at index 1.
        ' Index 2 stays Nothing, which VB treats as equal to "", so it is skipped.
        ReDim customModelSlot(2)
        ReDim customModelValue(2)
        ReDim customModelUnits(2)

        customModelSlot(1) = "Custom Model"
        customModelValue(1) = strCustomModelFile
        customModelUnits(1) = ""
        WriteEquipmentSlot(compName, customModelSlot, customModelValue, customModelUnits)
        updateProgress(50, "Linking component to Custom Model template...")

        'Insert write to "Material and Manhour Adjustments or Operating Cost Adjustments"
        matlManhoursAdjustmentsSlots = fillSlotArray(outputSheet, startMatlManhoursAdjustmentsRow + 1, startMatlManhoursAdjustmentsCol)
        updateProgress(60, "Retrieving Mat'l/Man-hour Adjustments specifications...")

        matlManhoursAdjustmentsSlotVals = fillEquipArray(startMatlManhoursAdjustmentsRow + 1, startMatlManhoursAdjustmentsCol + 1, UBound(matlManhoursAdjustmentsSlots) + 1)
        If Len(Trim(compName)) > 0 Then
            updateProgress(65, "Writing Mat'l/Man-hour Adjustments specifications...")
            WriteMaterialandManhourAdjSlot(compName, matlManhoursAdjustmentsSlots, matlManhoursAdjustmentsSlotVals)
        End If

        'Insert write to pipe bulk item detail
        updateProgress(70, "Retrieving Pipe Item Details...")

        'added in for compatability with 12.1
        pipeBlkItemDetailSlots = fillSlotArray(outputSheet, startPipeBulkItemDetailRow + 1, startPipeBulkItemDetailCol)

        ' One column per pipe entry found during the fill. Index 0 of each column, the cell one
        ' row below the start row, is passed as the entry name and must be non-blank.
        For i = 0 To numPipeItemDetails - 1
            pipeBlkItemDetailSlotVals = fillEquipArray(startPipeBulkItemDetailRow + 1, startPipeBulkItemDetailCol + 1 + i, UBound(pipeBlkItemDetailSlots) + 1)
            If Len(Trim(compName)) > 0 And pipeBlkItemDetailSlotVals(0) <> "" Then
                updateProgress(75, "Writing Pipe Item Details...")
                If Trim(pipeBlkItemDetailSlotVals(0)) <> "" Then
                    WritePipeItemDetailSlot(compName, Trim(pipeBlkItemDetailSlotVals(0)), pipeBlkItemDetailSlots, pipeBlkItemDetailSlotVals)
                End If
            End If
        Next

        updateProgress(78, "Retrieving new Pipe Item Details...")
        'handles if there are new blocks added to the left of the template starting with the existing num of items.
        numNewPipeItemDetails = getNumNewPipeItemDetails(startPipeBulkItemDetailRow + 1, startPipeBulkItemDetailCol + numPipeItemDetails + 1)
        If numNewPipeItemDetails > 0 Then
            ' The loop runs count+1 times. The last column read is the blank one that ended the
            ' count, and the blank-name test skips it.
            For i = 0 To numNewPipeItemDetails
                pipeBlkItemDetailSlotVals = fillEquipArray(startPipeBulkItemDetailRow + 1, startPipeBulkItemDetailCol + numPipeItemDetails + 1 + i, UBound(pipeBlkItemDetailSlots) + 1)
                If Len(Trim(compName)) > 0 And pipeBlkItemDetailSlotVals(0) <> "" Then
                    updateProgress(80, "Writing new Pipe Item Details...")
                    If Trim(pipeBlkItemDetailSlotVals(0)) <> "" Then
                        WriteNewPipeItemDetailSlot(compName, Trim(pipeBlkItemDetailSlotVals(0)), pipeBlkItemDetailSlots, pipeBlkItemDetailSlotVals)
                    End If
                End If
            Next
        End If


        'Insert write to connectstream
        If numStreams > 0 Then
            strmSlotList = fillSlotArray(outputSheet, startStreamRow, startStreamCol)
            For i = 0 To numStreams - 1
                updateProgress(85, "Retrieving stream specifications...")
                strmSlotDataList = fillEquipArray(startStreamRow, startStreamCol + 1 + (2 * i), UBound(strmSlotList) + 1)
                updateProgress(88, "Retrieving stream unit specifications...")
                strmSlotUnitDataList = fillEquipUnitsArray(startStreamRow, startStreamCol + 2 + (2 * i), UBound(strmSlotList) + 1)
                If UBound(strmSlotDataList) > 0 Then
                    compName = ""
                    If strmSlotDataList(0) <> Nothing Then
                        streamMaps.TryGetValue(strmSlotDataList(0), compName)
                    End If
                    If Len(Trim(compName)) > 0 Then
                        updateProgress(95, "Writing stream specifications...")
                        WriteConnectionStreamSlot(compName, strmSlotList, strmSlotDataList, strmSlotUnitDataList)
                    End If
                End If
            Next
        End If

        updateProgress(100, "Done...")
        Cursor.Current = Cursors.Arrow

        updateProgress(0, "Ready...")

        ' bErrors is set by WriteEquipmentSlot and WriteMaterialandManhourAdjSlot when a component
        ' cannot be opened.
        If bErrors Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Opens the component in Proj, as a project component or failing that as an EML component.
    ''' Index 0 (the name row) is skipped. Every later non-empty value is written, in the given
    ''' units when a unit is present, and one Commit after the loop saves them all. A component that
    ''' cannot be opened sets bErrors.
    ''' </summary>
    Private Sub WriteEquipmentSlot(ByRef objectName As String, ByRef slotName() As String, ByRef slotVal() As String, ByRef slotValUnit() As String)
        'COL B CONTAINS BLOCK NAME
        'COL C CONTAINS UNITS
        Dim i As Integer
        Dim l_Ok As Boolean
        Dim icObjCpy As ICAPICOM.ICObject
        icObjCpy = New ICAPICOM.ICObject

        With icObjCpy
            l_Ok = (.Open(objectName, ICAPICOM.icObjectClassType.icClassProjectComponent, Proj) <> 0)
            If Not l_Ok Then l_Ok = (.Open(objectName, ICAPICOM.icObjectClassType.icClassEMLComponent, Proj) <> 0)

            If l_Ok Then
                ' Guards against the open returning a different object than the one requested.
                If icObjCpy.ObjectName = objectName Then
                    For i = 1 To UBound(slotName)
                        If slotVal(i) <> "" Then
                            If slotValUnit(i) <> "" Then
                                icObjCpy.ValueWithConversion(slotName(i), Trim(slotValUnit(i))) = Trim(slotVal(i)) 'sets the val in the given units.
                            Else
                                icObjCpy(slotName(i)) = Trim(slotVal(i))
                            End If
                        End If

                        ' One progress step per slot; updateProgress stops the bar at 100.
                        updateProgress(pgbProgress.Value + 1, "#")
                    Next
                    icObjCpy.Commit()
                End If
            Else
                MsgBox("Could not update project component: " & objectName, MsgBoxStyle.Critical, "Update Project Component")
                bErrors = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' objectName is a stream's ObjectName. All connected streams of all project components are
    ''' searched until it is found. Rows 2 onward are written (row 0 is the name, row 1 the
    ''' direction), then both the stream and its owning component are committed and the method
    ''' returns. If the stream is never found, nothing is written and no message appears.
    ''' </summary>
    Private Sub WriteConnectionStreamSlot(ByRef objectName As String, ByRef slotName() As String, ByRef slotVal() As String, ByRef slotValUnit() As String)
        'COL B CONTAINS BLOCK NAME
        'COL C CONTAINS UNITS

        Dim i As Integer
        Dim l_Ok As Boolean
        Dim icObj As ICAPICOM.ICObject
        Dim icCompObj As ICAPICOM.ICObject
        Dim icCompObjs As ICAPICOM.ICObjects
        Dim connObj As ICAPICOM.ICObject
        Dim compName As String
        Dim compObjectName As String
        Dim colIcObjs As ICAPICOM.ICObjects

        For Each icCompObj In Proj.Areas
            compObjectName = icCompObj.ObjectName
            If icCompObj.Open(compObjectName, ICAPICOM.icObjectClassType.icClassProjectArea, Proj) <> 0 Then
                icCompObjs = icCompObj.ProjectComponents
                For Each icObj In icCompObjs
                    compName = icObj.ObjectName
                    l_Ok = (icObj.Open(compName, ICAPICOM.icObjectClassType.icClassProjectComponent, icCompObj) <> 0)
                    If l_Ok Then
                        'get associated connection streams
                        colIcObjs = New ICAPICOM.ICObjects
                        AssignConnectionStreams(colIcObjs, icObj)

                        If Not colIcObjs Is Nothing Then
                            For Each connObj In colIcObjs
                                l_Ok = (connObj.Open(connObj.ObjectName, ICAPICOM.icObjectClassType.icClassStreamUser, Proj) <> 0)
                                If Not l_Ok Then l_Ok = (connObj.Open(connObj.ObjectName, ICAPICOM.icObjectClassType.icClassStreamSimulator, Proj) <> 0)
                                If Not l_Ok Then l_Ok = (connObj.Open(connObj.ObjectName, ICAPICOM.icObjectClassType.icClassStreamPremap, Proj) <> 0)
                                If Not l_Ok Then l_Ok = (connObj.Open(connObj.ObjectName, ICAPICOM.icObjectClassType.icClassStreamUtility, Proj) <> 0)
                                If l_Ok Then
                                    If connObj.ObjectName = objectName Then
                                        For i = 2 To UBound(slotName)
                                            If slotVal(i) <> "" Then
                                                If slotValUnit(i) <> "" Then
                                                    connObj.ValueWithConversion(slotName(i), Trim(slotValUnit(i))) = Trim(slotVal(i)) 'sets the val in the given units.
                                                Else
                                                    connObj(slotName(i)) = Trim(slotVal(i))
                                                End If
                                            End If
                                            updateProgress(pgbProgress.Value + 1, "#")
                                        Next
                                        connObj.Commit()
                                        icObj.Commit()
                                        Exit Sub
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' On failure, connectionStreams keeps whatever the caller passed in (an empty collection in
    ''' WriteConnectionStreamSlot) instead of raising.
    ''' </summary>
    Sub AssignConnectionStreams(ByRef connectionStreams As ICAPICOM.ICObjects, ByRef component As ICAPICOM.ICObject)
        On Error GoTo L0

        'get connected streams for this component
        connectionStreams = component.ConnectedObjects()
        Exit Sub
L0:
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the component, then opens its adjustment object, creating it if the open fails. Every
    ''' slot whose value is not Nothing is written, index 0 included. Blank cells come back as
    ''' Nothing and are skipped; error cells come back as "" and are written. Commit runs only if at
    ''' least one slot was written.
    ''' </summary>
    Public Sub WriteMaterialandManhourAdjSlot(ByRef objectName As String, ByRef slotList() As String, ByRef slotValList() As String)
        'Sub in charge of updating Aspen Icarus for the 'Material and Manhour Adjustments' table
        Dim i As Integer
        Dim l_Ok As Boolean
        Dim cBulkItemType As ICAPICOM.icObjectClassType
        Dim instBulkItemObj As ICAPICOM.ICObject
        cBulkItemType = ICAPICOM.icObjectClassType.icClassInstallBulkAdjustment
        instBulkItemObj = New ICAPICOM.ICObject
        Dim instBulkItemCpyObj As ICAPICOM.ICObject = New ICAPICOM.ICObject

        l_Ok = (instBulkItemObj.Open(objectName, ICAPICOM.icObjectClassType.icClassProjectComponent, Proj) <> 0)
        If l_Ok Then
            If instBulkItemObj.IsValid Then
                l_Ok = (instBulkItemCpyObj.Open("", cBulkItemType, instBulkItemObj) <> 0)
                If Not l_Ok Then l_Ok = (instBulkItemCpyObj.Create("", cBulkItemType, instBulkItemObj) <> 0)

                If l_Ok Then
                    If instBulkItemCpyObj.IsValid Then
                        l_Ok = False
                        For i = 0 To UBound(slotList)
                            If slotValList(i) IsNot Nothing Then
                                instBulkItemCpyObj(slotList(i)) = slotValList(i)
                                l_Ok = True
                                updateProgress(pgbProgress.Value + 1, "#")
                            End If
                        Next
                        If l_Ok Then instBulkItemCpyObj.Commit()
                    End If
                End If
            End If
        Else
            MsgBox("Could not update project component: " & objectName, MsgBoxStyle.Critical, "Update Project Component")
            bErrors = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the existing pipe-item set without creating one, looks for the entry whose name equals
    ''' EntryName, and writes slots 1 onward when the first value is neither empty nor "0". Commit
    ''' is called on every entry in the set, not only on the matching one.
    ''' </summary>
    Public Sub WritePipeItemDetailSlot(ByRef objectName As String, ByRef EntryName As String, ByRef slotList() As String, ByRef slotValList() As String)
        'Sub in charge of updating Aspen Icarus for the 'Pipe Item' table
        Dim i As Integer
        Dim l_Ok As Boolean
        Dim classType As ICAPICOM.icObjectClassType = ICAPICOM.icObjectClassType.icClassInstallBulkSetPipeItem
        Dim instBulkSetPipeItemObj As ICAPICOM.ICObject = New ICAPICOM.ICObject
        Dim instBulkSetPipeItemCpyObj As ICAPICOM.ICObject = New ICAPICOM.ICObject
        Dim pipeItemList As ICAPICOM.ICObjects
        Dim pipeItem As ICAPICOM.ICObject

        l_Ok = (instBulkSetPipeItemObj.Open(objectName, ICAPICOM.icObjectClassType.icClassProjectComponent, Proj) <> 0)

        If l_Ok Then
            If instBulkSetPipeItemObj.IsValid Then
                l_Ok = (instBulkSetPipeItemCpyObj.Open("", classType, instBulkSetPipeItemObj) <> 0)

                If l_Ok Then
                    'get the pipe item list
                    pipeItemList = instBulkSetPipeItemCpyObj.Entries
                    For Each pipeItem In pipeItemList
                        l_Ok = (pipeItem.Open() <> 0)
                        If l_Ok Then
                            If EntryName = pipeItem.Name And EntryName <> "" Then
                                If slotValList(0) <> "" And slotValList(0) <> "0" Then
                                    For i = 1 To UBound(slotList)
                                        pipeItem(slotList(i)) = slotValList(i)
                                        updateProgress(pgbProgress.Value + 1, "#")
                                    Next
                                End If
                            End If

                        End If
                        pipeItem.Commit()
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the pipe-item set, or creates it when the opened object is not valid. It then adds an
    ''' entry named EntryName, opens that entry, writes slots 1 onward and commits. Names that are
    ''' empty or "0" add nothing.
    ''' </summary>
    Private Sub WriteNewPipeItemDetailSlot(ByRef objectName As String, ByRef EntryName As String, ByRef slotList() As String, ByRef slotValList() As String)
        'Sub in charge of updating Aspen Icarus for the 'Pipe Item' table
        Dim i As Integer
        Dim l_Ok As Boolean
        Dim classType As ICAPICOM.icObjectClassType = ICAPICOM.icObjectClassType.icClassInstallBulkSetPipeItem
        Dim instBulkSetPipeItemObj As ICAPICOM.ICObject = New ICAPICOM.ICObject
        Dim pipeItemDetailObj As ICAPICOM.ICObject = New ICAPICOM.ICObject

        l_Ok = (instBulkSetPipeItemObj.Open(objectName, ICAPICOM.icObjectClassType.icClassProjectComponent, Proj) <> 0)

        If l_Ok Then
            If instBulkSetPipeItemObj.IsValid Then
                l_Ok = (pipeItemDetailObj.Open("", classType, instBulkSetPipeItemObj) <> 0)
                If Not pipeItemDetailObj.IsValid Then
                    l_Ok = (pipeItemDetailObj.Create("", classType, instBulkSetPipeItemObj) <> 0)
                End If

                If EntryName <> "" And EntryName <> "0" Then
                    l_Ok = (pipeItemDetailObj.AddEntry(EntryName) <> 0)
                    If l_Ok Then
                        Dim thePipeItem As ICAPICOM.ICObject
                        thePipeItem = pipeItemDetailObj.Entry(EntryName)
                        l_Ok = (thePipeItem.Open() <> 0)

                        If thePipeItem.IsValid Then
                            If l_Ok Then
                                For i = 1 To UBound(slotList)
                                    thePipeItem(slotList(i)) = slotValList(i)
                                    updateProgress(pgbProgress.Value + 1, "#")
                                Next
                                thePipeItem.Commit()
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads arraySize cells down one Output column. Excel error values become "", and numeric text
    ''' is rewritten by Str(CDbl()), which uses a dot and adds a leading space for non-negative
    ''' numbers (1.5 becomes " 1.5"); callers Trim it away. A size of 0 still returns a two-element
    ''' array with "" at index 0, so callers can index (0).
    ''' </summary>
    Private Function fillEquipArray(ByRef initRowPos As Integer, ByRef initColPos As Integer, ByRef arraySize As Integer) As String()
        On Error GoTo L0
        Dim i As Integer = 0
        Dim numRecs As Integer = arraySize
        Dim rowPos As Integer
        Dim specList() As String

        If numRecs > 0 Then
            ReDim specList(numRecs - 1)
        Else
            ReDim specList(1)
            specList(0) = ""
        End If

        rowPos = initRowPos

        For i = 0 To numRecs - 1
            If IsXLCVErr(outputSheet.Cells(rowPos, initColPos).Value) Then
                specList(i) = ""
            Else
                specList(i) = outputSheet.Cells(rowPos, initColPos).Value
            End If

            If IsNumeric(specList(i)) Then
                specList(i) = Str(CDbl(specList(i)))
            End If
            rowPos = rowPos + 1
        Next i
        fillEquipArray = specList
        Exit Function
L0:
        Resume Next
    End Function

    ''' <summary>
    ''' Same column read without the numeric rewrite, so unit text such as "KG" stays as written. A
    ''' size of 0 gives a zero-length array.
    ''' </summary>
    Public Function fillEquipUnitsArrayForUpdate(ByRef initRowPos As Integer, ByRef initColPos As Integer, ByRef arraySize As Integer) As String()
        On Error GoTo L0
        Dim i As Integer = 0
        Dim numRecs As Integer = arraySize
        Dim rowPos As Integer
        Dim specList(numRecs - 1) As String

        rowPos = initRowPos

        For i = 0 To numRecs - 1
            If IsXLCVErr(outputSheet.Cells(rowPos, initColPos).Value) Then
                specList(i) = ""
            Else
                specList(i) = outputSheet.Cells(rowPos, initColPos).Value
            End If

            rowPos = rowPos + 1
        Next i
        fillEquipUnitsArrayForUpdate = specList
        Exit Function
L0:
        Resume Next
    End Function

    ''' <summary>
    ''' Selecting an entry builds the full path and makes that file the current template.
    ''' Deselecting clears the path box.
    ''' </summary>
    Private Sub lbCustomModels_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lbCustomModels.SelectedIndexChanged
        If lbCustomModels.SelectedIndex >= 0 Then
            txtModelPath.Text = strCustomModelsPath & "\" & lbCustomModels.Text
        Else
            txtModelPath.Text = ""
        End If

        If txtModelPath.Text <> "" Then
            strCustomModelFile = lbCustomModels.Text
            cmdRun.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Run is enabled whenever the path box has text. When nothing is selected in the list, both
    ''' the path and the folder are cleared. Setting Text to "" raises this handler once more, and
    ''' it then finds nothing further to change.
    ''' </summary>
    Private Sub txtModelPath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtModelPath.TextChanged
        If txtModelPath.Text = "" Then
            cmdRun.Enabled = False
        Else
            cmdRun.Enabled = True
        End If

        If lbCustomModels.SelectedIndex = -1 Then
            txtModelPath.Text = ""
            strCustomModelsPath = ""
        End If
    End Sub

    ''' <summary>
    ''' Passes each typed character through Asc and Chr unchanged; only a NUL character is marked
    ''' handled.
    ''' </summary>
    Private Sub txtModelPath_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtModelPath.KeyPress
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Teardown in order: save and delete the working copy, quit Excel, drop simulator references,
    ''' unload units and close the project if it is valid, then terminate the API and clear the
    ''' model map. End stops the whole process. Errors resume at the next statement, so later steps
    ''' still run when an earlier one fails.
    ''' </summary>
    Private Sub frmInterface_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error GoTo L0
        closeSpreadsheet()
        killSpreadsheet()

        Sim = Nothing
        UnitOpList = Nothing

        If Not Proj Is Nothing Then
            If Proj.IsValid Then
                Proj.UnloadUnits()
                Proj.Close()
            End If
        End If
        Proj = Nothing
        Icarus.Terminate()
        Icarus = Nothing
        ECMMap.Clear()
        ECMMap = Nothing

        xml2 = Nothing
        End
        Exit Sub
L0:
        Resume Next
    End Sub

    ''' <summary>
    ''' Finds the template for EquipName and selects it in the list. In size-selection mode the name
    ''' comes from the size-selection data; otherwise it comes from the component's "Custom Model"
    ''' slot read from the project. It stops at the first name confirmed to exist on disk. When none
    ''' is found in the non-size path, strCustomModelFile stays "", and callers skip the component.
    ''' </summary>
    Private Sub checkCustomModel()
        If sizeSelectionMode And CustomModelName <> "" Then
            sizeSelectCustomModel = CustomModelName
        End If

        Dim i As Integer
        If sizeSelectionMode Then
            For i = 0 To (lbCustomModels.Items.Count - 1)

                If lbCustomModels.Items(i).ToString = sizeSelectCustomModel Then
                    lbCustomModels.SelectedIndex = i
                    ' Setting SelectedIndex has already filled txtModelPath through
                    ' SelectedIndexChanged, so Dir$ on it confirms the file exists in
                    ' strCustomModelsPath.
                    If LCase(Dir$(Me.txtModelPath.Text)) = LCase(lbCustomModels.Text) Then
                        txtModelPath.Text = strCustomModelsPath & "\" & sizeSelectCustomModel
                        strCustomModelFile = sizeSelectCustomModel
                        Exit Sub
                    End If
                End If
            Next
        Else

            Dim bR As Boolean
            Dim icObj As ICAPICOM.ICObject
            Dim icCompObj As ICAPICOM.ICObject
            Dim icCompObjs As ICAPICOM.ICObjects
            Dim compName As String
            Dim cmpObjectName As String
            Dim lvStr As String

            lbCustomModels.SelectedIndex = -1
            txtModelPath.Text = ""
            strCustomModelFile = ""

            Dim icObjs As ICAPICOM.ICObjects
            icObjs = Proj.Areas
            If icObjs.Count > 0 Then
                For Each icCompObj In icObjs
                    If icCompObj.ObjectName <> "" Then
                        cmpObjectName = icCompObj.ObjectName

                        If icCompObj.Open(cmpObjectName, ICAPICOM.icObjectClassType.icClassProjectArea, Proj) <> 0 Then
                            icCompObjs = icCompObj.ProjectComponents
                            For Each icObj In icCompObjs
                                compName = icObj.ObjectName
                                bR = (icObj.Open(compName, ICAPICOM.icObjectClassType.icClassProjectComponent, icCompObj) <> 0)

                                If bR Then
                                    If icObj.ObjectName = EquipName Then
                                        lvStr = GetCustomModelSlot(icObj, "Custom Model", "")
                                        If Len(lvStr) > 0 Then
                                            For i = 0 To (lbCustomModels.Items.Count - 1)

                                                If lbCustomModels.Items(i).ToString = lvStr Then
                                                    lbCustomModels.SelectedIndex = i
                                                    If LCase(Dir$(Me.txtModelPath.Text)) = LCase(lbCustomModels.Text) Then
                                                        txtModelPath.Text = strCustomModelsPath & "\" & lvStr
                                                        strCustomModelFile = lvStr
                                                        Exit Sub
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves and closes the working workbook with the flag cleared, so the before-close handler
    ''' does not quit Excel, then deletes the copy. Each step that fails is skipped, so this can be
    ''' called before any workbook is open, as cmdRun does.
    ''' </summary>
    Private Sub closeSpreadsheet()
        On Error GoTo L0
        bCloseExcelApp = False
        oWB.Save()
        oWB.Close()
        ReleaseComObject(oWB)
        oWB = Nothing
        bCloseExcelApp = True
        Kill(strCustomModelPath & "\Copy of " & lbCustomModels.Text)
        Exit Sub
L0:
        Resume Next
    End Sub

    ''' <summary>
    ''' Quits Excel and releases its COM reference; cmdRun starts a new instance if one is needed
    ''' later.
    ''' </summary>
    Private Sub killSpreadsheet()
        If Not (oXL Is Nothing) Then
            oXL.Quit()
            ReleaseComObject(oXL)
            oXL = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Walks every area of the project. For each area that opens and has components, it resizes
    ''' compList to that area's component count, writes each component's ObjectName at position i,
    ''' and then closes the area.
    ''' </summary>
    Private Function getProjectComponentList() As String()
        Dim icObj As ICAPICOM.ICObject
        Dim icCompObj As ICAPICOM.ICObject
        Dim icCompObjs As ICAPICOM.ICObjects
        Dim compName As String
        Dim compObjectName As String
        Dim i As Integer
        Dim compList(1) As String
        compList(1) = ""

        Dim icObjs As ICAPICOM.ICObjects
        icObjs = Proj.Areas

        For Each icCompObj In icObjs
            compObjectName = icCompObj.ObjectName
            ' Open's nonzero success code is converted directly to True here instead of being
            ' compared with 0.
            If icCompObj.Open(compObjectName, ICAPICOM.icObjectClassType.icClassProjectArea, Proj) Then
                icCompObjs = icCompObj.ProjectComponents
                If icCompObjs.Count > 0 Then
                    ReDim compList(icCompObjs.Count - 1)
                    For Each icObj In icCompObjs
                        compName = icObj.ObjectName
                        compList(i) = compName
                        i = i + 1
                    Next
                End If

                CObj(icCompObj).Close()
            End If
        Next
        getProjectComponentList = compList
    End Function

    ''' <summary>
    ''' Counts non-blank, non-error cells to the right of the starting cell on one Output row, and
    ''' returns the count as text that the caller converts back to a number.
    ''' </summary>
    Public Function getNumNewPipeItemDetails(ByRef startRow As Integer, ByRef startCol As Integer) As String
        Dim cnt As Integer
        cnt = 0
        Do Until Trim(outputSheet.Cells(startRow, startCol + cnt).Value) = "" Or IsXLCVErr(outputSheet.Cells(startRow, startCol + cnt).Value)
            cnt = cnt + 1
        Loop
        getNumNewPipeItemDetails = cnt
    End Function

    ''' <summary>
    ''' Values above 100 are capped. Because the parameter is ByRef, a variable passed in is capped
    ''' too. A message of "#" leaves the status label unchanged, and Refresh repaints the form
    ''' during long loops.
    ''' </summary>
    Public Sub updateProgress(ByRef Value As Integer, ByRef message As String)
        If Value > 100 Then Value = 100
        pgbProgress.Value = Value
        If message <> "#" Then lblStatus.Text = message
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Lists every .xls* file in strCustomModelsPath using repeated Dir$ calls. The list is
    ''' replaced only when at least one file is found, and it is cleared when the folder path is
    ''' empty or a single character.
    ''' </summary>
    Public Sub populateListBox()
        Dim temp As String
        If strCustomModelsPath <> "" And Len(strCustomModelsPath) > 1 Then
            temp = Dir$(strCustomModelsPath & "\*.xls*")
            If Len(temp) > 0 Then
                lbCustomModels.Items.Clear()
                lbCustomModels.Items.Add(temp)
                Do
                    temp = Dir$()
                    If temp <> "" Then
                        lbCustomModels.Items.Add(temp)
                    Else
                        temp = ""
                    End If
                Loop Until Len(temp) <= 0
            End If
        Else
            lbCustomModels.Items.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Opens the project's simulator case. The first flowsheet area that opens supplies UnitOpList,
    ''' and the unit operations of each later area that opens are added to it. FillUnitOperationData
    ''' searches this list and opens matches under Sim.
    ''' </summary>
    Public Sub GetUnitOps()
        Dim op As Boolean
        Dim iarea As ICAPICOM.IICObjects
        Dim iunit As ICAPICOM.IICObjects
        Dim xarea As ICAPICOM.IICObject
        Dim xunit As ICAPICOM.IICObject
        Dim xnamearea As String
        Dim acount As Integer

        Sim = Proj.SimCase
        op = (Sim.Open() <> 0)

        If op = True Then
            iarea = Sim.FlowsheetAreas
            acount = 0
            For Each xarea In iarea
                xnamearea = xarea.ObjectName
                op = (xarea.Open(xnamearea, ICAPICOM.icObjectClassType.icClassFlowsheetArea, Sim) <> 0)
                If op Then
                    If acount = 0 Or IsNothing(UnitOpList) Then
                        UnitOpList = xarea.UnitOperations
                    Else
                        iunit = xarea.UnitOperations
                        For Each xunit In iunit
                            UnitOpList.Add(xunit)
                        Next
                    End If
                    acount = acount + 1
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads "name=label" lines from dispid.dat in the current directory into Dispmapper; for
    ''' example "E1=Pump A" maps E1 to "Pump A". With "a=b=c", the label is "b". A duplicate name or
    ''' a line without "=" raises, and the empty Catch then stops reading, keeping the entries read
    ''' so far.
    ''' </summary>
    Public Sub GetIDMapper()
        Dim l_idsPath As String = CurDir()
        l_idsPath = l_idsPath + "\\" + "dispid.dat"
        Try
            If System.IO.File.Exists(l_idsPath) = True Then
                Using idStreamReader As System.IO.StreamReader = New System.IO.StreamReader(l_idsPath)
                    Dim mapLine As String
                    Dim s_delimiter() As Char = {"="c}
                    mapLine = idStreamReader.ReadLine
                    Do While mapLine IsNot Nothing
                        Dim splitLine() As String = mapLine.Split(s_delimiter, StringSplitOptions.RemoveEmptyEntries)
                        Dispmapper.Add(splitLine(0), splitLine(1))
                        mapLine = idStreamReader.ReadLine
                    Loop
                End Using
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Releases the COM reference while ignoring any error, always forces a garbage collection, and
    ''' sets the caller's variable to Nothing through ByRef.
    ''' </summary>
    Private Sub ReleaseComObject(ByRef obj As Object)
        If IsNothing(obj) Then Exit Sub
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
        Catch ex As Exception
        Finally
            'ensures that the COM objects are released
            GC.Collect()
        End Try
        obj = Nothing
    End Sub
End Class
