' Stand-in for the Excel OLE DB provider, which Mono lacks (compiled into the program when it is not
' built on Windows): reads the workbook named by Data Source with ExcelDataReader (xls and xlsx), the
' sheet of "FROM [name$]", the first row as the column names, at most n rows for "TOP n".
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Friend ReadOnly Plik As String

        Public Sub New(polaczenie As String)
            Plik = Regex.Match(polaczenie, "Data Source=([^;]*)").Groups(1).Value
        End Sub

        Public Sub Open()
            If Not IO.File.Exists(Plik) Then Throw New IO.FileNotFoundException("Nie znaleziono pliku " & Plik)
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly Tekst As String, Polaczenie As OleDbConnection

        Public Sub New(tekst As String, polaczenie As OleDbConnection)
            Me.Tekst = tekst : Me.Polaczenie = polaczenie
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly Polecenie As OleDbCommand

        Public Sub New(polecenie As OleDbCommand)
            Me.Polecenie = polecenie
        End Sub

        Public Function Fill(tabela As DataTable) As Integer
            Dim arkusz = Regex.Match(Polecenie.Tekst, "FROM \[(.*)\$\]").Groups(1).Value
            Dim top = Regex.Match(Polecenie.Tekst, "TOP\s+(\d+)")
            Dim ile = If(top.Success, CInt(top.Groups(1).Value), Integer.MaxValue)
            Using plik = IO.File.OpenRead(Polecenie.Polaczenie.Plik), r = ExcelDataReader.ExcelReaderFactory.CreateReader(plik)
                Do Until r.Name = arkusz
                    If Not r.NextResult() Then Throw New ArgumentException("Arkusz '" & arkusz & "' nie istnieje w pliku " & Polecenie.Polaczenie.Plik)
                Loop
                If r.Read() Then
                    For i = 0 To r.FieldCount - 1
                        tabela.Columns.Add(If(r.GetValue(i), "F" & (i + 1)).ToString, GetType(Object))
                    Next
                End If
                Do While tabela.Rows.Count < ile AndAlso r.Read()
                    tabela.Rows.Add(Enumerable.Range(0, r.FieldCount).Select(Function(i) If(r.GetValue(i), DBNull.Value)).ToArray)
                Loop
            End Using
            Return tabela.Rows.Count
        End Function

        Public Sub Dispose()
        End Sub
    End Class
End Namespace
