' Zadanie 1: start programu (okno połączenia -> licencja/okres próbny -> logowanie GT -> Sfera -> ustawienia
' pierwszego uruchomienia -> tabela logu i widok wydruku -> okno główne).
Public Class StartTests
    ''' <summary>
    ''' Expected only on the first start in a database; the second start must show Proba instead.
    ''' </summary>
    Private Const Aktywacja As String = "Aktywowano czasową wersję próbną programu"
    Private Const Proba As String = "Uruchomiono wersję testową programu."

    <Fact>
    Public Sub PierwszyIDrugiStart()
        ' Recreated database, so the first start finds no settings; the connection string is
        ' reused after closing to check what that start wrote.
        Dim pol As String = NowaBaza("test_start")
        Using odp As New Odpowiedzi With {.Baza = "test_start"}
            ' Odpowiedzi answers "Anuluj" in fm_konfiguracja by default, yet the settings below
            ' are still expected in the database.
            Dim fm As Form1 = StartProgramu(odp)
            Assert.True(PrgInit, String.Join(" | ", odp.Okna))
            Assert.Equal("Zalogowano: Szef", Pole(fm, "lb_status").Text)
            Assert.Contains(odp.Komunikaty, Function(k) k.Contains(Aktywacja))
            Assert.Contains(odp.Komunikaty, Function(k) k.Contains("Proszę przeprowadzić konfigurację programu"))
            Assert.Contains(odp.Okna, Function(o) o.StartsWith("fm_konfiguracja:"))
        End Using
        ZamknijProgram()

        ' The queries succeed only if the start created these tables; they must stay empty.
        Assert.Equal(0, CInt(Wartosc(pol, "SELECT COUNT(*) FROM dbo.ralsaza_LogKomunikacji")))
        Assert.Equal(0, CInt(Wartosc(pol, "SELECT COUNT(*) FROM dbo.ralsaza_KFSzbiorcze")))
        Using c As New SqlConnection(pol)
            c.Open()
            Dim konf As New Konfiguracja_RALSAZA(c, 1, Form1.ProgramNumer, Nothing)
            Assert.True(konf.ConfigurationExists(Nothing))
            Assert.Equal(139, konf.VInt8)
            Assert.Equal(-10000, konf.VInt6)
        End Using

        ' Drugie uruchomienie: tekst okresu próbnego zamiast aktywacji.
        Using odp As New Odpowiedzi With {.Baza = "test_start"}
            ' The database is not recreated, so the trial is already active and Proba replaces the
            ' activation text.
            Dim fm As Form1 = StartProgramu(odp)
            Assert.True(PrgInit, String.Join(" | ", odp.Okna))
            Assert.Equal("Zalogowano: Szef", Pole(fm, "lb_status").Text)
            Assert.Contains(odp.Komunikaty, Function(k) k.Contains(Proba))
            Assert.DoesNotContain(odp.Komunikaty, Function(k) k.Contains(Aktywacja))
        End Using
        ZamknijProgram()
    End Sub

    ' Złe hasło GT: Sfera się nie uruchamia, program pokazuje błąd i woła End (Form1.WyborBazy); test przerywa program
    ' przy tym komunikacie, przed End.
    <Fact>
    Public Sub ZleHasloGT()
        Using odp As New Odpowiedzi With {.HasloGT = "zle"}
            ' A message containing this text makes Odpowiedzi throw Przerwanie out of the modal
            ' loop, before End would end the test process.
            odp.Przerwij.Add("Błąd Sfery")
            Dim ex As Przerwanie = Assert.Throws(Of Przerwanie)(Sub() StartProgramu(odp))
            Assert.Equal("Błąd Sfery uruchomienia Insert GT", ex.Message)
            Assert.False(PrgInit)
            Assert.DoesNotContain(odp.Okna, Function(o) o.StartsWith("fm_konfiguracja:"))
        End Using
        ' Also clears the message-loop context left behind by Przerwanie.
        ZamknijProgram()
    End Sub
End Class
