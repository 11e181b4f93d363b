Public Class WindowsTests

    <Fact>
    Public Sub Kategorie_FollowTheOptions()
        Dim Tabele As New List(Of DataTable)
        Dim Czytaj As Action(Of Form) = Sub(w)
                                            Tabele.Add(CType(CType(w, lorvovia.Kategorie).CategoryGrid.DataSource, DataTable))
                                            w.Close()
                                        End Sub
        Uruchom(Sub()
                    XmlTests.Ustaw(0, 0, KategoriaMag:=True).bt_kategorie.PerformClick()
                    XmlTests.Ustaw(1, 1).bt_kategorie.PerformClick()
                End Sub, Czytaj, Czytaj)
        Dim Wiersz = Function(t As DataTable, Dokument As String) t.Rows.Cast(Of DataRow).Where(Function(r) CStr(r("RD")).StartsWith(Dokument)).Select(Function(r) r("GT") & "|" & r("KT")).ToArray()
        Assert.Equal({"FS - Faktura Sprzedaży|SPRZEDAŻ_AP1"}, Wiersz(Tabele(0), "Faktura Sprzedaży"))
        Assert.Equal({"FZ - Faktura Zakupu|WEWNĘTRZNA_AP1"}, Wiersz(Tabele(0), "Faktura Wewnętrzna"))
        Assert.Equal({"FZV|FZ i FZZ"}, Tabele(0).Rows.Cast(Of DataRow).Where(Function(r) CStr(r("RD")) = "Faktura Zakupu - Towary Handlowe").Select(Function(r) r("KS") & "|" & r("XML")))
        Assert.Equal({"RF - raport fiskalny|DETAL_AP1"}, Wiersz(Tabele(0), "Cała sprzedaż dobowa"))
        Assert.Equal({"FWN - Faktura Wewnętrzna Podatku Należnego|WEWNĘTRZNA", "FWO - Faktura Wewnętrzna Podatku Naliczonego|WEWNĘTRZNA"}, Wiersz(Tabele(1), "Faktura Wewnętrzna"))
        Assert.Equal({"PA - Paragon Fiskalny|DETAL"}, Wiersz(Tabele(1), "Cała sprzedaż dobowa"))
    End Sub

    ''' <summary>Answers a file dialog with the name, or cancels it noting the folder it opened in.</summary>
    Private Shared Function Wybierz(Nazwa As String, Foldery As List(Of String)) As Action(Of Form)
        Return Sub(w)
                   Dim Dialog = CType(Pole(w, "owner"), FileDialog)
                   If Nazwa Is Nothing Then
                       Foldery.Add(Dialog.InitialDirectory)
                       w.DialogResult = DialogResult.Cancel
                   Else
                       CType(Pole(Dialog, "fileNameComboBox"), ComboBox).Text = Nazwa
                       CType(Pole(Dialog, "openSaveButton"), Button).PerformClick()
                   End If
               End Sub
    End Function

    <Fact>
    Public Sub Przegladaj_PutsTheFileInItsBox_AndRemembersTheFolder()
        Dim Foldery As New List(Of String), Mitaria As String = Nothing, Insert As String = Nothing
        Dim Epp = Path.Combine(Path.GetTempPath(), "wynik.epp")
        Uruchom(Sub()
                    Dim f = Okno()
                    f.bt_przegl_mitaria.PerformClick()
                    f.bt_przegl_mitaria.PerformClick()
                    f.bt_przegl_insert.PerformClick()
                    f.bt_przegl_insert.PerformClick()
                    Mitaria = f.tx_file_mitaria.Text : Insert = f.tx_file_insert.Text
                End Sub, Wybierz(Dane("hurt.dbf"), Foldery), Wybierz(Nothing, Foldery), Wybierz(Epp, Foldery), Wybierz(Nothing, Foldery))
        Assert.Equal(Dane("hurt.dbf"), Mitaria)
        Assert.Equal(Epp, Insert)
        Assert.Equal({Path.GetDirectoryName(Dane("hurt.dbf")), Path.GetDirectoryName(Epp)}, Foldery)
    End Sub

    <Fact>
    Public Sub OpisProgramu_OpensTheDescriptionBesideTheProgram()
        ' The program hands the file to the desktop (xdg-open, here a script that notes it); Mono 6.8 may refuse to
        ' open a document and the program then reports its own error. Either shows the file was found and opened.
        Dim Folder = Path.Combine(Path.GetTempPath(), "przegladarka")
        Dim Otwarte = Path.Combine(Folder, "otwarte.txt")
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > '" & Otwarte & "'" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(Folder, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", Folder & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim Opis = Path.Combine(Path.GetDirectoryName(Environment.GetCommandLineArgs(0)), "Opis Programu MITARIA GT.pdf")
        Dim Otwarto = Function() File.Exists(Otwarte) OrElse Komunikaty.Any(Function(k) k.StartsWith("Błąd uruchomienia opisu"))
        File.Delete(Otwarte)
        File.Delete(Opis)
        Uruchom(Sub() Okno().OpisToolStripMenuItem.PerformClick())
        Threading.Thread.Sleep(500)
        Assert.False(Otwarto())
        File.WriteAllText(Opis, "%PDF-1.4")
        Uruchom(Sub()
                    Okno().OpisToolStripMenuItem.PerformClick()
                    For i = 1 To 30
                        If Otwarto() Then Exit For
                        Threading.Thread.Sleep(100)
                    Next
                End Sub, Wynik(DialogResult.OK))
        File.Delete(Opis)
        Assert.True(Otwarto())
    End Sub

    <Fact>
    Public Sub OProgramie_ShowsVersionAndLicence()
        Dim Teksty As String() = Nothing
        Uruchom(Sub() Okno().OprogramieToolStripMenuItem1.PerformClick(),
                Sub(w)
                    Dim o = CType(w, lorvovia.fm_about)
                    Teksty = {o.lb_tytul.Text, o.lb_wersja.Text, o.lb_licencja.Text}
                    o.bt_ok.PerformClick()
                End Sub)
        Assert.Equal({"Program do konwersji MITARIA do INSERT GT/NEXO", "Wersja: 2.02 05.02.2021", "Licencja dla: Wersja Demonstracyjna"}, Teksty)
    End Sub

End Class
