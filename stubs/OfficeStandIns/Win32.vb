' Stand-in for the Windows calls the add-in makes that Mono cannot reach: User32's window longs,
' kernel32's profile sections, the VB run-time's ChDrive and Dir where they fail on a path with
' no drive, and its MkDir, whose error for an existing folder differs from Windows'. It lies in
' the add-in's own namespace, so the add-in's calls find it first.
Imports System.Text

Namespace OutlookArchivERAddin

    Public Module Win32StandIns

        Private ReadOnly dicWindowLongs As New Dictionary(Of String, Integer)

        ''' <summary>The value last set for the window, or 0.</summary>
        Public Function GetWindowLong(ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
            Dim intValue As Integer = 0
            dicWindowLongs.TryGetValue(hwnd & "/" & nIndex, intValue)
            Return intValue
        End Function

        ''' <summary>Keeps the value and gives back the previous one.</summary>
        Public Function SetWindowLong(ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
            SetWindowLong = GetWindowLong(hwnd, nIndex)
            dicWindowLongs(hwnd & "/" & nIndex) = dwNewLong
        End Function

        ''' <summary>Each line of the section, each ended by a null, then one more null. As Windows does,
        ''' the result is cut to nSize with two nulls at its end and nSize - 2 given back when it does
        ''' not fit; otherwise the count without the last null.</summary>
        Public Function GetPrivateProfileSection(ByVal lpAppName As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
            Dim sbSection As New StringBuilder
            Dim blnInSection As Boolean = False
            If File.Exists(lpFileName) Then
                For Each strLine As String In File.ReadAllLines(lpFileName)
                    strLine = strLine.Trim()
                    If strLine.StartsWith("[") And strLine.EndsWith("]") Then
                        blnInSection = String.Compare(strLine.Substring(1, strLine.Length - 2).Trim(), lpAppName, True) = 0
                    ElseIf blnInSection And strLine <> "" And Not strLine.StartsWith(";") Then
                        sbSection.Append(strLine).Append(vbNullChar)
                    End If
                Next
            End If
            Return ToBuffer(sbSection, lpReturnedString, nSize)
        End Function

        ''' <summary>The names of all sections, in the same form as GetPrivateProfileSection.</summary>
        Public Function GetPrivateProfileSectionNames(ByRef lpszReturnBuffer As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
            Dim sbNames As New StringBuilder
            If File.Exists(lpFileName) Then
                For Each strLine As String In File.ReadAllLines(lpFileName)
                    strLine = strLine.Trim()
                    If strLine.StartsWith("[") And strLine.EndsWith("]") Then sbNames.Append(strLine.Substring(1, strLine.Length - 2).Trim()).Append(vbNullChar)
                Next
            End If
            Return ToBuffer(sbNames, lpszReturnBuffer, nSize)
        End Function

        Private Function ToBuffer(ByVal sbList As StringBuilder, ByRef strBuffer As String, ByVal nSize As Integer) As Integer
            If sbList.Length + 1 > nSize Then
                strBuffer = sbList.ToString(0, nSize - 2) & vbNullChar & vbNullChar
                Return nSize - 2
            End If
            strBuffer = (sbList.ToString() & vbNullChar).PadRight(nSize)
            Return sbList.Length
        End Function

        ''' <summary>A path with no drive letter keeps the current drive; others go to the run-time.</summary>
        Public Sub ChDrive(ByVal Drive As String)
            If Drive.Length < 2 OrElse Drive.Substring(1, 1) <> ":" Then Exit Sub
            FileSystem.ChDrive(Drive)
        End Sub

        ''' <summary>"folder\." names an existing folder itself; others go to the run-time.</summary>
        Public Function Dir(ByVal PathName As String, Optional ByVal Attributes As FileAttribute = FileAttribute.Normal) As String
            If PathName.EndsWith("\.") AndAlso Directory.Exists(PathName.Substring(0, PathName.Length - 2)) Then Return "."
            Return FileSystem.Dir(PathName, Attributes)
        End Function

        ''' <summary>A folder that already exists raises error 75, as Windows' run-time does; others go to the run-time.</summary>
        Public Sub MkDir(ByVal Path As String)
            If Directory.Exists(Path) Then Err.Raise(75)
            FileSystem.MkDir(Path)
        End Sub

    End Module

End Namespace
