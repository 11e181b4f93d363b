' Keeps the program's settings in the registry and in a shared XML file, and shows a reference
' table of document-type mappings. Registry values go through WriteRegKey, which creates the
' RALSAZA project key on first use; ReadRegKey stores a default when a value is missing, and
' CreateRegKey seeds six defaults. The wholesale menu handler checks the permission flag
' WersjaUprawHurt, then calls Init_Config_XML to create the folders and a first file before
' Load_Config_XML reads the TypHurt fields back and the fm_hurt_dokum dialog opens. The category
' table builds its wholesale rows from those same TypHurt fields, so it shows whatever was loaded
' last. Two helpers total eight nullable amount columns of a data row.
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.IO
Imports Microsoft.Win32

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


#Region "rejestr"

    ''' <summary>
    ''' Each of the six writes runs even if an earlier one failed, so one failure leaves the others
    ''' stored. The result is True only when all of them succeeded, and a single message box reports
    ''' any failure. Passing False selects HKEY_CURRENT_USER.
    ''' </summary>
    Public Function CreateRegKey() As Boolean
        CreateRegKey = True
        If WriteRegKey(False, "mag_symbol", "MAG") = False Then CreateRegKey = False
        If WriteRegKey(False, "km_pl_letter", "0") = False Then CreateRegKey = False
        If WriteRegKey(False, "kh_uzgadnianie", "0") = False Then CreateRegKey = False
        If WriteRegKey(False, "fw_rodzaj", "1") = False Then CreateRegKey = False          'KH Zachowaj Rodzaj Dokum.
        If WriteRegKey(False, "kt_kategoriemag", "0") = False Then CreateRegKey = False
        If WriteRegKey(False, "RapDobRodzaj", "0") = False Then CreateRegKey = False
        If CreateRegKey = False Then
            MsgBox("Błąd zapisu do rejestru, klucz HKCU", MsgBoxStyle.Critical)
        End If
    End Function

    ''' <summary>
    ''' Opens Rkey read-only in the hive chosen by HKLM and returns the value as text. A missing
    ''' value is detected through the sentinel default; DefKey is then stored through WriteRegKey,
    ''' but this call still returns an empty string. A missing key leaves rk Nothing, and the
    ''' resulting exception is swallowed, so the empty string is returned.
    ''' </summary>
    Private Function ReadRegKey(ByVal HKLM As Boolean, ByVal Rkey As String, ByVal Vkey As String, ByVal DefKey As String) As String

        Dim rk As RegistryKey = Nothing
        ReadRegKey = ""
        Try
            If (HKLM) Then rk = Registry.LocalMachine.OpenSubKey(Rkey, False) Else rk = Registry.CurrentUser.OpenSubKey(Rkey, False)
            ReadRegKey = rk.GetValue(Vkey, "__!__")
            rk.Close()
            If ReadRegKey.Trim = "__!__" Then
                WriteRegKey(HKLM, Vkey, DefKey)
                ReadRegKey = ""
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' True only when the subkey exists and opens for reading; a missing key or any exception, such
    ''' as denied access, gives False. The key is closed at once, so this only tests for presence.
    ''' </summary>
    Public Function CheckRegKey(ByVal HKLM As Boolean, ByVal key As String) As Boolean

        Dim rk As RegistryKey = Nothing
        CheckRegKey = False
        Try
            If (HKLM) Then rk = Registry.LocalMachine.OpenSubKey(key, False) Else rk = Registry.CurrentUser.OpenSubKey(key, False)
            If rk IsNot Nothing Then
                rk.Close()
                CheckRegKey = True
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Writes a string value, which SetValue stores as REG_SZ, into the project key in the chosen
    ''' hive. Returns True only if no step threw; any failure, such as a denied HKLM write or a
    ''' missing SOFTWARE key, is swallowed and gives False.
    ''' </summary>
    Private Function WriteRegKey(ByVal HKLM As Boolean, ByVal skey As String, ByVal value As String) As Boolean

        Dim rk As RegistryKey = Nothing
        Dim srk As RegistryKey = Nothing
        WriteRegKey = False

        Try
            ' When the project key is missing, SOFTWARE\RALSAZA and the project subkey are
            ' created first, and the value is then written into the new subkey.
            If Not CheckRegKey(HKLM, "SOFTWARE\\RALSAZA\\Mitaria GT NEXO") Then
                If (HKLM) Then rk = Registry.LocalMachine.OpenSubKey("SOFTWARE", True) Else rk = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
                ' CreateSubKey also succeeds when RALSAZA already exists, opening it instead. The
                ' returned handle is closed at once because the key is reopened writable below.
                rk.CreateSubKey("RALSAZA").Close()
                rk.Close()
                If (HKLM) Then rk = Registry.LocalMachine.OpenSubKey("SOFTWARE\\RALSAZA", True) Else rk = Registry.CurrentUser.OpenSubKey("SOFTWARE\\RALSAZA", True)
                ' The value is written through the handle CreateSubKey returns, which is writable,
                ' so no second open of the new project subkey is needed.
                srk = rk.CreateSubKey(reg_proj)
                srk.SetValue(skey, value)
                srk.Close()
                rk.Close()
            Else
                ' The project key exists, so it is opened writable directly; SetValue replaces any
                ' earlier value of the same name.
                If (HKLM) Then rk = Registry.LocalMachine.OpenSubKey("Software\\RALSAZA\\Mitaria GT NEXO", True) Else rk = Registry.CurrentUser.OpenSubKey("Software\\RALSAZA\\Mitaria GT NEXO", True)
                rk.SetValue(skey, value)
                rk.Close()
            End If
            WriteRegKey = True
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Builds an in-memory table that maps each document type to its symbols in the source files
    ''' and in the target system and to its category, then shows it in the Kategorie dialog. Rows
    ''' are added in display order. Rows with only a description act as section headings, and an
    ''' all-empty row separates the two sections.
    ''' </summary>
    Private Sub bt_kategorie_Click(sender As Object, e As EventArgs) Handles bt_kategorie.Click
        Dim f_kat As New DataTable
        Dim fr_Kategorie As New Kategorie
        Dim sufix As String
        ' When per-warehouse categories are on, every category gets the trimmed, upper-cased
        ' warehouse text as a suffix: with MagTextBox holding " mag1 ", the sales category becomes
        ' SPRZEDAŻ_MAG1. Otherwise the suffix is empty.
        sufix = If(ch_kategoriaMag.Checked, "_" & MagTextBox.Text.Trim.ToUpper, "")
        f_kat.Clear()
        f_kat.Rows.Clear()
        f_kat.Columns.Clear()
        ' Columns are added in the order the grid shows them, which differs from the argument
        ' order of dodaj_opis_kat: RodzajGT goes to GT, RodzajKamDBF to KS and RodzajKamXML to
        ' XML.
        f_kat.Columns.Add("RD", GetType(String))
        f_kat.Columns.Add("XML", GetType(String))
        f_kat.Columns.Add("KS", GetType(String))
        f_kat.Columns.Add("GT", GetType(String))
        f_kat.Columns.Add("KT", GetType(String))
        'mitaria ap
        dodaj_opis_kat(f_kat, "Dokumenty z programu KS-AOW (Mitaria Apteka Windows)", "", "", "", "")
        dodaj_opis_kat(f_kat, "Faktura Sprzedaży", "FS - Faktura Sprzedaży", "FSV", "FS", "SPRZEDAŻ" + sufix)
        dodaj_opis_kat(f_kat, "Korekta Faktury Sprzedaży", "KFS - Korekta Faktura Sprzedaży", "KSV", "KFS", "SPRZEDAŻ" + sufix)
        dodaj_opis_kat(f_kat, "Faktura Zakupu - Towary Handlowe", "FZ - Faktura Zakupu", "FZV", "FZ i FZZ", "ZAKUP" + sufix)
        dodaj_opis_kat(f_kat, "Faktura Zakupu - Towary Handlowe Samorozliczenie VAT", "FZ - Faktura Zakupu", "FZN", "FZS", "ZAKUPNP" + sufix)
        dodaj_opis_kat(f_kat, "Faktura Zakupu - Kosztowe", "FZ - Faktura Zakupu", "FKV", "----", "KOSZT" + sufix)
        dodaj_opis_kat(f_kat, "Faktura Zakupu - Zakup Środka Trwałego", "FZ - Faktura Zakupu", "FTV", "----", "TRWAŁY" + sufix)
        dodaj_opis_kat(f_kat, "Koretka Faktury Zakupu - Towary Handlowe", "KFZ - Korekta Fakt. Zakupu", "KZV", "KFZ", "ZAKUP" + sufix)
        dodaj_opis_kat(f_kat, "Koretka Faktury Zakupu - Towary Handlowe Samorozliczenie VAT", "KFZ - Korekta Fakt. Zakupu", "KZN", "----", "ZAKUPNP" + sufix)
        dodaj_opis_kat(f_kat, "Koretka Faktury Zakupu - Kosztowe", "KFZ - Korekta Fakt. Zakupu", "KKV", "----", "KOSZT" + sufix)
        dodaj_opis_kat(f_kat, "Koretka Faktury Zakupu - Zakup Środka Trwałego", "KFZ - Korekta Fakt. Zakupu", "KTV", "----", "TRWAŁY" + sufix)
        ' Selection 0 maps internal invoices onto the purchase invoice and its correction in two
        ' rows. Any other selection lists separate output-tax and input-tax variants, four rows in
        ' all.
        If (cmb_FaktWewn.SelectedIndex = 0) Then
            dodaj_opis_kat(f_kat, "Faktura Wewnętrzna", "FZ - Faktura Zakupu", "FWV", "FWV i FW", "WEWNĘTRZNA" + sufix)
            dodaj_opis_kat(f_kat, "Korekta Faktury Wewnętrznej", "KFZ - Korekta Faktury Zakupu", "KWV", "KFW", "WEWNĘTRZNA" + sufix)
        Else
            dodaj_opis_kat(f_kat, "Faktura Wewnętrzna", "FWN - Faktura Wewnętrzna Podatku Należnego", "FWV", "FWV i FW", "WEWNĘTRZNA" + sufix)
            dodaj_opis_kat(f_kat, "Faktura Wewnętrzna", "FWO - Faktura Wewnętrzna Podatku Naliczonego", "FWV", "FWV i FW", "WEWNĘTRZNA" + sufix)
            dodaj_opis_kat(f_kat, "Korekta Faktury Wewnętrznej", "KWN - Korekta Faktury Wewn. Podatku Należnego", "KWV", "KFW", "WEWNĘTRZNA" + sufix)
            dodaj_opis_kat(f_kat, "Korekta Faktury Wewnętrznej", "KWO - Korekta Faktury Wewn. Podatku Naliczonego", "KWV", "KFW", "WEWNĘTRZNA" + sufix)
        End If
        ' Index 0 maps fiscalised sales to the fiscal report and its reduction; any other index
        ' maps them to receipts and retail returns. The correction row two lines below uses the
        ' same switch.
        dodaj_opis_kat(f_kat, "Cała sprzedaż dobowa bezrachunkowa i rachunkowa, zafiskalizowana", If(cmb_RaportFisk.SelectedIndex = 0, "RF - raport fiskalny", "PA - Paragon Fiskalny"), "SBK", "SBKF+KBKF+KBKN", "DETAL" + sufix)
        dodaj_opis_kat(f_kat, "Korekta Sprzedaży Bezrachunkowej", "ZW - Zwrot Detaliczny", "KBK", "----", "DETAL" + sufix)
        dodaj_opis_kat(f_kat, "Korekty sprzedaży bezrachunkowej i rachunkowej, zafiskalizowanej o wystawione dokumenty", If(cmb_RaportFisk.SelectedIndex = 0, "PRF - pomniejszenie raportu fiskalnego", "ZW - Zwrot Detaliczny"), "KRF", "KRFF+SBKN", "SPRZEDAŻ" + sufix)
        dodaj_opis_kat(f_kat, "KP - Kasa przyjmie", "KP - Kasa przyjmie", "KP", "KP", "KASA" + sufix)
        dodaj_opis_kat(f_kat, "KW - Kasa wyda", "KW - Kasa wyda", "KW", "KW, Wypłata z kasy-utarg", "KASA" + sufix)
        dodaj_opis_kat(f_kat, "Przesunięcie międzymagazynowe", "MM - Przesunięcie międzymagazynowe (Wydanie)", "FSM", "MMR", "MAGAZYN" + sufix)
        dodaj_opis_kat(f_kat, "Przesunięcie międzymagazynowe", "MM - Przesunięcie międzymagazynowe (Przyjęcie)", "----", "MMP", "MAGAZYN_PRZYJ" + sufix)
        'mitaria hurt
        dodaj_opis_kat(f_kat, "", "", "", "", "")
        dodaj_opis_kat(f_kat, "Dokumenty z programu KS-HFW (Mitaria Hurt)", "", "", "", "")
        ' Wholesale DBF symbols are the configured prefix followed by the configured number, so a
        ' prefix FS with TypHurt_NrFK 3 shows FS3. Both come from the last Load_Config_XML, and
        ' the XML column stays empty for these rows.
        dodaj_opis_kat(f_kat, "Faktury sprzedaży", "FS - Faktura sprzedaży", TypHurt_FS & TypHurt_NrFK.ToString, "", "SPRZEDAŻ" + sufix)
        dodaj_opis_kat(f_kat, "Korekta Faktury sprzedaży", "KFS - Korekta Faktura Sprzedaży", TypHurt_KFS & TypHurt_NrFK.ToString, "", "SPRZEDAŻ" + sufix)
        dodaj_opis_kat(f_kat, "Przychód Zewnętrzny", "FZ - Faktura Zakupu", TypHurt_PZ & TypHurt_NrFK.ToString, "", "ZAKUP" + sufix)
        dodaj_opis_kat(f_kat, "Korekta Przychodu Zewnętrznego", "KFZ - Korekta Faktury Zakupu", TypHurt_PZK & TypHurt_NrFK.ToString, "", "ZAKUP" + sufix)
        dodaj_opis_kat(f_kat, "Rozchód Techniczny", "RW - Rozchód Wewnętrzny", TypHurt_RT & TypHurt_NrFK.ToString, "", "RT" + sufix)
        dodaj_opis_kat(f_kat, "Przychód Techniczny", "PW - Przychód Wewnętrzny", TypHurt_PT & TypHurt_NrFK.ToString, "", "RT" + sufix)
        dodaj_opis_kat(f_kat, "Rozchód Wewnętrzny", "RW - Rozchód Wewnętrzny", TypHurt_RW & TypHurt_NrFK.ToString, "", "RW" + sufix)
        dodaj_opis_kat(f_kat, "Przychód Wewnętrzny", "PW - Przychód Wewnętrzny", TypHurt_PW & TypHurt_NrFK.ToString, "", "RW" + sufix)
        ' The name lookups below need the grid to have generated columns from the table's column
        ' names. FillWeight values set relative widths: the description column gets 420 of the
        ' 1050 total.
        fr_Kategorie.CategoryGrid.DataSource = f_kat
        fr_Kategorie.CategoryGrid.Columns.Item("RD").HeaderText = "Typ dokukentu"
        fr_Kategorie.CategoryGrid.Columns.Item("RD").FillWeight = 420
        fr_Kategorie.CategoryGrid.Columns.Item("KS").HeaderText = "Symbol Mitaria plik DBF"
        fr_Kategorie.CategoryGrid.Columns.Item("KS").FillWeight = 90
        fr_Kategorie.CategoryGrid.Columns.Item("XML").HeaderText = "Symbol Mitaria plik XML"
        fr_Kategorie.CategoryGrid.Columns.Item("XML").FillWeight = 160
        fr_Kategorie.CategoryGrid.Columns.Item("GT").HeaderText = "Typ dokumentu Insert GT/NEXO"
        fr_Kategorie.CategoryGrid.Columns.Item("GT").FillWeight = 220
        fr_Kategorie.CategoryGrid.Columns.Item("KT").HeaderText = "Kategoria"
        fr_Kategorie.CategoryGrid.Columns.Item("KT").FillWeight = 160
        ' ShowDialog blocks until the dialog closes. A form shown modally is not disposed when it
        ' closes, so it is disposed explicitly here.
        fr_Kategorie.ShowDialog()
        fr_Kategorie.Close()
        fr_Kategorie.Dispose()
    End Sub

    ''' <summary>
    ''' Appends one row with every field trimmed. Each argument must be non-Nothing because Trim is
    ''' called on it; callers pass literals or string concatenations.
    ''' </summary>
    Private Sub dodaj_opis_kat(ByVal dt As DataTable, ByVal Dokument As String, ByVal RodzajGT As String, ByVal RodzajKamDBF As String, ByVal RodzajKamXML As String, ByVal kategoria As String)
        Dim wrk As DataRow = dt.NewRow
        wrk.Item("RD") = Dokument.Trim
        wrk.Item("GT") = RodzajGT.Trim
        wrk.Item("KS") = RodzajKamDBF.Trim
        wrk.Item("XML") = RodzajKamXML.Trim
        wrk.Item("KT") = kategoria.Trim
        dt.Rows.Add(wrk)
    End Sub


#End Region


    ''' <summary>
    ''' Opens the wholesale document configuration only when WersjaUprawHurt is set. Init_Config_XML
    ''' runs first so that the folder and file exist before Load_Config_XML reads them. A load
    ''' failure is shown, but the dialog still opens so the settings can be corrected and saved
    ''' again.
    ''' </summary>
    Private Sub menu_mitaria_hurt_konfig_Click(sender As Object, e As EventArgs) Handles menu_mitaria_hurt_konfig.Click
        If Not WersjaUprawHurt Then
            Call Wspolne_RALSAZA.blad("Brak uprawnien Do obsługi Mitaria HURT", Nothing, Nothing, Nothing)
            Exit Sub
        End If
        If Init_Config_XML() < 0 Then
            Call Wspolne_RALSAZA.blad("Bład odczytu/towrzenia katalogu pliku konfiguracyjnego Mitaria Hurt", Nothing, Nothing, Nothing)
            Exit Sub
        End If
        If Load_Config_XML() < 0 Then
            Call Wspolne_RALSAZA.blad("Plik konfiguracyjny jest niepoprawny. Należy poprawić dane i zapisać go ponownie !", Nothing, Nothing, Nothing)
        End If
        Dim w As New fm_hurt_dokum
        w.ShowDialog(Me)
        w.Close()
        w.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the wholesale settings from XML_konfig_file into the TypHurt fields. Returns 0 on
    ''' success, -1 when the file does not exist and -2 for any other problem, including an
    ''' exception from malformed XML. Fields are assigned as they are read, so after a -2 some of
    ''' them may already hold new values.
    ''' </summary>
    Private Function Load_Config_XML() As Int16

        Dim nk As Xml.XmlNode
        Dim nkdes As Xml.XmlNodeList
        Dim xdok As Xml.XmlDocument
        Dim tab As String

        Load_Config_XML = 0
        Try
            If System.IO.File.Exists(XML_konfig_file) = True Then
                xdok = New Xml.XmlDocument
                xdok.Load(XML_konfig_file)
                ' Only the first element named reg_proj_xml is used, and its Konfiguracja child
                ' must exist; otherwise the result is -2.
                nkdes = xdok.GetElementsByTagName(reg_proj_xml)
                nk = Wspolne_RALSAZA.FindDataSubXml(nkdes(0), "Konfiguracja")
                If nkdes.Count < 1 Or nk Is Nothing Then
                    Load_Config_XML = -2
                    Exit Function

                End If

                tab = Wspolne_RALSAZA.FindDataXml(nk, "NRFK").Trim
                TypHurt_FS = Wspolne_RALSAZA.FindDataXml(nk, "FS").Trim
                TypHurt_KFS = Wspolne_RALSAZA.FindDataXml(nk, "KFS").Trim
                TypHurt_PZ = Wspolne_RALSAZA.FindDataXml(nk, "PZ").Trim
                TypHurt_PZK = Wspolne_RALSAZA.FindDataXml(nk, "PZK").Trim
                TypHurt_RT = Wspolne_RALSAZA.FindDataXml(nk, "RT").Trim
                TypHurt_PT = Wspolne_RALSAZA.FindDataXml(nk, "PT").Trim
                TypHurt_RW = Wspolne_RALSAZA.FindDataXml(nk, "RW").Trim
                TypHurt_PW = Wspolne_RALSAZA.FindDataXml(nk, "PW").Trim
                TypHurt_FZ = Wspolne_RALSAZA.FindDataXml(nk, "FZ").Trim
                TypHurt_KFZ = Wspolne_RALSAZA.FindDataXml(nk, "KFZ").Trim

                ' NRFK must parse as a positive integer: "5" gives 0 here, while "0", "-1" or
                ' "abc" give -2. A failed parse also leaves TypHurt_NrFK at 0.
                If Integer.TryParse(tab, TypHurt_NrFK) = True Then
                    If TypHurt_NrFK > 0 Then
                        Load_Config_XML = 0
                    Else
                        Load_Config_XML = -2
                    End If
                Else
                    Load_Config_XML = -2
                End If

                ' Any empty type prefix makes the file invalid even when NRFK passed. Because Trim
                ' was applied, a value made only of spaces counts as empty.
                If String.IsNullOrEmpty(TypHurt_FS) Or String.IsNullOrEmpty(TypHurt_KFS) Or String.IsNullOrEmpty(TypHurt_PZ) _
                    Or String.IsNullOrEmpty(TypHurt_PZK) Or String.IsNullOrEmpty(TypHurt_PT) Or String.IsNullOrEmpty(TypHurt_RT) _
                    Or String.IsNullOrEmpty(TypHurt_PW) Or String.IsNullOrEmpty(TypHurt_RW) Or String.IsNullOrEmpty(TypHurt_FZ) Or String.IsNullOrEmpty(TypHurt_KFZ) Then
                    Load_Config_XML = -2
                    Exit Function
                End If


            Else
                Load_Config_XML = -1
            End If
        Catch ex As Exception
            Load_Config_XML = -2
        End Try

    End Function

    ''' <summary>
    ''' Serialises the current TypHurt fields under a reg_proj_xml root and a Konfiguracja element,
    ''' using the same element names Load_Config_XML looks up, and overwrites XML_konfig_file. The
    ''' string fields must not be Nothing, since Trim is called on them before the Try. Only the
    ''' save itself is guarded; a save failure is reported and returns False.
    ''' </summary>
    Friend Function Write_Config_XML() As Boolean
        Dim xml_d As Xml.XmlDocument
        Dim nk As Xml.XmlElement
        Dim nk1, nk2 As Xml.XmlElement

        xml_d = New Xml.XmlDocument
        ' XmlDocument allows a single root, so this is the only top-level element. AppendChild
        ' returns the appended node, which is kept so children can be added under it.
        nk = xml_d.AppendChild(xml_d.CreateElement(reg_proj_xml))
        nk1 = nk.AppendChild(xml_d.CreateElement("Konfiguracja"))
        nk2 = nk1.AppendChild(xml_d.CreateElement("NRFK"))
        nk2.AppendChild(xml_d.CreateTextNode(TypHurt_NrFK.ToString))
        nk2 = nk1.AppendChild(xml_d.CreateElement("FS"))
        nk2.AppendChild(xml_d.CreateTextNode(TypHurt_FS.Trim))
        nk2 = nk1.AppendChild(xml_d.CreateElement("KFS"))
        nk2.AppendChild(xml_d.CreateTextNode(TypHurt_KFS.Trim))
        nk2 = nk1.AppendChild(xml_d.CreateElement("PZ"))
        nk2.AppendChild(xml_d.CreateTextNode(TypHurt_PZ.Trim))
        nk2 = nk1.AppendChild(xml_d.CreateElement("PZK"))
        nk2.AppendChild(xml_d.CreateTextNode(TypHurt_PZK.Trim))

        nk2 = nk1.AppendChild(xml_d.CreateElement("RW"))
        nk2.AppendChild(xml_d.CreateTextNode(TypHurt_RW.Trim))
        nk2 = nk1.AppendChild(xml_d.CreateElement("PW"))
        nk2.AppendChild(xml_d.CreateTextNode(TypHurt_PW.Trim))
        nk2 = nk1.AppendChild(xml_d.CreateElement("RT"))
        nk2.AppendChild(xml_d.CreateTextNode(TypHurt_RT.Trim))
        nk2 = nk1.AppendChild(xml_d.CreateElement("PT"))
        nk2.AppendChild(xml_d.CreateTextNode(TypHurt_PT.Trim))

        nk2 = nk1.AppendChild(xml_d.CreateElement("FZ"))
        nk2.AppendChild(xml_d.CreateTextNode(TypHurt_FZ.Trim))
        nk2 = nk1.AppendChild(xml_d.CreateElement("KFZ"))
        nk2.AppendChild(xml_d.CreateTextNode(TypHurt_KFZ.Trim))

        Try
            xml_d.Save(XML_konfig_file)
            Write_Config_XML = True
        Catch ex As Exception
            Call Wspolne_RALSAZA.blad("Blad zapisu pliku konfiguracyjnego: " & XML_konfig_file, ex, Nothing, Nothing)
            Write_Config_XML = False
        End Try

    End Function


    ''' <summary>
    ''' Prepares storage for the configuration. Returns -1 when a folder cannot be created or the
    ''' file cannot be written, 1 when a new file was written from the current TypHurt fields, and 0
    ''' when everything already existed.
    ''' </summary>
    Friend Function Init_Config_XML() As Int16

        Dim zabezpieczenia As DirectorySecurity
        Dim accessRule As FileSystemAccessRule
        Dim wszyscy As SecurityIdentifier

        Init_Config_XML = 0

        ' The shared RALSAZA folder is created first so that the configuration directory can be
        ' created under it.
        If System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\RALSAZA") = False Then
            Try
                System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\RALSAZA")
            Catch ex As Exception
                Call Wspolne_RALSAZA.blad("Blad tworzenia katalogu plikow konfiguracyjnych: " & Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\RALSAZA", ex, Nothing, Nothing)
                Return -1
            End Try
        End If

        If System.IO.Directory.Exists(XML_konfig_dir) = False Then
            Try
                Dim dk As IO.DirectoryInfo
                dk = System.IO.Directory.CreateDirectory(XML_konfig_dir)
                ' A newly created configuration folder gets a full-control allow rule for the
                ' Everyone group, inherited by subfolders and files, so any Windows account can
                ' read and replace the file. A folder that already exists keeps its permissions.
                zabezpieczenia = dk.GetAccessControl

                wszyscy = New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing)   ' w sumie to wszyscy
                accessRule = New FileSystemAccessRule(wszyscy, _
                                        FileSystemRights.FullControl, _
                                        InheritanceFlags.ContainerInherit Or _
                                          InheritanceFlags.ObjectInherit, _
                                        PropagationFlags.None, _
                                        AccessControlType.Allow)
                zabezpieczenia.AddAccessRule(accessRule)
                dk.SetAccessControl(zabezpieczenia)
            Catch ex As Exception
                Call Wspolne_RALSAZA.blad("Blad tworzenia katalogu plikow konfiguracyjnych: " & XML_konfig_dir, ex, Nothing, Nothing)
                Return -1
            End Try
        End If
        ' The first file holds whatever the TypHurt fields contain at this point. If they are
        ' empty, the following Load_Config_XML returns -2.
        If System.IO.File.Exists(XML_konfig_file) = False Then
            If Write_Config_XML() = True Then Return 1 Else Return -1
        End If

    End Function


    ''' <summary>
    ''' Adds the eight amount columns P71 to P78, counting DBNull as 0: with P71 at 100, P73 at 23
    ''' and the others DBNull, wynik is 123. The sum is computed late-bound on Object values and
    ''' converted to Decimal. A missing column or a value that cannot be added as a number throws;
    ''' the error is reported, wynik is set to 0 and the function returns False.
    ''' </summary>
    Private Function suma_koszt_zakupu_hurt(ByVal rw As DataRow, ByRef wynik As Decimal) As Boolean
        Try
            wynik = IIf(IsDBNull(rw("P71")), 0, rw("P71")) + IIf(IsDBNull(rw("P72")), 0, rw("P72")) + IIf(IsDBNull(rw("P73")), 0, rw("P73")) _
                + IIf(IsDBNull(rw("P74")), 0, rw("P74")) + IIf(IsDBNull(rw("P75")), 0, rw("P75")) _
                + IIf(IsDBNull(rw("P76")), 0, rw("P76")) + IIf(IsDBNull(rw("P77")), 0, rw("P77")) + IIf(IsDBNull(rw("P78")), 0, rw("P78"))
        Catch ex As Exception
            Call Wspolne_RALSAZA.blad("Błąd wyliczenia sumy brutto", ex, Nothing, Nothing)
            wynik = 0
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Follows the same pattern as suma_koszt_zakupu_hurt, over P51 to P58 and with its own error
    ''' message. IIf evaluates both branches, which is harmless here because reading a DBNull cell
    ''' does not throw.
    ''' </summary>
    Private Function suma_netto_hurt(ByVal rw As DataRow, ByRef wynik As Decimal) As Boolean
        Try
            wynik = IIf(IsDBNull(rw("P51")), 0, rw("P51")) + IIf(IsDBNull(rw("P52")), 0, rw("P52")) + IIf(IsDBNull(rw("P53")), 0, rw("P53")) _
                + IIf(IsDBNull(rw("P54")), 0, rw("P54")) + IIf(IsDBNull(rw("P55")), 0, rw("P55")) _
                + IIf(IsDBNull(rw("P56")), 0, rw("P56")) + IIf(IsDBNull(rw("P57")), 0, rw("P57")) + IIf(IsDBNull(rw("P58")), 0, rw("P58"))
        Catch ex As Exception
            Call Wspolne_RALSAZA.blad("Błąd wyliczenia sumy netto", ex, Nothing, Nothing)
            wynik = 0
            Return False
        End Try
        Return True
    End Function

End Class
