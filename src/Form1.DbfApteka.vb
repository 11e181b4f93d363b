' Writes accounting documents held in DataRows as text blocks into an already open StreamWriter,
' one block per call. Each of the four document writers (purchase, sales, warehouse transfer and
' retail receipt) picks a document code from the first letters of TYPD and writes one [NAGLOWEK]
' line of comma-separated fields, with text in double quotes, followed by a blank line. It then
' calls zapisz_zawartosc to append the [ZAWARTOSC] rate lines for the same row. Failures are
' reported in a message box and returned as False, so the caller decides whether to continue. Text
' conversion and the content layout depend on form-level settings such as ConversionProfile,
' RodzajMitaria and the pola_netto, pola_vat and stawka_Vat arrays.
Imports System.IO

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Cuts text to IloscZnakow characters but keeps quote characters paired, so a quoted field is
    ''' not left with an unmatched quote. The result can therefore be one character longer than
    ''' IloscZnakow.
    ''' </summary>
    Function StringsLeftEPP(ByVal tekst As String, ByVal IloscZnakow As Integer) As String
        'Cudzysłów musi być wpisywany w ilościach parzystych, bądź zamplikowany.
        Dim tmps As String = Strings.Left(tekst, IloscZnakow)
        ' A cut ending in one lone quote gets a second quote. For example, Left("ab""cd", 3) gives
        ' ab" and becomes ab"". A cut that already ends in "" is left as it is.
        If tmps.Length >= 2 Then      'aby nie wyłapać bł. początk.
            If Strings.Right(tmps, 1) = """" And Strings.Right(tmps, 2) <> """""" Then tmps = tmps & """"
        End If

        ' A single-character result that is just a quote becomes "".
        If tmps.Length = 1 Then
            If tmps = """" Then tmps = tmps & """"
        End If
        StringsLeftEPP = tmps
    End Function

    ''' <summary>
    ''' Writes a purchase-type header (invoice, correction, cost, fixed-asset or internal document)
    ''' for one row, then its content lines. ObsWewn turns on the separate internal-document codes,
    ''' and Wewn1 chooses between the N and O variants. Returns False after showing a message when
    ''' writing fails.
    ''' </summary>
    Private Function fakt_zakupu(ByVal sw As StreamWriter, rw As DataRow, khTable As DataTable, KatDodatek As String, ObsWewn As Boolean, Wewn1 As Boolean) As Boolean
        Dim Wynik As String
        Dim tmpR As Boolean = True
        Dim tmptd As String
        Dim tmpN As String 'nazwa kontrahenta
        Dim tmpNR As String 'numer dokumentu
        Dim tmpA As String 'adres
        Dim tmpND As String ' numer dostawcy
        Dim tmpKh As String
        Dim tmpNIP As String
        Dim tmpData1 As String
        Dim tmpData2 As String
        Dim tmpOpis As String
        ' Only the first three characters of the trimmed TYPD are used. The first character
        ' separates F documents from the others, and characters two and three form the subtype.
        tmptd = Strings.Left(rw("TYPD").ToString.Trim, 3)
        tmpNIP = txtConvert(ConversionProfile, "WIN", rw("NIPK").ToString)
        tmpNR = txtConvert(ConversionProfile, "WIN", rw("NDOK").ToString)
        tmpN = txtConvert(ConversionProfile, "WIN", rw("NZWK").ToString)
        tmpData1 = DateConv(rw("DTA2"))
        tmpData2 = DateConv(rw("DTA3"))
        tmpA = txtConvert(ConversionProfile, "WIN", rw("ADRK").ToString)
        tmpND = txtConvert(ConversionProfile, "WIN", rw("NDKR").ToString)

        tmpKh = ustal_kh(rw, khTable, False, 1)
        ' Substring(1, 2) needs TYPD to have at least three characters. This runs before the Try,
        ' so a shorter value raises an exception to the caller instead of showing the message box.
        Dim tmpPodtyp = tmptd.Substring(1, 2)

        ' The subtype picks the description: KV gives KOSZT, TV gives TRWAŁY, ZN gives ZAKUPNP, WV
        ' gives WEWNĘTRZNA, and any other subtype gives ZAKUP. KatDodatek is appended to each.
        tmpOpis = "ZAKUP" & KatDodatek
        If tmpPodtyp = "KV" Then tmpOpis = "KOSZT" & KatDodatek
        If tmpPodtyp = "TV" Then tmpOpis = "TRWAŁY" & KatDodatek
        If tmpPodtyp = "ZN" Then tmpOpis = "ZAKUPNP" & KatDodatek
        If tmpPodtyp = "WV" Then tmpOpis = "WEWNĘTRZNA" & KatDodatek

        Try
            sw.WriteLine("[NAGLOWEK]")
            ' F types get FZ, and other types get KFZ. With ObsWewn set and subtype WV, they get
            ' FWN or FWO (F types) or KWN or KWO (other types), depending on Wewn1.
            If Strings.Left(tmptd, 1) = "F" Then
                If ObsWewn And tmpPodtyp = "WV" Then
                    If Wewn1 Then
                        ' Only the opening quote and the code are written here. The closing quote
                        ' starts the next Write.
                        sw.Write("""FWN")
                    Else
                        sw.Write("""FWO")
                    End If
                Else
                    sw.Write("""FZ")
                End If
            Else
                If ObsWewn And tmpPodtyp = "WV" Then
                    If Wewn1 Then
                        sw.Write("""KWN")
                    Else
                        sw.Write("""KWO")
                    End If
                Else
                    sw.Write("""KFZ")
                End If
            End If
            If tmpNR.Length = 0 Then tmpNR = "Brak numeru"
            Dim tmpA2, tmpNSkr As String
            ' Names longer than 39 characters are cut to 40 for the short-name field. The full
            ' name still goes into the following field.
            If tmpN.Length > 39 Then
                tmpNSkr = StringsLeftEPP(tmpN, 40)
            Else
                tmpNSkr = tmpN
            End If
            ' A long address is split at the last space between index 39 and 48, or at 45 if there
            ' is none. Example: 60 characters with spaces at 41 and 44 give 44 characters in tmpA
            ' and the trimmed rest in tmpA2. tmpA2 is written before tmpA.
            If tmpA.Length > 49 Then
                Dim tind1 As Byte
                Dim tind2 As Byte = 0
                ' The loop runs upward and overwrites tind2, so the last space in the range wins.
                For tind1 = 39 To 48
                    If Asc(tmpA.Substring(tind1, 1)) = 32 Then tind2 = tind1
                Next
                If tind2 = 0 Then tind2 = 45
                tmpA2 = Trim(tmpA.Substring(tind2))
                tmpA = Trim(tmpA.Substring(0, tind2))
            Else
                tmpA2 = ""
            End If

            ' The document number fills two fields, trimmed and with apostrophes removed.
            ' Apostrophes are also stripped from the name, address and supplier number below.
            sw.Write(""",1,0,1,""" & tmpNR.Trim.Replace("'", "") & """,,""")
            sw.Write(tmpNR.Trim.Replace("'", "") & """,")

            ' Both branches fill the same four fields. F documents leave them empty, and other
            ' documents get the supplier document number (or "Brak") and the DTA4 date.
            If Strings.Left(tmptd, 1) = "F" Then
                sw.Write(",,,,")
            Else
                If tmpND.Length = 0 Then tmpND = "Brak"
                sw.Write("""" & tmpND.Trim.Replace("'", "") & """," & DateConv(rw("DTA4")) & ",,,")
            End If

            sw.Write("""" & tmpKh & """,""" & tmpNSkr.Trim.Replace("'", "") & """,""" & tmpN.Trim.Replace("'", "") & """,")
            sw.Write("""" & tmpA2.Trim.Replace("'", "") & """,,""" & tmpA.Trim.Replace("'", "") & """,""" & tmpNIP & """,""" & tmpOpis & """,""" & tmpOpis & """,," & tmpData1 & ",")
            sw.Write(tmpData2 & "," & tmpData2 & ",1,1,""Cena ostanitej dost."",")
            ' The fourth amount repeats P12, except for internal WV documents with ObsWewn set,
            ' which get 0.0000.
            sw.Write(NFormat(rw("P12"), "0.0000") & "," & NFormat(rw("P13"), "0.0000") & "," & NFormat(rw("P11"), "0.0000") & "," & IIf(ObsWewn And tmpPodtyp = "WV", "0.0000", NFormat(rw("P12"), "0.0000")) & ",,0.0000,,")
            ' F documents take this date from DTA4, and other documents from DTA2.
            If Strings.Left(tmptd, 1) = "F" Then
                sw.Write(DateConv(rw("DTA4")))
            Else
                sw.Write(tmpData1)
            End If
            sw.Write(",0.0000," & NFormat(rw("P11"), "0.0000") & ",0,0,1,3,,")
            sw.Write("""Szef"",,0.0000,0.0000,""PLN"",1.0000,,,,,0,0,0,,0.0000,,0.0000,")
            sw.WriteLine("""Polska"",""PL"",0")
            sw.WriteLine("")

            ' The content section is written only after the header and its blank line. An error
            ' text returned from it counts as a failure just like an exception.
            Wynik = zapisz_zawartosc(sw, rw)
            If Wynik.Trim.Length > 0 Then
                MsgBox("Wystąpił błąd przy zapisie dokumentów zakupu numer: " & tmpNR & " Opis błędu: " & Wynik, MsgBoxStyle.Critical, "Mitaria GT")
                tmpR = False
            End If
        Catch ex As Exception
            MsgBox("Wystąpił błąd przy zapisie dokumentów zakupu numer: " & tmpNR & " Opis błędu: " & ex.Message, MsgBoxStyle.Critical, "Mitaria GT")
            tmpR = False
        End Try

        fakt_zakupu = tmpR
    End Function

    ''' <summary>
    ''' Writes the [ZAWARTOSC] section. Each line has the form "rate",rate.0000,net,vat,gross.
    ''' Returns an empty string on success, or the exception message, so callers test its length
    ''' rather than catching.
    ''' </summary>
    Private Function zapisz_zawartosc(ByVal sw As StreamWriter, rw As DataRow) As String
        Dim OpisBledu As String = ""
        Dim tmpStawka As String
        Try
            'zapis zawartości -------------------------------------------------------------------------------------------------------------------
            sw.WriteLine("[ZAWARTOSC]")

            Dim tmptd As String = Strings.Left(rw("TYPD").ToString.Trim, 3)
            Dim tmpNP As Boolean = False

            ' A third TYPD character of N marks the document for the single npo line instead of
            ' per-rate lines.
            If tmptd.Length >= 3 Then
                tmpNP = False
                If tmptd.Substring(2, 1) = "N" Then tmpNP = True
            End If

            ' A nonzero RodzajMitaria takes field names from pola_netto, pola_vat and stawka_Vat.
            ' Zero uses the fixed P01–P09 layout.
            If RodzajMitaria > 0 Then
                ' npo lines use -4 as the rate and put P12 in both the net and gross fields, with
                ' zero VAT.
                If tmpNP Then
                    sw.WriteLine("""npo"",-4.0000," & NFormat(rw("P12"), "0.0000") & ",0.0000," & NFormat(rw("P12"), "0.0000"))
                Else
                    Dim tmpsuma_Netto As Decimal = 0
                    Dim tmpsuma_Vat As Decimal = 0
                    Dim tmpVat As String
                    Dim tmpKwotaVat As Decimal
                    Dim tmpNieZero As Boolean
                    Dim tind1 As Byte

                    ' pola_netto, pola_vat and stawka_Vat are read at the same index, so the three
                    ' arrays must line up and pola_vat and stawka_Vat must be at least as long as
                    ' pola_netto. The Byte counter limits this to 256 entries.
                    For tind1 = 0 To pola_netto.Length - 1
                        If Not IsDBNull(rw(pola_netto(tind1))) Then
                            If rw(pola_netto(tind1)) <> 0 Then
                                ' A net field that is null or zero gives no line. When its paired
                                ' VAT field name is set, a null or zero VAT also suppresses the
                                ' line. When the VAT field name is blank, the line is written with
                                ' zero VAT.
                                tmpKwotaVat = 0
                                tmpNieZero = True
                                'Kolejność ma duże znaczenie
                                If Not String.IsNullOrEmpty(pola_vat(tind1).Trim()) Then
                                    If IsDBNull(rw(pola_vat(tind1))) Then
                                        tmpNieZero = False
                                    Else
                                        tmpKwotaVat = rw(pola_vat(tind1))
                                        If tmpKwotaVat = 0 Then tmpNieZero = False
                                    End If
                                End If

                                If tmpNieZero Then
                                    tmpVat = stawka_Vat(tind1)
                                    ' For example, stawka "23", net 100 and VAT 23 give
                                    ' "23",23.0000 and then net 100, VAT 23 and gross 123 through
                                    ' NFormat. A "zw" rate is written with -1 as its numeric rate.
                                    sw.WriteLine("""" & tmpVat & """," & IIf(tmpVat = "zw", "-1", tmpVat) & ".0000," & NFormat(rw(pola_netto(tind1)), "0.0000") & "," & NFormat(tmpKwotaVat, "0.0000") & "," & NFormat(rw(pola_netto(tind1)) + tmpKwotaVat, "0.0000"))
                                    tmpsuma_Vat = tmpsuma_Vat + tmpKwotaVat
                                    tmpsuma_Netto += rw(pola_netto(tind1))
                                End If
                            End If
                        End If
                    Next

                    ' When no rate line was written, the whole P12 amount is written as an npo
                    ' line, so the section never stays empty.
                    If tmpsuma_Netto = 0 And tmpsuma_Vat = 0 Then sw.WriteLine("""npo"",-4.0000," & NFormat(rw("P12"), "0.0000") & ",0.0000," & NFormat(rw("P12"), "0.0000"))
                End If
            Else
                ' The fixed layout pairs net P01–P04 with VAT P06–P09. podajvat gives the rate for
                ' each pair. A pair is written only when both amounts are nonzero.
                If rw("P01") <> 0 And rw("P06") <> 0 Then
                    tmpStawka = (podajvat(rw, 1)).ToString("##")
                    sw.WriteLine("""" + tmpStawka + """," & tmpStawka & ".0000," & NFormat(rw("P01"), "0.0000") & "," & NFormat(rw("P06"), "0.0000") & "," & NFormat(rw("P01") + rw("P06"), "0.0000"))
                End If
                If rw("P02") <> 0 And rw("P07") <> 0 Then
                    tmpStawka = (podajvat(rw, 2)).ToString("##")
                    sw.WriteLine("""" + tmpStawka + """," & tmpStawka & ".0000," & NFormat(rw("P02"), "0.0000") & "," & NFormat(rw("P07"), "0.0000") & "," & NFormat(rw("P02") + rw("P07"), "0.0000"))
                End If
                If rw("P03") <> 0 And rw("P08") <> 0 Then
                    tmpStawka = (podajvat(rw, 3)).ToString("##")
                    sw.WriteLine("""" + tmpStawka + """," & tmpStawka & ".0000," & NFormat(rw("P03"), "0.0000") & "," & NFormat(rw("P08"), "0.0000") & "," & NFormat(rw("P03") + rw("P08"), "0.0000"))
                End If
                If rw("P04") <> 0 And rw("P09") <> 0 Then
                    tmpStawka = (podajvat(rw, 4)).ToString("##")
                    sw.WriteLine("""" + tmpStawka + """," & tmpStawka & ".0000," & NFormat(rw("P04"), "0.0000") & "," & NFormat(rw("P09"), "0.0000") & "," & NFormat(rw("P04") + rw("P09"), "0.0000"))
                End If
                ' P05 is written as a zero-rate line with no VAT, so its net and gross are equal.
                If rw("P05") <> 0 Then sw.WriteLine("""0"",0.0000," & NFormat(rw("P05"), "0.0000") & ",0.0000," & NFormat(rw("P05"), "0.0000"))
            End If
            sw.WriteLine("")
        Catch ex As Exception
            OpisBledu = ex.Message
        End Try

        zapisz_zawartosc = OpisBledu
    End Function

    ''' <summary>
    ''' Writes a sales invoice (FS) or a sales correction (KFS) header for one row, then its content
    ''' lines. Returns False after showing a message on failure.
    ''' </summary>
    Private Function fakt_sprzedazy(ByVal sw As StreamWriter, rw As DataRow, khTable As DataTable, KatDodatek As String) As Boolean
        Dim tmpR As Boolean = True
        Dim tmptd As String
        Dim tmpN As String 'nazwa kontrahenta
        Dim tmpNR As String ' numer dokumentu
        Dim tmpA As String 'adres
        Dim tmpND As String ' numer dostawcy
        Dim tmpKh As String
        Dim tmpNIP As String
        Dim tmpData1 As String
        Dim tmpData2 As String
        Dim tmpOpis As String
        tmptd = Strings.Left(rw("TYPD").ToString.Trim, 3)
        ' Values are trimmed when read. Unlike the purchase writer, apostrophes are not removed
        ' before writing.
        tmpNIP = txtConvert(ConversionProfile, "WIN", rw("NIPK").ToString.Trim)
        tmpNR = txtConvert(ConversionProfile, "WIN", rw("NDOK").ToString.Trim)

        tmpN = txtConvert(ConversionProfile, "WIN", rw("NZWK").ToString.Trim)
        tmpData1 = DateConv(rw("DTA2"))
        tmpData2 = DateConv(rw("DTA3"))
        tmpA = txtConvert(ConversionProfile, "WIN", rw("ADRK").ToString.Trim)
        tmpND = txtConvert(ConversionProfile, "WIN", rw("NDKR").ToString.Trim)
        tmpKh = ustal_kh(rw, khTable, False, 2)
        ' Substring(1, 2) sits before the Try, so TYPD needs at least three characters here too.
        Dim tmpPodtyp = tmptd.Substring(1, 2)

        tmpOpis = "SPRZEDAŻ" & KatDodatek


        Try
            sw.WriteLine("[NAGLOWEK]")
            If Strings.Left(tmptd, 1) = "F" Then
                sw.Write("""FS")
            Else
                sw.Write("""KFS")
            End If
            If tmpNR.Length = 0 Then tmpNR = "Brak numeru"
            Dim tmpA2, tmpNSkr As String
            If tmpN.Length > 39 Then
                tmpNSkr = StringsLeftEPP(tmpN, 40)
            Else
                tmpNSkr = tmpN
            End If
            If tmpA.Length > 49 Then
                Dim tind1 As Byte
                Dim tind2 As Byte = 0
                For tind1 = 39 To 48
                    If Asc(tmpA.Substring(tind1, 1)) = 32 Then tind2 = tind1
                Next
                If tind2 = 0 Then tind2 = 45
                tmpA2 = Trim(tmpA.Substring(tind2))
                tmpA = Trim(tmpA.Substring(0, tind2))
            Else
                tmpA2 = ""
            End If

            ' The number fills only one field here. The two fields before it stay empty.
            sw.Write(""",1,0,1,,,""")
            sw.Write(tmpNR & """,")

            ' Each branch fills the same two fields. F documents write the DTA2 date and "Faktura
            ' detaliczna" only when FISO holds the string Z or S. A null or non-string FISO leaves
            ' both fields empty. Corrections write the supplier number (or "Brak") and DTA4.
            If Strings.Left(tmptd, 1) = "F" Then
                sw.Write(",")
                If rw("FISO").GetType() Is GetType(String) Then
                    If rw("FISO") = "Z" Or rw("FISO") = "S" Then
                        sw.Write(tmpData1 & ",""Faktura detaliczna""")
                    Else
                        sw.Write(",")
                    End If
                Else
                    sw.Write(",")
                End If
            Else
                If tmpND.Length = 0 Then tmpND = "Brak"
                sw.Write("""" & tmpND & """," & DateConv(rw("DTA4")) & ",")
            End If

            sw.Write(",,""" & tmpKh & """,""" & tmpNSkr & """,""" & tmpN & """,")
            sw.Write("""" & tmpA2 & """,,""" & tmpA & """,""" & tmpNIP & """,""" & tmpOpis & """,""" & tmpOpis & """,,")
            sw.Write(tmpData1 & ",")
            sw.Write(tmpData2 & "," & tmpData1 & ",1,1,""Cena ostanitej dost."",")
            sw.Write(NFormat(rw("P12"), "0.0000") & "," & NFormat(rw("P13"), "0.0000") & "," & NFormat(rw("P11"), "0.0000") & ",")
            ' P25 fills the amount slot that holds P12 in purchase headers.
            sw.Write(NFormat(rw("P25"), "0.0000") & ",,0.0000,,")

            If Strings.Left(tmptd, 1) = "F" Then
                sw.Write(DateConv(rw("DTA4")))
            Else
                sw.Write(tmpData1)
            End If
            sw.Write(",0.0000," & NFormat(rw("P11"), "0.0000") & ",0,0,1,3,,")
            sw.Write("""Szef"",,0.0000,0.0000,""PLN"",1.0000,,,,,0,0,0,,0.0000,,0.0000,")
            sw.WriteLine("""Polska"",""PL"",0")
            sw.WriteLine("")

            ' tmpOpis is reused to hold the error text from the content section.
            tmpOpis = zapisz_zawartosc(sw, rw)
            If tmpOpis.Trim.Length > 0 Then
                MsgBox("Wystąpił błąd przy zapisie dokumentów sprzedaży numer: " & tmpNR & " Opis błędu: " & tmpOpis, MsgBoxStyle.Critical, "Mitaria GT")
                tmpR = False
            End If
        Catch ex As Exception
            MsgBox("Wystąpił błąd przy zapisie dokumentów sprzedaży numer: " & tmpNR & " Opis błędu: " & ex.Message, MsgBoxStyle.Critical, "Mitaria GT")
            tmpR = False
        End Try

        fakt_sprzedazy = tmpR
    End Function

    ''' <summary>
    ''' Writes a warehouse transfer header with the fixed code MMW, then its content lines. The
    ''' single date from DTA2 fills every date field, and prices are marked as card prices.
    ''' </summary>
    Private Function mm_epp(ByVal sw As StreamWriter, rw As DataRow, khTable As DataTable, KatDodatek As String) As Boolean
        Dim tmpR As Boolean = True
        Dim tmptd As String
        Dim tmpNR As String
        Dim tmpData As String
        Dim tmpKh As String
        Dim tmpOpis As String
        tmptd = Strings.Left(rw("TYPD").ToString.Trim, 3)
        tmpNR = txtConvert(ConversionProfile, "WIN", rw("NDOK").ToString.Trim)
        tmpData = DateConv(rw("DTA2"))
        tmpKh = ustal_kh(rw, khTable, False, 0)
        Dim tmpPodtyp = tmptd.Substring(1, 2)
        tmpOpis = "MAGAZYN" & KatDodatek
        Try
            sw.WriteLine("[NAGLOWEK]")
            If tmpNR.Length = 0 Then tmpNR = "MM Brak numeru"
            sw.Write("""MMW"",1,0,1,,,""")
            ' The first three characters of the contractor code go into one field, and the full
            ' code fills two later fields.
            sw.Write(tmpNR & """,,,,""" & Strings.Left(tmpKh, 3) & """,,")
            sw.Write("""" & tmpKh & """,""" & tmpKh & """,,,,,")
            sw.Write("""" & tmpOpis & """,""" & tmpOpis & """,,")
            sw.Write(tmpData & "," & tmpData & ",,")
            sw.Write("1,1,""Cena kartotekowa"",")
            sw.Write(NFormat(rw("P12"), "0.0000") & "," & NFormat(rw("P13"), "0.0000") & "," & NFormat(rw("P11"), "0.0000") & ",")
            sw.Write(NFormat(rw("P25"), "0.0000") & ",,0.0000,,")
            sw.Write(tmpData & ",0.0000," & NFormat(rw("P11"), "0.0000") & ",0,0,0,0,")
            sw.WriteLine("""Szef"",""Szef"",,0.0000,0.0000,""PLN"",1.0000,,,,,0,0,0,,0.0000,,0.0000,,,0")
            sw.WriteLine("")
            tmpOpis = zapisz_zawartosc(sw, rw)
            If tmpOpis.Trim.Length > 0 Then
                MsgBox("Wystąpił błąd przy zapisie dokumentów sprzedaży numer: " & tmpNR & " Opis błędu: " & tmpOpis, MsgBoxStyle.Critical, "Mitaria GT")
                tmpR = False
            End If
        Catch ex As Exception
            MsgBox("Wystąpił błąd przy zapisie dokumentów sprzedaży numer: " & tmpNR & " Opis błędu: " & ex.Message, MsgBoxStyle.Critical, "Mitaria GT")
            tmpR = False
        End Try

        mm_epp = tmpR
    End Function

    ''' <summary>
    ''' Writes a retail receipt header for one row, then its content lines. Types starting with S
    ''' get PA and all others get ZW. No contractor fields are filled.
    ''' </summary>
    Private Function fakt_paragon(ByVal SW As StreamWriter, rw As DataRow, khTable As DataTable, KatDodatek As String) As Boolean
        Dim tmpR As Boolean = True
        Dim tmptd As String
        Dim tmpNR As String
        Dim tmpND As String
        Dim tmpData As String
        Dim tmpOpis As String
        tmptd = Strings.Left(rw("TYPD").ToString.Trim, 3)
        tmpNR = txtConvert(ConversionProfile, "WIN", rw("NDOK").ToString.Trim)

        tmpData = DateConv(rw("DTA2"))
        tmpND = txtConvert(ConversionProfile, "WIN", rw("NDKR").ToString.Trim)

        Dim tmpPodtyp = tmptd.Substring(1, 2)

        tmpOpis = "DETAL" & KatDodatek
        ' Only type KRF gets the SPRZEDAŻ description. Every other type gets DETAL.
        If tmptd = "KRF" Then tmpOpis = "SPRZEDAŻ" & KatDodatek


        Try
            SW.WriteLine("[NAGLOWEK]")
            If Strings.Left(tmptd, 1) = "S" Then
                SW.Write("""PA")
            Else
                SW.Write("""ZW")
            End If

            ' With no document number, the formatted DTA2 date is used as the number.
            If tmpNR.Length = 0 Then tmpNR = tmpData
            SW.Write(""",1,0,1,,,""")
            SW.Write(tmpNR & """,,,")
            ' F types leave this field empty, and others write the supplier number (or "Brak").
            ' Both branches add exactly one field.
            If Strings.Left(tmptd, 1) = "F" Then
                SW.Write(",")

            Else
                If tmpND.Length = 0 Then tmpND = "Brak"
                SW.Write("""" & tmpND & """,")
            End If

            ' These eight empty fields take the places that the other headers fill with contractor
            ' data.
            SW.Write(",,,,")
            SW.Write(",,,,""" & tmpOpis & """,""" & tmpOpis & """,,")
            SW.Write(tmpData & ",")
            SW.Write(DateConv(rw("DTA3")) & "," & tmpData & ",1,1,""Cena ostanitej dost."",")
            SW.Write(NFormat(rw("P12"), "0.0000") & "," & NFormat(rw("P13"), "0.0000") & "," & NFormat(rw("P11"), "0.0000") & "," & NFormat(rw("P25"), "0.0000") & ",,0.0000,,")

            If Strings.Left(tmptd, 1) = "F" Then
                SW.Write(DateConv(rw("DTA4")))
            Else
                SW.Write(tmpData)
            End If

            SW.Write(",0.0000," & NFormat(rw("P11"), "0.0000") & ",0,0,1,3,,")
            SW.Write("""Szef"",,0.0000,0.0000,""PLN"",1.0000,,,,,0,0,0,,0.0000,,0.0000,")
            SW.WriteLine("""Polska"",""PL"",0")
            SW.WriteLine("")

            tmpOpis = zapisz_zawartosc(SW, rw)
            If tmpOpis.Trim.Length > 0 Then
                MsgBox("Wystąpił błąd przy zapisie dokumentów sprzedaży numer: " & tmpNR & " Opis błędu: " & tmpOpis, MsgBoxStyle.Critical, "Mitaria GT")
                tmpR = False
            End If
        Catch ex As Exception
            MsgBox("Wystąpił błąd przy zapisie dokumentów sprzedaży detalicznej numer: " & tmpNR & " Opis błędu: " & ex.Message, MsgBoxStyle.Critical, "Mitaria GT")
            tmpR = False
        End Try

        fakt_paragon = tmpR
    End Function

End Class
