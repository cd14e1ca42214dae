<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPropertyList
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPropertyList))
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.chkPreviousDropList = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cDropList = New System.Windows.Forms.ComboBox
        Me.cValue = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.tList = New System.Windows.Forms.TextBox
        Me.chkMaterial = New System.Windows.Forms.CheckBox
        Me.lstMaterials = New System.Windows.Forms.ListBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnRemove = New System.Windows.Forms.Button
        Me.btnUp = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Button7
        '
        Me.Button7.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button7.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button7.Location = New System.Drawing.Point(458, 272)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(81, 36)
        Me.Button7.TabIndex = 20
        Me.Button7.Text = "Cancel"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button6.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button6.Location = New System.Drawing.Point(307, 272)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(81, 36)
        Me.Button6.TabIndex = 19
        Me.Button6.Text = "OK"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'chkPreviousDropList
        '
        Me.chkPreviousDropList.AutoSize = True
        Me.chkPreviousDropList.Location = New System.Drawing.Point(24, 21)
        Me.chkPreviousDropList.Name = "chkPreviousDropList"
        Me.chkPreviousDropList.Size = New System.Drawing.Size(298, 17)
        Me.chkPreviousDropList.TabIndex = 21
        Me.chkPreviousDropList.Text = "Contents of list depends on selection in previous drop list?"
        Me.chkPreviousDropList.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 65)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Previous Droplist:"
        '
        'cDropList
        '
        Me.cDropList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cDropList.Enabled = False
        Me.cDropList.FormattingEnabled = True
        Me.cDropList.Location = New System.Drawing.Point(120, 62)
        Me.cDropList.Name = "cDropList"
        Me.cDropList.Size = New System.Drawing.Size(154, 21)
        Me.cDropList.TabIndex = 23
        '
        'cValue
        '
        Me.cValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cValue.Enabled = False
        Me.cValue.FormattingEnabled = True
        Me.cValue.Location = New System.Drawing.Point(65, 103)
        Me.cValue.Name = "cValue"
        Me.cValue.Size = New System.Drawing.Size(209, 21)
        Me.cValue.TabIndex = 25
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(22, 106)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Value:"
        '
        'tList
        '
        Me.tList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tList.Location = New System.Drawing.Point(299, 62)
        Me.tList.Multiline = True
        Me.tList.Name = "tList"
        Me.tList.Size = New System.Drawing.Size(249, 185)
        Me.tList.TabIndex = 26
        '
        'chkMaterial
        '
        Me.chkMaterial.AutoSize = True
        Me.chkMaterial.Location = New System.Drawing.Point(583, 21)
        Me.chkMaterial.Name = "chkMaterial"
        Me.chkMaterial.Size = New System.Drawing.Size(165, 17)
        Me.chkMaterial.TabIndex = 27
        Me.chkMaterial.Text = "Link To SolidWorks Material?"
        Me.chkMaterial.UseVisualStyleBackColor = True
        '
        'lstMaterials
        '
        Me.lstMaterials.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstMaterials.FormattingEnabled = True
        Me.lstMaterials.Location = New System.Drawing.Point(571, 61)
        Me.lstMaterials.Name = "lstMaterials"
        Me.lstMaterials.Size = New System.Drawing.Size(234, 186)
        Me.lstMaterials.TabIndex = 31
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Enabled = False
        Me.btnAdd.Image = CType(resources.GetObject("btnAdd.Image"), System.Drawing.Image)
        Me.btnAdd.Location = New System.Drawing.Point(811, 62)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(24, 24)
        Me.btnAdd.TabIndex = 32
        Me.ToolTip1.SetToolTip(Me.btnAdd, "Add a material to the list")
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        Me.btnRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemove.Enabled = False
        Me.btnRemove.Image = CType(resources.GetObject("btnRemove.Image"), System.Drawing.Image)
        Me.btnRemove.Location = New System.Drawing.Point(811, 106)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(24, 24)
        Me.btnRemove.TabIndex = 33
        Me.btnRemove.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.btnRemove, "Remove the selected material")
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'btnUp
        '
        Me.btnUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUp.Enabled = False
        Me.btnUp.Image = CType(resources.GetObject("btnUp.Image"), System.Drawing.Image)
        Me.btnUp.Location = New System.Drawing.Point(811, 156)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(24, 24)
        Me.btnUp.TabIndex = 34
        Me.btnUp.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.btnUp, "Move the selected material up the list")
        Me.btnUp.UseVisualStyleBackColor = True
        '
        'frmPropertyList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(847, 320)
        Me.Controls.Add(Me.btnUp)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.lstMaterials)
        Me.Controls.Add(Me.chkMaterial)
        Me.Controls.Add(Me.tList)
        Me.Controls.Add(Me.cValue)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cDropList)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkPreviousDropList)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button6)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPropertyList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Property List"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents chkPreviousDropList As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cDropList As System.Windows.Forms.ComboBox
    Friend WithEvents cValue As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tList As System.Windows.Forms.TextBox
    Friend WithEvents chkMaterial As System.Windows.Forms.CheckBox
    Friend WithEvents lstMaterials As System.Windows.Forms.ListBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnUp As System.Windows.Forms.Button
End Class
