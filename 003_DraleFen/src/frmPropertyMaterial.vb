' Dialog for choosing a SolidWorks material library and one material from it. On load it reads the
' material database folders from the SolidWorks user preferences and lists every .sldmat file
' found there as a library. Selecting the first library fills the material list from that file's
' XML. Closing with OK is blocked until both a library and a material are chosen.
Option Compare Text
Imports System.Xml
Public Class frmPropertyMaterial

    Private Sub frmPropertyMaterial_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only an OK close is checked, so Cancel always closes; setting e.Cancel keeps the dialog
        ' open for another choice.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            If cLibrary.SelectedIndex = -1 Then
                MsgBox("Please specify the material library to use.")
                e.Cancel = True
            Else
                If cMaterial.SelectedIndex = -1 Then
                    MsgBox("Please specify the material to use.")
                    e.Cancel = True
                Else

                End If
            End If
        End If
    End Sub

    Private Sub frmPropertyMaterial_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim swMatPath As String
        Dim MatPath As String
        Dim matFile As String
        Dim ComboDisplay As clsComboItem
        Dim LibraryCount As Integer

        swMatPath = swApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swFileLocationsMaterialPropertyDatabases)

        Dim Paths() As String

        ' The preference holds folders separated by semicolons, so "C:\a;;C:\b" gives three
        ' entries, and the empty middle one is skipped by the check below.
        Paths = Split(swMatPath, ";")
        If Paths Is Nothing Then
            MsgBox("Cannot find the SolidWorks Material Library Folder.")
            Exit Sub
        End If

        For LibraryCount = 0 To UBound(Paths)

            MatPath = Paths(LibraryCount)

            If MatPath = "" Or Not IO.Directory.Exists(MatPath) Then
                Continue For
            End If

            For Each matFile In IO.Directory.GetFiles(MatPath, "*.sldmat")
                ' The library name and its folder are stored together so the selection handler can
                ' rebuild the full .sldmat path from them.
                ComboDisplay = New clsComboItem(IO.Path.GetFileNameWithoutExtension(matFile), MatPath)
                cLibrary.Items.Add(ComboDisplay)
            Next
        Next

        If cLibrary.Items.Count = 0 Then
            MsgBox("Cannot find the SolidWorks Material Library Folder.")
            Exit Sub
        End If

        ' Setting the index raises SelectedIndexChanged, which fills the material list for this
        ' first library.
        cLibrary.SelectedIndex = 0


    End Sub

    Private Sub cLibrary_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cLibrary.SelectedIndexChanged

        Dim matXmlDoc As XmlDocument
        Dim mgr As XmlNamespaceManager
        Dim matNodes As XmlNodeList
        Dim classNode As XmlNode

        ' The list is cleared first, so it never mixes libraries and stays empty if loading fails;
        ' FormClosing then refuses OK.
        cMaterial.Items.Clear()

        Dim item As clsComboItem = CType(cLibrary.SelectedItem, clsComboItem)

        Try
            matXmlDoc = New XmlDocument
            ' With no resolver, external DTDs or entities are not fetched while loading.
            matXmlDoc.XmlResolver = Nothing
            mgr = New XmlNamespaceManager(matXmlDoc.NameTable)
            mgr.AddNamespace("mstns", "http://www.solidworks.com/sldmaterials")

            matXmlDoc.Load(item.Data & "\" & item.Item & ".sldmat")


            matNodes = matXmlDoc.SelectNodes("/mstns:materials/classification/material", mgr)

            For Each classNode In matNodes
                Dim material As String = classNode.Attributes.GetNamedItem("name").Value
                cMaterial.Items.Add(material)
            Next
        Catch ex As Exception
            ' A failed load or parse is written only to debug output.
            Debug.Print(ex.ToString)
        End Try

    End Sub
End Class
