Public Class frmPropertyFormat

    ''' <summary>
    ''' Shows a property's formats. Only the group that applies to its type (0 free text, 3 real
    ''' number, 4 integer, 5 date) can be changed; the others keep their values.
    ''' </summary>
    Public Sub Populate(ByVal propType As Integer, ByVal stringFormat As Integer, ByVal numberFormat As Integer, ByVal dateFormat As String)
        GroupBox1.Enabled = (propType = 0)
        GroupBox2.Enabled = (propType = 3 Or propType = 4)
        GroupBox3.Enabled = (propType = 5)
        RadioButton1.Checked = (stringFormat = 0)
        RadioButton2.Checked = (stringFormat = 1)
        RadioButton3.Checked = (stringFormat = 2)
        RadioButton4.Checked = (stringFormat = 3)
        NumericUpDown1.Value = numberFormat
        tDateFormat.Text = dateFormat
    End Sub

End Class
