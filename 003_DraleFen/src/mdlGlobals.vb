Option Compare Text

Imports System.IO
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Microsoft.Win32
Imports DraleFen.mdlProperties


''' <summary>
''' Shared state for the add-in: version numbers read from the running assembly, feature switches
''' that ReadLicenseFile turns on, and a fixed set of integer IDs, all filled in by InitGlobals.
''' </summary>
Module mdlGlobals
    '==============================================================================
    '
    '  Global Variables
    '
    '==============================================================================
    Public myAssemblyVersion As String = My.Application.Info.Version.ToString

    ''' <summary>
    ''' Always ends with a backslash, so file names such as ToolkitLicense.txt are appended
    ''' directly; ReadLicenseFile sets it again so it does not depend on InitGlobals having run.
    ''' </summary>
    Public myAppPath As String
    Public myAppVersion As String
    Public myAppMajor As Integer
    Public myAppMinor As Integer
    Public myAppBuild As Integer
    Public myAppBuildDate As String

    Public myLoadedVersion As String
    Public myLoadedMajor As Integer
    Public myLoadedMinor As Integer
    Public myLoadedBuild As Integer


    '==============================================================================
    '
    '  Globally used Variables
    '
    '==============================================================================

    Public nextTPOffset As Boolean = False
    ''' <summary>
    ''' The code here only ever sets these switches to True, so a tool stays off unless at least one
    ''' license line grants it.
    ''' </summary>
    Public myEnableTP As Boolean = False
    Public myEnablePipe As Boolean = False
    Public myEnableSweep As Boolean = False
    Public myEnablePropertiesAddin As Boolean = False
    Public myEnableCopyProps As Boolean = False
    Public myEnableImportExportDXF As Boolean = False

    ''' <summary>
    ''' Numbered 1 to 13 with no repeats; a new ID added here should keep that uniqueness.
    ''' </summary>
    Public myTPGroup1ID As Integer = 1
    Public myTPSelection1 As Integer = 2
    Public myTPSelection2 As Integer = 3
    Public myTPSelection3 As Integer = 4
    Public myTPOffsetID As Integer = 5
    Public myTPGroup2ID As Integer = 6
    Public myTPDiameterID As Integer = 7
    Public myTPRadiusID As Integer = 8
    Public myTPLengthID As Integer = 9
    Public myTPHideCableID As Integer = 10
    Public myPipeGroupID As Integer = 11
    Public myPipeSelID As Integer = 12
    Public myPipeUseArcsID As Integer = 13

    ''' <summary>
    ''' The order matters: swApp must already be assigned before this runs, because GetMathUtility
    ''' is called on it, and myAppPath must be set before the license file is read.
    ''' </summary>
    Public Sub InitGlobals()
        Dim myAssembly As System.Reflection.Assembly
        myAssembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim myAssemblyName As System.Reflection.AssemblyName
        myAssemblyName = myAssembly.GetName

        myAppMajor = myAssemblyName.Version.Major
        myAppMinor = myAssemblyName.Version.Minor
        myAppBuild = myAssemblyName.Version.Build


        myAppVersion = myAppMajor & "." & myAppMinor & "." & myAppBuild
        myMathUtil = swApp.GetMathUtility
        myAppPath = My.Application.Info.DirectoryPath & "\"

        ' The Boolean result is not used here; the feature switches are the only output that
        ' matters.
        ReadLicenseFile()


        'Read Properties AddIn settings
        Try
            ' GetSetting reads the per-user VB settings stored under application "DraleFen" and
            ' section "PropertySettings", and returns the supplied default when a key is absent.
            myPropertyDefinitionsFile = GetSetting("DraleFen", "PropertySettings", "PropertyDefinitionsFile", "")
            myPropertyOptionsFile = GetSetting("DraleFen", "PropertySettings", "PropertyOptionsFile", "")
            ' Any exception from the settings read or the definitions load is shown in a message
            ' box, and initialisation still finishes.
            GetPropertyDefinitions()
        Catch ex As Exception
            MsgBox("Error reading Properties XML Files: " & vbCrLf & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Writes a six-line license file that uses the demo key, after the user picks an expiry date.
    ''' Each line holds a feature name and the date, separated by a tab. Each half gets the line's
    ''' digit 1 to 6 as a prefix before encryption, and ReadLicenseFile's demo pass strips that
    ''' digit again.
    ''' </summary>
    Public Sub CreateDemoLicense()
        Dim strMessage As String
        Dim s As DateTime
        Dim myArray() As String
        Dim e As clsEncryption
        Dim myStreamWriter As StreamWriter


        Dim myForm As frmDate
        Dim myResult As Windows.Forms.DialogResult
        Dim expiryDate As String
        myForm = New frmDate
        myResult = myForm.ShowDialog
        If myResult = Windows.Forms.DialogResult.OK Then
            ' InvariantCulture keeps the "/" separators whatever the regional settings are. The
            ' reader splits on "/" and takes day, month and year as parts 0, 1 and 2.
            expiryDate = myForm.DateTimePicker1.Value.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)

            ' This key must match e2 in ReadLicenseFile, or none of the lines written here will
            ' decrypt there.
            e = New clsEncryption("DemoLicenseKeyxx")

            ' If the old file cannot be deleted, the user is told and nothing is written.
            If File.Exists(myAppPath & "ToolkitLicense.txt") Then
                Try
                    File.Delete(myAppPath & "ToolkitLicense.txt")
                Catch ex As Exception
                    swApp.SendMsgToUser2("Unable to overwrite file " & myAppPath & "ToolkitLicense.txt", swMessageBoxIcon_e.swMbStop, swMessageBoxBtn_e.swMbOk)
                    Exit Sub
                End Try
            End If

            myStreamWriter = New StreamWriter(myAppPath & "ToolkitLicense.txt")
            ' For example, feature 1 is written as the encryption of "1EnableTP", a tab, and the
            ' encryption of "1" followed by the dd/MM/yyyy date.
            myStreamWriter.WriteLine(e.EncryptData("1EnableTP") & vbTab & e.EncryptData("1" & expiryDate))
            myStreamWriter.WriteLine(e.EncryptData("2EnablePipe") & vbTab & e.EncryptData("2" & expiryDate))
            myStreamWriter.WriteLine(e.EncryptData("3EnableSweep") & vbTab & e.EncryptData("3" & expiryDate))
            myStreamWriter.WriteLine(e.EncryptData("4EnableProperties") & vbTab & e.EncryptData("4" & expiryDate))
            myStreamWriter.WriteLine(e.EncryptData("5EnableCopyProps") & vbTab & e.EncryptData("5" & expiryDate))
            myStreamWriter.WriteLine(e.EncryptData("6EnableImportExportDXF") & vbTab & e.EncryptData("6" & expiryDate))
            ' Closing flushes the buffered lines to disk; until then the file may be empty.
            myStreamWriter.Close()

        End If
    End Sub


    ''' <summary>
    ''' Each tab-separated line is tried twice: first with a key built from the installed serial
    ''' number, then with the demo key. Either pass can switch on a tool. The result is True when at
    ''' least one tool was enabled, and False when the file is missing or any exception occurs.
    ''' </summary>
    Private Function ReadLicenseFile() As Boolean
        Dim myStreamReader As StreamReader
        Dim myLine As String
        Dim myArray() As String
        Dim myNameArray() As String
        Dim strName As String
        Dim myDateArray() As String
        Dim dtmExpiry As DateTime

        Dim strSerialNumber As String = ""
        Dim e As clsEncryption
        Dim e2 As clsEncryption
        Dim strMessage As String
        Dim s As DateTime
        Dim trueFound As Boolean = False

        ' If the registry gives back an empty serial, a fixed fallback key is used instead, so the
        ' first pass still runs.
        strSerialNumber = GetSerialNumber()
        If strSerialNumber <> "" Then
            e = New clsEncryption(strSerialNumber)
        Else
            e = New clsEncryption("12345678")
        End If
        e2 = New clsEncryption("DemoLicenseKeyxx")
        myAppPath = My.Application.Info.DirectoryPath & "\"
        If Not File.Exists(myAppPath & "ToolkitLicense.txt") Then
            Return False
        End If

        Try
            myStreamReader = New StreamReader(myAppPath & "ToolkitLicense.txt")
            While Not myStreamReader.EndOfStream
                myLine = myStreamReader.ReadLine
                ' Only lines that split into exactly two fields (UBound = 1) are checked; any
                ' other line is skipped silently.
                myArray = Split(myLine, vbTab, , vbText)
                If UBound(myArray) = 1 Then

                    'First try Serial Number Key
                    strName = Trim(e.DecryptData(myArray(0)))
                    ' The code treats the text "Bad Data" as a failed decryption and skips that
                    ' pass for the line.
                    strMessage = Trim(e.DecryptData(myArray(1)))

                    ' Option Compare Text makes these and the feature-name comparisons
                    ' case-insensitive.
                    If strName <> "Bad Data" And strMessage <> "Bad Data" Then
                        If strMessage <> "ExpiryNever" Then
                            myDateArray = Split(strMessage, "/", , vbText)
                            ' A date part that is not numeric, or that falls out of range, throws
                            ' here. The Catch then stops reading the remaining lines and returns
                            ' False, but switches already set stay True.
                            dtmExpiry = New DateTime(CInt(myDateArray(2)), CInt(myDateArray(1)), CInt(myDateArray(0)))
                        End If
                        ' Compare > 0 means the expiry must be strictly later than now. The parsed
                        ' date is midnight, so a license stops working at the start of its expiry
                        ' day.
                        If strMessage = "ExpiryNever" OrElse DateTime.Compare(dtmExpiry, Now) > 0 Then
                            'enable tools so long as date has not expired 
                            If strName = "EnableTP" Then
                                myEnableTP = True
                                trueFound = True
                            End If
                            If strName = "EnablePipe" Then
                                myEnablePipe = True
                                trueFound = True
                            End If
                            If strName = "EnableSweep" Then
                                myEnableSweep = True
                                trueFound = True
                            End If
                            If strName = "EnableProperties" Then
                                myEnablePropertiesAddin = True
                                trueFound = True
                            End If
                            If strName = "EnableCopyProps" Then
                                myEnableCopyProps = True
                                trueFound = True
                            End If
                            If strName = "EnableImportExportDXF" Then
                                myEnableImportExportDXF = True
                                trueFound = True
                            End If
                        End If
                    End If

                    'Now try Demo license KEy
                    strName = Mid(e2.DecryptData(myArray(0)), 2)
                    strMessage = Mid(e2.DecryptData(myArray(1)), 2)

                    If strName <> "Bad Data" And strMessage <> "Bad Data" Then
                        ' Removes any copy of the feature name from the message before the date is
                        ' parsed.
                        strMessage = Replace(strMessage, strName, "")
                        If strMessage <> "ExpiryNever" Then
                            myDateArray = Split(strMessage, "/", , vbText)
                            dtmExpiry = New DateTime(CInt(myDateArray(2)), CInt(myDateArray(1)), CInt(myDateArray(0)))
                        End If
                        If strMessage = "ExpiryNever" OrElse DateTime.Compare(dtmExpiry, Now) > 0 Then
                            'enable tools so long as date has not expired 
                            If strName = "EnableTP" Then
                                myEnableTP = True
                                trueFound = True
                            End If
                            If strName = "EnablePipe" Then
                                myEnablePipe = True
                                trueFound = True
                            End If
                            If strName = "EnableSweep" Then
                                myEnableSweep = True
                                trueFound = True
                            End If
                            If strName = "EnableProperties" Then
                                myEnablePropertiesAddin = True
                                trueFound = True
                            End If
                            If strName = "EnableCopyProps" Then
                                myEnableCopyProps = True
                                trueFound = True
                            End If
                            If strName = "EnableImportExportDXF" Then
                                myEnableImportExportDXF = True
                                trueFound = True
                            End If
                        End If
                    End If
                End If
            End While
            ' The reader is closed only when the loop finishes without an exception.
            myStreamReader.Close()
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
        Return trueFound

    End Function

    ''' <summary>
    ''' Reads the value named "SolidWorks" from HKEY_LOCAL_MACHINE with read-only access. When the
    ''' key is missing, swKey is Nothing, and the exception goes to the Catch branch instead of
    ''' returning a serial.
    ''' </summary>
    Public Function GetSerialNumber() As String
        Dim strSerialNumber As String = ""
        Dim swKey As RegistryKey
        Dim myValue As String

        Try
            swKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\SolidWorks\\Licenses\\Serial Numbers", False)
            strSerialNumber = swKey.GetValue("SolidWorks")
            swKey.Close()
        Catch ex As Exception
            Return False
        End Try

        ' Spaces are removed so that differently formatted serials give the same key, for example
        ' "AB12 CD34" becomes "AB12CD34".
        Return Replace(strSerialNumber, " ", "")
    End Function
End Module
