Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs every test on one UI thread (the program's default form instances belong to the thread
''' that made them) and answers the modal windows the program opens, in order.
''' </summary>
Friend Module Ui
    Private ReadOnly Kolejka As New BlockingCollection(Of Action)
    Private ReadOnly Odpowiedzi As New List(Of Action(Of Form))
    Friend ReadOnly Komunikaty As New List(Of String)
    Private WithEvents Zegar As System.Windows.Forms.Timer

    Sub New()
        Dim Watek As New Thread(Sub()
                                    Zegar = New System.Windows.Forms.Timer With {.Interval = 150}
                                    Zegar.Start()
                                    For Each Zadanie In Kolejka.GetConsumingEnumerable()
                                        Zadanie()
                                    Next
                                End Sub) With {.IsBackground = True}
        Watek.SetApartmentState(ApartmentState.STA)
        Watek.Start()
    End Sub

    ''' <summary>Runs the body on the UI thread; each modal window that opens meanwhile gets the next answer.</summary>
    Friend Sub Uruchom(Cialo As Action, ParamArray Answers() As Action(Of Form))
        Dim Blad As Exception = Nothing
        Dim Gotowe As New ManualResetEventSlim()
        Kolejka.Add(Sub()
                        Odpowiedzi.Clear() : Komunikaty.Clear()
                        Odpowiedzi.AddRange(Answers)
                        Try
                            Cialo()
                        Catch ex As Exception
                            Blad = ex
                        End Try
                        Gotowe.Set()
                    End Sub)
        Gotowe.Wait()
        If Blad IsNot Nothing Then Throw New Exception(Blad.Message, Blad)
    End Sub

    ''' <summary>The program's own Form1, as the compiler's Main makes it, shown with its DEMO message answered.</summary>
    Friend Function Okno() As lorvovia.Form1
        Dim f = lorvovia.My.MyProject.Forms.Form1
        If Not f.Visible Then
            Odpowiedzi.Insert(0, Wynik(DialogResult.OK))
            f.Show()
            Application.DoEvents()
        End If
        Return f
    End Function

    Friend Function Wynik(R As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = R
    End Function

    Private Sub Zegar_Tick(sender As Object, e As EventArgs) Handles Zegar.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal AndAlso f.Visible AndAlso f.Tag Is Nothing Then
                f.Tag = "odpowiedziano"
                Dim Tekst = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If Tekst IsNot Nothing Then Komunikaty.Add(CStr(Tekst.GetValue(f)))
                Dim Odp = If(Odpowiedzi.Count > 0, Odpowiedzi(0), Wynik(DialogResult.Cancel))
                If Odpowiedzi.Count > 0 Then Odpowiedzi.RemoveAt(0)
                f.BeginInvoke(New Action(Sub() Odp(f)))
                Return
            End If
            Dim Log = TryCast(f, lorvovia.LogResult)
            If Log IsNot Nothing AndAlso Log.bt_zamknij.Visible Then Log.bt_zamknij.PerformClick()
        Next
    End Sub

    ''' <summary>Reads a private field of the program's object.</summary>
    Friend Function Pole(Obiekt As Object, Nazwa As String) As Object
        Dim Typ = Obiekt.GetType()
        Do While Typ.GetField(Nazwa, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance) Is Nothing
            Typ = Typ.BaseType
        Loop
        Return Typ.GetField(Nazwa, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(Obiekt)
    End Function

    ''' <summary>The text of the tip last shown by the ToolTip.</summary>
    Friend Function Dymek(Tip As ToolTip) As String
        Return CType(Pole(Tip, "tooltip_window"), Control).Text
    End Function

    Friend Function Dane(Nazwa As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", Nazwa)
    End Function

    Friend Function CzytajEpp(Plik As String) As String
        Return File.ReadAllText(Plik, Text.Encoding.GetEncoding(1250))
    End Function
End Module
