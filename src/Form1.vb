' Reads rows from one sheet of an Excel workbook into a DataTable and turns each row into a VAT
' register document saved through CDN session objects. Wczytaj_XLS fills _DataTable through the
' ACE OLE DB provider. It uses the ComboBox1 text as the sheet name and reads at most five rows in
' demo mode. A successful read enables Button_Zapisz. Zapisz_XLS logs in, calls Dodaj_Vat to save
' one document per row, then disables the button so the same table is not written twice. Changing
' ComboBox1 also disables saving, so the sheet must be read again after switching.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Form_Status
Imports JK_Bibliotekax_4.JK_Progress
Imports System.Data.SqlClient
Imports JK_Bibliotekax_4.Waluty
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.Module_JK_Lokalizacja
Imports JK_Bibliotekax_4.Module_Form_Status
Imports System.Data.OleDb
Imports CDNBase
Imports CDNRVAT
Imports CDNHeal
Imports OP_KASBOLib


Partial Public Class Form1
    Inherits Form_Pusta

    Public GenerujDokumenty_BLAD As Boolean = False
    Public Form_Status As JK_Form_Status
    ''' <summary>
    ''' Progress indicator shared by the read and save paths: Wczytaj_XLS shows it and Zapisz_XLS
    ''' hides it after saving.
    ''' </summary>
    Public JK_Progres As New JK_Progress
    ''' <summary>
    ''' Holds the rows of the last read and is replaced on every read. Dodaj_Vat reads its columns
    ''' by position, while Dodaj_KNT reads them by header name.
    ''' </summary>
    Public _DataTable As New DataTable()
    ''' <summary>
    ''' Late-bound contractor collection used by Dodaj_KNT, first to add a record and then to read
    ''' it back.
    ''' </summary>
    Private Podmioty As Object
    ''' <summary>
    ''' Copied from the licence flag in Form1_Load. It adds TOP 5 to the sheet query and the demo
    ''' note to the row-count message.
    ''' </summary>
    Public demo As Boolean = True

    Public Sub New()
        MyBase.New()
        ' Stays True while the form is built and is cleared at the end of Form1_Load.
        Me._load = True

        'Wywołanie wymagane przez Projektanta Windows Form 
        InitializeComponent()
        'Dodaj informacje do "Informacje o programie"

        MyApp_Par_Dodatkowe.AddNew("Używaj tylko kontrahenta !NIEOKREŚLONY! <Tak/Nie>", "Nie",
                                   "", {"Tak", "Nie"})
        ' Each extra parameter is registered with a name and a default value; the first one also
        ' has its allowed values. Dodaj_KNT later reads the first one back by the same name.
        MyApp_Par_Dodatkowe.AddNew("Wymagane moduły Optimy <KB;KB+;HA;HA+;KP;KH;KH+>", "KB;KP")

        JK_Dodaj_Handler_MouseEnter_Leave(Me)

        _Wspolpraca_Z_Optima = True
        _Sprawdzac_Wersje = False
        ' Requests a connection that needs the "KB;KP" modules, the same list Zapisz_XLS passes to
        ' the login.
        Ustal_Connection(Me, "KB;KP", True)

        ' If the connection step leaves Tag False, End stops the whole application before the form
        ' is shown.
        If Me.Tag = False Then End
    End Sub

    ''' <summary>
    ''' Session shared by Dodaj_KNT and Uzyj_KNT_Nieokreslony. Each call replaces it with a new
    ''' session.
    ''' </summary>
    Dim sesja_KNT As AdoSession

    Public _load As Boolean

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SS_Dolny.Visible = True
        SS_Gorny.Visible = True
        _Czy_Wersja_Demo = _Czy_Wersja_Demo
        _Licencja_WersjaNr = _Licencja_WersjaNr
        TSL_Status.TextAlign = ContentAlignment.MiddleLeft
        demo = _Czy_Wersja_Demo


        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345)))
        Me.Text = "Import VAT z XLS [" & _Licencja_Wersja & " ver." & My.Application.Info.Version.ToString & "]"
        JK_OPT_Wielofirmowosc(Me)

        My.Application.DoEvents()
        _load = False

        TSL_Status.Visible = True
        TSL_Status.Text = ""
        ' "Sprzedaż" is the default. The same text serves as the sheet name, the register name and
        ' the value that selects Typ 2 in Dodaj_Vat.
        ComboBox1.Text = "Sprzedaż"

    End Sub


    ''' <summary>
    ''' Returns the contractor for a row. If the stored parameter reads "TAK", it uses the
    ''' placeholder record. Otherwise it creates a new contractor, saves it, reads it back by its
    ''' acronym, and on any exception falls back to the placeholder.
    ''' </summary>
    Public Function Dodaj_KNT(ByVal pom_tab_TraNag_row As DataRow) As Kontrahent
        Dim rKontrahent_KNT As Kontrahent = New KontrahentClass
        rKontrahent_KNT = Nothing

        If Rejestr_Odczytaj("Używaj tylko kontrahenta !NIEOKREŚLONY! <Tak/Nie>").ToString.Trim.ToUpper = "TAK" Then
            Form_Status_Dodaj_Opis("#PUżyję kontrahenta: !NIEOKREŚLONY!")
            rKontrahent_KNT = Uzyj_KNT_Nieokreslony(rKontrahent_KNT, pom_tab_TraNag_row)

        Else
            Dim Nip As String = pom_tab_TraNag_row("Nip") & ""
            ' Removes spaces and hyphens from the NIP, so "123-456 78 90" becomes "1234567890".
            Nip = Nip.Replace(" ", "").Replace("-", "").Trim
            sesja_KNT = JK_OPT_Login.CreateSession

            Try
                sesja_KNT = JK_OPT_Login.CreateSession
                Podmioty = sesja_KNT.CreateObject("CDN.Kontrahenci")
                rKontrahent_KNT = Podmioty.addNew
                Dim res As INumerNIP = rKontrahent_KNT.NumerNIP

                ' A result of 0 from SprawdzNIP rejects the NIP. The NIP is then cleared, and the
                ' acronym is taken from the first 20 characters of the row's first column.
                If res.SprawdzNIP("", Nip) = 0 Then
                    Form_Status_Dodaj_Opis("#PBłędny NIP: " & Nip & " !|Akronimem kontrahenta będzie: " & Mid(pom_tab_TraNag_row(0) & "", 1, 20))
                    Nip = ""

                End If

                If Nip <> "" Then
                    rKontrahent_KNT.Akronim = Nip
                    rKontrahent_KNT.NipE = Nip
                    ' Finalny is 0 when the contractor is identified by NIP and 1 when it is not.
                    rKontrahent_KNT.Finalny = 0
                Else
                    rKontrahent_KNT.Akronim = Mid(pom_tab_TraNag_row(0) & "", 1, 20)
                    rKontrahent_KNT.Finalny = 1
                End If

                ' Splits the name into 50-character pieces. A 120-character name fills Nazwa1 with
                ' characters 1–50, Nazwa2 with 51–100 and Nazwa3 with 101–120; a shorter name
                ' leaves the later pieces empty.
                rKontrahent_KNT.Nazwa1 = Mid(pom_tab_TraNag_row(0) & "", 1, 50)
                rKontrahent_KNT.Nazwa2 = Mid(pom_tab_TraNag_row(0) & "", 51, 50)
                rKontrahent_KNT.Nazwa3 = Mid(pom_tab_TraNag_row(0) & "", 101, 50)
                rKontrahent_KNT.Adres.Ulica = pom_tab_TraNag_row("Adres") & ""
                rKontrahent_KNT.Adres.KodPocztowyZKreska = pom_tab_TraNag_row("Kod pocztowy") & ""
                rKontrahent_KNT.Adres.Miasto = pom_tab_TraNag_row("Miejscowość") & ""
                rKontrahent_KNT.Adres.Poczta = pom_tab_TraNag_row("Miejscowość") & ""
                sesja_KNT.Save()
                Form_Status_Dodaj_Opis("#PDodano kontrahenta: " & pom_tab_TraNag_row(0) & " , NIP: " & Nip)
                Podmioty = sesja_KNT.CreateObject("CDN.Kontrahenci")
                ' Apostrophes are doubled so the acronym stays inside the quoted filter; for
                ' example, O'Neil becomes O''Neil.
                rKontrahent_KNT = Podmioty.Item("Knt_Kod='" & rKontrahent_KNT.Akronim.Replace("'", "''") & "'")
            Catch ex As Exception
                Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta: " & pom_tab_TraNag_row(0) & " , NIP: " & Nip & "|Użyję kontrahenta: !NIEOKREŚLONY!")
                rKontrahent_KNT = Uzyj_KNT_Nieokreslony(rKontrahent_KNT, pom_tab_TraNag_row)
            End Try
        End If
        Return rKontrahent_KNT
    End Function

    ''' <summary>
    ''' Loads the record with code !NIEOKREŚLONY! in a fresh session, ignoring the contractor passed
    ''' in. It then copies the row's NIP, name pieces and address onto that object in memory. There
    ''' is no Save here, so the values stay only on the returned object.
    ''' </summary>
    Private Function Uzyj_KNT_Nieokreslony(ByVal rKontrahent_KNT As Kontrahent, ByVal pom_tab_TraNag_row As DataRow) As Kontrahent
        sesja_KNT = JK_OPT_Login.CreateSession
        Dim Kontrahent_KNT_Kontrahenci As Object = sesja_KNT.CreateObject("CDN.Kontrahenci")
        rKontrahent_KNT = Kontrahent_KNT_Kontrahenci.Item("Knt_Kod='!NIEOKREŚLONY!'")
        rKontrahent_KNT.NipE = pom_tab_TraNag_row("Nip").ToString.Replace(" ", "").Replace("-", "").Trim
        rKontrahent_KNT.Nazwa1 = Mid(pom_tab_TraNag_row(0) & "", 1, 50)
        rKontrahent_KNT.Nazwa2 = Mid(pom_tab_TraNag_row(0) & "", 51, 50)
        rKontrahent_KNT.Nazwa3 = Mid(pom_tab_TraNag_row(0) & "", 101, 50)
        rKontrahent_KNT.Adres.Ulica = pom_tab_TraNag_row("Adres") & ""
        rKontrahent_KNT.Adres.KodPocztowyZKreska = pom_tab_TraNag_row("Kod pocztowy") & ""
        rKontrahent_KNT.Adres.Miasto = pom_tab_TraNag_row("Miejscowość") & ""
        rKontrahent_KNT.Adres.Poczta = pom_tab_TraNag_row("Miejscowość") & ""
        Return rKontrahent_KNT
    End Function

    Private Sub Button_Wczytaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Wczytaj.Click
        Wczytaj_XLS()
    End Sub

    Private Sub Button_Zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zapisz.Click
        Zapisz_XLS()
    End Sub

    Private Sub Zapisz_XLS()
        If JK_CDN_LogowanieAutomatyczne("KB;KP", ComboBox1) = True Then
            Dodaj_Vat()
            Button_Zapisz.Enabled = False
        End If
        JK_Progres_Ukryj(JK_Progres)
    End Sub

    Private Sub ComboBox_Bazy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_Bazy_Wielofirmowosc.SelectedIndexChanged
        ' Switching databases is handled only for licence numbers above 1.
        If _Licencja_WersjaNr <= 1 Then Exit Sub

        Dim TR As String()
        ' The selected text must hold at least two fields separated by semicolons; the second
        ' field becomes the Initial Catalog.
        TR = Me.ComboBox_Bazy_Wielofirmowosc.Text.Split(";"c)
        Dim connectionString As String = "Data Source=" & _Serwer & ";Initial Catalog=" & TR(1) & ";" & IIf(_Serwer_Integrated_Security = True,
                                                                                                           "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo).ToString

        ' Closes the previous shared connection and ignores any error from that step, for example
        ' when it is already closed.
        Try : Module_JK_Tabele.Connection_Baza.Close() : Catch ex As Exception : End Try
        Module_JK_Tabele.Connection_Baza = New SqlConnection(connectionString)
        Connection_Baza.Open()
        Tabela_WykonajPolecenie_Baza_Command = New SqlCommand
        Tabela_WykonajPolecenie_Baza_Command.Connection = Module_JK_Tabele.Connection_Baza
        ' The shared command is rebuilt on the new connection and given a 15-second timeout.
        Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
        Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text
        Tabeal_STAT()
    End Sub

    Private Sub Wczytaj_XLS()
        _DataTable = New System.Data.DataTable()
        Button_Zapisz.Enabled = False
        OpenFileDialog1.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        ' The file name is preset to the pattern. If the dialog is cancelled, the name keeps that
        ' pattern, and the check below skips the read.
        OpenFileDialog1.FileName = "*.xlsx"
        OpenFileDialog1.ShowDialog()
        Me.Refresh()

        If OpenFileDialog1.FileName <> "*.xls" And OpenFileDialog1.FileName <> "*.xlsx" Then
            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
            Dim Myconnection As OleDbConnection = Nothing
            Try
                ' HDR=YES treats the first sheet row as column headers, which is why Dodaj_KNT can
                ' read columns such as "Nip" and "Adres" by name.
                Dim Conn As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & OpenFileDialog1.FileName & ";Extended Properties='Excel 12.0;HDR=YES';"
                Dim komenda As String
                Dim Command As OleDbCommand
                Dim DataAdapter As OleDbDataAdapter
                ' The sheet name is the ComboBox1 text followed by "$". In demo mode TOP 5 limits
                ' the rows that are read.
                komenda = "SELECT " & IIf(demo = True, " TOP  5 ", "") & " * FROM [" & ComboBox1.Text & "$]"

                'Tworze obiekt połaczneie z baza danych
                Myconnection = New OleDb.OleDbConnection(Conn)
                'Otwieram połaczenie
                Myconnection.Open()
                'Tworze obiekt Command z polaczeniem
                Command = New OleDb.OleDbCommand(komenda, Myconnection)
                'Tworze obiejkt adaptera
                DataAdapter = New OleDb.OleDbDataAdapter(Command)
                'Wypełniam adapter danymi
                DataAdapter.Fill(_DataTable)
                'Zwalniam obiekty
                DataAdapter.Dispose()
                Command.Dispose()
                Myconnection.Close()
                Myconnection.Dispose()
                ' Saving is enabled only after a read that raised no error. On failure the button
                ' stays disabled from the start of this method.
                Button_Zapisz.Enabled = True
            Catch ex As Exception
                If Myconnection IsNot Nothing Then Myconnection.Dispose()
                JK_Progres_Ukryj(JK_Progres)
                ' Errors, such as a missing sheet or provider, are shown in a message box and the
                ' table stays empty.
                JK_Komunikat(_Tlo.Tlo_Czerwone, _Ikona.Error_48x48, "Błąd", ex.Message, "", _Button_Ikona.button_OK, "", 0, True, -1, DialogResult.OK)
            End Try
            JK_Progres_Ukryj(JK_Progres)
        End If

    End Sub

    ''' <summary>
    ''' Saves one VAT document per row, each in its own session. Column 1 gives Nazwa1, and rows
    ''' where it is null are skipped. Column 2 gives Nazwa2, column 3 the document number, column 4
    ''' all three dates, column 6 the net amount and column 7 the VAT. A failure on one row is
    ''' logged, and the loop goes on to the next row.
    ''' </summary>
    Public Sub Dodaj_Vat()

        If _DataTable.Rows.Count > 0 Then
            dodajopis("Liczba dokumentów do przeniesienia: " & _DataTable.Rows.Count & IIf(demo = True, " - wersja DEMO przenosi max 5 dokumentów.", ""))
            Dim Kontrahent_KNT As Kontrahent

            For Each Row As DataRow In _DataTable.Rows

                If IsDBNull(Row(1)) = False Then
                    dodajopis("Generuję zapisy vat dla kontrahenta: " & Row(1))
                    TSL_Status.Text = "Generuję zapisy vat dla kontrahenta: " & Row(1)
                    My.Application.DoEvents()

                    Try

                        JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                        Dim rejestr_nowy_dokuemt As CDNRVAT.VATClass = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew
                        ' Every document is linked to the placeholder contractor; the row names go
                        ' into Nazwa1 and Nazwa2 instead.
                        Kontrahent_KNT = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='!NIEOKREŚLONY!'")

                        rejestr_nowy_dokuemt.Podmiot = Kontrahent_KNT
                        rejestr_nowy_dokuemt.Nazwa1 = Row(1) & ""
                        rejestr_nowy_dokuemt.Nazwa2 = Row(2) & ""
                        rejestr_nowy_dokuemt.Dokument = Row(3) & ""
                        ' "Sprzedaż" gives Typ 2, and any other ComboBox1 text gives Typ 1. The
                        ' register takes its name from the same text.
                        rejestr_nowy_dokuemt.Typ = IIf(ComboBox1.Text = "Sprzedaż", 2, 1)
                        rejestr_nowy_dokuemt.Rejestr = ComboBox1.Text

                        Form_Status_Dodaj_Opis("#S    Ustawiono rejestr: " & rejestr_nowy_dokuemt.Rejestr)
                        If ComboBox1.Text = "Sprzedaż" Then
                            ' CDate throws for a blank or non-date cell, and the catch below logs
                            ' that row.
                            rejestr_nowy_dokuemt.DataZap = CDate(Row(4))
                            rejestr_nowy_dokuemt.DataOpe = CDate(Row(4))
                            rejestr_nowy_dokuemt.DataWys = CDate(Row(4))
                        Else
                            rejestr_nowy_dokuemt.DataZap = CDate(Row(4))
                            rejestr_nowy_dokuemt.DataOpe = CDate(Row(4))
                            rejestr_nowy_dokuemt.DataWys = CDate(Row(4))

                        End If

                        ' Looks up the payment form named 'przelew'.
                        rejestr_nowy_dokuemt.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='przelew'")

                        Dim rVATElement As VATElement = rejestr_nowy_dokuemt.Elementy.AddNew
                        ' Every document gets a single element at the 23 rate with Flaga 2.
                        rVATElement.Stawka = 23
                        rVATElement.Flaga = 2 'stawka krajowa

                        If ComboBox1.Text = "Sprzedaż" Then
                            rVATElement.Odliczenia = 1
                        Else
                            rVATElement.Odliczenia = 1
                            rVATElement.RodzajZakupu = 1
                        End If
                        rVATElement.Netto = CDec(Row(6))
                        rVATElement.VAT = CDec(Row(7))

                        Dim errw As String
                        oo()
                        ' An empty result means no duplicate was found, so the session is saved.
                        ' Otherwise the document numbers returned are logged and the row is not
                        ' saved.
                        errw = rejestr_nowy_dokuemt.SprawdzDuplikatVATEx(0)
                        If errw = "" Then
                            JK_OPT_Sesja.Save()
                            JK_Redukuj_Pamiec()
                        Else
                            dodajopis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami): " & errw)
                        End If

                    Catch ex As Exception
                        ' Adds the inner exception's message, when there is one, to the logged
                        ' error.
                        If IsNothing(ex.InnerException) = False Then
                            dodajopis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message)
                        Else
                            dodajopis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message)
                        End If
                    End Try
                End If
            Next

            ' Logs out once, after every row has been processed.
            Wylogowanie()
            My.Application.DoEvents()

        End If
        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub

    ''' <summary>
    ''' Sends the full message to the status form and shows it in the status strip. A leading #C or
    ''' #P is removed for the strip only, so "#CBłąd" appears there as "Błąd"; other prefixes stay.
    ''' </summary>
    Public Sub dodajopis(ByVal opis As String)

        Form_Status_Dodaj_Opis(opis)
        If Mid(opis, 1, 2) = "#C" Or Mid(opis, 1, 2) = "#P" Then opis = Mid(opis, 3)
        TSL_Status.Text = opis
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' A different sheet or register makes the loaded rows stale, so saving waits for a new
        ' read.
        Button_Zapisz.Enabled = False
    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged

    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged

    End Sub

End Class
