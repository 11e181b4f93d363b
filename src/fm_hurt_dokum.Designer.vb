<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_hurt_dokum
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fm_hurt_dokum))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.bt_anuluj = New System.Windows.Forms.Button()
        Me.dg1 = New System.Windows.Forms.DataGridView()
        Me.bt_zapisz = New System.Windows.Forms.Button()
        Me.bt_domyslne = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tx_numerFK = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(553, 25)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Nazwy wyróżników dokumentów dla MITARIA Hurt"
        '
        'bt_anuluj
        '
        Me.bt_anuluj.Location = New System.Drawing.Point(893, 18)
        Me.bt_anuluj.Name = "bt_anuluj"
        Me.bt_anuluj.Size = New System.Drawing.Size(75, 23)
        Me.bt_anuluj.TabIndex = 4
        Me.bt_anuluj.Text = "&Anuluj"
        Me.bt_anuluj.UseVisualStyleBackColor = True
        '
        'dg1
        '
        Me.dg1.AllowUserToAddRows = False
        Me.dg1.AllowUserToDeleteRows = False
        Me.dg1.AllowUserToResizeRows = False
        Me.dg1.BackgroundColor = System.Drawing.Color.AliceBlue
        Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg1.Location = New System.Drawing.Point(12, 86)
        Me.dg1.MultiSelect = False
        Me.dg1.Name = "dg1"
        Me.dg1.RowHeadersVisible = False
        Me.dg1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dg1.Size = New System.Drawing.Size(969, 389)
        Me.dg1.TabIndex = 3
        '
        'bt_zapisz
        '
        Me.bt_zapisz.Location = New System.Drawing.Point(800, 18)
        Me.bt_zapisz.Name = "bt_zapisz"
        Me.bt_zapisz.Size = New System.Drawing.Size(75, 23)
        Me.bt_zapisz.TabIndex = 6
        Me.bt_zapisz.Text = "&Zapisz"
        Me.bt_zapisz.UseVisualStyleBackColor = True
        '
        'bt_domyslne
        '
        Me.bt_domyslne.Location = New System.Drawing.Point(800, 47)
        Me.bt_domyslne.Name = "bt_domyslne"
        Me.bt_domyslne.Size = New System.Drawing.Size(168, 23)
        Me.bt_domyslne.TabIndex = 7
        Me.bt_domyslne.Text = "&Przywróć domyślne"
        Me.bt_domyslne.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(323, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Numer FK zdefiniowany w systemie KS-HFW w opcji NUMERWFK:"
        '
        'tx_numerFK
        '
        Me.tx_numerFK.Location = New System.Drawing.Point(343, 60)
        Me.tx_numerFK.MaxLength = 3
        Me.tx_numerFK.Name = "tx_numerFK"
        Me.tx_numerFK.Size = New System.Drawing.Size(65, 20)
        Me.tx_numerFK.TabIndex = 9
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'fm_hurt_dokum
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.ClientSize = New System.Drawing.Size(993, 487)
        Me.Controls.Add(Me.tx_numerFK)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.bt_domyslne)
        Me.Controls.Add(Me.bt_zapisz)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.bt_anuluj)
        Me.Controls.Add(Me.dg1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_hurt_dokum"
        Me.Text = "Lista nazw typów dokumentów dla Mitaria Hurt"
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents bt_anuluj As Button
    Friend WithEvents dg1 As DataGridView
    Friend WithEvents bt_zapisz As Button
    Friend WithEvents bt_domyslne As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents tx_numerFK As TextBox
    Friend WithEvents ToolTip1 As ToolTip
End Class
