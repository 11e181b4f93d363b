''' <summary>
''' STAND-IN for the licence service, which can't be had here. It always refuses: no licence is
''' ever found, Form1's licence fields stay as they are (Demo, "Wersja Demonstracyjna") and the
''' program goes on in its own demo mode.
''' </summary>
Public Class RALSAZALicense

    Public Sub New(ByVal NumerProgramu As Byte, ByVal MinWersja As Integer, ByVal Parametr1 As Object, ByVal Parametr2 As Object, ByVal NumerLicencji As Integer)
    End Sub

    ''' <summary>Finds no licence and changes nothing; True lets the program go on in demo mode.</summary>
    Public Function ReadLicense(ByVal Klucz As String, ByVal Pytaj As Boolean) As Boolean
        Return True
    End Function

End Class
