Imports System.Data.SqlClient

''' <summary>
''' Modal list of customers (kh__Kontrahent with the name of the main address) with the given ids
''' ticked; returns the ticked ones, an empty list when cancelled.
''' </summary>
Public Class GT_KhList
    Public Enum RodzajKontrahentowEnum
        OdbirocyDostawcy
    End Enum

    Public Structure StrKhResult
        Public KhId As Integer
        Public khSymbol As String
        Public khNazwa As String
    End Structure

    ''' <summary>Filtr: tekst szukania na starcie; Zaznaczone: id zaznaczone na starcie. Argumenty Rezerwa: nie używane.</summary>
    Public Shared Function GTKhListInit(Wlasciciel As Form, Conn As SqlConnection, Rodzaj As RodzajKontrahentowEnum, Rezerwa1 As Boolean, Rezerwa2 As Boolean, Rezerwa3 As Boolean,
                                        Rezerwa4 As Boolean, Rezerwa5 As Boolean, Rezerwa6 As Boolean, Rezerwa7 As Boolean, Filtr As String, Zaznaczone As List(Of Integer)) As List(Of StrKhResult)
        Dim wynik As New List(Of StrKhResult)
        Dim dt As New DataTable
        Dim sql As String = "SELECT K.kh_Id, K.kh_Symbol AS Symbol, ISNULL(A.adr_Nazwa,'') AS Nazwa FROM dbo.kh__Kontrahent K " &
                            "LEFT JOIN dbo.adr__Ewid A ON (A.adr_IdObiektu=K.kh_Id AND A.adr_TypAdresu=1) ORDER BY K.kh_Symbol"
        If Not Wspolne_RALSAZA.sql_Select(Conn, True, dt, sql, "Błąd odczytu listy kontrahentów", Nothing, 1500, Nothing) Then Return wynik
        For Each r As DataRow In GT_TwList.PokazListe(Wlasciciel, "Wybierz kontrahentów", dt, "kh_Id", True, Filtr, Zaznaczone)
            wynik.Add(New StrKhResult With {.KhId = CInt(r("kh_Id")), .khSymbol = r("Symbol").ToString, .khNazwa = r("Nazwa").ToString})
        Next
        Return wynik
    End Function
End Class
