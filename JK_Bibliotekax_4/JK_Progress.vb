' A small busy window, shown centred over a form while it works.
Public Class JK_Progress
    Inherits Form

    ''' <summary>
    ''' Borderless and outside the taskbar, placed by hand: JK_Progres_Pokaz_Center_Form sets
    ''' Location before each Show.
    ''' </summary>
    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.Manual
        ShowInTaskbar = False
        Size = New Size(220, 60)
        Controls.Add(New Label With {.Text = "Proszę czekać...", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .BorderStyle = BorderStyle.FixedSingle})
    End Sub

    Public Shared Sub JK_Progres_Pokaz_Center_Form(form As Form, progres As JK_Progress)
        ' Centred on the form's outer screen bounds: a form at Left 100, Width 800 puts the
        ' 220-wide window at 100 + 290 = 390.
        progres.Location = New Point(form.Left + (form.Width - progres.Width) \ 2, form.Top + (form.Height - progres.Height) \ 2)
        progres.Show()
        progres.Refresh()
    End Sub

    Public Shared Sub JK_Progres_Ukryj(progres As JK_Progress)
        progres.Hide()
    End Sub
End Class
