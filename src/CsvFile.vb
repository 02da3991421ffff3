' Replacement for the add-in's CSV reader and writer of the section mapping files.
Imports System.IO
Imports System.Text

''' <summary>One line of a CSV file: its values in order.</summary>
Public Class CsvRow
    Inherits List(Of String)
End Class

''' <summary>
''' Writes CSV files: a row a line, values separated by commas. A value holding a comma, a
''' double quote or a line break is written in double quotes, with its quotes doubled.
''' </summary>
Public Class CsvFileWriter
    Inherits StreamWriter

    ''' <summary>Creates (or overwrites) the file at path.</summary>
    Public Sub New(ByVal path As String)
        MyBase.New(path, False)
    End Sub

    ''' <summary>Writes the row's values as one line.</summary>
    Public Sub WriteRow(ByVal row As CsvRow)
        Dim line As New StringBuilder()
        For i As Integer = 0 To row.Count - 1
            If i > 0 Then
                line.Append(","c)
            End If
            Dim value As String = If(row(i), "")
            If value.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
                line.Append(""""c).Append(value.Replace("""", """""")).Append(""""c)
            Else
                line.Append(value)
            End If
        Next
        WriteLine(line.ToString())
    End Sub

End Class

''' <summary>
''' Reads CSV files as CsvFileWriter writes them: values separated by commas, a value in double
''' quotes may hold commas, doubled quotes and line breaks.
''' </summary>
Public Class CsvFileReader
    Inherits StreamReader

    ''' <summary>Opens the file at path.</summary>
    Public Sub New(ByVal path As String)
        MyBase.New(path, True)
    End Sub

    ''' <summary>Reads the next line into row, replacing its values; returns False at the end of the file.</summary>
    Public Function ReadRow(ByVal row As CsvRow) As Boolean
        Dim line As String = ReadLine()
        If line Is Nothing Then
            Return False
        End If
        row.Clear()
        Dim value As New StringBuilder()
        Dim quoted As Boolean = False
        Dim i As Integer = 0
        Do
            If i >= line.Length Then
                If Not quoted Then
                    Exit Do
                End If
                ' A quoted value goes on over the line break.
                Dim nextLine As String = ReadLine()
                If nextLine Is Nothing Then
                    Exit Do
                End If
                value.Append(ControlChars.Lf)
                line = nextLine
                i = 0
                Continue Do
            End If
            Dim c As Char = line(i)
            If quoted Then
                If c = """"c Then
                    If i + 1 < line.Length AndAlso line(i + 1) = """"c Then
                        value.Append(""""c)
                        i += 1
                    Else
                        quoted = False
                    End If
                Else
                    value.Append(c)
                End If
            ElseIf c = """"c Then
                quoted = True
            ElseIf c = ","c Then
                row.Add(value.ToString())
                value.Clear()
            Else
                value.Append(c)
            End If
            i += 1
        Loop
        row.Add(value.ToString())
        Return True
    End Function

End Class
