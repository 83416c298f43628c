' Stand-in for SQL Server: listens on a port of this machine (1433, or the first argument) and
' speaks the part of TDS that SqlClient uses (PRELOGIN without TLS, LOGIN7, SQL batches). Every
' batch runs on the SQLite file Firmy.db beside the program, seeded from Firmy.sql when it is new;
' every column goes back as NVARCHAR.

Module SqlServer
    Dim Baza As SqliteConnection

    Sub Main(args As String())
        Dim katalog = AppDomain.CurrentDomain.BaseDirectory
        Dim nowa = Not File.Exists(Path.Combine(katalog, "Firmy.db"))
        Baza = New SqliteConnection("Data Source=" & Path.Combine(katalog, "Firmy.db"))
        Baza.Open()
        If nowa Then
            Using cmd As New SqliteCommand(File.ReadAllText(Path.Combine(katalog, "Firmy.sql")), Baza)
                cmd.ExecuteNonQuery()
            End Using
        End If
        Dim listener As New TcpListener(IPAddress.IPv6Any, If(args.Length > 0, CInt(args(0)), 1433))
        listener.Server.DualMode = True
        listener.Start()
        Console.WriteLine("Listening on " & listener.LocalEndpoint.ToString)
        Do
            Dim klient = listener.AcceptTcpClient()
            Dim watek As New Threading.Thread(Sub() Obsluz(klient)) With {.IsBackground = True}
            watek.Start()
        Loop
    End Sub

    Sub Obsluz(klient As TcpClient)
        Using s = klient.GetStream(), r As New BinaryReader(s)
            Do
                Dim typ As Byte, dane As New MemoryStream
                Do
                    Dim naglowek = r.ReadBytes(8)
                    If naglowek.Length < 8 Then Exit Sub
                    typ = naglowek(0)
                    dane.Write(r.ReadBytes(naglowek(2) * 256 + naglowek(3) - 8), 0, naglowek(2) * 256 + naglowek(3) - 8)
                    If (naglowek(1) And 1) = 1 Then Exit Do
                Loop
                Dim pakiet = dane.ToArray(), odp As New MemoryStream, w As New BinaryWriter(odp, Encoding.Unicode)
                Select Case typ
                    Case &H12 ' PRELOGIN: VERSION, ENCRYPTION = 2 (not supported)
                        w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
                    Case &H10 ' LOGIN7: the database asked for becomes the current one
                        ' User name and password in LOGIN7 are never read, so any login succeeds,
                        ' unlike SQL Server, which rejects wrong credentials.
                        Dim baza = Encoding.Unicode.GetString(pakiet, BitConverter.ToUInt16(pakiet, 68), BitConverter.ToUInt16(pakiet, 70) * 2)
                        Dim nazwa = Encoding.Unicode.GetBytes("SQL Server")
                        w.Write(CByte(&HAD)) : w.Write(CUShort(10 + nazwa.Length))
                        w.Write(New Byte() {1, &H74, 0, 0, 4, CByte(nazwa.Length / 2)}) : w.Write(nazwa) : w.Write(New Byte() {15, 0, 7, &HD0})
                        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + 2 * baza.Length + 12)) : w.Write(CByte(1))
                        Napis(w, baza) : Napis(w, "master")
                        Koniec(w, 0, 0)
                    Case 1 ' SQL batch: ALL_HEADERS, then the text
                        Wykonaj(w, Encoding.Unicode.GetString(pakiet, BitConverter.ToInt32(pakiet, 0), pakiet.Length - BitConverter.ToInt32(pakiet, 0)))
                    Case Else
                        ' Any other request, such as an RPC call, gets only an empty DONE and is
                        ' not executed, unlike SQL Server.
                        Koniec(w, 0, 0)
                End Select
                Wyslij(s, odp.ToArray())
            Loop
        End Using
    End Sub

    Sub Wykonaj(w As BinaryWriter, tekst As String)
        Dim wierszy = 0
        Try
            SyncLock Baza
                Using cmd As New SqliteCommand(tekst, Baza), r = cmd.ExecuteReader()
                    If r.FieldCount > 0 Then
                        w.Write(CByte(&H81)) : w.Write(CUShort(r.FieldCount))
                        For i = 0 To r.FieldCount - 1
                            w.Write(0) : w.Write(CUShort(1)) : w.Write(CByte(&HE7)) : w.Write(CUShort(8000))
                            w.Write(New Byte() {9, 4, &HD0, 0, &H34}) : Napis(w, r.GetName(i))
                        Next
                        Do While r.Read()
                            w.Write(CByte(&HD1))
                            For i = 0 To r.FieldCount - 1
                                If r.IsDBNull(i) Then w.Write(UShort.MaxValue) : Continue For
                                Dim wartosc = Encoding.Unicode.GetBytes(Convert.ToString(r.GetValue(i)))
                                w.Write(CUShort(wartosc.Length)) : w.Write(wartosc)
                            Next
                            wierszy += 1
                        Loop
                    Else
                        wierszy = r.RecordsAffected
                    End If
                End Using
            End SyncLock
            Koniec(w, &H10, wierszy)
        Catch ex As SqliteException
            ' ERROR token, then DONE with the error bit
            Dim tresc = ex.Message
            ' Every error goes out as number 50000 with state 1 and severity 16, whereas SQL
            ' Server sends the number and severity of the actual error.
            w.Write(CByte(&HAA)) : w.Write(CUShort(4 + 1 + 1 + 2 + 2 * tresc.Length + 1 + 1 + 4))
            w.Write(50000) : w.Write(New Byte() {1, 16}) : w.Write(CUShort(tresc.Length)) : w.Write(Encoding.Unicode.GetBytes(tresc))
            w.Write(New Byte() {0, 0}) : w.Write(1)
            Koniec(w, 2, 0)
        End Try
    End Sub

    Sub Napis(w As BinaryWriter, tekst As String)
        w.Write(CByte(tekst.Length)) : w.Write(Encoding.Unicode.GetBytes(tekst))
    End Sub

    Sub Koniec(w As BinaryWriter, status As UShort, wierszy As Long)
        w.Write(CByte(&HFD)) : w.Write(status) : w.Write(CUShort(0)) : w.Write(wierszy)
    End Sub

    ' Replies are packets of type 4 of at most 4096 bytes, status 1 on the last one.
    Sub Wyslij(s As Stream, dane As Byte())
        Dim od = 0
        Do
            Dim ile = Math.Min(4088, dane.Length - od)
            Dim naglowek As Byte() = {4, If(od + ile = dane.Length, 1, 0), CByte((ile + 8) >> 8), CByte((ile + 8) And 255), 0, 0, 1, 0}
            s.Write(naglowek, 0, 8) : s.Write(dane, od, ile)
            od += ile
        Loop While od < dane.Length
    End Sub
End Module
