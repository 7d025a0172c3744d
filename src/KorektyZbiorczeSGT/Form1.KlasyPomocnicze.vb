' Nested data holders for the form: one VAT rate with its net and gross amounts and goods group,
' and one document id paired with its number.
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend Class cStawkiVAT
        Friend vat_id As Integer = -1
        Friend vat_symbol As String = ""
        Friend vat_prc As Decimal = 0D
        Friend vat_netto As Decimal = 0D
        Friend vat_brutto As Decimal = 0D
        Friend GrupaTw As Integer = -1
        Friend GrupaNazwa As String = ""
    End Class

    Friend Class cNumeryDok
        Friend DokId As Integer = -1
        Friend DokNr As String = ""

        ''' <summary>
        ''' Declaring this constructor removes the parameterless one, so every instance needs an id
        ''' and a number when created.
        ''' </summary>
        Public Sub New(LDokId As Integer, LNumerDok As String)
            DokId = LDokId
            DokNr = LNumerDok
        End Sub
    End Class
End Class
