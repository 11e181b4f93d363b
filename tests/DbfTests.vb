Imports System.Text

Public Class DbfTests

    ''' <summary>
    ''' Converts one test file with a Form1 prepared by XmlTests.Ustaw, the first setting fixed at 1
    ''' and RaportFisk and Kh passed on. Epp stays Nothing when Konwertuj gives no output, which the
    ''' fiscal-report test relies on.
    ''' </summary>
    Friend Shared Function DbfDoEpp(Plik As String, Optional RaportFisk As Integer = 1, Optional Kh As Integer = 0) As String
        Dim Epp As String = Nothing
        Uruchom(Sub() Epp = XmlTests.Konwertuj(XmlTests.Ustaw(1, RaportFisk, Kh), Dane(Plik)), Wynik(DialogResult.OK), Wynik(DialogResult.OK), Wynik(DialogResult.OK))
        Return Epp
    End Function

    <Fact>
    Public Sub Konwersja_Apteka22DbfToEpp()
        Dim Epp = DbfDoEpp("apteka22.dbf")
        ' Koniec must be the last message, so nothing was reported after it.
        Assert.Equal("Koniec", Komunikaty.Last())
        ' The output's headers in order, one per document type, with the KONTRAHENCI section last.
        Assert.Equal({"""FZ""", """KFZ""", """FWO""", """FWN""", """FS""", """PA""", """ZW""", """MMW""", """KP""", """KW""", """KONTRAHENCI"""},
                     XmlTests.Naglowki(Epp))
        ' Replace drops every pair of quote marks, so an empty quoted field compares as an empty
        ' field. The supplier's name and address must keep their Polish letters.
        Assert.StartsWith("""FZ"",1,0,1,""FV/100/2021"",,""FV/100/2021"",,,,,""HURT01"",""Hurtownia Żółć"",""Hurtownia Żółć"",,,""ul. Łąkowa 5, 90-001 Łódź"",""7770001111"",""ZAKUP"",", XmlTests.Wiersze(Epp, """FZ"",").Single().Replace("""""", ""))
        ' 150.0000 net plus 25.5000 VAT gives the 175.5000 gross, and every amount is written with
        ' four decimals.
        Assert.Contains(",150.0000,25.5000,175.5000,150.0000,", XmlTests.Wiersze(Epp, """FZ"",").Single())
        ' A rate line holds the rate text, the rate, net, VAT and gross: 100 at 22 % gives 22 VAT
        ' and 122 gross.
        Assert.Single(XmlTests.Wiersze(Epp, """22"",22.0000,100.0000,22.0000,122.0000"))
        Assert.Single(XmlTests.Wiersze(Epp, """7"",7.0000,50.0000,3.5000,53.5000"))
        Assert.Single(XmlTests.Wiersze(Epp, """KW"",1,0,""KW 2/2021"",20211210000000,4,"))
        Assert.Single(XmlTests.Wiersze(Epp, "0,""Józef Nowak"",""Józef Nowak"""))
        ' The file's FS/9/2022 record and the record marked USUNIETY must leave no trace in the
        ' output.
        Assert.DoesNotContain("FS/9/2022", Epp)
        Assert.DoesNotContain("USUNIETY", Epp)
    End Sub

    <Fact>
    Public Sub Konwersja_Apteka23DbfToEpp()
        Dim Epp = DbfDoEpp("apteka23.dbf")
        Assert.Single(XmlTests.Wiersze(Epp, """23"",23.0000,100.0000,23.0000,123.0000"))
        Assert.Single(XmlTests.Wiersze(Epp, """8"",8.0000,50.0000,4.0000,54.0000"))
        ' npo lines carry -4 as their rate and no VAT, so 80 net stays 80 gross.
        Assert.Single(XmlTests.Wiersze(Epp, """npo"",-4.0000,80.0000,0.0000,80.0000"))
        Assert.Single(XmlTests.Wiersze(Epp, """5"",5.0000,100.0000,5.0000,105.0000"))
    End Sub

    <Fact>
    Public Sub Layout_IsFoundOrTheFileRefused()
        Dim Uklad = Function(Plik As String) As String
                        Dim Tekst As String = Nothing
                        Uruchom(Sub()
                                    Dim f = XmlTests.Ustaw(1, 1)
                                    f.lb_status.Text = "" : f.ToolTip1.Hide(f)
                                    Dim Epp = XmlTests.Konwertuj(f, Dane(Plik))
                                    Tekst = If(Epp Is Nothing, Dymek(f.ToolTip1), f.lb_status.Text.Trim)
                                End Sub, Wynik(DialogResult.OK), Wynik(DialogResult.OK))
                        Return Tekst
                    End Function
        ' Each file yields either a status line naming its VAT layout or, when Konwertuj returns
        ' Nothing, the refusing tip. Status and tip are cleared first, so text already there can't
        ' pass for the result.
        Assert.Equal("Plik Apteki w wersji VAT 22%", Uklad("apteka22.dbf"))
        Assert.Equal("Plik Apteki w wersji VAT 23%", Uklad("apteka23.dbf"))
        Assert.EndsWith("ma nieprawidłowy format. Brak pola KTFK", Uklad("obcy.dbf"))
        Assert.EndsWith("jest pusty", Uklad("pusty.dbf"))
        Assert.EndsWith("ma nieprawidłowy format", Uklad("waski.dbf"))
    End Sub

    <Fact>
    Public Sub DbfConversion_RefusedForFiscalReports()
        ' RaportFisk 0 makes the DBF conversion stop with no output, and its refusal becomes the
        ' last message.
        Assert.Null(DbfDoEpp("apteka22.dbf", RaportFisk:=0))
        Assert.StartsWith("Konwersja z pliku DBF nie obsługuje", Komunikaty.Last())
    End Sub

    ''' <summary>
    ''' Builds a lone row in a table with columns P01 to P09 and NDOK. Only P01 (net) and P06 (VAT)
    ''' get values; the rest stay DBNull.
    ''' </summary>
    Private Shared Function Wiersz(Netto As Decimal, Vat As Decimal) As DataRow
        Dim t As New DataTable
        For i = 1 To 9 : t.Columns.Add("P0" & i, GetType(Double)) : Next
        t.Columns.Add("NDOK")
        Dim r = t.NewRow()
        r("P01") = Netto : r("P06") = Vat
        Return r
    End Function

    <Fact>
    Public Sub VatRate_IsDetectedFromNetAndVat()
        Uruchom(Sub()
            Using f As New lorvovia.Form1()
                ' 100 net with 23 VAT gives 23 %, and pvat(1) then holds 23 for the later calls.
                Assert.Equal(23, f.podajvat(Wiersz(100, 23), 1))
                Assert.Equal(23D, f.pvat(1))
                ' 0.44 on 2 is exactly 22 %, yet pvat(1) keeps 23, so a 22 % match doesn't replace
                ' the stored rate.
                Assert.Equal(22, f.podajvat(Wiersz(2, 0.44D), 1))
                Assert.Equal(23D, f.pvat(1))
                ' Negative amounts behave like positive ones: -0.8 on -10 is 8 %, which now
                ' replaces pvat(1).
                Assert.Equal(8, f.podajvat(Wiersz(-10, -0.8D), 1))
                Assert.Equal(8D, f.pvat(1))
                ' 0.02 on 0.1 is 20 %, which matches no rate. With 8 stored the answer is 8; after
                ' pvat(1) is set to -1 it is 22, so the stored rate decides such amounts.
                Assert.Equal(8, f.podajvat(Wiersz(0.1D, 0.02D), 1))
                f.pvat(1) = -1
                Assert.Equal(22, f.podajvat(Wiersz(0.1D, 0.02D), 1))
                ' Zero net and zero VAT give rate 0.
                Assert.Equal(0, f.podajvat(Wiersz(0, 0), 1))
            End Using
                End Sub)
    End Sub

    ''' <summary>
    ''' The contractor table with the text columns ustal_kh reads and a numeric P01. Known
    ''' contractors are expected to land in t itself.
    ''' </summary>
    Private Shared Function Kontrahenci() As DataTable
        Dim t As New DataTable
        For Each k In {"TYPD", "NKNT", "NZWK", "NIPK", "FPLT", "FISO"} : t.Columns.Add(k) : Next
        t.Columns.Add("P01", GetType(Double))
        Return t
    End Function

    Private Shared Function Dok(t As DataTable, Typ As String, Symbol As String, Nazwa As String, Nip As String, Optional Platnosc As String = "") As DataRow
        Dim Dokumenty = t.Clone()
        ' The row is added to a clone, so t holds only what ustal_kh adds. FISO is empty and P01
        ' is 100.
        Return Dokumenty.Rows.Add(Typ, Symbol, Nazwa, Nip, Platnosc, "", 100)
    End Function

    <Fact>
    Public Sub PolishLetters_FollowTheChosenStandard()
        Uruchom(Sub()
            Dim Oem = Encoding.GetEncoding(852)
            Dim Maz = New Byte() {90, 97, 167, 162, 146, 141, 32, 103, 145, 158, 108, 134, 32, 106, 97, 166, 164}
            Using f As New lorvovia.Form1()
                ' Each profile is paired with the name's bytes, and all of them are turned into a
                ' string through code page 852 before ustal_kh. ustal_kh must return the same name
                ' for every profile.
                For Each p In {("MAZ", Maz), ("LAT", Oem.GetBytes("Zażółć gęślą jaźń")), ("WIN", Encoding.GetEncoding(1250).GetBytes("Zażółć gęślą jaźń"))}
                    f.ConversionProfile = p.Item1
                    Dim t = Kontrahenci()
                    Assert.Equal("Zażółć gęślą jaźń", f.ustal_kh(Dok(t, "FZV", "", Oem.GetString(p.Item2), ""), t, False, 1))
                Next
            End Using
                End Sub)
    End Sub

    <Fact>
    Public Sub ContractorSymbol_FollowsKhComboAndKnownContractors()
        Uruchom(Sub()
            Using f As New lorvovia.Form1()
                f.ConversionProfile = "WIN"
                Dim t = Kontrahenci()
                ' Index 0 takes the document's symbol when there is one, else the NIP: 111 with no
                ' symbol, S1 over NIP 222.
                f.KhCombo.SelectedIndex = 0
                Assert.Equal("111", f.ustal_kh(Dok(t, "FZV", "", "Firma A", "111"), t, False, 1))
                Assert.Equal("S1", f.ustal_kh(Dok(t, "FZV", "S1", "Firma B", "222"), t, False, 1))
                ' Index 1 takes the NIP first, else the name. A G-paid sale to a client with no
                ' NIP gets twenty asterisks.
                f.KhCombo.SelectedIndex = 1
                Assert.Equal("333", f.ustal_kh(Dok(t, "FZV", "S3", "Firma C", "333"), t, False, 1))
                Assert.Equal("Firma D", f.ustal_kh(Dok(t, "FZV", "S4", "Firma D", ""), t, False, 1))
                Assert.Equal("********************", f.ustal_kh(Dok(t, "FSV", "", "Klient", "", "G"), t, False, 2))
                ' Index 2 keeps S1 for the known Firma B, but the same symbol with another name
                ' gives that name.
                f.KhCombo.SelectedIndex = 2
                Assert.Equal("S1", f.ustal_kh(Dok(t, "FSV", "S1", "Firma B", "222"), t, False, 2))
                Assert.Equal("Inna firma", f.ustal_kh(Dok(t, "FZV", "S1", "Inna firma", "999"), t, False, 1))
                ' Single shows that the two calls for S1 and Firma B left one row between them,
                ' with P01 at 0 rather than the document's 100. The seven calls leave six rows.
                Dim B = t.Select("NKNT = 'S1' AND NZWK = 'Firma B'").Single()
                Assert.Equal(0.0, B("P01"))
                Assert.Equal(6, t.Rows.Count)
            End Using
                End Sub)
    End Sub

End Class
