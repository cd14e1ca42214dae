' Holds a flat set of settings that XmlSerializer can save and reload. Each public property only
' passes through to a private backing field. Each property is written as an element named by its
' XmlElement attribute, under the root element PropertyOptions. On load, the class is built with
' its implicit parameterless constructor, so the field initializers set the defaults first. Only
' elements present in the XML then overwrite those defaults, so an older file that lacks a newer
' element keeps the default value.
Imports System
Imports System.Collections.Generic
Imports System.Xml.Serialization

''' <summary>
''' Serializable is for runtime formatters; XmlSerializer does not need it and instead depends on
''' the public read/write properties and the parameterless constructor.
''' </summary>
<Serializable()> _
<XmlRootAttribute("PropertyOptions")> Public Class clsPropertyOptions

    ''' <summary>
    ''' None of the setters here validate or normalise their input, so any range or format rule must
    ''' be enforced by the code that assigns them.
    ''' </summary>
    <XmlElement("EnableProperties")> Public Property EnableProperties() As Boolean
        Get
            Return myEnableProperties
        End Get
        Set(value As Boolean)
            myEnableProperties = value
        End Set
    End Property
    ''' <summary>
    ''' This field has no initializer, so it starts False like the other Boolean defaults; a file
    ''' without an EnableProperties element leaves it False.
    ''' </summary>
    Private myEnableProperties As Boolean

    <XmlElement("NumberExe")> Public Property NumberExe() As String
        Get
            Return myNumberExe
        End Get
        Set(value As String)
            myNumberExe = value
        End Set
    End Property
    ''' <summary>
    ''' String fields start as an empty string rather than Nothing. XmlSerializer writes an empty
    ''' element for an empty string but omits the element for Nothing, so whether the element
    ''' appears depends on which of the two a caller stores.
    ''' </summary>
    Private myNumberExe As String = ""

    <XmlElement("NumberTxt")> Public Property NumberTxt() As String
        Get
            Return myNumberTxt
        End Get
        Set(value As String)
            myNumberTxt = value
        End Set
    End Property
    Private myNumberTxt As String = ""

    <XmlElement("AssyNumberTxt")> Public Property AssyNumberTxt() As String
        Get
            Return myAssyNumberTxt
        End Get
        Set(value As String)
            myAssyNumberTxt = value
        End Set
    End Property
    Private myAssyNumberTxt As String = ""

    <XmlElement("DrawNumberTxt")> Public Property DrawNumberTxt() As String
        Get
            Return myDrawNumberTxt
        End Get
        Set(value As String)
            myDrawNumberTxt = value
        End Set
    End Property
    Private myDrawNumberTxt As String = ""

    <XmlElement("PartPrefix")> Public Property PartPrefix() As String
        Get
            Return myPartPrefix
        End Get
        Set(value As String)
            myPartPrefix = value
        End Set
    End Property
    Private myPartPrefix As String = ""

    <XmlElement("AssyPrefix")> Public Property AssyPrefix() As String
        Get
            Return myAssyPrefix
        End Get
        Set(value As String)
            myAssyPrefix = value
        End Set
    End Property
    Private myAssyPrefix As String = ""

    <XmlElement("DrawingPrefix")> Public Property DrawingPrefix() As String
        Get
            Return myDrawingPrefix
        End Get
        Set(value As String)
            myDrawingPrefix = value
        End Set
    End Property
    Private myDrawingPrefix As String = ""

    <XmlElement("WrapString")> Public Property WrapString() As String
        Get
            Return myWrapString
        End Get
        Set(value As String)
            myWrapString = value
        End Set
    End Property
    ''' <summary>
    ''' This is the only string setting that starts non-empty, so a saved file without a WrapString
    ''' element still comes back as "$$", not an empty string.
    ''' </summary>
    Private myWrapString As String = "$$"  'should be something totally unique

    <XmlElement("DropDownLength")> Public Property DropDownLength() As Integer
        Get
            Return myDropDownLength
        End Get
        Set(value As Integer)
            myDropDownLength = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 10 when the element is absent. Zero and negative numbers pass through the setter
    ''' unchanged.
    ''' </summary>
    Private myDropDownLength As Integer = 10

    <XmlElement("FileNameIncDesc")> Public Property FileNameIncDesc() As Boolean
        Get
            Return myFileNameIncDesc
        End Get
        Set(value As Boolean)
            myFileNameIncDesc = value
        End Set
    End Property
    ''' <summary>
    ''' The Boolean options below all default to False, so each one is enabled only when the XML
    ''' holds true for it or a caller sets it.
    ''' </summary>
    Private myFileNameIncDesc As Boolean = False

    <XmlElement("PromptForFilename")> Public Property PromptForFilename() As Boolean
        Get
            Return myPromptForFilename
        End Get
        Set(value As Boolean)
            myPromptForFilename = value
        End Set
    End Property
    Private myPromptForFilename As Boolean = False

    <XmlElement("DontRunImmediately")> Public Property DontRunImmediately() As Boolean
        Get
            Return myDontRunImmediately
        End Get
        Set(value As Boolean)
            myDontRunImmediately = value
        End Set
    End Property
    Private myDontRunImmediately As Boolean = False

    <XmlElement("HideForm")> Public Property HideForm() As Boolean
        Get
            Return myHideForm
        End Get
        Set(value As Boolean)
            myHideForm = value
        End Set
    End Property
    Private myHideForm As Boolean = False


    <XmlElement("HideSaveDialog")> Public Property HideSaveDialog() As Boolean
        Get
            Return myHideSaveDialog
        End Get
        Set(value As Boolean)
            myHideSaveDialog = value
        End Set
    End Property
    Private myHideSaveDialog As Boolean = False

    <XmlElement("FolderMustInclude")> Public Property FolderMustInclude() As String
        Get
            Return myFolderMustInclude
        End Get
        Set(value As String)
            myFolderMustInclude = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given, with no trimming or path normalisation, and empty by default.
    ''' </summary>
    Private myFolderMustInclude As String = ""

    <XmlElement("ManageConfigs")> Public Property ManageConfigs() As Boolean
        Get
            Return myManageConfigs
        End Get
        Set(value As Boolean)
            myManageConfigs = value
        End Set
    End Property
    Private myManageConfigs As Boolean = False

    <XmlElement("RemoveAllConfigProperties")> Public Property RemoveAllConfigProperties() As Boolean
        Get
            Return myRemoveAllConfigProperties
        End Get
        Set(value As Boolean)
            myRemoveAllConfigProperties = value
        End Set
    End Property
    Private myRemoveAllConfigProperties As Boolean = False

    <XmlElement("IgnoreProperties")> Public Property IgnoreProperties() As Boolean
        Get
            Return myIgnoreProperties
        End Get
        Set(value As Boolean)
            myIgnoreProperties = value
        End Set
    End Property
    Private myIgnoreProperties As Boolean = False

    <XmlElement("AllowCancel")> Public Property AllowCancel() As Boolean
        Get
            Return myAllowCancel
        End Get
        Set(value As Boolean)
            myAllowCancel = value
        End Set
    End Property
    Private myAllowCancel As Boolean = False


    ''' <summary>
    ''' Because XmlElement is applied to a List, each entry is written as its own RemoveProperties
    ''' element directly under the root, with no wrapping container element. For example, two
    ''' entries produce two sibling RemoveProperties elements, and an empty list writes none.
    ''' </summary>
    <XmlElement("RemoveProperties")> Public Property RemoveProperties() As List(Of String)
        Get
            Return myRemoveProperties
        End Get
        Set(value As List(Of String))
            myRemoveProperties = value
        End Set
    End Property
    ''' <summary>
    ''' The initializer gives a non-Nothing list by default, so callers can Add to it at once.
    ''' Assigning Nothing through the setter replaces that list, and later Add calls on the property
    ''' would then fail.
    ''' </summary>
    Private myRemoveProperties As New List(Of String)()

    <XmlElement("AvoidVirtualParts")> Public Property AvoidVirtualParts() As Boolean
        Get
            Return myAvoidVirtualParts
        End Get
        Set(value As Boolean)
            myAvoidVirtualParts = value
        End Set
    End Property
    Private myAvoidVirtualParts As Boolean = False

    <XmlElement("SQLConnectionString")> Public Property SQLConnectionString() As String
        Get
            Return mySQLConnectionString
        End Get
        Set(value As String)
            mySQLConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' Kept as ordinary element text in the serialized XML, like every other setting in this class.
    ''' </summary>
    Private mySQLConnectionString As String = ""

    ''' <summary>
    ''' Like RemoveProperties, this list is written as repeated EPDMVariables elements directly
    ''' under the root.
    ''' </summary>
    <XmlElement("EPDMVariables")> Public Property EPDMVariables() As List(Of String)
        Get
            Return myEPDMVariables
        End Get
        Set(value As List(Of String))
            myEPDMVariables = value
        End Set
    End Property
    ''' <summary>
    ''' This list and myEPDMProperties are independent. Nothing in this class keeps their lengths
    ''' equal or pairs entries by index.
    ''' </summary>
    Private myEPDMVariables As New List(Of String)()

    <XmlElement("EPDMProperties")> Public Property EPDMProperties() As List(Of String)
        Get
            Return myEPDMProperties
        End Get
        Set(value As List(Of String))
            myEPDMProperties = value
        End Set
    End Property
    ''' <summary>
    ''' Starts empty, so a file with no EPDMProperties elements loads with a zero-length list rather
    ''' than Nothing.
    ''' </summary>
    Private myEPDMProperties As New List(Of String)()

    <XmlElement("AvoidCopyProperties")> Public Property AvoidCopyProperties() As Boolean
        Get
            Return myAvoidCopyProperties
        End Get
        Set(value As Boolean)
            myAvoidCopyProperties = value
        End Set
    End Property
    Private myAvoidCopyProperties As Boolean = False

    <XmlElement("ManageDrawingConfigs")> Public Property ManageDrawingConfigs() As Boolean
        Get
            Return myManageDrawingConfigs
        End Get
        Set(value As Boolean)
            myManageDrawingConfigs = value
        End Set
    End Property
    Private myManageDrawingConfigs As Boolean = False

    <XmlElement("HideDrawingDialog")> Public Property HideDrawingDialog() As Boolean
        Get
            Return myHideDrawingDialog
        End Get
        Set(value As Boolean)
            myHideDrawingDialog = value
        End Set
    End Property
    Private myHideDrawingDialog As Boolean = False

    <XmlElement("HidePartDialog")> Public Property HidePartDialog() As Boolean
        Get
            Return myHidePartDialog
        End Get
        Set(value As Boolean)
            myHidePartDialog = value
        End Set
    End Property
    Private myHidePartDialog As Boolean = False


    <XmlElement("UseNumbering")> Public Property UseNumbering() As Boolean
        Get
            Return myUseNumbering
        End Get
        Set(value As Boolean)
            myUseNumbering = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to False, like the other Boolean settings, until a loaded file or a caller sets it.
    ''' </summary>
    Private myUseNumbering As Boolean = False

End Class
