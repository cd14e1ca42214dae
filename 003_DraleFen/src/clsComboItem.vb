''' <summary>
''' Holds a display string and an attached data string; ToString returns only the display string.
''' </summary>
Public Class clsComboItem
    Public Item As String
    Public Data As String

    Public Sub New(anItem As String, aData As String)
        MyBase.New()
        Item = anItem
        Data = aData

    End Sub

    Public Overrides Function ToString() As String
        Return Item
    End Function

End Class
