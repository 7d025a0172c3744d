' Pomocnik testów: świeża baza GT, odpowiedzi na okna modalne (zegar w wątku testu; pętle okien modalnych
' go obsługują), start programu przez Form1.
Imports System.IO
Imports System.Reflection

' Form1 trzyma stan we wspólnych (Shared) polach: testy nie biegną równolegle.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Odpowiada na ostatnie widoczne okno modalne do Dispose; ponawia co 2 s, po 15 s je zamyka.
Public Class Odpowiedzi
    Implements IDisposable

    ' fm_konfiguracja_bazy
    Public Serwer As String = "127.0.0.1,1433", LoginSQL As String = "sa", HasloSQL As String = "Sa_12345", Baza As String = "gt_firma"
    ' GT_Login
    Public UzytkownikGT As String = "Szef", HasloGT As String = "szef"
    ' fm_konfiguracja: "Anuluj" albo "Zapisz"
    Public Konfiguracja As String = "Anuluj"
    ' Przycisk komunikatu (MsgBox, FlexibleMessageBox) wg tekstu, np. "Tak", "Nie"; Nothing: OK albo Tak.
    Public Przycisk As Func(Of String, String) = Function(t) Nothing
    ' Inne okna (np. listy wyboru): obsługa testu (True: obsłużone).
    Public Inne As Func(Of Form, Boolean) = Function(f) False
    ' Fragmenty komunikatów, przy których rzuca Przerwanie: wyjątek wychodzi z pętli okna do testu, przed End
    ' programu (kończy proces).
    Public ReadOnly Przerwij As New List(Of String)
    ' Widziane komunikaty i okna ("Typ: tytuł"), w kolejności.
    Public ReadOnly Komunikaty As New List(Of String), Okna As New List(Of String)

    Private ReadOnly Zegar As New Timer With {.Interval = 100}
    Private ReadOnly Tykniecia As New Dictionary(Of Form, Integer)

    Public Sub New()
        AddHandler Zegar.Tick, AddressOf Tyk
        Zegar.Start()
    End Sub

    Private Sub Tyk(sender As Object, e As EventArgs)
        Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) Not x.IsDisposed AndAlso x.Visible AndAlso x.Modal)
        If f Is Nothing Then Exit Sub
        Dim n As Integer
        Tykniecia.TryGetValue(f, n)
        Tykniecia(f) = n + 1
        Dim Typ As String = f.GetType().Name
        If n = 0 Then Okna.Add(Typ & ": " & f.Text)
        If n = 0 AndAlso Not {"fm_konfiguracja_bazy", "GT_Login", "fm_konfiguracja"}.Contains(Typ) Then Komunikaty.Add(TekstOkna(f))
        If n >= 150 Then f.Close() : Exit Sub
        If n Mod 20 <> 0 Then Exit Sub
        Select Case Typ
            Case "fm_konfiguracja_bazy"
                Pole(f, "tx_Serwer").Text = Serwer
                Pole(f, "tx_Login").Text = LoginSQL
                Pole(f, "tx_Haslo").Text = HasloSQL
                Pole(f, "cb_Baza").Text = Baza
                Klik(f, "OK")
            Case "GT_Login"
                Dim cb As ComboBox = Pole(f, "cb_Uzytkownik")
                cb.SelectedIndex = cb.FindString(UzytkownikGT & " - ")
                Pole(f, "tx_Haslo").Text = HasloGT
                Klik(f, "Zaloguj")
            Case "fm_konfiguracja"
                Klik(f, Konfiguracja)
            Case Else
                If Inne(f) Then Exit Sub
                Dim tekst As String = TekstOkna(f)
                If Przerwij.Any(Function(x) tekst.Contains(x)) Then Throw New Przerwanie(tekst)
                Dim p As String = Przycisk(tekst)
                If Not If(p Is Nothing, Klik(f, "OK") OrElse Klik(f, "Tak"), Klik(f, p)) Then f.Close()
        End Select
    End Sub

    ' Tekst komunikatu: MessageBox Mono (msgbox_text), FlexibleMessageBox (RichTextBox), etykiet.
    Public Shared Function TekstOkna(f As Form) As String
        Dim p As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        If p IsNot Nothing Then Return CStr(p.GetValue(f))
        Return String.Join(vbCrLf, Kontrolki(f).Where(Function(c) TypeOf c Is RichTextBox OrElse TypeOf c Is Label).Select(Function(c) c.Text))
    End Function

    ' Klika przycisk o tym tekście (bez "&"; MessageBox Mono: Yes, No, Cancel).
    Public Shared Function Klik(f As Form, tekst As String) As Boolean
        Dim t As String() = {tekst, If(tekst = "Tak", "Yes", If(tekst = "Nie", "No", If(tekst = "Anuluj", "Cancel", tekst)))}
        Dim b As Button = Kontrolki(f).OfType(Of Button)().FirstOrDefault(Function(x) t.Contains(x.Text.Replace("&", "")))
        If b IsNot Nothing Then b.PerformClick()
        Return b IsNot Nothing
    End Function

    Public Shared Function Kontrolki(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Kontrolki(x)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Zegar.Dispose()
    End Sub
End Class

' Przy komunikacie z listy Przerwij; Message: jego tekst.
Public Class Przerwanie
    Inherits Exception
    Public Sub New(tekst As String)
        MyBase.New(tekst)
    End Sub
End Class

Public Module Uruchomienie
    Public Const Wszystko As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static

    ' Katalog programu i testów (CodeBase: xunit kopiuje zestawy gdzie indziej); nad nim repozytorium.
    Public ReadOnly KatalogProgramu As String = Path.GetDirectoryName(New Uri(GetType(Form1).Assembly.CodeBase).LocalPath)
    Public Function KatalogRepo() As String
        Dim d As New DirectoryInfo(KatalogProgramu)
        While Not File.Exists(Path.Combine(d.FullName, "stubs/SqlServer/newdb.sh"))
            d = d.Parent
        End While
        Return d.FullName
    End Function

    ' Tworzy od nowa bazę GT (newdb.sh); zwraca parametry połączenia z nią.
    Public Function NowaBaza(nazwa As String) As String
        Dim si As New ProcessStartInfo("bash", "stubs/SqlServer/newdb.sh " & nazwa) With {
            .WorkingDirectory = KatalogRepo(), .UseShellExecute = False, .RedirectStandardError = True}
        Using p As Process = Process.Start(si)
            Dim bledy As String = p.StandardError.ReadToEnd()
            p.WaitForExit()
            Assert.True(p.ExitCode = 0, "newdb.sh " & nazwa & ": " & bledy)
        End Using
        Return "Data Source=127.0.0.1,1433;Initial Catalog=" & nazwa & ";User ID=sa;Password=Sa_12345"
    End Function

    ' Pole lub właściwość, także prywatne (obiekt może być typem: Shared).
    Public Function Pole(obiekt As Object, nazwa As String) As Object
        Dim t As Type = If(TypeOf obiekt Is Type, obiekt, obiekt.GetType())
        If TypeOf obiekt Is Type Then obiekt = Nothing
        Dim w As PropertyInfo = t.GetProperty(nazwa, Wszystko)
        Return If(w IsNot Nothing, w.GetValue(obiekt), t.GetField(nazwa, Wszystko).GetValue(obiekt))
    End Function

    Public Sub UstawPole(obiekt As Object, nazwa As String, wartosc As Object)
        Dim t As Type = If(TypeOf obiekt Is Type, obiekt, obiekt.GetType())
        If TypeOf obiekt Is Type Then obiekt = Nothing
        If t.GetProperty(nazwa, Wszystko) IsNot Nothing Then t.GetProperty(nazwa, Wszystko).SetValue(obiekt, wartosc) Else t.GetField(nazwa, Wszystko).SetValue(obiekt, wartosc)
    End Sub

    ' Wywołuje metodę, także prywatną (obiekt może być typem: Shared); przepuszcza jej wyjątek.
    Public Function Wywolaj(obiekt As Object, nazwa As String, ParamArray arg() As Object) As Object
        Dim t As Type = If(TypeOf obiekt Is Type, obiekt, obiekt.GetType())
        If TypeOf obiekt Is Type Then obiekt = Nothing
        Try
            Return t.GetMethods(Wszystko).Single(Function(x) x.Name = nazwa AndAlso x.GetParameters().Length = arg.Length).Invoke(obiekt, arg)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Throw
        End Try
    End Function

    ' My.Forms programu: Form1 to domyślna instancja (inne okna jej używają).
    Public Function MyForms() As Object
        Return Pole(GetType(Form1).Assembly.GetType("KorektyZbiorczeSGT.My.MyProject"), "Forms")
    End Function

    Public Function PrgInit() As Boolean
        Return CBool(Pole(GetType(Form1), "PrgInit"))
    End Function

    ' Start jak w nowym procesie: wspólne pola Form1 od nowa, My.MyApplication.New, nowa domyślna instancja,
    ' Show (Form1_Load), to co Form1_Shown (bez jego End po błędzie). Okna modalne: odp. Gotowy, gdy PrgInit.
    Public Function StartProgramu(odp As Odpowiedzi) As Form1
        ZamknijProgram()
        GetType(Form1).TypeInitializer.Invoke(Nothing, Nothing)
        Activator.CreateInstance(GetType(Form1).Assembly.GetType("KorektyZbiorczeSGT.My.MyApplication"), True) ' np. kultura pl-PL
        Dim fm As Form1 = Pole(MyForms(), "Form1")
        RemoveHandler fm.Shown, CType([Delegate].CreateDelegate(GetType(EventHandler), fm, GetType(Form1).GetMethod("Form1_Shown", Wszystko)), EventHandler)
        fm.Show()
        Form1.StartowyDir = KatalogProgramu ' Form1_Load bierze go z wiersza poleceń (tu testhost)
        fm.Activate() : fm.Refresh() : Application.DoEvents()
        If CBool(Wywolaj(fm, "LoadImagesFlagaStatus")) Then Wywolaj(fm, "WyborBazy", False)
        Application.DoEvents()
        Return fm
    End Function

    ' Zamyka Form1 (Form1_close kończy Sferę) i zwalnia okna.
    Public Sub ZamknijProgram()
        Dim fm As Form1 = Pole(MyForms(), "m_Form1")
        If fm IsNot Nothing AndAlso Not fm.IsDisposed Then fm.Close()
        UstawPole(MyForms(), "Form1", Nothing)
        ' Kontekst pętli okna przerwanej Przerwaniem.
        Dim w As Object = Pole(GetType(Application).GetNestedType("MWFThread", Wszystko), "Current")
        UstawPole(w, "Context", Nothing) : UstawPole(w, "MessageLoop", False)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Dispose()
        Next
        Application.DoEvents()
    End Sub

    ' Jedna wartość z bazy (parametry @p0, @p1...).
    Public Function Wartosc(polaczenie As String, sql As String, ParamArray p() As Object) As Object
        Using c As New SqlConnection(polaczenie), k As New SqlCommand(sql, c)
            For i As Integer = 0 To p.Length - 1 : k.Parameters.AddWithValue("@p" & i, p(i)) : Next
            c.Open()
            Return k.ExecuteScalar()
        End Using
    End Function
End Module
