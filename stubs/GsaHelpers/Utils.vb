' Replacement for Pellenex.Gsa.DotNetHelpers.Utils: small file and number helpers, written from the
' add-in's calls.
Imports System.IO

Namespace Pellenex.Gsa.DotNetHelpers

    ''' <summary>Shared helpers for file names, number comparison and file search.</summary>
    Public Class Utils

        ''' <summary>The path with its extension replaced by ext (given without a dot), or added when it
        ''' has none; "" stays "". Both "\" and "/" separate folders.</summary>
        Public Shared Function ChangeFileExt(filePath As String, ext As String) As String
            If String.IsNullOrEmpty(filePath) Then Return ""
            Dim dot As Integer = filePath.LastIndexOf("."c)
            If dot <= filePath.LastIndexOfAny(New Char() {"\"c, "/"c}) Then dot = filePath.Length
            Return filePath.Substring(0, dot) & "." & ext.TrimStart("."c)
        End Function

        ''' <summary>True when a and b differ by no more than tolerance.</summary>
        Public Shared Function IsApproxEqual(a As Double, b As Double, tolerance As Double) As Boolean
            Return Math.Abs(a - b) <= tolerance
        End Function

        ''' <summary>The folder under dir (dir itself or any subfolder) that holds fileName, compared
        ''' without regard to case; Nothing when none does.</summary>
        Public Shared Function SearchFile(dir As String, fileName As String) As String
            If String.IsNullOrEmpty(fileName) OrElse Not Directory.Exists(dir) Then Return Nothing
            Try
                For Each f As String In Directory.GetFiles(dir)
                    If String.Equals(Path.GetFileName(f), fileName, StringComparison.OrdinalIgnoreCase) Then Return dir
                Next
                For Each subDir As String In Directory.GetDirectories(dir)
                    Dim found As String = SearchFile(subDir, fileName)
                    If found IsNot Nothing Then Return found
                Next
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

    End Class

End Namespace
