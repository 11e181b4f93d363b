''' <summary>
''' Tests the Mitaria HURT path: the window that maps each document kind to a symbol and an FK
''' number, the configuration file it saves, and conversion of wholesale DBF files with that
''' configuration. Przygotuj gives each test a Form1 with the configuration folder present and no
''' file, so each test starts unconfigured. Tabela and Wpisz reach the window's grid, number field
''' and buttons through fm_hurt_dokum. Each test drives the program inside Uruchom, with window and
''' message handlers following the action, and checks what was saved, shown or written.
''' </summary>
Public Class HurtTests

    ''' <summary>
    ''' The ten document kinds in the grid's row order; Wpisz writes entry i into row i.
    ''' </summary>
    Private Shared ReadOnly Symbole As String() = {"FS", "KFS", "PZ", "PZK", "RT", "PT", "RW", "PW", "FZ", "KFZ"}

    ''' <summary>The program's Form1 with its configuration folder made (Mono has no folder ACLs, so the first use stops once) and no configuration file.</summary>
    Private Shared Function Przygotuj() As lorvovia.Form1
        Dim f = XmlTests.Ustaw(1, 1)
        ' CreateDirectory does nothing when the folder exists, and File.Delete does nothing when
        ' the file is missing, so Przygotuj works whether or not an earlier test left them.
        Directory.CreateDirectory(f.XML_konfig_dir)
        File.Delete(f.XML_konfig_file)
        Return f
    End Function

    Private Shared Function Tabela(w As Form) As DataTable
        ' The grid is bound to a DataTable, so cells are read and written through the table.
        Return CType(CType(w, lorvovia.fm_hurt_dokum).dg1.DataSource, DataTable)
    End Function

    Private Shared Sub Wpisz(w As Form, Nazwy As String(), Numer As String)
        Dim Okno = CType(w, lorvovia.fm_hurt_dokum)
        ' Only rows 0 to 9 are written, so Nazwy needs at least ten entries before the save is
        ' clicked.
        For i = 0 To 9 : Tabela(w).Rows(i)("KS") = Nazwy(i) : Next
        Okno.tx_numerFK.Text = Numer
        Okno.bt_zapisz.PerformClick()
    End Sub

    <Fact>
    Public Sub HurtConfiguration_SavedInTheWindow_IsReadBackAndUsedByTheConversion()
        Dim Odczytane As String() = Nothing, Numer As String = Nothing, Epp As String = Nothing
        Uruchom(Sub()
                    Dim f = Przygotuj()
                    ' The first opening, with no file yet, must end with the file saved.
                    f.menu_mitaria_hurt_konfig.PerformClick()
                    Assert.True(File.Exists(f.XML_konfig_file))
                    ' The fields are changed in memory before the second opening. The rows read
                    ' there must still match what was saved, so the window takes its values from
                    ' the file.
                    f.TypHurt_FS = "?" : f.TypHurt_NrFK = 9
                    f.menu_mitaria_hurt_konfig.PerformClick()
                    Epp = XmlTests.Konwertuj(f, Dane("hurt.dbf"))
                End Sub,
                Sub(w) Wpisz(w, Symbole, "3"),
                Sub(w)
                    Odczytane = Tabela(w).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("KS")) & "|" & CStr(r("KT"))).ToArray()
                    Numer = CType(w, lorvovia.fm_hurt_dokum).tx_numerFK.Text
                    CType(w, lorvovia.fm_hurt_dokum).bt_anuluj.PerformClick()
                End Sub, Wynik(DialogResult.OK), Wynik(DialogResult.OK))
        ' KT is built from KS and the FK number: FS with 3 gives FS3.
        Assert.Equal(Symbole.Select(Function(s) s & "|" & s & "3"), Odczytane)
        Assert.Equal("3", Numer)
        ' With these symbols, PZ and PZK come out under FZ and KFZ headers, and RT and PT under RW
        ' and PW.
        Assert.Equal({"""FS""", """KFS""", """FZ""", """KFZ""", """FZ""", """KFZ""", """RW""", """PW""", """RW""", """PW""", """KONTRAHENCI"""}, XmlTests.Naglowki(Epp))
    End Sub

    Private Shared Function HurtDoEpp(Plik As String) As String
        Dim Epp As String = Nothing
        Uruchom(Sub()
                    Dim f = Przygotuj()
                    ' Every kind is mapped to its own name with FK 3 and written straight to the
                    ' file, without the window.
                    f.TypHurt_FS = "FS" : f.TypHurt_KFS = "KFS" : f.TypHurt_PZ = "PZ" : f.TypHurt_PZK = "PZK" : f.TypHurt_RT = "RT"
                    f.TypHurt_PT = "PT" : f.TypHurt_RW = "RW" : f.TypHurt_PW = "PW" : f.TypHurt_FZ = "FZ" : f.TypHurt_KFZ = "KFZ" : f.TypHurt_NrFK = 3
                    f.Write_Config_XML()
                    Epp = XmlTests.Konwertuj(f, Dane(Plik))
                End Sub, Wynik(DialogResult.OK), Wynik(DialogResult.OK))
        Return Epp
    End Function

    <Fact>
    Public Sub Konwersja_HurtDbfToEpp()
        Dim Epp = HurtDoEpp("hurt.dbf")
        Assert.Equal("Koniec", Komunikaty.Last())
        Dim FS = XmlTests.Wiersze(Epp, """FS"",").Single()
        Assert.Contains(",""SPRZEDAŻ"",""SPRZEDAŻ"",,", FS)
        ' 100 net and 23 VAT make the 123 gross, paid by przelew on the given date.
        Assert.Contains(",100.0000,23.0000,123.0000,60.0000,,0.0000,""przelew"",20211224000000,0.0000,123.0000,", FS)
        Assert.Contains(",""gotówka"",20211224000000,-12.3000,0.0000,", XmlTests.Wiersze(Epp, """KFS"",").Single())
        ' PZ and FZ documents both take FZ headers but keep their own numbers and category texts,
        ' Magazyn and Zakup.
        Assert.Contains(",""Magazyn"",""Magazyn"",,", XmlTests.Wiersze(Epp, """FZ"",1,0,1,""PZ/1/H""").Single())
        Assert.Contains(",""Zakup"",""Zakup"",,", XmlTests.Wiersze(Epp, """FZ"",1,0,1,""FZ/1/H""").Single())
        ' RT documents come out under the RW header with RT as their category text.
        Assert.Contains(",""RT"",""RT"",,", XmlTests.Wiersze(Epp, """RW"",1,0,1,,,""RT/1/H""").Single())
        Assert.Contains(",""RW"",""RW"",,", XmlTests.Wiersze(Epp, """PW"",1,0,1,,,""PW/1/H""").Single())
        Assert.Single(XmlTests.Wiersze(Epp, """23"",23.0000,100.0000,23.0000,123.0000"))
        ' 200 net at 8 % gives 16 VAT and 216 gross.
        Assert.Single(XmlTests.Wiersze(Epp, """8"",8.0000,200.0000,16.0000,216.0000"))
    End Sub

    ''' <summary>In each file: a document with only 0 % and zw, and one whose zero-VAT rate comes before them.</summary>
    <Fact>
    Public Sub ZeroAndExemptRates_WriteTheirLines_AfterAnyRate()
        ' A pharmacy file and a wholesale file must each give the same four lines.
        For Each Epp In {DbfTests.DbfDoEpp("apteka23.dbf"), HurtDoEpp("hurt0zw.dbf")}
            ' 0 % lines carry rate 0 and zw lines -1, both with no VAT: 70 and 20 net at 0 %, 30
            ' and 10 exempt.
            For Each Linia In {"""0"",0.0000,70.0000,0.0000,70.0000", """zw"",-1.0000,30.0000,0.0000,30.0000", """0"",0.0000,20.0000,0.0000,20.0000", """zw"",-1.0000,10.0000,0.0000,10.0000"}
                Assert.Single(XmlTests.Wiersze(Epp, Linia))
            Next
            ' Every npo line keeps -4 and 80 net, so neighbouring 0 and zw rates don't disturb it.
            Assert.All(XmlTests.Wiersze(Epp, """npo"""), Sub(w) Assert.StartsWith("""npo"",-4.0000,80.0000,", w))
        Next
    End Sub

    <Fact>
    Public Sub HurtWindow_ChecksItsInput_AndRestoresTheDefaults()
        Dim Dymki As New List(Of String), Domyslne As String() = Nothing, PoPustym As Integer
        Uruchom(Sub()
                    Dim f = Przygotuj()
                    f.TypHurt_FS = "FS" : f.TypHurt_NrFK = 3
                    f.menu_mitaria_hurt_konfig.PerformClick()
                    ' The window is left with Anuluj after three refused saves, so FK 3 and FS
                    ' stay as set.
                    Assert.Equal(3, f.TypHurt_NrFK)
                    Assert.Equal("FS", f.TypHurt_FS)
                End Sub,
                Sub(w)
                    Dim Okno = CType(w, lorvovia.fm_hurt_dokum)
                    ' The first symbol is emptied in the editor and the current cell is moved
                    ' away. PoPustym must read 0, so the grid won't leave an empty symbol.
                    Okno.dg1.CurrentCell = Okno.dg1.Rows(0).Cells("KS") : Okno.dg1.BeginEdit(True) : Okno.dg1.EditingControl.Text = ""
                    Okno.dg1.CurrentCell = Okno.dg1.Rows(3).Cells("KS") : Application.DoEvents()
                    PoPustym = Okno.dg1.CurrentCell.RowIndex
                    ' Row 4 gets a single space and the others X; the tip still calls the symbol
                    ' empty, so blank text counts as empty.
                    Wpisz(w, Symbole.Select(Function(s, i) If(i = 4, " ", "X")).ToArray(), "3")
                    Dymki.Add(Dymek(Okno.ToolTip1))
                    ' abc isn't a number and 0 isn't positive; each refused save leaves its own
                    ' tip.
                    Wpisz(w, Symbole, "abc")
                    Dymki.Add(Dymek(Okno.ToolTip1))
                    Wpisz(w, Symbole, "0")
                    Dymki.Add(Dymek(Okno.ToolTip1))
                    Okno.tx_numerFK.Text = "3"
                    Okno.bt_domyslne.PerformClick()
                    Domyslne = Tabela(w).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("KS"))).ToArray()
                    Okno.bt_anuluj.PerformClick()
                End Sub, Wynik(DialogResult.Yes))
        Assert.Equal({"Symbol" & vbNewLine & "Mitaria" & vbNewLine & "nie może" & vbNewLine & "być pusty", "Musi być numerem", "Musi wartością dodatnią"}, Dymki)
        Assert.Equal(0, PoPustym)
        ' The default symbols in the grid's row order, restored by bt_domyslne.
        Assert.Equal({"HSFV", "HSFVK", "HZPZ", "HZPZK", "HSRT", "HZPT", "HSRW", "HZPW", "HZFV", "HZFVK"}, Domyslne)
    End Sub

    <Fact>
    Public Sub HurtConfiguration_MissingOrBad_StopsOrAsks()
        Uruchom(Sub()
                    Dim f = Przygotuj()
                    ' With no configuration file the conversion stops with no output and reports
                    ' the missing configuration.
                    Assert.Null(XmlTests.Konwertuj(f, Dane("hurt.dbf")))
                    Assert.StartsWith("Brak konfiguracji dokumentów Mitaria HURT", Komunikaty.Last())
                    ' Two bad files: one with only FK and FS, and one with every symbol but FK -1.
                    For Each Zly In {"<NRFK>3</NRFK><FS>FS</FS>", "<NRFK>-1</NRFK><FS>FS</FS><KFS>K</KFS><PZ>P</PZ><PZK>P</PZK><RW>R</RW><PW>P</PW><RT>R</RT><PT>P</PT><FZ>F</FZ><KFZ>K</KFZ>"}
                        File.WriteAllText(f.XML_konfig_file, "<LorvoVia><Konfiguracja>" & Zly & "</Konfiguracja></LorvoVia>")
                        Komunikaty.Clear()
                        ' Komunikaty is cleared first, so Single shows that the conversion reports
                        ' the bad file with exactly one message. Opening the window afterwards
                        ' must call the file invalid.
                        Assert.Null(XmlTests.Konwertuj(f, Dane("hurt.dbf")))
                        Assert.Single(Komunikaty)
                        f.menu_mitaria_hurt_konfig.PerformClick()
                        Assert.StartsWith("Plik konfiguracyjny jest niepoprawny", Komunikaty.Last())
                    Next
                End Sub, Wynik(DialogResult.OK), Wynik(DialogResult.No),
                Wynik(DialogResult.OK), Wynik(DialogResult.OK), Wynik(DialogResult.Cancel),
                Wynik(DialogResult.OK), Wynik(DialogResult.OK), Wynik(DialogResult.Cancel))
    End Sub

End Class
