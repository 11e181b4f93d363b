''' <summary>
''' The conversion's log window: the text of the run, its progress and the Przerwij button, then
''' Zamknij once the run is over. Form1 keeps one instance for every run.
''' </summary>
Public Class LogResult
    Inherits Form

    Public Przerwij As Boolean = False
    Private Zamkniety As Boolean = False
    Private ReadOnly tx_log As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill, .Font = New Font("Courier New", 9)}
    Private ReadOnly pg_postep As New ProgressBar With {.Dock = DockStyle.Bottom, .Height = 18}
    Friend ReadOnly bt_przerwij As New Button With {.Text = "&Przerwij", .Dock = DockStyle.Bottom}
    Friend ReadOnly bt_zamknij As New Button With {.Text = "&Zamknij", .Dock = DockStyle.Bottom, .Visible = False}

    Public Sub New()
        Text = "Konwersja MITARIA - log"
        Size = New Size(640, 480)
        StartPosition = FormStartPosition.Manual
        Controls.AddRange(New Control() {tx_log, pg_postep, bt_przerwij, bt_zamknij})
        AddHandler bt_przerwij.Click, Sub() Przerwij = True
        AddHandler bt_zamknij.Click, Sub() Zamkniety = True
    End Sub

    ''' <summary>Opens the log empty, beside its owner.</summary>
    Public Sub PgStart(ByVal PokazPostep As Boolean, ByVal PokazPrzerwij As Boolean, ByVal Wlasciciel As Form, ByVal NaWierzchu As Boolean, ByVal Maksymalizuj As Boolean)
        Przerwij = False
        Zamkniety = False
        tx_log.Clear()
        pg_postep.Value = 0
        pg_postep.Visible = PokazPostep
        bt_przerwij.Visible = PokazPrzerwij
        bt_zamknij.Visible = False
        TopMost = NaWierzchu
        WindowState = If(Maksymalizuj, FormWindowState.Maximized, FormWindowState.Normal)
        If Wlasciciel IsNot Nothing Then Location = New Point(Math.Max(0, Math.Min(Wlasciciel.Right, Screen.FromControl(Wlasciciel).WorkingArea.Right - Width)), Wlasciciel.Top)
        Show(Wlasciciel)
        Application.DoEvents()
    End Sub

    Public Sub f(ByVal Tekst As String)
        tx_log.AppendText(Tekst)
        Application.DoEvents()
    End Sub

    Public Sub LogProcent(ByVal Procent As Integer)
        pg_postep.Value = Procent
    End Sub

    ''' <summary>Replaces Przerwij with Zamknij once the run is over.</summary>
    Public Sub LogPrzyciski()
        bt_przerwij.Visible = False
        bt_zamknij.Visible = True
        bt_zamknij.Focus()
    End Sub

    ''' <summary>Returns when the user closes the log with Zamknij.</summary>
    Public Sub CzekajNaZamkniecieLoguPrzyciski()
        Do Until Zamkniety
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Public Sub PgStop()
        Hide()
    End Sub

    ''' <summary>
    ''' The window's X stops a run like Przerwij and closes a finished log like Zamknij; the window
    ''' is only hidden, so that it opens again for the next run.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            If bt_zamknij.Visible Then Zamkniety = True Else Przerwij = True
        End If
        MyBase.OnFormClosing(e)
    End Sub

End Class
