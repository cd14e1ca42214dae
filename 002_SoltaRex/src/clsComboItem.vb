''' <summary>
''' Combo entry that displays Value and carries ItemData alongside it.
''' </summary>
Public Class clsComboItem
    Public Value As String
    Public ItemData As Object

    Sub New(ByVal NewValue As String, ByVal NewItemData As Object)
        Me.Value = NewValue
        Me.ItemData = NewItemData
    End Sub

    Public Overrides Function ToString() As String
        Return Value
    End Function
End Class
