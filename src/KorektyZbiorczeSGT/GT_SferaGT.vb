''' <summary>
''' Starts and ends Sfera (the InsERT library) for the database and GT user in Myconn and hands out
''' its managers. There is no separate Subiekt window here.
''' </summary>
Public Class GT_SferaGT

    ''' <summary>
    ''' Sfera's main object; Nothing until SferaStart succeeds.
    ''' </summary>
    Public oSGT As InsERT.Sfera = Nothing
    ''' <summary>
    ''' Navireo is not started by this program, so this stays Nothing.
    ''' </summary>
    Public oNav As Object = Nothing
    Private Myconn As Wspolne_RALSAZA.StructBazaSQL_NonCOM = Nothing

    ''' <summary>
    ''' Starts Sfera with the server, database, SQL login, GT user and GT password in Myconn.
    ''' False when it fails (e.g. a wrong GT password); the caller reports it.
    ''' </summary>
    Public Function SferaStart(Myconn As Wspolne_RALSAZA.StructBazaSQL_NonCOM, Produkt As InsERT.ProduktEnum, fm As Form, b As Boolean, b2 As Boolean) As Boolean
        Me.Myconn = Myconn
        Try
            oSGT = New InsERT.Sfera(Myconn.server, Myconn.database, Myconn.login, Myconn.password, Myconn.GTUserId, Myconn.GTUserHaslo, Produkt)
            oSGT.Uruchom()
            Return True
        Catch ex As Exception
            oSGT = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ends Sfera and closes Myconn's SqlConnection.
    ''' </summary>
    Public Sub ZamknijSfera(b As Boolean)
        Try
            If oSGT IsNot Nothing Then oSGT.Zakoncz()
        Catch ex As Exception
        End Try
        oSGT = Nothing
        If Myconn IsNot Nothing Then Wspolne_RALSAZA.ZamknijSQL(Myconn.SqlConn)
    End Sub

    Public Function MagazynId() As Integer
        Return oSGT.MagazynId
    End Function

    Public Sub UstawMagazyn(MagId As Integer)
        oSGT.MagazynId = MagId
    End Sub

    Public Function DokManager() As InsERT.SuDokumentyManager
        Return oSGT.SuDokumentyManager
    End Function

    Public ReadOnly Property TwManager As InsERT.TowaryManager
        Get
            Return oSGT.TowaryManager
        End Get
    End Property

    Public ReadOnly Property KhManager As InsERT.KontrahenciManager
        Get
            Return oSGT.KontrahenciManager
        End Get
    End Property

    ''' <summary>
    ''' Sfera's windows open inside this program's process, so there is no other window to bring
    ''' forward or back: nothing to do.
    ''' </summary>
    Public Sub SetActiveWindowsSfera(Aktywne As Boolean, fm As Form)
    End Sub
End Class
