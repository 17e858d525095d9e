<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.NI_Icon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.B_ScanNow = New System.Windows.Forms.Button()
        Me.SS_Status = New System.Windows.Forms.StatusStrip()
        Me.TSPB_Progress = New System.Windows.Forms.ToolStripProgressBar()
        Me.TSSL_Label = New System.Windows.Forms.ToolStripStatusLabel()
        Me.B_TestServer = New System.Windows.Forms.Button()
        Me.LV_WorkList = New System.Windows.Forms.ListView()
        Me.B_Cancel = New System.Windows.Forms.Button()
        Me.CB_AutoScan = New System.Windows.Forms.CheckBox()
        Me.T_AutoScan = New System.Windows.Forms.Timer(Me.components)
        Me.B_New = New System.Windows.Forms.Button()
        Me.GB_New = New System.Windows.Forms.GroupBox()
        Me.TB_Port = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.B_Save = New System.Windows.Forms.Button()
        Me.TB_Group = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TB_IP = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TB_Name = New System.Windows.Forms.TextBox()
        Me.B_Delete = New System.Windows.Forms.Button()
        Me.T_ResetProgress = New System.Windows.Forms.Timer(Me.components)
        Me.B_Import = New System.Windows.Forms.Button()
        Me.OFP_Import = New System.Windows.Forms.OpenFileDialog()
        Me.B_SaveConfig = New System.Windows.Forms.Button()
        Me.SS_Status.SuspendLayout()
        Me.GB_New.SuspendLayout()
        Me.SuspendLayout()
        '
        'NI_Icon
        '
        Me.NI_Icon.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Warning
        Me.NI_Icon.BalloonTipTitle = "ServerUp - Faults"
        Me.NI_Icon.Icon = CType(resources.GetObject("NI_Icon.Icon"), System.Drawing.Icon)
        Me.NI_Icon.Visible = True
        '
        'B_ScanNow
        '
        Me.B_ScanNow.Location = New System.Drawing.Point(12, 12)
        Me.B_ScanNow.Name = "B_ScanNow"
        Me.B_ScanNow.Size = New System.Drawing.Size(75, 23)
        Me.B_ScanNow.TabIndex = 1
        Me.B_ScanNow.Text = "Scan Now"
        Me.B_ScanNow.UseVisualStyleBackColor = True
        '
        'SS_Status
        '
        Me.SS_Status.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSPB_Progress, Me.TSSL_Label})
        Me.SS_Status.Location = New System.Drawing.Point(0, 246)
        Me.SS_Status.Name = "SS_Status"
        Me.SS_Status.Size = New System.Drawing.Size(682, 22)
        Me.SS_Status.TabIndex = 102
        Me.SS_Status.Text = "StatusStrip1"
        '
        'TSPB_Progress
        '
        Me.TSPB_Progress.Name = "TSPB_Progress"
        Me.TSPB_Progress.Overflow = System.Windows.Forms.ToolStripItemOverflow.Always
        Me.TSPB_Progress.Size = New System.Drawing.Size(400, 16)
        '
        'TSSL_Label
        '
        Me.TSSL_Label.Name = "TSSL_Label"
        Me.TSSL_Label.Size = New System.Drawing.Size(39, 17)
        Me.TSSL_Label.Text = "Ready"
        '
        'B_TestServer
        '
        Me.B_TestServer.Location = New System.Drawing.Point(12, 41)
        Me.B_TestServer.Name = "B_TestServer"
        Me.B_TestServer.Size = New System.Drawing.Size(75, 23)
        Me.B_TestServer.TabIndex = 2
        Me.B_TestServer.Text = "Test Port"
        Me.B_TestServer.UseVisualStyleBackColor = True
        '
        'LV_WorkList
        '
        Me.LV_WorkList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LV_WorkList.CheckBoxes = True
        Me.LV_WorkList.Location = New System.Drawing.Point(93, 12)
        Me.LV_WorkList.MultiSelect = False
        Me.LV_WorkList.Name = "LV_WorkList"
        Me.LV_WorkList.Size = New System.Drawing.Size(577, 185)
        Me.LV_WorkList.TabIndex = 6
        Me.LV_WorkList.UseCompatibleStateImageBehavior = False
        Me.LV_WorkList.View = System.Windows.Forms.View.Details
        '
        'B_Cancel
        '
        Me.B_Cancel.Enabled = False
        Me.B_Cancel.Location = New System.Drawing.Point(12, 93)
        Me.B_Cancel.Name = "B_Cancel"
        Me.B_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.B_Cancel.TabIndex = 4
        Me.B_Cancel.Text = "Cancel"
        Me.B_Cancel.UseVisualStyleBackColor = True
        '
        'CB_AutoScan
        '
        Me.CB_AutoScan.AutoSize = True
        Me.CB_AutoScan.Location = New System.Drawing.Point(12, 70)
        Me.CB_AutoScan.Name = "CB_AutoScan"
        Me.CB_AutoScan.Size = New System.Drawing.Size(76, 17)
        Me.CB_AutoScan.TabIndex = 3
        Me.CB_AutoScan.Text = "Auto Scan"
        Me.CB_AutoScan.UseVisualStyleBackColor = True
        '
        'T_AutoScan
        '
        Me.T_AutoScan.Interval = 600000
        '
        'B_New
        '
        Me.B_New.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_New.Location = New System.Drawing.Point(12, 214)
        Me.B_New.Name = "B_New"
        Me.B_New.Size = New System.Drawing.Size(75, 23)
        Me.B_New.TabIndex = 9
        Me.B_New.Text = "New"
        Me.B_New.UseVisualStyleBackColor = True
        '
        'GB_New
        '
        Me.GB_New.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GB_New.Controls.Add(Me.TB_Port)
        Me.GB_New.Controls.Add(Me.Label4)
        Me.GB_New.Controls.Add(Me.B_Save)
        Me.GB_New.Controls.Add(Me.TB_Group)
        Me.GB_New.Controls.Add(Me.Label3)
        Me.GB_New.Controls.Add(Me.TB_IP)
        Me.GB_New.Controls.Add(Me.Label2)
        Me.GB_New.Controls.Add(Me.Label1)
        Me.GB_New.Controls.Add(Me.TB_Name)
        Me.GB_New.Location = New System.Drawing.Point(93, 203)
        Me.GB_New.Name = "GB_New"
        Me.GB_New.Size = New System.Drawing.Size(577, 40)
        Me.GB_New.TabIndex = 10
        Me.GB_New.TabStop = False
        '
        'TB_Port
        '
        Me.TB_Port.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.TB_Port.Location = New System.Drawing.Point(309, 13)
        Me.TB_Port.Name = "TB_Port"
        Me.TB_Port.Size = New System.Drawing.Size(35, 20)
        Me.TB_Port.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(277, 17)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(26, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Port"
        '
        'B_Save
        '
        Me.B_Save.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.B_Save.Location = New System.Drawing.Point(522, 11)
        Me.B_Save.Name = "B_Save"
        Me.B_Save.Size = New System.Drawing.Size(49, 23)
        Me.B_Save.TabIndex = 4
        Me.B_Save.Text = "Save"
        Me.B_Save.UseVisualStyleBackColor = True
        '
        'TB_Group
        '
        Me.TB_Group.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.TB_Group.Location = New System.Drawing.Point(392, 13)
        Me.TB_Group.Name = "TB_Group"
        Me.TB_Group.Size = New System.Drawing.Size(124, 20)
        Me.TB_Group.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(350, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Group"
        '
        'TB_IP
        '
        Me.TB_IP.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.TB_IP.Location = New System.Drawing.Point(186, 13)
        Me.TB_IP.Name = "TB_IP"
        Me.TB_IP.Size = New System.Drawing.Size(85, 20)
        Me.TB_IP.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(163, 17)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(17, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "IP"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Name"
        '
        'TB_Name
        '
        Me.TB_Name.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TB_Name.Location = New System.Drawing.Point(47, 13)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.Size = New System.Drawing.Size(110, 20)
        Me.TB_Name.TabIndex = 0
        '
        'B_Delete
        '
        Me.B_Delete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_Delete.Location = New System.Drawing.Point(12, 185)
        Me.B_Delete.Name = "B_Delete"
        Me.B_Delete.Size = New System.Drawing.Size(75, 23)
        Me.B_Delete.TabIndex = 8
        Me.B_Delete.Text = "Delete"
        Me.B_Delete.UseVisualStyleBackColor = True
        '
        'T_ResetProgress
        '
        Me.T_ResetProgress.Interval = 5000
        '
        'B_Import
        '
        Me.B_Import.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_Import.Location = New System.Drawing.Point(12, 156)
        Me.B_Import.Name = "B_Import"
        Me.B_Import.Size = New System.Drawing.Size(75, 23)
        Me.B_Import.TabIndex = 7
        Me.B_Import.Text = "Import"
        Me.B_Import.UseVisualStyleBackColor = True
        '
        'OFP_Import
        '
        Me.OFP_Import.Filter = "Remote Desktop files|*.rdm"
        '
        'B_SaveConfig
        '
        Me.B_SaveConfig.Location = New System.Drawing.Point(12, 122)
        Me.B_SaveConfig.Name = "B_SaveConfig"
        Me.B_SaveConfig.Size = New System.Drawing.Size(75, 23)
        Me.B_SaveConfig.TabIndex = 5
        Me.B_SaveConfig.Text = "Save Config"
        Me.B_SaveConfig.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(682, 268)
        Me.Controls.Add(Me.B_SaveConfig)
        Me.Controls.Add(Me.B_Import)
        Me.Controls.Add(Me.B_Delete)
        Me.Controls.Add(Me.GB_New)
        Me.Controls.Add(Me.B_New)
        Me.Controls.Add(Me.CB_AutoScan)
        Me.Controls.Add(Me.B_Cancel)
        Me.Controls.Add(Me.LV_WorkList)
        Me.Controls.Add(Me.B_TestServer)
        Me.Controls.Add(Me.SS_Status)
        Me.Controls.Add(Me.B_ScanNow)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(698, 306)
        Me.Name = "MainForm"
        Me.Text = "Server Up"
        Me.SS_Status.ResumeLayout(False)
        Me.SS_Status.PerformLayout()
        Me.GB_New.ResumeLayout(False)
        Me.GB_New.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NI_Icon As System.Windows.Forms.NotifyIcon
    Friend WithEvents B_ScanNow As System.Windows.Forms.Button
    Friend WithEvents SS_Status As System.Windows.Forms.StatusStrip
    Friend WithEvents B_TestServer As System.Windows.Forms.Button
    Friend WithEvents LV_WorkList As System.Windows.Forms.ListView
    Friend WithEvents B_Cancel As System.Windows.Forms.Button
    Friend WithEvents CB_AutoScan As System.Windows.Forms.CheckBox
    Friend WithEvents T_AutoScan As System.Windows.Forms.Timer
    Friend WithEvents TSSL_Label As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TSPB_Progress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents B_New As System.Windows.Forms.Button
    Friend WithEvents GB_New As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TB_Name As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents B_Save As System.Windows.Forms.Button
    Friend WithEvents TB_Group As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TB_IP As System.Windows.Forms.TextBox
    Friend WithEvents TB_Port As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents B_Delete As System.Windows.Forms.Button
    Friend WithEvents T_ResetProgress As System.Windows.Forms.Timer
    Friend WithEvents B_Import As System.Windows.Forms.Button
    Friend WithEvents OFP_Import As System.Windows.Forms.OpenFileDialog
    Friend WithEvents B_SaveConfig As System.Windows.Forms.Button
End Class
