Option Strict Off
Option Explicit On 

Imports System
Imports System.IO
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.Xml
Imports Microsoft.Win32

Module modArchivER
    Public _AppOutlook As Outlook.Application
    Public oNameSpc As Outlook.NameSpace
    Public OutLookVersion As Long
    Public oCDO As MAPI.Session

    Public bolAuthorized As Boolean = False
    Public Const CALLEMEX_AUTHORIZATION_KEY As String = "YOUR_AUTHORIZATION_KEY"
    Public objITWCrypto As New BrariRio.PrilaVoEncryption.Crypto
    Public strAppName As String

    Public intMaxItems As Long = -1
    Public dteValidFrom As Date = Date.FromBinary(0)
    Public dteValidThru As Date = Date.FromBinary(0)
    Public objXMLVerification As New System.Xml.XmlDocument
    Public objXMLVerificationRoot As System.Xml.XmlNode

    Private ERROR_FILE_NOT_FOUND As Integer = 2
    Private ERROR_ACCESS_DENIED As Integer = 5
    Public boldebug As Boolean = False

    Public Declare Function GetTickCount Lib "kernel32" () As Long
    Enum OlBodyFormat2
        olFormatUnspecified = 0
        olFormatPlain = 1
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

    Public Function RemNull(ByVal Instring As String) As String

        On Error Resume Next

        Dim RetVal As Long

        RetVal = InStr(Instring, Chr(0))

        If RetVal > 0 Then
            RemNull = Left$(Instring, RetVal - 1)
        Else
            RemNull = Instring
        End If

    End Function

    ''' <summary>
    ''' Looks for a switch named strArg in the process command line, matched case-insensitively. If
    ''' found, it returns True, and for a name-and-value switch it puts the value in varItem. For
    ''' example, with the command line "/user bob /v", GetArg("user", x) sets x to "bob", and
    ''' GetArg("v", x) returns True while leaving x unchanged.
    ''' </summary>
    Public Function GetArg(ByVal strArg As String, ByRef varItem As String, Optional ByVal strSplitChar As String = "/") As Boolean

        Dim strArgs() As String, strTmp() As String
        Dim intTmp As Integer, intPos As Long

        GetArg = False

        ' Command$ holds only the arguments, not the program path. Splitting "/user bob /v" on "/"
        ' gives "", "user bob " and "v"; the empty first piece is skipped by the Trim test below.
        strArgs = Split(Command$, strSplitChar)

        For intTmp = LBound(strArgs) To UBound(strArgs)
            If Trim(strArgs(intTmp)) <> "" Then

                strArgs(intTmp) = Trim(strArgs(intTmp))

                ' Within a piece, the text before the first space is the switch name and
                ' everything after it is the value, so "ad C:\a b" gives the name "ad" and the
                ' value "C:\a b".
                intPos = InStr(strArgs(intTmp), " ")

                If intPos > 0 Then
                    ReDim strTmp(1)
                    strTmp(0) = Left(strArgs(intTmp), intPos - 1)
                    strTmp(1) = Mid(strArgs(intTmp), intPos + 1)
                    ' This test is case-sensitive. Only an exact "ad" name has its backslashes
                    ' turned into forward slashes, before the name comparison below.
                    If strTmp(0) = "ad" Then
                        strTmp(1) = Replace(strTmp(1), "\", "/")
                    End If

                    If LCase(strTmp(0)) = LCase(strArg) Then
                        GetArg = True
                        varItem = strTmp(1)
                        ' Only the first character is checked for a double quote. When it is one,
                        ' the last character is dropped as well, so a value of "C:\x" (quotes
                        ' included) becomes C:\x without them.
                        If Left(varItem, 1) = Chr(34) Then
                            varItem = Mid(varItem, 2)
                            varItem = Left(varItem, Len(varItem) - 1)
                        End If
                        Exit Function
                    End If

                Else

                    ' A piece with no space is a bare flag. A match sets True but does not exit,
                    ' and varItem is left as the caller passed it.
                    If LCase(strArgs(intTmp)) = LCase(strArg) Then
                        GetArg = True
                    End If

                End If

            End If
        Next

    End Function

    ''' <summary>
    ''' Launches strExe with strParms and returns the new process Id. When a Win32Exception is
    ''' caught, the function value is never assigned, so the result is 0. Only the file-not-found
    ''' and access-denied codes show a message. Other exception types are not caught and reach the
    ''' caller.
    ''' </summary>
    Function MyStart(ByVal strExe As String, ByVal strParms As String) As Long

        Dim myProcess As New Process
        Try

            myProcess.StartInfo.FileName = strExe
            myProcess.StartInfo.Arguments = strParms
            myProcess.StartInfo.Verb = "open"
            myProcess.StartInfo.CreateNoWindow = False
            myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            myProcess.Start()
            MyStart = myProcess.Id

        Catch e As Win32Exception

            If e.NativeErrorCode = ERROR_FILE_NOT_FOUND Then
                MsgBox(e.Message + ". Check the path.")
            ElseIf e.NativeErrorCode = ERROR_ACCESS_DENIED Then
                MsgBox(e.Message + ". You do not have permission to print this file.")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Takes the encrypted registration text from strAuthorizationCode, or from the registry when
    ''' none is given. It decrypts the text, reads its XML fields into vAuthItems and checks them.
    ''' The outcome is stored in bolAuthorized, intMaxItems, dteValidFrom and dteValidThru for the
    ''' rest of the add-in, and bolAuthorized is also returned.
    ''' </summary>
    Public Function VerifyAuthorization(Optional ByVal strAuthorizationCode As String = "") As Boolean
        Dim intVal As Integer
        Dim vAuthItems(13) As String
        Dim strTextToDecrypt As String
        Dim strRegValue As String

        ' In debug mode a sample record is built that is valid from now for 90 days and allows 100
        ' items. It is encrypted and saved, so the registry read below finds it when no code is
        ' passed in.
        If boldebug Then
            objXMLVerification.LoadXml("<Authorization></Authorization>")
            objXMLVerificationRoot = objXMLVerification.DocumentElement

            Dim objXMLElement As XmlElement

            objXMLElement = objXMLVerification.CreateElement("Name")
            objXMLElement.InnerText = "John Doe"
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("OrderId")
            objXMLElement.InnerText = "123456789"
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("Company")
            objXMLElement.InnerText = "Example Company"
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("Address")
            objXMLElement.InnerText = "100 Main Street"
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("City")
            objXMLElement.InnerText = "Anytown"
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("State")
            objXMLElement.InnerText = "XX"
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("ZIP")
            objXMLElement.InnerText = "00000"
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("EMail")
            objXMLElement.InnerText = "john.doe@mail.example"
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("Phone")
            objXMLElement.InnerText = "555-555-0100"
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("CALLEMEXApp")
            objXMLElement.InnerText = "ArchivER"
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("CALLEMEXVersion")
            objXMLElement.InnerText = "3.0.*.*"
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("MaxItems")
            objXMLElement.InnerText = "100"
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("ValidFrom")
            objXMLElement.InnerText = CStr(Date.Now)
            objXMLVerificationRoot.AppendChild(objXMLElement)

            objXMLElement = objXMLVerification.CreateElement("ValidThru")
            objXMLElement.InnerText = CStr(Date.Now.AddDays(90))
            objXMLVerificationRoot.AppendChild(objXMLElement)

            ' SaveSetting writes under the per-user VB and VBA Program Settings key, using
            ' strAppName\Settings, which is the same place the GetSetting call below reads from.
            SaveSetting(strAppName, "Settings", "Registration", objITWCrypto.Encrypt(objXMLVerification.InnerXml, CALLEMEX_AUTHORIZATION_KEY, "").ToString)
        End If

        'Get Key from Registry
        If strAuthorizationCode = "" Then
            strRegValue = GetSetting(strAppName, "Settings", "Registration", "")
        Else
            strRegValue = strAuthorizationCode
        End If

        ' When both the code and the registry value are empty, nothing below runs. bolAuthorized
        ' and intMaxItems then keep their earlier values, which on a first call are False and -1.
        If strRegValue <> "" Then 'key is not blank

            Try
                strTextToDecrypt = objITWCrypto.Decrypt(strRegValue, CALLEMEX_AUTHORIZATION_KEY, "")
                ' An empty decryption result also leaves all state unchanged.
                If strTextToDecrypt <> "" Then
                    objXMLVerification.LoadXml(strTextToDecrypt)
                    ' Each lookup below finds a child element by name. A missing element gives
                    ' Nothing, so its InnerXml call throws and control goes to the Catch.
                    objXMLVerificationRoot = objXMLVerification.FirstChild
                    vAuthItems(0) = objXMLVerificationRoot("Name").InnerXml
                    vAuthItems(1) = objXMLVerificationRoot("OrderId").InnerXml
                    vAuthItems(2) = objXMLVerificationRoot("Company").InnerXml
                    vAuthItems(3) = objXMLVerificationRoot("Address").InnerXml
                    vAuthItems(4) = objXMLVerificationRoot("City").InnerXml
                    vAuthItems(5) = objXMLVerificationRoot("State").InnerXml
                    vAuthItems(6) = objXMLVerificationRoot("ZIP").InnerXml
                    vAuthItems(7) = objXMLVerificationRoot("EMail").InnerXml
                    vAuthItems(8) = objXMLVerificationRoot("Phone").InnerXml

                    vAuthItems(9) = objXMLVerificationRoot("CALLEMEXApp").InnerXml
                    vAuthItems(10) = objXMLVerificationRoot("CALLEMEXVersion").InnerXml
                    vAuthItems(11) = objXMLVerificationRoot("MaxItems").InnerXml
                    vAuthItems(12) = objXMLVerificationRoot("ValidFrom").InnerXml
                    vAuthItems(13) = objXMLVerificationRoot("ValidThru").InnerXml

                    'Verify all variables are valid

                    bolAuthorized = True 'assume that all will be OK

                    ' Only items 0 to 10 must be non-empty, which covers everything from Name
                    ' through CALLEMEXVersion. MaxItems, ValidFrom and ValidThru may be blank.
                    For intVal = 0 To 10
                        If vAuthItems(intVal) = "" Then
                            bolAuthorized = False
                            Exit For
                        End If
                    Next

                    If bolAuthorized Then bolAuthorized = (vAuthItems(9) = "ArchivER") And My.Application.Info.Version.ToString() Like vAuthItems(10)

                    If bolAuthorized Then
                        ' With both dates present, the check is an inclusive window. With only
                        ' ValidThru, only expiry is checked. With neither, or with only ValidFrom,
                        ' no date check is made and the record stays authorized.
                        If IsDate(vAuthItems(12)) And IsDate(vAuthItems(13)) Then
                            'both dates are present
                            dteValidFrom = CDate(vAuthItems(12))
                            dteValidThru = CDate(vAuthItems(13))
                            bolAuthorized = Now >= CDate(vAuthItems(12)) And Now <= CDate(vAuthItems(13))
                        ElseIf IsDate(vAuthItems(13)) Then
                            bolAuthorized = Now <= CDate(vAuthItems(13))
                            dteValidThru = CDate(vAuthItems(13))
                        End If
                    End If

                    If bolAuthorized Then
                        ' If the record is authorized but MaxItems is blank or not numeric,
                        ' intMaxItems keeps its previous value, which is -1 on a first call.
                        If IsNumeric(vAuthItems(11)) Then 'number of maximum items for archival
                            intMaxItems = CLng(vAuthItems(11))
                        End If
                    Else
                        intMaxItems = 20
                    End If

                End If
            Catch ex As Exception
                ' Any failure ends unauthorized with a limit of 20 items. This covers a decryption
                ' error, malformed XML and a missing element.
                bolAuthorized = False
                intMaxItems = 20
                MsgBox("Error decrypting key: " & strRegValue & ControlChars.CrLf & ControlChars.CrLf & "Error: " & ex.Message, MsgBoxStyle.Exclamation)
            End Try

        End If

        ' Because this returns the module flag, a call with no code and no registry value returns
        ' whatever an earlier call left in it.
        VerifyAuthorization = bolAuthorized 'bool

    End Function

End Module
