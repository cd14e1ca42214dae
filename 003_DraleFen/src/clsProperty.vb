' Holds one property definition as a plain data object for XML serialisation. It stores a name, a
' type code, a mandatory flag, the document type, format codes, a list of strings, and database
' connection and query text. Each public property is a get/set pair over a private field, written
' as the XML element named in its attribute under a Property root.
Imports System.Xml.Serialization
<Serializable()> _
<XmlRoot("Property")> Public Class clsProperty
    Private myName As String
    Private myPropertyType As Integer
    Private myMandatory As Boolean
    Private myDocumentType As Integer
    Private myStringFormat As Integer
    Private myNumberFormat As Integer
    ''' <summary>
    ''' These string fields start empty rather than Nothing, because XmlSerializer leaves out null
    ''' members and these elements must be written even when never set.
    ''' </summary>
    Private myDateFormat As String = ""
    ''' <summary>
    ''' Created at construction, so List never returns Nothing on a new instance and callers can add
    ''' items straight away.
    ''' </summary>
    Private myList As New List(Of String)
    Private myDBConnectionString As String = ""
    Private myDBQuery As String = ""

    ''' <summary>
    ''' Returns the name, so the object shows as its name wherever it is turned into text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return myName
    End Function

    <XmlElement("Name")> Public Property Name() As String
        Get
            Return myName
        End Get
        Set(ByVal value As String)
            myName = value
        End Set
    End Property

    <XmlElement("PropertyType")> Public Property PropertyType() As Integer
        Get
            Return myPropertyType
        End Get
        Set(ByVal value As Integer)
            myPropertyType = value
        End Set
    End Property

    <XmlElement("Mandatory")> Public Property Mandatory() As Boolean
        Get
            Return myMandatory
        End Get
        Set(ByVal value As Boolean)
            myMandatory = value
        End Set
    End Property

    <XmlElement("DocumentType")> Public Property DocumentType() As Integer
        Get
            Return myDocumentType
        End Get
        Set(ByVal value As Integer)
            myDocumentType = value
        End Set
    End Property

    <XmlElement("StringFormat")> Public Property StringFormat() As Integer
        Get
            Return myStringFormat
        End Get
        Set(ByVal value As Integer)
            myStringFormat = value
        End Set
    End Property

    <XmlElement("NumberFormat")> Public Property NumberFormat() As Integer
        Get
            Return myNumberFormat
        End Get
        Set(ByVal value As Integer)
            myNumberFormat = value
        End Set
    End Property

    <XmlElement("DateFormat")> Public Property DateFormat() As String
        Get
            Return myDateFormat
        End Get
        Set(ByVal value As String)
            myDateFormat = value
        End Set
    End Property

    ''' <summary>
    ''' With XmlElement on a collection, each string is written as its own List element directly
    ''' under Property, with no element wrapping them.
    ''' </summary>
    <XmlElement("List")> Public Property List() As List(Of String)
        Get
            Return myList
        End Get
        Set(ByVal value As List(Of String))
            myList = value
        End Set
    End Property

    <XmlElement("DBConnectionString")> Public Property DBConnectionString() As String
        Get
            Return myDBConnectionString
        End Get
        Set(ByVal value As String)
            myDBConnectionString = value
        End Set
    End Property

    <XmlElement("DBQuery")> Public Property DBQuery() As String
        Get
            Return myDBQuery
        End Get
        Set(ByVal value As String)
            myDBQuery = value
        End Set
    End Property


End Class
