' Turns one wholesale document row into text sections on a StreamWriter: a "[NAGLOWEK]" line of
' comma-separated header fields, a blank line, then a "[ZAWARTOSC]" section. The row has TYPD,
' NDOK, NZWK, ADRK, date and amount columns. Purchase, sale and warehouse documents each have a
' writer. Each one first maps TYPD to an output type, converts text with txtConvert, and gets
' totals from suma_netto_hurt, suma_vat_hurt and suma_koszt_zakupu_hurt. Purchases and sales then
' pass the row to zapisz_zawartosc_hurt for the per-rate lines and report the error text it
' returns through blad; warehouse documents get an empty content section.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the six VAT columns P61, P62, P63, P66, P67 and P68 into wynik, counting a DBNull
    ''' column as 0; e.g. 23 and 8 with the rest null give 31. On any exception the error goes to
    ''' blad, wynik is reset to 0 and False is returned.
    ''' </summary>
    Private Function suma_vat_hurt(ByVal rw As DataRow, ByRef wynik As Decimal) As Boolean
        Try
            ' IIf evaluates both arms, which does no harm here because reading a DBNull column
            ' does not throw; the check only chooses whether 0 or the value enters the late-bound
            ' sum.
            wynik = IIf(IsDBNull(rw("P61")), 0, rw("P61")) +
                    IIf(IsDBNull(rw("P62")), 0, rw("P62")) +
                    IIf(IsDBNull(rw("P63")), 0, rw("P63")) +
                    IIf(IsDBNull(rw("P66")), 0, rw("P66")) +
                    IIf(IsDBNull(rw("P67")), 0, rw("P67")) +
                    IIf(IsDBNull(rw("P68")), 0, rw("P68"))
        Catch ex As Exception
            blad("Błąd wyliczenia sumy VAT", ex, Nothing, Nothing)
            wynik = 0
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes one purchase invoice or correction. Nothing is written when TYPD is unknown or a
    ''' total fails. Once writing starts, an exception leaves the part already written in sw and
    ''' only makes the result False.
    ''' </summary>
    Private Function fakt_zakupu_hurt(ByVal sw As StreamWriter, ByVal rw As DataRow, ByVal khTable As DataTable, ByVal KatDodatek As String, ByVal ObsWewn As Boolean, ByVal Wewn1 As Boolean) As Boolean
        Dim wynik As Boolean = True
        Dim laczna_kwota_netto, laczna_wartosc_vat, przychody_netto As Decimal
        Dim nazwa_kh, numer_dok, nip_kh, symbol_kh, dat_sprz, nazwa_skr, adr1, adr2, numer_kor, typD_base, typD_doc, rodzaj_km, dat_wyst As String
        Dim przelew As Boolean = True

        ' TYPD must equal a type code joined with TypHurt_NrFK. PZ and FZ both become "FZ" and
        ' their corrections become "KFZ". The PZ pair is booked under "Magazyn" and the FZ pair
        ' under "Zakup", each followed by KatDodatek.
        typD_base = rw("TYPD").ToString.Trim
        Select Case typD_base
            Case TypHurt_PZ & TypHurt_NrFK.ToString
                typD_doc = "FZ"
                rodzaj_km = "Magazyn" & KatDodatek
            Case TypHurt_PZK & TypHurt_NrFK.ToString
                typD_doc = "KFZ"
                rodzaj_km = "Magazyn" & KatDodatek
            Case TypHurt_FZ & TypHurt_NrFK.ToString
                typD_doc = "FZ"
                rodzaj_km = "Zakup" & KatDodatek
            Case TypHurt_KFZ & TypHurt_NrFK.ToString
                typD_doc = "KFZ"
                rodzaj_km = "Zakup" & KatDodatek
            Case Else
                blad("Nie rozpoznany typ dokumentu: " & typD_base, Nothing, Nothing, Nothing)
                Return False
        End Select
        ' These values are converted untrimmed, so the length tests below count any padding; most
        ' are trimmed only when written.
        nip_kh = txtConvert(ConversionProfile, "WIN", rw("NIPK").ToString)
        numer_dok = txtConvert(ConversionProfile, "WIN", rw("NDOK").ToString)
        nazwa_kh = txtConvert(ConversionProfile, "WIN", rw("NZWK").ToString)
        dat_wyst = DateConv(rw("DTA2"))
        dat_sprz = DateConv(rw("DTA3"))
        adr1 = txtConvert(ConversionProfile, "WIN", rw("ADRK").ToString)
        numer_kor = txtConvert(ConversionProfile, "WIN", rw("NDKR").ToString)
        ' Passes 1 as the last argument, where the sale writer passes 2.
        symbol_kh = ustal_kh(rw, khTable, True, 1)

        ' Only "G" switches to cash; "P", any other value and DBNull keep the default transfer.
        If Not IsDBNull(rw("FPLT")) Then
            If rw("FPLT") = "G" Then przelew = False
            If rw("FPLT") = "P" Then przelew = True
        End If

        ' VB's And does not short-circuit, so all three totals are computed even after one fails;
        ' any False ends the method before sw is touched.
        If Not (suma_netto_hurt(rw, laczna_kwota_netto) And
                suma_vat_hurt(rw, laczna_wartosc_vat) And
                suma_koszt_zakupu_hurt(rw, przychody_netto)) Then Return False
        Try

            ' The placeholder also appears in the error messages below.
            If numer_dok.Length = 0 Then numer_dok = "Brak numeru"
            ' Names of 40 or more characters go through StringsLeftEPP with a limit of 40;
            ' shorter ones are used as they are. NZWK therefore fills both nazwa_skr and
            ' nazwa_kh.
            If nazwa_kh.Length > 39 Then
                nazwa_skr = StringsLeftEPP(nazwa_kh, 40)
            Else
                nazwa_skr = nazwa_kh
            End If
            ' Addresses of 50 or more characters are split in two. The cut is the last space at
            ' index 39–48, or index 45 if there is none; adr1 keeps the part before it and adr2
            ' the rest, both trimmed. Example: a 60-character address with spaces at 41 and 47 is
            ' cut at 47. adr2 is written before adr1 in the header.
            If adr1.Length > 49 Then
                Dim indx As Byte
                Dim indsp As Byte = 0
                For indx = 39 To 48
                    If Asc(adr1.Substring(indx, 1)) = 32 Then
                        indsp = indx
                    End If
                Next
                ' indsp can only still be 0 when no space was found, since the scan starts at 39.
                If indsp = 0 Then indsp = 45

                adr2 = Trim(adr1.Substring(indsp))
                adr1 = Trim(adr1.Substring(0, indsp))
            Else
                adr2 = ""
            End If

            sw.WriteLine("[NAGLOWEK]")
            '   "TYP      ";STATUS;VAT_MARZA;FORMAT_VAT;"NUMER_FAKTURY  ";KOREKTA;FAKTURA_ZALICZKOWA
            sw.Write("""" & typD_doc & """,1,0,1,""" & numer_dok.Trim.Replace("'", "") & """,,""")
            '   "NUMER_NARASTAJACO";NR_ZEWNETRZNY
            sw.Write(numer_dok.Trim.Replace("'", "") & """,")
            ' Both branches must close four fields so the later columns stay aligned. Only
            ' corrections carry the corrected number (defaulting to "Brak") and the DTA4 date.
            If Strings.Left(typD_doc, 1) = "F" Then
                ' Invoices, whose type starts with "F", leave the four correction fields empty.
                sw.Write(",,,,")
            Else
                If numer_kor.Length = 0 Then numer_kor = "Brak"
                sw.Write("""" & numer_kor.Trim.Replace("'", "") & """," & DateConv(rw("DTA4")) & ",,,")
            End If
            ' Apostrophes are stripped from the symbol-adjacent names and addresses here, while
            ' nip_kh and rodzaj_km are written as they are.
            sw.Write("""" & symbol_kh & """,""" & nazwa_skr.Trim.Replace("'", "") & """,""" & nazwa_kh.Trim.Replace("'", "") & """,")
            sw.Write("""" & adr2.Trim.Replace("'", "") & """,,""" & adr1.Trim.Replace("'", "") & """,""" & nip_kh & """,""" & rodzaj_km & """,""" & rodzaj_km & """,," & dat_wyst & ",")
            ' The third date repeats the sale date; the sale writer puts the issue date there.
            sw.Write(dat_sprz & "," & dat_sprz & ",1,1,""Cena ostanitej dost."",")

            ' "NETTO      ";"VAT          ";"BRUTTO       ";"PRZYCHODY_NETTO";"PRZYCHODY_VAT ";"PROCENT_VAT";"FORMA_PLATNOSCI           ;
            sw.Write(NFormat(laczna_kwota_netto, "0.0000") & "," &
                NFormat(laczna_wartosc_vat, "0.0000") & "," &
                NFormat(laczna_kwota_netto + laczna_wartosc_vat, "0.0000") & "," &
                IIf(ObsWewn And typD_doc = "WV", "0.0000", NFormat(laczna_kwota_netto, "0.0000")) &
                ",,0.0000,""" & IIf(przelew, "przelew", "gotówka") & """,")
            ' DTA4 follows the payment form for invoices and corrections alike.
            sw.Write(DateConv(rw("DTA4")))
            ' Transfer and cash swap the two amounts that follow. A transfer writes 0.0000 then
            ' the gross, and cash writes the gross then 0.0000. For example, net 100 and VAT 23
            ' give ",0.0000,123.0000" for a transfer and ",123.0000,0.0000" for cash.
            If przelew Then
                'ROZLICZONO_ZL;ROZLICZONO_WAL;SKONTO;RACHUNEK;RACHUNEK_OTO;ODEBRANO;UWZGLEDNIAC_PRZY_NALEZNOSCI;NUMER_RACHUNKU;
                sw.Write(",0.0000," & NFormat(laczna_kwota_netto + laczna_wartosc_vat, "0.0000"))
            Else
                sw.Write("," & NFormat(laczna_kwota_netto + laczna_wartosc_vat, "0.0000"))
                'ROZLICZONO_ZL;ROZLICZONO_WAL;SKONTO;RACHUNEK;RACHUNEK_OTO;ODEBRANO;UWZGLEDNIAC_PRZY_NALEZNOSCI;NUMER_RACHUNKU;
                sw.Write(",0.0000")
            End If
            ' From here the header ends with fixed values shared with the sale writer, then a
            ' blank separator line.
            sw.Write(",0,0,1,3,,")
            sw.Write("""Szef"",,0.0000,0.0000,""PLN"",1.0000,,,,,0,0,0,,0.0000,,0.0000,")
            sw.WriteLine("""Polska"",""PL"",0")
            sw.WriteLine("")
            Dim blad_zawartosci As String
            ' Content errors come back as text, not exceptions, so they are reported here with the
            ' document number and make the result False, although the header is already in sw.
            blad_zawartosci = zapisz_zawartosc_hurt(sw, rw)
            If blad_zawartosci.Trim.Length > 0 Then
                blad("Wystąpił błąd przy zapisie dokumentów zakupu numer: " & numer_dok & " Opis błędu: " & blad_zawartosci, Nothing, Nothing, Nothing)
                wynik = False
            End If
        Catch ex As Exception
            blad("Wystąpił błąd przy zapisie dokumentów zakupu numer: " & numer_dok, ex, Nothing, Nothing)
            wynik = False
        End Try

        Return wynik
    End Function

    ''' <summary>
    ''' Writes the "[ZAWARTOSC]" section: one line per VAT rate whose net column is set and
    ''' non-zero. pola_netto, pola_vat and stawka_Vat are read in parallel by index, so the last two
    ''' need at least as many entries as pola_netto. Returns "" on success or the exception message;
    ''' it does not call blad itself.
    ''' </summary>
    Private Function zapisz_zawartosc_hurt(ByVal sw As StreamWriter, ByVal rw As DataRow) As String
        Dim wynik, stawka As String
        Dim zawartosc_jest As Boolean

        wynik = ""
        Try

            ' zawartosc dokumentu
            sw.WriteLine("[ZAWARTOSC]")

            Dim suma_netto, suma_vat_Ogolem As Decimal
            suma_netto = 0
            suma_vat_Ogolem = 0
            Dim vat As Decimal
            ' The Byte counter limits pola_netto to 256 entries.
            For ind2 As Byte = 0 To pola_netto.Length - 1   'sprawdzamy każdą stawkę
                If Not IsDBNull(rw(pola_netto(ind2))) Then
                    If rw(pola_netto(ind2)) <> 0 Then
                        vat = 0
                        zawartosc_jest = True
                        ' A blank pola_vat name marks a rate with no VAT column, and its line is
                        ' written with VAT 0. Where a VAT column is named, the rate is skipped
                        ' when that column is null or zero, even though its net amount is
                        ' non-zero.
                        If Not String.IsNullOrEmpty(pola_vat(ind2).Trim) Then
                            If IsDBNull(rw(pola_vat(ind2))) Then
                                zawartosc_jest = False
                            Else
                                vat = rw(pola_vat(ind2))
                                If vat = 0 Then
                                    zawartosc_jest = False
                                End If
                            End If
                        End If

                        If zawartosc_jest Then
                            stawka = stawka_Vat(ind2)
                            ' Example: stawka "23" with net 100 and VAT 23 gives
                            ' "23",23.0000,100.0000,23.0000,123.0000. The exempt rate "zw" gets
                            ' -1.0000 as its code.
                            sw.WriteLine("""" & stawka & """," &
                                         IIf(stawka = "zw", "-1", stawka) & ".0000," &
                                         NFormat(rw(pola_netto(ind2)), "0.0000") & "," &
                                         NFormat(vat, "0.0000") & "," &
                                         NFormat(rw(pola_netto(ind2)) + vat, "0.0000"))
                            suma_vat_Ogolem += vat
                            suma_netto += rw(pola_netto(ind2))
                        End If
                    End If
                End If
            Next

            ' When no rate line was written, or the written lines add up to zero net and zero VAT,
            ' a single "npo" line with code -4.0000 carries P12 as both net and gross.
            If suma_netto = 0 And suma_vat_Ogolem = 0 Then
                sw.WriteLine("""npo"",-4.0000," & NFormat(rw("P12"), "0.0000") & ",0.0000," & NFormat(rw("P12"), "0.0000"))
            End If
            sw.WriteLine("")

        Catch ex As Exception
            ' Only the message is kept; the caller adds the document number when reporting it.
            wynik = ex.Message
        End Try

        Return wynik
    End Function

    ''' <summary>
    ''' Writes one sale invoice (FS) or correction (KFS) in the purchase layout, with the fixed
    ''' "SPRZEDAŻ" category and przychody_netto in the PRZYCHODY_NETTO column. Nothing is written
    ''' when TYPD is unknown or a total fails.
    ''' </summary>
    Private Function fakt_sprzedazy_hurt(ByVal sw As StreamWriter, ByVal rw As DataRow, ByVal khTable As DataTable, ByVal KatDodatek As String) As Boolean
        Dim wynik As Boolean = True
        Dim laczna_kwota_netto, laczna_wartosc_vat, przychody_netto As Decimal
        Dim nazwa_kh, numer_dok, nip_kh, symbol_kh, dat_sprz, nazwa_skr, adr1, adr2, numer_kor, typD_base, typD_doc, rodzaj_km, dat_wyst As String
        Dim przelew As Boolean = True

        typD_base = rw("TYPD").ToString.Trim
        Select Case typD_base
            Case TypHurt_FS & TypHurt_NrFK.ToString
                typD_doc = "FS"
            Case TypHurt_KFS & TypHurt_NrFK.ToString
                typD_doc = "KFS"
            Case Else
                blad("Nie rozpoznany typ dokumentu: " & typD_base, Nothing, Nothing, Nothing)
                Return False
        End Select
        ' Text is trimmed before conversion here, so the 39 and 49 character limits below count no
        ' padding. The fields are written without further trimming, and apostrophes are kept.
        nip_kh = txtConvert(ConversionProfile, "WIN", rw("NIPK").ToString.Trim)
        numer_dok = txtConvert(ConversionProfile, "WIN", rw("NDOK").ToString.Trim)
        nazwa_kh = txtConvert(ConversionProfile, "WIN", rw("NZWK").ToString.Trim)
        dat_wyst = DateConv(rw("DTA2"))
        dat_sprz = DateConv(rw("DTA3"))
        adr1 = txtConvert(ConversionProfile, "WIN", rw("ADRK").ToString.Trim)
        numer_kor = txtConvert(ConversionProfile, "WIN", rw("NDKR").ToString.Trim)
        symbol_kh = ustal_kh(rw, khTable, True, 2)
        rodzaj_km = "SPRZEDAŻ" & KatDodatek

        If Not IsDBNull(rw("FPLT")) Then
            If rw("FPLT") = "G" Then przelew = False
            If rw("FPLT") = "P" Then przelew = True
        End If

        ' Or does not short-circuit either, so all three totals are still computed.
        If Not suma_netto_hurt(rw, laczna_kwota_netto) Or Not suma_vat_hurt(rw, laczna_wartosc_vat) Or Not suma_koszt_zakupu_hurt(rw, przychody_netto) Then Return False
        Try

            If numer_dok.Length = 0 Then numer_dok = "Brak numeru"
            If nazwa_kh.Length > 39 Then
                nazwa_skr = StringsLeftEPP(nazwa_kh, 40)
            Else
                nazwa_skr = nazwa_kh
            End If
            If adr1.Length > 49 Then
                Dim indx As Byte
                Dim indsp As Byte = 0
                For indx = 39 To 48
                    If Asc(adr1.Substring(indx, 1)) = 32 Then
                        indsp = indx
                    End If
                Next
                If indsp = 0 Then indsp = 45

                adr2 = Trim(adr1.Substring(indsp))
                adr1 = Trim(adr1.Substring(0, indsp))
            Else
                adr2 = ""
            End If

            sw.WriteLine("[NAGLOWEK]")
            '   "TYP      ";"STATUS;VAT_MARZA;FORMAT_VAT;"NUMER_FAKTURY  ";"KOREKTA;FAKTURA_ZALICZKOWA;"NUMER_NARASTAJACO  ";
            sw.Write("""" & typD_doc & """,1,0,1,,,""")
            ' The number goes only into NUMER_NARASTAJACO and NUMER_FAKTURY stays empty; purchases
            ' fill both.
            sw.Write(numer_dok & """,")
            ' Both branches close two fields. Only KFS carries the corrected number (defaulting to
            ' "Brak") and DTA4.
            If Strings.Left(typD_doc, 1) = "F" Then
                ' These two empty fields plus the two that open the next Write give FS and KFS
                ' headers the same width as purchases.
                sw.Write(",,")
            Else
                If numer_kor.Length = 0 Then numer_kor = "Brak"
                sw.Write("""" & numer_kor & """," & DateConv(rw("DTA4")) & ",")
            End If
            sw.Write(",,""" & symbol_kh & """,""" & nazwa_skr & """,""" & nazwa_kh & """,")
            sw.Write("""" & adr2 & """,,""" & adr1 & """,""" & nip_kh & """,""" & rodzaj_km & """,""" & rodzaj_km & """,," & dat_wyst & ",")
            ' The third date is the issue date, where purchases repeat the sale date.
            sw.Write(dat_sprz & "," & dat_wyst & ",1,1,""Cena ostanitej dost."",")

            '   "NETTO      ";"VAT          ";"BRUTTO       ";"PRZYCHODY_NETTO";"PRZYCHODY_VAT ";"PROCENT_VAT";"FORMA_PLATNOSCI;
            sw.Write(NFormat(laczna_kwota_netto, "0.0000") & "," &
                NFormat(laczna_wartosc_vat, "0.0000") & "," &
                NFormat(laczna_kwota_netto + laczna_wartosc_vat, "0.0000") & "," &
                NFormat(przychody_netto, "0.0000") &
                ",,0.0000,""" & IIf(przelew, "przelew", "gotówka") & """,")
            sw.Write(DateConv(rw("DTA4")))
            ' Same transfer/cash swap of the two amounts as in the purchase writer.
            If przelew Then
                'ROZLICZONO_ZL;ROZLICZONO_WAL;SKONTO;RACHUNEK;RACHUNEK_OTO;ODEBRANO;UWZGLEDNIAC_PRZY_NALEZNOSCI;NUMER_RACHUNKU;
                sw.Write(",0.0000," & NFormat(laczna_kwota_netto + laczna_wartosc_vat, "0.0000"))
            Else
                sw.Write("," & NFormat(laczna_kwota_netto + laczna_wartosc_vat, "0.0000"))
                'ROZLICZONO_ZL;ROZLICZONO_WAL;SKONTO;RACHUNEK;RACHUNEK_OTO;ODEBRANO;UWZGLEDNIAC_PRZY_NALEZNOSCI;NUMER_RACHUNKU;
                sw.Write(",0.0000")
            End If
            sw.Write(",0,0,1,3,,")
            sw.Write("""Szef"",,0.0000,0.0000,""PLN"",1.0000,,,,,0,0,0,,0.0000,,0.0000,")
            sw.WriteLine("""Polska"",""PL"",0")
            sw.WriteLine("")
            Dim blad_zawartosci As String
            blad_zawartosci = zapisz_zawartosc_hurt(sw, rw)
            If blad_zawartosci.Trim.Length > 0 Then
                blad("Wystąpił błąd przy zapisie dokumentów sprzedaży numer: " & numer_dok & " Opis błędu: " & blad_zawartosci, Nothing, Nothing, Nothing)
                wynik = False
            End If
        Catch ex As Exception
            blad("Wystąpił błąd przy zapisie dokumentów sprzedaży numer: " & numer_dok, ex, Nothing, Nothing)
            wynik = False
        End Try

        Return wynik
    End Function

    ''' <summary>
    ''' Writes a warehouse document. No counterparty, address or payment form is read, so those
    ''' header fields stay empty, and the content section has no lines.
    ''' </summary>
    Private Function rw_rt_hurt(ByVal sw As StreamWriter, ByVal rw As DataRow, ByVal khTable As DataTable, ByVal KatDodatek As String) As Boolean
        Dim wynik As Boolean = True
        Dim laczna_kwota_netto, laczna_wartosc_vat, przychody_netto As Decimal
        Dim numer_dok, dat_sprz, typD_base, typD_doc, dat_wyst, rodzaj_km As String

        typD_base = rw("TYPD").ToString.Trim
        ' RT and RW rows become "RW", PT and PW become "PW". rodzaj_km keeps "RT" for RT and PT,
        ' or "RW" for RW and PW, plus KatDodatek.
        Select Case typD_base
            Case TypHurt_RT & TypHurt_NrFK.ToString
                typD_doc = "RW"
                rodzaj_km = "RT" & KatDodatek
            Case TypHurt_RW & TypHurt_NrFK.ToString
                typD_doc = "RW"
                rodzaj_km = "RW" & KatDodatek
            Case TypHurt_PT & TypHurt_NrFK.ToString
                typD_doc = "PW"
                rodzaj_km = "RT" & KatDodatek
            Case TypHurt_PW & TypHurt_NrFK.ToString
                typD_doc = "PW"
                rodzaj_km = "RW" & KatDodatek
            Case Else
                blad("Nie rozpoznany typ dokumentu: " & typD_base, Nothing, Nothing, Nothing)
                Return False
        End Select
        numer_dok = txtConvert(ConversionProfile, "WIN", rw("NDOK").ToString.Trim)
        dat_wyst = DateConv(rw("DTA2"))
        dat_sprz = DateConv(rw("DTA3"))

        If Not (suma_netto_hurt(rw, laczna_kwota_netto) And
                suma_vat_hurt(rw, laczna_wartosc_vat) And
                suma_koszt_zakupu_hurt(rw, przychody_netto)) Then Return False
        Try

            sw.WriteLine("[NAGLOWEK]")
            '    "TYP      ";"STATUS;VAT_MARZA;FORMAT_VAT;"NUMER_FAKTURY  ";"KOREKTA;FAKTURA_ZALICZKOWA;"NUMER_NARASTAJACO  ";
            sw.Write("""" & typD_doc & """")

            ' The default is set before numer_dok's first use on the next Write; the type field is
            ' already out.
            If numer_dok.Length = 0 Then numer_dok = "Brak numeru"

            ' This run of empty fields stands in the correction and counterparty columns that
            ' purchases and sales fill.
            sw.Write(",1,0,1,,,""" & numer_dok & """,,,,,,,,,,,,")
            sw.Write("""" & rodzaj_km & """,""" & rodzaj_km & """,," & dat_wyst & ",")
            sw.Write(dat_sprz & ",,1,1,""Cena ostanitej dost."",")
            '    "NETTO      ";"VAT          ";"BRUTTO       ";"PRZYCHODY_NETTO";"PRZYCHODY_VAT ";"PROCENT_VAT";"FORMA_PLATNOSCI;
            sw.Write(NFormat(laczna_kwota_netto, "0.0000") & "," &
                NFormat(laczna_wartosc_vat, "0.0000") & "," &
                NFormat(laczna_kwota_netto + laczna_wartosc_vat, "0.0000") & "," &
                NFormat(przychody_netto, "0.0000") & ",,0.0000,,")
            sw.Write(DateConv(rw("DTA4")))
            ' The amounts are always written as 0.0000 then the gross, the transfer order,
            ' followed by fixed flags.
            sw.Write(",0.0000," & NFormat(laczna_kwota_netto + laczna_wartosc_vat, "0.0000") & ",0,0,0,0,""Szef"",")
            sw.WriteLine("""Szef"",,0.0000,0.0000,""PLN"",1.0000,,,,,0,0,0,,0.0000,,0.0000,,,0")
            sw.WriteLine("")
            ' The content section header and its blank line are written with no rate lines between
            ' them.
            sw.WriteLine("[ZAWARTOSC]")
            sw.WriteLine("")

        Catch ex As Exception
            ' Exceptions are reported and turned into False; whatever was already written stays in
            ' sw.
            blad("Wystąpił błąd przy zapisie dokumentów magazynowych numer: " & numer_dok, ex, Nothing, Nothing)
            wynik = False
        End Try

        Return wynik
    End Function

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            ' components is disposed only on an explicit Dispose call, not when disposing is
            ' False.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Finally makes the base Dispose run even when disposing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
