Imports System.Net
Imports System.Xml

''' <summary>
''' Checks for a newer program version. The XML file at the URL lists the programs and their
''' current version numbers (the same numbering as Reg_Proj_Wersja_Int: 123 is "1.23"):
'''   &lt;Programy&gt;
'''     &lt;Program Nazwa="KFSZbiorczeSGT" Wersja="123" /&gt;
'''   &lt;/Programy&gt;
''' No answer from the URL is no error: the check just finds nothing.
''' </summary>
Public Class UpdateProgramVersion
    Private LUrl As String
    Private LNazwaXml As String
    Private LWersja As Integer
    Private LSprawdzajPrzyStarcie As Boolean = False
    Private LPic As PictureBox = Nothing
    Private LStatus As ToolStripStatusLabel = Nothing

    Public Sub New(Url As String, NazwaXml As String, WersjaProgramu As Integer)
        LUrl = Url
        LNazwaXml = NazwaXml
        LWersja = WersjaProgramu
    End Sub

    ''' <summary>
    ''' Sets the URL, the program's name in the XML and its version; adds the check to the Help menu
    ''' and makes a click on PicNowaWersja run it. SprawdzajPrzyStarcie lets SetUpPictureNewVersion
    ''' check in the background.
    ''' </summary>
    Public Sub Init(Url As String, NazwaXml As String, IleDni As Integer, SprawdzajPrzyStarcie As Boolean, MenuPomoc As ToolStripMenuItem,
                    Postep As ToolStripProgressBar, PicNowaWersja As PictureBox, LbStatus As ToolStripStatusLabel, WersjaUprawnien As Integer,
                    WersjaProgramu As Integer, NazwaProgramuGT As String, Licencja As RALSAZALicense)
        LUrl = If(Environment.GetEnvironmentVariable("KOREKTY_UPDATE_URL"), Url) ' ustawienie: adres serwera aktualizacji do prób i testów
        LNazwaXml = NazwaXml
        LWersja = WersjaProgramu
        LSprawdzajPrzyStarcie = SprawdzajPrzyStarcie
        LStatus = LbStatus
        LPic = PicNowaWersja
        If LPic IsNot Nothing Then
            LPic.Cursor = Cursors.Hand
            AddHandler LPic.Click, Sub() SzukajInternetWersjaNet()
        End If
        If MenuPomoc IsNot Nothing Then
            MenuPomoc.DropDownItems.Add(New ToolStripMenuItem("Sprawdź dostępność nowej wersji", Nothing, Sub() SzukajInternetWersjaNet()))
        End If
    End Sub

    ''' <summary>
    ''' The version number of program LNazwaXml in the XML at LUrl; -1 when there is no answer or no
    ''' such entry.
    ''' </summary>
    Private Function PobierzWersje() As Integer
        Try
            Dim Zadanie As HttpWebRequest = CType(WebRequest.Create(LUrl), HttpWebRequest)
            Zadanie.Timeout = 5000
            Zadanie.ReadWriteTimeout = 5000
            Using Odp As WebResponse = Zadanie.GetResponse(), St As IO.Stream = Odp.GetResponseStream()
                Dim Xml As New XmlDocument
                Xml.Load(St)
                For Each Program As XmlElement In Xml.SelectNodes("/Programy/Program")
                    Dim w As Integer
                    If String.Equals(Program.GetAttribute("Nazwa"), LNazwaXml, StringComparison.OrdinalIgnoreCase) AndAlso
                        Integer.TryParse(Program.GetAttribute("Wersja"), w) Then Return w
                Next
            End Using
        Catch ex As Exception
        End Try
        Return -1
    End Function

    Private Shared Function WersjaTekst(Wersja As Integer) As String
        Return (Wersja \ 100).ToString() & "." & (Wersja Mod 100).ToString("00")
    End Function

    ''' <summary>
    ''' Checks in the background and shows the picture (on the UI thread) when a newer version exists.
    ''' </summary>
    Public Sub SetUpPictureNewVersion()
        If LPic Is Nothing OrElse Not LSprawdzajPrzyStarcie OrElse String.IsNullOrEmpty(LUrl) Then Exit Sub
        Dim Watek As New Threading.Thread(
            Sub()
                If PobierzWersje() > LWersja Then
                    Try
                        LPic.BeginInvoke(New MethodInvoker(Sub() LPic.Visible = True))
                    Catch ex As Exception
                    End Try
                End If
            End Sub)
        Watek.IsBackground = True
        Watek.Start()
    End Sub

    ''' <summary>
    ''' Checks now and tells the user what it found.
    ''' </summary>
    Public Sub SzukajInternetWersjaNet()
        Dim StatusTekst As String = If(LStatus IsNot Nothing, LStatus.Text, "")
        If LStatus IsNot Nothing Then LStatus.Text = "Sprawdzanie dostępności nowej wersji programu..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        Dim Wersja As Integer = PobierzWersje()
        Cursor.Current = Cursors.Default
        If LStatus IsNot Nothing Then LStatus.Text = StatusTekst
        If Wersja < 0 Then
            MsgBox("Nie udało się sprawdzić dostępności nowej wersji programu (brak odpowiedzi serwera aktualizacji).", MsgBoxStyle.Information, "Aktualizacja programu")
        ElseIf Wersja > LWersja Then
            If LPic IsNot Nothing Then LPic.Visible = True
            MsgBox("Dostępna jest nowa wersja programu: " & WersjaTekst(Wersja) & NewLine(1) & "Używana wersja: " & WersjaTekst(LWersja), MsgBoxStyle.Information, "Aktualizacja programu")
        Else
            MsgBox("Używana jest aktualna wersja programu: " & WersjaTekst(LWersja), MsgBoxStyle.Information, "Aktualizacja programu")
        End If
    End Sub
End Class
