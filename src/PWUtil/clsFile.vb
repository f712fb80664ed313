' Supplies temp-folder, temp-file, path-splitting and guarded file operations. Two kernel32 calls
' give the temp directory and a unique temp file name, with a numbered fallback name when the call
' fails. The string helpers split a path into directory, file name and extension, and accept "\"
' or "/" as the separator. TempFile falls back on TempPath when no directory is given.
Option Strict On
Option Explicit On

Public Class clsFile
    Private Const MAX_PATH As Short = 260

    Private Declare Function GetTempFileName Lib "kernel32" Alias "GetTempFileNameA" (ByVal lpszPath As String, ByVal lpPrefixString As String, _
                    ByVal wUnique As Integer, ByVal lpTempFileName As String) As Integer

    Private Declare Function GetTempPath Lib "kernel32" Alias "GetTempPathA" ( _
                    ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer

    Public Shared Function TempPath() As String
        Dim buffer As String
        Dim Ret As Integer

        ' The API writes into this preallocated buffer. The text is then trimmed and one trailing
        ' null, if present, is dropped.
        buffer = Space(1024)

        Ret = GetTempPath(1023, buffer)
        buffer = Trim(buffer)
        If Microsoft.VisualBasic.Right(buffer, 1) = Chr(0) Then
            buffer = Microsoft.VisualBasic.Left(buffer, Len(buffer) - 1)
        End If
        AddDirSep(buffer)
        TempPath = buffer
    End Function

    Public Shared Function TempFile(ByVal directory As String) As String
        ' Static keeps this count across calls, so each failed GetTempFileName gets a new fallback
        ' number.
        Static sp As Integer
        Dim buffer As String
        Dim tempfilename As String
        Dim Ret As Integer

        If directory = "" Then directory = TempPath()

        buffer = Space(MAX_PATH + 10)
        ' With wUnique 0 the system makes up a unique name and creates the file.
        Ret = GetTempFileName(directory, "PACTware", CInt(0), buffer)
        If Ret = 0 Then
            ' The fallback name is built here. For example, the first failure in "C:\T" yields
            ' "C:\T\PACTware0001.tmp".
            sp = sp + 1
            buffer = directory & "\" & "PACTware" & Format(sp, "0000") & ".tmp"
        End If
        tempfilename = Trim(buffer)
        ' The name is cut at the first null, which strips the API buffer's padding.
        Ret = CShort(InStr(tempfilename, Chr(0)))
        If Ret > 0 Then
            tempfilename = Microsoft.VisualBasic.Left(tempfilename, Ret - 1)
        End If

        TempFile = tempfilename

    End Function

    Public Shared Sub ExtKill(ByVal File As String)
        ' Any error is swallowed, so a missing or locked file is left as it is without an
        ' exception.
        Try
            Kill(File)
            Exit Sub
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The target is deleted before copying, unless the source is missing. A failed copy is raised
    ''' to the caller.
    ''' </summary>
    Public Shared Sub ExtFileCopy(ByVal File As String, ByVal newfile As String)
        If FileExist(newfile) And FileExist(File) Then
            ExtKill(newfile)
        End If
        Try
            FileCopy(File, newfile)
            Exit Sub
        Catch
            Throw
        End Try
    End Sub

    Public Shared Function FileExist(ByRef srcfile As String) As Boolean
        Dim i As IO.FileInfo
        Try
            ' A malformed or empty path throws from FileInfo, and that gives False instead of an
            ' exception.
            i = New IO.FileInfo(srcfile)
            FileExist = i.Exists
        Catch ex As Exception
            FileExist = False
        End Try
    End Function


    Public Shared Function GetExtension(ByVal File As String) As String
        Dim e As String
        Dim i As Integer
        Dim c As String
        e = ""

        ' Characters are collected from the end until a dot or separator is reached. "C:\d\a.ini"
        ' gives "ini", and "C:\d.x\file" gives "" because the separator comes first. A bare name
        ' with neither, such as "readme", is returned whole.
        For i = Len(File) To 1 Step -1
            c = Mid$(File, i, 1)

            If c = "\" Or c = "/" Then
                e = ""
                Exit For
            ElseIf c = "." Then
                Exit For
            End If
            e = c & e
        Next

        Return e
    End Function

    Public Shared Function StripPath(ByVal File As String) As String
        '   Dateiname ohne Pfad
        Dim p, pold As Short
        p = 0S
        pold = 0S
        ' The last "\" is found. "/" is searched only when there is no "\" at all, so "a/b\c"
        ' splits at the "\".
        p = CShort(InStr(File, "\"))
        If p > 0 Then
            While p <> 0
                pold = p
                p = CShort(InStr(pold + 1, File, "\"))
            End While
        Else
            p = CShort(InStr(File, "/"))
            While p <> 0
                pold = p
                p = CShort(InStr(pold + 1, File, "/"))
            End While
        End If
        ' "C:\a\b.txt" has its last separator at 5, which gives "b.txt". With no separator, pold
        ' stays 0 and the whole string is returned.
        StripPath = Microsoft.VisualBasic.Right(File, Len(File) - pold)
    End Function

    Public Shared Function AddDirSep(ByVal strPathName As String) As String

        strPathName = RTrim(strPathName)
        ' A separator is appended only when neither kind ends the text. An empty string becomes
        ' "\".
        If Microsoft.VisualBasic.Right(strPathName, Len("/")) <> "/" AndAlso _
           Microsoft.VisualBasic.Right(strPathName, Len("\")) <> "\" Then
            strPathName = strPathName + "\"
        End If
        Return strPathName
    End Function

    Public Shared Function GetPath(ByVal File As String) As String
        '   Pfad ohne Dateiname
        Dim p, pold As Short
        p = 0S
        pold = 0S

        p = CShort(InStr(File, "\"))
        If p > 0 Then
            While p <> 0
                pold = p
                p = CShort(InStr(pold + 1, File, "\"))
            End While
        Else
            p = CShort(InStr(File, "/"))
            While p <> 0
                pold = p
                p = CShort(InStr(pold + 1, File, "/"))
            End While
        End If
        ' The trailing separator is kept: "C:\a\b.txt" gives "C:\a\". With no separator the result
        ' is "".
        GetPath = Microsoft.VisualBasic.Left(File, pold)

    End Function
End Class
