Public Module Module_JK
    ' No licence can be had: the program stays the unlicensed demo.
    Public _Czy_Wersja_Demo As Boolean = True
    Public _Licencja_WersjaNr As Integer = 0
    Public _Licencja_Wersja As String = "DEMO"

    Public MyApp_Par_Dodatkowe As New Par_Dodatkowe

    Public Class Par_Dodatkowy
        Public Nazwa, Domyslna, Opis As String
        Public Wybor As String()
    End Class

    ' The program's additional parameters, shown and changed in "Informacje o programie".
    Public Class Par_Dodatkowe
        Inherits List(Of Par_Dodatkowy)

        Public Sub AddNew(nazwa As String, domyslna As String, Optional opis As String = "", Optional wybor As String() = Nothing)
            Add(New Par_Dodatkowy With {.Nazwa = nazwa, .Domyslna = domyslna, .Opis = opis, .Wybor = wybor})
        End Sub
    End Class

    Private Function Klucz() As Microsoft.Win32.RegistryKey
        Return Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\" & Application.ProductName)
    End Function

    Public Sub Rejestr_Zapisz(nazwa As String, wartosc As String)
        Using k = Klucz()
            k.SetValue(nazwa, wartosc)
        End Using
    End Sub

    ' An unset value reads as the given default, else as the default of the additional parameter.
    Public Function Rejestr_Odczytaj(nazwa As String, Optional domyslna As String = "") As String
        Dim parametr = MyApp_Par_Dodatkowe.Find(Function(p) p.Nazwa = nazwa)
        If domyslna = "" AndAlso parametr IsNot Nothing Then domyslna = parametr.Domyslna
        Using k = Klucz()
            Return CStr(k.GetValue(nazwa, domyslna))
        End Using
    End Function

    ' Obscures a text for storage: each character is shifted by 7.
    Public Function JK_Kr(tekst As String) As String
        Return New String(tekst.Select(Function(z) ChrW(AscW(z) + 7)).ToArray)
    End Function

    Public Enum _Tlo
        Tlo_Czerwone
    End Enum

    Public Enum _Ikona
        Error_48x48
    End Enum

    ' 0 is no button; a button closes the window with its DialogResult.
    Public Enum _Button_Ikona
        button_OK = DialogResult.OK
    End Enum

    ' A message window; with a time (in ms) other than -1 it closes by itself with the default result.
    Public Function JK_Komunikat(tlo As _Tlo, ikona As _Ikona, tytul As String, tresc As String, tekst1 As String, przycisk1 As _Button_Ikona,
                                 tekst2 As String, przycisk2 As _Button_Ikona, modalny As Boolean, czas As Integer, domyslny As DialogResult) As DialogResult
        Dim okno As New Form With {.Text = tytul, .Size = New Size(440, 200), .StartPosition = FormStartPosition.CenterScreen,
                                   .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False}
        If tlo = _Tlo.Tlo_Czerwone Then okno.BackColor = Color.MistyRose
        If ikona = _Ikona.Error_48x48 Then okno.Controls.Add(New PictureBox With {.Image = SystemIcons.Error.ToBitmap, .Bounds = New Rectangle(12, 12, 48, 48), .SizeMode = PictureBoxSizeMode.StretchImage})
        okno.Controls.Add(New Label With {.Text = tresc, .Bounds = New Rectangle(72, 12, 340, 100)})
        Dim x = 330
        For Each przycisk In {New KeyValuePair(Of _Button_Ikona, String)(przycisk2, tekst2), New KeyValuePair(Of _Button_Ikona, String)(przycisk1, tekst1)}
            If przycisk.Key = 0 Then Continue For
            okno.Controls.Add(New Button With {.Text = If(przycisk.Value = "", przycisk.Key.ToString.Substring(7), przycisk.Value), .DialogResult = przycisk.Key, .Bounds = New Rectangle(x, 125, 90, 28)})
            x -= 100
        Next
        If czas <> -1 Then
            Dim zegar As New Timer With {.Interval = czas, .Enabled = True}
            AddHandler zegar.Tick, Sub()
                                       zegar.Dispose()
                                       okno.DialogResult = domyslny
                                       okno.Close()
                                   End Sub
        End If
        If Not modalny Then okno.Show() : Return domyslny
        Return okno.ShowDialog()
    End Function

    ' Buttons show the border colour the designer gave them while the mouse is over them.
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(kontrolka As Control)
        For Each c As Control In kontrolka.Controls
            If TypeOf c Is Button Then
                AddHandler c.MouseEnter, Sub(s, e) CType(s, Button).FlatStyle = FlatStyle.Flat
                AddHandler c.MouseLeave, Sub(s, e) CType(s, Button).FlatStyle = FlatStyle.Standard
            End If
            JK_Dodaj_Handler_MouseEnter_Leave(c)
        Next
    End Sub

    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ' Keeps the windows responsive between rows.
    Public Sub oo()
        Application.DoEvents()
    End Sub
End Module
