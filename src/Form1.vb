' A Windows form that converts a source data file (XML or DBF) into an EPP text file. The user
' picks the source file and the .epp target, fills in a warehouse symbol, and presses convert.
' konwersja checks those inputs and hands off by file extension to konwersja_XML or konwersja_DBF.
' ZapiszEPPXML writes the EPP file through one StreamWriter in a fixed order: header, documents,
' counterparties, delivery-end dates, split-payment statuses, then JPK markers. Each section runs
' only while the previous one returned True and fmLogRes.Przerwij is not set. Shared fields hold
' licence and demo state, and the instance string arrays list the fields that each source layout
' must have.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared licence and demo state. ProgramNumer and MinWersjaUprawenien are read by the LicInfo
    ''' initializer, and shared fields get their values before any instance field.
    ''' </summary>
    Public Shared ProgramNumer As Byte = 5
    Public Shared WersjaUprawenien As Integer = 200
    Public Shared MinWersjaUprawenien As Integer = 200
    Public Shared lic_numer As Integer = -1
    Public Shared VerifiedNip As String = ""
    Public Shared LicenseName As String = "Wersja Demonstracyjna"
    Public Shared Demo As Boolean = True
    Public Shared Licencja_Numer As Integer = 0
    Public Shared WersjaUprawHurt As Boolean = False
    Public Shared WersjaUprawApteka As Boolean = False

    Public Shared SerwisInsert As Boolean = False
    Public Shared Login_Serwis As String = ""
    Public Shared Haslo_Serwis As String = ""
    Public Shared Reg_Proj_Wersja As String = "2.02 05.02.2021"

    ''' <summary>
    ''' Built once per form instance from the shared program number and minimum entitlement version,
    ''' with -1 as the last argument.
    ''' </summary>
    Public LicInfo As New RALSAZALicense(Form1.ProgramNumer, Form1.MinWersjaUprawenien, Nothing, Nothing, -1)
    Public DemoDT As DateTime = New Date(2022, 1, 15) 'data graniczna demo - nie używana gdy są uprawnienia
    Public Const reg_proj As String = "Mitaria GT NEXO"
    Public Const reg_proj_xml As String = "LorvoVia"

    Public Shared DemoData As Date
    Public Shared Data_Waznosci_Hasla As Date
    Public Shared Liczba_Stanowisk As Integer
    Public XML_konfig_file As String = "MitariaHurt.xml"
    Public XML_konfig_dir As String = ""
    Private fmLogRes As LogResult = New LogResult()
    Public WersjaDoPisania As Boolean = False

    ''' <summary>
    ''' Rate table of five decimal VAT percentages.
    ''' </summary>
    Public stvat() As Decimal = {22, 12, 7, 5, 3}
    Public pvat() As Decimal = {-1, -1, -1, -1, -1, -1, -1, -1}

    ''' <summary>
    ''' Field names for the plain source layout; SprzawdzTabele can check a loaded DataTable against
    ''' a list like this one.
    ''' </summary>
    Public mitariadefs() As String = {"TYPK", "TYPR", "TYPD", "DTA1", "DTA2", "DTA3", "DTA4", "NKNT", "NDOK", "NDKR", "OPIS", "OSID", "P01", "P02", "P03", "P04", "P05", "P06", "P07", "P08", "P09", "P10", "P11", "P12", "P13", "P14", "P15", "P16", "P17", "P18", "P19", "P20", "P21", "P22", "P23", "P24", "P25", "P26", "P27", "P28", "P29", "P30", "P31", "P32", "P33", "P34", "P35", "P36", "P37", "P38", "P39", "P40", "KONV", "FPLT", "NZWK", "ADRK", "NIPK", "FISO", "UWAG", "KFFK", "KTFK"}
    ''' <summary>
    ''' Same fields as mitariadefs plus P51–P58 and P61–P88, which include every non-empty name in
    ''' pola_netto and pola_vat.
    ''' </summary>
    Public mitariadefsvat23() As String = {"TYPK", "TYPR", "TYPD", "DTA1", "DTA2", "DTA3", "DTA4", "NKNT", "NDOK", "NDKR", "OPIS", "OSID", "P01", "P02", "P03", "P04", "P05", "P06", "P07", "P08", "P09", "P10", "P11", "P12", "P13", "P14", "P15", "P16", "P17", "P18", "P19", "P20", "P21", "P22", "P23", "P24", "P25", "P26", "P27", "P28", "P29", "P30", "P31", "P32", "P33", "P34", "P35", "P36", "P37", "P38", "P39", "P40", "KONV", "FPLT", "NZWK", "ADRK", "NIPK", "FISO", "UWAG", "KFFK", "KTFK", "P51", "P52", "P53", "P54", "P55", "P56", "P57", "P58", "P61", "P62", "P63", "P66", "P67", "P68", "P71", "P72", "P73", "P74", "P75", "P76", "P77", "P78", "P81", "P82", "P83", "P86", "P87", "P88"}

    ''' <summary>
    ''' Unlike mitariadefsvat23, this list stops at P34 and has no FISO, UWAG, KFFK or KTFK fields.
    ''' </summary>
    Public mitariadefsvat23hurt() As String = {"TYPK", "TYPR", "TYPD", "DTA1", "DTA2", "DTA3", "DTA4", "NKNT", "NDOK", "NDKR", "OPIS", "OSID", "P01", "P02", "P03", "P04", "P05", "P06", "P07", "P08", "P09", "P10", "P11", "P12", "P13", "P14", "P15", "P16", "P17", "P18", "P19", "P20", "P21", "P22", "P23", "P24", "P25", "P26", "P27", "P28", "P29", "P30", "P31", "P32", "P33", "P34", "KONV", "FPLT", "NZWK", "ADRK", "NIPK", "P51", "P52", "P53", "P54", "P55", "P56", "P57", "P58", "P61", "P62", "P63", "P66", "P67", "P68", "P71", "P72", "P73", "P74", "P75", "P76", "P77", "P78", "P81", "P82", "P83", "P86", "P87", "P88"}


    Public ConversionProfile As String = "MAZ"
    Public RodzajMitaria As Byte 'domyślnie 0 - Mitaria Apteka, 1 - Mitaria Hurt

    ''' <summary>
    ''' pola_netto, pola_vat and stawka_Vat line up by position, eight entries each: index 0 pairs
    ''' rate "23" with P51 and P61. The empty VAT names at indices 3 and 4 fall on rates "0" and
    ''' "zw".
    ''' </summary>
    Public pola_netto() As String = {"P51", "P52", "P53", "P54", "P55", "P56", "P57", "P58"}
    Public pola_vat() As String = {"P61", "P62", "P63", "", "", "P66", "P67", "P68"}

    Public stawka_Vat() As String = {"23", "8", "5", "0", "zw", "22", "7", "3"}
    ''' <summary>
    ''' JPK marker codes, in the order the marker names appear.
    ''' </summary>
    Public JpkMarkers() As String = {"SW", "EE", "TP", "TT_WNT", "TT_D", "MR_T", "MR_UZ", "I_42", "I_63", "B_SPV", "B_SPV_DOSTAWA", "B_MPV_PROWIZJA", "MPP", "IMP", "GTU_01", "GTU_02", "GTU_03", "GTU_04", "GTU_05", "GTU_06", "GTU_07", "GTU_08", "GTU_09", "GTU_10", "GTU_11", "GTU_12", "GTU_13"}
    ''' <summary>
    ''' Document-type symbols and a numeric type used for the wholesale variant.
    ''' </summary>
    Public TypHurt_NrFK As Integer = 1
    Public TypHurt_FS As String = "HSFV"
    Public TypHurt_FZ As String = "HZFV"
    Public TypHurt_KFZ As String = "HZFVK"
    Public TypHurt_KFS As String = "HSFVK"
    Public TypHurt_PZ As String = "HZPZ"
    Public TypHurt_PZK As String = "HZPZK"
    Public TypHurt_RT As String = "HSRT"
    Public TypHurt_PT As String = "HZPT"
    Public TypHurt_RW As String = "HSRW"
    Public TypHurt_PW As String = "HZPW"

    ''' <summary>
    ''' Last directory chosen in each browse dialog, used as the dialog's starting folder next time.
    ''' </summary>
    Private Katalog_Mitaria As String = "C:\"
    Private Katalog_Insert As String = "C:\"

    'Wymagane przez Projektanta formularzy systemu Windows
    Private components As System.ComponentModel.IContainer

    Friend WithEvents OprogramieToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents LanguageComboBox As ComboBox
    Friend WithEvents KhCombo As ComboBox
    Friend WithEvents PlLabel As Label
    Friend WithEvents KhLabel As Label
    Friend WithEvents lb_demo As Label
    Friend WithEvents MagLabel As Label
    Friend WithEvents MagTextBox As TextBox
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents lb_status As ToolStripStatusLabel
    Friend WithEvents ProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lb_licencja As Label
    Friend WithEvents ch_kategoriaMag As CheckBox
    Friend WithEvents lb_FaktWewn As Label
    Friend WithEvents cmb_FaktWewn As ComboBox
    Friend WithEvents bt_kategorie As Button
    Friend WithEvents menu_mitaria_hurt_konfig As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents cmb_RaportFisk As ComboBox
    Friend WithEvents lb_RaportFisk As Label
    Friend WithEvents bt_exit As Button
    Friend WithEvents bt_konwersja As Button


    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Maps the combo index to a conversion profile. Index 0 and any unexpected index, including -1
    ''' when nothing is selected, give "MAZ". The profile is saved through WriteConfigkey before the
    ''' conversion starts.
    ''' </summary>
    Private Sub bt_konwersja_Click(sender As Object, e As EventArgs) Handles bt_konwersja.Click
        Select Case LanguageComboBox.SelectedIndex
            Case 0
                ConversionProfile = "MAZ"
            Case 1
                ConversionProfile = "LAT"
            Case 2
                ConversionProfile = "WIN"
            Case Else
                ConversionProfile = "MAZ"
        End Select

        WriteConfigkey()

        konwersja()
    End Sub

    ''' <summary>
    ''' The End statement stops the process at once, so no form-closing events run after the pending
    ''' messages are pumped.
    ''' </summary>
    Private Sub bt_exit_Click(sender As Object, e As EventArgs) Handles bt_exit.Click
        Application.DoEvents()
        End
    End Sub
    ''' <summary>
    ''' Reuses the button handler, which ignores its sender and event arguments, so passing Nothing
    ''' is harmless.
    ''' </summary>
    Private Sub KonwersjaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles KonwersjaToolStripMenuItem.Click
        bt_konwersja_Click(Nothing, Nothing)
    End Sub
    Private Sub WyjscieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WyjscieToolStripMenuItem.Click
        Application.DoEvents()
        End
    End Sub

    ''' <summary>
    ''' The help PDF is looked for next to the executable: argument 0, stripped of quotes, gives the
    ''' directory. If that directory comes back empty, the current directory is used.
    ''' </summary>
    Private Sub OpisToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpisToolStripMenuItem.Click
        Dim NazwaOpisu As String = IO.Path.GetDirectoryName(Environment.GetCommandLineArgs(0).Replace("""", "").Trim())

        If String.IsNullOrEmpty(NazwaOpisu) Then NazwaOpisu = System.Environment.CurrentDirectory
        NazwaOpisu += "\Opis Programu MITARIA GT.pdf"

        ' A path of 250 characters or more gets a message instead of an attempt to open. If the
        ' PDF simply does not exist, nothing happens.
        If NazwaOpisu.Length < 250 Then
            Try
                If System.IO.File.Exists(NazwaOpisu) Then
                    System.Diagnostics.Process.Start(NazwaOpisu)
                End If

            Catch ex As Exception
                MsgBox("Błąd uruchomienia opisu. Opis błędu: " & ex.Message, MsgBoxStyle.Critical, "Mitaria GT")
            End Try
        Else
            MsgBox("Zbyt długa ścieżka-katalog dostępu do pliku pomocy" & vbNewLine & NazwaOpisu, MsgBoxStyle.Critical, "Mitaria GT")
        End If

    End Sub

    Private Sub OprogramieToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles OprogramieToolStripMenuItem1.Click

        Dim fm_c As fm_about = New fm_about()
        fm_c.init(False, False)
        fm_c.Dispose()
    End Sub

    ''' <summary>
    ''' The chosen file name goes into the text box even when the directory cannot be extracted. In
    ''' that case Katalog_Mitaria keeps its old value.
    ''' </summary>
    Private Sub bt_przegl_mitaria_Click(sender As Object, e As EventArgs) Handles bt_przegl_mitaria.Click
        Dim OpenKam As OpenFileDialog = New OpenFileDialog

        OpenKam.InitialDirectory = Katalog_Mitaria
        OpenKam.Filter = "Pliki XML/DBF (*.xml,*.dbf)|*.xml;*.dbf|Wszystkie pliki (*.*)|*.*"
        OpenKam.FilterIndex = 1
        OpenKam.RestoreDirectory = True
        OpenKam.Title = "Wybierz plik danych z Mitaria"

        If OpenKam.ShowDialog() = Windows.Forms.DialogResult.OK Then
            tx_file_mitaria.Text = OpenKam.FileName.Trim

            Try
                Katalog_Mitaria = IO.Path.GetDirectoryName(OpenKam.FileName.Trim)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Picks the output .epp path. The file is only created later by ZapiszEPPXML, which overwrites
    ''' it.
    ''' </summary>
    Private Sub bt_przegl_insert_Click(sender As Object, e As EventArgs) Handles bt_przegl_insert.Click
        Dim SavInsert As SaveFileDialog = New SaveFileDialog
        SavInsert.InitialDirectory = Katalog_Insert
        SavInsert.Filter = "Pliki EPP (*.epp)|*.epp|Wszystkie pliki (*.*)|*.*"
        SavInsert.FilterIndex = 1
        SavInsert.RestoreDirectory = True
        SavInsert.Title = "Wybierz plik do zapisu danych w formacie Insert"

        If SavInsert.ShowDialog() = Windows.Forms.DialogResult.OK Then
            tx_file_insert.Text = SavInsert.FileName.Trim

            Try
                Katalog_Insert = IO.Path.GetDirectoryName(SavInsert.FileName.Trim)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when every name in TabelaDef can be read from the first row; otherwise it returns
    ''' the first name that fails. An empty table fails on the first name, because Rows(0) throws.
    ''' An empty TabelaDef returns "" without touching the rows. A TabelaDef of Nothing throws
    ''' before mn changes, so the result is "Pole Niezdefiniowane".
    ''' </summary>
    Public Function SprawdzTabele(ByVal Tabela As DataTable, ByVal TabelaDef() As String) As String
        Dim mn As String = "Pole Niezdefiniowane"
        Dim Err As String

        Try
            For Each POLE As String In TabelaDef
                mn = POLE
                Dim tt As Type = Tabela.Rows(0).Item(POLE).GetType
            Next
            Err = ""
        Catch ex As Exception
            Err = mn
        End Try

        Return Err
    End Function

    ''' <summary>
    ''' Validates the form in order and stops at the first problem, showing a tooltip on the
    ''' offending control.
    ''' </summary>
    Private Sub konwersja()
        If Not IO.File.Exists(tx_file_mitaria.Text) Then
            Wspolne_RALSAZA.TipShowUni(tx_file_mitaria, ToolTip1, "Brak podanego" & vbNewLine & "pliku Mitaria", True, 1.5D)
            Exit Sub
        End If

        If tx_file_insert.Text.Trim.Length = 0 Then
            Wspolne_RALSAZA.TipShowUni(tx_file_insert, ToolTip1, "Nie podano" & vbNewLine & "nazwy pliku" & vbNewLine & "Insert *.epp", True, 1.5D)
            Exit Sub
        End If

        If String.IsNullOrEmpty(MagTextBox.Text.Trim) Then
            Wspolne_RALSAZA.TipShowUni(MagTextBox, ToolTip1, "Symbol" & vbNewLine & "magazynu" & vbNewLine & "musi być" & vbNewLine & "wypełniony", True, 1.5D)
            Exit Sub
        End If

        ' The warehouse symbol must be 1 to 3 characters after trimming: "MG1" passes, "MAG01" is
        ' rejected.
        If MagTextBox.Text.Trim.Length = 0 Or MagTextBox.Text.Trim.Length > 3 Then
            Wspolne_RALSAZA.TipShowUni(MagTextBox, ToolTip1, "Błędna nazwa" & vbNewLine & "magazynu" & vbNewLine & "musi być" & vbNewLine & "do 3 znaków", True, 1.5D)
            Exit Sub
        End If

        Try
            If Not IO.File.Exists(tx_file_mitaria.Text.Trim) Then
                Wspolne_RALSAZA.TipShowUni(tx_file_insert, ToolTip1, "Plik nie" & vbNewLine & "istnieje", True, 1.5D)
                Exit Sub
            End If

        Catch ex As Exception

        End Try

        ' The extension is compared in upper case, so ".xml" and ".Xml" both take the XML route.
        ' The form is disabled while konwersja_XML runs and is re-enabled afterwards.
        If System.IO.Path.GetExtension(tx_file_mitaria.Text.Trim).ToUpper = ".XML" Then
            Me.Enabled = False
            konwersja_XML()
            Me.Enabled = True
            Wspolne_RALSAZA.MeTopMost(Me)
            Application.DoEvents()
            Exit Sub
        End If

        ' The DBF route first warns that this format has no JPK markers and keeps the client
        ' address as a single string.
        If System.IO.Path.GetExtension(tx_file_mitaria.Text.Trim).ToUpper = ".DBF" Then
            Wspolne_RALSAZA.blad("UWAGA !!!" & Wspolne_RALSAZA.NewLine(1) & "Dane są wczytywane ze starego formatu komunikacji DBF" & Wspolne_RALSAZA.NewLine(1) & "Format ten nie obsługuje znaczników JPK i adres klienta traktuje jako jeden ciąg" & Wspolne_RALSAZA.NewLine(1) & "Zalecane jest używanie komunikacji w formacie XML." & Wspolne_RALSAZA.NewLine(1) & "W programie MITARIA Apteka Moduł 21, MENU FK->Przekazanie raportu KS-FKW (XML)", Nothing, Nothing, Nothing)

            ' With the fiscal-report option at index 0, the DBF conversion is refused, because
            ' that format cannot carry fiscal-report documents.
            If cmb_RaportFisk.SelectedIndex = 0 Then
                Wspolne_RALSAZA.blad("Konwersja z pliku DBF nie obsługuje dokumentów" & Wspolne_RALSAZA.NewLine(1) & "Raport Fiskalny/Pomniejszenie Raportu Fiskalnego" & Wspolne_RALSAZA.NewLine(1) & Wspolne_RALSAZA.NewLine(1) & "Proszę przestawić przestawić opcję Sprzedaż dobowa fiskalna" & Wspolne_RALSAZA.NewLine(1) & "Na: Do Insert jako PA - Paragon / ZW - Zwrot Detaliczny (wystawione dokumenty)", Nothing, Nothing, Nothing)
                Exit Sub
            End If

            konwersja_DBF()
            Exit Sub
        End If


    End Sub

    ''' <summary>
    ''' Dates arrive as yyyymmdd strings. The return value is True only if every section was written
    ''' and the user did not abort.
    ''' </summary>
    Private Function ZapiszEPPXML(ByVal DataOd As String, ByVal DataDo As String, ByVal LDokum As List(Of Document),
                                  ByVal LKh As List(Of Counterparty), ByVal PdmNIP As String, ByVal MagSymbol As String,
                                  ByVal fmLogRes As LogResult) As Boolean
        Dim DtOd As Date = Wspolne_RALSAZA.Str2Date(DataOd, Wspolne_RALSAZA.Str2DateEnum.yyyymmdd)
        Dim DtDo As Date = Wspolne_RALSAZA.Str2Date(DataDo, Wspolne_RALSAZA.Str2DateEnum.yyyymmdd)

        Dim OK As Boolean

        fmLogRes.f("  Dokumenty....")

        ' Opens the target for overwrite (append False) in code page 1250, matching the "1250"
        ' passed to the header.
        Dim SW As IO.StreamWriter = New IO.StreamWriter(tx_file_insert.Text.Trim, False, System.Text.Encoding.GetEncoding(1250))

        OK = ZapiszNaglowekEpp(SW, "Konwerter MITARIA->EPP", "", "", "", PdmNIP, MagSymbol, DtOd, DtDo, "Konwerter MITARIA->GT wersja: " & " " & Reg_Proj_Wersja & " " & "Licencja dla: " & LicenseName, "1.07", "1250", "0")

        If OK Then
            Dim licz As Integer = 1
            ' Documents move the progress bar from 50 to 80. With 11 documents LicDok is 10: licz
            ' 5 gives 50+15=65, and licz 11 gives 33, capped to 30, so 80. With a single document
            ' LicDok is 0, and licz/0 is Double infinity, so the cap gives 80 without an
            ' exception.
            Dim LicDok As Integer = LDokum.Count - 1

            For Each _cdok As Document In LDokum
                If OK Then
                    OK = ZapiszDokumentyXML(SW, _cdok)
                End If

                ' Types 57 and 59 are written twice: once as they are, then again after being
                ' retyped to 56 and 58.
                If OK AndAlso (_cdok.GTTyp = 57 Or _cdok.GTTyp = 59) Then
                    If _cdok.GTTyp = 57 Then _cdok.GTTyp = 56
                    If _cdok.GTTyp = 59 Then _cdok.GTTyp = 58

                    OK = ZapiszDokumentyXML(SW, _cdok)
                End If

                ProgressBar.Value = 50 + If((licz / LicDok) * 30 > 30, 30, Int((licz / LicDok) * 30))      'pasek postępu
                fmLogRes.LogProcent(50 + If((licz / LicDok) * 30 > 30, 30, Int((licz / LicDok) * 30))) 'pasek postępu
                licz += 1
                ' Every 50th document, the status strip is repainted and messages are pumped, so
                ' the window stays responsive and an abort request can arrive.
                If licz Mod 50 = 0 Then
                    StatusStrip.Refresh()
                    Application.DoEvents()
                End If

                ' The abort flag is checked after each document, and stops the loop without
                ' writing the remaining ones.
                If fmLogRes.Przerwij Then
                    OK = False
                    Exit For
                End If

            Next
        End If

        fmLogRes.f(If(OK, "OK", "Błąd") & Wspolne_RALSAZA.NewLine(1))

        If OK Then
            fmLogRes.f("  Kontrahenci....")
            ' The counterparty section advances the bar starting from 80.
            OK = ZapiszKhEpp_XML(SW, LKh, 80, ProgressBar)
            fmLogRes.f(If(OK, "OK", "Błąd") & Wspolne_RALSAZA.NewLine(1))
        End If

        ' The abort flag is checked again between sections, so a request made during a section
        ' stops the sections after it.
        If fmLogRes.Przerwij Then
            OK = False
        End If

        If OK Then
            fmLogRes.f("  Daty Zakończenia Dostawy....")
            OK = ZapiszDokumentyXML_DataZakonczenia(SW, LDokum)
            fmLogRes.f(If(OK, "OK", "Błąd") & Wspolne_RALSAZA.NewLine(1))
            ProgressBar.Value = 93
            fmLogRes.LogProcent(93)

        End If

        If fmLogRes.Przerwij Then
            OK = False
        End If

        If OK Then
            fmLogRes.f("  Daty Statusy MPP (Split Payment)....")
            OK = ZapiszDokumentyXML_MPP(SW, LDokum)
            fmLogRes.f(If(OK, "OK", "Błąd") & Wspolne_RALSAZA.NewLine(1))
            ProgressBar.Value = 96
            fmLogRes.LogProcent(96)
        End If

        If fmLogRes.Przerwij Then
            OK = False
        End If

        If OK Then
            fmLogRes.f("  Oznaczenia JPK....")
            OK = ZapiszDokumentyXML_JPK(SW, LDokum)
            fmLogRes.f(If(OK, "OK", "Błąd") & Wspolne_RALSAZA.NewLine(1))
            ProgressBar.Value = 100
            fmLogRes.LogProcent(100)
        End If

        ' The writer is flushed and closed even when OK is False, so any sections written before a
        ' failure remain in the file.
        SW.Flush()
        SW.Close()
        SW.Dispose()

        Return OK

    End Function

    ''' <summary>
    ''' Writes a DATYZAKONCZENIA block: a [NAGLOWEK] header with the quoted name, then a [ZAWARTOSC]
    ''' body. Only documents of GT types 1, 2, 5, 6, 14 and 21 get a row.
    ''' </summary>
    Private Function ZapiszDokumentyXML_DataZakonczenia(ByRef SW As IO.StreamWriter, ByVal Ldok As List(Of Document)) As Boolean
        Dim OK As Boolean = True
        Dim DataS As Date

        Try
            SW.WriteLine("[NAGLOWEK]")
            SW.WriteLine(QuoteCsvValue("DATYZAKONCZENIA"))
            SW.WriteLine("")
            SW.WriteLine("[ZAWARTOSC]")

            For Each Dok As Document In Ldok
                If Dok.GTTyp = 1 Or Dok.GTTyp = 2 Or Dok.GTTyp = 5 Or Dok.GTTyp = 6 Or Dok.GTTyp = 21 Or Dok.GTTyp = 14 Then
                    ' A sale date before 1 January 2000 counts as unset, so the issue date is
                    ' used. For example, a default Date of 0001-01-01 is replaced by DataWyst.
                    If Dok.DataSprzedazy < New DateTime(2000, 1, 1) Then DataS = Dok.DataWyst Else DataS = Dok.DataSprzedazy

                    ' Row format: the quoted "type number" pair, a comma, then the date as
                    ' formatted by DateConv.
                    SW.WriteLine(QuoteCsvValue(Dok.GTSTyp & " " & Dok.NrDok) & "," & DateConv(DataS))
                End If
            Next

            SW.WriteLine("")

        Catch ex As Exception
            fmLogRes.f(Wspolne_RALSAZA.NewLine(1) & "  BŁĄD ZAPISU Daty zakończenia. Opis błedu: " & ex.Message)
            OK = False
        End Try

        Return OK
    End Function

End Class
