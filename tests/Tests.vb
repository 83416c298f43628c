Imports Xunit
Imports JK_ImportVAT_XLS4
Imports JK_Bibliotekax_4
Imports <xmlns="http://schemas.openxmlformats.org/spreadsheetml/2006/main">

' The tests need the SQL Server stand-in listening on this machine; the README's test command starts it.
Public Class Testy
    ''' <summary>
    ''' Registry value name of the parameter that forces the contractor !NIEOKREŚLONY!; the value
    ''' outlasts the run, so tests that change it write "Nie" back.
    ''' </summary>
    Private Const Nieokreslony As String = "Używaj tylko kontrahenta !NIEOKREŚLONY! <Tak/Nie>"

    ''' <summary>
    ''' Shown modeless, so the test goes on at once and closes the form itself.
    ''' </summary>
    Private Shared Function Okno() As Form1
        Dim f As New Form1
        f.Show()
        Return f
    End Function

    ' Runs "dzialanie" and hands each modal window it opens to the next of "odpowiedzi", which closes it.
    Private Shared Sub Z_Oknami(dzialanie As Action, ParamArray odpowiedzi As Action(Of Form)())
        ' The timer ticks only inside a message loop, such as that of a modal window opened by
        ' dzialanie; each tick hands the first visible modal window not yet answered to the next
        ' answer.
        Dim ktora = 0, zegar As New Timer With {.Interval = 100, .Enabled = True}
        ' A closed modal window stays visible until its ShowDialog loop ends, so this set keeps it
        ' from taking a second answer.
        Dim odpowiedziane As New HashSet(Of Form)
        AddHandler zegar.Tick, Sub()
                                   Dim o = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not odpowiedziane.Contains(f))
                                   ' Once the answers run out, further modal windows stay open and
                                   ' dzialanie blocks.
                                   If o Is Nothing OrElse ktora = odpowiedzi.Length Then Exit Sub
                                   odpowiedziane.Add(o)
                                   ktora += 1
                                   odpowiedzi(ktora - 1)(o)
                               End Sub
        dzialanie()
        zegar.Dispose()
        ' Two answers but only one window shown gives 2 against 1, and the test fails.
        Assert.Equal(odpowiedzi.Length, ktora)
    End Sub

    ''' <summary>
    ''' Columns are named like the sheet's header and typed Object, so a cell may hold text where a
    ''' date is expected, as in the purchase test.
    ''' </summary>
    Private Shared Function Tabela(ParamArray wiersze As Object()()) As DataTable
        Dim t As New DataTable
        For Each kolumna In {"Lp", "Nazwa", "Nazwa2", "Dokument", "Data", "Nip", "Netto", "VAT"}
            t.Columns.Add(kolumna, GetType(Object))
        Next
        For Each w In wiersze
            ' Each array is one row in that column order; shorter rows are allowed.
            t.Rows.Add(w)
        Next
        Return t
    End Function

    ' The status window's text, each line ended by vbLf.
    Private Shared Function Status() As String
        ' Form_Status must already exist, so call this only after something was written to it.
        Return Module_Form_Status.Form_Status.Opis.Text.Replace(vbCr, "")
    End Function

    ' Imports the table as "Rozpocznij import" does after a read; gives the entries Optima saved.
    Private Shared Function Importuj(f As Form1, arkusz As String, tabela As DataTable) As String()
        ' Found by Name among the form's own controls. Setting it turns Button_Zapisz off, so
        ' Enabled is set afterwards, because PerformClick does nothing on a disabled button.
        f.Controls("ComboBox1").Text = arkusz
        f._DataTable = tabela
        f.Button_Zapisz.Enabled = True
        Dim wyjscie As New IO.StringWriter, konsola = Console.Out
        Console.SetOut(wyjscie)
        Try
            f.Button_Zapisz.PerformClick()
        Finally
            Console.SetOut(konsola)
        End Try
        ' Keeps lines like "CDN.RejestryVat 4: {...}", where 4 is the entry's place in the store.
        Return wyjscie.ToString.Split(vbLf).Where(Function(l) l.StartsWith("CDN.RejestryVat")).ToArray
    End Function

    ' A workbook with one sheet, its first row the column names.
    Private Shared Function Skoroszyt(arkusz As String, ParamArray wiersze As Object()()) As String
        ' A new name on each call, so tests never share a workbook; the files are not deleted.
        Dim plik = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString & ".xlsx")
        ' A minimal xlsx package; the imported default namespace puts unprefixed elements in
        ' spreadsheetml. Text cells are written inline (t="inlineStr"), so no shared-strings part
        ' is needed.
        Dim czesci As New Dictionary(Of String, XElement) From {
            {"xl/workbook.xml", <workbook xmlns:r="http://schemas.openxmlformats.org/officeDocument/2006/relationships">
                                    <sheets><sheet name=<%= arkusz %> sheetId="1" r:id="r1"/></sheets></workbook>},
            {"xl/_rels/workbook.xml.rels", <Relationships xmlns="http://schemas.openxmlformats.org/package/2006/relationships">
                                               <Relationship Id="r1" Type="http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet" Target="worksheets/sheet1.xml"/></Relationships>},
            {"xl/worksheets/sheet1.xml", <worksheet><sheetData>
                                             <%= From w In wiersze Select <row><%= From k In w Select If(TypeOf k Is String,
                                                 <c t="inlineStr"><is><t><%= k %></t></is></c>, <c><v><%= k %></v></c>) %></row> %>
                                         </sheetData></worksheet>}}
        Using zip = IO.Compression.ZipFile.Open(plik, IO.Compression.ZipArchiveMode.Create)
            For Each c In czesci
                Using s = zip.CreateEntry(c.Key).Open
                    c.Value.Save(s)
                End Using
            Next
        End Using
        Return plik
    End Function

    ''' <summary>
    ''' Answers the file dialog: puts the path into its ComboBox still showing "*.xlsx" and clicks
    ''' Open; First throws if the dialog has no such direct child.
    ''' </summary>
    Private Shared Function Wybierz(plik As String) As Action(Of Form)
        Return Sub(o)
                   o.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "*.xlsx").Text = plik
                   o.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub Start_pokazuje_okno_z_firmami_serwera()
        Dim f = Okno()
        Assert.Matches("^Import VAT z XLS \[DEMO ver\.\d+\.\d+\.\d+\.\d+\]$", f.Text)
        Assert.Equal({"Firma Demo;CDN_Firma_Demo", "Handel Sp. z o.o.;CDN_Handel", "Usługi Budowlane;CDN_Uslugi"}, f.ComboBox_Bazy_Wielofirmowosc.Items.Cast(Of String))
        Assert.Equal("Firma Demo;CDN_Firma_Demo", f.ComboBox_Bazy_Wielofirmowosc.Text)
        Assert.Contains("Baza: CDN_Firma_Demo", f.SS_Gorny.Items(0).Text)
        Assert.False(f.Button_Zapisz.Enabled)
        ' OnMouseEnter is protected, so it is called by reflection to raise MouseEnter without a
        ' mouse; the handler from JK_Dodaj_Handler_MouseEnter_Leave then sets Flat.
        GetType(Control).GetMethod("OnMouseEnter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.Button_Wczytaj, {EventArgs.Empty})
        Assert.Equal(FlatStyle.Flat, f.Button_Wczytaj.FlatStyle)
        f.Close()
    End Sub

    <Fact>
    Public Sub Parametr_zmieniony_w_oknie_informacji_jest_zapisany()
        Dim f = Okno()
        ' Starting from "Nie" makes "Tak" a real change, so SelectedIndexChanged fires and saves
        ' the value.
        Rejestr_Zapisz(Nieokreslony, "Nie")
        Z_Oknami(Sub() f._Form_Opcje.Items(0).PerformClick(),
                 Sub(o)
                     ' The window holds only the table; the test takes its first ComboBox to
                     ' belong to the !NIEOKREŚLONY! parameter.
                     CType(o.Controls(0), TableLayoutPanel).Controls.OfType(Of ComboBox).First.SelectedItem = "Tak"
                     o.Close()
                 End Sub)
        Assert.Equal("Tak", Rejestr_Odczytaj(Nieokreslony))
        ' Unless a run saved another value, this reads the parameter's default from
        ' MyApp_Par_Dodatkowe.
        Assert.Equal("KB;KP", Rejestr_Odczytaj("Wymagane moduły Optimy <KB;KB+;HA;HA+;KP;KH;KH+>"))
        Rejestr_Zapisz(Nieokreslony, "Nie")
        f.Close()
    End Sub

    <Fact>
    Public Sub Opis_ze_znacznikiem_trafia_do_okna_statusu()
        Dim f = Okno()
        f.dodajopis("#CBłąd testu|druga linia")
        Assert.EndsWith(vbLf & "Błąd testu" & vbLf & "druga linia" & vbLf, Status)
        Dim opis = Module_Form_Status.Form_Status.Opis
        opis.Select(opis.Text.LastIndexOf("Błąd testu"), 5)
        Assert.Equal(Color.Red, opis.SelectionColor)
        f.Close()
    End Sub

    <Fact>
    Public Sub Bez_serwera_Ustal_Connection_zostawia_Tag_False()
        Dim f As New Form_Pusta, serwer = _Serwer, tlo As Color
        ' Port 1 in SqlClient's "server,port" form; Open fails there, and the red modal message is
        ' answered below. The field is shared, hence the Finally.
        _Serwer = "localhost,1"
        Try
            Z_Oknami(Sub() Ustal_Connection(f, "KB;KP", True), Sub(o)
                                                                  tlo = o.BackColor
                                                                  o.Close()
                                                              End Sub)
        Finally
            _Serwer = serwer
        End Try
        Assert.Equal(False, f.Tag)
        Assert.Equal(Color.MistyRose, tlo)
    End Sub

    <Fact>
    Public Sub Wybor_firmy_w_wersji_demo_nie_zmienia_polaczenia()
        Dim f = Okno()
        Dim polaczenie = Connection_Baza
        f.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = 1
        Assert.Same(polaczenie, Connection_Baza)
        Assert.Equal("CDN_Firma_Demo", Connection_Baza.Database)
        f.Close()
    End Sub

    <Fact>
    Public Sub Import_sprzedazy_zapisuje_kazdy_wiersz()
        Dim f = Okno(), nr = Guid.NewGuid.ToString("N")
        Dim zapisy = Importuj(f, "Sprzedaż", Tabela({1, "Jan", "Kowalski", nr & "/1", #2024-03-05#, "", 100.0, 23.0},
                                                    {2, "Anna", "Nowak", nr & "/2", #2024-03-06#, "", 200.0, 46.0},
                                                    {3, "Piotr", "Wiśniewski", nr & "/3", #2024-03-07#, "", 300.0, 69.0}))
        Assert.Equal(3, zapisy.Length)
        For Each z In {"Typ=2", "Rejestr=Sprzedaż", "Nazwa1=Jan", "Nazwa2=Kowalski", "Dokument=" & nr & "/1", "DataZap=" & CStr(#2024-03-05#),
                       "Akronim=!NIEOKREŚLONY!", "FormaPlatnosci={Nazwa=przelew}", "Stawka=23", "Netto=100", "VAT=23"}
            Assert.Contains(z, zapisy(0))
        Next
        Assert.Contains("Generuję zapisy vat dla kontrahenta: Piotr", Status)
        Assert.False(f.Button_Zapisz.Enabled)
        f.Close()
    End Sub

    <Fact>
    Public Sub Ponowny_import_jest_odrzucony_jako_duplikat()
        Dim f = Okno(), nr = Guid.NewGuid.ToString("N")
        Dim t = Tabela({1, "Jan", "Kowalski", nr, #2024-03-05#, "", 100.0, 23.0})
        ' "CDN.RejestryVat 7: {...}" split at ":" gives "CDN.RejestryVat 7", whose second word is
        ' 7.
        Dim numer = Importuj(f, "Sprzedaż", t).Single.Split(":"c)(0).Split(" "c)(1)
        Assert.Empty(Importuj(f, "Sprzedaż", t))
        ' SprawdzDuplikatVATEx reports that place of the earlier entry.
        Assert.EndsWith("duplikacja z dokumentem(ami): " & numer & vbLf, Status)
        f.Close()
    End Sub

    <Fact>
    Public Sub Wiersz_z_blednym_data_nie_zatrzymuje_importu_zakupu()
        Dim f = Okno(), nr = Guid.NewGuid.ToString("N")
        ' Row 1's date cannot be read and row 2 has no name; only row 3 should be saved.
        Dim zapisy = Importuj(f, "Zakup", Tabela({1, "Zła data", "", nr & "/1", "abc", "", 100.0, 23.0},
                                                 {2, DBNull.Value, "", nr & "/2", #2024-03-06#, "", 100.0, 23.0},
                                                 {3, "Dobra", "", nr & "/3", #2024-03-07#, "", 100.0, 23.0}))
        Assert.Contains("Dokument=" & nr & "/3", zapisy.Single)
        Assert.Contains("Typ=1", zapisy.Single)
        Assert.Contains("RodzajZakupu=1", zapisy.Single)
        Assert.Contains("Generuję zapisy vat dla kontrahenta: Zła data" & vbLf & "    Ustawiono rejestr: Zakup" & vbLf & "Błąd generowania zapisu VAT!", Status)
        f.Close()
    End Sub

    <Fact>
    Public Sub Dodaj_KNT_po_NIP_po_nazwie_i_nieokreslony()
        Dim f = Okno()
        Dim t As New DataTable
        For Each kolumna In {"Nazwa", "Nip", "Adres", "Kod pocztowy", "Miejscowość"}
            t.Columns.Add(kolumna)
        Next
        ' Dodaj_KNT needs a login; the Finally logs out and restores the parameter even when an
        ' assertion fails.
        Assert.True(JK_CDN_LogowanieAutomatyczne("KB;KP", f))
        Try
            Rejestr_Zapisz(Nieokreslony, "Nie")
            ' Valid: 5*6+2*5+6*7+0*2+2*3+5*4+0*5+2*6+7*7 = 169, and 169 mod 11 = 4, the last
            ' digit; the NIP without dashes becomes Akronim and NipE, with Finalny 0.
            Dim k = f.Dodaj_KNT(t.Rows.Add("Przedsiębiorstwo Handlowe Kowalski", "526-025-02-74", "Polna 1", "00-001", "Warszawa"))
            Assert.Equal({"5260250274", "5260250274", "0", "Warszawa"}, {k.Akronim, k.NipE, k.Finalny.ToString, k.Adres.Miasto})
            ' Last digit 5 instead of 4 fails the check, giving the name's first 20 characters as
            ' Akronim and Finalny 1.
            k = f.Dodaj_KNT(t.Rows.Add("Przedsiębiorstwo Handlowe Nowak", "526-025-02-75", "Polna 2", "00-002", "Kraków"))
            Assert.Equal({"Przedsiębiorstwo Han", "1"}, {k.Akronim, k.Finalny.ToString})
            Rejestr_Zapisz(Nieokreslony, "Tak")
            ' "Tak" gives !NIEOKREŚLONY! yet keeps the row's NIP, name and address; this NIP sums
            ' to 230, and 230 mod 11 = 10 matches no digit.
            k = f.Dodaj_KNT(t.Rows.Add("Anna Nowak", "123-456-78-90", "Leśna 3", "00-003", "Gdańsk"))
            Assert.Equal({"!NIEOKREŚLONY!", "1234567890", "Anna Nowak", "Leśna 3"}, {k.Akronim, k.NipE, k.Nazwa1, k.Adres.Ulica})
        Finally
            Rejestr_Zapisz(Nieokreslony, "Nie")
            Wylogowanie()
        End Try
        f.Close()
    End Sub

    <Fact>
    Public Sub Otworz_plik_XLS_wczytuje_arkusz_najwyzej_5_wierszy()
        Dim f = Okno()
        Dim plik = Skoroszyt("Sprzedaż", {"Lp", "Nazwa", "Nazwa2", "Dokument", "Data", "Nip", "Netto", "VAT"},
                             {1, "Jan"}, {2, "Anna"}, {3, "Piotr"}, {4, "Ewa"}, {5, "Adam"}, {6, "Ola"}, {7, "Igor", "", "FV/7", "", "", 100.5, 23.1})
        Z_Oknami(Sub() f.Button_Wczytaj.PerformClick(), Wybierz(plik))
        Assert.Equal(5, f._DataTable.Rows.Count)
        Assert.Equal("Nazwa", f._DataTable.Columns(1).ColumnName)
        Assert.Equal({1.0, "Jan"}, {f._DataTable.Rows(0)(0), f._DataTable.Rows(0)(1)})
        Assert.True(f.Button_Zapisz.Enabled)
        f.Close()
    End Sub

    <Fact>
    Public Sub Brak_arkusza_pokazuje_blad()
        Dim f = Okno(), tresc = ""
        Dim plik = Skoroszyt("Zakup", {"Lp", "Nazwa"}, {1, "Jan"})
        Z_Oknami(Sub() f.Button_Wczytaj.PerformClick(), Wybierz(plik), Sub(o)
                                                                            tresc = String.Join(" ", o.Controls.OfType(Of Label).Select(Function(l) l.Text))
                                                                            o.Close()
                                                                        End Sub)
        ' The workbook holds only Zakup, while the form asks for Sprzedaż.
        Assert.Contains("'Sprzedaż'", tresc)
        Assert.False(f.Button_Zapisz.Enabled)
        f.Close()
    End Sub

    <Fact>
    Public Sub Zmiana_arkusza_wymaga_ponownego_wczytania()
        Dim f = Okno()
        f.Button_Zapisz.Enabled = True
        f.Controls("ComboBox1").Text = "Zakup"
        Assert.False(f.Button_Zapisz.Enabled)
        f.Close()
    End Sub
End Class
