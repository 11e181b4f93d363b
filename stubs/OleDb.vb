Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' STAND-IN for the Jet OLE DB dBASE III provider, which Mono doesn't implement: the folder
    ''' named by Data Source in the connection string is the database, each .dbf file in it a table.
    ''' </summary>
    Public Class OleDbConnection
        Inherits Component

        Public Property ConnectionString As String = ""

        Friend ReadOnly Property Folder As String
            Get
                Return Regex.Match(ConnectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value
            End Get
        End Property

        Public Sub Open()
            If Not Directory.Exists(Folder) Then Throw New DirectoryNotFoundException("Nie znaleziono katalogu: " & Folder)
        End Sub

        Public Sub Close()
        End Sub
    End Class

    ''' <summary>STAND-IN: a SELECT * FROM [file] on the stand-in connection.</summary>
    Public Class OleDbCommand
        Inherits Component

        Public Property CommandText As String
        Public Property Connection As OleDbConnection

        Public Sub New(ByVal Zapytanie As String, ByVal Polaczenie As OleDbConnection)
            CommandText = Zapytanie
            Connection = Polaczenie
        End Sub
    End Class

    ''' <summary>
    ''' STAND-IN: Fill reads the dBASE III file named by the SELECT into the table, one column per
    ''' field: character fields as text decoded from the OEM code page (DBNull when blank),
    ''' numeric fields as Double, date fields as DateTime (DBNull when blank); deleted records are
    ''' left out.
    ''' </summary>
    Public Class OleDbDataAdapter
        Inherits Component

        Public Property SelectCommand As OleDbCommand

        Public Function Fill(ByVal Tabela As DataTable) As Integer
            Dim Plik As String = Regex.Match(SelectCommand.CommandText, "\[([^\]]+)\]").Groups(1).Value
            Dim Dane As Byte() = File.ReadAllBytes(Path.Combine(SelectCommand.Connection.Folder, Plik))
            Dim Oem As Encoding = Encoding.GetEncoding(CultureInfo.CurrentCulture.TextInfo.OEMCodePage)
            Dim LiczbaRekordow As Integer = BitConverter.ToInt32(Dane, 4)
            Dim DlugoscNaglowka As Integer = BitConverter.ToInt16(Dane, 8)
            Dim DlugoscRekordu As Integer = BitConverter.ToInt16(Dane, 10)
            Dim Pola As New List(Of Tuple(Of String, Char, Integer))

            Dim Poz As Integer = 32
            Do While Dane(Poz) <> &HD
                Dim Nazwa As String = Encoding.ASCII.GetString(Dane, Poz, 11).Split(ChrW(0))(0)
                Dim Typ As Char = ChrW(Dane(Poz + 11))
                Pola.Add(Tuple.Create(Nazwa, Typ, CInt(Dane(Poz + 16))))
                Tabela.Columns.Add(Nazwa, If(Typ = "N"c OrElse Typ = "F"c, GetType(Double), If(Typ = "D"c, GetType(Date), GetType(String))))
                Poz += 32
            Loop

            For r As Integer = 0 To LiczbaRekordow - 1
                Poz = DlugoscNaglowka + r * DlugoscRekordu
                If Dane(Poz) = AscW("*"c) Then Continue For
                Poz += 1
                Dim Wiersz As DataRow = Tabela.NewRow()
                For Each Pole In Pola
                    Dim Tekst As String = Oem.GetString(Dane, Poz, Pole.Item3).TrimEnd(" "c, ChrW(0))
                    Poz += Pole.Item3
                    If Tekst.Trim.Length = 0 Then Continue For
                    Select Case Pole.Item2
                        Case "N"c, "F"c
                            Wiersz(Pole.Item1) = Double.Parse(Tekst.Trim, CultureInfo.InvariantCulture)
                        Case "D"c
                            Wiersz(Pole.Item1) = Date.ParseExact(Tekst, "yyyyMMdd", CultureInfo.InvariantCulture)
                        Case Else
                            Wiersz(Pole.Item1) = Tekst
                    End Select
                Next
                Tabela.Rows.Add(Wiersz)
            Next
            Return Tabela.Rows.Count
        End Function
    End Class

End Namespace
