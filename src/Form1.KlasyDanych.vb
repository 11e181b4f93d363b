' Nested data classes hold a counterparty, one VAT rate's amounts, and a document with its
' parties, dates, totals, payment split and notes. They have only public fields with defaults: -1
' for ids and kinds, empty strings, zero amounts and 1/1/1900 for most dates. A Document reaches
' Counterparty through Kontrahent and Odbiorca and reaches cKwoty through its KwotyVAT list.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Class Counterparty
        Public Id As Integer = -1
        Public Osoba As Boolean = False
        Public Symbol As String = ""
        Public Nazwa As String = ""
        Public Imie As String = ""
        Public Nazwisko As String = ""
        Public NIP As String = ""
        Public Regon As String = ""
        Public Adres As String = ""
        Public KodP As String = ""
        Public Miasto As String = ""
        Public Tel As String = ""
        Public Fax As String = ""
        Public Konto As String = ""
        Public Bank As String = ""
        Public KhRodzaj As Integer = -1 '7 - pracownik

    End Class

    ''' <summary>
    ''' Each instance keeps net, VAT and gross twice, as Trans and Zakup. The class never derives
    ''' gross from net plus VAT, so all three are set independently.
    ''' </summary>
    Public Class cKwoty
        Public NettoTrans As Decimal = 0
        Public NettoZakup As Decimal = 0
        Public VATTrans As Decimal = 0
        Public VATZakup As Decimal = 0
        Public BruttoTrans As Decimal = 0
        Public BruttoZakup As Decimal = 0
        Public StawkaVAT As Decimal = 0
        Public StawkaVATSym As String = ""
    End Class

    Public Class Document
        Public Id As Integer = -1
        Public GTTyp As Integer = -1
        Public GTSTyp As String = ""
        Public WewnId As String = ""
        Public RodzajDok As String = ""   ' kod FK
        Public TypDok As String = ""   ' kod FK dla wydruku
        Public NrDok As String = ""
        Public NrDokOryg As String = ""
        Public PelnaNazwa As String = ""
        ''' <summary>
        ''' Both parties start as Nothing, so code reading their fields must check for Nothing
        ''' first.
        ''' </summary>
        Public Kontrahent As Counterparty = Nothing
        Public Odbiorca As Counterparty = Nothing
        Public DataWyst As Date = #1/1/1900#
        Public DataOtrzym As Date = #1/1/1900#
        Public DataSprzedazy As Date = #1/1/1900#
        Public FormaPlatnosci As String = "" 'ID symbol 
        Public FormaPlatnosciOpis As String = "" 'ID nazwa
        ''' <summary>
        ''' With no initializer this starts at the Date default 1/1/0001, not the 1/1/1900 used by
        ''' the other dates.
        ''' </summary>
        Public TerminPlatnosci As Date
        Public StatusFiskalny As Byte = 0
        Public Uwagi As String = ""
        Public CzyKorekta As Boolean = False
        Public KorDokNr As String = ""
        Public KorData As Date = #1/1/1900#
        Public Koszt As Decimal = 0
        ''' <summary>
        ''' These totals are plain fields and are never summed from KwotyVAT here.
        ''' </summary>
        Public sumNettoZak As Decimal = 0
        Public sumBruttoZak As Decimal = 0
        Public sumVATZak As Decimal = 0
        Public sumNettoTrans As Decimal = 0
        Public sumBruttoTrans As Decimal = 0
        Public sumVATTrans As Decimal = 0

        Public KwotaDokKas As Decimal = 0
        Public ZaplaconoGotowka As Decimal = 0
        Public ZaplaconoKarta As Decimal = 0
        Public ZaplaconoKartaNazwaKarty As String = ""
        Public Zaplacono As Decimal = 0
        Public DoZaplatyPrzelew As Decimal = 0
        Public Cechaknt_nwbr As String = ""
        Public CechaZaCo As String = ""

        ''' <summary>
        ''' Each Document gets its own new list, so instances never share it.
        ''' </summary>
        Public KwotyVAT As New List(Of cKwoty)

        Public Kategoria As String = ""
        ''' <summary>
        ''' Starts as a zero-length array rather than Nothing.
        ''' </summary>
        Public JPK_VAT() As String = {}

    End Class

End Class
