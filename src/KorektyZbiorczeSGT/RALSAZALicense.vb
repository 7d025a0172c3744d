Imports System.Data.SqlClient

''' <summary>
''' The program's licence. This project has no licence key and no decoder: no licence is ever
''' accepted, so Form1's demo defaults (demo, licNazwa, okNip, WersjaUprawenien ...) stay as they are
''' and the demo and trial checks after ReadLicenseDB decide.
''' </summary>
Public Class RALSAZALicense
    ''' <summary>
    ''' Run when a newer program version is signalled by the licence data; without a licence server
    ''' there is no such signal, so it is only kept.
    ''' </summary>
    Private LProceduraStaraWersja As Action = Nothing

    Public Sub New(ProgramNumer As Integer, MinWersjaUprawnien As Integer, Licencja As Object, Klucz As Object, WersjaProgramu As Integer)
    End Sub

    ''' <summary>
    ''' No licence is ever updated, so no restart is needed.
    ''' </summary>
    Public ReadOnly Property LicencjaZaktualizowanaWymaganyRestart As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True while the database answers (no licence is read from it), False when it doesn't.
    ''' </summary>
    Public Function ReadLicenseDB(SqlConn As SqlConnection, PokazBlad As Boolean, NazwaLicencji As String, Zapisz As Boolean) As Boolean
        Dim DT As New DataTable
        Return sql_Select(SqlConn, True, DT, "SELECT CAST (1 as int) as OK", "Błąd odczytu licencji programu", Nothing, 1500, Nothing)
    End Function

    ''' <summary>
    ''' The licence state as shown in the Help menu and the About window.
    ''' </summary>
    Public Shared Function StanLicencji() As String
        Return Form1.licNazwa & " - brak licencji" & If(Form1.demo, NewLine(1) & "Okres próbny do dnia: " & Form1.DemoData.ToString("dd.MM.yyyy"), "")
    End Function

    ''' <summary>
    ''' Adds the "Licencja" item to the Help menu; it shows the licence state.
    ''' </summary>
    Public Sub SetUpMenu(Menu As ToolStripMenuItem)
        Menu.DropDownItems.Add(New ToolStripMenuItem("Licencja", Nothing,
            Sub() MsgBox(Form1.Reg_Proj & NewLine(2) & "Licencja: " & StanLicencji(), MsgBoxStyle.Information, "Licencja")))
    End Sub

    Public Sub DodajUruchomienieProceduryPoWykryciuStarejWersjiProgramu(Procedura As Action)
        LProceduraStaraWersja = Procedura
    End Sub
End Class
