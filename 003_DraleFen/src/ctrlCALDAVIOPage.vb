''' <summary>
''' Declares a class whose body adds no members, fields or behaviour.
''' </summary>
Public Class ctrlCALDAVIOPage

End Class
