Imports Microsoft.Win32

Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security
Imports System.Security.Cryptography
Imports System.Math
Imports System.Collections.Generic
Imports BrariRio.CryptFns
Imports BrariRio.FileFns

Imports System
Imports System.IO
Imports System.IO.Path

Imports System.Xml.Serialization


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Trims, maps quotes to apostrophes and filesystem-illegal characters to spaces, collapses
    ''' space runs, applies the optional strip and blank lists, then drops one trailing period.
    ''' </summary>
    Public Function CleanName(ByVal aa As String) As String

        Dim zz As String
        Dim a As Long
        Dim b As String
        zz = aa.Trim

        For a = zz.Length To 1 Step -1
            Select Case Mid(zz, a, 1)
                ' A plain double quote matches this Case first, so it becomes an apostrophe even
                ' though the next Case lists it too.
                Case """", Chr(147), Chr(148) ' various double quote characters
                    Mid(zz, a, 1) = "'"
                Case "\", "/", ":", "*", "?", """", "<", ">", vbTab, vbCrLf, vbLf, vbCr, """, """  ' invalid characters for a filesystem file or directory
                    Mid(zz, a, 1) = " "
                Case Else
            End Select
        Next a

        ' Trims spaces the replacements left at the ends, so "\Inbox" becomes " Inbox" and then
        ' "Inbox".
        zz = zz.Trim

        If InStr(zz, "  ") > 0 Then
            ' Walks backwards so a removal never shifts positions still to be visited; three
            ' spaces collapse to one over two steps.
            For a = zz.Length - 1 To 1 Step -1
                If Mid(zz, a, 2) = "  " Then
                    ' Remove(a) keeps the first a characters and Mid from a + 2 skips the second
                    ' space.
                    zz = zz.Remove(a) & Mid(zz, a + 2)
                End If
            Next a
        End If

        ' Errors in either list loop are ignored, and a list whose bounds cannot be read is
        ' skipped.
        On Error Resume Next
        Err.Clear()

        If Not arrInvalidCharsStrip Is Nothing Then

            a = UBound(arrInvalidCharsStrip)
            If Err.Number = 0 Then
                For i As Integer = LBound(arrInvalidCharsStrip) To UBound(arrInvalidCharsStrip)
                    zz = Replace(zz, arrInvalidCharsStrip(i), "")
                Next
            End If

        End If
        Err.Clear()
        If Not arrInvalidCharsBlank Is Nothing Then

            a = UBound(arrInvalidCharsBlank)
            If Err.Number = 0 Then
                For i As Integer = LBound(arrInvalidCharsBlank) To UBound(arrInvalidCharsBlank)
                    zz = Replace(zz, arrInvalidCharsBlank(i), " ")
                Next
            End If

        End If
        On Error GoTo 0
        ' ad-hoc cleanups
        If zz.EndsWith(".") Then
            Dim sz As Integer
            sz = zz.Length - 1
            b = zz.Remove(sz)
            CleanName = b
        Else
            CleanName = zz
        End If
    End Function

    ''' <summary>
    ''' Backslash and colon are kept so drive and folder separators survive; spaces are not
    ''' collapsed or trimmed afterwards.
    ''' </summary>
    Public Function CleanPath(ByVal aa As String) As String
        Dim zz As String
        Dim b As Long
        Dim a As String
        zz = Trim(aa)
        a = ""
        For b = Len(zz) To 1 Step -1
            a = Mid(zz, b, 1)
            Select Case a
                Case Is = "/", "*", "?", """", "<", ">", vbTab, vbCrLf, vbLf, vbCr
                    Mid(zz, b, 1) = " "
                Case Else
                    ' Do Nothing
            End Select
        Next
        CleanPath = zz
    End Function
End Class
