' The base of the program's windows: a status strip on top and at the bottom, and the form's options
' (right click) with "Informacje o programie".
Public Class Form_Pusta
    Inherits Form

    Public SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top}
    Public SS_Dolny As New StatusStrip
    Public TSL_Status As New ToolStripStatusLabel With {.Spring = True}
    Public _Form_Opcje As New ContextMenuStrip

    Public Sub New()
        SS_Dolny.Items.Add(TSL_Status)
        _Form_Opcje.Items.Add("Informacje o programie", Nothing, AddressOf Informacje_O_Programie)
        ContextMenuStrip = _Form_Opcje
        Controls.Add(SS_Gorny)
        Controls.Add(SS_Dolny)
    End Sub

    ' The program's name, version and licence, and each additional parameter with its value; a
    ' parameter with choices is changed by choosing one, and the choice is saved.
    Private Sub Informacje_O_Programie(sender As Object, e As EventArgs)
        Dim okno As New Form With {.Text = "Informacje o programie", .Size = New Size(560, 260), .StartPosition = FormStartPosition.CenterScreen}
        Dim tabela As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
        tabela.Controls.Add(New Label With {.AutoSize = True, .Text = Application.ProductName & " ver." & Application.ProductVersion & vbNewLine & "Licencja: " & _Licencja_Wersja})
        tabela.SetColumnSpan(tabela.Controls(0), 2)
        For Each parametr In MyApp_Par_Dodatkowe
            tabela.Controls.Add(New Label With {.AutoSize = True, .Text = parametr.Nazwa})
            If parametr.Wybor Is Nothing Then
                tabela.Controls.Add(New Label With {.AutoSize = True, .Text = Rejestr_Odczytaj(parametr.Nazwa)})
            Else
                Dim lista As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                lista.Items.AddRange(parametr.Wybor)
                lista.SelectedItem = Rejestr_Odczytaj(parametr.Nazwa)
                AddHandler lista.SelectedIndexChanged, Sub() Rejestr_Zapisz(parametr.Nazwa, lista.SelectedItem)
                tabela.Controls.Add(lista)
            End If
        Next
        okno.Controls.Add(tabela)
        okno.ShowDialog(Me)
    End Sub
End Class
