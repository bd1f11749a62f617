''' <summary>
''' Every Windows call here uses the ANSI ("A") entry point.
''' </summary>
Module modINIFunctions

    'INI/PrivateProfileString Function Constants
    'INI File Structure
    Public Const cPKeyDiv As String = "="

    'Windows API Functions

    'Retrieves an integer associated with a key in the specified section of the WIN.INI file.
    Public Declare Function GetProfileInt Lib "kernel32" Alias "GetProfileIntA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal nDefault As Integer) As Integer
    'Retrieves all the keys and values for the specified section of the WIN.INI file.
    Public Declare Function GetProfileSection Lib "kernel32" Alias "GetProfileSectionA" (ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Integer) As Integer
    'Retrieves the string associated with a key in the specified section of the WIN.INI file.
    Public Declare Function GetProfileString Lib "kernel32" Alias "GetProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer) As Integer
    'Retrieves an integer associated with a key in the specified section of the specified private initialization file.
    Public Declare Function GetPrivateProfileInt Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
    'GetPrivateProfileSection (all the keys and values of a section of a private initialization file) and
    'GetPrivateProfileSectionNames (its section names) come from the Win32 stand-in.
    'Retrieves the string associated with a key in the specified section of the specified private initialization file.
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    'Copies a string into the specified section of a private initialization file.
    Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    'Copies a string into the specified section of the specified private initialization file.
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    'Copies a string into the specified section of the WIN.INI file.
    Declare Function WriteProfileSection Lib "kernel32" Alias "WriteProfileSectionA" (ByVal lpAppName As String, ByVal lpString As String) As Integer
    'Copies a string to the WIN.INI file.
    Declare Function WriteProfileString Lib "kernel32" Alias "WriteProfileStringA" (ByVal lpszSection As String, ByVal lpszKeyName As String, ByVal lpszString As String) As Integer


    'API for Moving WinAPI INI Calls to the Registry
    Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Declare Function GetCurrentDirectory Lib "kernel32" Alias "GetCurrentDirectoryA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    Declare Function GetTempPath Lib "kernel32" Alias "GetTempPathA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    Declare Function GetTempFileName Lib "kernel32" Alias "GetTempFileNameA" (ByVal lpszPath As String, ByVal lpPrefixString As String, ByVal wUnique As Integer, ByVal lpTempFileName As String) As Integer


    ''' <summary>
    ''' A null key name makes WritePrivateProfileString remove the whole AppName section from
    ''' ININame. Returns nonzero on success, 0 on failure.
    ''' </summary>
    Public Function DeletePrivateProfileSection(ByVal AppName As String, ByVal ININame As String) As Integer
        Dim keystr As String
        Dim appstr As String
        Dim retint As Integer

        appstr = vbNullString
        keystr = vbNullString
        retint = WritePrivateProfileString(AppName, appstr, keystr, ININame)
        DeletePrivateProfileSection = retint

    End Function


    ''' <summary>
    ''' A null value removes just KeyName from the section; the other keys stay.
    ''' </summary>
    Public Function DeletePrivateProfileString(ByVal AppName As String, ByVal KeyName As String, ByVal ININame As String) As Integer
        Dim str1 As String
        Dim myinteger As Integer

        str1 = vbNullString
        myinteger = WritePrivateProfileString(AppName, KeyName, str1, ININame)
        DeletePrivateProfileString = myinteger

    End Function


    ''' <summary>
    ''' Three modes, chosen by passing "NULL" (any case) or vbNullChar. Both null lists the section
    ''' names; a null key lists the keys of AppName; otherwise the value of KeyName is read, with
    ''' DefaultValue when it is missing. Lists come back with a null between entries.
    ''' </summary>
    Public Function GetPKeyString(ByVal AppName As String, ByVal KeyName As String, _
                                    ByVal DefaultValue As String, ByVal LocalFileName As String) As String

        'Function uses windows API
        'A basic no-frills function

        'Standard Call to WinAPI GetPrivateProfileString
        Dim outstr As String
        Dim lenStr As Integer
        Dim StrReturn As Integer

        Dim lengthstep As Long
        lengthstep = 1024

        lenStr = lengthstep
        outstr = Space(lenStr)

        If UCase(KeyName) = "NULL" Or KeyName = vbNullChar Then
            'Request Key in Specified AppName
            If (UCase(AppName) = "NULL") Or (AppName = vbNullChar) Then
                'Return List of AppName Entries (Section Names)
                StrReturn = GetPrivateProfileString(vbNullString, vbNullString, DefaultValue, outstr, lenStr, LocalFileName)

                'If property string has more data, then re-read value using a bigger buffer
                If StrReturn = lenStr - 2 Then
                    ' Windows reports nSize - 2 when a list was cut short. Each retry adds 1024
                    ' characters, so the buffer runs 1024, 2048, 3072 and so on until the result
                    ' fits.
                    Do While ((StrReturn = lenStr - 2) And (Right(outstr, 2) = vbNullChar & vbNullChar))
                        ' Make the return string larger
                        lengthstep = lengthstep + 1024
                        outstr = Space(lengthstep)
                        lenStr = lengthstep
                        StrReturn = GetPrivateProfileString(vbNullString, vbNullString, DefaultValue, outstr, lengthstep, LocalFileName)
                    Loop
                End If
            Else
                'Return List of Keys for Specified Section
                StrReturn = GetPrivateProfileString(AppName, vbNullString, DefaultValue, outstr, lenStr, LocalFileName)

                'If property string has more data, then re-read value using a bigger buffer
                If StrReturn = lenStr - 2 Then
                    Do While ((StrReturn = lenStr - 2) And (Right(outstr, 2) = vbNullChar & vbNullChar))
                        ' Make the return string larger
                        lengthstep = lengthstep + 1024
                        outstr = Space(lengthstep)
                        lenStr = lengthstep
                        StrReturn = GetPrivateProfileString(AppName, vbNullString, DefaultValue, outstr, lengthstep, LocalFileName)
                    Loop
                End If
            End If
        Else
            'Request Value of Specified Key
            StrReturn = GetPrivateProfileString(AppName, KeyName, DefaultValue, outstr, lenStr, LocalFileName)

            'If property string has more data, then re-read value using a bigger buffer
            If StrReturn = lenStr - 1 Then
                ' A cut single value is reported as nSize - 1 and ends in one null, so only one is
                ' checked here.
                Do While ((StrReturn = lenStr - 1) And (Right(outstr, 1) = vbNullChar))
                    ' Make the return string larger
                    lengthstep = lengthstep + 1024
                    outstr = Space(lengthstep)
                    lenStr = lengthstep
                    StrReturn = GetPrivateProfileString(AppName, KeyName, DefaultValue, outstr, lengthstep, LocalFileName)
                Loop
            End If
        End If

        ' StrReturn excludes the final terminator; the nulls separating list entries stay in the
        ' result.
        GetPKeyString = Left(outstr, StrReturn)

    End Function


    ''' <summary>
    ''' Looks up a key in a block of "key=value" lines separated by CRLF. Empty lines are skipped,
    ''' the key compare ignores case but not spaces, the first match wins, and strDefaultValue comes
    ''' back when nothing matches.
    ''' </summary>
    Public Function GetPKeyStringFromBlock(ByVal strKeyName As String, ByVal strDefaultValue As String, ByVal strStringBlock As String) As String

        Dim strArrayStringBlock() As String
        Dim strArrayKeyValue() As String

        'Parse INI String Into String Array
        strArrayStringBlock = Split(strStringBlock, vbCrLf)

        Dim xFor As Long
        For xFor = 0 To UBound(strArrayStringBlock)
            'Check for Empty Lines

            If Not strArrayStringBlock(xFor) = "" Then
                'Split Up Each Line, Check if Item Is Key Value
                'If Key is a Match, Return Key Value
                'Else Return Default Value
                strArrayKeyValue = Split(strArrayStringBlock(xFor), cPKeyDiv, 2)
                ' Splitting at the first "=" only keeps the rest of the line as the value: "a=b=c"
                ' yields "b=c" for key "a". A line with no "=" holds no value and is passed over.
                If UBound(strArrayKeyValue) > 0 And LCase(strKeyName) = LCase(strArrayKeyValue(0)) Then
                    'Key Value Match
                    GetPKeyStringFromBlock = strArrayKeyValue(1)
                    Exit Function
                End If
            End If
        Next xFor
        GetPKeyStringFromBlock = strDefaultValue
    End Function


    ''' <summary>
    ''' Reads a WIN.INI section as null-separated "key=value" lines. Only "NULL" (any case) is
    ''' passed on as a null section name; vbNullChar is not treated specially.
    ''' </summary>
    Public Function GetKeySection(ByVal AppName As String) As String

        'Function uses windows API
        'A basic no-frills function

        'Standard Call to WinAPI GetProfileSection
        Dim outstr As String
        Dim lenStr As Integer
        Dim StrReturn As Integer

        Dim lengthstep As Long
        lengthstep = 1024

        lenStr = lengthstep
        outstr = Space(lenStr)

        If (UCase(AppName) = "NULL") Then
            StrReturn = GetProfileSection(vbNullString, outstr, lenStr)

            'If property string has more data, then re-read value using a bigger buffer
            If StrReturn = lenStr - 2 Then
                Do While ((StrReturn = lenStr - 2) And (Right(outstr, 2) = vbNullChar & vbNullChar))
                    ' Make the return string larger
                    lengthstep = lengthstep + 1024
                    outstr = Space(lengthstep)
                    lenStr = lengthstep
                    StrReturn = GetProfileSection(vbNullString, outstr, lengthstep)
                Loop
            End If
        Else
            'Return List of Keys for Specified Section
            StrReturn = GetProfileSection(AppName, outstr, lenStr)

            'If property string has more data, then re-read value using a bigger buffer
            If StrReturn = lenStr - 2 Then
                Do While ((StrReturn = lenStr - 2) And (Right(outstr, 2) = vbNullChar & vbNullChar))
                    ' Make the return string larger
                    lengthstep = lengthstep + 1024
                    outstr = Space(lengthstep)
                    lenStr = lengthstep
                    StrReturn = GetProfileSection(AppName, outstr, lengthstep)
                Loop
            End If
        End If
        GetKeySection = Left(outstr, StrReturn)

    End Function


    ''' <summary>
    ''' Returns all section names of LocalFileName when AppName is "NULL", empty or vbNullChar, else
    ''' every "key=value" line of that section, null-separated. lengthstep is an Integer here,
    ''' unlike the Long in the other readers.
    ''' </summary>
    Public Function GetPKeySection(ByVal AppName As String, ByVal LocalFileName As String) As String
        Dim outstr As String
        Dim lenStr As Integer
        Dim StrReturn As Integer

        Dim lengthstep As Integer ' if the buffer is too small, the required data exceeds
        ' the buffer
        lengthstep = 1024
        lenStr = lengthstep
        outstr = Space(lenStr)

        If (UCase(AppName) = "NULL") Or (AppName = "") Or (AppName = vbNullChar) Then
            StrReturn = GetPrivateProfileSectionNames(outstr, lenStr, LocalFileName)

            ' if the property string has more data, then reread the value
            ' except with a bigger buffer this time
            If StrReturn = lenStr - 2 Then
                ' Both calls report nSize - 2 when the buffer was too small, which starts another
                ' pass 1024 characters larger.
                Do While ((StrReturn = lenStr - 2) And (Microsoft.VisualBasic.Right(outstr, 2) = vbNullChar & vbNullChar))
                    ' Make the return string larger
                    lengthstep = lengthstep + 1024
                    outstr = Space(lengthstep)
                    lenStr = lengthstep
                    StrReturn = GetPrivateProfileSectionNames(outstr, lenStr, LocalFileName)
                Loop
            End If
        Else

            StrReturn = GetPrivateProfileSection(AppName, outstr, lenStr, LocalFileName)

            ' if the property string has more data, then reread the value
            ' except with a bigger buffer this time
            If StrReturn = lenStr - 2 Then
                Do While ((StrReturn = lenStr - 2) And (Microsoft.VisualBasic.Right(outstr, 2) = vbNullChar & vbNullChar))
                    ' Make the return string larger
                    lengthstep = lengthstep + 1024
                    outstr = Space(lengthstep)
                    lenStr = lengthstep
                    StrReturn = GetPrivateProfileSection(AppName, outstr, lenStr, LocalFileName)
                Loop
            End If
        End If

        GetPKeySection = Microsoft.VisualBasic.Left(outstr, StrReturn)

    End Function


    ''' <summary>
    ''' Same three modes as GetPKeyString, but read from WIN.INI, and only "NULL" (any case) selects
    ''' a list.
    ''' </summary>
    Public Function GetSysKeyString(ByVal AppName As String, ByVal KeyName As String, _
                                    ByVal DefaultValue As String) As String

        'Function uses windows API
        'A basic no-frills function

        'Standard Call to WinAPI GetProfileString
        Dim outstr As String
        Dim lenStr As Integer
        Dim StrReturn As Integer

        Dim lengthstep As Long
        lengthstep = 1024

        lenStr = lengthstep
        outstr = Space(lenStr)

        If UCase(KeyName) = "NULL" Then
            'Request Key in Specified AppName
            If (UCase(AppName) = "NULL") Then
                'Return List of AppName Entries (Section Names)
                StrReturn = GetProfileString(vbNullString, vbNullString, DefaultValue, outstr, lenStr)

                'If property string has more data, then re-read value using a bigger buffer
                If StrReturn = lenStr - 2 Then
                    Do While ((StrReturn = lenStr - 2) And (Right(outstr, 2) = vbNullChar & vbNullChar))
                        ' Make the return string larger
                        lengthstep = lengthstep + 1024
                        outstr = Space(lengthstep)
                        lenStr = lengthstep
                        StrReturn = GetProfileString(vbNullString, vbNullString, DefaultValue, outstr, lengthstep)
                    Loop
                End If
            Else
                'Return List of Keys for Specified Section
                StrReturn = GetProfileString(AppName, vbNullString, DefaultValue, outstr, lenStr)

                'If property string has more data, then re-read value using a bigger buffer
                If StrReturn = lenStr - 2 Then
                    Do While ((StrReturn = lenStr - 2) And (Right(outstr, 2) = vbNullChar & vbNullChar))
                        ' Make the return string larger
                        lengthstep = lengthstep + 1024
                        outstr = Space(lengthstep)
                        lenStr = lengthstep
                        StrReturn = GetProfileString(AppName, vbNullString, DefaultValue, outstr, lengthstep)
                    Loop
                End If
            End If
        Else
            'Request Value of Specified Key
            StrReturn = GetProfileString(AppName, KeyName, DefaultValue, outstr, lenStr)

            'If property string has more data, then re-read value using a bigger buffer
            If StrReturn = lenStr - 1 Then
                Do While ((StrReturn = lenStr - 1) And (Right(outstr, 1) = vbNullChar))
                    ' Make the return string larger
                    lengthstep = lengthstep + 1024
                    outstr = Space(lengthstep)
                    lenStr = lengthstep
                    StrReturn = GetProfileString(AppName, KeyName, DefaultValue, outstr, lengthstep)
                Loop
            End If
        End If

        GetSysKeyString = Left(outstr, StrReturn)

    End Function


    ''' <summary>
    ''' The buffer starts as 255 nulls, so the path ends at the first null left after the call.
    ''' </summary>
    Function WindowsPath() As String
        'Function to Return Windows Installation Path
        'Example Return Value: C:\WINDOWS

        Dim mystring As String, myint As Long

        mystring = StrDup(255, Chr(0))
        myint = GetWindowsDirectory(mystring, Len(mystring))
        WindowsPath = Mid(mystring, 1, InStr(mystring, Chr(0)) - 1)

    End Function

    ''' <summary>
    ''' Same approach as WindowsPath, with String.Remove cutting the buffer at its first null.
    ''' </summary>
    Function WindowsSystemPath() As String
        'Function to Return Windows System Installation Path
        'Example Return Value: C:\WINDOWS\SYSTEM  

        Dim mystring As String, myint As Long

        'Populate cstring variable
        mystring = StrDup(255, Chr(0))
        myint = GetSystemDirectory(mystring, Len(mystring))
        'Return Value
        WindowsSystemPath = mystring.Remove(mystring.IndexOf(Chr(0)))
    End Function


    ''' <summary>
    ''' Returns the drive part of the current directory: "C:\Work" gives "C:", "\\srv\shr\dir" gives
    ''' "\\srv\shr". Any other form leaves mytemp at 0 and yields "".
    ''' </summary>
    Public Function GetCurrentDrive() As String

        Dim mystring As String, myint As Long, mytemp As Integer
        'Get Current Directory Including Drive and Path
        mystring = Space(256)
        myint = GetCurrentDirectory(256, mystring)

        ' do additional cleanup of return value but all but the drive letter
        If Mid$(mystring, 2, 1) = ":" Then
            mytemp = 2
        ElseIf Mid$(mystring, 2, 1) = "\" Then  ' NetWare format \\Server\Volume\Directory
            mytemp = InStr(3, mystring, "\")  ' search for second backslash marking the volume
            mytemp = InStr(mytemp + 1, mystring, "\") - 1  ' search one more time for the end of the volume
        End If

        ' mytemp is a count of characters to keep, since String.Remove takes a zero-based start:
        ' Remove(2) keeps "C:".
        GetCurrentDrive = mystring.Remove(mytemp)

    End Function


End Module
