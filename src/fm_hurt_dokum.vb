''' <summary>
''' Lets the user map ten fixed document types to editable "Mitaria" symbols and set one shared
''' positive number, then writes both into Form1's settings. Load rebuilds tblHurt from Form1's
''' current values and binds it to dg1, where only the KS column can be edited. KT holds each symbol
''' with the number appended and is recomputed by tx_numerFK_Change whenever the text box is left or
''' a cell edit ends. Saving copies rows back by position, so every path that fills the table must
''' add the ten rows in the same order.
''' </summary>
Public Class fm_hurt_dokum
    Private ReadOnly tblHurt As New DataTable
    ''' <summary>
    ''' Stays False while Load rebuilds the table so that tx_numerFK_Change does nothing until the
    ''' grid and text box are filled.
    ''' </summary>
    Private InitOK As Boolean = False
    Private Sub bt_zapisz_Click(sender As Object, e As EventArgs) Handles bt_zapisz.Click
        Dim nrFK As Integer
        ' The number is validated before the symbols, so an invalid number stops the save with the
        ' focus on the text box.
        nrFK = tx_numerFK_Change()
        If nrFK < 0 Then Exit Sub
        ' Every symbol must be non-empty; the first blank row stops the save and becomes the
        ' current cell.
        For I As Integer = 0 To tblHurt.Rows.Count - 1
            If String.IsNullOrEmpty(tblHurt.Rows(I).Item("KS").ToString.Trim) Then
                ToolTip1.Show("Symbol" & vbNewLine & "Mitaria" & vbNewLine & "nie może" & vbNewLine & "być pusty", Me, dg1.Location.X, dg1.Location.Y, 1)
                ' The message appears at the grid's top-left corner relative to the form and stays
                ' for 5000 ms.
                ToolTip1.Show("Symbol" & vbNewLine & "Mitaria" & vbNewLine & "nie może" & vbNewLine & "być pusty", Me, dg1.Location.X, dg1.Location.Y, 5000)
                dg1.Focus()
                dg1.CurrentCell = dg1.Rows(I).Cells("KS")
                Exit Sub
            End If
        Next
        ' Rows are read by index, and indexes 0 to 9 follow the order used in Load and
        ' bt_domyslne_Click; reordering those calls would save symbols under the wrong Form1
        ' fields.
        Form1.TypHurt_FS = tblHurt.Rows(0).Item("KS").ToString.Trim
        Form1.TypHurt_KFS = tblHurt.Rows(1).Item("KS").ToString.Trim
        Form1.TypHurt_PZ = tblHurt.Rows(2).Item("KS").ToString.Trim
        Form1.TypHurt_PZK = tblHurt.Rows(3).Item("KS").ToString.Trim
        Form1.TypHurt_RT = tblHurt.Rows(4).Item("KS").ToString.Trim
        Form1.TypHurt_PT = tblHurt.Rows(5).Item("KS").ToString.Trim
        Form1.TypHurt_RW = tblHurt.Rows(6).Item("KS").ToString.Trim
        Form1.TypHurt_PW = tblHurt.Rows(7).Item("KS").ToString.Trim
        Form1.TypHurt_FZ = tblHurt.Rows(8).Item("KS").ToString.Trim
        Form1.TypHurt_KFZ = tblHurt.Rows(9).Item("KS").ToString.Trim
        Form1.TypHurt_NrFK = nrFK
        ' A negative result from Init_Config_XML aborts the save with an error, so
        ' Write_Config_XML is not called and the form stays open.
        If Form1.Init_Config_XML < 0 Then
            blad("Błąd inicjalizacji katalogów startowych", Nothing, Nothing, Nothing)
            Exit Sub
        End If
        Form1.Write_Config_XML()
        Close()
    End Sub

    Private Sub bt_anuluj_Click(sender As Object, e As EventArgs) Handles bt_anuluj.Click
        Close()
    End Sub

    Private Sub tx_numerFK_Leave(sender As Object, e As EventArgs) Handles tx_numerFK.Leave
        tx_numerFK_Change()
    End Sub

    ''' <summary>
    ''' Returns the parsed number, or -1 when the form is still loading, the text is not an integer,
    ''' or the value is zero or negative. On success it rewrites KT in every row.
    ''' </summary>
    Private Function tx_numerFK_Change() As Integer
        Dim ret As Integer = -1
        If Not InitOK Then Return ret
        If Not Integer.TryParse(tx_numerFK.Text.Trim, ret) Then
            tx_numerFK.Focus()
            TipShowUni(tx_numerFK, ToolTip1, "Musi być numerem", True, 1.5D)
            Return -1
        End If
        If ret <= 0 Then
            tx_numerFK.Focus()
            TipShowUni(tx_numerFK, ToolTip1, "Musi wartością dodatnią", True, 1.5D)
            Return -1
        End If
        For I As Integer = 0 To tblHurt.Rows.Count - 1
            ' For example, KS "HSFV" with a number of 3 gives KT "HSFV3".
            tblHurt.Rows(I).Item("KT") = tblHurt.Rows(I).Item("KS") + ret.ToString
        Next
        Return ret
    End Function

    Private Sub fm_hurt_dokum_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InitOK = False
        ' Clearing data, rows and columns lets the form be reloaded without duplicate columns,
        ' because tblHurt belongs to the form instance and keeps its contents between loads.
        tblHurt.Clear()
        tblHurt.Rows.Clear()
        tblHurt.Columns.Clear()
        tblHurt.Columns.Add("RD", GetType(String))
        tblHurt.Columns.Add("KS", GetType(String))
        tblHurt.Columns.Add("KT", GetType(String))
        tblHurt.Columns.Add("GT", GetType(String))
        tblHurt.Columns.Add("GTK", GetType(String))
        dg1.DataSource = tblHurt
        dg1.Columns("RD").HeaderText = "Typ dokukentu"
        dg1.Columns("RD").Width = 260
        dg1.Columns("RD").ReadOnly = True
        dg1.Columns("KS").HeaderText = "Symbol Mitaria"
        dg1.Columns("KS").Width = 90
        ' KS is the only editable column; the other four are derived or descriptive.
        dg1.Columns("KS").ReadOnly = False
        dg1.Columns("KT").HeaderText = "Symbol Mitaria do konwersji"
        dg1.Columns("KT").Width = 90
        dg1.Columns("KT").ReadOnly = True
        dg1.Columns("GT").HeaderText = "Typ dokumentu Insert GT"
        dg1.Columns("GT").Width = 250
        dg1.Columns("GT").ReadOnly = True
        dg1.Columns("GTK").HeaderText = "Kategoria dokumentu Insert GT"
        dg1.Columns("GTK").Width = 250
        dg1.Columns("GTK").ReadOnly = True

        ' The order of these ten calls sets the row indexes that bt_zapisz_Click reads back.
        dodaj_opis_kat(tblHurt, "Faktura Sprzedaży", "FS - Faktura Sprzedaży", Form1.TypHurt_FS, "Sprzedaż", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Korekta Faktury Sprzedaży", "KFS - Korekta Faktury Sprzedaży", Form1.TypHurt_KFS, "Sprzedaż", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Przychód Zewnętrzny", "FZ - Faktura Zakupu", Form1.TypHurt_PZ, "Magazyn", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Korekta Przychodu Zewnętrznego", "KFZ - Korekta Faktury Zakupu", Form1.TypHurt_PZK, "Magazyn", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Rozchód Techniczny", "RW - Rozchód Wewnętrzny", Form1.TypHurt_RT, "RT", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Przychód Techniczny", "PW - Przychód Wewnętrzny", Form1.TypHurt_PT, "RT", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Rozchód Wewnętrzny", "RW - Rozchód Wewnętrzny", Form1.TypHurt_RW, "RW", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Przychód Wewnętrzny", "PW - Przychód Wewnętrzny", Form1.TypHurt_PW, "RW", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Faktura Zakupu", "FZ - Faktura Zakupu", Form1.TypHurt_FZ, "Zakup", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Korekta Faktury Zakupu", "KFZ - Korekta Faktury Zakupu", Form1.TypHurt_KFZ, "Zakup", Form1.TypHurt_NrFK)

        tx_numerFK.Text = Form1.TypHurt_NrFK.ToString
        ' Set last, so the Text assignment above cannot trigger a recalculation on a half-built
        ' table.
        InitOK = True
    End Sub
    Private Sub dodaj_opis_kat(dt As DataTable,
                               Dokument As String,
                               RodzajGT As String,
                               RodzajKam As String,
                               kategoria As String,
                               numerFK As Integer)
        ' Builds one row with all fields trimmed and KT set to the symbol followed by numerFK.
        Dim wr As DataRow = dt.NewRow
        wr.Item("RD") = Dokument.Trim
        wr.Item("KS") = RodzajKam.Trim
        wr.Item("KT") = RodzajKam.Trim & numerFK.ToString
        wr.Item("GT") = RodzajGT.Trim
        wr.Item("GTK") = kategoria.Trim
        dt.Rows.Add(wr)
    End Sub

    Private Sub bt_domyslne_Click(sender As Object, e As EventArgs) Handles bt_domyslne.Click
        ' The dialog's default button is No, and answering No leaves the table unchanged.
        If MsgBox("Czy na pewno przywrócić domyślne parametry symboli dokumentów ?", vbQuestion + vbYesNo + vbDefaultButton2, "Pytanie") = MsgBoxResult.No Then Exit Sub
        ' Only rows are cleared, so the columns and grid bindings set in Load remain in place.
        tblHurt.Rows.Clear()
        ' These defaults exist only in the grid until the user saves. KT uses the stored
        ' Form1.TypHurt_NrFK rather than the text box value until the next recalculation.
        dodaj_opis_kat(tblHurt, "Faktura Sprzedaży", "FS - Faktura Sprzedaży", "HSFV", "Sprzedaż", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Korekta Faktury Sprzedaży", "KFS - Korekta Faktury Sprzedaży", "HSFVK", "Sprzedaż", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Przychód Zewnętrzny", "FZ - Faktura Zakupu", "HZPZ", "Magazyn", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Korekta Przychodu Zewnętrznego", "KFZ - Korekta Faktury Zakupu", "HZPZK", "Magazyn", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Rozchód Techniczny", "RW - Rozchód Wewnętrzny", "HSRT", "RT", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Przychód Techniczny", "PW - Przychód Wewnętrzny", "HZPT", "RT", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Rozchód Wewnętrzny", "RW - Rozchód Wewnętrzny", "HSRW", "RW", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Przychód Wewnętrzny", "PW - Przychód Wewnętrzny", "HZPW", "RW", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Faktura Zakupu", "FZ - Faktura Zakupu", "HZFV", "Zakup", Form1.TypHurt_NrFK)
        dodaj_opis_kat(tblHurt, "Korekta Faktury Zakupu", "KFZ - Korekta Faktury Zakupu", "HZFVK", "Zakup", Form1.TypHurt_NrFK)

    End Sub

    Private Sub dg1_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dg1.CellEndEdit
        ' Checks every row, not just the edited cell, so a blank symbol anywhere blocks the KT
        ' refresh below.
        For I As Integer = 0 To tblHurt.Rows.Count - 1
            If String.IsNullOrEmpty(tblHurt.Rows(I).Item("KS").ToString.Trim) Then
                ToolTip1.Show("Symbol" & vbNewLine & "Mitaria" & vbNewLine & "nie może" & vbNewLine & "być pusty", Me, dg1.Location.X, dg1.Location.Y, 1)
                ToolTip1.Show("Symbol" & vbNewLine & "Mitaria" & vbNewLine & "nie może" & vbNewLine & "być pusty", Me, dg1.Location.X, dg1.Location.Y, 5000)
                dg1.Focus()
                ' Focus goes to the edited row's symbol cell once the grid has finished moving to
                ' the next one; setting it inside this handler is a reentrant cell change.
                dg1.BeginInvoke(New Action(Sub() dg1.CurrentCell = dg1.Rows(e.RowIndex).Cells("KS")))
                dg1.Focus()
                Exit Sub
            End If
        Next
        ' Runs only when all symbols are non-empty, so KT is never rebuilt from a blank symbol. An
        ' invalid number here moves the focus to the text box.
        tx_numerFK_Change()
        Exit Sub
    End Sub

End Class
