' Exports cash receipt and payment documents as quoted, comma-separated records written to a
' StreamWriter, and loads and saves the form's options in the registry. fakt_kasa builds one
' record per DataRow. It runs text fields through txtConvert to recode character codes, and uses
' DateConv and NFormat so dates and amounts come out culture-independent. Form1_Shown copies the
' stored options into the form's controls and sets the rights flags from the license.
' Form1_Closing calls WriteConfigkey so that the controls' state is written back when the form
' closes.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Writes one cash document as a "[NAGLOWEK]" line, then a single header line, then an empty
    ''' line. Returns False only when a write throws; the error is shown in a message box and not
    ''' rethrown, so the caller can go on to the next row.
    ''' </summary>
    Private Function fakt_kasa(sw As StreamWriter, rw As DataRow, khTable As DataTable, KatDodatek As String) As Boolean
        Dim ret As Boolean = True, xnip, xnazwa, xadres, xtyp, xnrkor, xnumer, xdata, xsymbol, xkategoria, xnumerPelny As String

        ' Only the first three characters of the trimmed type decide the document kind: exactly
        ' "AKP" gives a KP record, and any other value, including an empty one, gives KW.
        xtyp = Strings.Left(rw("TYPD").ToString.Trim, 3)

        xnip = txtConvert(ConversionProfile, "WIN", rw("NIPK").ToString)
        xnumer = txtConvert(ConversionProfile, "WIN", rw("NDOK").ToString)
        ' xnumerPelny is the number as displayed with the KP/KW prefix; xnumer stays unprefixed for
        ' the field written later.
        xnumerPelny = xnumer
        xnazwa = txtConvert(ConversionProfile, "WIN", rw("NZWK").ToString)
        xdata = DateConv(rw("DTA2"))
        xadres = txtConvert(ConversionProfile, "WIN", rw("ADRK").ToString)
        xnrkor = txtConvert(ConversionProfile, "WIN", rw("NDKR").ToString)

        xsymbol = ustal_kh(rw, khTable, False, 0)

        Dim ks As String = xtyp.Substring(1, 2)

        xkategoria = "KASA" & KatDodatek

        Try
            sw.WriteLine("[NAGLOWEK]")
            ' An empty number is replaced before the prefix is added, so xnumerPelny is never just
            ' "KP " or "KW ".
            If xnumerPelny.Length = 0 Then xnumerPelny = "Brak numeru"
            If xtyp = "AKP" Then
                sw.Write("""" & "KP")
                xnumerPelny = "KP " & xnumerPelny
            Else
                sw.Write("""" & "KW")
                xnumerPelny = "KW " & xnumerPelny
            End If
            Dim xnazwa1, xadres2 As String
            ' Names longer than 39 characters get a shortened copy for the short-name field, while
            ' the full xnazwa is still written to the following field.
            If xnazwa.Length > 39 Then
                xnazwa1 = StringsLeftEPP(xnazwa, 40)
            Else
                xnazwa1 = xnazwa
            End If
            ' Addresses over 49 characters are split at the last space found at index 39 through
            ' 48. For example, with spaces at index 42 and 46, pw ends at 46, so xadres keeps the
            ' first 46 characters and xadres2 gets the trimmed rest. The length check keeps index
            ' 48 within the string.
            If xadres.Length > 49 Then
                Dim pw As Byte = 0
                For i As Byte = 39 To 48
                    If Asc(xadres.Substring(i, 1)) = 32 Then pw = i
                Next
                ' If there is no space in that window, the address is cut at a fixed index of 45,
                ' even in the middle of a word.
                If pw = 0 Then pw = 45
                xadres2 = Trim(xadres.Substring(pw))
                xadres = Trim(xadres.Substring(0, pw))
            Else
                xadres2 = ""
            End If


            ' The opening quote was already written by the KP/KW branch above, so this call closes
            ' the type field before writing the fixed flags, the prefixed number and the date.
            sw.Write("""" & ",1,0," & """" & xnumerPelny & """" & "," & xdata & ",")

            ' Counterparty kind: 4 when short name, symbol and NIP are all blank after trimming,
            ' otherwise 1.
            If ((xnazwa1.Trim.Length = 0) _
                    And (xsymbol.Trim.Length = 0) And (xnip.Trim.Length = 0)) Then
                sw.Write("4,")
            Else
                sw.Write("1,")
            End If

            ' Empty values are written as bare empty fields without quotes, so the field positions
            ' stay fixed whether or not data exists.
            sw.Write(IIf(xsymbol.Trim.Length > 0, """" & xsymbol & """", "") + "," + IIf(xnazwa1.Trim.Length > 0, """" & xnazwa1 & """", "") + "," + IIf(xnazwa.Trim.Length > 0, """" & xnazwa & """", "") + ",")
            ' The second address part is written before the first, with an empty field between
            ' them. The category goes into two fields and the unprefixed number into a third.
            sw.Write(IIf(xadres2.Trim.Length > 0, """" & xadres2 & """", "") + ",," + IIf(xadres.Trim.Length > 0, """" & xadres & """", "") + "," + IIf(xnip.Trim.Length > 0, """" & xnip & """", "") + ",,,,,,18991230000000,,,,,,,,,,,,,,,," + Chr(34) + xkategoria + Chr(34) + "," + Chr(34) + xkategoria + Chr(34) + "," + Chr(34) + xnumer + Chr(34) + ",1," + xdata + ",,,")


            ' The absolute value of P11 is written twice, so a negative stored amount still comes
            ' out as a positive number. NFormat writes "0.0000" if the value is not one of its
            ' numeric types, for example DBNull.
            sw.Write(NFormat(Math.Abs(rw("P11"))) + "," + NFormat(Math.Abs(rw("P11"))) + ",")

            sw.WriteLine("0,,,,""" + "ADMIN" + """,""" + "ADMIN" + """,""" + "KAG" + """,""" + "Kasa główna" + """,,,,,0")
            ' The empty line separates this record from the next one written to the same stream.
            sw.WriteLine("")

        Catch ex As Exception
            MsgBox("Wystąpił błąd przy zapisie dokumentów kasy numer: " & xnumerPelny & " Opis błędu: " & ex.Message, MsgBoxStyle.Critical, "Mitaria GT")
            ret = False

        End Try

        Return ret
    End Function
    ''' <summary>
    ''' Returns the date as yyyyMMdd followed by six zeros for the time. A value that is not a
    ''' DateTime, such as DBNull, or a date not after 1 January 1910 gives an empty string, which
    ''' leaves the field empty in the record.
    ''' </summary>
    Private Function DateConv(dt As Object) As String
        Dim ret = ""
        If dt.GetType Is GetType(DateTime) Then
            Dim s As DateTime = dt
            If (s > New Date(1910, 1, 1)) Then ret = s.ToString("yyyyMMdd") + "000000"
        End If
        DateConv = ret
    End Function
    ''' <summary>
    ''' Formats with "0.0000" by default and then turns commas into dots, so a culture with a
    ''' decimal comma still writes, for example, "12.5000" for 12.5. Types other than Double,
    ''' Decimal, Int32, Int16 and Byte, such as Single or Int64, give "0.0000".
    ''' </summary>
    Private Function NFormat(licz As Object, Optional FormatString As String = "0.0000") As String
        Dim RET As String = "0.0000"
        If (Not licz Is Nothing AndAlso (TypeOf licz Is Double Or TypeOf licz Is Decimal Or TypeOf licz Is Int32 Or TypeOf licz Is Int16 Or TypeOf licz Is Byte)) Then
            RET = Format(licz, FormatString).Replace(",", ".")
        End If
        NFormat = RET
    End Function

    ''' <summary>
    ''' Recodes each character by looking up its code in the source row of table V and taking the
    ''' value at the same column of the target row. Characters not found in the source row pass
    ''' through unchanged, and the result is trimmed.
    ''' </summary>
    Private Function txtConvert(p_from As String, p_to As String, p_in As String) As String
        ' from i to może przyjąć wartość: MAZ, CSK, CYF, DHN, LAT, IEA, LOG, MIC, ISO, MAC, WIN, ASC(IBM), STD (minus strona DOS CP852)

        ' konwersja zabezpieczona przed podwójnymi apostrofami

        Dim fp, tp As Byte, g, h, i, L As Integer
        Dim w As String
        ' V has 13 usable rows of 18 columns, one row per code name. Row 0 is never filled and
        ' stays all zeros.
        Dim V(13, 18) As Byte

        ' Quotes are doubled here before recoding, so a value containing a quote cannot end a
        ' quoted field early in the exported record.
        Dim p_inx As String = p_in.Replace("""", """""")
        Dim p_inxx As String = p_in.Replace("""", """""")

        CharToOem(p_inx, p_inxx)
        p_in = p_inxx

        ' ASC, symbol = 1
        V(1, 1) = Asc("A")
        V(1, 2) = Asc("C")
        V(1, 3) = Asc("E")
        V(1, 4) = Asc("L")
        V(1, 5) = Asc("N")
        V(1, 6) = Asc("O")
        V(1, 7) = Asc("S")
        V(1, 8) = Asc("Z")
        V(1, 9) = Asc("Z")
        V(1, 10) = Asc("a")
        V(1, 11) = Asc("c")
        V(1, 12) = Asc("e")
        V(1, 13) = Asc("l")
        V(1, 14) = Asc("n")
        V(1, 15) = Asc("o")
        V(1, 16) = Asc("s")
        V(1, 17) = Asc("z")
        V(1, 18) = Asc("z")

        'MAZ, symbol fp = 2
        V(2, 1) = 143
        V(2, 2) = 149
        V(2, 3) = 144
        V(2, 4) = 156
        V(2, 5) = 165
        V(2, 6) = 163
        V(2, 7) = 152
        V(2, 8) = 160
        V(2, 9) = 161
        V(2, 10) = 134
        V(2, 11) = 141
        V(2, 12) = 145
        V(2, 13) = 146
        V(2, 14) = 164
        V(2, 15) = 162
        V(2, 16) = 158
        V(2, 17) = 166
        V(2, 18) = 167

        'CSK, symbol fp = 3
        V(3, 1) = 128
        V(3, 2) = 129
        V(3, 3) = 130
        V(3, 4) = 131
        V(3, 5) = 132
        V(3, 6) = 133
        V(3, 7) = 134
        V(3, 8) = 136
        V(3, 9) = 135
        V(3, 10) = 160
        V(3, 11) = 161
        V(3, 12) = 162
        V(3, 13) = 163
        V(3, 14) = 164
        V(3, 15) = 165
        V(3, 16) = 166
        V(3, 17) = 168
        V(3, 18) = 167

        'CYF, symbol fp = 4
        V(4, 1) = 128
        V(4, 2) = 129
        V(4, 3) = 130
        V(4, 4) = 131
        V(4, 5) = 132
        V(4, 6) = 133
        V(4, 7) = 134
        V(4, 8) = 136
        V(4, 9) = 135
        V(4, 10) = 144
        V(4, 11) = 145
        V(4, 12) = 146
        V(4, 13) = 147
        V(4, 14) = 148
        V(4, 15) = 149
        V(4, 16) = 150
        V(4, 17) = 152
        V(4, 18) = 151

        ' (DHN) symbol fp = 5
        V(5, 1) = 128
        V(5, 2) = 129
        V(5, 3) = 130
        V(5, 4) = 131
        V(5, 5) = 132
        V(5, 6) = 133
        V(5, 7) = 134
        V(5, 8) = 136
        V(5, 9) = 135
        V(5, 10) = 137
        V(5, 11) = 138
        V(5, 12) = 139
        V(5, 13) = 140
        V(5, 14) = 141
        V(5, 15) = 142
        V(5, 16) = 143
        V(5, 17) = 145
        V(5, 18) = 144

        ' (LAT) symbol fp = 6
        V(6, 1) = 164
        V(6, 2) = 143
        V(6, 3) = 168
        V(6, 4) = 157
        V(6, 5) = 227
        V(6, 6) = 224
        V(6, 7) = 151
        V(6, 8) = 141
        V(6, 9) = 189
        V(6, 10) = 165
        V(6, 11) = 134
        V(6, 12) = 169
        V(6, 13) = 136
        V(6, 14) = 228
        V(6, 15) = 162
        V(6, 16) = 152
        V(6, 17) = 171
        V(6, 18) = 190

        ' (IEA) symbol fp = 7
        V(7, 1) = 143
        V(7, 2) = 128
        V(7, 3) = 144
        V(7, 4) = 156
        V(7, 5) = 165
        V(7, 6) = 153
        V(7, 7) = 235
        V(7, 8) = 157
        V(7, 9) = 146
        V(7, 10) = 160
        V(7, 11) = 155
        V(7, 12) = 130
        V(7, 13) = 159
        V(7, 14) = 164
        V(7, 15) = 162
        V(7, 16) = 135
        V(7, 17) = 168
        V(7, 18) = 145

        ' (LOG) symbol fp = 8
        V(8, 1) = 128
        V(8, 2) = 129
        V(8, 3) = 130
        V(8, 4) = 131
        V(8, 5) = 132
        V(8, 6) = 133
        V(8, 7) = 134
        V(8, 8) = 135
        V(8, 9) = 136
        V(8, 10) = 137
        V(8, 11) = 138
        V(8, 12) = 139
        V(8, 13) = 140
        V(8, 14) = 141
        V(8, 15) = 142
        V(8, 16) = 143
        V(8, 17) = 144
        V(8, 18) = 145

        ' (MIC) symbol fp = 9
        V(9, 1) = 143
        V(9, 2) = 128
        V(9, 3) = 144
        V(9, 4) = 156
        V(9, 5) = 165
        V(9, 6) = 147
        V(9, 7) = 152
        V(9, 8) = 157
        V(9, 9) = 146
        V(9, 10) = 160
        V(9, 11) = 155
        V(9, 12) = 130
        V(9, 13) = 159
        V(9, 14) = 164
        V(9, 15) = 162
        V(9, 16) = 135
        V(9, 17) = 168
        V(9, 18) = 145

        'ISO, symbol fp = 10
        V(10, 1) = 161
        V(10, 2) = 198
        V(10, 3) = 202
        V(10, 4) = 163
        V(10, 5) = 209
        V(10, 6) = 211
        V(10, 7) = 166
        V(10, 8) = 172
        V(10, 9) = 175
        V(10, 10) = 177
        V(10, 11) = 230
        V(10, 12) = 234
        V(10, 13) = 179
        V(10, 14) = 241
        V(10, 15) = 243
        V(10, 16) = 182
        V(10, 17) = 188
        V(10, 18) = 191

        ' (MAC) symbol fp = 11
        V(11, 1) = 132
        V(11, 2) = 140
        V(11, 3) = 162
        V(11, 4) = 252
        V(11, 5) = 193
        V(11, 6) = 238
        V(11, 7) = 229
        V(11, 8) = 143
        V(11, 9) = 251
        V(11, 10) = 136
        V(11, 11) = 141
        V(11, 12) = 171
        V(11, 13) = 184
        V(11, 14) = 196
        V(11, 15) = 151
        V(11, 16) = 230
        V(11, 17) = 144
        V(11, 18) = 253

        '(Windows) symbol fp = 12
        V(12, 1) = 165
        V(12, 2) = 198
        V(12, 3) = 202
        V(12, 4) = 163
        V(12, 5) = 209
        V(12, 6) = 211
        V(12, 7) = 140
        V(12, 8) = 143
        V(12, 9) = 175
        V(12, 10) = 185
        V(12, 11) = 230
        V(12, 12) = 234
        V(12, 13) = 179
        V(12, 14) = 241
        V(12, 15) = 243
        V(12, 16) = 156
        V(12, 17) = 159
        V(12, 18) = 191

        '(STD) symbol = 13
        V(13, 1) = &H2C
        V(13, 2) = &H27
        V(13, 3) = &H2C
        V(13, 4) = &H2F
        V(13, 5) = &H27
        V(13, 6) = &H27
        V(13, 7) = &H27
        V(13, 8) = &H27
        V(13, 9) = &H2D
        V(13, 10) = &H2C
        V(13, 11) = &H27
        V(13, 12) = &H2C
        V(13, 13) = &H2F
        V(13, 14) = &H27
        V(13, 15) = &H27
        V(13, 16) = &H27
        V(13, 17) = &H27
        V(13, 18) = &H2D

        ' Only the names listed here are accepted as a source. Any other name, including ASC or
        ' STD, leaves fp at 0, and the all-zero row 0 then matches only character code 0.
        Select Case UCase(p_from)
            Case "MAZ"
                fp = 2
            Case "CSK"
                fp = 3
            Case "CYF"
                fp = 4
            Case "DHN"
                fp = 5
            Case "LAT"
                fp = 6
            Case "IEA"
                fp = 7
            Case "LOG"
                fp = 8
            Case "MIC"
                fp = 9
            Case "ISO"
                fp = 10
            Case "MAC"
                fp = 11
            Case "WIN"
                fp = 12
        End Select

        Select Case UCase(p_to)
            Case "MAZ"
                tp = 2
            Case "CSK"
                tp = 3
            Case "CYF"
                tp = 4
            Case "DHN"
                tp = 5
            Case "LAT"
                tp = 6
            Case "IEA"
                tp = 7
            Case "LOG"
                tp = 8
            Case "MIC"
                tp = 9
            Case "ISO"
                tp = 10
            Case "MAC"
                tp = 11
            Case "WIN"
                tp = 12
            Case "ASC"
                tp = 1
            Case "STD"
                tp = 13
        End Select
        w = ""
        ' The output is built one character at a time. i starts as the character's own code on
        ' each column, so it keeps that code when no column matches.
        For g = 0 To p_in.Length - 1
            L = Asc(p_in.Substring(g, 1))
            For h = 1 To 18
                i = L

                ' The first matching column wins and ends the search.
                If L = V(fp, h) Then
                    i = V(tp, h)
                    Exit For
                End If
            Next

            w = w & Chr(i)
        Next
        txtConvert = Trim(w)
    End Function

    ''' <summary>
    ''' Saves the current option controls to the registry each time the form closes.
    ''' </summary>
    Private Sub Form1_Closing(sender As Object, e As EventArgs) Handles Me.Closing
        WriteConfigkey()
    End Sub

    ''' <summary>
    ''' Ensures the settings key exists, then loads each option as trimmed text and checks it before
    ''' it sets any control index, so a missing or invalid value falls back to a known index.
    ''' </summary>
    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim fontSize As Single = 15
        If Not CheckRegKey(False, "SOFTWARE\\RALSAZA\\Mitaria GT NEXO") Then CreateRegKey()
        Dim bnMag As String = ReadRegKey(False, "SOFTWARE\\RALSAZA\\Mitaria GT NEXO", "mag_symbol", "").Trim
        Dim km_pl_letter As String = ReadRegKey(False, "SOFTWARE\\RALSAZA\\Mitaria GT NEXO", "km_pl_letter", "").Trim
        Dim kh_uzgadnianie As String = ReadRegKey(False, "SOFTWARE\\RALSAZA\\Mitaria GT NEXO", "kh_uzgadnianie", "").Trim
        Dim kt_kategoriemag As String = ReadRegKey(False, "SOFTWARE\\RALSAZA\\Mitaria GT NEXO", "kt_kategoriemag", "").Trim
        Dim fw_rodzaj As String = ReadRegKey(False, "SOFTWARE\\RALSAZA\\Mitaria GT NEXO", "fw_rodzaj", "").Trim
        Dim RapDobRodzaj As String = ReadRegKey(False, "SOFTWARE\\RALSAZA\\Mitaria GT NEXO", "RapDobRodzaj", "").Trim
        Dim kmp_pl As Byte
        Dim kh_uz As Byte
        Dim fw_r As Byte
        Dim r_p_d As Byte
        Dim kt_km As Boolean

        XML_konfig_dir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\GET IT\LorvoVia"
        XML_konfig_file = Path.Combine(XML_konfig_dir, "MitariaHurt.xml")
        ' A missing warehouse symbol, or one longer than three characters, is replaced by "MAG".
        If String.IsNullOrEmpty(bnMag) Then bnMag = "MAG"
        If bnMag.Trim.Length > 3 Then bnMag = "MAG"
        MagTextBox.Text = bnMag.Trim

        ' fw_rodzaj defaults to index 1 unless "0" is stored. The other settings default to 0
        ' unless "1" (or "2" for the three-way letters and contractor choices) is stored, so a
        ' stored "-1" also falls back to the default.
        If Not String.IsNullOrEmpty(fw_rodzaj) AndAlso fw_rodzaj = "0" Then
            fw_r = 0
        Else
            fw_r = 1
        End If

        If Not String.IsNullOrEmpty(RapDobRodzaj) AndAlso RapDobRodzaj = "1" Then
            r_p_d = 1
        Else
            r_p_d = 0
        End If

        If Not String.IsNullOrEmpty(kt_kategoriemag) AndAlso kt_kategoriemag = "1" Then
            kt_km = True
        Else
            kt_km = False
        End If

        If Not String.IsNullOrEmpty(km_pl_letter) AndAlso (km_pl_letter = "1" Or km_pl_letter = "2") Then
            kmp_pl = CByte(km_pl_letter)
        Else
            kmp_pl = 0
        End If

        If Not String.IsNullOrEmpty(kh_uzgadnianie) AndAlso (kh_uzgadnianie = "1" Or kh_uzgadnianie = "2") Then
            kh_uz = CByte(kh_uzgadnianie)
        Else
            kh_uz = 0
        End If

        ' These indexes assume that each combo box has at least as many items as the highest value
        ' allowed above: 2 for the first two, 1 for the other two.
        LanguageComboBox.SelectedIndex = kmp_pl
        KhCombo.SelectedIndex = kh_uz
        cmb_FaktWewn.SelectedIndex = fw_r
        cmb_RaportFisk.SelectedIndex = r_p_d
        ch_kategoriaMag.Checked = kt_km

        ' Without a valid license, and outside the writing build, the application is ended right
        ' away with End, before any rights flags are set.
        If Not LicInfo.ReadLicense("", False) AndAlso Not WersjaDoPisania Then
            Application.DoEvents()
            End
        End If

        Me.lb_licencja.Text = "Licencja dla: " & Form1.LicenseName.Replace(vbLf, " ").Replace(vbCr, " ")

        ' The last digit of the rights value sets the flags: 5 gives wholesale only, 0 gives
        ' pharmacy only, and 9 gives both. Any other digit clears both, because each check's Else
        ' branch resets its flag. The writing build and demo mode later set both flags on.
        If Strings.Right(Form1.WersjaUprawenien.ToString, 1) = "5" Then
            Form1.WersjaUprawHurt = True
            Form1.WersjaUprawApteka = False
        Else
            Form1.WersjaUprawHurt = False
        End If
        If Strings.Right(Form1.WersjaUprawenien.ToString, 1) = "0" Then
            Form1.WersjaUprawHurt = False
            Form1.WersjaUprawApteka = True
        Else
            Form1.WersjaUprawApteka = False
        End If
        If Strings.Right(Form1.WersjaUprawenien.ToString, 1) = "9" Then
            Form1.WersjaUprawHurt = True
            Form1.WersjaUprawApteka = True
        End If
        If WersjaDoPisania Then
            Call Wspolne_RALSAZA.blad("Wersja testowa do pisania", Nothing, Nothing, Nothing)
            Form1.WersjaUprawApteka = True
            Form1.WersjaUprawHurt = True
        End If
        ' Shrinks the bold Arial font by 0.25 point at a time, starting from 15, until the license
        ' label is no wider than 600 pixels. The refresh updates the label's preferred width after
        ' each step.
        Do While Me.lb_licencja.PreferredWidth > 600
            fontSize = fontSize - 0.25
            lb_licencja.Font = New Font("Arial", fontSize, FontStyle.Bold)
            Me.Refresh()
            Application.DoEvents()
        Loop

        If Form1.Demo Then
            lb_demo.Visible = True
        Else
            lb_demo.Visible = False
        End If

        ' Demo mode turns on both rights flags after showing the date limit for moved documents.
        If Form1.Demo Then
            Call MsgBox("Wersja DEMO ! Będą przenoszone tylko dokumenty starsze niż " & DemoDT, MsgBoxStyle.Information, "MITARIA GT")
            Form1.WersjaUprawApteka = True
            Form1.WersjaUprawHurt = True
        End If


    End Sub

    ''' <summary>
    ''' Writes every option even if an earlier write fails. It collects failures into one result and
    ''' shows a single error message. Combo box values are stored as their SelectedIndex, and the
    ''' check box as "1" or "0", matching what Form1_Shown accepts.
    ''' </summary>
    Private Function WriteConfigkey() As Boolean
        Dim ret As Boolean = True
        If Not WriteRegKey(False, "mag_symbol", MagTextBox.Text.Trim) Then ret = False
        If Not WriteRegKey(False, "km_pl_letter", LanguageComboBox.SelectedIndex.ToString.Trim) Then ret = False
        If Not WriteRegKey(False, "kh_uzgadnianie", KhCombo.SelectedIndex.ToString.Trim) Then ret = False
        If Not WriteRegKey(False, "fw_rodzaj", cmb_FaktWewn.SelectedIndex.ToString.Trim) Then ret = False
        If Not WriteRegKey(False, "kt_kategoriemag", IIf(ch_kategoriaMag.Checked, "1", "0")) Then ret = False
        If Not WriteRegKey(False, "RapDobRodzaj", cmb_RaportFisk.SelectedIndex.ToString.Trim) Then ret = False
        If Not ret Then blad("Błąd zapisu do rejestru, klucz HKCU", Nothing, Nothing, Nothing)
        WriteConfigkey = ret
    End Function

End Class
