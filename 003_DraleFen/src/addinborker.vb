' Implements the SolidWorks add-in advanced option broker interface with empty methods:
' GetMessageIDs leaves both ByRef arguments unchanged and SetMessageIDs discards its input.
Imports SolidWorks.Interop.swpublished


Public Class addinborker
      Implements SwAddinAdvancedOptionBroker

      Public Sub GetMessageIDs(ByRef IDs As Object, ByRef Message As Object) Implements SwAddinAdvancedOptionBroker.GetMessageIDs


      End Sub

      Public Sub SetMessageIDs(ByVal IDs As Object) Implements SwAddinAdvancedOptionBroker.SetMessageIDs

      End Sub

  End Class
