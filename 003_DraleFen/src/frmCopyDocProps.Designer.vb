<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCopyDocProps
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents tSource As System.Windows.Forms.TextBox
    Friend WithEvents tTargetFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnSource As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnTargetFolder As System.Windows.Forms.Button
    Friend WithEvents pBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblDocs As System.Windows.Forms.Label
    Friend WithEvents lblDoc As System.Windows.Forms.Label
    Friend WithEvents pBar1 As System.Windows.Forms.ProgressBar

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCopyDocProps))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cString = New System.Windows.Forms.CheckBox()
        Me.cToggle = New System.Windows.Forms.CheckBox()
        Me.cInteger = New System.Windows.Forms.CheckBox()
        Me.cDouble = New System.Windows.Forms.CheckBox()
        Me.cFont = New System.Windows.Forms.CheckBox()
        Me.cProperties = New System.Windows.Forms.CheckBox()
        Me.grpStatus = New System.Windows.Forms.GroupBox()
        Me.lblDoc = New System.Windows.Forms.Label()
        Me.pBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblDocs = New System.Windows.Forms.Label()
        Me.pBar2 = New System.Windows.Forms.ProgressBar()
        Me.tSource = New System.Windows.Forms.TextBox()
        Me.tTargetFolder = New System.Windows.Forms.TextBox()
        Me.btnSource = New System.Windows.Forms.Button()
        Me.btnTargetFolder = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.tTargetFile = New System.Windows.Forms.TextBox()
        Me.btnTargetFile = New System.Windows.Forms.Button()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.grpStatus.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(63, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Source Document:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cString
        '
        Me.cString.AutoSize = True
        Me.cString.Checked = True
        Me.cString.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cString.Location = New System.Drawing.Point(19, 30)
        Me.cString.Name = "cString"
        Me.cString.Size = New System.Drawing.Size(119, 17)
        Me.cString.TabIndex = 4
        Me.cString.Text = "Copy String Options"
        '
        'cToggle
        '
        Me.cToggle.AutoSize = True
        Me.cToggle.Checked = True
        Me.cToggle.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cToggle.Location = New System.Drawing.Point(19, 62)
        Me.cToggle.Name = "cToggle"
        Me.cToggle.Size = New System.Drawing.Size(125, 17)
        Me.cToggle.TabIndex = 5
        Me.cToggle.Text = "Copy Toggle Options"
        '
        'cInteger
        '
        Me.cInteger.AutoSize = True
        Me.cInteger.Checked = True
        Me.cInteger.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cInteger.Location = New System.Drawing.Point(19, 96)
        Me.cInteger.Name = "cInteger"
        Me.cInteger.Size = New System.Drawing.Size(125, 17)
        Me.cInteger.TabIndex = 6
        Me.cInteger.Text = "Copy Integer Options"
        '
        'cDouble
        '
        Me.cDouble.AutoSize = True
        Me.cDouble.Checked = True
        Me.cDouble.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cDouble.Location = New System.Drawing.Point(19, 129)
        Me.cDouble.Name = "cDouble"
        Me.cDouble.Size = New System.Drawing.Size(130, 17)
        Me.cDouble.TabIndex = 7
        Me.cDouble.Text = "Copy Decimal Options"
        '
        'cFont
        '
        Me.cFont.AutoSize = True
        Me.cFont.Checked = True
        Me.cFont.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cFont.Location = New System.Drawing.Point(239, 30)
        Me.cFont.Name = "cFont"
        Me.cFont.Size = New System.Drawing.Size(115, 17)
        Me.cFont.TabIndex = 8
        Me.cFont.Text = "Copy Font Settings"
        '
        'cProperties
        '
        Me.cProperties.AutoSize = True
        Me.cProperties.Checked = True
        Me.cProperties.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cProperties.Location = New System.Drawing.Point(239, 65)
        Me.cProperties.Name = "cProperties"
        Me.cProperties.Size = New System.Drawing.Size(138, 17)
        Me.cProperties.TabIndex = 11
        Me.cProperties.Text = "Copy Custom Properties"
        '
        'grpStatus
        '
        Me.grpStatus.Controls.Add(Me.lblDoc)
        Me.grpStatus.Controls.Add(Me.pBar1)
        Me.grpStatus.Controls.Add(Me.lblDocs)
        Me.grpStatus.Controls.Add(Me.pBar2)
        Me.grpStatus.Location = New System.Drawing.Point(25, 303)
        Me.grpStatus.Name = "grpStatus"
        Me.grpStatus.Size = New System.Drawing.Size(455, 122)
        Me.grpStatus.TabIndex = 12
        Me.grpStatus.TabStop = False
        Me.grpStatus.Text = "Status"
        '
        'lblDoc
        '
        Me.lblDoc.Location = New System.Drawing.Point(16, 72)
        Me.lblDoc.Name = "lblDoc"
        Me.lblDoc.Size = New System.Drawing.Size(400, 23)
        Me.lblDoc.TabIndex = 3
        '
        'pBar1
        '
        Me.pBar1.Location = New System.Drawing.Point(3, 96)
        Me.pBar1.Name = "pBar1"
        Me.pBar1.Size = New System.Drawing.Size(449, 16)
        Me.pBar1.Step = 1
        Me.pBar1.TabIndex = 2
        '
        'lblDocs
        '
        Me.lblDocs.Location = New System.Drawing.Point(16, 16)
        Me.lblDocs.Name = "lblDocs"
        Me.lblDocs.Size = New System.Drawing.Size(400, 23)
        Me.lblDocs.TabIndex = 1
        '
        'pBar2
        '
        Me.pBar2.Location = New System.Drawing.Point(3, 40)
        Me.pBar2.Name = "pBar2"
        Me.pBar2.Size = New System.Drawing.Size(449, 16)
        Me.pBar2.Step = 1
        Me.pBar2.TabIndex = 0
        '
        'tSource
        '
        Me.tSource.Location = New System.Drawing.Point(165, 19)
        Me.tSource.Name = "tSource"
        Me.tSource.ReadOnly = True
        Me.tSource.Size = New System.Drawing.Size(312, 20)
        Me.tSource.TabIndex = 13
        '
        'tTargetFolder
        '
        Me.tTargetFolder.Location = New System.Drawing.Point(140, 28)
        Me.tTargetFolder.Name = "tTargetFolder"
        Me.tTargetFolder.ReadOnly = True
        Me.tTargetFolder.Size = New System.Drawing.Size(312, 20)
        Me.tTargetFolder.TabIndex = 14
        '
        'btnSource
        '
        Me.btnSource.Location = New System.Drawing.Point(483, 17)
        Me.btnSource.Name = "btnSource"
        Me.btnSource.Size = New System.Drawing.Size(56, 23)
        Me.btnSource.TabIndex = 15
        Me.btnSource.Text = "Browse"
        '
        'btnTargetFolder
        '
        Me.btnTargetFolder.Location = New System.Drawing.Point(458, 26)
        Me.btnTargetFolder.Name = "btnTargetFolder"
        Me.btnTargetFolder.Size = New System.Drawing.Size(56, 23)
        Me.btnTargetFolder.TabIndex = 16
        Me.btnTargetFolder.Text = "Browse"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cString)
        Me.GroupBox1.Controls.Add(Me.cToggle)
        Me.GroupBox1.Controls.Add(Me.cInteger)
        Me.GroupBox1.Controls.Add(Me.cDouble)
        Me.GroupBox1.Controls.Add(Me.cFont)
        Me.GroupBox1.Controls.Add(Me.cProperties)
        Me.GroupBox1.Location = New System.Drawing.Point(25, 140)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(455, 157)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Things to copy"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RadioButton2)
        Me.GroupBox2.Controls.Add(Me.tTargetFile)
        Me.GroupBox2.Controls.Add(Me.btnTargetFile)
        Me.GroupBox2.Controls.Add(Me.RadioButton1)
        Me.GroupBox2.Controls.Add(Me.tTargetFolder)
        Me.GroupBox2.Controls.Add(Me.btnTargetFolder)
        Me.GroupBox2.Location = New System.Drawing.Point(25, 45)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(548, 89)
        Me.GroupBox2.TabIndex = 18
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Where to copy"
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(19, 59)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(76, 17)
        Me.RadioButton2.TabIndex = 20
        Me.RadioButton2.Text = "Single File:"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'tTargetFile
        '
        Me.tTargetFile.Enabled = False
        Me.tTargetFile.Location = New System.Drawing.Point(140, 58)
        Me.tTargetFile.Name = "tTargetFile"
        Me.tTargetFile.ReadOnly = True
        Me.tTargetFile.Size = New System.Drawing.Size(312, 20)
        Me.tTargetFile.TabIndex = 18
        '
        'btnTargetFile
        '
        Me.btnTargetFile.Enabled = False
        Me.btnTargetFile.Location = New System.Drawing.Point(458, 56)
        Me.btnTargetFile.Name = "btnTargetFile"
        Me.btnTargetFile.Size = New System.Drawing.Size(56, 23)
        Me.btnTargetFile.TabIndex = 19
        Me.btnTargetFile.Text = "Browse"
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Location = New System.Drawing.Point(19, 29)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(115, 17)
        Me.RadioButton1.TabIndex = 17
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "All Files in a Folder:"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.Location = New System.Drawing.Point(174, 439)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(71, 44)
        Me.Button1.TabIndex = 19
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(340, 439)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(71, 44)
        Me.Button2.TabIndex = 20
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'frmCopyDocProps
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(582, 489)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnSource)
        Me.Controls.Add(Me.tSource)
        Me.Controls.Add(Me.grpStatus)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCopyDocProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Copy Document Properties"
        Me.TopMost = True
        Me.grpStatus.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cString As System.Windows.Forms.CheckBox
    Friend WithEvents cToggle As System.Windows.Forms.CheckBox
    Friend WithEvents cInteger As System.Windows.Forms.CheckBox
    Friend WithEvents cDouble As System.Windows.Forms.CheckBox
    Friend WithEvents cFont As System.Windows.Forms.CheckBox
    Friend WithEvents cProperties As System.Windows.Forms.CheckBox
    Friend WithEvents grpStatus As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents tTargetFile As System.Windows.Forms.TextBox
    Friend WithEvents btnTargetFile As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button

End Class
