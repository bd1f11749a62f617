' Both functions make text usable as file or folder names by overwriting disallowed characters in
' place and trimming. CleanName turns the double quote characters into apostrophes, blanks other
' forbidden characters, collapses runs of spaces, applies the form's arrInvalidCharsStrip and
' arrInvalidCharsBlank lists, and drops one trailing period. CleanPath blanks a smaller set and
' keeps backslash and colon, so drive and folder separators survive.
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


    Public Function CleanName(ByVal strName As String) As String

        Dim strClean As String
        Dim lngPos As Long
        strClean = strName.Trim

        ' Mid assignment swaps one character without changing the length, so every position stays
        ' valid during the backward walk.
        For lngPos = strClean.Length To 1 Step -1
            Select Case Mid(strClean, lngPos, 1)
                Case """", Chr(147), Chr(148) ' various double quote characters
                    Mid(strClean, lngPos, 1) = "'"
                Case "\", "/", ":", "*", "?", """", "<", ">", vbTab, vbCrLf, vbLf, vbCr, """, """  ' invalid characters for a filesystem file or directory
                    Mid(strClean, lngPos, 1) = " "
                Case Else
            End Select
        Next lngPos

        strClean = strClean.Trim

        If InStr(strClean, "  ") > 0 Then
            ' Scanning backwards removes one space per match, so a run shrinks to a single space:
            ' "a   b" loses the space at position 3 to give "a  b", then the one at position 2 to
            ' give "a b".
            For lngPos = strClean.Length - 1 To 1 Step -1
                If Mid(strClean, lngPos, 2) = "  " Then
                    ' Remove(lngPos) keeps the first lngPos characters and Mid from lngPos + 2 skips
                    ' the second space.
                    strClean = strClean.Remove(lngPos) & Mid(strClean, lngPos + 2)
                End If
            Next lngPos
        End If

        On Error Resume Next
        Err.Clear()

        If Not arrInvalidCharsStrip Is Nothing Then

            ' UBound serves as a probe: if it raises an error, Err.Number is nonzero and that list
            ' is skipped instead of stopping the method.
            lngPos = UBound(arrInvalidCharsStrip)
            If Err.Number = 0 Then
                For i As Integer = LBound(arrInvalidCharsStrip) To UBound(arrInvalidCharsStrip)
                    strClean = Replace(strClean, arrInvalidCharsStrip(i), "")
                Next
            End If

        End If
        Err.Clear()
        If Not arrInvalidCharsBlank Is Nothing Then

            lngPos = UBound(arrInvalidCharsBlank)
            If Err.Number = 0 Then
                For i As Integer = LBound(arrInvalidCharsBlank) To UBound(arrInvalidCharsBlank)
                    strClean = Replace(strClean, arrInvalidCharsBlank(i), " ")
                Next
            End If

        End If
        On Error GoTo 0
        ' ad-hoc cleanups
        If strClean.EndsWith(".") Then
            ' Only one final period is removed, so "Notes." becomes "Notes" but "a.." becomes
            ' "a.".
            CleanName = strClean.Remove(strClean.Length - 1)
        Else
            CleanName = strClean
        End If
    End Function

    Public Function CleanPath(ByVal strPath As String) As String
        Dim strClean As String
        Dim lngPos As Long
        Dim strChar As String
        strClean = Trim(strPath)
        strChar = ""
        For lngPos = Len(strClean) To 1 Step -1
            strChar = Mid(strClean, lngPos, 1)
            Select Case strChar
                ' Backslash and colon are not in this list, so "C:\a?b" becomes "C:\a b".
                Case Is = "/", "*", "?", """", "<", ">", vbTab, vbCrLf, vbLf, vbCr
                    Mid(strClean, lngPos, 1) = " "
                Case Else
                    ' Do Nothing
            End Select
        Next
        CleanPath = strClean
    End Function
End Class
