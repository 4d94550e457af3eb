Imports System.Reflection

''' <summary>
''' Program uruchomiony tak jak z README: Form1 pokazane, Form1_Shown prowadzi przez okno połączenia
''' i logowanie GT (wypełniane tu przez timer), sprawdza licencję i wywołuje InitForm. Baza testów:
''' zmienna MELREDEX_TEST_DB (domyślnie GT_DEMO) na stand-inie stubs/sqlserver.
''' </summary>
Public Class ProgramFixture
    Implements IDisposable

    ''' <summary>
    ''' Okno is the single Form1 instance that every test in the collection drives.
    ''' </summary>
    Public ReadOnly Okno As Form1
    Public Shared ReadOnly BazaTestow As String = If(Environment.GetEnvironmentVariable("MELREDEX_TEST_DB"), "GT_DEMO")
    ''' <summary>
    ''' This connection string is used for direct SQL in the tests, separate from the form's own
    ''' connection.
    ''' </summary>
    Public Shared ReadOnly Polaczenie As String = "Data Source=127.0.0.1;Initial Catalog=" & BazaTestow & ";User ID=sa;Password=Demo123!"
    ''' <summary>Katalog eksportu testów (w rejestrze jako katalog programu).</summary>
    Public Shared ReadOnly Katalog As String = IO.Path.Combine(IO.Path.GetTempPath(), "melredex_testy")

    ''' <summary>
    ''' The registry and configuration must be prepared before Form1 exists, since startup reads
    ''' them. The timer starts before Show because the connection and login dialogs shown during
    ''' startup run their own modal loops, which still dispatch the Tick events that fill them in.
    ''' The return value of Czekaj is ignored; StartTests checks the status text.
    ''' </summary>
    Public Sub New()
        UstawStanPoczatkowy()
        Okno = New Form1()
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, AddressOf Logowanie
            t.Start()
            Okno.Show()
            Czekaj(Function() Okno.lb_status.Text = "Zalogowano", 60)
        End Using
    End Sub

    ''' <summary>
    ''' Stan jak po zapisaniu konfiguracji z włączonymi wszystkimi formatami: konfiguracja stanowiska 0,
    ''' pusty log eksportu, okres "ostatnie 30 dni" i katalog eksportu w rejestrze.
    ''' </summary>
    Private Shared Sub UstawStanPoczatkowy()
        IO.Directory.CreateDirectory(Katalog)
        Form1.SetRegData(Form1.LRegNameOkres, CInt(enumWyborDatyOkresy.Ostatnie30Dni))
        Form1.SetRegData(Form1.LRegNameDir, Katalog)
        Using c As New SqlClient.SqlConnection(Polaczenie)
            c.Open()
            Dim k As New Konfiguracja_RALSAZA(c, 0, Form1.ProgramNumer, Nothing)
            ' VMoney4 is set to the running version, so the stored and running versions match when
            ' the fixture starts.
            k.VBool1 = True : k.VBool2 = True : k.VBool3 = True : k.VBool4 = True : k.VBool5 = False : k.VBool6 = True : k.VBool7 = True
            k.VStr1 = "" : k.VStr2 = "DOSTAWCA1" : k.VStr3 = "5900000000001" : k.VStr4 = "1" : k.VStr5 = ""
            k.VInt1 = 1 : k.VInt2 = 1 : k.VInt3 = 0 : k.VInt4 = 4 : k.VInt5 = 0 : k.VInt6 = 0 : k.VInt7 = -1 : k.VInt8 = -1 : k.VInt9 = 31 : k.VInt10 = 0
            k.VMoney1 = 1 : k.VMoney2 = 100001 : k.VMoney3 = -1 : k.VMoney4 = Form1.Reg_Proj_Wersja_Int
            k.WriteConfig(Nothing)
            ' The export log starts empty for the first test.
            sql_Exec(c, True, "DELETE FROM dbo.ralsaza_LogWysylki", Nothing, Nothing, Nothing, 30)
        End Using
    End Sub

    Private Sub Logowanie(sender As Object, e As EventArgs)
        ' OpenForms is copied first because clicking OK closes a dialog and would change the
        ' collection during the loop.
        For Each f As Form In New ArrayList(Application.OpenForms)
            ' Each tick fills whichever dialog is currently visible, so the connection dialog and
            ' then the login dialog are handled on later ticks.
            If TypeOf f Is fm_konfiguracja_bazy AndAlso f.Visible Then
                Pole(Of TextBox)(f, "tx_Serwer").Text = "127.0.0.1"
                Pole(Of TextBox)(f, "tx_Baza").Text = BazaTestow
                Pole(Of TextBox)(f, "tx_Login").Text = "sa"
                Pole(Of TextBox)(f, "tx_Haslo").Text = "Demo123!"
                Pole(Of Button)(f, "bt_OK").PerformClick()
            ElseIf TypeOf f Is GT_Login AndAlso f.Visible Then
                Pole(Of TextBox)(f, "tx_Haslo").Text = "demo"
                Pole(Of Button)(f, "bt_OK").PerformClick()
            End If
        Next
    End Sub

    ''' <summary>Prywatne pole obiektu (kontrolka okna; pole WithEvents VB ma nazwę z podkreśleniem).</summary>
    Public Shared Function Pole(Of T)(obj As Object, nazwa As String) As T
        Const Flagi As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        ' The exact field name is tried first, then the underscore-prefixed one. If neither
        ' exists, f is Nothing and GetValue throws.
        Dim f As FieldInfo = If(obj.GetType().GetField(nazwa, Flagi), obj.GetType().GetField("_" & nazwa, Flagi))
        Return CType(f.GetValue(obj), T)
    End Function

    ''' <summary>Wywołuje prywatną metodę Form1 (procedurę obsługi zdarzenia).</summary>
    Public Function Wywolaj(nazwa As String, ParamArray argumenty() As Object) As Object
        ' The arguments are passed as the method's parameters. An exception raised inside arrives
        ' wrapped in TargetInvocationException, and a Sub returns Nothing.
        Return GetType(Form1).GetMethod(nazwa, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(Okno, argumenty)
    End Function

    ''' <summary>Siatka dokumentów okna głównego.</summary>
    Public ReadOnly Property Siatka As DataGridView
        Get
            Return Pole(Of DataGridView)(Okno, "dgv_dok")
        End Get
    End Property

    ''' <summary>Przetwarza komunikaty okien, aż warunek będzie spełniony (najwyżej podaną liczbę sekund).</summary>
    Public Shared Function Czekaj(warunek As Func(Of Boolean), sekundy As Integer) As Boolean
        Dim koniec As Date = Date.Now.AddSeconds(sekundy)
        ' DoEvents keeps the UI thread processing messages, so the form and its timers make
        ' progress while the test waits. The condition is checked once more after the time runs
        ' out.
        While Not warunek() AndAlso Date.Now < koniec
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return warunek()
    End Function

    ''' <summary>
    ''' Wykonuje akcję, a każde okno komunikatu (MsgBox, MessageBox) pokazane w niej zamyka przyciskiem o
    ''' podanym tekście (np. "Yes"; pusty: Close). Zwraca teksty zamkniętych komunikatów.
    ''' </summary>
    Public Shared Function Komunikaty(akcja As Action, Optional przycisk As String = "") As List(Of String)
        Dim teksty As New List(Of String)
        Dim zamkniete As New HashSet(Of Form)
        Using t As New Timer With {.Interval = 150}
            ' The timer fires while akcja is blocked inside a modal message box, because that loop
            ' keeps dispatching messages.
            AddHandler t.Tick, Sub()
                                   For Each f As Form In New ArrayList(Application.OpenForms)
                                       ' zamkniete.Add returns False for a box already handled, so
                                       ' a box that is still closing is neither counted nor
                                       ' clicked twice.
                                       If f.GetType().Name.Contains("MessageBox") AndAlso f.Visible AndAlso zamkniete.Add(f) Then
                                           teksty.Add(String.Join(" ", Napisy(f)))
                                           Dim bt As Button = Nothing
                                           For Each c As Control In Kontrolki(f)
                                               ' The "&" accelerator marker is removed before
                                               ' comparing button text, so "&Yes" matches "Yes". An
                                               ' empty przycisk matches no button, and the box is
                                               ' closed instead.
                                               If TypeOf c Is Button AndAlso przycisk <> "" AndAlso c.Text.Replace("&", "") = przycisk Then bt = CType(c, Button)
                                           Next
                                           If bt IsNot Nothing Then bt.PerformClick() Else f.Close()
                                       End If
                                   Next
                               End Sub
            t.Start()
            akcja()
        End Using
        Return teksty
    End Function

    ''' <summary>
    ''' The walk is depth-first and yields each control before its children.
    ''' </summary>
    Private Shared Iterator Function Kontrolki(c As Control) As IEnumerable(Of Control)
        For Each k As Control In c.Controls
            Yield k
            For Each d In Kontrolki(k)
                Yield d
            Next
        Next
    End Function

    Private Shared Function Napisy(f As Form) As List(Of String)
        Dim l As New List(Of String) From {f.Text}
        ' Private string fields are collected as well as control texts, so message text held in a
        ' field is also captured.
        For Each p As FieldInfo In f.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance)
            If p.FieldType Is GetType(String) Then l.Add(CStr(p.GetValue(f)))
        Next
        For Each c In Kontrolki(f)
            l.Add(c.Text)
        Next
        Return l
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Okno.Dispose()
    End Sub
End Class

''' <summary>
''' xUnit builds one ProgramFixture for all classes marked Collection("Program") and does not run
''' those classes in parallel.
''' </summary>
<CollectionDefinition("Program")>
Public Class ProgramKolekcja
    Implements ICollectionFixture(Of ProgramFixture)
End Class
