' Turns a list of XML document nodes into Document objects for export, reading header dates,
' parties, payment, traits and VAT amounts from each node and mapping its type to GTTyp, Kategoria
' and GTSTyp using the form's combo boxes. Every receipt of one group (SBKF with KBKF, SBKN with
' KBKN) is folded into a single shared Document with Id 0, so later receipts add their amounts to
' an object already in the result list. Each document runs inside its own Try, so a failure is
' logged and the loop moves on. Progress and log output go to fmLogRes and ProgressBar, and
' fmLogRes.Przerwij stops the loop early.
Option Compare Binary
Option Explicit On
Imports Wspolne_GETIT

Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the documents built so far; WynikPrzetwarzania is set True on entry and turns False
    ''' only when the user aborts, so per-document errors leave it True. Contractor and recipient
    ''' ids are resolved against LFirm by Id.
    ''' </summary>
    Private Function WczytajDokumenty(ByVal XLDokumenty As XmlNodeList,
                                      ByVal LFirm As List(Of Counterparty),
                                      ByRef WynikPrzetwarzania As Boolean) As List(Of Document)

        Dim LDokumenty As New List(Of Document)

        WynikPrzetwarzania = True

        Dim DocGT As Document
        Dim CzyKorektaStr, DocIdStr, KhIdStr, DocTyp, SprzedawcaIdStr, NabywcaIdStr,
            DocTypOryg, CechaName, CechaValue, VatRateSymbol, DocOpis,
            StawkaVat, StatusFiskalny As String

        ' Suffix added to every Kategoria below, e.g. a checked box with MagTextBox " mag1 " gives
        ' "_MAG1", so an FZ becomes "ZAKUP_MAG1"; unchecked gives no suffix.
        Dim doKategorii As String = If(ch_kategoriaMag.Checked, "_" & MagTextBox.Text.Trim.ToUpper, "")

        Dim DocumentDate As Date
        Dim DocKwota, DokStawkaVat As Decimal
        Dim ContractorId, RecipientId As Integer
        Dim oblDok As Boolean
        Dim tmpKwoty As cKwoty
        Dim OznaczeniaKolumnVATJPK As String

        Dim numer_dok As Integer = 1
        ' Used as the divisor for progress; with one document it is 0, and the Double division
        ' below then gives Infinity rather than an exception.
        Dim licznik As Integer = XLDokumenty.Count - 1

        For Each Dokument As XmlNode In XLDokumenty
            DocGT = New Document

            Try
                DocIdStr = FindDataXmlAttribute(Dokument, "lp")          ' nr Lp dokumentu
                Dim naglowek = FindDataSubXml(Dokument, "naglowek")     ' nagłówek
                Dim podsumow = FindDataSubXml(Dokument, "podsumowanie-fk")   ' podsumowanie
                Dim kwotyVAT = FindDataSubXml(podsumow, "kwoty")  ' kwoty vat
                Dim cechy = FindDataSubXml(podsumow, "cechy")  ' Cechy
                Dim Korekta = FindDataSubXml(Dokument, "naglowek-kor")  ' naglowek korekty
                DocTyp = ""
                ' Reset per document so each one starts from a fixed date instead of the previous
                ' document's values.
                DocumentDate = #1/1/1900#
                oblDok = False

                ' A node is converted only when naglowek, podsumowanie-fk and kwoty all exist with
                ' children; otherwise nothing is logged or added, but progress still advances.
                If (Not naglowek Is Nothing AndAlso naglowek.ChildNodes.Count > 0) AndAlso
                    (Not podsumow Is Nothing AndAlso podsumow.ChildNodes.Count > 0) AndAlso
                    (Not kwotyVAT Is Nothing AndAlso kwotyVAT.ChildNodes.Count > 0) Then

                    ' DocTypOryg keeps the type as read; DocTyp may be relabelled below.
                    DocTypOryg = FindDataXml(naglowek, "typ-dokumentu")
                    ' ******************************   ustalenie typu dokumentu fiskalne lub nie
                    DocTyp = DocTypOryg
                    Dim nrDok = FindDataXml(naglowek, "nr-dokumentu")
                    FindDataXmlType(naglowek, "data-wystawienia", DocumentDate, Str2DateEnum.yyyymmdd)

                    ' Opens the log line that the "OK" or "Pominięty" write near the end
                    ' completes.
                    fmLogRes.f(DocTypOryg & " Nr: " & nrDok & " " & dt2str(DocumentDate, Daty2StrEnum.Dt2StrPolska) & "....")

                    ' Both fiscal receipt types share one Document: the first one found creates it
                    ' (oblDok True, added later), and every later one reuses it from LDokumenty
                    ' (oblDok False), so its amounts accumulate through the += lines below.
                    If DocTyp.ToUpper = "SBKF" Or DocTyp.ToUpper = "KBKF" Then
                        DocGT = LDokumenty.Find(Function(x) (x.Id = 0 And (x.TypDok.ToUpper = "SBKF" Or x.TypDok.ToUpper = "KBKF")))
                        If Not DocGT Is Nothing Then
                            oblDok = False
                        Else
                            DocGT = New Document
                            oblDok = True
                        End If
                        ' KBKF is relabelled so the merged document always carries SBKF and takes
                        ' the SBKF branch of the type mapping.
                        DocTyp = "SBKF"
                    ElseIf DocTyp.ToUpper = "SBKN" Or DocTyp.ToUpper = "KBKN" Then
                        DocGT = LDokumenty.Find(Function(x) (x.Id = 0 And (x.TypDok.ToUpper = "SBKN" Or x.TypDok.ToUpper = "KBKN")))
                        If Not DocGT Is Nothing Then
                            oblDok = False
                        Else
                            DocGT = New Document
                            oblDok = True
                        End If
                        DocTyp = "SBKN"
                    Else
                        DocGT = New Document
                        oblDok = True
                    End If
                    ' ustalenie id dokumentu
                    If DocTypOryg <> "KBKN" AndAlso DocTypOryg <> "KBKF" Then
                        DocGT.WewnId = FindDataXml(naglowek, "wewn-ident")
                        DocGT.RodzajDok = FindDataXml(naglowek, "rodzaj-dokumentu")
                        DocGT.NrDok = nrDok
                        DocGT.PelnaNazwa = FindDataXml(naglowek, "pelna-nazwa")
                    End If
                    DocGT.TypDok = DocTyp

                    ' Read as text and compared upper-cased below, so "true", "TRUE", "t" and "T"
                    ' all mark a correction.
                    CzyKorektaStr = FindDataXml(naglowek, "czy-korekta")

                    DocGT.DataWyst = DocumentDate

                    ' data wpływu
                    FindDataXmlType(naglowek, "data-otrzymania", DocGT.DataOtrzym, Str2DateEnum.yyyymmdd)
                    ' pobranie daty sprzedaży, jezeli jest to data wystawienia nie ma potrzeby go wypełniać
                    FindDataXmlType(naglowek, "data-sprzedazy", DocGT.DataSprzedazy, Str2DateEnum.yyyymmdd)

                    KhIdStr = FindDataXml(naglowek, "kontrahent")
                    SprzedawcaIdStr = FindDataXml(naglowek, "sprzedawca")
                    NabywcaIdStr = FindDataXml(naglowek, "nabywca")
                    DocGT.Uwagi = FindDataXml(naglowek, "uwagi")
                    StatusFiskalny = FindDataXml(naglowek, "status-fiskalny")
                    Dim FormaPlatnosci = FindDataSubXml(naglowek, "forma-platnosci")

                    Dim TerminPlatnosci = FindDataSubXml(naglowek, "termin-platnosci")

                    OznaczeniaKolumnVATJPK = FindDataXml(naglowek, "oznaczenia-jpk")

                    If Not String.IsNullOrEmpty(OznaczeniaKolumnVATJPK) Then
                        DocGT.JPK_VAT = OznaczeniaKolumnVATJPK.Split(","c)
                    End If

                    If String.Compare(CzyKorektaStr.ToUpper, "TRUE") = 0 OrElse
                    String.Compare(CzyKorektaStr.ToUpper, "T") = 0 Then
                        ' The correction flag needs both the czy-korekta value and a non-empty
                        ' naglowek-kor node; the corrected number and date are read from naglowek
                        ' itself.
                        If Not Korekta Is Nothing AndAlso Korekta.ChildNodes.Count > 0 Then
                            'dekretacja korekcji
                            DocGT.CzyKorekta = True
                            DocGT.KorDokNr = FindDataXml(naglowek, "nr-dokumentu-kor")
                            FindDataXmlType(naglowek, "data-wystawienia-kor", DocGT.KorData, Str2DateEnum.yyyymmdd)
                        End If
                    End If

                    ContractorId = -1
                    RecipientId = -1
                    Dim DocId As Integer = -1

                    ' Any missing or non-integer kontrahent yields -1, which normally matches no
                    ' firm.
                    If String.IsNullOrEmpty(KhIdStr) OrElse Not IsNumeric(KhIdStr) OrElse Not Integer.TryParse(KhIdStr, ContractorId) Then ContractorId = -1

                    If Not String.IsNullOrEmpty(SprzedawcaIdStr) AndAlso IsNumeric(SprzedawcaIdStr) Then Integer.TryParse(SprzedawcaIdStr, RecipientId)
                    ' Read after sprzedawca, so when both are present the nabywca id wins; a
                    ' numeric value that TryParse rejects, such as one too large for Integer,
                    ' leaves RecipientId at 0.
                    If Not String.IsNullOrEmpty(NabywcaIdStr) AndAlso IsNumeric(NabywcaIdStr) Then Integer.TryParse(NabywcaIdStr, RecipientId)

                    If String.IsNullOrEmpty(DocIdStr) OrElse Not IsNumeric(DocIdStr) OrElse Not Integer.TryParse(DocIdStr, DocId) Then DocId = -1

                    ' ********** pobranie status fiskalny
                    If StatusFiskalny.ToUpper = "P" Then
                        ' Only "P" (any case) gives 1; "N", empty or any other value gives 0.
                        ' SBKF, SBKN and KRFF overwrite this in the type mapping.
                        DocGT.StatusFiskalny = 1
                    ElseIf StatusFiskalny.ToUpper = "N" Then
                        DocGT.StatusFiskalny = 0
                    Else
                        DocGT.StatusFiskalny = 0
                    End If

                    ' This is the lp attribute or -1; a receipt keeps 0, the mark of the one
                    ' document the receipts are folded into.
                    DocGT.Id = If(DocTyp = "SBKF" OrElse DocTyp = "SBKN", 0, DocId)

                    ' Recipient falls back to the contractor only when no recipient id was read,
                    ' e.g. kontrahent "12" with no sprzedawca or nabywca gives RecipientId 12.
                    If RecipientId < 0 AndAlso ContractorId > 0 Then RecipientId = ContractorId

                    ' List.Find gives Nothing when no Id matches, which is the case for -1
                    ' unless a firm carries that id.
                    DocGT.Kontrahent = LFirm.Find(Function(x) x.Id = ContractorId)

                    ' Kontrahent and Odbiorca refer to the same objects held in LFirm, so changes
                    ' made to them further down are seen through LFirm too.
                    DocGT.Odbiorca = LFirm.Find(Function(x) x.Id = RecipientId)

                    If Not TerminPlatnosci Is Nothing AndAlso TerminPlatnosci.ChildNodes.Count > 0 Then
                        ' Only kind "D" supplies an explicit due date; other kinds leave
                        ' TerminPlatnosci as it was.
                        If FindDataXml(TerminPlatnosci, "rodzaj").ToUpper = "D" Then
                            FindDataXmlType(TerminPlatnosci, "data", DocGT.TerminPlatnosci, Str2DateEnum.yyyymmdd)
                        End If
                    End If
                    ' A due date earlier than the issue date is replaced by the issue date.
                    If DocGT.TerminPlatnosci < DocGT.DataWyst Then DocGT.TerminPlatnosci = DocGT.DataWyst

                    If Not FormaPlatnosci Is Nothing AndAlso FormaPlatnosci.ChildNodes.Count > 0 Then
                        DocGT.FormaPlatnosci = FindDataXml(FormaPlatnosci, "symbol")
                        DocGT.FormaPlatnosciOpis = FindDataXml(FormaPlatnosci, "opis")
                    End If

                    If Not cechy Is Nothing AndAlso cechy.ChildNodes.Count > 0 Then
                        For Each Cecha As XmlNode In cechy.ChildNodes
                            If Cecha.Name = "cecha" Then

                                CechaName = FindDataXml(Cecha, "symbol")
                                CechaValue = FindDataXml(Cecha, "wartosc")
                                ' Option Compare Binary makes StrComp and = case-sensitive, so
                                ' symbols must match exactly; only these two trait symbols are
                                ' kept.
                                If StrComp(CechaName, "fk-knt-nwbr") = 0 Then
                                    DocGT.Cechaknt_nwbr = CechaValue
                                ElseIf StrComp(CechaName, "fk-za-co") = 0 Then
                                    DocGT.CechaZaCo = CechaValue
                                End If

                            End If
                        Next
                    End If

                    If Not kwotyVAT Is Nothing AndAlso kwotyVAT.ChildNodes.Count > 0 Then
                        For Each kwota As XmlNode In kwotyVAT.ChildNodes
                            If kwota.Name = "kwota" Then
                                CechaName = FindDataXml(kwota, "symbol")
                                ' Spaces are removed and dots become commas, e.g. "1 234.50"
                                ' becomes "1234,50"; Decimal.TryParse then reads it with the
                                ' current culture, and a failed parse leaves DocKwota at 0.
                                CechaValue = FindDataXml(kwota, "wartosc").Replace(" ", "").Replace(".", ",")
                                StawkaVat = FindDataXml(kwota, "stawka-vat")
                                VatRateSymbol = StawkaVat
                                DocOpis = FindDataXml(kwota, "opis")
                                DocKwota = 0
                                DokStawkaVat = 0

                                If Not String.IsNullOrEmpty(CechaValue) Then
                                    Decimal.TryParse(CechaValue, DocKwota)
                                End If

                                ' Only entries carrying stawka-vat go into per-rate buckets;
                                ' entries without it reach only the document totals and payment
                                ' fields below.
                                If Not String.IsNullOrEmpty(StawkaVat) Then
                                    If IsNumeric(StawkaVat) Then
                                        ' A numeric rate such as "23" is stored as 23; "zw" and
                                        ' "np" get the codes -1 and -4, and "np" is bucketed under
                                        ' "npo" while the amount names still use "np".
                                        Decimal.TryParse(StawkaVat.Replace(" ", "").Replace(".", ","), DokStawkaVat)
                                    Else
                                        If StawkaVat.ToUpper = "ZW" Then
                                            DokStawkaVat = -1
                                            StawkaVat = "zw"
                                            VatRateSymbol = "zw"
                                        ElseIf StawkaVat.ToUpper = "NP" Then
                                            DokStawkaVat = -4
                                            StawkaVat = "np"
                                            VatRateSymbol = "npo"
                                        Else
                                            ' An unknown rate is reported but not rejected: its
                                            ' amounts are still bucketed under the raw symbol with
                                            ' rate 0.
                                            blad("Dla dokumentu " & DocGT.NrDok & " z dnia: " & CStr(DocGT.DataWyst) & " TypDok: " & DocGT.TypDok & NewLine(1) &
                                            "Pojawiła się nieznana stawka VAT: " & StawkaVat & NewLine(1) & "Powiadom autora o tej stawce VAT", Nothing, Nothing, Nothing)
                                            DokStawkaVat = 0
                                        End If
                                    End If

                                    Dim nowaStawka As Boolean = False
                                    ' One cKwoty per rate symbol; an existing bucket is updated in
                                    ' place and nowaStawka makes sure a new one is added only
                                    ' once, after its amounts are set.
                                    tmpKwoty = DocGT.KwotyVAT.Find(Function(x) x.StawkaVATSym = VatRateSymbol)
                                    If tmpKwoty Is Nothing Then tmpKwoty = New cKwoty : nowaStawka = True
                                    tmpKwoty.StawkaVATSym = VatRateSymbol
                                    tmpKwoty.StawkaVAT = DokStawkaVat
                                    ' pobranie wartości

                                    If StrComp(CechaName, "kwd-netto-zakupu-" & StawkaVat) = 0 Then tmpKwoty.NettoZakup += DocKwota
                                    ' Amount names carry the rate suffix, e.g. rate "23" matches
                                    ' "kwd-vat-zakupu-23" and rate "zw" matches
                                    ' "kwd-vat-zakupu-zw"; a name for another rate adds nothing.
                                    If StrComp(CechaName, "kwd-vat-zakupu-" & StawkaVat) = 0 Then tmpKwoty.VATZakup += DocKwota
                                    If StrComp(CechaName, "kwd-brutto-zakupu-" & StawkaVat) = 0 Then tmpKwoty.BruttoZakup += DocKwota
                                    If StrComp(CechaName, "kwd-netto-transakcji-" & StawkaVat) = 0 Then tmpKwoty.NettoTrans += DocKwota
                                    If StrComp(CechaName, "kwd-vat-transakcji-" & StawkaVat) = 0 Then tmpKwoty.VATTrans += DocKwota
                                    If StrComp(CechaName, "kwd-brutto-transakcji-" & StawkaVat) = 0 Then tmpKwoty.BruttoTrans += DocKwota

                                    If nowaStawka Then DocGT.KwotyVAT.Add(tmpKwoty)
                                End If

                                ' Names without a rate suffix feed the document totals, which add
                                ' up across entries and across merged receipts.
                                If StrComp(CechaName, "kwd-netto-zakupu") = 0 Then DocGT.sumNettoZak += DocKwota
                                If StrComp(CechaName, "kwd-vat-zakupu") = 0 Then DocGT.sumVATZak += DocKwota
                                If StrComp(CechaName, "kwd-brutto-zakupu") = 0 Then DocGT.sumBruttoZak += DocKwota

                                If StrComp(CechaName, "kwd-netto-transakcji") = 0 Then DocGT.sumNettoTrans += DocKwota
                                If StrComp(CechaName, "kwd-vat-transakcji") = 0 Then DocGT.sumVATTrans += DocKwota
                                If StrComp(CechaName, "kwd-brutto-transakcji") = 0 Then DocGT.sumBruttoTrans += DocKwota

                                If StrComp(CechaName, "kwd-zaplata") = 0 Then DocGT.Zaplacono += DocKwota  ' zapłata dla KB


                                If StrComp(CechaName, "kwd-karta") = 0 Then
                                    ' Assigned rather than added, so the last kwd-karta entry
                                    ' wins; the payment block below overwrites this amount anyway
                                    ' and keeps only the card name taken from opis.
                                    DocGT.ZaplaconoKarta = DocKwota   ' zapłata karta
                                    If DocKwota <> 0 AndAlso Not String.IsNullOrEmpty(DocOpis) Then DocGT.ZaplaconoKartaNazwaKarty = DocOpis  ' nazwa karty z opisu
                                End If

                                If StrComp(CechaName, "kwd-gotowka") = 0 Then DocGT.ZaplaconoGotowka += DocKwota   ' Zapłata gotówka
                                ' Cash outflow is stored as a positive amount, e.g. -100 gives
                                ' +100, while kw-przychod is added with its sign as read.
                                If StrComp(CechaName, "kw-rozchod") = 0 Then DocGT.KwotaDokKas += Math.Abs(DocKwota)  ' pobranie tej kwoty gotówki dla VAT a drukowanie KW,
                                ' jeżeli jest to KP to kwota ma dodatnia
                                If StrComp(CechaName, "kw-przychod") = 0 Then DocGT.KwotaDokKas += DocKwota   ' pobranie tej kwoty gotówki dla VAT a drukowanie KW
                            End If
                        Next
                    End If

                    Dim czySprzedaz As Boolean = False

                    ' Amounts read from kwd-zaplata, kwd-karta and kwd-gotowka are replaced here
                    ' by values derived from sumBruttoTrans. Card moves the whole gross into
                    ' ZaplaconoKarta, other non-transfer forms into ZaplaconoGotowka, and both
                    ' clear the payment form; a transfer keeps its form and puts the gross into
                    ' DoZaplatyPrzelew.
                    If String.Compare(DocGT.FormaPlatnosci.ToUpper, "PRZELEW") <> 0 Then
                        ' przelew nie jest pobierany, gdyż dla przelewu ma być generowany file KB

                        DocGT.Zaplacono = DocGT.sumBruttoTrans                                  ' przypisanie kwoty brutto
                        If String.Compare(DocGT.FormaPlatnosci.ToUpper, "KARTA") = 0 Then ' kwota płatności dla KARTY komputerowo wyliczona
                            DocGT.ZaplaconoKarta = DocGT.sumBruttoTrans
                            DocGT.ZaplaconoGotowka = 0
                            DocGT.DoZaplatyPrzelew = 0

                            If String.IsNullOrEmpty(DocGT.ZaplaconoKartaNazwaKarty) Then DocGT.ZaplaconoKartaNazwaKarty = "Karta kredytowa"
                            DocGT.FormaPlatnosci = ""
                            DocGT.FormaPlatnosciOpis = ""
                        Else
                            DocGT.ZaplaconoKarta = 0
                            DocGT.DoZaplatyPrzelew = 0
                            DocGT.ZaplaconoGotowka = DocGT.sumBruttoTrans
                            DocGT.FormaPlatnosci = ""
                            DocGT.FormaPlatnosciOpis = ""
                        End If
                    Else
                        DocGT.Zaplacono = 0
                        DocGT.ZaplaconoGotowka = 0
                        DocGT.ZaplaconoKarta = 0
                        DocGT.DoZaplatyPrzelew = DocGT.sumBruttoTrans
                    End If

                    ' Type codes are compared upper-cased; a type not listed here leaves GTTyp,
                    ' Kategoria and GTSTyp as they were, and such a document is added only if
                    ' GTTyp is already positive. czySprzedaz marks the types treated as sales when
                    ' the counterparty kind is set.
                    Select Case DocGT.TypDok.ToUpper

                        Case "FZ"
                            DocGT.GTTyp = 1 ' przejście do 1.Zakup krajowy 
                            DocGT.Kategoria = "ZAKUP" & doKategorii
                            DocGT.NrDokOryg = DocGT.NrDok
                            DocGT.GTSTyp = "FZ"

                        Case "FZZ"      ' Nie został opracowany oddzielny transport więc idzie transport zwykły 
                            DocGT.GTTyp = 1 ' przejście do 1.Zakup krajowy 
                            DocGT.Kategoria = "ZAKUP" & doKategorii
                            DocGT.NrDokOryg = DocGT.NrDok
                            DocGT.GTSTyp = "FZ"

                        Case "FZS"
                            DocGT.GTTyp = 1 ' przejście do 1.Zakup krajowy 
                            DocGT.Kategoria = "ZAKUPNP" & doKategorii
                            DocGT.NrDokOryg = DocGT.NrDok
                            DocGT.GTSTyp = "FZ"

                        Case "KFZ"
                            DocGT.GTTyp = 5
                            DocGT.Kategoria = "ZAKUP" & doKategorii
                            DocGT.NrDokOryg = DocGT.NrDok
                            DocGT.GTSTyp = "KFZ"

                        Case "FS"
                            DocGT.GTTyp = 2
                            DocGT.Kategoria = "SPRZEDAŻ" & doKategorii
                            czySprzedaz = True
                            DocGT.GTSTyp = "FS"

                        Case "FW", "FWV" ' wew
                            ' Index 0 sends internal invoices as domestic purchases and aligns the
                            ' receipt and sale dates with the issue date; any other index uses the
                            ' FWO route.
                            If cmb_FaktWewn.SelectedIndex = 0 Then
                                ' wyasliaj jako fz
                                DocGT.GTTyp = 1
                                DocGT.Kategoria = "WEWNĘTRZNA" & doKategorii
                                DocGT.GTSTyp = "FZ"
                                DocGT.DataOtrzym = DocGT.DataWyst
                                DocGT.DataSprzedazy = DocGT.DataWyst ' oraz data sprzedaży
                            Else
                                ' wysylany jako fwo
                                DocGT.GTTyp = 57
                                DocGT.Kategoria = "WEWNĘTRZNA" & doKategorii
                                DocGT.GTSTyp = "FWO"

                            End If
                            DocGT.NrDokOryg = DocGT.NrDok

                        Case "KFW"
                            ' Same choice as for FW, for the corrective internal invoice.
                            If cmb_FaktWewn.SelectedIndex = 0 Then
                                ' wyasliaj jako fz
                                DocGT.GTTyp = 5
                                DocGT.Kategoria = "WEWNĘTRZNA" & doKategorii
                                DocGT.GTSTyp = "KFZ"
                                DocGT.DataOtrzym = DocGT.DataWyst
                                DocGT.DataSprzedazy = DocGT.DataWyst ' oraz data sprzedaży
                            Else
                                ' wysylany jako fwo
                                DocGT.GTTyp = 59
                                DocGT.Kategoria = "WEWNĘTRZNA" & doKategorii
                                DocGT.GTSTyp = "KWO"

                            End If
                            DocGT.NrDokOryg = DocGT.NrDok

                        Case "KFS"
                            DocGT.GTTyp = 6
                            DocGT.Kategoria = "SPRZEDAŻ" & doKategorii
                            czySprzedaz = True
                            DocGT.GTSTyp = "KFS"

                        Case "KRFF"
                            ' Index 0 sends the fiscal report as an invoice-style document (68,
                            ' PRF); any other index sends it as receipts (14). Its fiscal status
                            ' is always forced to 0.
                            If cmb_RaportFisk.SelectedIndex = 0 Then
                                ' KR wysyłany jako faktura
                                DocGT.GTTyp = 68
                                DocGT.Kategoria = "DETAL" & doKategorii
                                czySprzedaz = True
                                DocGT.GTSTyp = "PRF"
                            Else
                                ' KR wysyłany jako paragony
                                DocGT.GTTyp = 14 ' wysyłane jako paragony
                                DocGT.Kategoria = "DETAL" & doKategorii
                                czySprzedaz = True
                                DocGT.GTSTyp = "ZW"

                            End If
                            DocGT.StatusFiskalny = 0

                        Case "SBKF"
                            ' Merged fiscal receipts follow the same combo as KRFF and always get
                            ' fiscal status 1, whatever status-fiskalny said.
                            If cmb_RaportFisk.SelectedIndex = 0 Then
                                ' SB wysyłany jako faktura
                                DocGT.GTTyp = 69 ' wysylane jako faktura
                                DocGT.Kategoria = "DETAL" & doKategorii
                                czySprzedaz = True
                                DocGT.GTSTyp = "RF"
                            Else
                                ' SB wysyłany jako paragony
                                DocGT.GTTyp = 21 ' wysyłane jako paragony
                                DocGT.Kategoria = "DETAL" & doKategorii
                                czySprzedaz = True
                                DocGT.GTSTyp = "PA"

                            End If
                            DocGT.StatusFiskalny = 1

                        Case "SBKN"
                            DocGT.GTTyp = 21 ' wysyłane jako paragony
                            DocGT.Kategoria = "DETAL_NIEFISK" & doKategorii
                            DocGT.StatusFiskalny = 0
                            czySprzedaz = True
                            DocGT.GTSTyp = "PA"

                        Case "KP"
                            DocGT.GTTyp = 17
                            DocGT.Kategoria = "KASA" & doKategorii
                            ' Cash documents get a prefixed number, e.g. "123" becomes "KP 123",
                            ' and an empty number becomes "KP Brak nr".
                            DocGT.NrDok = "KP " & If(String.IsNullOrEmpty(DocGT.NrDok), "Brak nr", DocGT.NrDok)
                            czySprzedaz = True
                            DocGT.GTSTyp = "KP"


                        Case "KW"
                            DocGT.GTTyp = 18
                            DocGT.Kategoria = "KASA" & doKategorii
                            DocGT.NrDok = "KW " & If(String.IsNullOrEmpty(DocGT.NrDok), "Brak nr", DocGT.NrDok)
                            DocGT.GTSTyp = "KW"


                        ' Matched after ToUpper, so the type text must upper-case to exactly this
                        ' string.
                        Case "WYPŁATA Z KASY-UTARG"
                            DocGT.GTTyp = 18
                            DocGT.Kategoria = "KASA" & doKategorii
                            DocGT.NrDok = "KWUTARG " & If(String.IsNullOrEmpty(DocGT.NrDok), "Brak nr", DocGT.NrDok)
                            DocGT.GTSTyp = "KW"

                        Case "MMP"
                            DocGT.GTTyp = 9
                            DocGT.Kategoria = "MAGAZYN_PRZYJ" & doKategorii
                            DocGT.GTSTyp = "MMW"

                        Case "MMR"      ' Nie został opracowany oddzielny transport więc idzie transport zwykły 
                            DocGT.GTTyp = 9
                            DocGT.Kategoria = "MAGAZYN" & doKategorii
                            czySprzedaz = True
                            DocGT.GTSTyp = "MMW"

                    End Select

                    ' The updated kind is written into the shared firm object, so later documents
                    ' that find the same firm start from the kind set here.
                    If Not DocGT.Kontrahent Is Nothing Then DocGT.Kontrahent.KhRodzaj = DetermineCounterpartyKind(DocGT.Kontrahent.KhRodzaj, czySprzedaz)
                    If Not DocGT.Odbiorca Is Nothing Then DocGT.Odbiorca.KhRodzaj = DetermineCounterpartyKind(DocGT.Odbiorca.KhRodzaj, czySprzedaz)

                    If DocGT.GTTyp > 0 Then
                        ' dodanie tylko nowych dokumentów, istniejące tego typu dokumenty nie są jeszcze rejestrowane w GT
                        If oblDok Then
                            ' With Demo on, only documents issued on or before DemoDT are added;
                            ' others get GTTyp -1 so the log reports them as skipped.
                            If (DocGT.DataWyst <= DemoDT And Demo) Or Not Demo Then
                                LDokumenty.Add(DocGT)
                            Else
                                DocGT.GTTyp = -1 ' dla cechy Komunikat w logach
                            End If
                        End If
                    End If

                    fmLogRes.f(IIf(DocGT.GTTyp > 0, "OK", "Pominięty") & NewLine(1))

                End If

                ' Maps progress into 10..50, e.g. licznik 100 and numer_dok 50 gives 10 + 20 = 30;
                ' a ratio above 1, which the last document reaches, gives 50. A document that
                ' throws skips this, so numer_dok does not count it.
                ProgressBar.Value = If((numer_dok / licznik) * 40 > 40, 50, 10 + Int((numer_dok / licznik) * 40))
                fmLogRes.LogProcent(If((numer_dok / licznik) * 40 > 40, 50, 10 + Int((numer_dok / licznik) * 40)))

                ' Every 50 documents the status strip is repainted and pending window messages are
                ' processed, which keeps the form responsive during a long run.
                If numer_dok Mod 50 = 0 Then
                    StatusStrip.Refresh()
                    Application.DoEvents()
                End If

                numer_dok += 1

            Catch wyj As Exception

                fmLogRes.f(" !!!! Bład: " & wyj.Message & NewLine(1))

                ' DocGT is never Nothing here, but may be partly filled; for a reused receipt
                ' document the amounts already added before the exception stay in the list.
                blad("Błąd przetwarzania dokumentu: " & DocGT.NrDok & " z dnia: " & CStr(DocGT.DataWyst) & " TypDok: " & DocGT.TypDok & NewLine(1), wyj, Nothing, Nothing)

            End Try

            ' Checked after every document, whether or not it failed; the documents gathered so
            ' far are still returned.
            If fmLogRes.Przerwij Then
                WynikPrzetwarzania = False
                Exit For
            End If
        Next

        Return LDokumenty
    End Function

End Class
