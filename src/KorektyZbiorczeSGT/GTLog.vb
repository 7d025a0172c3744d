' Provides two logs. GTLogDB writes entries for one program id into a SQL Server table, and
' creates that table the first time it is needed. It stores an optional long description as
' Deflate-compressed UTF-8 in an image column, and when reading entries back it decompresses that
' description into an extra column. GTLogFile keeps entries in memory, appends each one to a
' monthly text file under a lock, and can e-mail the collected entries when any of them is flagged
' as an error. GTLogDB is usable only after its constructor succeeds, which it reports through
' LogInited; until then its instance methods return -1 or Nothing. GTLogFile reports success
' through its ByRef Wynik flag.
Imports System.Data.SqlClient


Public Class GTLogDB
    ''' <summary>
    ''' Set only when the constructor finishes initialisation. While LPrgId stays -1 or LMyConn
    ''' stays Nothing, DodajZapisLog and PobierzLogInfo return at once.
    ''' </summary>
    Private ReadOnly LMyConn As SqlConnection = Nothing
    Private ReadOnly LPrgId As Integer = -1
    ''' <summary>
    ''' The constructor replaces this with any non-empty LogDbTableName. The bare name is used in
    ''' the INSERT text and inside the constraint and index names.
    ''' </summary>
    Private ReadOnly LLogTableName As String = "ralsaza_LogKomunikacji"
    Private _LogInited As Boolean = False

    Public ReadOnly Property LogInited() As Boolean
        Get
            Return _LogInited
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing when the constructor exits early on a non-positive id or a missing connection.
    ''' </summary>
    Private _LogTableName As String
    Public ReadOnly Property LogTableName() As String
        Get
            Return _LogTableName
        End Get
    End Property

    ''' <summary>
    ''' Holds the id passed to the constructor even when it was rejected, unlike LPrgId.
    ''' </summary>
    Private _ProgramIdPar As Integer
    Public ReadOnly Property ProgramIdPar() As Integer
        Get
            Return _ProgramIdPar
        End Get
    End Property

    Public Sub New(SqlConn As SqlConnection, ProgramId As Integer, Optional LogDbTableName As String = "ralsaza_LogKomunikacji")
        Dim DtTest As New DataTable
        Dim Ok As Boolean = True
        _ProgramIdPar = ProgramId

        If (ProgramId <= 0) OrElse (SqlConn Is Nothing) Then
            Exit Sub
        End If

        If Not String.IsNullOrEmpty(LogDbTableName) Then
            LLogTableName = LogDbTableName
        End If

        ' The bracketed name is used in SQL text. The bare name also builds the constraint and
        ' index names, e.g. "PK___ralsaza_LogKomunikacjiId".
        _LogTableName = "[dbo].[" & LLogTableName & "]"

        'Sprawdzanie istnienia tabeli
        If Wspolne_RALSAZA.sql_Select(SqlConn, True, DtTest, "if exists (select * from sysobjects where id = object_id('" & LogTableName & "') and xtype = 'U') (SELECT TOP 1 CAST (1 as BIT) as WYNIK) ELSE (SELECT CAST (0 as BIT) as WYNIK)", Nothing, Nothing, 1500, Nothing) AndAlso DtTest.Rows.Count = 1 AndAlso CBool(DtTest.Rows(0)("WYNIK")) Then
            ' Ok stays True while the table is not confirmed to exist. A failed or empty existence
            ' query also leaves it True, so creation is attempted.
            Ok = False
        End If

        'Tworzenie tabeli z loggiem
        If Ok Then
            ' The sql_Exec result is treated as success when True, so a successful CREATE clears
            ' Ok.
            Ok = Not StworzTabeleLog(SqlConn)
        End If

        ' From here on, Ok True means the table neither existed nor could be created, so the
        ' object stays uninitialised and LogInited is False.
        If Ok Then Exit Sub

        LPrgId = ProgramId
        LMyConn = SqlConn
        _LogInited = True
    End Sub

    ''' <summary>
    ''' Builds one batch that creates the table, a clustered primary key on glg_Id, and an index led
    ''' by glg_PrgId. PobierzLogInfo always filters on glg_PrgId, so its queries can use that index.
    ''' </summary>
    Private Function StworzTabeleLog(SqlConn As SqlConnection) As Boolean
        Dim SqlTxt As String = "CREATE TABLE " & LogTableName & " ( " & Environment.NewLine
        SqlTxt &= "  [glg_Id] [int] IDENTITY (1, 1) NOT NULL ,  " & Environment.NewLine
        SqlTxt &= "  [glg_PrgId] [int] NOT NULL , " & Environment.NewLine
        SqlTxt &= "  [glg_DokId] [int] NULL , " & Environment.NewLine
        SqlTxt &= "  [glg_Rodzaj] [int] NOT NULL , " & Environment.NewLine
        SqlTxt &= "  [glg_DateTime] [datetime] NULL , " & Environment.NewLine
        SqlTxt &= "  [glg_Status] [int] NULL , " & Environment.NewLine
        ' The 500 and 255 widths match the Left truncation in DodajZapisLog, so changing one
        ' requires changing the other.
        SqlTxt &= "  [glg_Info] [varchar] (500) COLLATE Polish_CI_AS NULL , " & Environment.NewLine
        SqlTxt &= "  [glg_KhId] [int] NULL , " & Environment.NewLine
        SqlTxt &= "  [glg_iParam1] [int] NULL , " & Environment.NewLine
        SqlTxt &= "  [glg_iParam2] [int] NULL , " & Environment.NewLine
        SqlTxt &= "  [glg_iParam3] [int] NULL , " & Environment.NewLine
        SqlTxt &= "  [glg_sParam1] [varchar] (255) COLLATE Polish_CI_AS NULL , " & Environment.NewLine
        SqlTxt &= "  [glg_sParam2] [varchar] (255) COLLATE Polish_CI_AS NULL , " & Environment.NewLine
        ' glg_Opis holds the Deflate bytes produced by CompressOpisInfo, not readable text.
        SqlTxt &= "  [glg_Opis] [image] NULL) ON [PRIMARY] " & Environment.NewLine
        SqlTxt &= " ALTER TABLE " & LogTableName & " ADD CONSTRAINT [PK___" & LLogTableName & "Id] PRIMARY KEY  CLUSTERED ([glg_Id])  ON [PRIMARY] " & Environment.NewLine
        SqlTxt &= " CREATE  INDEX [IX_" & LLogTableName & "] ON " & LogTableName & " ([glg_PrgId],[glg_DokId],[glg_Status],[glg_Rodzaj]) ON [PRIMARY] " & Environment.NewLine

        Return Wspolne_RALSAZA.sql_Exec(SqlConn, True, SqlTxt, Nothing, Nothing, Nothing, 1500)
    End Function

    ''' <summary>
    ''' Inserts one entry for the program id fixed at construction and returns its new glg_Id. It
    ''' returns -1 when the object is uninitialised or any step of the command fails. Passing trans
    ''' enlists the insert in the caller's transaction, which must belong to the same connection.
    ''' </summary>
    Public Function DodajZapisLog(RodzajWpisu As Integer,
                                  DokumentId As Integer,
                                  Status As Integer,
                                  KontrahentId As Integer,
                                  LogInfo As String,
                                  Optional iParam1 As Integer = -1,
                                  Optional iParam2 As Integer = -1,
                                  Optional iParam3 As Integer = -1,
                                  Optional sParam1 As String = "",
                                  Optional sParam2 As String = "",
                                  Optional LOpisInfo As String = "",
                                  Optional Czas As Date = Nothing,
                                  Optional ByVal trans As SqlTransaction = Nothing) As Integer
        ' VB array bounds are inclusive, so (12) gives 13 slots, one for each of the 13
        ' placeholders in the INSERT.
        Dim SqlParam(12) As SqlParameter
        Dim SqlTxt As String
        Dim Wynik As Integer = -1
        Dim cmd As New SqlCommand

        If (LPrgId <= 0) OrElse (LMyConn Is Nothing) Then Return Wynik

        ' The new identity is returned through OUTPUT INTO a table variable followed by a SELECT.
        ' SQL Server rejects a plain OUTPUT clause on a table with enabled triggers, and this form
        ' avoids that restriction.
        SqlTxt = "DECLARE @tmp_ralsaza_Inserted_tbl TABLE (ID INT);" & Environment.NewLine
        SqlTxt &= "INSERT [dbo].[" & LLogTableName & "] (glg_PrgId, glg_DokId, glg_Rodzaj, glg_DateTime, glg_Status, glg_Info, glg_KhId, glg_iParam1, glg_iParam2, glg_iParam3, glg_sParam1, glg_sParam2, glg_Opis) "
        SqlTxt &= "OUTPUT Inserted.glg_id INTO @tmp_ralsaza_Inserted_tbl VALUES (@PID,@DID,@RD,@DT,@ST,@INFO,@KID,@IP1,@IP2,@IP3,@IS1,@IS2,@EMOP);" & Environment.NewLine
        SqlTxt &= "SELECT ID FROM @tmp_ralsaza_Inserted_tbl"

        ' The text is trimmed and then cut to the 500-character column, so a 600-character message
        ' keeps its first 500.
        SqlParam(0) = New SqlParameter("@INFO", Left(LogInfo.Trim, 500))
        SqlParam(0).SqlDbType = SqlDbType.VarChar

        ' The default Nothing for a Date is Date.MinValue, which fails the 1950 test and becomes
        ' the current time. A value that early could not be stored in a datetime column anyway.
        If IsNothing(Czas) OrElse Czas < #1/1/1950# Then
            Czas = Date.Now
        End If
        SqlParam(1) = New SqlParameter("@DT", Czas)
        SqlParam(1).SqlDbType = SqlDbType.DateTime

        SqlParam(2) = New SqlParameter("@DID", DokumentId)
        SqlParam(2).SqlDbType = SqlDbType.Int

        SqlParam(3) = New SqlParameter("@RD", RodzajWpisu)
        SqlParam(3).SqlDbType = SqlDbType.Int

        SqlParam(4) = New SqlParameter("@ST", Status)
        SqlParam(4).SqlDbType = SqlDbType.Int

        SqlParam(5) = New SqlParameter("@IP1", iParam1)
        SqlParam(5).SqlDbType = SqlDbType.Int

        SqlParam(6) = New SqlParameter("@IP2", iParam2)
        SqlParam(6).SqlDbType = SqlDbType.Int

        SqlParam(7) = New SqlParameter("@IP3", iParam3)
        SqlParam(7).SqlDbType = SqlDbType.Int

        ' The default empty strings are stored as '' rather than NULL.
        SqlParam(8) = New SqlParameter("@IS1", Left(sParam1, 255))
        SqlParam(8).SqlDbType = SqlDbType.VarChar

        SqlParam(9) = New SqlParameter("@IS2", Left(sParam2, 255))
        SqlParam(9).SqlDbType = SqlDbType.VarChar

        ' An empty description is stored as NULL and a non-empty one as compressed bytes. Those
        ' bytes are an empty array if compression failed.
        SqlParam(10) = New SqlParameter("@EMOP", IIf(LOpisInfo.Length > 0, CompressOpisInfo(LOpisInfo), DBNull.Value))
        SqlParam(10).SqlDbType = SqlDbType.Image

        SqlParam(11) = New SqlParameter("@PID", LPrgId)
        SqlParam(11).SqlDbType = SqlDbType.Int

        SqlParam(12) = New SqlParameter("@KID", KontrahentId)
        SqlParam(12).SqlDbType = SqlDbType.Int

        Try
            ' Opens the shared connection if needed and leaves it open afterwards, so later calls
            ' reuse it.
            If LMyConn.State <> ConnectionState.Open Then
                LMyConn.Open()
            End If
            cmd.Connection = LMyConn
            cmd.CommandTimeout = 1500
            cmd.CommandType = CommandType.Text
            cmd.Parameters.AddRange(SqlParam)
            If trans IsNot Nothing Then
                cmd.Transaction = trans
            End If

            cmd.CommandText = SqlTxt
            ' The batch yields one row holding the new id. The loop keeps the last value read and
            ' leaves -1 if no row comes back.
            Dim odp As SqlDataReader = cmd.ExecuteReader()
            While odp.Read
                Wynik = odp.GetInt32(0)
            End While
            odp.Close()
        Catch ex As Exception
            ' Every failure, including a failure to open the connection, reaches the caller only
            ' as -1.
            Wynik = -1
        End Try

        Return Wynik
    End Function

    ''' <summary>
    ''' Encodes the text as UTF-8 and Deflate-compresses it in memory; DeCompressOpisInfo(Byte())
    ''' reverses this. Any error returns an empty array, which the readers treat like a missing
    ''' description.
    ''' </summary>
    Private Function CompressOpisInfo(Opis As String) As Byte()
        Dim DaneOpis As Byte()
        Dim CompB As Byte()
        Dim MS As IO.MemoryStream
        Dim Stru As System.IO.Compression.DeflateStream

        Try
            DaneOpis = System.Text.Encoding.UTF8.GetBytes(Opis)
            MS = New IO.MemoryStream
            ' leaveOpen True keeps MS usable after the Deflate stream is closed. Closing that
            ' stream flushes the final compressed block, so ToArray must come after Close.
            Stru = New System.IO.Compression.DeflateStream(MS, System.IO.Compression.CompressionMode.Compress, True)
            Stru.Write(DaneOpis, 0, DaneOpis.Length)
            Stru.Close()
            Stru.Dispose()
            MS.Flush()
            MS.Position = 0
            CompB = MS.ToArray
            MS.Close()
            MS.Dispose()
            Return CompB
        Catch ex As Exception
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Reads the glg_Opis cell of a grid row. NULL, Nothing or zero-length content gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function DeCompressOpisInfo(DgvRow As DataGridViewRow) As String
        Dim Wynik As String = ""
        If (Not IsDBNull(DgvRow.Cells("glg_Opis").Value) AndAlso Not IsNothing(DgvRow.Cells("glg_Opis").Value)) AndAlso CType(DgvRow.Cells("glg_Opis").Value, Byte()).Length > 0 Then
            Wynik = DeCompressOpisInfo(CType(DgvRow.Cells("glg_Opis").Value, Byte()))
        End If

        Return Wynik
    End Function
    ''' <summary>
    ''' Same rules as the grid-row overload, applied to a DataRow's glg_Opis column.
    ''' </summary>
    Public Shared Function DeCompressOpisInfo(DtRow As DataRow) As String
        Dim Wynik As String = ""
        If (Not IsDBNull(DtRow("glg_Opis")) AndAlso Not IsNothing(DtRow("glg_Opis"))) AndAlso CType(DtRow("glg_Opis"), Byte()).Length > 0 Then
            Wynik = DeCompressOpisInfo(CType(DtRow("glg_Opis"), Byte()))
        End If

        Return Wynik
    End Function
    ''' <summary>
    ''' Decompresses the bytes in chunks and appends each decoded chunk to Wynik. Corrupt or
    ''' non-Deflate input makes the whole result empty rather than partial.
    ''' </summary>
    Public Shared Function DeCompressOpisInfo(DaneOpis As Byte()) As String
        Dim Wynik As String = ""
        Dim ms As System.IO.MemoryStream
        Dim Stru As System.IO.Compression.DeflateStream
        ' VB bounds are inclusive, so this buffer holds 4097 bytes. Znaki is sized from
        ' GetMaxCharCount of that length, so decoding a full buffer always fits.
        Dim Bufor(4096) As Byte
        Dim czytane As Integer
        ' The decoder keeps a UTF-8 character that is split between two reads.
        Dim Dekoder As System.Text.Decoder = System.Text.Encoding.UTF8.GetDecoder()
        Dim Znaki(System.Text.Encoding.UTF8.GetMaxCharCount(Bufor.Length)) As Char

        Try
            ms = New System.IO.MemoryStream(DaneOpis)
            Stru = New System.IO.Compression.DeflateStream(ms, System.IO.Compression.CompressionMode.Decompress, True)
            czytane = Stru.Read(Bufor, 0, Bufor.Length)
            While czytane <> 0
                Wynik &= New String(Znaki, 0, Dekoder.GetChars(Bufor, 0, czytane, Znaki, 0))
                czytane = Stru.Read(Bufor, 0, Bufor.Length)
            End While
            Stru.Close()
            ms.Close()
        Catch ex As Exception
            Wynik = ""
        End Try

        Return Wynik
    End Function

    ''' <summary>
    ''' Returns this program's entries, with glg_OpisDec filled from the compressed description. It
    ''' returns Nothing when the object is uninitialised or the query fails. WarunekWhere and
    ''' WarunekOrderBy are spliced into the SQL as written, so they must be valid T-SQL over the log
    ''' columns. WarunekWhere is appended after AND without parentheses, so a condition containing
    ''' OR needs its own parentheses.
    ''' </summary>
    Public Function PobierzLogInfo(Optional WarunekWhere As String = "", Optional WarunekOrderBy As String = "glg_DateTime,glg_Id", Optional ByVal trans As SqlTransaction = Nothing) As DataTable
        Dim DTInfo As DataTable = Nothing
        Dim SqlTxt As String

        If (LPrgId <= 0) OrElse (LMyConn Is Nothing) Then Return DTInfo

        DTInfo = New DataTable
        ' glg_OpisDec starts as an empty-string column so the loop below has a column to write
        ' into.
        SqlTxt = "SELECT *, CAST ('' as nvarchar) as glg_OpisDec FROM " & LogTableName & " " &
            "WHERE [glg_PrgId]=" & LPrgId.ToString & If(String.IsNullOrEmpty(WarunekWhere), "", " AND " & WarunekWhere) &
            " ORDER BY " & WarunekOrderBy
        If Not Wspolne_RALSAZA.sql_Select(LMyConn, True, DTInfo, SqlTxt, Nothing, trans, 1500, Nothing) Then
            ' A failed query returns Nothing rather than an empty table, so callers must check for
            ' Nothing.
            DTInfo.Dispose()
            DTInfo = Nothing
        Else
            ' Rows without stored bytes keep the empty string in glg_OpisDec.
            For Each dtRw As DataRow In DTInfo.Rows
                If (Not IsDBNull(dtRw("glg_Opis")) AndAlso Not IsNothing(dtRw("glg_Opis"))) AndAlso CType(dtRw("glg_Opis"), Byte()).Length > 0 Then
                    dtRw("glg_OpisDec") = DeCompressOpisInfo(CType(dtRw("glg_Opis"), Byte()))
                End If
            Next
        End If

        Return DTInfo
    End Function
End Class

Public Class GTLogFile
    ''' <summary>
    ''' One in-memory entry. A missing timestamp, or one before 2010, is replaced by the current
    ''' time.
    ''' </summary>
    Public Class CLogInfo
        Public Opis As String = ""
        Public DT As Date = Date.Now
        Public IsError As Boolean = False

        Public Sub New(LOpis As String, Optional LDataGodzina As Date = Nothing, Optional CzyBlad As Boolean = False)
            If (IsNothing(LDataGodzina) OrElse LDataGodzina < #1/1/2010#) Then
                DT = Date.Now
            Else
                DT = LDataGodzina
            End If
            Opis = LOpis
            IsError = CzyBlad
        End Sub
    End Class

    ''' <summary>
    ''' Entries accumulate for the life of the object until CzyscLog is called. ToString and
    ''' WyslijBlednyLog read from this list, not from the file.
    ''' </summary>
    Private _LLogInfo As New List(Of CLogInfo)
    Public ReadOnly Property LLogInfo() As List(Of CLogInfo)
        Get
            Return _LLogInfo
        End Get
    End Property

    Private _LLogFile As String = ""
    Public ReadOnly Property LLogFile() As String
        Get
            Return _LLogFile
        End Get
    End Property

    Private _LogDir As String = ""
    Public ReadOnly Property LogDir() As String
        Get
            Return _LogDir
        End Get
    End Property

    Private _TempDir As String = ""
    Public ReadOnly Property TempDir() As String
        Get
            Return _TempDir
        End Get
    End Property

    ''' <summary>
    ''' Set only through InitEmailDane. A port of -1 means e-mail is not configured, which
    ''' WyslijInfoEmail checks before sending.
    ''' </summary>
    Private LEmailDo As String = ""
    Private LEmailOd As String = ""
    Private LEmailLogin As String = ""
    Private LEmailHaslo As String = ""
    Private LEmailSMTP As String = ""
    Private LEmailSMTPPort As Integer = -1
    Private LEmailSSL As Boolean = False

    ''' <summary>
    ''' Serialises ZapiszLog, so concurrent calls neither interleave list adds nor open the file at
    ''' the same time.
    ''' </summary>
    Private ReadOnly LTrwaZapisLock As New Object

    ''' <summary>
    ''' Stores the SMTP settings only when sender, recipient and server are non-empty and the port
    ''' is positive; login and password may be empty. On False, the previous settings remain in
    ''' place.
    ''' </summary>
    Public Function InitEmailDane(EmailOd As String, EmailDo As String, SmtpServer As String, SmtpLogin As String, SmtpHaslo As String, SmtpPort As Integer, Optional EmailSSL As Boolean = False) As Boolean
        Dim Wynik As Boolean = False

        If Not (String.IsNullOrEmpty(EmailOd) OrElse String.IsNullOrEmpty(EmailDo) OrElse
         String.IsNullOrEmpty(EmailOd) OrElse String.IsNullOrEmpty(SmtpServer) OrElse
         SmtpPort <= 0) Then
            LEmailDo = EmailDo
            LEmailOd = EmailOd
            LEmailLogin = SmtpLogin
            LEmailHaslo = SmtpHaslo
            LEmailSMTP = SmtpServer
            LEmailSMTPPort = SmtpPort
            LEmailSSL = EmailSSL
            Wynik = True
        End If

        Return Wynik
    End Function

    ''' <summary>
    ''' Clears only the in-memory entries; lines already written to the file remain.
    ''' </summary>
    Sub CzyscLog()
        LLogInfo.Clear()
    End Sub

    ''' <summary>
    ''' Wynik reports success. On failure LogDir and LLogFile stay empty, so ZapiszLog still records
    ''' entries in LLogInfo but its file write fails silently. A relative LocalLogDir is placed
    ''' under LocalApplicationData\RALSAZA, and a rooted one is used as is.
    ''' </summary>
    Public Sub New(ByRef Wynik As Boolean, Optional ByVal LocalLogDir As String = "", Optional StworzTempDir As Boolean = False)
        Dim LogPath As String
        Dim TmpTempDir As String

        _LogDir = ""
        _TempDir = ""

        If String.IsNullOrEmpty(LocalLogDir) Then
            LocalLogDir = "KFSZbiorczeSGT"
        End If

        If Not System.IO.Path.IsPathRooted(LocalLogDir) Then
            LogPath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "RALSAZA")
            Try
                If Not System.IO.Directory.Exists(LogPath) Then
                    System.IO.Directory.CreateDirectory(LogPath)
                End If
            Catch Ex As Exception
                Wspolne_RALSAZA.blad("Błąd tworzenia katalogu logu: " & LogPath, Ex, Nothing, Nothing)
                Wynik = False
                Exit Sub
            End Try

            LogPath = System.IO.Path.Combine(LogPath, LocalLogDir)
        Else
            LogPath = LocalLogDir
        End If

        Try
            If Not System.IO.Directory.Exists(LogPath) Then
                System.IO.Directory.CreateDirectory(LogPath)
            End If
        Catch Ex As Exception
            Wspolne_RALSAZA.blad("Błąd tworzenia katalogu logu: " & LogPath, Ex, Nothing, Nothing)
            Wynik = False
            Exit Sub
        End Try

        ' Reads the user-level TEMP environment variable. It is used when no TEMP subfolder is
        ' requested, or when creating that subfolder fails.
        TmpTempDir = Environment.GetEnvironmentVariable("TEMP", EnvironmentVariableTarget.User)
        If StworzTempDir Then
            _TempDir = IO.Path.Combine(LogPath, "TEMP")
            Try
                If Not System.IO.Directory.Exists(TempDir) Then
                    System.IO.Directory.CreateDirectory(TempDir)
                End If
            Catch Ex As Exception
                _TempDir = TmpTempDir
            End Try
        Else
            _TempDir = TmpTempDir
        End If

        ' The month is formatted with "00", so month 3 gives "_03_" followed by the four-digit
        ' year. The name is computed only here, so a long-running instance keeps writing to the
        ' file for the month it started in.
        _LLogFile = System.IO.Path.Combine(LogPath, "KFSZbiorczeSGT_" & Date.Now.Month.ToString("00") & "_" & Date.Now.Year.ToString("0000") & ".log")
        _LogDir = LogPath

        Wynik = True
    End Sub

    ''' <summary>
    ''' Sends every collected entry, not only the errors, but only when at least one entry is
    ''' flagged as an error. It returns an empty string when nothing is sent, otherwise the text
    ''' from WyslijInfoEmail.
    ''' </summary>
    Public Function WyslijBlednyLog(TematEmail As String) As String
        Dim Wynik As String = ""
        Dim WyslacEmail As Boolean = False
        Dim TrescLogu As String = ""

        For Each CLog As CLogInfo In LLogInfo
            If CLog.IsError Then
                WyslacEmail = True
            End If
            TrescLogu &= Wspolne_RALSAZA.dt2str(CLog.DT, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska) & " " & CLog.Opis & System.Environment.NewLine
        Next

        If WyslacEmail Then
            Wynik = WyslijInfoEmail(TrescLogu, TematEmail)
        End If

        Return Wynik
    End Function

    ''' <summary>
    ''' Uses the same line format as the e-mail body: the Polish-formatted time, a space, then the
    ''' entry text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim Wynik As String = ""
        For Each CLog As CLogInfo In LLogInfo
            Wynik &= Wspolne_RALSAZA.dt2str(CLog.DT, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska) & " " & CLog.Opis & System.Environment.NewLine
        Next

        Return Wynik
    End Function

    ''' <summary>
    ''' Returns a fixed error text without trying to send when e-mail was never configured;
    ''' otherwise it passes on SendEmail's result.
    ''' </summary>
    Private Function WyslijInfoEmail(Wiadomosc As String, Tytul As String) As String
        If (LEmailSMTPPort > 0) AndAlso Not String.IsNullOrEmpty(LEmailOd) AndAlso Not String.IsNullOrEmpty(LEmailDo) Then
            Return Wspolne_RALSAZA.SendEmail(LEmailOd, LEmailDo, LEmailLogin, LEmailHaslo, LEmailSMTP, Tytul, Wiadomosc, LEmailSMTPPort, Nothing, False, LEmailSSL, "", "", "", False, False, "")
        Else
            Return "Błedne parametry wysyłki"
        End If
    End Function

    ''' <summary>
    ''' Records the call time rather than a caller-supplied one. It opens the file in append mode
    ''' with the Windows-1250 code page and closes it again on each call, so no handle is kept
    ''' between writes.
    ''' </summary>
    Public Sub ZapiszLog(Opis As String, Optional CzyBlad As Boolean = False)
        SyncLock LTrwaZapisLock
            Try
                LLogInfo.Add(New CLogInfo(Opis, Date.Now, CzyBlad))

                Dim Plik As New IO.StreamWriter(LLogFile, True, System.Text.Encoding.GetEncoding(1250))
                Plik.WriteLine(zapisz_log_dt() & Opis)
                Plik.Close()
                Plik.Dispose()
            Catch ex As Exception

            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Builds the prefix for each file line: the short date and short time in the current culture,
    ''' ending with a space so the text follows directly.
    ''' </summary>
    Friend Shared Function zapisz_log_dt() As String
        Return Date.Today.ToShortDateString() & " " & Date.Now.ToShortTimeString() & " "
    End Function

End Class
