Partial Class Form1
    Inherits System.Windows.Forms.Form

    'UWAGA: następująca procedura jest wymagana przez Projektanta formularzy systemu Windows
    'Możesz to modyfikować, używając Projektanta formularzy systemu Windows.  
    'Nie należy modyfikować za pomocą edytora kodu.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip2 = New System.Windows.Forms.MenuStrip()
        Me.DaneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_mitaria_hurt_konfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.KonwersjaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.WyjscieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PomocToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.OprogramieToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.lb_info = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.bt_przegl_insert = New System.Windows.Forms.Button()
        Me.tx_file_insert = New System.Windows.Forms.TextBox()
        Me.tx_file_mitaria = New System.Windows.Forms.TextBox()
        Me.lb_file_insert = New System.Windows.Forms.Label()
        Me.lb_file_mitaria = New System.Windows.Forms.Label()
        Me.LanguageComboBox = New System.Windows.Forms.ComboBox()
        Me.KhCombo = New System.Windows.Forms.ComboBox()
        Me.PlLabel = New System.Windows.Forms.Label()
        Me.KhLabel = New System.Windows.Forms.Label()
        Me.lb_demo = New System.Windows.Forms.Label()
        Me.MagLabel = New System.Windows.Forms.Label()
        Me.MagTextBox = New System.Windows.Forms.TextBox()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.lb_status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.lb_licencja = New System.Windows.Forms.Label()
        Me.ch_kategoriaMag = New System.Windows.Forms.CheckBox()
        Me.lb_FaktWewn = New System.Windows.Forms.Label()
        Me.cmb_FaktWewn = New System.Windows.Forms.ComboBox()
        Me.bt_kategorie = New System.Windows.Forms.Button()
        Me.cmb_RaportFisk = New System.Windows.Forms.ComboBox()
        Me.lb_RaportFisk = New System.Windows.Forms.Label()
        Me.bt_konwersja = New System.Windows.Forms.Button()
        Me.bt_exit = New System.Windows.Forms.Button()
        Me.bt_przegl_mitaria = New System.Windows.Forms.Button()
        Me.MenuStrip2.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'MenuStrip2
        '
        Me.MenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DaneToolStripMenuItem, Me.PomocToolStripMenuItem})
        Me.MenuStrip2.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip2.Name = "MenuStrip2"
        Me.MenuStrip2.Size = New System.Drawing.Size(790, 24)
        Me.MenuStrip2.TabIndex = 1
        Me.MenuStrip2.Text = "MenuStrip2"
        '
        'DaneToolStripMenuItem
        '
        Me.DaneToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_mitaria_hurt_konfig, Me.ToolStripSeparator3, Me.KonwersjaToolStripMenuItem, Me.ToolStripSeparator1, Me.WyjscieToolStripMenuItem})
        Me.DaneToolStripMenuItem.Name = "DaneToolStripMenuItem"
        Me.DaneToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.DaneToolStripMenuItem.Text = "&Dane"
        '
        'menu_mitaria_hurt_konfig
        '
        Me.menu_mitaria_hurt_konfig.Name = "menu_mitaria_hurt_konfig"
        Me.menu_mitaria_hurt_konfig.Size = New System.Drawing.Size(234, 22)
        Me.menu_mitaria_hurt_konfig.Text = "Konfiguracja dla Mitaria Hurt"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(231, 6)
        '
        'KonwersjaToolStripMenuItem
        '
        Me.KonwersjaToolStripMenuItem.Name = "KonwersjaToolStripMenuItem"
        Me.KonwersjaToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.KonwersjaToolStripMenuItem.Text = "&Konwersja"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(231, 6)
        '
        'WyjscieToolStripMenuItem
        '
        Me.WyjscieToolStripMenuItem.Name = "WyjscieToolStripMenuItem"
        Me.WyjscieToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.WyjscieToolStripMenuItem.Text = "&Wyjście"
        '
        'PomocToolStripMenuItem
        '
        Me.PomocToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpisToolStripMenuItem, Me.ToolStripSeparator2, Me.OprogramieToolStripMenuItem1})
        Me.PomocToolStripMenuItem.Name = "PomocToolStripMenuItem"
        Me.PomocToolStripMenuItem.Size = New System.Drawing.Size(57, 20)
        Me.PomocToolStripMenuItem.Text = "P&omoc"
        '
        'OpisToolStripMenuItem
        '
        Me.OpisToolStripMenuItem.Name = "OpisToolStripMenuItem"
        Me.OpisToolStripMenuItem.Size = New System.Drawing.Size(154, 22)
        Me.OpisToolStripMenuItem.Text = "&Opis programu"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(151, 6)
        '
        'OprogramieToolStripMenuItem1
        '
        Me.OprogramieToolStripMenuItem1.Name = "OprogramieToolStripMenuItem1"
        Me.OprogramieToolStripMenuItem1.Size = New System.Drawing.Size(154, 22)
        Me.OprogramieToolStripMenuItem1.Text = "O &programie...."
        '
        'lb_info
        '
        Me.lb_info.Font = New System.Drawing.Font("Arial", 11.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_info.Location = New System.Drawing.Point(4, 386)
        Me.lb_info.Name = "lb_info"
        Me.lb_info.Size = New System.Drawing.Size(786, 23)
        Me.lb_info.TabIndex = 0
        Me.lb_info.Text = "Caldelin Pelrazo, Example Soft, 2020"
        Me.lb_info.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label3.Location = New System.Drawing.Point(135, 36)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(454, 23)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Program do konwersji MITARIA do INSERT GT/NEXO"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'bt_przegl_insert
        '
        Me.bt_przegl_insert.Image = My.Resources.Resources.Files_icon_12x12
        Me.bt_przegl_insert.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_przegl_insert.Location = New System.Drawing.Point(645, 115)
        Me.bt_przegl_insert.Name = "bt_przegl_insert"
        Me.bt_przegl_insert.Size = New System.Drawing.Size(112, 24)
        Me.bt_przegl_insert.TabIndex = 8
        Me.bt_przegl_insert.Text = "P&rzeglądaj"
        Me.bt_przegl_insert.UseVisualStyleBackColor = True
        '
        'tx_file_insert
        '
        Me.tx_file_insert.Location = New System.Drawing.Point(148, 119)
        Me.tx_file_insert.Name = "tx_file_insert"
        Me.tx_file_insert.Size = New System.Drawing.Size(491, 20)
        Me.tx_file_insert.TabIndex = 7
        '
        'tx_file_mitaria
        '
        Me.tx_file_mitaria.Location = New System.Drawing.Point(148, 79)
        Me.tx_file_mitaria.Name = "tx_file_mitaria"
        Me.tx_file_mitaria.Size = New System.Drawing.Size(491, 20)
        Me.tx_file_mitaria.TabIndex = 4
        '
        'lb_file_insert
        '
        Me.lb_file_insert.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_file_insert.Location = New System.Drawing.Point(20, 119)
        Me.lb_file_insert.Name = "lb_file_insert"
        Me.lb_file_insert.Size = New System.Drawing.Size(120, 16)
        Me.lb_file_insert.TabIndex = 6
        Me.lb_file_insert.Text = "Plik INSERT:"
        '
        'lb_file_mitaria
        '
        Me.lb_file_mitaria.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_file_mitaria.Location = New System.Drawing.Point(20, 80)
        Me.lb_file_mitaria.Name = "lb_file_mitaria"
        Me.lb_file_mitaria.Size = New System.Drawing.Size(120, 16)
        Me.lb_file_mitaria.TabIndex = 3
        Me.lb_file_mitaria.Text = "Plik MITARIA:"
        '
        'LanguageComboBox
        '
        Me.LanguageComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LanguageComboBox.FormattingEnabled = True
        Me.LanguageComboBox.Items.AddRange(New Object() {"Mazovia", "Latin 2 (ISO-8859-2)", "Windows 1250"})
        Me.LanguageComboBox.Location = New System.Drawing.Point(313, 159)
        Me.LanguageComboBox.Name = "LanguageComboBox"
        Me.LanguageComboBox.Size = New System.Drawing.Size(444, 21)
        Me.LanguageComboBox.TabIndex = 10
        '
        'KhCombo
        '
        Me.KhCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KhCombo.FormattingEnabled = True
        Me.KhCombo.Items.AddRange(New Object() {"Symbol w Mitaria/NIP w Mitaria/Nazwa w Mitaria", "NIP w Mitaria/Nazwa w Mitaria", "Symbol w Mitaria/Nazwa w Mitaria"})
        Me.KhCombo.Location = New System.Drawing.Point(313, 200)
        Me.KhCombo.Name = "KhCombo"
        Me.KhCombo.Size = New System.Drawing.Size(444, 21)
        Me.KhCombo.TabIndex = 12
        '
        'PlLabel
        '
        Me.PlLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PlLabel.Location = New System.Drawing.Point(20, 164)
        Me.PlLabel.Name = "PlLabel"
        Me.PlLabel.Size = New System.Drawing.Size(287, 16)
        Me.PlLabel.TabIndex = 9
        Me.PlLabel.Text = "Standard polskich liter w MITARIA (DBF):"
        '
        'KhLabel
        '
        Me.KhLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.KhLabel.Location = New System.Drawing.Point(20, 201)
        Me.KhLabel.Name = "KhLabel"
        Me.KhLabel.Size = New System.Drawing.Size(287, 20)
        Me.KhLabel.TabIndex = 11
        Me.KhLabel.Text = "Uzgadnianie Kontrahentów (Symbol w GT):"
        '
        'lb_demo
        '
        Me.lb_demo.AutoSize = True
        Me.lb_demo.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_demo.ForeColor = System.Drawing.Color.Red
        Me.lb_demo.Location = New System.Drawing.Point(20, 337)
        Me.lb_demo.Name = "lb_demo"
        Me.lb_demo.Size = New System.Drawing.Size(71, 24)
        Me.lb_demo.TabIndex = 21
        Me.lb_demo.Text = "DEMO"
        '
        'MagLabel
        '
        Me.MagLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.MagLabel.Location = New System.Drawing.Point(20, 235)
        Me.MagLabel.Name = "MagLabel"
        Me.MagLabel.Size = New System.Drawing.Size(235, 20)
        Me.MagLabel.TabIndex = 13
        Me.MagLabel.Text = "Symbol magazynu dla Subiekta GT:"
        '
        'MagTextBox
        '
        Me.MagTextBox.Location = New System.Drawing.Point(256, 235)
        Me.MagTextBox.MaxLength = 3
        Me.MagTextBox.Name = "MagTextBox"
        Me.MagTextBox.Size = New System.Drawing.Size(51, 20)
        Me.MagTextBox.TabIndex = 14
        Me.MagTextBox.Text = "MAG"
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lb_status, Me.ProgressBar})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 456)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(790, 22)
        Me.StatusStrip.TabIndex = 25
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'lb_status
        '
        Me.lb_status.Name = "lb_status"
        Me.lb_status.Size = New System.Drawing.Size(168, 17)
        Me.lb_status.Text = "Konwersja MITARIA-Insert GT"
        Me.lb_status.Visible = False
        '
        'ProgressBar
        '
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(300, 16)
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar.Visible = False
        '
        'lb_licencja
        '
        Me.lb_licencja.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_licencja.ForeColor = System.Drawing.Color.Tomato
        Me.lb_licencja.Location = New System.Drawing.Point(0, 409)
        Me.lb_licencja.Name = "lb_licencja"
        Me.lb_licencja.Size = New System.Drawing.Size(790, 23)
        Me.lb_licencja.TabIndex = 24
        Me.lb_licencja.Text = "Licencja dla: Wersja demonstracyjna"
        Me.lb_licencja.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ch_kategoriaMag
        '
        Me.ch_kategoriaMag.AutoSize = True
        Me.ch_kategoriaMag.Location = New System.Drawing.Point(372, 238)
        Me.ch_kategoriaMag.Name = "ch_kategoriaMag"
        Me.ch_kategoriaMag.Size = New System.Drawing.Size(196, 17)
        Me.ch_kategoriaMag.TabIndex = 15
        Me.ch_kategoriaMag.Text = "&Dodaj symbol magazynu do kategori"
        Me.ch_kategoriaMag.UseVisualStyleBackColor = True
        '
        'lb_FaktWewn
        '
        Me.lb_FaktWewn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_FaktWewn.Location = New System.Drawing.Point(24, 274)
        Me.lb_FaktWewn.Name = "lb_FaktWewn"
        Me.lb_FaktWewn.Size = New System.Drawing.Size(202, 20)
        Me.lb_FaktWewn.TabIndex = 17
        Me.lb_FaktWewn.Text = "Obsługa faktur wewnętrznych:"
        '
        'cmb_FaktWewn
        '
        Me.cmb_FaktWewn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_FaktWewn.FormattingEnabled = True
        Me.cmb_FaktWewn.Items.AddRange(New Object() {"Faktury wewnętrzne do Insert jako faktury zakupu z kategorią WEWNĘTRZNA", "Faktury wewnętrzne do Insert jako faktury wewnętrzne"})
        Me.cmb_FaktWewn.Location = New System.Drawing.Point(232, 273)
        Me.cmb_FaktWewn.Name = "cmb_FaktWewn"
        Me.cmb_FaktWewn.Size = New System.Drawing.Size(525, 21)
        Me.cmb_FaktWewn.TabIndex = 18
        '
        'bt_kategorie
        '
        Me.bt_kategorie.Location = New System.Drawing.Point(574, 233)
        Me.bt_kategorie.Name = "bt_kategorie"
        Me.bt_kategorie.Size = New System.Drawing.Size(105, 23)
        Me.bt_kategorie.TabIndex = 16
        Me.bt_kategorie.Text = "Pokaż kategorie"
        Me.bt_kategorie.UseVisualStyleBackColor = True
        '
        'cmb_RaportFisk
        '
        Me.cmb_RaportFisk.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_RaportFisk.FormattingEnabled = True
        Me.cmb_RaportFisk.Items.AddRange(New Object() {"Do Insert jako RF - raport fiskalny / PRF - pomniejszenie raportu fiskalnego (wystawione dokumenty)", "Do Insert jako PA - Paragon / ZW - Zwrot Detaliczny (wystawione dokumenty)"})
        Me.cmb_RaportFisk.Location = New System.Drawing.Point(232, 300)
        Me.cmb_RaportFisk.Name = "cmb_RaportFisk"
        Me.cmb_RaportFisk.Size = New System.Drawing.Size(525, 21)
        Me.cmb_RaportFisk.TabIndex = 20
        '
        'lb_RaportFisk
        '
        Me.lb_RaportFisk.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_RaportFisk.Location = New System.Drawing.Point(24, 301)
        Me.lb_RaportFisk.Name = "lb_RaportFisk"
        Me.lb_RaportFisk.Size = New System.Drawing.Size(202, 20)
        Me.lb_RaportFisk.TabIndex = 19
        Me.lb_RaportFisk.Text = "Sprzedaż dobowa fiskalna:"
        '
        'bt_konwersja
        '
        Me.bt_konwersja.Image = My.Resources.Resources.Tool_Copy_icon_16x16
        Me.bt_konwersja.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_konwersja.Location = New System.Drawing.Point(135, 337)
        Me.bt_konwersja.Name = "bt_konwersja"
        Me.bt_konwersja.Size = New System.Drawing.Size(128, 32)
        Me.bt_konwersja.TabIndex = 22
        Me.bt_konwersja.Text = "&Konwersja"
        Me.bt_konwersja.UseVisualStyleBackColor = True
        '
        'bt_exit
        '
        Me.bt_exit.Image = My.Resources.Resources.Log_Out_16x16
        Me.bt_exit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_exit.Location = New System.Drawing.Point(522, 337)
        Me.bt_exit.Name = "bt_exit"
        Me.bt_exit.Size = New System.Drawing.Size(128, 32)
        Me.bt_exit.TabIndex = 23
        Me.bt_exit.Text = "&Wyjście"
        Me.bt_exit.UseVisualStyleBackColor = True
        '
        'bt_przegl_mitaria
        '
        Me.bt_przegl_mitaria.Image = My.Resources.Resources.Files_icon_12x12
        Me.bt_przegl_mitaria.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_przegl_mitaria.Location = New System.Drawing.Point(645, 76)
        Me.bt_przegl_mitaria.Name = "bt_przegl_mitaria"
        Me.bt_przegl_mitaria.Size = New System.Drawing.Size(112, 24)
        Me.bt_przegl_mitaria.TabIndex = 5
        Me.bt_przegl_mitaria.Text = "&Przeglądaj"
        Me.bt_przegl_mitaria.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(790, 478)
        Me.Controls.Add(Me.bt_konwersja)
        Me.Controls.Add(Me.bt_exit)
        Me.Controls.Add(Me.cmb_RaportFisk)
        Me.Controls.Add(Me.lb_RaportFisk)
        Me.Controls.Add(Me.bt_kategorie)
        Me.Controls.Add(Me.cmb_FaktWewn)
        Me.Controls.Add(Me.lb_FaktWewn)
        Me.Controls.Add(Me.ch_kategoriaMag)
        Me.Controls.Add(Me.lb_licencja)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.MagTextBox)
        Me.Controls.Add(Me.MagLabel)
        Me.Controls.Add(Me.lb_demo)
        Me.Controls.Add(Me.KhLabel)
        Me.Controls.Add(Me.PlLabel)
        Me.Controls.Add(Me.KhCombo)
        Me.Controls.Add(Me.LanguageComboBox)
        Me.Controls.Add(Me.lb_info)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.bt_przegl_insert)
        Me.Controls.Add(Me.tx_file_insert)
        Me.Controls.Add(Me.tx_file_mitaria)
        Me.Controls.Add(Me.lb_file_insert)
        Me.Controls.Add(Me.lb_file_mitaria)
        Me.Controls.Add(Me.bt_przegl_mitaria)
        Me.Controls.Add(Me.MenuStrip2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "Konwersja MITARIA=>INSERT GT/NEXO"
        Me.MenuStrip2.ResumeLayout(False)
        Me.MenuStrip2.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents MenuStrip2 As MenuStrip
    Friend WithEvents DaneToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents KonwersjaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents WyjscieToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PomocToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents lb_info As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents bt_przegl_insert As Button
    Friend WithEvents tx_file_insert As TextBox
    Friend WithEvents tx_file_mitaria As TextBox
    Friend WithEvents lb_file_insert As Label
    Friend WithEvents lb_file_mitaria As Label
    Friend WithEvents bt_przegl_mitaria As Button
    Friend WithEvents OpisToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
End Class
