Imports System.Data.SqlClient

' The company database on SQL Server. The settings are read from the registry; by default they
' point at this machine with an SQL login.
Public Module Module_JK_Tabele
    Public _Wspolpraca_Z_Optima, _Sprawdzac_Wersje As Boolean
    Public _Serwer As String = Rejestr_Odczytaj("Serwer", "localhost")
    Public _Serwer_Integrated_Security As Boolean = CBool(Rejestr_Odczytaj("Serwer_Integrated_Security", "False"))
    Public _Serwer_User As String = Rejestr_Odczytaj("Serwer_User", "sa")
    Public _Serwer_Haslo As String = Rejestr_Odczytaj("Serwer_Haslo")
    Public _Serwer_Baza As String = Rejestr_Odczytaj("Serwer_Baza", "CDN_Firma_Demo")

    Public Connection_Baza As SqlConnection
    Public Tabela_WykonajPolecenie_Baza_Command As SqlCommand
    Private Form_Glowny As Form_Pusta

    ' Connects to the company database and sets form.Tag True; when that fails, shows the error and
    ' sets form.Tag False.
    Public Sub Ustal_Connection(form As Form_Pusta, moduly As String, pokaz As Boolean)
        Form_Glowny = form
        Try
            Connection_Baza = New SqlConnection("Data Source=" & _Serwer & ";Initial Catalog=" & _Serwer_Baza & ";" & If(_Serwer_Integrated_Security,
                                                "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo))
            Connection_Baza.Open()
            Tabela_WykonajPolecenie_Baza_Command = New SqlCommand With {.Connection = Connection_Baza, .CommandTimeout = 15, .CommandType = CommandType.Text}
            Tabeal_STAT()
            form.Tag = True
        Catch ex As Exception
            JK_Komunikat(_Tlo.Tlo_Czerwone, _Ikona.Error_48x48, "Błąd połączenia z serwerem " & _Serwer, ex.Message, "", _Button_Ikona.button_OK, "", 0, True, -1, DialogResult.OK)
            form.Tag = False
        End Try
    End Sub

    ' Shows the server and database now connected in the top status strip.
    Public Sub Tabeal_STAT()
        Form_Glowny.SS_Gorny.Items.Clear()
        Form_Glowny.SS_Gorny.Items.Add("Serwer: " & Connection_Baza.DataSource & "   Baza: " & Connection_Baza.Database)
    End Sub

    ' Fills the form's company list with "name;database" of each company and selects the current one.
    Public Sub JK_OPT_Wielofirmowosc(form As Form)
        Dim lista As ComboBox = form.Controls("ComboBox_Bazy_Wielofirmowosc")
        Dim biezaca = -1
        Tabela_WykonajPolecenie_Baza_Command.CommandText = "SELECT Nazwa, Baza FROM Bazy ORDER BY Nazwa"
        Using r = Tabela_WykonajPolecenie_Baza_Command.ExecuteReader()
            Do While r.Read()
                If r(1) = Connection_Baza.Database Then biezaca = lista.Items.Count
                lista.Items.Add(r(0) & ";" & r(1))
            Loop
        End Using
        lista.SelectedIndex = biezaca
    End Sub
End Module
