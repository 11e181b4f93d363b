Imports Microsoft.Win32

Public Class StartTests

    Private Const Klucz As String = "SOFTWARE\RALSAZA\Mitaria GT NEXO"

    <Fact>
    Public Sub Start_InDemoModeWithTheSavedOptions()
        Uruchom(Sub()
                    Using k = Registry.CurrentUser.CreateSubKey(Klucz)
                        k.SetValue("mag_symbol", "AP1") : k.SetValue("km_pl_letter", "1") : k.SetValue("kh_uzgadnianie", "1")
                        k.SetValue("fw_rodzaj", "0") : k.SetValue("kt_kategoriemag", "1") : k.SetValue("RapDobRodzaj", "1")
                    End Using
                    Dim f As New lorvovia.Form1()
                    f.Show() : Application.DoEvents()
                    Assert.True(f.lb_demo.Visible)
                    Assert.Equal("Licencja dla: Wersja Demonstracyjna", f.lb_licencja.Text)
                    Assert.StartsWith("Wersja DEMO !", Komunikaty.Single())
                    Assert.Equal("AP1", f.MagTextBox.Text)
                    Assert.Equal({1, 1, 0, 1}, {f.LanguageComboBox.SelectedIndex, f.KhCombo.SelectedIndex, f.cmb_FaktWewn.SelectedIndex, f.cmb_RaportFisk.SelectedIndex})
                    Assert.True(f.ch_kategoriaMag.Checked)
                    f.Dispose()
                End Sub, Wynik(DialogResult.OK))
    End Sub

    <Fact>
    Public Sub Options_ChosenOnTheWindow_ComeBackAtTheNextStart()
        Uruchom(Sub()
                    Dim f As New lorvovia.Form1()
                    f.Show() : Application.DoEvents()
                    f.MagTextBox.Text = "XY" : f.LanguageComboBox.SelectedIndex = 2 : f.KhCombo.SelectedIndex = 0
                    f.cmb_FaktWewn.SelectedIndex = 1 : f.cmb_RaportFisk.SelectedIndex = 0 : f.ch_kategoriaMag.Checked = False
                    f.Close()
                    Dim g As New lorvovia.Form1()
                    g.Show() : Application.DoEvents()
                    Assert.Equal("XY", g.MagTextBox.Text)
                    Assert.Equal({2, 0, 1, 0}, {g.LanguageComboBox.SelectedIndex, g.KhCombo.SelectedIndex, g.cmb_FaktWewn.SelectedIndex, g.cmb_RaportFisk.SelectedIndex})
                    Assert.False(g.ch_kategoriaMag.Checked)
                    g.Dispose()
                End Sub, Wynik(DialogResult.OK), Wynik(DialogResult.OK))
    End Sub

End Class
