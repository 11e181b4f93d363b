' Converts an exported XML data file into an EPP file and quotes values for CSV output.
' konwersja_XML validates the file's structure and its format marker, then shows the company and
' period to the user for confirmation. After confirmation it loads the counterparties first,
' because the document loader receives that list. It then writes the EPP file through ZapiszEPPXML
' and logs each stage to fmLogRes. The status bar and progress bar are saved before loading and
' restored only after the log window is closed.
Imports System.Text.Encoding
Imports System.IO.Directory
Imports System.Data.SqlClient
Imports Microsoft.Win32

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns an empty string for Nothing, for non-String values and for whitespace-only strings.
    ''' Otherwise it wraps the value in double quotes, doubles any embedded quotes and turns each
    ''' CRLF into CR plus Environment.NewLine, so He said "hi" becomes "He said ""hi""".
    ''' </summary>
    Public Shared Function QuoteCsvValue(ByVal st As Object) As String
        Dim s As String = ""

        ' Trim and Replace are called on an Object, so this relies on late binding and runs only
        ' after the String type check.
        If Not st Is Nothing AndAlso st.GetType() Is GetType(String) AndAlso st.Trim.Length > 0 Then
            s = Chr(34) + st.Replace(Chr(34), Chr(34) & Chr(34)).Replace(vbCrLf, vbCr & Environment.NewLine) + Chr(34)
        End If

        QuoteCsvValue = s

    End Function

	Private Sub konwersja_XML()
		Dim xmlDoc As New System.Xml.XmlDocument
		Dim xmlDokumenty As System.Xml.XmlNodeList, xmlInfo As System.Xml.XmlNode, xmlKartoteki As System.Xml.XmlNode, xmlSluzbowe As System.Xml.XmlNode
		Dim Data_od As String, Data_do As String, DataCzas As String, SymbolSystemu As String, NipFirmy As String
		Dim cKhs As List(Of Counterparty)
		Dim cDoki As List(Of Document)

		Dim TxSS As String
        Dim tx_format As String

        Dim Pytaj As Boolean


        Try
            ' The path comes from the text box, trimmed. Any load or parse error is reported
            ' through blad and ends the conversion.
            xmlDoc.Load(tx_file_mitaria.Text.Trim)
        Catch ex As Exception
            blad("Błąd ładowania pliku xml: " & tx_file_mitaria.Text.Trim, ex, Nothing, Nothing)
            Exit Sub
        End Try

        xmlDokumenty = xmlDoc.GetElementsByTagName("dokumenty")
        ' The file is rejected unless it has exactly one dokumenty element, since every later
        ' lookup hangs off Item(0).
        If xmlDokumenty.Count <> 1 Then
            blad("Podany plik nie jest eksportu danych Mitaria: " & tx_file_mitaria.Text.Trim, Nothing, Nothing, Nothing)
            Exit Sub
        End If
        xmlInfo = FindDataSubXml(xmlDokumenty.Item(0), "info")
        xmlKartoteki = FindDataSubXml(xmlDokumenty.Item(0), "kartoteki")
        xmlSluzbowe = FindDataSubXml(xmlInfo, "id-systemu")
        tx_format = FindDataXmlAttribute(xmlDokumenty.Item(0), "format")

        ' The format attribute must match KS-FKW-XML exactly, because String.Compare here is
        ' case-sensitive.
        If xmlInfo Is Nothing OrElse xmlKartoteki Is Nothing OrElse xmlInfo.ChildNodes.Count <= 0 OrElse xmlKartoteki.ChildNodes.Count <= 0 OrElse xmlSluzbowe Is Nothing OrElse xmlSluzbowe.ChildNodes.Count <= 0 OrElse String.Compare(tx_format, "KS-FKW-XML") <> 0 Then
            blad("Podany plik nie jest eksportu danych Mitaria: " & tx_file_mitaria.Text.Trim, Nothing, Nothing, Nothing)
            Exit Sub
        End If


        SymbolSystemu = FindDataXml(xmlInfo, "symbol-systemu")
        ' Replacing T with a space turns an ISO-style date-time into a more readable form for the
        ' confirmation box.
        DataCzas = FindDataXml(xmlInfo, "data-czas-generacji").Replace("T", " ")
        NipFirmy = FindDataXml(xmlSluzbowe, "nip-firmy")
        Data_od = FindDataXml(xmlInfo, "data-raportu-od")
        Data_do = FindDataXml(xmlInfo, "data-raportu-do")


        ' Loading proceeds only when all four metadata fields are present and the user answers
        ' Yes. An empty NIP does not block it.
        If Not String.IsNullOrEmpty(SymbolSystemu) AndAlso Not String.IsNullOrEmpty(DataCzas) AndAlso Not String.IsNullOrEmpty(Data_od) AndAlso Not String.IsNullOrEmpty(Data_do) AndAlso MsgBox("Wybrany plik zawiera dane firmy:" & NewLine(1) & "NIP: " & NipFirmy & NewLine(1) & "Wygenerowane: " & DataCzas & NewLine(1) & "Okres: " & Data_od & "- " & Data_do & NewLine(1) & NewLine(1) & "Czy wczytać podany plik ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Czy wczytać wybrany plik ?") = Microsoft.VisualBasic.MsgBoxResult.Yes Then


            ProgressBar.Visible = True
            lb_status.Visible = True
            ' The current status text is kept here so it can be restored once the conversion
            ' finishes.
            TxSS = lb_status.Text
            ProgressBar.Value = 0
            lb_status.Text = "Wczytuje plik XML"
            StatusStrip.Refresh()
            Application.DoEvents()


            fmLogRes.PgStart(True, True, Me, False, False)
            fmLogRes.f("Wczytuje plik XML: " & tx_file_mitaria.Text.Trim & NewLine(1) & NewLine(1))
            fmLogRes.f("Wczytuje kontrahentów.....")

            'wczytac kontrahentów
            cKhs = LoadCompanies(xmlKartoteki, fmLogRes)

            fmLogRes.f("Wczytano: " & cKhs.Count.ToString & NewLine(1) & NewLine(1))
            fmLogRes.f("Wczytuje dokumenty: " & NewLine(1))

            'wczytac dokumenty

			Pytaj = True
			' The node path assumes dokumenty is the root element. Pytaj is set to True just
			' before this call and is checked after it.
			cDoki = WczytajDokumenty(xmlDoc.SelectNodes("dokumenty/dokument"), cKhs, Pytaj)

            ' When Pytaj is False, the run is logged as an error and no EPP file is written.
            If Pytaj Then
                fmLogRes.f("Wczytano: " & cDoki.Count.ToString & NewLine(1) & NewLine(1))

                fmLogRes.f("Zapisuje plik EPP: " & tx_file_insert.Text.Trim & NewLine(1))
                ' The Boolean result of ZapiszEPPXML is written to the log as OK or Błąd.
                fmLogRes.f(NewLine(1) & "Zapis pliku EPP: " & If(ZapiszEPPXML(Data_od, Data_do, cDoki, cKhs, NipFirmy, MagTextBox.Text.Trim, fmLogRes), "OK", "Błąd") & NewLine(1))
            Else
                fmLogRes.f("BŁAD" & NewLine(1) & NewLine(1))
            End If


            If Demo Then
                fmLogRes.f(NewLine(1) & "UWAGA !!! Proszę pamiętać wersja DEMO pomija dokumenty nowsze niż: " & dt2str(DemoDT, Daty2StrEnum.Dt2StrPolska) & NewLine(1))
            End If
            fmLogRes.LogPrzyciski()
            ' Execution waits here until the user closes the log window. Only then are the
            ' progress display and the status label restored.
            fmLogRes.CzekajNaZamkniecieLoguPrzyciski()

            fmLogRes.PgStop()

            lb_status.Text = TxSS
            lb_status.Visible = False
            ProgressBar.Visible = False
            Application.DoEvents()

        End If

    End Sub

End Class
