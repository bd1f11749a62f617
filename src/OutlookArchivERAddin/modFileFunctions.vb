''' <summary>
''' Helpers that create a directory tree and split a path string into its folder, file name, base
''' name and extension. CreatePath walks the path one backslash at a time and makes each level in
''' turn. It switches the current drive while it works and puts it back on both success and failure.
''' The other functions only do string searches and never touch the disk.
''' </summary>
Module modFileFunctions

    Function CreatePath(ByVal DestPath As String) As Integer

        'function checks for existing path, creates path tree if required
        'Usage:
        '	success_flag = CreatePath(PathName)
        '
        '	Function Returns: 0 -> Path Creation Failed
        '				 -1 -> Path Creation Succeeded or Path Already Exists

        Dim i As Integer, j As Integer
        Dim ChkPath As String
        Dim CurrentDrive As String


        ' The trailing backslash makes sure the loop below also reaches the last folder, because
        ' every level must end in a backslash.
        If Microsoft.VisualBasic.Right(DestPath, 1) <> "\" Then DestPath = DestPath & "\"
        On Error Resume Next
        CurrentDrive = CurDir()
        ' Keeps only the drive part, so "C:\Work" becomes "C:". Both exits use it to restore the
        ' drive.
        CurrentDrive = Microsoft.VisualBasic.Left(CurrentDrive, InStr(CurrentDrive, "\") - 1)

        If Microsoft.VisualBasic.Left(DestPath, 2) <> "\\" Then
            Err.Clear()
            ChDrive(DestPath)
            If Err.Number <> 0 Then
                GoTo CreatePathError
            End If
        End If

        ChDir("\")
        If Left(DestPath, 2) = "\\" Then
            i = 0
            ' In a UNC path the server and share cannot be created. For "\\srv\share\a\", j skips
            ' past both, so the first prefix tried is "\\srv\share\a".
            j = InStr(3, DestPath, "\")
            j = InStr(j + 1, DestPath, "\")
            j = InStr(j + 1, DestPath, "\")
        Else
            i = 3 ' to last backslash in drive spec.
            ' For "C:\a\b\", j is 5, so the first prefix tried is "C:\a".
            j = InStr(4, DestPath, "\")
        End If


        Do While j
            ChkPath = Microsoft.VisualBasic.Left(DestPath, j - 1)
            Err.Clear()
            MkDir(ChkPath)
            ' Any error other than 75 stops the loop. The Dir check then confirms that the prefix
            ' really exists as a folder.
            If Err.Number <> 0 And Err.Number <> 75 Then
                GoTo CreatePathError
            End If
            Err.Clear()
            If Dir(ChkPath & "\.", FileAttribute.Directory + FileAttribute.Hidden + FileAttribute.System) = "" Then
                GoTo CreatePathError
            End If
            i = j
            j = InStr(i + 1, DestPath, "\")
        Loop

        CreatePath = True
        ChDrive(CurrentDrive)
        Exit Function

CreatePathError:
        MsgBox("Error " & Err.Number & " - " & Err.Description & vbCrLf & vbCrLf & _
        "While Attempting to Create Directory " & DestPath & ".", MsgBoxStyle.Exclamation, "SETUP")
        ' The caller gets 0 here, while the success path returns True, which becomes -1 as an
        ' Integer.
        CreatePath = False
        ChDrive(CurrentDrive)
        On Error GoTo 0

    End Function

    Public Function FileExtensionOnly(ByVal inFile As String) As String

        Dim i As Long

        Dim sLoc As Integer
        sLoc = 0
        ' Only the last dot counts, so "a.b.txt" gives "txt".
        For i = Len(inFile) To 1 Step -1
            If Mid(inFile, i, 1) = "." Then
                sLoc = i
                Exit For
            End If
        Next i
        If sLoc = 0 Then
            FileExtensionOnly = ""
        Else
            FileExtensionOnly = Mid(inFile, sLoc + 1)
        End If

    End Function

    Public Function FileNameOnly(ByVal inFile As String) As String

        Dim sLoc As Integer
        ' "report.v2.msg" gives "report.v2", and a name with no dot is returned unchanged.
        sLoc = InStrRev(inFile, ".")
        If sLoc = 0 Then
            FileNameOnly = inFile
        Else
            FileNameOnly = Mid(inFile, 1, sLoc - 1)
        End If

    End Function

    Public Function FileOnly(ByVal inFile As String, Optional ByVal SepChar As String = "\") As String
        'On an input of a string like :
        '	"C:\COMMAND.COM"
        'Gets you out : 
        '	"COMMAND.COM"

        Dim sLoc As Integer, eLoc As Integer, startLoc As Integer

        sLoc = 1
        ' sLoc ends just past the last separator. For "C:\COMMAND.COM" it ends at 4.
        Do While (InStr(sLoc, inFile, SepChar) <> 0)
            sLoc = InStr(sLoc, inFile, SepChar)
            sLoc = sLoc + 1
        Loop

        ' The tab marks the end, so the Mid length runs from sLoc to the end of the input.
        inFile = inFile & vbTab
        eLoc = InStr(sLoc, inFile, vbTab)
        startLoc = sLoc
        sLoc = eLoc - startLoc
        FileOnly = Mid(inFile, startLoc, sLoc)

    End Function

    Public Function FilePathOnly(ByVal Fullpath As String, Optional ByVal SepChar As String = "\") As String

        Dim i As Integer

        i = InStrRev(Fullpath, SepChar)
        ' A separator at position 2 or earlier returns the input unchanged. "C:\x.txt" (separator
        ' at 3) gives "C:".
        If i > 2 Then
            Fullpath = Fullpath & " "
            FilePathOnly = Mid(Fullpath, 1, i - 1)
        Else
            FilePathOnly = Fullpath
        End If

    End Function

End Module
