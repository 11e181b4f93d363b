' Writes a sectioned text export to a shared StreamWriter: a file-level [INFO] row, a counterparty
' list, one block per document, and per-document JPK and MPP flag tables. Each section is a
' [NAGLOWEK] header followed by a [ZAWARTOSC] body of comma-separated rows, closed by a blank
' line. Text fields go through Lewo, which cuts them to fixed widths, and then through
' QuoteCsvValue. Numbers are formatted with NFormat and dates with DateConv. Each writer catches
' its own exceptions, logs them through fmLogRes.f and returns False; anything already written
' stays in the stream. The caller decides the order of sections.
Imports System.IO
Imports lorvovia.Form1

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes a DOKUMENTYZNACZNIKIJPKVAT section. Each qualifying document gets one row: the quoted
    ''' key "GTSTyp NrDok" followed by one 0/1 flag per entry of JpkMarkers. On any exception it
    ''' logs and returns False, and rows already written stay in the stream.
    ''' </summary>
    Private Function ZapiszDokumentyXML_JPK(ByRef SW As System.IO.StreamWriter, ByVal Ldok As List(Of Document)) As Boolean
        Dim W As Boolean = True

        Try
            SW.WriteLine("[NAGLOWEK]")
            SW.WriteLine(QuoteCsvValue("DOKUMENTYZNACZNIKIJPKVAT"))
            SW.WriteLine("")
            SW.WriteLine("[ZAWARTOSC]")

            For Each D In Ldok
                ' Only types 1, 2, 5, 6, 14, 21, 56–59, 68 and 69 get a row. Cash types 17 and 18,
                ' and type 9, are written by ZapiszDokumentyXML but get no flags here.
                If D.GTTyp = 1 OrElse D.GTTyp = 2 OrElse D.GTTyp = 5 OrElse D.GTTyp = 6 OrElse D.GTTyp = 21 OrElse D.GTTyp = 14 OrElse
                       (D.GTTyp > 55 AndAlso D.GTTyp < 60) OrElse D.GTTyp = 68 OrElse D.GTTyp = 69 Then

                    ' The flag string starts empty and gets a leading comma per marker, so it
                    ' appends directly after the quoted key.
                    Dim s_JPK As String = ""
                    For Each oz As String In JpkMarkers
                        ' Column order follows JpkMarkers. For example, with three markers where
                        ' D.JPK_VAT holds only the second, s_JPK is ",0,1,0". The match is exact
                        ' and case-sensitive. A JPK_VAT of Nothing makes Array.IndexOf throw,
                        ' which ends in the Catch and returns False.
                        s_JPK &= "," & If(Array.IndexOf(D.JPK_VAT, oz) >= 0, "1", "0")
                    Next

                    ' NrDok is read as it stands. ZapiszDokumentyXML fills an empty NrDok on the
                    ' same Document object, so the key written here depends on whether that method
                    ' has already run for this document.
                    SW.WriteLine(QuoteCsvValue(D.GTSTyp & " " & D.NrDok) & s_JPK)
                    If D.GTTyp = 58 Or D.GTTyp = 56 Then    ' daj też Korektę
                        ' The extra row repeats the same flags under a symbol where String.Replace
                        ' turns every capital "O" into "N", not only the last one.
                        SW.WriteLine(QuoteCsvValue(D.GTSTyp.Replace("O", "N") & " " & D.NrDok) & s_JPK)
                    End If
                End If
            Next


            ' The blank line closes the [ZAWARTOSC] body so the next [NAGLOWEK] starts a new
            ' section.
            SW.WriteLine("")

        Catch ex As Exception
            ' Only the message is logged. The method does not name which document failed, unlike
            ' ZapiszDokumentyXML.
            fmLogRes.f(Wspolne_RALSAZA.NewLine(1) & "  BŁĄD ZAPISU Oznaczeń JPK. Opis błedu: " & ex.Message)
            W = False
        End Try

        Return W
    End Function

    ''' <summary>
    ''' Writes a WYMAGALNOSCMPP section. It uses the same "GTSTyp NrDok" key as the JPK section,
    ''' followed by a single 0/1 flag per document.
    ''' </summary>
    Private Function ZapiszDokumentyXML_MPP(ByRef SW As System.IO.StreamWriter, ByVal Ldok As List(Of Document)) As Boolean
        Dim W As Boolean = True

        Try
            SW.WriteLine("[NAGLOWEK]")
            SW.WriteLine(QuoteCsvValue("WYMAGALNOSCMPP"))
            SW.WriteLine("")
            SW.WriteLine("[ZAWARTOSC]")

            For Each D In Ldok
                ' This filter is narrower than the JPK one: types 56–59, 68 and 69 get no MPP row.
                ' The non-short-circuit Or only evaluates a few integer comparisons, so it has no
                ' side effects.
                If D.GTTyp = 1 Or D.GTTyp = 2 Or D.GTTyp = 5 Or D.GTTyp = 6 Or D.GTTyp = 21 Or D.GTTyp = 14 Then

                    Dim WymaganaMPP As Byte = 0
                    ' The flag is 1 only when the exact string "MPP" is an element of JPK_VAT. A
                    ' JPK_VAT of Nothing throws and returns False through the Catch.
                    If Array.IndexOf(D.JPK_VAT, "MPP") >= 0 Then ' gdy zaznaczone MPP
                        WymaganaMPP = 1
                    End If

                    ' WymaganaMPP is a Byte, so ToString always gives "0" or "1".
                    SW.WriteLine(QuoteCsvValue(D.GTSTyp & " " & D.NrDok) & "," & WymaganaMPP.ToString)


                End If
            Next

            SW.WriteLine("")

        Catch ex As Exception
            fmLogRes.f(Wspolne_RALSAZA.NewLine(1) & "  BŁĄD ZAPISU Wymagalności MPP. Opis błedu: " & ex.Message)
            W = False
        End Try

        Return W
    End Function

    ''' <summary>
    ''' Writes one document as a [NAGLOWEK] row and, for most types, a [ZAWARTOSC] body of VAT-rate
    ''' rows. GTTyp selects one of three header layouts: cash 17/18, 68/69, or the general one. It
    ''' also modifies DokPoz (dates, numbers, correction fields), and callers keep those changes. It
    ''' returns False with nothing written for an unsupported type, or after logging when anything
    ''' throws, which may leave a partial block.
    ''' </summary>
    Private Function ZapiszDokumentyXML(ByRef SW As System.IO.StreamWriter, ByVal DokPoz As Document) As Boolean
        Dim OK As Boolean = True
        ' komurka_Cechy reaches the output only in the cash layout. komurka_PozUwagi becomes the
        ' correction-reason field of the general layout.
        Dim komurka_Cechy As String = ""
        Dim komurka_PozUwagi As String = ""
        Dim str As String = ""

        Dim muj_DokType As String, muj_NrDokOryg As String, muj_NrSeriiDruku As String, muj_NrFaktury As String, muj_Kor_NrDok As String, muj_Kor_PrzyczynaKorekty As String
        Dim muj_MagazynDocelowy As String, muj_Kh_Symbol As String, muj_Kh_NazwaSkrocona As String, muj_Kh_NazwaPelna As String, muj_Kh_Miasto As String, muj_Kh_KodP As String, muj_Kh_Adres As String, muj_Kh_NIP As String
        Dim muj_Kategoria As String, muj_KategoriaPodtytul As String, muj_MiejsceWystawienia As String, muj_CenaOstDost As String, muj_RabatNazwa As String, muj_FormaPlatnosci As String
        Dim muj_Wystawil As String, muj_Odebral As String, muj_PodstawaWydania As String, muj_Waluta As String, muj_Uwagi As String
        Dim muj_Komentarz As String, muj_Podtytul As String, muj_Nieuzywane As String, muj_ZaplaconoKarta_Nazwa As String, muj_Kredyt_Nazwa As String, muj_Kh_Kraj As String, muj_Kh_PrefiksUE As String
        Dim tNettoVal As Decimal, tVatVal As Decimal, tBruttoVal As Decimal, BaseVAL As Decimal
        Dim muj_RabatProcent As Decimal, muj_Zaplacono As Decimal, muj_Do_zaplaty As Decimal, muj_OpakowaniaWydane As Decimal, muj_OpakowaniaZwrocone As Decimal, muj_Kurs As Decimal, muj_ZaplaconoKartaWartosc As Decimal, muj_Kredyt_Kwota As Decimal
        Dim muj_StatusDok As Byte, muj_StatusFiskalny As Byte, muj_Import As Byte, muj_Eksport As Byte, muj_RodzajTransakcji As Byte, muj_Kh_Unijny As Byte
        Dim muj_Numer_wewnetrzny_k As Integer, muj_Kor_Data As Date

        Try
            Dim tDataWystawienia As Date, tDataSprzedazy As Date, tDataOtrzymania As Date, tTerminPlatnosci As Date
            Dim tPozEVatOd As Integer, tTypDok As Byte, tPozZaplacono As Byte, tPozPobranie As Byte, tPozDoPrzeniesienia As Byte, tID As Integer

            ' A sale date before 1910 is treated as unset and replaced by the issue date, and that
            ' replacement is stored back into the document.
            If DokPoz.DataSprzedazy < #1/1/1910# Then DokPoz.DataSprzedazy = DokPoz.DataWyst
            Dim nr_Typu_Dok As Byte = 0
            ' str is captured before NrDok can be filled below, so an error message shows the
            ' number as it was received.
            str = DokPoz.GTSTyp & " " & DokPoz.NrDok & " " & Wspolne_RALSAZA.dt2str(DokPoz.DataWyst, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska)

            muj_DokType = DokPoz.GTSTyp
            ' Purchase types 1, 5 and 56–59 take Zak sums, while 2, 6, 9, 14, 21, 68 and 69 take
            ' Trans sums. BaseVAL is sumNettoZak for every goods type. Types 17 and 18 use
            ' KwotaDokKas with zero VAT.
            Select Case DokPoz.GTTyp
                Case 1
                    tNettoVal = DokPoz.sumNettoZak
                    tVatVal = DokPoz.sumVATZak
                    tBruttoVal = DokPoz.sumBruttoZak
                    BaseVAL = DokPoz.sumNettoZak
                    ' nr_Typu_Dok stays 0 unless set here (3) or for type 14 (74). It is written
                    ' only in the general layout.
                    nr_Typu_Dok = 3
                    If DokPoz.DataOtrzym < #1/1/1910# Then DokPoz.DataOtrzym = DokPoz.DataWyst
                Case 2
                    tNettoVal = DokPoz.sumNettoTrans
                    tVatVal = DokPoz.sumVATTrans
                    tBruttoVal = DokPoz.sumBruttoTrans
                    BaseVAL = DokPoz.sumNettoZak
                    ' Type 2 with StatusFiskalny 1 and any payment form other than "PRZELEW"
                    ' (compared after ToUpper) is turned into a correction referring to "Paragon",
                    ' dated on the issue date. A FormaPlatnosci of Nothing throws here.
                    If DokPoz.StatusFiskalny = 1 AndAlso (String.Compare(DokPoz.FormaPlatnosci.ToUpper, "PRZELEW") <> 0) Then
                        komurka_PozUwagi = "Faktura detaliczna"
                        DokPoz.CzyKorekta = True
                        DokPoz.KorData = DokPoz.DataWyst
                        DokPoz.KorDokNr = "Paragon"
                    End If
                Case 5
                    tNettoVal = DokPoz.sumNettoZak
                    tVatVal = DokPoz.sumVATZak
                    tBruttoVal = DokPoz.sumBruttoZak
                    BaseVAL = DokPoz.sumNettoZak
                    nr_Typu_Dok = 3
                    If DokPoz.DataOtrzym < #1/1/1910# Then DokPoz.DataOtrzym = DokPoz.DataWyst
                Case 6
                    tNettoVal = DokPoz.sumNettoTrans
                    tVatVal = DokPoz.sumVATTrans
                    tBruttoVal = DokPoz.sumBruttoTrans
                    BaseVAL = DokPoz.sumNettoZak
                    ' For these sales types the receipt date is overwritten unconditionally, so
                    ' that column always carries the same fixed value whatever the input held.
                    DokPoz.DataOtrzym = #1/1/1900#
                Case 14     'Paragon 
                    tNettoVal = DokPoz.sumNettoTrans
                    tVatVal = DokPoz.sumVATTrans
                    tBruttoVal = DokPoz.sumBruttoTrans
                    BaseVAL = DokPoz.sumNettoZak
                    nr_Typu_Dok = 74
                    komurka_PozUwagi = "Paragon"
                    DokPoz.DataOtrzym = #1/1/1900#
                    ' A document with no number gets its issue date in Polish text form as the
                    ' number. This runs before the generic "Brak Nr" fallback, which therefore
                    ' never applies to types 14, 21, 68 and 69.
                    If String.IsNullOrEmpty(DokPoz.NrDok) Then DokPoz.NrDok = Wspolne_RALSAZA.dt2str(DokPoz.DataWyst, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska)
                Case 21
                    tNettoVal = DokPoz.sumNettoTrans
                    tVatVal = DokPoz.sumVATTrans
                    tBruttoVal = DokPoz.sumBruttoTrans
                    BaseVAL = DokPoz.sumNettoZak
                    DokPoz.DataOtrzym = #1/1/1900#
                    If String.IsNullOrEmpty(DokPoz.NrDok) Then DokPoz.NrDok = Wspolne_RALSAZA.dt2str(DokPoz.DataWyst, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska)
                Case 68
                    tNettoVal = DokPoz.sumNettoTrans
                    tVatVal = DokPoz.sumVATTrans
                    tBruttoVal = DokPoz.sumBruttoTrans
                    BaseVAL = DokPoz.sumNettoZak
                    DokPoz.DataOtrzym = #1/1/1900#
                    If String.IsNullOrEmpty(DokPoz.NrDok) Then DokPoz.NrDok = Wspolne_RALSAZA.dt2str(DokPoz.DataWyst, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska)
                Case 69
                    tNettoVal = DokPoz.sumNettoTrans
                    tVatVal = DokPoz.sumVATTrans
                    tBruttoVal = DokPoz.sumBruttoTrans
                    BaseVAL = DokPoz.sumNettoZak
                    DokPoz.DataOtrzym = #1/1/1900#
                    If String.IsNullOrEmpty(DokPoz.NrDok) Then DokPoz.NrDok = Wspolne_RALSAZA.dt2str(DokPoz.DataWyst, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska)
                Case 17     'Obciążenia (wpłata)
                    tNettoVal = DokPoz.KwotaDokKas
                    tVatVal = 0
                    tBruttoVal = DokPoz.KwotaDokKas
                    BaseVAL = DokPoz.KwotaDokKas
                    ' The feature text falls back in order: CechaZaCo, then Uwagi, then the
                    ' literal "Wpłata". For example, empty CechaZaCo with Uwagi "zaliczka" gives
                    ' "zaliczka".
                    If String.IsNullOrEmpty(DokPoz.CechaZaCo) Then
                        komurka_Cechy = DokPoz.Uwagi
                    Else
                        komurka_Cechy = DokPoz.CechaZaCo
                    End If
                    If String.IsNullOrEmpty(komurka_Cechy) Then komurka_Cechy = "Wpłata"
                Case 18     'Obciążenia (wypłata)
                    tNettoVal = DokPoz.KwotaDokKas
                    tVatVal = 0
                    tBruttoVal = DokPoz.KwotaDokKas
                    BaseVAL = DokPoz.KwotaDokKas
                    If String.IsNullOrEmpty(DokPoz.CechaZaCo) Then
                        komurka_Cechy = DokPoz.Uwagi
                    Else
                        komurka_Cechy = DokPoz.CechaZaCo
                    End If
                    If String.IsNullOrEmpty(komurka_Cechy) Then komurka_Cechy = "Wypłata"
                Case 56 To 57
                    tNettoVal = DokPoz.sumNettoZak
                    tVatVal = DokPoz.sumVATZak
                    tBruttoVal = DokPoz.sumBruttoZak
                    BaseVAL = DokPoz.sumNettoZak
                    ' The symbol comes from GTTyp, not from GTSTyp. For example, type 57 gives
                    ' "FWO" and 56 gives "FWN".
                    muj_DokType = "FW" & If(DokPoz.GTTyp = 56, "N", "O")
                Case 58 To 59
                    tNettoVal = DokPoz.sumNettoZak
                    tVatVal = DokPoz.sumVATZak
                    tBruttoVal = DokPoz.sumBruttoZak
                    BaseVAL = DokPoz.sumNettoZak
                    muj_DokType = "KW" & If(DokPoz.GTTyp = 58, "N", "O")
                ' Type 9 uses sales sums like the others. Its only distinct output is "MAG" in the
                ' target-warehouse field.
                Case 9
                    tNettoVal = DokPoz.sumNettoTrans
                    tVatVal = DokPoz.sumVATTrans
                    tBruttoVal = DokPoz.sumBruttoTrans
                    BaseVAL = DokPoz.sumNettoZak
                Case Else
                    ' Returning here happens before any write and without logging, so an
                    ' unsupported type leaves no trace in the file or the log.
                    Return False
            End Select

            ' These defaults run after the Select, so they also cover the correction fields set
            ' for type 2 above, and any correction flagged on the incoming document.
            If DokPoz.CzyKorekta AndAlso String.IsNullOrEmpty(DokPoz.KorDokNr) Then DokPoz.KorDokNr = "Brak Nr"
            If DokPoz.CzyKorekta AndAlso DokPoz.KorData < #1/1/1910# Then DokPoz.KorData = DokPoz.DataWyst
            If String.IsNullOrEmpty(DokPoz.NrDok) Then DokPoz.NrDok = "Brak Nr"

            ' The document symbol column holds at most three characters, so a longer GTSTyp is
            ' cut.
            muj_DokType = Lewo(muj_DokType, 3)
            muj_StatusDok = 1
            muj_StatusFiskalny = DokPoz.StatusFiskalny
            ' The internal number is the "yyMM" digits of the issue date followed by Id padded to
            ' six digits. For example, "2112" and Id 42 give 2112000042, which fits in an Integer.
            ' From "2201" upward, or with an Id over six digits, the text exceeds 2147483647,
            ' TryParse fails, and tID is 1.
            If Not Integer.TryParse(DokPoz.DataWyst.ToString("yyMM") & DokPoz.Id.ToString("000000"), tID) Then tID = 1

            muj_Numer_wewnetrzny_k = tID
            muj_NrDokOryg = Lewo(DokPoz.NrDokOryg, 20)
            ' Lewo("", n) always yields "". These constant fields exist only to keep every later
            ' column in its fixed position.
            muj_NrSeriiDruku = Lewo("", 10)
            muj_NrFaktury = Lewo(DokPoz.NrDok, 30)
            ' When the document is not a correction, the correction number is blank and the
            ' correction date is the fixed 1900 value.
            muj_Kor_NrDok = Lewo(If(DokPoz.CzyKorekta, DokPoz.KorDokNr, ""), 30)
            muj_Kor_Data = If(DokPoz.CzyKorekta, DokPoz.KorData, #1/1/1900#)
            muj_Kor_PrzyczynaKorekty = Lewo(komurka_PozUwagi, 30)
            muj_MagazynDocelowy = Lewo(If(DokPoz.GTTyp = 9, "MAG", ""), 3)
            ' With no Kontrahent, every counterparty field becomes "". The short and full names
            ' come from the same Nazwa, cut to 40 and 255 characters.
            muj_Kh_Symbol = Lewo(If(DokPoz.Kontrahent IsNot Nothing, DokPoz.Kontrahent.Symbol, ""), 20)
            muj_Kh_NazwaSkrocona = Lewo(If(DokPoz.Kontrahent IsNot Nothing, DokPoz.Kontrahent.Nazwa, ""), 40)
            muj_Kh_NazwaPelna = Lewo(If(DokPoz.Kontrahent IsNot Nothing, DokPoz.Kontrahent.Nazwa, ""), 255)   'nazwa kontrahenta z kartoteki
            muj_Kh_Miasto = Lewo(If(DokPoz.Kontrahent IsNot Nothing, DokPoz.Kontrahent.Miasto, ""), 30)    'miasto kontrahenta z kartoteki
            muj_Kh_KodP = Lewo(If(DokPoz.Kontrahent IsNot Nothing, DokPoz.Kontrahent.KodP, ""), 6)
            muj_Kh_Adres = Lewo(If(DokPoz.Kontrahent IsNot Nothing, DokPoz.Kontrahent.Adres, ""), 50)
            muj_Kh_NIP = Lewo(If(DokPoz.Kontrahent IsNot Nothing, DokPoz.Kontrahent.NIP, ""), 20)
            muj_Kategoria = Lewo(DokPoz.Kategoria, 30)
            muj_KategoriaPodtytul = Lewo("", 50)
            muj_MiejsceWystawienia = Lewo("MIASTO", 30)
            tDataWystawienia = DokPoz.DataWyst
            tDataSprzedazy = DokPoz.DataSprzedazy
            tDataOtrzymania = DokPoz.DataOtrzym
            tPozEVatOd = 1
            tTypDok = 1
            muj_CenaOstDost = Lewo("Cena ostatniej dost.", 20)
            muj_RabatNazwa = Lewo("", 30)
            muj_RabatProcent = 0
            muj_FormaPlatnosci = Lewo(DokPoz.FormaPlatnosci, 30)
            tTerminPlatnosci = DokPoz.TerminPlatnosci
            ' The paid amount adds cash and card. The amount due is always sumBruttoTrans, even
            ' for purchase types whose header totals use Zak sums.
            muj_Zaplacono = DokPoz.ZaplaconoGotowka + DokPoz.ZaplaconoKarta
            muj_Do_zaplaty = DokPoz.sumBruttoTrans
            tPozZaplacono = 0
            tPozPobranie = 0
            tPozDoPrzeniesienia = 0
            muj_Wystawil = Lewo("Konwerter-LorvoVia", 35)
            muj_Odebral = Lewo("Konwerter-LorvoVia", 35)
            muj_PodstawaWydania = Lewo("", 35)
            muj_OpakowaniaWydane = 0
            muj_OpakowaniaZwrocone = 0
            muj_Waluta = Lewo("PLN", 3)
            muj_Kurs = 1
            muj_Uwagi = Lewo(DokPoz.Uwagi, 255)
            muj_Komentarz = Lewo("", 50)
            muj_Podtytul = Lewo("", 50)
            muj_Nieuzywane = Nothing
            muj_Import = 0
            muj_Eksport = 0
            muj_RodzajTransakcji = 0
            muj_ZaplaconoKarta_Nazwa = Lewo(DokPoz.ZaplaconoKartaNazwaKarty, 50)
            muj_ZaplaconoKartaWartosc = DokPoz.ZaplaconoKarta
            muj_Kredyt_Nazwa = Lewo("", 50)
            muj_Kredyt_Kwota = 0
            muj_Kh_Kraj = Lewo("", 50)
            muj_Kh_PrefiksUE = Lewo("", 20)
            muj_Kh_Unijny = 0

            SW.WriteLine("[NAGLOWEK]")

            ' Cash documents use a shorter layout made largely of fixed literals. They get no
            ' [ZAWARTOSC] body and fall straight to the closing blank line.
            If DokPoz.GTTyp = 17 Or DokPoz.GTTyp = 18 Then
                ' The field after the issue date is "4" when there is no counterparty and "1"
                ' otherwise.
                SW.Write(QuoteCsvValue(muj_DokType) & ",1," & muj_Numer_wewnetrzny_k.ToString & "," & QuoteCsvValue(muj_NrFaktury) & "," & DateConv(tDataWystawienia) & "," & If(DokPoz.Kontrahent Is Nothing, "4", "1") & ",")
                SW.Write(QuoteCsvValue(muj_Kh_Symbol) & "," & QuoteCsvValue(muj_Kh_NazwaSkrocona) & "," & QuoteCsvValue(muj_Kh_NazwaPelna) & "," & QuoteCsvValue(muj_Kh_Miasto) & "," & QuoteCsvValue(muj_Kh_KodP) & "," & QuoteCsvValue(muj_Kh_Adres) & ",")
                ' The run of empty fields and the fixed numeric literal are positional. Adding or
                ' removing a comma shifts every later column for the importing side.
                SW.Write(QuoteCsvValue(muj_Kh_NIP) & ",,,,,,18991230000000,,,,,,,,,,,,,,,," & QuoteCsvValue(muj_Kategoria) & "," & QuoteCsvValue(muj_KategoriaPodtytul) & "," & QuoteCsvValue(komurka_Cechy) & ",1," & DateConv(tDataWystawienia) & ",,,")
                ' The net cash amount is written twice, followed by fixed text values that are the
                ' same for every cash document.
                SW.WriteLine(NFormat(tNettoVal, "0.0000") & "," & NFormat(tNettoVal, "0.0000") & ",0,,,,""Tomasz Przykładowy"", ""Anna Testowa"",""KAS"", ""Kasa główna"",,,,,0")
            Else
                If DokPoz.GTTyp = 68 Or DokPoz.GTTyp = 69 Then
                    ' The issue date fills all three date fields of this layout. The header ends
                    ' with the fixed text "Raport z dnia" and zero defaults.
                    SW.Write(QuoteCsvValue(muj_DokType) & ",1," & QuoteCsvValue(muj_NrFaktury) & "," & QuoteCsvValue(muj_Kategoria) & "," & QuoteCsvValue(muj_KategoriaPodtytul) & "," & DateConv(tDataWystawienia) & "," & DateConv(tDataWystawienia) & "," & DateConv(tDataWystawienia) & ",")
                    SW.WriteLine(NFormat(tNettoVal, "0.0000") & "," & NFormat(tVatVal, "0.0000") & "," & NFormat(tBruttoVal, "0.0000") & "," & QuoteCsvValue(muj_Uwagi) & ",""Raport z dnia"",0,,0.0000,0,,")
                    ' Both statements sit on one line, starting the body right after the header.
                    SW.WriteLine("") : SW.WriteLine("[ZAWARTOSC]")
                    For Each kv As cKwoty In DokPoz.KwotyVAT
                        If Not String.IsNullOrEmpty(kv.StawkaVATSym) Then
                            ' Rate rows with an empty symbol are skipped, as are rows where net,
                            ' VAT and gross are all zero. Each written row has five values
                            ' followed by thirteen fixed zeros.
                            If Decimal.Compare(kv.NettoTrans, 0) <> 0 OrElse Decimal.Compare(kv.VATTrans, 0) <> 0 OrElse Decimal.Compare(kv.BruttoTrans, 0) <> 0 Then
                                SW.WriteLine(QuoteCsvValue(kv.StawkaVATSym) & "," & NFormat(kv.StawkaVAT, "0.0000") & "," & NFormat(kv.NettoTrans, "0.0000") & "," & NFormat(kv.VATTrans, "0.0000") & "," & NFormat(kv.BruttoTrans, "0.0000") & ",0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000")
                            End If
                        End If
                    Next
                    ' The jump skips the shared [ZAWARTOSC] block below, which would otherwise
                    ' open a second body for this document.
                    GoTo nast1
                Else
                    ' Each Write in this group continues one physical line, and the closing
                    ' WriteLine ends it. The statement order defines the column order.
                    SW.Write(QuoteCsvValue(muj_DokType) & "," & muj_StatusDok.ToString & "," & muj_StatusFiskalny.ToString & "," & muj_Numer_wewnetrzny_k.ToString & "," & QuoteCsvValue(muj_NrDokOryg) & "," & QuoteCsvValue(muj_NrSeriiDruku) & "," & QuoteCsvValue(muj_NrFaktury) & "," & QuoteCsvValue(muj_Kor_NrDok) & ",")
                    SW.Write(DateConv(muj_Kor_Data) & "," & QuoteCsvValue(muj_Kor_PrzyczynaKorekty) & "," & QuoteCsvValue(muj_MagazynDocelowy) & "," & QuoteCsvValue(muj_Kh_Symbol) & "," & QuoteCsvValue(muj_Kh_NazwaSkrocona) & "," & QuoteCsvValue(muj_Kh_NazwaPelna) & "," & QuoteCsvValue(muj_Kh_Miasto) & "," & QuoteCsvValue(muj_Kh_KodP) & "," & QuoteCsvValue(muj_Kh_Adres) & ",")
                    SW.Write(QuoteCsvValue(muj_Kh_NIP) & "," & QuoteCsvValue(muj_Kategoria) & "," & QuoteCsvValue(muj_KategoriaPodtytul) & "," & QuoteCsvValue(muj_MiejsceWystawienia) & "," & DateConv(tDataWystawienia) & "," & DateConv(tDataSprzedazy) & "," & DateConv(tDataOtrzymania) & "," & tPozEVatOd.ToString & "," & tTypDok.ToString & ",")
                    SW.Write(QuoteCsvValue(muj_CenaOstDost) & "," & NFormat(tNettoVal, "0.0000") & "," & NFormat(tVatVal, "0.0000") & "," & NFormat(tBruttoVal, "0.0000") & "," & NFormat(BaseVAL, "0.0000") & "," & QuoteCsvValue(muj_RabatNazwa) & "," & NFormat(muj_RabatProcent, "0.0000") & "," & QuoteCsvValue(muj_FormaPlatnosci) & "," & DateConv(tTerminPlatnosci) & ",")
                    SW.Write(NFormat(muj_Zaplacono, "0.0000") & "," & NFormat(muj_Do_zaplaty, "0.0000") & "," & tPozZaplacono.ToString & "," & tPozPobranie.ToString & "," & tPozDoPrzeniesienia.ToString & "," & nr_Typu_Dok.ToString & "," & QuoteCsvValue(muj_Wystawil) & "," & QuoteCsvValue(muj_Odebral) & "," & QuoteCsvValue(muj_PodstawaWydania) & ",")
                    SW.Write(NFormat(muj_OpakowaniaWydane, "0.0000") & "," & NFormat(muj_OpakowaniaZwrocone, "0.0000") & "," & QuoteCsvValue(muj_Waluta) & "," & NFormat(muj_Kurs, "0.0000") & "," & QuoteCsvValue(muj_Uwagi) & "," & QuoteCsvValue(muj_Komentarz) & "," & QuoteCsvValue(muj_Podtytul) & "," & QuoteCsvValue(muj_Nieuzywane) & "," & muj_Import.ToString & "," & muj_Eksport.ToString & "," & muj_RodzajTransakcji.ToString & ",")
                    SW.WriteLine(QuoteCsvValue(muj_ZaplaconoKarta_Nazwa) & "," & NFormat(muj_ZaplaconoKartaWartosc, "0.0000") & "," & QuoteCsvValue(muj_Kredyt_Nazwa) & "," & NFormat(muj_Kredyt_Kwota, "0.0000") & "," & QuoteCsvValue(muj_Kh_Kraj) & "," & QuoteCsvValue(muj_Kh_PrefiksUE) & "," & muj_Kh_Unijny.ToString)
                End If
                ' This point is reached only by the general layout and the cash layout. The cash
                ' layout skips it because it lies inside the Else branch.
                SW.WriteLine("")
                SW.WriteLine("[ZAWARTOSC]")

                For Each kv As cKwoty In DokPoz.KwotyVAT
                    ' Purchase types take the Zakup columns and every other type takes the Trans
                    ' columns. Each row writes net, VAT and gross twice, then ten zeros.
                    If DokPoz.GTTyp = 1 OrElse DokPoz.GTTyp = 5 OrElse (DokPoz.GTTyp = 55) OrElse (DokPoz.GTTyp > 55 AndAlso DokPoz.GTTyp < 60) Then
                        If Not String.IsNullOrEmpty(kv.StawkaVATSym) AndAlso (Decimal.Compare(kv.NettoZakup, 0) <> 0 OrElse Decimal.Compare(kv.VATZakup, 0) <> 0 OrElse Decimal.Compare(kv.BruttoZakup, 0) <> 0) Then
                            SW.WriteLine(QuoteCsvValue(kv.StawkaVATSym) & "," & NFormat(kv.StawkaVAT, "0.0000") & "," & NFormat(kv.NettoZakup, "0.0000") & "," & NFormat(kv.VATZakup, "0.0000") & "," & NFormat(kv.BruttoZakup, "0.0000") & "," & NFormat(kv.NettoZakup, "0.0000") & "," & NFormat(kv.VATZakup, "0.0000") & "," & NFormat(kv.BruttoZakup, "0.0000") & ",0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000")
                        End If
                    Else
                        If Not String.IsNullOrEmpty(kv.StawkaVATSym) AndAlso (Decimal.Compare(kv.NettoTrans, 0) <> 0 OrElse Decimal.Compare(kv.VATTrans, 0) <> 0 OrElse Decimal.Compare(kv.BruttoTrans, 0) <> 0) Then
                            SW.WriteLine(QuoteCsvValue(kv.StawkaVATSym) & "," & NFormat(kv.StawkaVAT, "0.0000") & "," & NFormat(kv.NettoTrans, "0.0000") & "," & NFormat(kv.VATTrans, "0.0000") & "," & NFormat(kv.BruttoTrans, "0.0000") & "," & NFormat(kv.NettoTrans, "0.0000") & "," & NFormat(kv.VATTrans, "0.0000") & "," & NFormat(kv.BruttoTrans, "0.0000") & ",0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000,0.0000")
                        End If
                    End If
                Next

            End If
' All three layouts end here, so every document block ends with exactly one blank line.
nast1:
            SW.WriteLine("")

        Catch ex As Exception
            ' str identifies the document as symbol, number and issue date, so the log shows which
            ' entry failed.
            fmLogRes.f(Wspolne_RALSAZA.NewLine(1) & " !!! Błąd zapisu dokumentu: " & str & " Opis błedu: " & ex.Message & Wspolne_RALSAZA.NewLine(1))
            OK = False
        End Try
        Return OK
    End Function

    ''' <summary>
    ''' Writes the file-level [INFO] row: format version, target, code page, producing program,
    ''' company, warehouse and date range. The preparation lines run before the Try, so a
    ''' PodmiotNazwa or MagSymbol of Nothing throws to the caller instead of returning False.
    ''' </summary>
    Private Function ZapiszNaglowekEpp(ByRef SW As System.IO.StreamWriter, ByVal PodmiotNazwa As String, ByVal Adres As String, ByVal Miasto As String, ByVal KodP As String,
                                       ByVal NIP As String, ByVal MagSymbol As String, ByVal DtOd As Date, ByVal DtDo As Date, ByVal program_tworzacy As String,
                                       Optional ByVal WersjaEPP As String = "1.05", Optional ByVal StronaKodowa As String = "1250", Optional ByVal CelEPP As Integer = 0) As Boolean
        Dim Wynik As Boolean = True
        Dim tFirmaSymbol As String, tFirmaNazwa As String, tFirmaSiedziba As String, tFirmaKodP As String, tFirmaUlica As String, tFirmaNIP As String, tMagazynSym As String, tMagazynNazwa As String, tOpis As String, tSciezka As String, tCel As String, tProgramTworzacy As String, tPodmiot As String
        Dim tJPKFaVat_NazwaSystemu As String, tJPKKodyCRS_kraj1_opis_kraju As String, tJPKArkusz_kod_systemowy As String, tJPKArkusz_wersja_schemy As String, tJPKArkusz_spod_urzedu_skarbowego As Byte
        Dim tDataRozp As Date, tDataZak As Date, tJPKFaVat_DataWytworzeniaJPK As Date

        ' CelEPP is written as a bare number.
        tCel = CelEPP.ToString
        tProgramTworzacy = Lewo(program_tworzacy, 255)
        tPodmiot = Lewo("PLIK", 20)
        ' The company symbol and the company name are both taken from the trimmed PodmiotNazwa,
        ' cut to 40 and 80 characters.
        tFirmaSymbol = Lewo(PodmiotNazwa.Trim, 40)
        tFirmaNazwa = Lewo(PodmiotNazwa.Trim, 80)
        tFirmaSiedziba = Lewo(Miasto, 30)
        tFirmaKodP = Lewo(KodP, 6)
        tFirmaUlica = Lewo(Adres, 50)
        ' The company tax number is cut to 13 characters, while counterparty tax numbers allow 20.
        tFirmaNIP = Lewo(NIP, 13)
        tMagazynSym = Lewo(MagSymbol.Trim, 20)
        tMagazynNazwa = Lewo("Magazyn", 40)
        tOpis = Lewo("", 255)
        tSciezka = Lewo("", 5)

        tDataRozp = DtOd
        tDataZak = DtDo

        ' These two fields use Strings.Left directly instead of Lewo, cutting the program name to
        ' 35 characters.
        tJPKFaVat_NazwaSystemu = Strings.Left(program_tworzacy, 35)
        ' The generation date is taken from the clock on each call, not from DtOd or DtDo.
        tJPKFaVat_DataWytworzeniaJPK = Date.Today
        tJPKKodyCRS_kraj1_opis_kraju = Strings.Left("Polska", 50)
        tJPKArkusz_kod_systemowy = Lewo("", 2)
        tJPKArkusz_wersja_schemy = Lewo("", 20)
        tJPKArkusz_spod_urzedu_skarbowego = 0

        Try
            SW.WriteLine("[INFO]")

            ' WersjaEPP is quoted, but StronaKodowa and the target are written unquoted as
            ' numbers.
            SW.Write(QuoteCsvValue(WersjaEPP) & "," & tCel & "," & StronaKodowa & "," & QuoteCsvValue(tProgramTworzacy) & "," & QuoteCsvValue(tPodmiot) & ",")
            SW.Write(QuoteCsvValue(tFirmaSymbol) & "," & QuoteCsvValue(tFirmaNazwa) & "," & QuoteCsvValue(tFirmaSiedziba) & "," & QuoteCsvValue(tFirmaKodP) & "," & QuoteCsvValue(tFirmaUlica) & "," & QuoteCsvValue(tFirmaNIP) & "," & QuoteCsvValue(tMagazynSym) & ",")
            ' The fixed ",1," sits between the path field and the period start date.
            SW.Write(QuoteCsvValue(tMagazynNazwa) & "," & QuoteCsvValue(tOpis) & "," & QuoteCsvValue(tSciezka) & ",1," & DateConv(tDataRozp) & "," & DateConv(tDataZak) & "," & QuoteCsvValue(tJPKFaVat_NazwaSystemu) & "," & DateConv(tJPKFaVat_DataWytworzeniaJPK) & "," & QuoteCsvValue(tJPKKodyCRS_kraj1_opis_kraju))
            SW.WriteLine("," & QuoteCsvValue(tJPKArkusz_kod_systemowy) & "," & QuoteCsvValue(tJPKArkusz_wersja_schemy) & "," & tJPKArkusz_spod_urzedu_skarbowego.ToString)
            SW.WriteLine("")

        Catch ex As Exception
            fmLogRes.f(Wspolne_RALSAZA.NewLine(1) & " !!! Błąd zapisu nagłówka pliku EPP. Opis błedu: " & ex.Message & Wspolne_RALSAZA.NewLine(1))
            Wynik = False
        End Try

        Return Wynik
    End Function

    ''' <summary>
    ''' Writes a KONTRAHENCI section with one row per Counterparty, then empty GRUPYKONTRAHENTOW and
    ''' CECHYKONTRAHENTOW sections. During the loop it advances pg1, a late-bound Object that needs
    ''' a settable Value, from pg_start by at most 10. It returns False on cancellation or error.
    ''' </summary>
    Private Function ZapiszKhEpp_XML(ByRef SW As System.IO.StreamWriter, ByVal LKh As List(Of Counterparty), ByVal pg_start As Byte, ByVal pg1 As Object) As Boolean
        Dim Wynik As Boolean = True

        Try
            SW.WriteLine("[NAGLOWEK]")
            SW.WriteLine(QuoteCsvValue("KONTRAHENCI"))
            SW.WriteLine("")
            SW.WriteLine("[ZAWARTOSC]")

            ' An empty list skips the loop, so the division by ss_ile is never reached with zero.
            Dim ss As Integer = 0, ss_ile As Integer = LKh.Count
            For Each PK In LKh

                ' Progress is the fraction done scaled to 0–10 and truncated. For example, row 3
                ' of 8 gives 3.75, so Int gives 3 and pg1.Value becomes pg_start + 3.
                ss += 1 : pg1.Value = pg_start + If(ss / ss_ile * 10 > 10, 10, Int(ss / ss_ile * 10))
                ' The status strip is repainted every 50 rows, and DoEvents lets the form process
                ' pending messages during the loop.
                fmLogRes.LogProcent(If(ss / ss_ile * 10 > 10, 10, Int(ss / ss_ile * 10))) : If ss Mod 50 = 0 Then StatusStrip.Refresh() : Application.DoEvents()
                ' A negative KhRodzaj counts as 0, and a person adds 7. For example, KhRodzaj 2
                ' with Osoba gives 9. A sum above 255 overflows the Byte and ends in the Catch.
                Dim tTypKontrahenta As Byte = If(PK.KhRodzaj < 0, 0, PK.KhRodzaj) + IIf(PK.Osoba, 7, 0)
                Dim tKontrahent_Symbol As String = Lewo(PK.Symbol, 40)
                ' Person names are cut to 32 characters in both name fields. Other names are cut
                ' to 40 for the short field and 80 for the full field.
                Dim tKontrahent_Nazwa As String = Lewo(PK.Nazwa.Trim, If(PK.Osoba, 32, 40))
                Dim tKontrahent_Nazwa2 As String = Lewo(PK.Nazwa.Trim, If(PK.Osoba, 32, 80))
                Dim tKontrahent_Miasto As String = Lewo(PK.Miasto, 30)
                Dim tKontrahent_KodP As String = Lewo(PK.KodP, 6)
                Dim tKontrahent_Adres As String = Lewo(PK.Adres, 50)
                Dim tKontrahent_NIP As String = Lewo(PK.NIP, 20)
                Dim tKontrahent_Regon As String = Lewo(PK.Regon, 20)
                Dim tKontrahent_Telefon As String = Lewo(PK.Tel, 50)
                Dim tKontrahent_Faks As String = Lewo(PK.Fax, 50)
                Dim tKontrahent_Kontakt As String = Lewo("", 50)
                Dim tKontrahent_Telefony As String = Lewo("", 50)
                Dim tKontrahent_Email As String = Lewo("", 50)
                Dim tKontrahent_Strona As String = Lewo("", 50)
                Dim tKontrahent_RodzajIdentyfikacji As String = Lewo("", 5)
                Dim tKontrahent_KrajNadania As String = Lewo("", 5)
                Dim tKontrahent_AdresOddzial_Nazwa As String = Lewo("", 50)
                Dim tKontrahent_AdresOddzial_Miasto As String = Lewo("", 50)
                Dim tKontrahent_AdresOddzial_Kraj As String = Lewo("", 50)
                Dim tKontrahent_AdresOddzial_KodP As String = Lewo("", 50)
                Dim tKontrahent_AdresOddzial_Ulica As String = Lewo("", 50)
                Dim tKontrahent_AdresOddzial_NrBudynku As String = Lewo("", 50)
                Dim tKontrahent_AdresOddzial_NrLokalu As String = Lewo("", 50)
                Dim tKontrahent_AdresOddzial_Skrytka As String = Lewo("", 50)
                ' These two fields carry the counterparty's Konto and Bank values. The position in
                ' the row, not the variable name, decides which import column receives them.
                Dim tKontrahent_AdresOddzial_NrTelefonu As String = Lewo(PK.Konto, 50)
                Dim tKontrahent_AdresOddzial_WWW As String = Lewo(PK.Bank, 50)
                Dim tKontrahent_AdresOddzial_NrSkrytki As String = Lewo("", 50)
                ' Every row is written with empty features and status 0.
                Dim tCechyKontrahetna As String = ""
                Dim tStatus As Byte = 0

                SW.Write(tTypKontrahenta.ToString & "," & QuoteCsvValue(tKontrahent_Symbol) & "," & QuoteCsvValue(tKontrahent_Nazwa) & "," & QuoteCsvValue(tKontrahent_Nazwa2) & "," & QuoteCsvValue(tKontrahent_Miasto) & "," & QuoteCsvValue(tKontrahent_KodP) & "," & QuoteCsvValue(tKontrahent_Adres) & "," & QuoteCsvValue(tKontrahent_NIP) & "," & QuoteCsvValue(tKontrahent_Regon) & ",")
                SW.Write(QuoteCsvValue(tKontrahent_Telefon) & "," & QuoteCsvValue(tKontrahent_Faks) & "," & QuoteCsvValue(tKontrahent_Kontakt) & "," & QuoteCsvValue(tKontrahent_Telefony) & "," & QuoteCsvValue(tKontrahent_Email) & "," & QuoteCsvValue(tKontrahent_Strona) & "," & QuoteCsvValue(tKontrahent_RodzajIdentyfikacji) & "," & QuoteCsvValue(tKontrahent_KrajNadania) & "," & QuoteCsvValue(tKontrahent_AdresOddzial_Nazwa) & ",")
                SW.Write(QuoteCsvValue(tKontrahent_AdresOddzial_Miasto) & "," & QuoteCsvValue(tKontrahent_AdresOddzial_Kraj) & "," & QuoteCsvValue(tKontrahent_AdresOddzial_KodP) & "," & QuoteCsvValue(tKontrahent_AdresOddzial_Ulica) & "," & QuoteCsvValue(tKontrahent_AdresOddzial_NrBudynku) & "," & QuoteCsvValue(tKontrahent_AdresOddzial_NrLokalu) & "," & QuoteCsvValue(tKontrahent_AdresOddzial_Skrytka) & "," & QuoteCsvValue(tKontrahent_AdresOddzial_NrTelefonu) & "," & QuoteCsvValue(tKontrahent_AdresOddzial_WWW) & ",")
                SW.WriteLine(QuoteCsvValue(tKontrahent_AdresOddzial_NrSkrytki) & "," & QuoteCsvValue(tCechyKontrahetna) & "," & tStatus.ToString)

                ' The cancel flag is checked after the row is written, so the last row is
                ' complete. The closing sections below are still written.
                If fmLogRes.Przerwij Then
                    Wynik = False
                    Exit For
                End If
            Next

            SW.WriteLine("")

            ' The group and feature sections are always written empty, whether or not the list was
            ' cancelled.
            SW.WriteLine("[NAGLOWEK]")
            SW.WriteLine(QuoteCsvValue("GRUPYKONTRAHENTOW"))

            SW.WriteLine("")
            SW.WriteLine("[ZAWARTOSC]")
            SW.WriteLine("")

            SW.WriteLine("[NAGLOWEK]")
            SW.WriteLine(QuoteCsvValue("CECHYKONTRAHENTOW"))
            SW.WriteLine("")
            SW.WriteLine("[ZAWARTOSC]")
            SW.WriteLine("")

        Catch ex As Exception
            ' The rows written before the failure remain in the stream, followed by no closing
            ' sections.
            fmLogRes.f(Wspolne_RALSAZA.NewLine(1) & " !!! Błąd zapisu kontrahentów. Opis błedu: " & ex.Message & Wspolne_RALSAZA.NewLine(1))
            Wynik = False
        End Try

        Return Wynik
    End Function

    ''' <summary>
    ''' Returns the first liczba characters of st when st is a String, or the whole string when it
    ''' is shorter. For example, Lewo("Magazyn", 3) is "Mag" and Lewo("PLN", 3) is "PLN". Any other
    ''' type, such as an Integer, yields "". A st of Nothing throws on GetType, which the callers'
    ''' Try blocks turn into a False result.
    ''' </summary>
    Public Shared Function Lewo(ByVal st As Object, ByVal liczba As Integer) As String
        Dim wynik As String = ""
        If st.GetType Is GetType(String) Then
            wynik = Strings.Left(CStr(st), liczba)
        End If
        Return wynik
    End Function
End Class
