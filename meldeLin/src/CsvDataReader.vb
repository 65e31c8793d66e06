''' <summary>
''' Reads a delimited text file into a DataTable of text columns, one row per line, the first line
''' included. The delimiter is ";" when the first line has one, otherwise ",".
''' </summary>
Public Class CsvDataReader

    Public Function ReadCSV(fileName As String) As DataTable
        Dim dt As New DataTable
        Dim primeira As String = IO.File.ReadLines(fileName).FirstOrDefault

        Using parser As New FileIO.TextFieldParser(fileName)
            parser.SetDelimiters(If(primeira IsNot Nothing AndAlso primeira.Contains(";"), ";", ","))
            While Not parser.EndOfData
                Dim campos As String() = parser.ReadFields()
                While dt.Columns.Count < campos.Length
                    dt.Columns.Add()
                End While
                dt.Rows.Add(campos)
            End While
        End Using

        Return dt
    End Function

End Class
