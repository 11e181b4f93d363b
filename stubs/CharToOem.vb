Imports System.Globalization
Imports System.Text

''' <summary>
''' STAND-IN for user32's CharToOemA, which can't be had here: the text converted from the
''' culture's ANSI code page to its OEM code page, as the Windows call does through its ANSI
''' string marshalling (Asc of each character of the result then gives the OEM byte).
''' </summary>
Public Module User32
    Public Function CharToOem(ByVal lpszSrc As String, ByRef lpszDst As String) As Integer
        Dim Kultura As TextInfo = CultureInfo.CurrentCulture.TextInfo
        lpszDst = Encoding.GetEncoding(Kultura.ANSICodePage).GetString(Encoding.GetEncoding(Kultura.OEMCodePage).GetBytes(lpszSrc))
        Return 1
    End Function
End Module
