Imports System.Xml

Namespace Global.Wspolne_GETIT

    ''' <summary>
    ''' Shared helpers of the program's windows: messages, tips, dates and reading of the XML
    ''' export.
    ''' </summary>
    Public Module Wspolne_RALSAZA

        Public Enum Str2DateEnum
            BrakWyboru = 0
            yyyymmdd = 1
        End Enum

        Public Enum Daty2StrEnum
            Dt2StrPolska = 0
        End Enum

        ''' <summary>
        ''' Shows an error with the text and, when one is given, the exception's message.
        ''' </summary>
        Public Sub blad(ByVal Tekst As String, ByVal ex As Exception, ByVal Tytul As Object, ByVal Okno As IWin32Window)
            If ex IsNot Nothing Then Tekst &= NewLine(1) & "Opis błędu: " & ex.Message
            MessageBox.Show(Okno, Tekst, If(Tytul Is Nothing, "Mitaria GT", CStr(Tytul)), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub

        Public Function NewLine(ByVal Ile As Integer) As String
            Return String.Concat(Enumerable.Repeat(Environment.NewLine, Ile))
        End Function

        ''' <summary>
        ''' Shows the text as a tip on the control for the given number of seconds.
        ''' </summary>
        Public Sub TipShowUni(ByVal Kontrolka As Control, ByVal Tip As ToolTip, ByVal Tekst As String, ByVal Balon As Boolean, ByVal Sekundy As Decimal)
            Tip.IsBalloon = Balon
            Tip.Show(Tekst, Kontrolka, Kontrolka.Width \ 2, Kontrolka.Height \ 2, CInt(Sekundy * 1000))
        End Sub

        Public Sub MeTopMost(ByVal Okno As Form)
            Okno.Activate()
            Okno.BringToFront()
        End Sub

        ''' <summary>
        ''' yyyymmdd: a date written year, month, day, with or without separators (2022-01-10 or
        ''' 20220110); BrakWyboru: a date value taken as it is. Anything else gives 1900-01-01.
        ''' </summary>
        Public Function Str2Date(ByVal Wartosc As Object, ByVal Rodzaj As Str2DateEnum) As Date
            Dim Wynik As Date = #1/1/1900#
            If Rodzaj = Str2DateEnum.BrakWyboru Then
                If TypeOf Wartosc Is Date Then Wynik = CDate(Wartosc)
            ElseIf Wartosc IsNot Nothing Then
                Dim Cyfry As String = New String(CStr(Wartosc).Where(Function(z) Char.IsDigit(z)).ToArray())
                Dim Data As Date
                If Cyfry.Length >= 8 AndAlso Date.TryParseExact(Cyfry.Substring(0, 8), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Data) Then Wynik = Data
            End If
            Return Wynik
        End Function

        Public Function dt2str(ByVal Data As Date, ByVal Rodzaj As Daty2StrEnum) As String
            Return Data.ToString("dd.MM.yyyy")
        End Function

        ''' <summary>The named child element; Nothing when the node or the child is missing.</summary>
        Public Function FindDataSubXml(ByVal Wezel As XmlNode, ByVal Nazwa As String) As XmlNode
            If Wezel Is Nothing Then Return Nothing
            Return Wezel.Item(Nazwa)
        End Function

        Public Function FindDataXml(ByVal Wezel As XmlNode, ByVal Nazwa As String) As String
            Dim Pod As XmlNode = FindDataSubXml(Wezel, Nazwa)
            Return If(Pod Is Nothing, "", Pod.InnerText)
        End Function

        Public Function FindDataXmlAttribute(ByVal Wezel As XmlNode, ByVal Nazwa As String) As String
            If Wezel Is Nothing OrElse Wezel.Attributes Is Nothing OrElse Wezel.Attributes(Nazwa) Is Nothing Then Return ""
            Return Wezel.Attributes(Nazwa).Value
        End Function

        ''' <summary>
        ''' Parses the child's text into Wynik; Wynik stays as it was when the child is missing or
        ''' holds no date.
        ''' </summary>
        Public Sub FindDataXmlType(ByVal Wezel As XmlNode, ByVal Nazwa As String, ByRef Wynik As Date, ByVal Rodzaj As Str2DateEnum)
            Dim Tekst As String = FindDataXml(Wezel, Nazwa)
            Dim Data As Date = Str2Date(Tekst, Rodzaj)
            If Data <> #1/1/1900# Then Wynik = Data
        End Sub

    End Module

End Namespace
