' Wraps every clsProperty definition under one XML root, with each written as a PropertyList
' element; the list starts empty rather than Nothing.
Imports System.Xml.Serialization
<Serializable()> _
<XmlInclude(GetType(clsProperty))> _
<XmlRoot("PropertyDefinitions")> _
Public Class clsPropertyDefinitions
    Private myProperties As New List(Of clsProperty)

    <XmlElement("PropertyList")> _
    Public Property Properties() As List(Of clsProperty)
        Get
            Return myProperties
        End Get
        Set(ByVal value As List(Of clsProperty))
            myProperties = value
        End Set
    End Property


End Class
