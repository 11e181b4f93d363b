' Converts an accounting export into a text import file, and loads counterparties from XML.
' konwersja_DBF reads the whole DBF into a DataTable and recognises one of three layouts. It then
' checks the licence (and, for the wholesale layout, the document configuration) and writes an
' [INFO] header. Each row goes by document type to a writer routine, together with an empty clone
' of the table that collects counterparties. After all rows, the collected counterparties are
' written as a KONTRAHENCI section. For pharmacy layouts, detectvat/podajvat fill the shared pvat
' rate array before rows are dispatched. ustal_kh resolves a row's counterparty symbol and adds
' new counterparties to a table of that shape, while LoadCompanies and DetermineCounterpartyKind
' work on Counterparty objects.
Imports System.IO
Imports System.Math
Imports System.Xml
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'wymagane inicjowanie procenty
    'wymagane kontrola pliku mitaria

    Private Function DetermineCounterpartyKind(RodzajObecny As Integer, CzySprzedaz As Boolean) As Integer
        ' Merges a stored counterparty kind with the side of a new document. A negative current
        ' kind means none yet, so the result is 2 for a sale and 1 otherwise. A stored 2 seen on a
        ' purchase, or a stored 1 seen on a sale, becomes 0, and 0 stays 0. Example: current 1
        ' with CzySprzedaz True returns 0; current -1 with False returns 1.
        Dim TymcRodzaj As Integer
        TymcRodzaj = RodzajObecny
        If RodzajObecny < 0 Then
            If CzySprzedaz Then
                TymcRodzaj = 2
            Else
                TymcRodzaj = 1
            End If
        Else
            If TymcRodzaj = 2 And Not CzySprzedaz Then
                TymcRodzaj = 0
            ElseIf TymcRodzaj = 1 And CzySprzedaz Then
                TymcRodzaj = 0
            End If
        End If
        Return TymcRodzaj
    End Function

#Region "FIRMY"
    ''' <summary>
    ''' Builds Counterparty objects from the child nodes of XLFirmy. Only entries with a positive
    ''' "lp" and at least one name part are kept, and only if a symbol can be derived; an entry
    ''' without a symbol is logged as an error. It also drives the progress bar over the range
    ''' 0..10.
    ''' </summary>
    Private Function LoadCompanies(XLFirmy As XmlNode, fmLogRes As LogResult) As List(Of Counterparty)
        Dim ReturnList As New List(Of Counterparty)

        Dim naz1 As String
        Dim naz2 As String
        Dim czyosoba As String
        Dim lpk As String
        Dim wewnk As String
        Dim lpv As Integer = -1
        Dim xAdres, xRachunek As XmlNode
        Dim TymcKh As Counterparty
        Dim CntFirm As Integer = 1
        ' One less than the node count, so the last entry gives exactly 10. With a single node
        ' this is 0, and the floating division gives infinity, which the cap below turns into 10.
        Dim CountFirm As Integer = XLFirmy.ChildNodes.Count - 1
        ' Any exception while reading one entry (for example a missing "czy-osobowa" value) is
        ' swallowed by the empty Catch. That entry is then dropped without a log line and without
        ' advancing CntFirm.
        For Each ItemX As XmlNode In XLFirmy

            TymcKh = New Counterparty
            Try
                lpk = FindDataXmlAttribute(ItemX, "lp")
                wewnk = FindDataXml(ItemX, "wewn-ident")
                naz1 = FindDataXml(ItemX, "nazwa1")
                naz2 = FindDataXml(ItemX, "nazwa2")
                czyosoba = FindDataXml(ItemX, "czy-osobowa")
                TymcKh.NIP = FindDataXml(ItemX, "nip")
                TymcKh.Regon = FindDataXml(ItemX, "regon")
                xAdres = FindDataSubXml(ItemX, "adres-telefon")
                xRachunek = FindDataSubXml(ItemX, "rachunek")
                If xAdres IsNot Nothing Then
                    TymcKh.Adres = FindDataXml(xAdres, "adres")
                    TymcKh.KodP = FindDataXml(xAdres, "kod-pocztowy")
                    TymcKh.Miasto = FindDataXml(xAdres, "miejscowosc")
                    TymcKh.Tel = FindDataXml(xAdres, "telefon")
                    TymcKh.Fax = FindDataXml(xAdres, "fax")
                End If
                If xRachunek IsNot Nothing Then
                    TymcKh.Konto = FindDataXml(xRachunek, "konto")
                    TymcKh.Bank = FindDataXml(xRachunek, "bank")
                End If
                ' An account number without a bank name gets the placeholder bank "Bank".
                If Not String.IsNullOrEmpty(TymcKh.Konto) Then
                    If String.IsNullOrEmpty(TymcKh.Bank) Then
                        TymcKh.Bank = "Bank"
                    End If
                End If

                ' lpv is declared outside the loop, so every path must set it here. TryParse
                ' leaves 0 on failure, which is then replaced by -1, so unparsable or empty "lp"
                ' values fail the lpv > 0 test below.
                If String.IsNullOrEmpty(lpk) OrElse Not IsNumeric(lpk) OrElse Not Integer.TryParse(lpk, lpv) Then
                    lpv = -1
                End If

                ' Accepts "true" or "t" in any letter case as a natural person.
                If String.Compare(czyosoba.ToUpper, "TRUE") = 0 OrElse String.Compare(czyosoba.ToUpper, "T") = 0 Then
                    TymcKh.Osoba = True
                End If

                If lpv > 0 Then
                    If Not String.IsNullOrEmpty(naz1) Or Not String.IsNullOrEmpty(naz2) Then
                        TymcKh.Id = lpv
                        ' Name parts are joined with a space and trimmed, so a missing part leaves
                        ' no stray space. For a person, the first part is used as surname and the
                        ' second as first name.
                        TymcKh.Nazwa = (naz1 & " " & naz2).Trim
                        If TymcKh.Osoba Then
                            TymcKh.Imie = naz2
                            TymcKh.Nazwisko = naz1
                        End If

                        ' Symbol priority depends on the combo: 0 uses internal id, then NIP, then
                        ' name; 1 uses NIP, then name, then internal id; 2 uses internal id, then
                        ' name. Any other index sets no symbol, so the entry is logged and
                        ' skipped. Every source is cut to 20 characters.
                        Select Case KhCombo.SelectedIndex
                            Case 0 ' Symbolem będzie NUMER WEWNĘTRZNY a w razie braku pusty NIP a w razie braku pusty NAZWA
                                If Not String.IsNullOrEmpty(wewnk) Then
                                    TymcKh.Symbol = Strings.Left(wewnk, 20)
                                Else
                                    If Not String.IsNullOrEmpty(TymcKh.NIP) Then
                                        TymcKh.Symbol = Strings.Left(TymcKh.NIP, 20)
                                    Else
                                        TymcKh.Symbol = Strings.Left(TymcKh.Nazwa, 20)
                                    End If
                                End If
                            Case 1 ' Symbolem będzie NIP a w razie braku Nazwa a w razie braku pusty NUMER WEWNĘTRZNY
                                If Not String.IsNullOrEmpty(TymcKh.NIP) Then
                                    TymcKh.Symbol = Strings.Left(TymcKh.NIP, 20)
                                Else
                                    If Not String.IsNullOrEmpty(TymcKh.Nazwa) Then
                                        TymcKh.Symbol = Strings.Left(TymcKh.Nazwa, 20)
                                    Else
                                        TymcKh.Symbol = Strings.Left(wewnk, 20)
                                    End If
                                End If
                            Case 2 ' Symbolem będzie Numer wewnętrzny a w razie braku Nazwa strony.
                                If Not String.IsNullOrEmpty(wewnk) Then
                                    TymcKh.Symbol = Strings.Left(wewnk, 20)
                                Else
                                    If Not String.IsNullOrEmpty(TymcKh.Nazwa) Then
                                        TymcKh.Symbol = Strings.Left(TymcKh.Nazwa, 20)
                                    End If
                                End If
                        End Select
                        If Not String.IsNullOrEmpty(TymcKh.Symbol) Then
                            ReturnList.Add(TymcKh)
                        Else
                            fmLogRes.f("BŁĄD: Nie udało się dodać kontrahenta, nie udało się nadać symbolu: " & TymcKh.Nazwa & NewLine(1))
                        End If

                    End If
                End If

                ' Progress is the processed share scaled to 0..10 and capped. Example: with 21
                ' nodes (CountFirm 20) and CntFirm 10, 10/20*10 = 5. CntFirm counts skipped
                ' entries too, but not entries whose processing threw.
                ProgressBar.Value = If(CntFirm / CountFirm * 10 > 10, 10, Int(CntFirm / CountFirm * 10))
                fmLogRes.LogProcent(If(CntFirm / CountFirm * 10 > 10, 10, Int(CntFirm / CountFirm * 10)))

                ' Every 50 entries the UI is repainted and messages are pumped, so the form stays
                ' responsive during long loads.
                If CntFirm Mod 50 = 0 Then
                    StatusStrip.Refresh()
                    Application.DoEvents()
                End If
                CntFirm = CntFirm + 1
            Catch ex As Exception

            End Try
        Next
        Return ReturnList


    End Function
#End Region


#Region "MITARIA <-> GT"
    ''' <summary>
    ''' Main conversion. It opens the DBF chosen in tx_file_mitaria and writes tx_file_insert in
    ''' code page 1250. Document rows go to type-specific writers that share wHKh and modsym, and
    ''' collected counterparties are written at the end. Validation failures exit early with a
    ''' tooltip or message.
    ''' </summary>
    Private Sub konwersja_DBF()
        Dim wWCh, wWCh1 As DataRow
        Dim prwg As String
        Dim wH As DataTable
        Dim wHKh As DataTable
        Dim OleDbDataAdapter1 As System.Data.OleDb.OleDbDataAdapter
        Dim tymc, tymcs, tymcp, tymckhs, tymckhsx As String
        Dim SW2 As System.IO.StreamWriter = Nothing
        wH = New DataTable
        wHKh = Nothing
        Dim OleDbConnection1 As System.Data.OleDb.OleDbConnection

        ' rodzaj exportu z MITARIA (typ symbolu)
        ' = 0 bez dodatku
        ' = 1 "_mag"
        Dim modsym As String

        ' tymcs: symbol na wyjsciu - bez modyfikacji z rodzaj exportu lub modyfikacja
        ' tymcp: symbol na wyjsciu - z modyfikacja z rodzaju exportu lub braku modyfikacji
        ' tymckhs: symbol kontrahenta na wyjsciu _
        'schowek tymc

        modsym = If(ch_kategoriaMag.Checked, "_" & MagTextBox.Text.Trim.ToUpper, "")


        ' Jet's dBASE driver treats the folder as the database and each file as a table. So the
        ' directory goes into Data Source and the file name is used as the table name in the
        ' SELECT.
        Dim connStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Path.GetDirectoryName(tx_file_mitaria.Text.Trim) & ";" & _
                                "Extended Properties=dBASE III;User ID=Admin;Password=;"

        OleDbConnection1 = New System.Data.OleDb.OleDbConnection
        Try
            OleDbConnection1.ConnectionString = connStr
            OleDbConnection1.Open()
        Catch ex As Exception
            blad("Błąd otwarcia pliku DBF.", ex, Nothing, Nothing)
            Exit Sub
        End Try
        OleDbDataAdapter1 = New System.Data.OleDb.OleDbDataAdapter

        Try
            OleDbDataAdapter1.SelectCommand = New System.Data.OleDb.OleDbCommand("select * from [" & System.IO.Path.GetFileName(tx_file_mitaria.Text.Trim) & "]", OleDbConnection1)
            OleDbDataAdapter1.Fill(wH)

        Catch ex As Exception
            MsgBox("Ten plik DBF posiada uszkodzoną strukturę danych. Opis błędu: " + ex.Message, vbCritical, "Mitaria GT")
            OleDbDataAdapter1.Dispose()
            OleDbConnection1.Close()
            Exit Sub
        End Try

        If wH.Rows.Count = 0 Then
            ToolTip1.Show("Podany plik DBF (" & tx_file_mitaria.Text.Trim & ") jest pusty", Me, 140, 85, 4500)
            OleDbDataAdapter1.Dispose()
            wH.Dispose()
            OleDbConnection1.Close()
            Exit Sub
        Else
            ' Fewer than 61 columns is rejected outright. Otherwise SprawdzTabele returns the name
            ' of a missing field, or an empty string when the table matches a definition.
            If wH.Columns.Count < 61 Then
                ToolTip1.Show("Podany plik DBF (" & tx_file_mitaria.Text.Trim & ") ma nieprawidłowy format", Me, 140, 85, 4500)
                OleDbDataAdapter1.Dispose()
                wH.Dispose()
                OleDbConnection1.Close()
                Exit Sub
            Else
                ' Layout detection: if mitariadefs matches, the file is a pharmacy file, kind 1
                ' when mitariadefsvat23 also matches and kind 0 otherwise. If it does not match,
                ' the file is wholesale kind 2 only when mitariadefsvat23hurt matches. If neither
                ' matches, the error names the field missing from mitariadefs.
                prwg = SprawdzTabele(wH, mitariadefs)
                If String.IsNullOrEmpty(prwg) Then
                    If String.IsNullOrEmpty(SprawdzTabele(wH, mitariadefsvat23)) Then
                        RodzajMitaria = 1
                    Else
                        RodzajMitaria = 0
                    End If
                Else
                    If Not String.IsNullOrEmpty(SprawdzTabele(wH, mitariadefsvat23hurt)) Then
                        ToolTip1.Show("Podany plik DBF (" & tx_file_mitaria.Text.Trim & ") ma nieprawidłowy format. Brak pola " & prwg, Me, 140, 85, 4500)
                        OleDbDataAdapter1.Dispose()
                        wH.Dispose()
                        OleDbConnection1.Close()
                        Exit Sub
                    Else
                        RodzajMitaria = 2
                    End If
                End If
            End If
        End If

        'analiza VAT dla 0-apteka 1-apteka-vat-23

        ProgressBar.Visible = True
        ProgressBar.Value = 0
        lb_status.Visible = True
        StatusStrip.Refresh()
        Application.DoEvents()
        Select Case RodzajMitaria
            Case 0
                lb_status.Text = "Plik Apteki w wersji VAT 22%  "
                If Not WersjaUprawApteka Then
                    blad("Brak uprawnień do konwersji tego rodzaju plików.", Nothing, Nothing, Nothing)
                    Exit Sub
                End If
            Case 1
                lb_status.Text = "Plik Apteki w wersji VAT 23%  "
                If Not WersjaUprawApteka Then
                    blad("Brak uprawnień do konwersji tego rodzaju plików.", Nothing, Nothing, Nothing)
                    Exit Sub
                End If
            Case 2
                lb_status.Text = "Plik Hurt w wersji VAT 23%    "
                If Not WersjaUprawHurt Then
                    blad("Brak uprawnień do konwersji tego rodzaju plików.", Nothing, Nothing, Nothing)
                    Exit Sub
                Else
                    ' Init_Config_XML result: 0 means a configuration exists and must load without
                    ' error. 1 means defaults were used, and the user must confirm before
                    ' continuing. Any other value ends the conversion.
                    Dim resInitConf As Integer = Init_Config_XML()
                    If resInitConf >= 0 Then
                        If resInitConf = 0 Then
                            If Load_Config_XML() < 0 Then
                                Exit Sub
                            End If
                        ElseIf resInitConf = 1 Then
                            If MsgBox("Brak konfiguracji dokumentów Mitaria HURT. Załadowano konfigurację domyślną. Import zaleca się po przeprowadzeniu konfiguracji. Czy kontynuować ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Pytanie") = MsgBoxResult.No Then
                                Exit Sub
                            End If
                        Else
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If
                End If
        End Select

        'analiza VAT dla 0-apteka 1-apteka-vat-23

        Try
            ' The file is overwritten, not appended. The [INFO] line is a fixed comma-separated
            ' record with quoted text fields. Quotes in LicenseName are doubled so they cannot
            ' close the quoted field early.
            SW2 = New System.IO.StreamWriter(tx_file_insert.Text.Trim, False, System.Text.Encoding.GetEncoding(1250))
            SW2.WriteLine("[INFO]")
            SW2.Write("""1.05""" & "," & "0" & "," & "1250" & ",""Konwerter MITARIA->GT wersja: " & Reg_Proj_Wersja & " Licencja dla: " & LicenseName.Replace("""", """""") & """,""" & "PLIK" & """,")
            SW2.Write("""Konwerter MITARIA->GT""" & "," & """Konwerter MITARIA->GT""" & "," & "" & "," & "" & "," & "" & "," & """" & "1111111111""" & "," & """" & MagTextBox.Text.Trim.ToUpper & """,")
            SW2.Write("""" & "Magazyn" & """" & "," & "" & "," & "" & "," & "1" & "," & "20000101000000" & "," & "20200101000000" & "," & """" & "Szef" & """" & "," & "20060212000000" & "," & """Polska""")
            SW2.WriteLine("," & """PL""" & "," & "" & "," & "0")
            SW2.WriteLine("")

            ' Clone copies only the column structure, so wHKh starts empty with the same columns
            ' as the DBF. The writer routines receive it to collect counterparties for the closing
            ' section.
            wHKh = wH.Clone
            Dim NrWiersza As Integer = 1
            ' Pharmacy layouts detect VAT rates once over all rows before any document is written,
            ' so pvat is filled before the writers run.
            If RodzajMitaria = 0 Or RodzajMitaria = 1 Then
                detectvat(wH)
            End If

            For Each wWCh In wH.Rows
                ' Percent of rows processed, taken before the increment. Example: row 1 of 200
                ' shows 0, row 100 shows 50.
                ProgressBar.Value = Int(NrWiersza / wH.Rows.Count * 100)
                NrWiersza += 1
                ' Pharmacy type codes are matched on their first three characters. Wholesale codes
                ' are compared whole, because they are a configured prefix followed by
                ' TypHurt_NrFK.
                If RodzajMitaria = 0 Or RodzajMitaria = 1 Then
                    tymcs = Strings.Left(wWCh("TYPD").ToString.Trim, 3) ' sprawdzam czy rodzaj dokumentów
                Else
                    tymcs = wWCh("TYPD").ToString.Trim
                End If


                ' In demo mode only documents dated on or before DemoDT are converted. This limit
                ' is applied only in the pharmacy branch; the wholesale branch below has no date
                ' check.
                If (((CDate(wWCh("DTA2")) <= DemoDT) And Demo) Or Not (Demo)) AndAlso (RodzajMitaria = 0 Or RodzajMitaria = 1) Then
                    If tymcs = "FZV" Or tymcs = "KZV" Or tymcs = "FKV" Or tymcs = "FTV" Or tymcs = "KKV" Or tymcs = "KTV" Or tymcs = "FZN" Or tymcs = "KZN" Then 'zakupy
                        fakt_zakupu(SW2, wWCh, wHKh, modsym, False, False)
                    End If

                    ' Internal invoices are written once as a plain purchase when the combo index
                    ' is 0. Otherwise they are written twice with the first flag set, differing
                    ' only in the second flag.
                    If tymcs = "FWV" Or tymcs = "KWV" Then
                        If cmb_FaktWewn.SelectedIndex = 0 Then
                            fakt_zakupu(SW2, wWCh, wHKh, modsym, False, False)
                        Else
                            fakt_zakupu(SW2, wWCh, wHKh, modsym, True, False)
                            fakt_zakupu(SW2, wWCh, wHKh, modsym, True, True)
                        End If
                    End If

                    If tymcs = "FSV" Or tymcs = "KSV" Then 'sprzedaz
                        fakt_sprzedazy(SW2, wWCh, wHKh, modsym)
                    End If

                    If tymcs = "SBK" Or tymcs = "KBK" Or tymcs = "KRF" Then 'paragon
                        fakt_paragon(SW2, wWCh, wHKh, modsym)
                    End If

                    If tymcs = "FSM" Then 'epp
                        mm_epp(SW2, wWCh, wHKh, modsym)
                    End If

                    If tymcs = "AKW" Or tymcs = "AKP" Then 'kasa
                        fakt_kasa(SW2, wWCh, wHKh, modsym)
                    End If
                End If

                If RodzajMitaria = 2 Then
                    ' Each wholesale code is the configured type prefix plus TypHurt_NrFK. For
                    ' example, with a prefix "FZ" and number 1, the row must have TYPD "FZ1".
                    If tymcs = TypHurt_PZ & TypHurt_NrFK.ToString Or tymcs = TypHurt_PZK & TypHurt_NrFK.ToString Or tymcs = TypHurt_FZ & TypHurt_NrFK.ToString Or tymcs = TypHurt_KFZ & TypHurt_NrFK.ToString Then 'zakupy
                        fakt_zakupu_hurt(SW2, wWCh, wHKh, modsym, False, False)
                    End If
                    If tymcs = TypHurt_FS & TypHurt_NrFK.ToString Or tymcs = TypHurt_KFS & TypHurt_NrFK.ToString Then 'sprzedaz
                        fakt_sprzedazy_hurt(SW2, wWCh, wHKh, modsym)
                    End If
                    If tymcs = TypHurt_PT & TypHurt_NrFK.ToString Or tymcs = TypHurt_RT & TypHurt_NrFK.ToString Or tymcs = TypHurt_PW & TypHurt_NrFK.ToString Or tymcs = TypHurt_RW & TypHurt_NrFK.ToString Then 'przyjecie i rozchod wewnetrzny
                        rw_rt_hurt(SW2, wWCh, wHKh, modsym)
                    End If
                End If


            Next wWCh



            ' The counterparty section is written only if at least one counterparty was collected.
            ' Text fields pass through txtConvert to the "WIN" form before output.
            If wHKh.Rows.Count >= 1 Then 'kontrahenci
                SW2.WriteLine("[NAGLOWEK]")
                SW2.WriteLine("""KONTRAHENCI""")
                SW2.WriteLine("")


                SW2.WriteLine("[ZAWARTOSC]")
                ' ********  Adrea      Nazwa1     Nazwa2      Skrot       Email       ? jszcz?       Nip           ?  Typ                ?       ?       ?       ?       ?       ?       ?       ? telefon                   ? fax
                For Each wWCh1 In wHKh.Rows
                    tymckhs = txtConvert(ConversionProfile, "WIN", wWCh1("ADRK").ToString.Trim)
                    tymckhsx = txtConvert(ConversionProfile, "WIN", wWCh1("NZWK").ToString.Trim)
                    tymcp = txtConvert(ConversionProfile, "WIN", wWCh1("NKNT").ToString.Trim)
                    prwg = txtConvert(ConversionProfile, "WIN", wWCh1("NIPK").ToString.Trim)
                    ' A counterparty without its own symbol falls back to its NIP. If both are
                    ' empty, the record is not written at all.
                    If tymcp.Length = 0 Then
                        tymcp = prwg
                    End If
                    ' The short name is the full name cut to 39 characters by StringsLeftEPP. The
                    ' full name is still written unshortened in its own field.
                    If tymckhsx.Length > 39 Then
                        tymcs = StringsLeftEPP(tymckhsx, 39)
                    Else
                        tymcs = tymckhsx
                    End If
                    ' Addresses longer than 49 characters are split at the last space found at
                    ' indexes 39..48. If there is none, the split is at 45. The head stays in
                    ' tymckhs, and the trimmed tail goes to tymc. Example: a 60-character address
                    ' with spaces at 40 and 46 splits at 46. u stays 0 only when no space is
                    ' found, since the scanned indexes start at 39.
                    If tymckhs.Length > 49 Then
                        Dim iz As Byte
                        Dim u As Byte = 0
                        For iz = 39 To 48
                            If Asc(tymckhs.Substring(iz, 1)) = 32 Then
                                u = iz
                            End If
                        Next iz
                        If u = 0 Then
                            u = 45
                        End If
                        tymc = Trim(tymckhs.Substring(u))
                        tymckhs = Trim(tymckhs.Substring(0, u))
                    Else
                        tymc = ""
                    End If

                    'modyfikacja
                    If Not String.IsNullOrEmpty(tymcp) AndAlso Not String.IsNullOrEmpty(tymcs) Then

                        ' The record starts with the counterparty kind from P01, then symbol,
                        ' short name, full name, address tail, one empty field, address head and
                        ' NIP. It ends with empty fields and the country "Polska"/"PL".
                        SW2.Write(wWCh1("P01").ToString & "," & """" & tymcp & """" & "," & """" & tymcs & """" & "," & """" & tymckhsx & """" & "," & """" & tymc & """" & "," & "" & ",")
                        SW2.WriteLine("""" & tymckhs & """" & "," & """" & prwg & """" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & "" & "," & """Polska""" & "," & """PL""" & "," & "0")
                    End If
                Next
            End If
            OleDbConnection1.Close()
            MsgBox("Koniec", MsgBoxStyle.Information, "Mitaria GT")
        Catch ex As Exception
            MsgBox("Wystąpił błąd przy zapisie dokumentów. Opis błędu: " + ex.Message, vbCritical, "Mitaria GT")

        End Try


        'zakonczenie
        Try
            ' Cleanup runs after success or failure of the writing block. If the writer was never
            ' created, Close throws and the empty Catch absorbs it.
            SW2.Close()
            If wHKh IsNot Nothing Then
                wHKh.Dispose()
            End If
        Catch ex As Exception

        End Try
        Try
            OleDbDataAdapter1.Dispose()
            wH.Dispose()
            OleDbConnection1.Close()
        Catch ex As Exception

        End Try
        ProgressBar.Visible = False
        lb_status.Visible = False
    End Sub
#End Region


#Region "AUTO_VAT"
    ' autowykrywanie procenta podatku

    Private Sub detectvat(dt As DataTable)
        ' Pre-scans every document row so podajvat can set the shared per-column rates in pvat;
        ' podajvat's return values are ignored here. Rows whose third type character is "N" are
        ' treated as having no VAT and are not scanned. A type shorter than three characters keeps
        ' the previous row's bezVat value.
        Dim drm As DataRow
        Dim tmps As String
        Dim bezVat As Boolean = False

        For Each drm In dt.Rows
            tmps = Strings.Left(drm("TYPD").ToString.Trim, 3)
            If tmps.Length >= 3 Then
                If tmps.Substring(2, 1) = "N" Then
                    bezVat = True
                Else
                    bezVat = False
                End If
            End If

            If Not bezVat Then
                podajvat(drm, 1)
                podajvat(drm, 2)
                podajvat(drm, 3)
                podajvat(drm, 4)
            End If
        Next drm
    End Sub

    ''' <summary>
    ''' Derives the VAT percentage for rate column pole (1..4). Net is read from P0&lt;pole&gt; and
    ''' VAT from P0&lt;pole+5&gt;, for example P01 and P06. The function also updates pvat(pole),
    ''' where -1 means no rate is known yet. It returns 0 for a zero net amount or on error, after
    ''' showing the error message.
    ''' </summary>
    Function podajvat(rw As DataRow, pole As Byte) As Integer
        Dim vat As Integer = 0
        Try
            Dim rcvt As Decimal
            Dim kwNetto As Decimal = CDec(rw("P0" & pole.ToString.Trim))
            Dim kwVat As Decimal = CDec(rw("P0" & (pole + 5).ToString.Trim))
            Dim pr As Decimal

            'ustal procent pr
            If kwNetto <> 0 Then
                ' For nets of at least 1, the rate is the rounded absolute ratio, e.g. 23 on 100
                ' gives 23. An already known rate is replaced only when it differs and the net is
                ' at least 5. So 0.24 on 3 (ratio 8) does not overwrite a stored 23.
                If Math.Abs(kwNetto) >= 1 Then
                    pr = Math.Abs(Int(Math.Round((kwVat / kwNetto) * 100, 0)))
                    If pvat(pole) = -1 Then
                        pvat(pole) = pr
                    Else
                        If pvat(pole) <> pr And Math.Abs(kwNetto) >= 5 Then
                            pvat(pole) = pr
                        End If
                    End If
                Else
                    ' For nets below 1 the ratio is unreliable because the VAT is rounded to the
                    ' grosz. Without a stored rate, the first stvat rate whose rounded VAT matches
                    ' exactly is used, else the raw ratio. Example: net 0.50 with VAT 0.12 matches
                    ' 23 if stvat holds it (0.115 rounds to 0.12). This branch never writes pvat.
                    If pvat(pole) = -1 Then
                        For Each prs In stvat
                            rcvt = Math.Round((kwNetto * prs) / 100, 2)
                            If rcvt = kwVat Then
                                pr = prs
                                Exit For
                            End If
                        Next
                        If pr = 0 Then
                            pr = Math.Abs(Int(Math.Round((kwVat / kwNetto) * 100, 0)))
                        End If
                    Else
                        pr = pvat(pole)
                    End If
                End If
                vat = Convert.ToInt32(pr)
            End If
        Catch ex As Exception
            MsgBox("Błąd obliczania stawek VAT dla A, B, C, D, E, F " + _
                   "Dokument: " + rw("NDOK") + " Opis: " + ex.Message)
        End Try
        Return vat
    End Function
#End Region

#Region "autoselekcja.kh"
    ' ********
    Public Function ustal_kh(rw As DataRow, khTable As DataTable, Hurt As Boolean, KhTyp As Byte) As String
        ' Resolves the counterparty symbol for document row rw and returns it. It may rewrite
        ' rw("NKNT") with the resolved raw symbol, so the copy later added to khTable carries it.
        ' A new counterparty is imported with P01 set to KhTyp. An existing one with the same
        ' symbol and name is reused, and a kind conflict marks it 0.
        Dim rwwork As DataRow

        ' Zmienne typowe dla każdej conversji z własnym indexem
        Dim NIPKh As String
        Dim NazwaKh As String
        Dim tsl As String
        Dim SymbolKh As String = ""
        Dim DodajKontr As Boolean = True
        NazwaKh = txtConvert(ConversionProfile, "WIN", rw("NZWK").ToString.Trim)
        SymbolKh = txtConvert(ConversionProfile, "WIN", rw("NKNT").ToString.Trim)
        ' For pharmacy rows the decisive part of the type is its second and third characters, e.g.
        ' "FZV" gives "ZV". Wholesale rows skip all type-based rules by leaving it empty.
        tsl = Strings.Left(rw("TYPD").ToString.Trim, 3)

        If Hurt Then
            tsl = ""
        Else
            tsl = tsl.Substring(1, 2)
        End If

        NIPKh = txtConvert(ConversionProfile, "WIN", rw("NIPK").ToString.Trim)

        ' Combo 0 keeps the document's own symbol and uses the NIP only when that symbol is empty.
        ' Combo 1 always uses the NIP, or an empty symbol if there is none. rw gets the
        ' unconverted NIP text.
        Select Case KhCombo.SelectedIndex
            Case 0
                If SymbolKh.Length = 0 And NIPKh.Length > 0 Then
                    SymbolKh = NIPKh
                    rw("NKNT") = rw("NIPK").ToString.Trim
                End If
            Case 1
                If NIPKh.Length > 0 Then
                    SymbolKh = NIPKh
                    rw("NKNT") = rw("NIPK").ToString.Trim
                Else
                    SymbolKh = ""
                    rw("NKNT") = SymbolKh
                End If
        End Select

        If Not Hurt Then
            'cum2-kh
            If (tsl = "ZV" Or tsl = "KV" Or tsl = "TV" Or tsl = "KP" Or tsl = "KW" Or tsl = "WV" Or tsl = "ZN") And SymbolKh.Length = 0 Then
                SymbolKh = StringsLeftEPP(NazwaKh, 20)
                rw("NKNT") = Strings.Left(rw("NZWK").ToString.Trim, SymbolKh.Replace("""""", """").Length)
            End If

            'cum3-kh
            If tsl = "SV" And SymbolKh.Length = 0 And rw("FPLT").ToString.Trim = "P" Then
                SymbolKh = StringsLeftEPP(NazwaKh, 20)
                rw("NKNT") = Strings.Left(rw("NZWK").ToString.Trim, SymbolKh.Replace("""""", """").Length)
            End If

            'cum3a-kh
            If tsl = "SV" And rw("FISO").ToString.Trim.Length > 0 And (rw("FPLT").ToString.Trim = "G" Or rw("FPLT").ToString.Trim = "C") Then
                SymbolKh = StringsLeftEPP(NazwaKh, 20)
                rw("NKNT") = Strings.Left(rw("NZWK").ToString.Trim, SymbolKh.Replace("""""", """").Length)
            End If
            If tsl = "SV" And SymbolKh.Length = 0 And (rw("FPLT").ToString.Trim = "G" Or rw("FPLT").ToString.Trim = "C") Then
                SymbolKh = "********************"
                rw("NKNT") = SymbolKh
            End If

        End If

        ' An empty symbol or the asterisk placeholder skips the duplicate search, so that row is
        ' always imported as a new counterparty.
        If Not (SymbolKh = "" Or SymbolKh = "********************") Then
            For Each rwwork In khTable.Rows
                ' The comparison uses converted text on both sides. If the same symbol belongs to
                ' a different name, a name-based symbol replaces it. The loop then goes on
                ' comparing later rows against that new symbol.
                If SymbolKh.Length > 0 And SymbolKh = txtConvert(ConversionProfile, "WIN", rwwork("NKNT").ToString.Trim) Then
                    If NazwaKh <> txtConvert(ConversionProfile, "WIN", rwwork("NZWK").ToString.Trim) Then
                        SymbolKh = StringsLeftEPP(NazwaKh, 20)
                        rw("NKNT") = Strings.Left(rw("NZWK").ToString.Trim, SymbolKh.Replace("""""", """").Length)
                    Else
                        DodajKontr = False
                        ' A counterparty seen on both the purchase and the sale side is marked 0,
                        ' in line with DetermineCounterpartyKind. Once it is 0, it stays 0.
                        If rwwork("P01") <> KhTyp And rwwork("P01") <> 0 Then
                            rwwork("P01") = 0
                        End If
                    End If
                End If
            Next
        End If


        If (DodajKontr) Then
            ' ImportRow copies rw, including any NKNT rewritten above. P01 of the new last row is
            ' then overwritten with KhTyp, so the DBF's own P01 value is not kept.
            khTable.ImportRow(rw)
            khTable.Rows(khTable.Rows.Count - 1)("P01") = KhTyp
        End If

        Return SymbolKh

    End Function

#End Region


End Class
