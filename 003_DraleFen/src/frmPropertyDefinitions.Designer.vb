<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPropertyDefinitions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPropertyDefinitions))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tProperty0 = New System.Windows.Forms.TextBox()
        Me.cType0 = New System.Windows.Forms.ComboBox()
        Me.chkMandatory0 = New System.Windows.Forms.CheckBox()
        Me.cDocType0 = New System.Windows.Forms.ComboBox()
        Me.btnList0 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnRemove0 = New System.Windows.Forms.Button()
        Me.btnUp0 = New System.Windows.Forms.Button()
        Me.btnFormat0 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(440, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Define the custom properties that you want to hold against documents when you sav" & _
            "e them."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(408, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = """Number"" is a special property and is mandatory. It does not need to be defined he" & _
            "re."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(18, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Property Name"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(223, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(73, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Property Type"
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(328, 15)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Mandatory"
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(407, 15)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(83, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Document Type"
        '
        'tProperty0
        '
        Me.tProperty0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tProperty0.Location = New System.Drawing.Point(7, 42)
        Me.tProperty0.Name = "tProperty0"
        Me.tProperty0.Size = New System.Drawing.Size(183, 20)
        Me.tProperty0.TabIndex = 6
        Me.tProperty0.Tag = "0"
        '
        'cType0
        '
        Me.cType0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cType0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cType0.FormattingEnabled = True
        Me.cType0.Items.AddRange(New Object() {"Free text", "Editable Drop List", "Fixed Drop List", "Real Number", "Integer", "Date/Time", "User Lookup", "Database Link"})
        Me.cType0.Location = New System.Drawing.Point(211, 42)
        Me.cType0.Name = "cType0"
        Me.cType0.Size = New System.Drawing.Size(113, 21)
        Me.cType0.TabIndex = 7
        Me.cType0.Tag = "0"
        '
        'chkMandatory0
        '
        Me.chkMandatory0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMandatory0.AutoSize = True
        Me.chkMandatory0.Location = New System.Drawing.Point(349, 45)
        Me.chkMandatory0.Name = "chkMandatory0"
        Me.chkMandatory0.Size = New System.Drawing.Size(15, 14)
        Me.chkMandatory0.TabIndex = 8
        Me.chkMandatory0.Tag = "0"
        Me.chkMandatory0.UseVisualStyleBackColor = True
        '
        'cDocType0
        '
        Me.cDocType0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cDocType0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cDocType0.FormattingEnabled = True
        Me.cDocType0.Items.AddRange(New Object() {"All", "Parts & Assemblies", "Parts", "Assemblies", "Drawings"})
        Me.cDocType0.Location = New System.Drawing.Point(390, 42)
        Me.cDocType0.Name = "cDocType0"
        Me.cDocType0.Size = New System.Drawing.Size(121, 21)
        Me.cDocType0.TabIndex = 9
        Me.cDocType0.Tag = "0"
        '
        'btnList0
        '
        Me.btnList0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnList0.Enabled = False
        Me.btnList0.Image = CType(resources.GetObject("btnList0.Image"), System.Drawing.Image)
        Me.btnList0.Location = New System.Drawing.Point(517, 40)
        Me.btnList0.Name = "btnList0"
        Me.btnList0.Size = New System.Drawing.Size(24, 24)
        Me.btnList0.TabIndex = 10
        Me.btnList0.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.btnList0, "Define the list for the drop down")
        Me.btnList0.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Image = CType(resources.GetObject("btnAdd.Image"), System.Drawing.Image)
        Me.btnAdd.Location = New System.Drawing.Point(12, 148)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(24, 24)
        Me.btnAdd.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.btnAdd, "Add New Property")
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnRemove0
        '
        Me.btnRemove0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemove0.Image = CType(resources.GetObject("btnRemove0.Image"), System.Drawing.Image)
        Me.btnRemove0.Location = New System.Drawing.Point(606, 40)
        Me.btnRemove0.Name = "btnRemove0"
        Me.btnRemove0.Size = New System.Drawing.Size(24, 24)
        Me.btnRemove0.TabIndex = 12
        Me.btnRemove0.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.btnRemove0, "Remove this property")
        Me.btnRemove0.UseVisualStyleBackColor = True
        '
        'btnUp0
        '
        Me.btnUp0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUp0.Enabled = False
        Me.btnUp0.Image = CType(resources.GetObject("btnUp0.Image"), System.Drawing.Image)
        Me.btnUp0.Location = New System.Drawing.Point(576, 40)
        Me.btnUp0.Name = "btnUp0"
        Me.btnUp0.Size = New System.Drawing.Size(24, 24)
        Me.btnUp0.TabIndex = 13
        Me.btnUp0.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.btnUp0, "Re-order this property upwards")
        Me.btnUp0.UseVisualStyleBackColor = True
        '
        'btnFormat0
        '
        Me.btnFormat0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFormat0.Image = CType(resources.GetObject("btnFormat0.Image"), System.Drawing.Image)
        Me.btnFormat0.Location = New System.Drawing.Point(546, 40)
        Me.btnFormat0.Name = "btnFormat0"
        Me.btnFormat0.Size = New System.Drawing.Size(24, 24)
        Me.btnFormat0.TabIndex = 14
        Me.btnFormat0.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.btnFormat0, "Format")
        Me.btnFormat0.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button6.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button6.Location = New System.Drawing.Point(214, 150)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(81, 36)
        Me.Button6.TabIndex = 15
        Me.Button6.Text = "OK"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button7.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button7.Location = New System.Drawing.Point(365, 150)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(81, 36)
        Me.Button7.TabIndex = 16
        Me.Button7.Text = "Cancel"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'btnImport
        '
        Me.btnImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImport.Location = New System.Drawing.Point(535, 148)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(96, 38)
        Me.btnImport.TabIndex = 17
        Me.btnImport.Text = "Import Legacy Properties..txt"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.AutoScroll = True
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.btnFormat0)
        Me.Panel1.Controls.Add(Me.tProperty0)
        Me.Panel1.Controls.Add(Me.btnUp0)
        Me.Panel1.Controls.Add(Me.cType0)
        Me.Panel1.Controls.Add(Me.btnRemove0)
        Me.Panel1.Controls.Add(Me.chkMandatory0)
        Me.Panel1.Controls.Add(Me.cDocType0)
        Me.Panel1.Controls.Add(Me.btnList0)
        Me.Panel1.Location = New System.Drawing.Point(12, 68)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(642, 74)
        Me.Panel1.TabIndex = 18
        '
        'frmPropertyDefinitions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(660, 198)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnImport)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPropertyDefinitions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CALDAVIO Property Manager"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tProperty0 As System.Windows.Forms.TextBox
    Friend WithEvents cType0 As System.Windows.Forms.ComboBox
    Friend WithEvents chkMandatory0 As System.Windows.Forms.CheckBox
    Friend WithEvents cDocType0 As System.Windows.Forms.ComboBox
    Friend WithEvents btnList0 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnRemove0 As System.Windows.Forms.Button
    Friend WithEvents btnUp0 As System.Windows.Forms.Button
    Friend WithEvents btnFormat0 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

End Class
