' Adds material-turnover and order drill-down behaviour to the shared report-preview form. When a
' row is clicked, the stored procedure name selects a branch. Stock and price branches open an
' article stock card using the unit, group and dates stored by the SMR_* setup methods. Order
' branches offer a menu whose admin entries can relink or update the order and then close the
' form. Each matched branch sets DaliImaAkcija and jumps to label 1, and the final check shows
' "Nema nareden izvestaj" only when no branch matched.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine

Public Class IzvPreglSMR
    Inherits WTrgP.IzvPreglOpst

    ''' <summary>
    ''' Organisational unit passed to every article-card drill-down; it is set by each SMR_* setup
    ''' method.
    ''' </summary>
    Public gSifraOe As String = ""
    ''' <summary>
    ''' Unit group passed to KarticaArt. Only SMR_ZalDat and SMR_CenZalPellelor set it, so after
    ''' SMR_VlezIzlezSostojba it keeps its previous or empty value.
    ''' </summary>
    Public gGrupaOe As String = ""
    Public gKupuvacDobavuvac As KupuvacDobavuvac
    Public gKto As String = ""
    Public gFiltTab As FilterTabela = Nothing
    Public PrProm As Decimal

    Public sSifNal, sBrNal, sDatNal As String
    Public SifZa As String = ""
    Public sDatDokOd, sDatDokDo, sDatum As Date
    ''' <summary>
    ''' When True, the turnover drill-down passes empty strings instead of sDatDokOd and sDatDokDo
    ''' as the card's date range.
    ''' </summary>
    Public sSiteDatumi As Boolean
    ''' <summary>
    ''' AdminOpcii extends the order menu with five link and status actions, and PoArtikli makes the
    ''' control-trail report per-article.
    ''' </summary>
    Public AdminOpcii, PoArtikli As Boolean

    ''' <summary>
    ''' Besides the base arguments, it stores the optional-column and hidden-column name arrays
    ''' through the base-class OpcKoloniSet and NevidliviKoloniSet.
    ''' </summary>
    Public Sub New(ByVal ImeReport As String, _
                   ByVal ImeNaStoredProc As String, _
                   ByVal ReportNaslov As String, _
                   ByVal Komentar As String, _
                   ByVal Avtor As String, _
                   ByVal acOpcKoloni() As String, _
                   ByVal acNevidliviKoloni() As String)

        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)

        OpcKoloniSet = acOpcKoloni
        NevidliviKoloniSet = acNevidliviKoloni

    End Sub

    ''' <summary>
    ''' The procedure name is compared against lower-case literals after trimming. DaliImaAkcija
    ''' becomes True as soon as a branch matches, before any work that could fail.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)

        Dim DaliImaAkcija As Boolean
        Dim StrSifArt, StrSDatDok, StrDDatDok As String
        Dim StrSifOeNar, StrSifNar, StrBrNar, StrNarID As String

        Dim sStP As String = sImeStProc.ToLower.Trim
        Dim sIm As String = ImeNaPoleto.ToLower.Trim
        DaliImaAkcija = False

        Try
            '***********************************
            'MATERIJALEN PROMET
            '***********************************
            '******************************************************************************************************
            If sStP = "sp_smr_promet" Then
                DaliImaAkcija = True
                StrSifArt = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString
                ' The all-dates flag wins over the stored range. Otherwise both bounds are
                ' formatted with ToShortDateString.
                If sSiteDatumi = True Then
                    StrSDatDok = ""
                    StrDDatDok = ""
                Else
                    StrSDatDok = sDatDokOd.ToShortDateString
                    StrDDatDok = sDatDokDo.ToShortDateString
                End If
                IzvMater.KarticaArt("G", gSifraOe, StrSifArt, "", StrSDatDok, StrDDatDok, _
                                    RastiOpagja.Rastecki, gGrupaOe, DaNe.Ne, "", DaNe.Ne)
                ' Jumps past the remaining procedure checks to the final flag test; the flag is
                ' already True, so no message appears.
                GoTo 1
            End If

            '******************************************************************************************************
            If sStP = "sp_smr_zaldat" Then
                DaliImaAkcija = True
                StrSifArt = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString
                ' The stock-at-date card gets an empty start and sDatum as the end, so the card
                ' runs up to that single date.
                StrSDatDok = ""
                StrDDatDok = sDatum.ToShortDateString
                IzvMater.KarticaArt("G", gSifraOe, StrSifArt, "", StrSDatDok, StrDDatDok, _
                                    RastiOpagja.Rastecki, gGrupaOe, DaNe.Ne, "", DaNe.Ne)
                GoTo 1
            End If

            '******************************************************************************************************
            If sStP = "sp_smr_cenzal_pellelor" _
            Or sStP = "sp_smr_cenzal_alt" Then
                ' Both price-and-stock procedures share the stock-at-date drill-down, using sDatum
                ' as the only bound.
                DaliImaAkcija = True
                StrSifArt = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString
                StrSDatDok = ""
                StrDDatDok = sDatum.ToShortDateString
                IzvMater.KarticaArt("G", gSifraOe, StrSifArt, "", StrSDatDok, StrDDatDok, _
                                    RastiOpagja.Rastecki, gGrupaOe, DaNe.Ne, "", DaNe.Ne)
                GoTo 1
            End If

            '******************************************************************************************************
            'VM IzvPregled14Vm
            '******************************************************************************************************
            If sStP = "sp_vm_pregled_narac" _
            Or sStP = "sp_vm_pregled_narac_art" Then
                DaliImaAkcija = True
                StrSifOeNar = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
                StrSifNar = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Nar").ToString
                StrBrNar = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Nar").ToString
                StrNarID = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("NarId"))
                ' Needs non-empty unit, type and number, and the number must convert to a positive
                ' integer with Konv.TxtVoInt. For example, "0" or non-numeric text shows no menu
                ' and no message.
                If StrSifOeNar <> "" And StrSifNar <> "" And StrBrNar <> "" Then
                    If Konv.TxtVoInt(StrBrNar) > 0 Then
                        Dim TmpStrArr(2) As String
                        TmpStrArr(0) = resTek.GetStrRob("pregled-na-dok")
                        TmpStrArr(1) = resTek.GetStrRob("kontr-trail")
                        TmpStrArr(2) = resTek.GetStrRob("nisto")

                        Dim CollOpciiNar() As String = TmpStrArr

                        If AdminOpcii = True Then
                            ' ReDim Preserve keeps the three base captions at indices 0–2 and
                            ' appends five admin captions at 3–7.
                            ReDim Preserve CollOpciiNar(7)

                            CollOpciiNar(3) = resTek.GetStrRob("kontr-oslobodi") '"Oslobodi od povrzano"
                            CollOpciiNar(4) = resTek.GetStrRob("kontr-vrzi") '"Povrzi so primka"
                            CollOpciiNar(5) = resTek.GetStrRob("kontr-dodaj-dopolna") '"Dopolna s porackata"
                            CollOpciiNar(6) = resTek.GetStrRob("kontr-status-nar") '"Realiziraj narackata"
                            CollOpciiNar(7) = resTek.GetStrRob("kontr-nar-ispor") '"Pomosh za isporaka"
                        End If

                        ' The branches below treat the returned value as the caption index plus
                        ' one. For example, "kontr-vrzi" at index 4 maps to 5 and VrziNar. The
                        ' "nisto" entry maps to 3, which has no branch and so does nothing.
                        Dim OpcNarVo As Integer = 1
                        If Izbor.OpciiGrp("izberi-opcija", CollOpciiNar, OpcNarVo) = True Then
                            If OpcNarVo = 1 Then
                                IzvMater.Naracka("E", StrSifOeNar, StrSifNar, StrBrNar, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
                            ElseIf OpcNarVo = 4 Then
                                ' When a link or status operation reports success, the form closes
                                ' and the method returns at once, so nothing further runs against
                                ' the closed form.
                                If UnvDokNarVrski.OslobodiNar(Konv.TxtVoInt(StrNarID), Konv.TxtVoInt(StrSifNar)) Then
                                    Me.Close()
                                    Exit Sub
                                End If
                            ElseIf OpcNarVo = 5 Then
                                If UnvDokNarVrski.VrziNar(Konv.TxtVoInt(StrNarID), Konv.TxtVoInt(StrSifNar)) Then
                                    Me.Close()
                                    Exit Sub
                                End If

                            ElseIf OpcNarVo = 6 Then
                                If UnvDokNarVrski.DodajDopolna(Konv.TxtVoInt(StrNarID), Konv.TxtVoInt(StrSifNar)) Then
                                    Me.Close()
                                    Exit Sub
                                End If
                            ElseIf OpcNarVo = 2 Then
                                ' Opens the control-trail analysis limited to this order through
                                ' StrNarID, with fixed dates of today, and forwards AdminOpcii.
                                Dim KakovRepVo As KakovReport = KakovReport.Standarden
                                If PoArtikli = True Then KakovRepVo = KakovReport.PoArtikl
                                IzvSMR.SMAnalNaracki("G", "", "", "", "", True, Date.Today, Date.Today, "", VlezIzlez.Site, "", "", _
                                                      KakovRepVo, DaNe.Da, "", "", Sostojba.Site, "", "", "", "", _
                                                      MaterUsl.Site, KakovReport.Standarden, "", "", DaNe.Ne, "", DaNe.Ne, _
                                                      Podreduvanje.Nema, True, Date.Today, Date.Today, "", "", "", "", "", "", _
                                                      "", "", "", True, Date.Today, Date.Today, DaNe.Ne, DaNe.Ne, "", Sostojba.Site, StrNarID, AdminOpcii)
                            ElseIf OpcNarVo = 8 Then
                                IzvSMR.SMNarIspor("G", StrSifOeNar, StrSifNar, StrBrNar)
                            ElseIf OpcNarVo = 7 Then
                                'Set statusot i odma izlistaj
                                If UnvDokNarVrski.SetStatusNarRealiz(Konv.TxtVoInt(StrNarID), _
                                                                     Konv.TxtVoInt(StrSifNar)) Then
                                    Me.Close()
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception is shown as its message, and control then continues to label 1. The
            ' final message still depends only on whether a branch matched.
            MsgBox(ex.Message)
        End Try


1:
        If DaliImaAkcija = False Then
            MsgBox("Nema nareden izvestaj")
        End If

    End Sub

    ''' <summary>
    ''' Prepares the turnover drill-down by storing the unit, the all-dates flag and the range; it
    ''' leaves gGrupaOe unchanged.
    ''' </summary>
    Public Sub SMR_VlezIzlezSostojba(ByVal wSifOe As String, ByVal wSiteDatumi As Boolean, _
                                     ByVal wDatumOd As Date, ByVal wDatumDo As Date)

        gSifraOe = wSifOe
        sSiteDatumi = wSiteDatumi
        sDatDokOd = wDatumOd
        sDatDokDo = wDatumDo
        sSiteDatumi = wSiteDatumi

    End Sub

    ''' <summary>
    ''' Prepares the stock-at-date drill-down by storing unit, group and the cut-off date read by
    ''' the sp_smr_zaldat branch.
    ''' </summary>
    Public Sub SMR_ZalDat(ByVal wSifOe As String, ByVal wGrupaOe As String, ByVal wDatum As Date)
        gSifraOe = wSifOe
        gGrupaOe = wGrupaOe
        sDatum = wDatum
    End Sub

    ''' <summary>
    ''' Same state as SMR_ZalDat; it feeds the two price-and-stock procedures, which share the
    ''' stock-at-date card.
    ''' </summary>
    Public Sub SMR_CenZalPellelor(ByVal wSifOe As String, ByVal wGrupaOe As String, ByVal wDatum As Date)

        gSifraOe = wSifOe
        gGrupaOe = wGrupaOe
        sDatum = wDatum

    End Sub

End Class
