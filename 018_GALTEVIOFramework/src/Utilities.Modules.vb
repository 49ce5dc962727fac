' Utilities members the GALTEVIO site (023) calls.
Partial Public Class Utilities

    ''' <summary>
    ''' OverrideBlank for text with an error message slot, as the Long/Date/Boolean forms take: the
    ''' message is only for values that fail a conversion, and text never fails one.
    ''' </summary>
    Public Overloads Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As String, ByVal sErrMsg As String) As String
        Return OverrideBlank(sValue, sOverride)
    End Function

    ''' <summary>
    ''' A delimited text file as a table: the first line names the columns and each later line is a row
    ''' (fields split on the delimiter; when a text qualifier is given, fields enclosed in it may hold the
    ''' delimiter). A file that cannot be read or parsed adds an error and gives Nothing.
    ''' </summary>
    Public Function ReadFile(ByVal path As String, ByVal delimiter As String, ByVal textQualifier As String) As DataTable
        Dim table As New DataTable
        Try
            Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(path)
                parser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
                parser.SetDelimiters(delimiter)
                parser.HasFieldsEnclosedInQuotes = textQualifier = """"
                If parser.EndOfData Then Return table
                For Each name As String In parser.ReadFields()
                    table.Columns.Add(name.Trim)
                Next
                While Not parser.EndOfData
                    Dim fields() As String = parser.ReadFields()
                    If fields.Length > table.Columns.Count Then
                        ErrorAdd("Line " & (table.Rows.Count + 2) & " has more fields than the header line")
                        Return Nothing
                    End If
                    table.Rows.Add(fields)
                End While
            End Using
        Catch ex As Exception
            ErrorAdd(ex.Message)
            Return Nothing
        End Try
        Return table
    End Function

End Class
