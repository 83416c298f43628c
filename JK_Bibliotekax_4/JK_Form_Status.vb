' The status window: every message of the program, one after another.
Public Class JK_Form_Status
    Inherits Form

    Public Opis As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}

    Public Sub New()
        Text = "Status"
        Size = New Size(520, 320)
        Controls.Add(Opis)
    End Sub
End Class

Public Module Module_Form_Status
    Public Form_Status As JK_Form_Status

    ' Shows the status window, creating it when needed, and appends the text. "|" breaks the line; a
    ' leading #C (error), #P or #S is not shown but makes the line red, bold or grey.
    Public Sub Form_Status_Dodaj_Opis(tekst As String)
        If Form_Status Is Nothing OrElse Form_Status.IsDisposed Then Form_Status = New JK_Form_Status
        Form_Status.Show()
        Dim znacznik = Mid(tekst, 1, 2)
        If znacznik = "#C" Or znacznik = "#P" Or znacznik = "#S" Then tekst = Mid(tekst, 3)
        With Form_Status.Opis
            .Select(.TextLength, 0)
            .SelectionColor = If(znacznik = "#C", Color.Red, If(znacznik = "#S", Color.Gray, Color.Black))
            .SelectionFont = New Font(.Font, If(znacznik = "#P", FontStyle.Bold, FontStyle.Regular))
            .SelectedText = tekst.Replace("|", vbNewLine) & vbNewLine
            .ScrollToCaret()
        End With
    End Sub
End Module
