Imports System.Data.SqlClient

''' <summary>
''' The warehouse link: a menu of the warehouses of sl_Magazyn. MagazynId &lt; 1 means none chosen.
''' </summary>
Public Class GT_WyborMagazynu
    Private ReadOnly cmb As New ComboMenuBox

    Public ReadOnly Property Zainicjowany As Boolean
        Get
            Return cmb.Zainicjowany
        End Get
    End Property

    Public ReadOnly Property MagazynId As Integer
        Get
            Return If(cmb.CzekaNaWybor, -1, cmb.WybraneId)
        End Get
    End Property

    ''' <summary>MagId: magazyn wybrany na starcie (nieznany: brak wyboru). Ostatni argument: nie używany.</summary>
    Public Function Init(Link As LinkLabel, Conn As SqlConnection, MagId As Integer, Rezerwa As Boolean) As Boolean
        If Not cmb.Init(Link, False, "") Then Return False
        Return cmb.Dodaj(Conn, "SELECT mag_Id, mag_Symbol + ' - ' + mag_Nazwa AS Nazwa FROM dbo.sl_Magazyn ORDER BY mag_Symbol", "mag_Id", "Nazwa", If(MagId > 0, MagId, -2), Nothing)
    End Function

    Public Sub Zakoncz()
        cmb.Zakoncz()
    End Sub
End Class
