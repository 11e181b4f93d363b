''' <summary>
''' The O programie window: the program's title, its version and licence, and a button that
''' closes it.
''' </summary>
Public Class fm_about
    Inherits Form

    ''' <summary>
    ''' The title is fixed here; only the version and licence labels are left empty, and init fills
    ''' them each time it opens the window.
    ''' </summary>
    Friend ReadOnly lb_tytul As New Label With {.Text = "Program do konwersji MITARIA do INSERT GT/NEXO", .Font = New Font("Arial", 12, FontStyle.Bold), .Location = New Point(12, 15), .Size = New Size(460, 25), .TextAlign = ContentAlignment.MiddleCenter}
    Friend ReadOnly lb_wersja As New Label With {.Location = New Point(12, 55), .Size = New Size(460, 20), .TextAlign = ContentAlignment.MiddleCenter}
    Friend ReadOnly lb_licencja As New Label With {.Location = New Point(12, 80), .Size = New Size(460, 40), .TextAlign = ContentAlignment.MiddleCenter}
    ''' <summary>
    ''' DialogResult OK lets a click close the modal dialog with no Click handler, and AcceptButton
    ''' below gives Enter the same effect.
    ''' </summary>
    Friend ReadOnly bt_ok As New Button With {.Text = "&OK", .Location = New Point(200, 130), .Size = New Size(84, 26), .DialogResult = DialogResult.OK}

    Public Sub New()
        Text = "O programie"
        ClientSize = New Size(484, 170)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Controls.AddRange(New Control() {lb_tytul, lb_wersja, lb_licencja, bt_ok})
        AcceptButton = bt_ok
    End Sub

    ''' <summary>Fills the texts and shows the window modally.</summary>
    Public Sub init(ByVal NaWierzchu As Boolean, ByVal PokazNaPasku As Boolean)
        ' Both texts are read from Form1 on every call, so a version or licence name changed since
        ' the last opening is shown.
        lb_wersja.Text = "Wersja: " & Form1.Reg_Proj_Wersja
        lb_licencja.Text = "Licencja dla: " & Form1.LicenseName
        TopMost = NaWierzchu
        ShowInTaskbar = PokazNaPasku
        ' ShowDialog blocks the caller until OK or the close box ends the dialog.
        ShowDialog()
    End Sub

End Class
