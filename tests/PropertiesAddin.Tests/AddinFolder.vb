''' <summary>
''' The add-in's folder for one test: Options.txt beside the DLL redirects (TEXTFILESFOLDER) to a folder of the
''' test's own, which holds Options.txt, Properties.txt, Numbers.txt and the vault. Everything is put back after.
''' </summary>
Public MustInherit Class AddinFolder
    Implements IDisposable
    Protected Shared ReadOnly myBin As String = Path.GetDirectoryName(GetType(clsPropertiesAddin).Assembly.Location) & "/"
    Protected ReadOnly myRoot As String = Path.Combine(Path.GetTempPath(), "props-" & Guid.NewGuid().ToString("N"))
    ''' <summary>The folder as the host names folders: with "\", ending with "\".</summary>
    Protected ReadOnly myDir As String = myRoot.Replace("/", "\") & "\"
    Private ReadOnly myShipped As String = File.ReadAllText(myBin & "Options.txt")
    Private ReadOnly myNumberOptions As String = File.ReadAllText(myBin & "SoltaRex/Options.txt")

    Protected Const PropertiesText As String = "' every type
Description
TEXT
N
60
Length
REAL
N
###0.00
Material
LIST
N
Steel,AISI 1020
Aluminium,1060 Alloy
$$END
Type,Size
LIST
Y,N
Bolt,M6
Bolt,M8
Nut,M6
$$END,Bolt
Drawn_By
LOOKUP
N
{0},ME
jsmith,JS
approver,AP
checker,CK
$$END
Drawn_Date
DATE
Y
dd/mm/yyyy
Code
COMBINE
N
Type,""-"",Size
Quantity
INTEGER
N
"

    Public Sub New()
        Directory.CreateDirectory(myRoot)
        Put("Properties.txt", String.Format(PropertiesText, Environment.UserName))
        Put("Numbers.txt", "10000")
        ClearSettings()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllText(myBin & "Options.txt", myShipped)
        File.WriteAllText(myBin & "SoltaRex/Options.txt", myNumberOptions)
        File.Delete(myBin & "SoltaRex/Input.txt")
        File.Delete(myBin & "SoltaRex/Output.txt")
        ClearSettings()
        Directory.Delete(myRoot, True)
    End Sub

    Private Shared Sub ClearSettings()
        Try
            DeleteSetting("Properties")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Writes a file of the test's folder (path with "\" between folders).</summary>
    Protected Sub Put(name As String, ParamArray lines() As String)
        Dim p = myRoot & "/" & name.Replace("\", "/")
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        File.WriteAllLines(p, lines)
    End Sub

    ''' <summary>The add-in's own Options.txt plus these lines.</summary>
    Protected Sub WriteShippedOptions(ParamArray lines() As String)
        File.WriteAllText(myBin & "Options.txt", myShipped & vbCrLf & String.Join(vbCrLf, lines) & vbCrLf)
    End Sub

    Protected Function Numbers(Optional name As String = "Numbers.txt") As String()
        Return File.ReadAllLines(myRoot & "/" & name)
    End Function

    Protected Shared Function Props(doc As ModelDoc2, Optional config As String = "") As Dictionary(Of String, String)
        Return doc.Extension.CustomPropertyManager(config).Items.ToDictionary(Function(p) p.Name, Function(p) p.Value)
    End Function

    ''' <summary>A box body from the origin to (a, b, c) metres, faces facing out.</summary>
    Protected Shared Function Box(a As Double, b As Double, c As Double) As Body2
        Dim body As New Body2
        For Each f In {({0, 0, 0, 0, b, 0, a, b, 0, a, 0, 0}), ({0, 0, c, a, 0, c, a, b, c, 0, b, c}), ({0, 0, 0, a, 0, 0, a, 0, c, 0, 0, c}),
                       ({0, b, 0, 0, b, c, a, b, c, a, b, 0}), ({0, 0, 0, 0, 0, c, 0, b, c, 0, b, 0}), ({a, 0, 0, a, b, 0, a, b, c, a, 0, c})}
            body.Faces.Add(Face2.Planar(f))
        Next
        Return body
    End Function

    ''' <summary>The vault's files for m.sldprt (revisions A and B) and its drawing; project "My Project" is PRJ1.</summary>
    Protected Sub WriteVault()
        Put("vault\pdmrc\projects.pdmw", "#id" & vbTab & "name" & vbTab & "description", "1" & vbTab & "PRJ1" & vbTab & "My Project")
        Dim m = "vault\projects\PRJ1\m_SLDPRT\"
        Put(m & "revisions.pdmw", "#revision", "A" & vbTab & "1", "B" & vbTab & "2")
        Put(m & "history.pdmw", "#date" & vbTab & "user" & vbTab & "action" & vbTab & "note",
            String.Join(vbTab, "10.01.2024 09:00", "jsmith", "Status Change", "Drawn"),
            String.Join(vbTab, "11.01.2024 09:00", "jsmith", "Check in A", "First issue"),
            String.Join(vbTab, "12.01.2024 10:00", "checker", "Status Change", "Checked"),
            String.Join(vbTab, "13.01.2024 11:00", "approver", "Status Change", "Approved"),
            String.Join(vbTab, "14.02.2024 09:00", "jsmith", "Check in B", "Second issue"),
            String.Join(vbTab, "15.02.2024 10:00", "approver", "Status Change", "Approved"))
        Put(m & "B\properties.pdmw", "Status" & vbTab & "Approved", "ECN" & vbTab & "42")
        Put("vault\projects\PRJ1\m_SLDDRW\B\properties.pdmw", "Status" & vbTab & "In Work")
    End Sub

    ''' <summary>Row i's text box, combo box or date picker in frmProperties.</summary>
    Protected Shared Function Row(Of T As Control)(f As Form, i As Integer) As T
        Return CType(f, frmProperties).Panel1.Controls.OfType(Of T)().First(Function(c) CStr(c.Tag) = CStr(i))
    End Function
End Class
