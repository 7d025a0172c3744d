' Builds and saves one collective price-correction document for one customer, optionally narrowed
' to one buyer, from the turnover rows already loaded in DTObroty. WyliczWystawKorekte first walks
' the matching rows, keeps only the selected documents, and sums net and gross values per goods
' group and VAT rate. It also collects the corrected document numbers and raises a flag for every
' marker column set on any of those rows. It then opens a new document through OSF, adds one
' rebate position per non-zero sum, copies the collected flags onto it through the two small
' helpers at the end, and saves it directly or after the user edits it. The warehouse is switched
' to the documents' own one for the duration and always restored.
Imports Wspolne_RALSAZA.Szyfrowanie
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Threading
Imports System.Net.Mail
Imports Wspolne_RALSAZA.ustawieniaRalsaZa
Imports InsERT

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns 0 when the correction was issued or when no matching rows were found, -1 when
    ''' summing or issuing failed, and -2 when the user chose to stop the batch after a
    ''' currency-rate error.
    ''' </summary>
    Private Function WyliczWystawKorekte(KhId As Integer, KoId As Integer, Waluta As String, DokIds As List(Of Integer), RabatPrc As Decimal, MagazynIdDokumentu As Integer, ZbiorczeWystKFS As Boolean, KhNazwa As String, KoNazwa As String) As Integer
        '
        'w KhId oraz koId przekazane sa identyfikatory Kh_Id oraz kupującego ko_id (jesli nie zerowe to do konkretnego kupującego)
        '
        'W DokIds przekazane sa identyfikatory dokumentow jakie korektujemy.
        '

        Dim KsiegujKorekte As Boolean = True
        ' KsiegujKorekte starts true and is cleared by any failure; it alone decides between the
        ' results 0 and -1.
        Dim DataKorekty As DateTime
        Dim DataDo As DateTime
        Dim OpisOkresu As String
        ' Each entry accumulates the totals of one goods group and VAT rate pair, and each becomes
        ' one position on the correction.
        Dim ListaStawekVAT As List(Of cStawkiVAT) = New List(Of cStawkiVAT)
        ' Holds every corrected document once, keyed by DokId, and is passed to the log call after
        ' saving.
        Dim ListaDok As List(Of cNumeryDok) = New List(Of cNumeryDok)
        Dim StatusOkresOld As String
        Dim PoleWlasneOperLog As String
        Dim PozKorekty As InsERT.SuPozycjaKorekty
        Dim StawkaVAT As cStawkiVAT
        Dim OpisPozycji As String
        Dim NumeryKorygowanych As String
        Dim IdDokKorekty As Integer
        Dim TrybPLN As Boolean
        Dim WybranoDokumenty As Boolean
        Dim GrupaTw As Boolean
        Dim VPL As Boolean
        ' Each Jest flag is true if at least one selected row has a positive value in its matching
        ' column, and then the whole correction gets that marker.
        Dim JestPZP As Boolean = False
        Dim JestJPKVAT_SW As Boolean = False
        Dim JestJPKVAT_EE As Boolean = False
        Dim JestJPKVAT_TP As Boolean = False
        Dim JestJPKVAT_WNT As Boolean = False
        Dim JestJPKVAT_D As Boolean = False
        Dim JestJPKVAT_MRT As Boolean = False
        Dim JestJPKVAT_MRUZ As Boolean = False
        Dim JestJPKVAT_I42 As Boolean = False
        Dim JestJPKVAT_I63 As Boolean = False
        Dim JestJPKVAT_SPV As Boolean = False
        Dim JestJPKVAT_SPVDO As Boolean = False
        Dim JestJPKVAT_MPVPR As Boolean = False
        Dim JestJPKVAT_GTU1 As Boolean = False
        Dim JestJPKVAT_GTU2 As Boolean = False
        Dim JestJPKVAT_GTU3 As Boolean = False
        Dim JestJPKVAT_GTU4 As Boolean = False
        Dim JestJPKVAT_GTU5 As Boolean = False
        Dim JestJPKVAT_GTU6 As Boolean = False
        Dim JestJPKVAT_GTU7 As Boolean = False
        Dim JestJPKVAT_GTU8 As Boolean = False
        Dim JestJPKVAT_GTU9 As Boolean = False
        Dim JestJPKVAT_GTU10 As Boolean = False
        Dim JestJPKVAT_GTU11 As Boolean = False
        Dim JestJPKVAT_GTU12 As Boolean = False
        Dim JestJPKVAT_GTU13 As Boolean = False

        ' The name becomes a suffix starting on a new line, appended to every error message below,
        ' e.g. "Dla kontrahenta: X (Y)" when a buyer is given.
        If Not String.IsNullOrEmpty(KhNazwa) Then
            KhNazwa = NewLine(1) + "Dla kontrahenta: " + KhNazwa + If(KoId > 0 AndAlso Not String.IsNullOrEmpty(KoNazwa), " (" + KoNazwa + ")", "")
        End If

        PoleWlasneOperLog = ""

        DataKorekty = dtk.Value
        ' Drops the time of day so the issue date is a bare date.
        DataKorekty = New DateTime(DataKorekty.Year, DataKorekty.Month, DataKorekty.Day)

        Dim DataOd = GT_Okres.DataOd
        DataDo = GT_Okres.DataDo
        ' The period text is shown in the header reference, in the position descriptions and in
        ' nothing else.
        OpisOkresu = dt2str(DataOd, Daty2StrEnum.Dt2StrPolska) + " - " + dt2str(DataDo, Daty2StrEnum.Dt2StrPolska)

        ' The status text is saved here and put back at the end; DoEvents lets the label repaint
        ' while this runs on the UI thread.
        StatusOkresOld = lb_status.Text
        lb_status.Text = "Wyliczam korektę..."
        SS1.Refresh()
        Application.DoEvents()

        ' In PLN mode the złoty columns are summed for every row; otherwise only the
        ' foreign-currency columns of rows in exactly this currency can be used.
        If Waluta = "PLN" Then
            TrybPLN = True
        Else
            TrybPLN = False
        End If

        ' An empty or missing list means every row of the customer is corrected, not none of them.
        If DokIds Is Nothing OrElse DokIds.Count = 0 Then     'wybrano dokumenty do skorygowania
            WybranoDokumenty = False
        Else
            WybranoDokumenty = True
        End If

        'TUTAJ MAMY FOR DO PRZEANLIZOWANIA TYCH WSYSTKICH SZCZEGOLOW
        GrupaTw = ch_KorektaGrupyTwarowe.Checked
        VPL = konf.VBool2
        NumeryKorygowanych = ""
        ' The filter text takes the form "kh_Id=12 AND ko_id=3"; with KoId zero it covers all
        ' buyers of the customer.
        Dim rows() As DataRow = DTObroty.Select("kh_Id=" + KhId.ToString + If(KoId > 0, " AND ko_id=" + KoId.ToString, ""))
        For Each row In rows
            Dim IdDok As Integer = row("dok_id")
            Dim WybranoDok As Boolean = False
            ' Linear search of the selected ids; a row not on the list is skipped entirely and
            ' adds neither flags, numbers nor amounts.
            If WybranoDokumenty Then
                'czy to nalezy to wybranych?
                For Each Id As Integer In DokIds
                    If Id = IdDok Then
                        WybranoDok = True
                        Exit For
                    End If
                Next
            Else
                WybranoDok = True
            End If

            If WybranoDok Then    'jest na liscie dokumentow do korekty??, albo lista nei istnieje
                'dodajemy ten numer dok do listy numerow dokumentow
                Dim j As Integer = ListaDok.FindIndex(Function(x) x.DokId = IdDok)
                ' DBNull is checked first because comparing DBNull with 0 would throw; null and 0
                ' both leave the flag unset.
                If Not IsDBNull(row("MPP")) AndAlso row("MPP") > 0 Then                     'zalogowac czy podzielono platnosc iloto
                    JestPZP = True
                End If
                If Not IsDBNull(row("JPK_SW")) AndAlso row("JPK_SW") > 0 Then
                    JestJPKVAT_SW = True
                End If
                If Not IsDBNull(row("JPK_EE")) AndAlso row("JPK_EE") > 0 Then
                    JestJPKVAT_EE = True
                End If
                If Not IsDBNull(row("JPK_TP")) AndAlso row("JPK_TP") > 0 Then
                    JestJPKVAT_TP = True
                End If
                If Not IsDBNull(row("JPK_WNT")) AndAlso row("JPK_WNT") > 0 Then
                    JestJPKVAT_WNT = True
                End If
                If Not IsDBNull(row("JPK_D")) AndAlso row("JPK_D") > 0 Then
                    JestJPKVAT_D = True
                End If
                If Not IsDBNull(row("JPK_MRT")) AndAlso row("JPK_MRT") > 0 Then
                    JestJPKVAT_MRT = True
                End If
                If Not IsDBNull(row("JPK_MRUZ")) AndAlso row("JPK_MRUZ") > 0 Then
                    JestJPKVAT_MRUZ = True
                End If
                If Not IsDBNull(row("JPK_I42")) AndAlso row("JPK_I42") > 0 Then
                    JestJPKVAT_I42 = True
                End If
                If Not IsDBNull(row("JPK_I63")) AndAlso row("JPK_I63") > 0 Then
                    JestJPKVAT_I63 = True
                End If
                If Not IsDBNull(row("JPK_SPV")) AndAlso row("JPK_SPV") > 0 Then
                    JestJPKVAT_SPV = True
                End If
                If Not IsDBNull(row("JPK_SPVDO")) AndAlso row("JPK_SPVDO") > 0 Then
                    JestJPKVAT_SPVDO = True
                End If
                If Not IsDBNull(row("JPK_MPVPR")) AndAlso row("JPK_MPVPR") > 0 Then
                    JestJPKVAT_MPVPR = True
                End If
                If Not IsDBNull(row("JPK_GTU1")) AndAlso row("JPK_GTU1") > 0 Then
                    JestJPKVAT_GTU1 = True
                End If
                If Not IsDBNull(row("JPK_GTU2")) AndAlso row("JPK_GTU2") > 0 Then
                    JestJPKVAT_GTU2 = True
                End If
                If Not IsDBNull(row("JPK_GTU3")) AndAlso row("JPK_GTU3") > 0 Then
                    JestJPKVAT_GTU3 = True
                End If
                If Not IsDBNull(row("JPK_GTU4")) AndAlso row("JPK_GTU4") > 0 Then
                    JestJPKVAT_GTU4 = True
                End If
                If Not IsDBNull(row("JPK_GTU5")) AndAlso row("JPK_GTU5") > 0 Then
                    JestJPKVAT_GTU5 = True
                End If
                If Not IsDBNull(row("JPK_GTU6")) AndAlso row("JPK_GTU6") > 0 Then
                    JestJPKVAT_GTU6 = True
                End If
                If Not IsDBNull(row("JPK_GTU7")) AndAlso row("JPK_GTU7") > 0 Then
                    JestJPKVAT_GTU7 = True
                End If
                If Not IsDBNull(row("JPK_GTU8")) AndAlso row("JPK_GTU8") > 0 Then
                    JestJPKVAT_GTU8 = True
                End If
                If Not IsDBNull(row("JPK_GTU9")) AndAlso row("JPK_GTU9") > 0 Then
                    JestJPKVAT_GTU9 = True
                End If
                If Not IsDBNull(row("JPK_GTU10")) AndAlso row("JPK_GTU10") > 0 Then
                    JestJPKVAT_GTU10 = True
                End If
                If Not IsDBNull(row("JPK_GTU11")) AndAlso row("JPK_GTU11") > 0 Then
                    JestJPKVAT_GTU11 = True
                End If
                If Not IsDBNull(row("JPK_GTU12")) AndAlso row("JPK_GTU12") > 0 Then
                    JestJPKVAT_GTU12 = True
                End If
                If Not IsDBNull(row("JPK_GTU13")) AndAlso row("JPK_GTU13") > 0 Then
                    JestJPKVAT_GTU13 = True
                End If
                ' A document appears on many turnover rows, so its number is added only the first
                ' time, giving e.g. "A1,A2" with no leading comma.
                If j < 0 Then
                    ListaDok.Add(New cNumeryDok(IdDok, row("dok_NrPelny").ToString))
                    NumeryKorygowanych = NumeryKorygowanych + If(String.IsNullOrEmpty(NumeryKorygowanych), "", ",") + row("dok_NrPelny").ToString
                End If

                Dim GrupaTwId As Integer = row("tw_IdGrupa")
                Dim VatId As Integer = row("ob_VatId")
                ' The key is the group id together with the VAT id, whether or not group mode is
                ' ticked; j is reused here and now tells whether a new entry must be appended
                ' below.
                j = ListaStawekVAT.FindIndex(Function(x) (x.GrupaTw = GrupaTwId AndAlso x.vat_id = VatId))

                If j < 0 Then
                    StawkaVAT = New cStawkiVAT()
                    StawkaVAT.GrupaTw = GrupaTwId
                    StawkaVAT.vat_id = VatId
                    StawkaVAT.vat_brutto = 0
                    StawkaVAT.vat_netto = 0
                    ' Rate, symbol and group name come from the first row of the pair; later rows
                    ' only add to the sums.
                    StawkaVAT.vat_prc = row("ob_VatProc")
                    StawkaVAT.vat_symbol = row("vat_symbol")
                    StawkaVAT.GrupaNazwa = row("GrupaTw")
                Else
                    StawkaVAT = ListaStawekVAT(j)
                End If

                If TrybPLN Then
                    StawkaVAT.vat_netto += row("WartNetto")
                    StawkaVAT.vat_brutto += row("WartBrutto")
                Else
                    ' String.Compare is case-sensitive, so "eur" and "EUR" count as different
                    ' currencies.
                    If String.Compare(row("dok_Waluta"), Waluta) = 0 Then
                        StawkaVAT.vat_netto += row("WartNettoW")
                        StawkaVAT.vat_brutto += row("WartBruttoW")
                    Else             'waluta obca w wartoscigach na poziomie dokumentu sie nei zgadza z rzadanym parametrem korekty a nie wybrabno rzeliczenia na złotówki wierszy
                        ' A row in another currency cannot be summed without conversion, so the
                        ' whole correction is abandoned and Exit For leaves the row loop, not just
                        ' this row.
                        blad("Błąd wyliczenia korekty. Waluta dokumentu inna niż waluta korekty, a nie wybrano przeliczenia na PLN" + KhNazwa, Nothing, Nothing, Nothing)
                        KsiegujKorekte = False
                        Exit For
                    End If
                End If

                ' The new entry is appended only after its first amounts were added, so a row
                ' failing on currency never leaves an empty entry behind.
                If j < 0 Then
                    ListaStawekVAT.Add(StawkaVAT)
                End If
            End If
        Next

        ' With no matching rows nothing is issued, yet KsiegujKorekte stays true and the caller
        ' gets 0.
        If KsiegujKorekte AndAlso ListaStawekVAT.Count > 0 Then       'NIC NIE KSIEGUJEMY GDY NIE ZNALEZIONO W DANYM KREMENACIE ANI JEDNEJ POZYCJI PRZY TEJ SETI USTAWIEN
            If GrupaTw Then
                ' In group mode the key is name plus the rate padded to "00.00", e.g. "Napoje"
                ' with 8 becomes "Napoje08.00", so rates below 100 sort correctly as text.
                ListaStawekVAT.Sort(Function(x, y) (x.GrupaNazwa + x.vat_prc.ToString("00.00")).CompareTo(y.GrupaNazwa + y.vat_prc.ToString("00.00")))
            Else
                ListaStawekVAT.Sort(Function(x, y) x.vat_prc.CompareTo(y.vat_prc))
            End If

            ' Reversing the ascending sort puts the highest rate (or last group name) first, e.g.
            ' rates 5, 8, 23 become 23, 8, 5.
            ListaStawekVAT.Reverse()
            lb_status.Text = "Wystawiam korektę..."
            SS1.Refresh()
            Application.DoEvents()

            ' The current warehouse is remembered and set back once the correction has been
            ' closed, also after an error or a stop.
            Dim idmg As Integer = OSF.MagazynId()
            ' oDok is a form-level field, not a local, so it stays reachable from the catch block
            ' and from the edit step below.
            Try
                OSF.UstawMagazyn(MagazynIdDokumentu)
                oDok = OSF.DokManager().DodajKFSn()
                oDok.DataWystawienia = DataKorekty
                oDok.DoDokumentuDataWystawienia = DataKorekty
                oDok.DoDokumentuNumerPelny = "za: " + OpisOkresu
                oDok.KontrahentId = KhId
                If KoId > 0 Then oDok.OdbiorcaId = KoId
                oDok.WalutaSymbol = Waluta
                ' Only a foreign currency needs a rate; a failed rate fetch does not stop the
                ' document unless the user says so.
                If String.Compare(Waluta, "PLN") <> 0 Then            'przeliczamy tylko jesli nie PLN
                    Try
                        oDok.PobierzKursWalutyWgParametrow()
                    Catch ex As Exception
                        ' In a batch run the user may stop the whole batch: the open document is
                        ' closed, the warehouse restored and -2 returned; answering No, or a
                        ' single run, carries on with the document as it is.
                        If ZbiorczeWystKFS Then
                            If JR.Utils.GUI.Forms.FlexibleMessageBox.Show("<c>Wystąpił błąd podczas automatycznego pobierania kursów waluty" + KhNazwa + "<cr>Opis błędu: " + ex.Message + "<cr><cr><b>Czy przerwać wystawianie korekt ?", "Pytanie", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                                oDok.Zamknij()
                                OSF.UstawMagazyn(idmg)
                                Return -2
                            End If
                        Else
                            blad("~Błąd" + KhNazwa, ex, Nothing, Nothing)
                        End If
                    End Try
                End If

                For Each StawkaVAT In ListaStawekVAT
                    ' Pairs whose net sum is exactly zero get no position, e.g. a sale and its
                    ' full return in the same period.
                    If StawkaVAT.vat_netto <> 0 Then
                        PozKorekty = oDok.Pozycje.Dodaj(UslTwId)
                        ' Quantity and net price are the same before and after, and the rebate
                        ' goes from 0 to RabatPrc, so the rebate is the only change; a net of 1000
                        ' with RabatPrc 5 gives 950 after correction.
                        PozKorekty.IloscJm = 1
                        PozKorekty.IloscJmPoKorekcie = 1
                        PozKorekty.VatId = StawkaVAT.vat_symbol
                        PozKorekty.VatIdPoKorekcie = StawkaVAT.vat_symbol
                        PozKorekty.CenaNettoPrzedRabatem = StawkaVAT.vat_netto
                        PozKorekty.RabatProcent = 0
                        PozKorekty.CenaNettoPrzedRabatemPoKorekcie = StawkaVAT.vat_netto
                        PozKorekty.RabatProcentPoKorekcie = RabatPrc
                        OpisPozycji = ""
                        ' The description may combine both parts, e.g. "Grupa: Napoje za okres
                        ' ...", or stay empty when neither option is on, and then Opis is left
                        ' untouched.
                        If GrupaTw Then
                            OpisPozycji = "Grupa: " + StawkaVAT.GrupaNazwa
                        End If
                        If VPL Then
                            OpisPozycji = OpisPozycji + " za okres " + OpisOkresu
                        End If
                        If Not String.IsNullOrEmpty(OpisPozycji) Then        'moze nie byc np test trybu PLN a nie zaznaczono odpowiedniegoparametru
                            PozKorekty.Opis = OpisPozycji
                        End If
                        ' Every position gets the same reason, the one chosen in the form's
                        ' picker.
                        PozKorekty.PrzyczynaKorektyId = cmdD_PrzyczynaKorekty.WybraneId
                    End If
                Next

                If konf.VBool1 Then
                    ' The list of corrected numbers is cut to its first 500 characters so a long
                    ' batch still fits.
                    oDok.Uwagi = Strings.Left("Korekta do: " + NumeryKorygowanych, 500)
                End If
                ' Totals are recalculated after all positions exist and before the markers and the
                ' save.
                oDok.Przelicz()



                ' Split payment is set only from version 5900 of the connected system and only if
                ' any source row had it.
                If Myconn.GTWersja >= 5900 Then
                    If JestPZP Then
                        UstawPodzielonaPlatnosc(oDok)
                    End If
                End If


                ' The markers need version 6400 or later; each one is copied only when its flag
                ' was raised by at least one selected row.
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_SW Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVatSW)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_EE Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVatEE)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_TP Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVatTP)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_WNT Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVatTT_WNT)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_D Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVatTT_D)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_MRT Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVatMR_T)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_MRUZ Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVatMR_UZ)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_I42 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVatI_42)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_I63 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVatI_63)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_SPV Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVatB_SPV)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_SPVDO Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVatB_SPV_DOSTAWA)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_MPVPR Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVatB_MPV_PROWIZJA)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU1 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat01_NapojeAlk)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU2 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat02_Paliwa)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU3 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat03_OlejeOpal)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU4 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat04_Tyton)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU5 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat05_Odpady)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU6 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat06_UrzElektr)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU7 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat07_Pojazdy)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU8 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat08_MetSzla)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU9 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat09_Leki)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU10 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat10_Budynki)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU11 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat11_UslPrzenoUprGaz)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU12 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat12_UslNiemat)
                    End If
                End If
                If Myconn.GTWersja >= 6400 Then
                    If JestJPKVAT_GTU13 Then
                        UstawJPKVAT(oDok, InsERT.OznaczenieJpkVatEnum.gtaOznaczJpkVat13_UslTransIMag)
                    End If
                End If

                ' In edit mode wyswietl_dok runs on its own thread while this loop keeps the form
                ' responsive, checking watektrwa every 100 ms; the loop ends only when watektrwa
                ' is cleared, and Zapisz is not called on this path.
                If ch_EdytujKorektePoWystawieniu.Checked Then
                    OSF.SetActiveWindowsSfera(True, Me)
                    Dim ThreadKorekta As New Thread(AddressOf wyswietl_dok)
                    ThreadKorekta.IsBackground = False
                    watektrwa = True
                    ThreadKorekta.Start()
                    While watektrwa
                        Thread.Sleep(100)
                        Application.DoEvents()
                    End While
                    OSF.SetActiveWindowsSfera(False, Me)
                Else
                    ' Without editing the document is saved straight away with no user step.
                    oDok.Zapisz()
                End If

                ' An identifier and full number are present only if the document was actually
                ' saved, so a cancelled edit or failed save falls to -1 here.
                If Not IsDBNull(oDok.Identyfikator) AndAlso Not IsDBNull(oDok.NumerPelny) Then
                    IdDokKorekty = oDok.Identyfikator
                    PoleWlasneOperLog = oDok.NumerPelny
                Else
                    IdDokKorekty = -1              'cos sie wykraczylo i nie ma zapisanego numeru korekty
                End If

                ' The document is closed before logging, whether or not it was saved.
                oDok.Zamknij()
                If IdDokKorekty > 0 Then
                    ' Only a saved correction is logged against the corrected documents, with its
                    ' number as the logged text.
                    ZapiszLogPoleWlasneFlaga(ListaDok, IdDokKorekty, PoleWlasneOperLog, KhId)
                    KsiegujKorekte = True
                Else
                    KsiegujKorekte = False           'zakomunikoweano juz ewentualny blad wystawiania dokumentu
                End If

                ' Restored on success here, on a stop in the rate prompt, and in the catch below,
                ' so every path out of the Try puts the previous warehouse back.
                OSF.UstawMagazyn(idmg)

            Catch ex As System.Exception
                ' Any error while building or saving is shown with the customer suffix and turned
                ' into the -1 result; the open document is closed before the warehouse is
                ' restored.
                blad("Błąd wystawienia korekty" + KhNazwa, ex, Nothing, Nothing)
                KsiegujKorekte = False
                If oDok IsNot Nothing Then oDok.Zamknij()
                OSF.UstawMagazyn(idmg)
            End Try
        End If

        ' Restores the status text saved at the start, also when nothing was issued.
        lb_status.Text = StatusOkresOld
        SS1.Refresh()
        Application.DoEvents()

        If KsiegujKorekte Then
            WyliczWystawKorekte = 0
        Else
            WyliczWystawKorekte = -1
        End If
    End Function

    ''' <summary>
    ''' Marks the whole document for split payment; called only when a source row had it set.
    ''' </summary>
    Private Sub UstawPodzielonaPlatnosc(ByRef oDok As InsERT.SuDokument)
        oDok.PodzielonaPlatnosc = True
    End Sub

    ''' <summary>
    ''' Switches one marker on for the whole document; the second argument being True turns it on
    ''' rather than off.
    ''' </summary>
    Private Sub UstawJPKVAT(ByRef oDok As InsERT.SuDokument, JPKVAT As InsERT.OznaczenieJpkVatEnum)
        oDok.UstawOznaczenieJpkVat(JPKVAT, True)
    End Sub

End Class
