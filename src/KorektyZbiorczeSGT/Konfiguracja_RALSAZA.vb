Imports System.Data.SqlClient

''' <summary>
''' The program's settings, kept in its own table dbo.ralsaza_Konfiguracja of the GT database
''' (created when missing, like GTLogDB's log table): one row per program (kfg_PrgId) and
''' configuration number (kfg_Nr) with the generic slots below as columns kfg_VInt1 ... kfg_VStrL10.
''' The row with kfg_Nr = 0 holds the start of the trial period (kfg_DemoOd).
''' </summary>
Public Class Konfiguracja_RALSAZA
    Private Const TabelaNazwa As String = "[dbo].[ralsaza_Konfiguracja]"
    ''' <summary>
    ''' Separates the packed parameters; Chr(253) separates the lists inside a parameter.
    ''' </summary>
    Private Shared ReadOnly SeparatorParametrow As Char = ChrW(254)
    ''' <summary>
    ''' Length of the trial period counted from its first run.
    ''' </summary>
    Private Const DniProby As Integer = 30
    ''' <summary>
    ''' Slot names: each is a public field here and column "kfg_" + name in the table.
    ''' </summary>
    Private Shared ReadOnly Pola As String() = {"VInt1", "VInt2", "VInt3", "VInt4", "VInt5", "VInt6", "VInt7", "VInt8",
        "VMoney1", "VMoney2", "VMoney3", "VMoney4", "VBool1", "VBool2", "VBool3", "VBool4", "VBool5", "VBool9",
        "VStr1", "VStrL8", "VStrL9", "VStrL10"}

    Public VInt1, VInt2, VInt3, VInt4, VInt5, VInt6, VInt7, VInt8 As Integer
    Public VMoney1, VMoney2, VMoney3, VMoney4 As Decimal
    Public VBool1, VBool2, VBool3, VBool4, VBool5, VBool9 As Boolean
    Public VStr1 As String = ""
    Public VStrL8 As String = ""
    Public VStrL9 As String = ""
    Public VStrL10 As String = ""

    Private ReadOnly LMyConn As SqlConnection
    Private ReadOnly LNr As Integer
    Private ReadOnly LPrgId As Integer

    ''' <summary>
    ''' Reads configuration Nr of program ProgramNumer; the slots keep their zero values when no row
    ''' exists yet (see ConfigurationExists).
    ''' </summary>
    Public Sub New(SqlConn As SqlConnection, Nr As Integer, ProgramNumer As Integer, tran As SqlTransaction)
        LMyConn = SqlConn
        LNr = Nr
        LPrgId = ProgramNumer
        Dim DT As New DataTable
        If SprawdzTabele(SqlConn, tran) AndAlso
            sql_Select(SqlConn, True, DT, "SELECT * FROM " & TabelaNazwa & " WHERE kfg_PrgId=@PID AND kfg_Nr=@NR", "Błąd odczytu konfiguracji programu", tran, 1500, Klucz()) AndAlso
            DT.Rows.Count > 0 Then
            For Each Pole As String In Pola
                Dim f As Reflection.FieldInfo = GetType(Konfiguracja_RALSAZA).GetField(Pole)
                If Not IsDBNull(DT.Rows(0)("kfg_" & Pole)) Then f.SetValue(Me, Convert.ChangeType(DT.Rows(0)("kfg_" & Pole), f.FieldType))
            Next
        End If
    End Sub

    Private Function Klucz() As SqlParameter()
        Return {New SqlParameter("@PID", LPrgId), New SqlParameter("@NR", LNr)}
    End Function

    ''' <summary>
    ''' Whether this configuration's row is in the table (False also when the read fails).
    ''' </summary>
    Public Function ConfigurationExists(tran As SqlTransaction) As Boolean
        Dim DT As New DataTable
        Return sql_Select(LMyConn, True, DT, "SELECT kfg_Nr FROM " & TabelaNazwa & " WHERE kfg_PrgId=@PID AND kfg_Nr=@NR", "Błąd odczytu konfiguracji programu", tran, 1500, Klucz()) AndAlso DT.Rows.Count > 0
    End Function

    ''' <summary>
    ''' Saves every slot (updates the row or adds it). SqlConn Nothing uses the connection given to
    ''' New.
    ''' </summary>
    Public Function WriteConfig(Optional SqlConn As SqlConnection = Nothing, Optional tran As SqlTransaction = Nothing) As Boolean
        Dim Parametry As New List(Of SqlParameter)(Klucz())
        Dim Ustaw As New List(Of String)
        For Each Pole As String In Pola
            Parametry.Add(New SqlParameter("@" & Pole, If(GetType(Konfiguracja_RALSAZA).GetField(Pole).GetValue(Me), DBNull.Value)))
            Ustaw.Add("kfg_" & Pole & "=@" & Pole)
        Next
        Dim SqlTxt As String = "IF EXISTS (SELECT kfg_Nr FROM " & TabelaNazwa & " WHERE kfg_PrgId=@PID AND kfg_Nr=@NR) " & Environment.NewLine &
            "  UPDATE " & TabelaNazwa & " SET " & String.Join(", ", Ustaw) & " WHERE kfg_PrgId=@PID AND kfg_Nr=@NR " & Environment.NewLine &
            "ELSE " & Environment.NewLine &
            "  INSERT INTO " & TabelaNazwa & " (kfg_PrgId, kfg_Nr, kfg_" & String.Join(", kfg_", Pola) & ") VALUES (@PID, @NR, @" & String.Join(", @", Pola) & ")"
        Return sql_Exec(If(SqlConn, LMyConn), True, SqlTxt, "Błąd zapisu konfiguracji programu", tran, Parametry.ToArray(), 1500)
    End Function

    ''' <summary>
    ''' Creates the table when it is missing. False when it can be neither found nor created.
    ''' </summary>
    Private Shared Function SprawdzTabele(SqlConn As SqlConnection, tran As SqlTransaction) As Boolean
        Dim DtTest As New DataTable
        If Not sql_Select(SqlConn, True, DtTest, "if exists (select * from sysobjects where id = object_id('" & TabelaNazwa & "') and xtype = 'U') (SELECT TOP 1 CAST (1 as BIT) as WYNIK) ELSE (SELECT CAST (0 as BIT) as WYNIK)", "Błąd odczytu konfiguracji programu", tran, 1500, Nothing) Then Return False
        If DtTest.Rows.Count = 1 AndAlso CBool(DtTest.Rows(0)("WYNIK")) Then Return True

        Dim SqlTxt As String = "CREATE TABLE " & TabelaNazwa & " ( " & Environment.NewLine
        SqlTxt &= "  [kfg_PrgId] [int] NOT NULL , " & Environment.NewLine
        SqlTxt &= "  [kfg_Nr] [int] NOT NULL , " & Environment.NewLine
        For i As Integer = 1 To 8
            SqlTxt &= "  [kfg_VInt" & i & "] [int] NULL , " & Environment.NewLine
        Next
        For i As Integer = 1 To 4
            SqlTxt &= "  [kfg_VMoney" & i & "] [money] NULL , " & Environment.NewLine
        Next
        For Each i As Integer In {1, 2, 3, 4, 5, 9}
            SqlTxt &= "  [kfg_VBool" & i & "] [bit] NULL , " & Environment.NewLine
        Next
        SqlTxt &= "  [kfg_VStr1] [varchar] (255) COLLATE Polish_CI_AS NULL , " & Environment.NewLine
        For i As Integer = 8 To 10
            SqlTxt &= "  [kfg_VStrL" & i & "] [varchar] (max) COLLATE Polish_CI_AS NULL , " & Environment.NewLine
        Next
        SqlTxt &= "  [kfg_DemoOd] [datetime] NULL) ON [PRIMARY] " & Environment.NewLine
        SqlTxt &= " ALTER TABLE " & TabelaNazwa & " ADD CONSTRAINT [PK_ralsaza_Konfiguracja] PRIMARY KEY  CLUSTERED ([kfg_PrgId],[kfg_Nr])  ON [PRIMARY] " & Environment.NewLine
        Return sql_Exec(SqlConn, True, SqlTxt, "Błąd tworzenia tabeli konfiguracji programu", tran, Nothing, 1500)
    End Function

    ''' <summary>
    ''' Packs the strings into one, e.g. {"1ý2", ""} -> "1ý2þ". DekodujParametry reverses it.
    ''' </summary>
    Public Shared Function ZakodujParametry(Parametry As String()) As String
        Return String.Join(SeparatorParametrow.ToString(), Parametry)
    End Function

    ''' <summary>
    ''' Unpacks ZakodujParametry's text; Nothing or "" gives an empty array.
    ''' </summary>
    Public Shared Function DekodujParametry(Tekst As String) As String()
        If String.IsNullOrEmpty(Tekst) Then Return New String() {}
        Return Tekst.Split(SeparatorParametrow)
    End Function

    ''' <summary>
    ''' The time-limited trial. Not in demo mode: True. In demo mode lbDemo is shown; the first run
    ''' records the trial start (row kfg_Nr = 0) and shows TekstAktywacja, later runs show TekstProba
    ''' until DemoData (trial start + 30 days, returned through DemoData) and TekstKoniec after it.
    ''' After the trial only the DEMO firm (NIP 111-11-11-111) goes on (True); any other gives False,
    ''' as does a database error. "&lt;RegProj&gt;" and "&lt;DemoData&gt;" in the texts are filled in.
    ''' </summary>
    Public Shared Function SprawdzWersjaDemoCzasowa(ProgramNumer As Integer, Demo As Boolean, WersjaDoPisania As Object, WersjaUprawnien As Integer,
                                                    SqlConn As SqlConnection, RegProj As String, ByRef DemoData As DateTime, LicencjaNumer As Integer,
                                                    lbDemo As Control, OkNip As String, PokazBlad As Boolean,
                                                    TekstAktywacja As String, TekstProba As String, TekstKoniec As String) As Boolean
        If Not Demo Then Return True
        If lbDemo IsNot Nothing Then lbDemo.Visible = True

        Dim DT As New DataTable
        Dim Tekst As String
        If Not SprawdzTabele(SqlConn, Nothing) OrElse
            Not sql_Select(SqlConn, True, DT, "SELECT kfg_DemoOd FROM " & TabelaNazwa & " WHERE kfg_PrgId=@PID AND kfg_Nr=0", "Błąd odczytu okresu próbnego programu", Nothing, 1500, {New SqlParameter("@PID", ProgramNumer)}) Then
            Return False
        End If
        If DT.Rows.Count = 0 Then
            ' Pierwsze uruchomienie: zapis początku okresu próbnego
            Dim Start As DateTime = DateTime.Today
            If Not sql_Exec(SqlConn, True, "INSERT INTO " & TabelaNazwa & " (kfg_PrgId, kfg_Nr, kfg_DemoOd) VALUES (@PID, 0, @OD)", "Błąd zapisu okresu próbnego programu", Nothing,
                            {New SqlParameter("@PID", ProgramNumer), New SqlParameter("@OD", Start)}, 1500) Then
                Return False
            End If
            DemoData = Start.AddDays(DniProby)
            Tekst = TekstAktywacja
        Else
            DemoData = CDate(DT.Rows(0)("kfg_DemoOd")).Date.AddDays(DniProby)
            Tekst = If(DateTime.Today <= DemoData, TekstProba, TekstKoniec)
        End If

        JR.Utils.GUI.Forms.FlexibleMessageBox.Show(Tekst.Replace("<RegProj>", RegProj).Replace("<DemoData>", DemoData.ToString("dd.MM.yyyy")),
                                                   RegProj, MessageBoxButtons.OK, MessageBoxIcon.Information)
        If DateTime.Today <= DemoData Then Return True
        Return SprawdzNip(SqlConn, "111-11-11-111", False, Nothing)
    End Function
End Class
