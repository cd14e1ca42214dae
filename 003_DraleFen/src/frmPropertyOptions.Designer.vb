<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPropertyOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPropertyOptions))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tFile = New System.Windows.Forms.TextBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.tOptionsFile = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.chkEnableAddin = New System.Windows.Forms.CheckBox()
        Me.chkManageConfigs = New System.Windows.Forms.CheckBox()
        Me.chkIgnoreConfigs = New System.Windows.Forms.CheckBox()
        Me.chkRemoveAllConfigProps = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tRemoveProps = New System.Windows.Forms.TextBox()
        Me.chkAvoidVirtual = New System.Windows.Forms.CheckBox()
        Me.chkAvoidCopyProperties = New System.Windows.Forms.CheckBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.tFoldermustInclude = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.chkPromptFilename = New System.Windows.Forms.CheckBox()
        Me.chkAppendDesc = New System.Windows.Forms.CheckBox()
        Me.grpNumbers = New System.Windows.Forms.GroupBox()
        Me.chkDontRunImmediately = New System.Windows.Forms.CheckBox()
        Me.tDrawPrefix = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tAssyPrefix = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.tPartPrefix = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tDrawingNumbers = New System.Windows.Forms.TextBox()
        Me.btnDrawingNumbers = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tAssyNumbers = New System.Windows.Forms.TextBox()
        Me.btnAssyNumbers = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tNumbersTxt = New System.Windows.Forms.TextBox()
        Me.btnNumbersTxt = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.tNumberExe = New System.Windows.Forms.TextBox()
        Me.btnNumber = New System.Windows.Forms.Button()
        Me.chkNumbering = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.tEPDMProperties = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.tEPDMVariables = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.tSQL = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.chkAllowCancel = New System.Windows.Forms.CheckBox()
        Me.chkDrawingConfigs = New System.Windows.Forms.CheckBox()
        Me.chkHideDrawings = New System.Windows.Forms.CheckBox()
        Me.chkHideForm = New System.Windows.Forms.CheckBox()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.tWrapString = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.chkHideParts = New System.Windows.Forms.CheckBox()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.grpNumbers.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(23, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Property Definitions File:"
        '
        'tFile
        '
        Me.tFile.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tFile.Location = New System.Drawing.Point(149, 23)
        Me.tFile.Name = "tFile"
        Me.tFile.ReadOnly = True
        Me.tFile.Size = New System.Drawing.Size(370, 20)
        Me.tFile.TabIndex = 1
        '
        'Button7
        '
        Me.Button7.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button7.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button7.Location = New System.Drawing.Point(341, 614)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(81, 36)
        Me.Button7.TabIndex = 18
        Me.Button7.Text = "Cancel"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button6.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button6.Location = New System.Drawing.Point(190, 614)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(81, 36)
        Me.Button6.TabIndex = 17
        Me.Button6.Text = "OK"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(532, 23)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(68, 21)
        Me.btnBrowse.TabIndex = 19
        Me.btnBrowse.Text = "Browse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(532, 58)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(68, 21)
        Me.btnOpen.TabIndex = 22
        Me.btnOpen.Text = "Open"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'tOptionsFile
        '
        Me.tOptionsFile.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tOptionsFile.Location = New System.Drawing.Point(149, 70)
        Me.tOptionsFile.Name = "tOptionsFile"
        Me.tOptionsFile.ReadOnly = True
        Me.tOptionsFile.Size = New System.Drawing.Size(370, 20)
        Me.tOptionsFile.TabIndex = 21
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(23, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Property Options File:"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(532, 85)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(68, 21)
        Me.btnSave.TabIndex = 23
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'chkEnableAddin
        '
        Me.chkEnableAddin.AutoSize = True
        Me.chkEnableAddin.Location = New System.Drawing.Point(26, 122)
        Me.chkEnableAddin.Name = "chkEnableAddin"
        Me.chkEnableAddin.Size = New System.Drawing.Size(199, 17)
        Me.chkEnableAddin.TabIndex = 24
        Me.chkEnableAddin.Text = "Enable The Custom Properties Addin"
        Me.chkEnableAddin.UseVisualStyleBackColor = True
        '
        'chkManageConfigs
        '
        Me.chkManageConfigs.AutoSize = True
        Me.chkManageConfigs.Location = New System.Drawing.Point(21, 20)
        Me.chkManageConfigs.Name = "chkManageConfigs"
        Me.chkManageConfigs.Size = New System.Drawing.Size(212, 17)
        Me.chkManageConfigs.TabIndex = 25
        Me.chkManageConfigs.Text = "Popup When Configurations Are Added"
        Me.chkManageConfigs.UseVisualStyleBackColor = True
        '
        'chkIgnoreConfigs
        '
        Me.chkIgnoreConfigs.AutoSize = True
        Me.chkIgnoreConfigs.Location = New System.Drawing.Point(267, 20)
        Me.chkIgnoreConfigs.Name = "chkIgnoreConfigs"
        Me.chkIgnoreConfigs.Size = New System.Drawing.Size(207, 17)
        Me.chkIgnoreConfigs.TabIndex = 26
        Me.chkIgnoreConfigs.Text = "Ignore Configurations For This Session"
        Me.chkIgnoreConfigs.UseVisualStyleBackColor = True
        '
        'chkRemoveAllConfigProps
        '
        Me.chkRemoveAllConfigProps.AutoSize = True
        Me.chkRemoveAllConfigProps.Location = New System.Drawing.Point(21, 87)
        Me.chkRemoveAllConfigProps.Name = "chkRemoveAllConfigProps"
        Me.chkRemoveAllConfigProps.Size = New System.Drawing.Size(233, 17)
        Me.chkRemoveAllConfigProps.TabIndex = 27
        Me.chkRemoveAllConfigProps.Text = "Remove All Configuration Custom Properties"
        Me.chkRemoveAllConfigProps.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(18, 141)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(174, 13)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Remove These Specific Properties:"
        '
        'tRemoveProps
        '
        Me.tRemoveProps.Location = New System.Drawing.Point(198, 117)
        Me.tRemoveProps.Multiline = True
        Me.tRemoveProps.Name = "tRemoveProps"
        Me.tRemoveProps.Size = New System.Drawing.Size(183, 73)
        Me.tRemoveProps.TabIndex = 29
        '
        'chkAvoidVirtual
        '
        Me.chkAvoidVirtual.AutoSize = True
        Me.chkAvoidVirtual.Location = New System.Drawing.Point(21, 52)
        Me.chkAvoidVirtual.Name = "chkAvoidVirtual"
        Me.chkAvoidVirtual.Size = New System.Drawing.Size(303, 17)
        Me.chkAvoidVirtual.TabIndex = 30
        Me.chkAvoidVirtual.Text = "Don't Popup When a Virtual Part is Added To An Assembly"
        Me.chkAvoidVirtual.UseVisualStyleBackColor = True
        '
        'chkAvoidCopyProperties
        '
        Me.chkAvoidCopyProperties.AutoSize = True
        Me.chkAvoidCopyProperties.Location = New System.Drawing.Point(21, 199)
        Me.chkAvoidCopyProperties.Name = "chkAvoidCopyProperties"
        Me.chkAvoidCopyProperties.Size = New System.Drawing.Size(277, 17)
        Me.chkAvoidCopyProperties.TabIndex = 31
        Me.chkAvoidCopyProperties.Text = "Don't Copy Properties From Models to Their Drawings"
        Me.chkAvoidCopyProperties.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(12, 145)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(575, 463)
        Me.TabControl1.TabIndex = 32
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.chkManageConfigs)
        Me.TabPage1.Controls.Add(Me.chkAvoidCopyProperties)
        Me.TabPage1.Controls.Add(Me.chkIgnoreConfigs)
        Me.TabPage1.Controls.Add(Me.chkAvoidVirtual)
        Me.TabPage1.Controls.Add(Me.chkRemoveAllConfigProps)
        Me.TabPage1.Controls.Add(Me.tRemoveProps)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(567, 437)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.tFoldermustInclude)
        Me.TabPage2.Controls.Add(Me.Label10)
        Me.TabPage2.Controls.Add(Me.chkPromptFilename)
        Me.TabPage2.Controls.Add(Me.chkAppendDesc)
        Me.TabPage2.Controls.Add(Me.grpNumbers)
        Me.TabPage2.Controls.Add(Me.chkNumbering)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(567, 437)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Filenames and Auto Numbering"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'tFoldermustInclude
        '
        Me.tFoldermustInclude.Location = New System.Drawing.Point(180, 403)
        Me.tFoldermustInclude.Name = "tFoldermustInclude"
        Me.tFoldermustInclude.Size = New System.Drawing.Size(135, 20)
        Me.tFoldermustInclude.TabIndex = 36
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 406)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(162, 13)
        Me.Label10.TabIndex = 35
        Me.Label10.Text = "Save Folder Name Must Include:"
        '
        'chkPromptFilename
        '
        Me.chkPromptFilename.AutoSize = True
        Me.chkPromptFilename.Location = New System.Drawing.Point(10, 376)
        Me.chkPromptFilename.Name = "chkPromptFilename"
        Me.chkPromptFilename.Size = New System.Drawing.Size(178, 17)
        Me.chkPromptFilename.TabIndex = 26
        Me.chkPromptFilename.Text = "Still Show Standard File Browser"
        Me.chkPromptFilename.UseVisualStyleBackColor = True
        '
        'chkAppendDesc
        '
        Me.chkAppendDesc.AutoSize = True
        Me.chkAppendDesc.Location = New System.Drawing.Point(10, 346)
        Me.chkAppendDesc.Name = "chkAppendDesc"
        Me.chkAppendDesc.Size = New System.Drawing.Size(180, 17)
        Me.chkAppendDesc.TabIndex = 25
        Me.chkAppendDesc.Text = "Append Description To Filename"
        Me.chkAppendDesc.UseVisualStyleBackColor = True
        '
        'grpNumbers
        '
        Me.grpNumbers.Controls.Add(Me.chkDontRunImmediately)
        Me.grpNumbers.Controls.Add(Me.tDrawPrefix)
        Me.grpNumbers.Controls.Add(Me.Label9)
        Me.grpNumbers.Controls.Add(Me.tAssyPrefix)
        Me.grpNumbers.Controls.Add(Me.Label8)
        Me.grpNumbers.Controls.Add(Me.tPartPrefix)
        Me.grpNumbers.Controls.Add(Me.Label7)
        Me.grpNumbers.Controls.Add(Me.tDrawingNumbers)
        Me.grpNumbers.Controls.Add(Me.btnDrawingNumbers)
        Me.grpNumbers.Controls.Add(Me.Label6)
        Me.grpNumbers.Controls.Add(Me.tAssyNumbers)
        Me.grpNumbers.Controls.Add(Me.btnAssyNumbers)
        Me.grpNumbers.Controls.Add(Me.Label5)
        Me.grpNumbers.Controls.Add(Me.tNumbersTxt)
        Me.grpNumbers.Controls.Add(Me.btnNumbersTxt)
        Me.grpNumbers.Controls.Add(Me.Label4)
        Me.grpNumbers.Controls.Add(Me.RadioButton1)
        Me.grpNumbers.Controls.Add(Me.RadioButton2)
        Me.grpNumbers.Controls.Add(Me.tNumberExe)
        Me.grpNumbers.Controls.Add(Me.btnNumber)
        Me.grpNumbers.Enabled = False
        Me.grpNumbers.Location = New System.Drawing.Point(6, 50)
        Me.grpNumbers.Name = "grpNumbers"
        Me.grpNumbers.Size = New System.Drawing.Size(555, 280)
        Me.grpNumbers.TabIndex = 24
        Me.grpNumbers.TabStop = False
        Me.grpNumbers.Text = "Auto Numbering System"
        '
        'chkDontRunImmediately
        '
        Me.chkDontRunImmediately.AutoSize = True
        Me.chkDontRunImmediately.Location = New System.Drawing.Point(222, 55)
        Me.chkDontRunImmediately.Name = "chkDontRunImmediately"
        Me.chkDontRunImmediately.Size = New System.Drawing.Size(126, 17)
        Me.chkDontRunImmediately.TabIndex = 39
        Me.chkDontRunImmediately.Text = "Don't run immediately"
        Me.chkDontRunImmediately.UseVisualStyleBackColor = True
        '
        'tDrawPrefix
        '
        Me.tDrawPrefix.Location = New System.Drawing.Point(449, 238)
        Me.tDrawPrefix.Name = "tDrawPrefix"
        Me.tDrawPrefix.Size = New System.Drawing.Size(100, 20)
        Me.tDrawPrefix.TabIndex = 38
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(384, 241)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(69, 35)
        Me.Label9.TabIndex = 37
        Me.Label9.Text = "Draw Prefix:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Optional)"
        '
        'tAssyPrefix
        '
        Me.tAssyPrefix.Location = New System.Drawing.Point(262, 238)
        Me.tAssyPrefix.Name = "tAssyPrefix"
        Me.tAssyPrefix.Size = New System.Drawing.Size(100, 20)
        Me.tAssyPrefix.TabIndex = 36
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(197, 241)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(69, 35)
        Me.Label8.TabIndex = 35
        Me.Label8.Text = "Assy Prefix:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Optional)"
        '
        'tPartPrefix
        '
        Me.tPartPrefix.Location = New System.Drawing.Point(78, 238)
        Me.tPartPrefix.Name = "tPartPrefix"
        Me.tPartPrefix.Size = New System.Drawing.Size(100, 20)
        Me.tPartPrefix.TabIndex = 34
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(13, 241)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(69, 35)
        Me.Label7.TabIndex = 33
        Me.Label7.Text = "Part Prefix:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Optional)"
        '
        'tDrawingNumbers
        '
        Me.tDrawingNumbers.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tDrawingNumbers.Location = New System.Drawing.Point(170, 189)
        Me.tDrawingNumbers.Name = "tDrawingNumbers"
        Me.tDrawingNumbers.Size = New System.Drawing.Size(319, 20)
        Me.tDrawingNumbers.TabIndex = 31
        '
        'btnDrawingNumbers
        '
        Me.btnDrawingNumbers.Location = New System.Drawing.Point(495, 188)
        Me.btnDrawingNumbers.Name = "btnDrawingNumbers"
        Me.btnDrawingNumbers.Size = New System.Drawing.Size(54, 21)
        Me.btnDrawingNumbers.TabIndex = 32
        Me.btnDrawingNumbers.Text = "Browse"
        Me.btnDrawingNumbers.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(7, 188)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(157, 53)
        Me.Label6.TabIndex = 30
        Me.Label6.Text = "Drawing Numbers text File:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Leave blank to use the sam" & _
            "e" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "file as Parts)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'tAssyNumbers
        '
        Me.tAssyNumbers.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tAssyNumbers.Location = New System.Drawing.Point(170, 141)
        Me.tAssyNumbers.Name = "tAssyNumbers"
        Me.tAssyNumbers.Size = New System.Drawing.Size(319, 20)
        Me.tAssyNumbers.TabIndex = 28
        '
        'btnAssyNumbers
        '
        Me.btnAssyNumbers.Location = New System.Drawing.Point(495, 140)
        Me.btnAssyNumbers.Name = "btnAssyNumbers"
        Me.btnAssyNumbers.Size = New System.Drawing.Size(54, 21)
        Me.btnAssyNumbers.TabIndex = 29
        Me.btnAssyNumbers.Text = "Browse"
        Me.btnAssyNumbers.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(7, 140)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(157, 53)
        Me.Label5.TabIndex = 27
        Me.Label5.Text = "Assembly Numbers text File:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Leave blank to use the sam" & _
            "e" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "file as Parts)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'tNumbersTxt
        '
        Me.tNumbersTxt.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tNumbersTxt.Location = New System.Drawing.Point(168, 103)
        Me.tNumbersTxt.Name = "tNumbersTxt"
        Me.tNumbersTxt.ReadOnly = True
        Me.tNumbersTxt.Size = New System.Drawing.Size(321, 20)
        Me.tNumbersTxt.TabIndex = 25
        '
        'btnNumbersTxt
        '
        Me.btnNumbersTxt.Location = New System.Drawing.Point(495, 102)
        Me.btnNumbersTxt.Name = "btnNumbersTxt"
        Me.btnNumbersTxt.Size = New System.Drawing.Size(54, 21)
        Me.btnNumbersTxt.TabIndex = 26
        Me.btnNumbersTxt.Text = "Browse"
        Me.btnNumbersTxt.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(37, 106)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 13)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "Numbers text File:"
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(16, 29)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(194, 17)
        Me.RadioButton1.TabIndex = 21
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "Use Custom Part Number Generator"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(16, 72)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(122, 17)
        Me.RadioButton2.TabIndex = 23
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "Use Numbers.txt File"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'tNumberExe
        '
        Me.tNumberExe.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tNumberExe.Location = New System.Drawing.Point(222, 29)
        Me.tNumberExe.Name = "tNumberExe"
        Me.tNumberExe.ReadOnly = True
        Me.tNumberExe.Size = New System.Drawing.Size(267, 20)
        Me.tNumberExe.TabIndex = 1
        '
        'btnNumber
        '
        Me.btnNumber.Location = New System.Drawing.Point(495, 29)
        Me.btnNumber.Name = "btnNumber"
        Me.btnNumber.Size = New System.Drawing.Size(54, 21)
        Me.btnNumber.TabIndex = 20
        Me.btnNumber.Text = "Browse"
        Me.btnNumber.UseVisualStyleBackColor = True
        '
        'chkNumbering
        '
        Me.chkNumbering.AutoSize = True
        Me.chkNumbering.Location = New System.Drawing.Point(16, 21)
        Me.chkNumbering.Name = "chkNumbering"
        Me.chkNumbering.Size = New System.Drawing.Size(124, 17)
        Me.chkNumbering.TabIndex = 22
        Me.chkNumbering.Text = "Use Auto Numbering"
        Me.chkNumbering.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.chkHideParts)
        Me.TabPage3.Controls.Add(Me.tEPDMProperties)
        Me.TabPage3.Controls.Add(Me.Label15)
        Me.TabPage3.Controls.Add(Me.tEPDMVariables)
        Me.TabPage3.Controls.Add(Me.Label14)
        Me.TabPage3.Controls.Add(Me.tSQL)
        Me.TabPage3.Controls.Add(Me.Label13)
        Me.TabPage3.Controls.Add(Me.chkAllowCancel)
        Me.TabPage3.Controls.Add(Me.chkDrawingConfigs)
        Me.TabPage3.Controls.Add(Me.chkHideDrawings)
        Me.TabPage3.Controls.Add(Me.chkHideForm)
        Me.TabPage3.Controls.Add(Me.NumericUpDown1)
        Me.TabPage3.Controls.Add(Me.Label12)
        Me.TabPage3.Controls.Add(Me.tWrapString)
        Me.TabPage3.Controls.Add(Me.Label11)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(567, 437)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Advanced"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'tEPDMProperties
        '
        Me.tEPDMProperties.Location = New System.Drawing.Point(381, 270)
        Me.tEPDMProperties.Multiline = True
        Me.tEPDMProperties.Name = "tEPDMProperties"
        Me.tEPDMProperties.Size = New System.Drawing.Size(158, 73)
        Me.tEPDMProperties.TabIndex = 33
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(277, 270)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(98, 73)
        Me.Label15.TabIndex = 32
        Me.Label15.Text = "Matching Custom Properties:"
        '
        'tEPDMVariables
        '
        Me.tEPDMVariables.Location = New System.Drawing.Point(119, 270)
        Me.tEPDMVariables.Multiline = True
        Me.tEPDMVariables.Name = "tEPDMVariables"
        Me.tEPDMVariables.Size = New System.Drawing.Size(152, 73)
        Me.tEPDMVariables.TabIndex = 31
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(15, 270)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(98, 73)
        Me.Label14.TabIndex = 30
        Me.Label14.Text = "EPDM Variables to Copy to Custom Properties:"
        '
        'tSQL
        '
        Me.tSQL.Location = New System.Drawing.Point(207, 232)
        Me.tSQL.Name = "tSQL"
        Me.tSQL.Size = New System.Drawing.Size(332, 20)
        Me.tSQL.TabIndex = 9
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(19, 235)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(177, 13)
        Me.Label13.TabIndex = 8
        Me.Label13.Text = "EPDM Database Connection String:"
        '
        'chkAllowCancel
        '
        Me.chkAllowCancel.AutoSize = True
        Me.chkAllowCancel.Location = New System.Drawing.Point(22, 198)
        Me.chkAllowCancel.Name = "chkAllowCancel"
        Me.chkAllowCancel.Size = New System.Drawing.Size(507, 17)
        Me.chkAllowCancel.TabIndex = 7
        Me.chkAllowCancel.Text = "When Cancel Pressed, Show SolidWorks Save Window (only when Hide Properties Window" & _
            " enabled)"
        Me.chkAllowCancel.UseVisualStyleBackColor = True
        '
        'chkDrawingConfigs
        '
        Me.chkDrawingConfigs.AutoSize = True
        Me.chkDrawingConfigs.Location = New System.Drawing.Point(22, 165)
        Me.chkDrawingConfigs.Name = "chkDrawingConfigs"
        Me.chkDrawingConfigs.Size = New System.Drawing.Size(371, 17)
        Me.chkDrawingConfigs.TabIndex = 6
        Me.chkDrawingConfigs.Text = "Use Referenced Part/Assy Configuration Custom Properties For Drawings"
        Me.chkDrawingConfigs.UseVisualStyleBackColor = True
        '
        'chkHideDrawings
        '
        Me.chkHideDrawings.AutoSize = True
        Me.chkHideDrawings.Location = New System.Drawing.Point(22, 132)
        Me.chkHideDrawings.Name = "chkHideDrawings"
        Me.chkHideDrawings.Size = New System.Drawing.Size(205, 17)
        Me.chkHideDrawings.TabIndex = 5
        Me.chkHideDrawings.Text = "Hide Properties Window For Drawings"
        Me.chkHideDrawings.UseVisualStyleBackColor = True
        '
        'chkHideForm
        '
        Me.chkHideForm.AutoSize = True
        Me.chkHideForm.Location = New System.Drawing.Point(22, 98)
        Me.chkHideForm.Name = "chkHideForm"
        Me.chkHideForm.Size = New System.Drawing.Size(303, 17)
        Me.chkHideForm.TabIndex = 4
        Me.chkHideForm.Text = "Hide Properties Window (for when using EPDM Data Card)"
        Me.chkHideForm.UseVisualStyleBackColor = True
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(207, 55)
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(43, 20)
        Me.NumericUpDown1.TabIndex = 3
        Me.NumericUpDown1.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(19, 57)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(182, 13)
        Me.Label12.TabIndex = 2
        Me.Label12.Text = "Number Of Items In Drop Down Lists:"
        '
        'tWrapString
        '
        Me.tWrapString.Location = New System.Drawing.Point(195, 16)
        Me.tWrapString.Name = "tWrapString"
        Me.tWrapString.Size = New System.Drawing.Size(40, 20)
        Me.tWrapString.TabIndex = 1
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(19, 19)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(170, 13)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "Character Representing New Line:"
        '
        'btnImport
        '
        Me.btnImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImport.Location = New System.Drawing.Point(504, 614)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(96, 38)
        Me.btnImport.TabIndex = 33
        Me.btnImport.Text = "Import Legacy Options.txt"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'chkHideParts
        '
        Me.chkHideParts.AutoSize = True
        Me.chkHideParts.Location = New System.Drawing.Point(280, 132)
        Me.chkHideParts.Name = "chkHideParts"
        Me.chkHideParts.Size = New System.Drawing.Size(249, 17)
        Me.chkHideParts.TabIndex = 34
        Me.chkHideParts.Text = "Hide Properties Window For Parts && Assemblies"
        Me.chkHideParts.UseVisualStyleBackColor = True
        '
        'frmPropertyOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(612, 662)
        Me.Controls.Add(Me.btnImport)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.chkEnableAddin)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.tOptionsFile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.tFile)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPropertyOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Options"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.grpNumbers.ResumeLayout(False)
        Me.grpNumbers.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tFile As System.Windows.Forms.TextBox
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents tOptionsFile As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents chkEnableAddin As System.Windows.Forms.CheckBox
    Friend WithEvents chkManageConfigs As System.Windows.Forms.CheckBox
    Friend WithEvents chkIgnoreConfigs As System.Windows.Forms.CheckBox
    Friend WithEvents chkRemoveAllConfigProps As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tRemoveProps As System.Windows.Forms.TextBox
    Friend WithEvents chkAvoidVirtual As System.Windows.Forms.CheckBox
    Friend WithEvents chkAvoidCopyProperties As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnNumber As System.Windows.Forms.Button
    Friend WithEvents tNumberExe As System.Windows.Forms.TextBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents chkNumbering As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents grpNumbers As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents tDrawPrefix As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents tAssyPrefix As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tPartPrefix As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents tDrawingNumbers As System.Windows.Forms.TextBox
    Friend WithEvents btnDrawingNumbers As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tAssyNumbers As System.Windows.Forms.TextBox
    Friend WithEvents btnAssyNumbers As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tNumbersTxt As System.Windows.Forms.TextBox
    Friend WithEvents btnNumbersTxt As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tFoldermustInclude As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkPromptFilename As System.Windows.Forms.CheckBox
    Friend WithEvents chkAppendDesc As System.Windows.Forms.CheckBox
    Friend WithEvents tWrapString As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents chkHideForm As System.Windows.Forms.CheckBox
    Friend WithEvents chkHideDrawings As System.Windows.Forms.CheckBox
    Friend WithEvents chkDrawingConfigs As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowCancel As System.Windows.Forms.CheckBox
    Friend WithEvents tSQL As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents tEPDMProperties As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents tEPDMVariables As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents chkDontRunImmediately As System.Windows.Forms.CheckBox
    Friend WithEvents chkHideParts As System.Windows.Forms.CheckBox
End Class
