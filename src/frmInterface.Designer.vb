<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmInterface
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents pgbProgress As System.Windows.Forms.ProgressBar
    Public WithEvents lblScenarioName As System.Windows.Forms.Label
    Public WithEvents lblProjectComponent As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents lblProjectName As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents lbCustomModels As System.Windows.Forms.ListBox
    Public WithEvents txtModelPath As System.Windows.Forms.TextBox
    Public WithEvents cmdPath As System.Windows.Forms.Button
    Public WithEvents cmdRun As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdApply As System.Windows.Forms.Button
    Public WithEvents frmAPIInterface As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public dlgCustomModelOpen As System.Windows.Forms.OpenFileDialog
    Public WithEvents lblStatus As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInterface))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtModelPath = New System.Windows.Forms.TextBox()
        Me.cmdRun = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.lblScenarioName = New System.Windows.Forms.Label()
        Me.lblProjectComponent = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblProjectName = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.lbCustomModels = New System.Windows.Forms.ListBox()
        Me.cmdPath = New System.Windows.Forms.Button()
        Me.frmAPIInterface = New System.Windows.Forms.Label()
        Me.dlgCustomModelOpen = New System.Windows.Forms.OpenFileDialog()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.pgbProgress = New System.Windows.Forms.ProgressBar()
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtModelPath
        '
        Me.txtModelPath.AcceptsReturn = True
        Me.txtModelPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtModelPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtModelPath.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtModelPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtModelPath.Location = New System.Drawing.Point(10, 60)
        Me.txtModelPath.MaxLength = 0
        Me.txtModelPath.Name = "txtModelPath"
        Me.txtModelPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtModelPath.Size = New System.Drawing.Size(482, 20)
        Me.txtModelPath.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.txtModelPath, "Custom model template path")
        '
        'cmdRun
        '
        Me.cmdRun.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRun.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRun.Enabled = False
        Me.cmdRun.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRun.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRun.Location = New System.Drawing.Point(20, 300)
        Me.cmdRun.Name = "cmdRun"
        Me.cmdRun.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRun.Size = New System.Drawing.Size(472, 42)
        Me.cmdRun.TabIndex = 4
        Me.cmdRun.Text = "&Run"
        Me.ToolTip1.SetToolTip(Me.cmdRun, "Opens the linked custom model sheet")
        Me.cmdRun.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Enabled = False
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(20, 350)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(152, 32)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&OK"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Save changes to Aspen Icarus and close window")
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(180, 350)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(152, 32)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancels changes since last apply")
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdApply
        '
        Me.cmdApply.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApply.Enabled = False
        Me.cmdApply.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApply.Location = New System.Drawing.Point(340, 350)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApply.Size = New System.Drawing.Size(152, 32)
        Me.cmdApply.TabIndex = 1
        Me.cmdApply.Text = "&Apply"
        Me.ToolTip1.SetToolTip(Me.cmdApply, "Save changes to Aspen Icarus")
        Me.cmdApply.UseVisualStyleBackColor = False
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.lblScenarioName)
        Me.Frame2.Controls.Add(Me.lblProjectComponent)
        Me.Frame2.Controls.Add(Me.Label4)
        Me.Frame2.Controls.Add(Me.lblProjectName)
        Me.Frame2.Controls.Add(Me.Label2)
        Me.Frame2.Controls.Add(Me.Label1)
        Me.Frame2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(10, 10)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(502, 132)
        Me.Frame2.TabIndex = 5
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Custom Component Information"
        '
        'lblScenarioName
        '
        Me.lblScenarioName.BackColor = System.Drawing.SystemColors.Control
        Me.lblScenarioName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblScenarioName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScenarioName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblScenarioName.Location = New System.Drawing.Point(160, 60)
        Me.lblScenarioName.Name = "lblScenarioName"
        Me.lblScenarioName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblScenarioName.Size = New System.Drawing.Size(321, 22)
        Me.lblScenarioName.TabIndex = 15
        '
        'lblProjectComponent
        '
        Me.lblProjectComponent.BackColor = System.Drawing.SystemColors.Control
        Me.lblProjectComponent.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProjectComponent.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProjectComponent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProjectComponent.Location = New System.Drawing.Point(160, 90)
        Me.lblProjectComponent.Name = "lblProjectComponent"
        Me.lblProjectComponent.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProjectComponent.Size = New System.Drawing.Size(321, 37)
        Me.lblProjectComponent.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(23, 90)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(117, 14)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Project Component:"
        '
        'lblProjectName
        '
        Me.lblProjectName.BackColor = System.Drawing.SystemColors.Control
        Me.lblProjectName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProjectName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProjectName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProjectName.Location = New System.Drawing.Point(160, 30)
        Me.lblProjectName.Name = "lblProjectName"
        Me.lblProjectName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProjectName.Size = New System.Drawing.Size(321, 22)
        Me.lblProjectName.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(80, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(58, 14)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Scenario:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(89, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(49, 14)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Project:"
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.lbCustomModels)
        Me.Frame1.Controls.Add(Me.txtModelPath)
        Me.Frame1.Controls.Add(Me.cmdPath)
        Me.Frame1.Controls.Add(Me.cmdRun)
        Me.Frame1.Controls.Add(Me.cmdOK)
        Me.Frame1.Controls.Add(Me.cmdCancel)
        Me.Frame1.Controls.Add(Me.cmdApply)
        Me.Frame1.Controls.Add(Me.frmAPIInterface)
        Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(10, 160)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(502, 392)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Custom Model Actions"
        '
        'lbCustomModels
        '
        Me.lbCustomModels.BackColor = System.Drawing.SystemColors.Window
        Me.lbCustomModels.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbCustomModels.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbCustomModels.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lbCustomModels.ItemHeight = 14
        Me.lbCustomModels.Location = New System.Drawing.Point(10, 100)
        Me.lbCustomModels.Name = "lbCustomModels"
        Me.lbCustomModels.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbCustomModels.Size = New System.Drawing.Size(482, 158)
        Me.lbCustomModels.TabIndex = 16
        '
        'cmdPath
        '
        Me.cmdPath.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPath.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPath.Location = New System.Drawing.Point(400, 30)
        Me.cmdPath.Name = "cmdPath"
        Me.cmdPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPath.Size = New System.Drawing.Size(92, 24)
        Me.cmdPath.TabIndex = 11
        Me.cmdPath.Text = "&Browse"
        Me.cmdPath.UseVisualStyleBackColor = False
        '
        'frmAPIInterface
        '
        Me.frmAPIInterface.AutoSize = True
        Me.frmAPIInterface.BackColor = System.Drawing.SystemColors.Control
        Me.frmAPIInterface.Cursor = System.Windows.Forms.Cursors.Default
        Me.frmAPIInterface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frmAPIInterface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmAPIInterface.Location = New System.Drawing.Point(10, 40)
        Me.frmAPIInterface.Name = "frmAPIInterface"
        Me.frmAPIInterface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmAPIInterface.Size = New System.Drawing.Size(103, 14)
        Me.frmAPIInterface.TabIndex = 13
        Me.frmAPIInterface.Text = "User Custom Model:"
        '
        'dlgCustomModelOpen
        '
        Me.dlgCustomModelOpen.Filter = "Microsoft Excel Spreadsheet  (*.xls;*.xlsx)|*.xls;*.xlsx|All Files (*.*)|*.*"
        Me.dlgCustomModelOpen.Title = "Select Custom Model File"
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStatus.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStatus.Location = New System.Drawing.Point(10, 580)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStatus.Size = New System.Drawing.Size(510, 22)
        Me.lblStatus.TabIndex = 14
        '
        'pgbProgress
        '
        Me.pgbProgress.BackColor = System.Drawing.Color.White
        Me.pgbProgress.ForeColor = System.Drawing.Color.Lime
        Me.pgbProgress.Location = New System.Drawing.Point(10, 558)
        Me.pgbProgress.Margin = New System.Windows.Forms.Padding(1, 6, 1, 6)
        Me.pgbProgress.Name = "pgbProgress"
        Me.pgbProgress.Size = New System.Drawing.Size(501, 16)
        Me.pgbProgress.Step = 2
        Me.pgbProgress.TabIndex = 15
        '
        'frmInterface
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(520, 602)
        Me.Controls.Add(Me.pgbProgress)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.lblStatus)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 28)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInterface"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "User Custom Model"
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
