' Logging into Optima as the operator of the settings, into the company of Connection_Baza.
Public Module Module_JK_Optima
    Public JK_OPT_Login As CDNBase.Login
    Public JK_OPT_Sesja As CDNBase.AdoSession
    ''' <summary>
    ''' Read only once, on first use of the module; later registry changes do not reach these
    ''' fields.
    ''' </summary>
    Public _Operator As String = Rejestr_Odczytaj("Operator", "ADMIN")
    Public _Operator_Haslo As String = Rejestr_Odczytaj("Operator_Haslo")

    Public Function JK_CDN_LogowanieAutomatyczne(moduly As String, kontrolka As Control) As Boolean
        Try
            JK_OPT_Login = New CDNBase.Login
            ' Needs Ustal_Connection to have run: while Connection_Baza is still Nothing, the
            ' exception is caught and shown like a failed login.
            JK_OPT_Login.Zaloguj(_Operator, _Operator_Haslo, Module_JK_Tabele.Connection_Baza.Database, moduly)
            Return True
        Catch ex As Exception
            JK_OPT_Login = Nothing
            JK_Komunikat(_Tlo.Tlo_Czerwone, _Ikona.Error_48x48, "Błąd logowania do Optimy", ex.Message, "", _Button_Ikona.button_OK, "", 0, True, -1, DialogResult.OK)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Call only after a successful login, since JK_OPT_Login is Nothing otherwise.
    ''' </summary>
    Public Sub Wylogowanie()
        JK_OPT_Login.Wyloguj()
        JK_OPT_Login = Nothing
        JK_OPT_Sesja = Nothing
    End Sub
End Module
