' Works out the unit price for a document line from the values held in selCmd's parameters.
' PresmFixProdCena is steered by which price radio button is checked, and PresmFixProdCenaM by the
' number in PredvidenaCenaM. A chosen base price may be replaced by UnvForsSer, UnvUslKomerc or
' CenaKgrPresm results, then brought to the form's tax setting: a price kept with tax is divided
' by 1 + @procosn/100 when the tax box is clear, and a price kept without tax is multiplied when
' it is ticked. Both methods use PresmNabCenaOdLanvenex for document-supplied purchase prices,
' while ZapametiPrethNabCenaOdLanvenex and ProvRazlGot copy earlier prices into form fields.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Imports WTrgP.rtnZelez
Imports WTrgP.CDSINIT
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math


Partial Public Class MaskDokrStavki
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result goes back through ByRef Cena. Each branch loads a base value from a selCmd
    ''' parameter first, so Cena keeps its incoming value only where no branch assigns it, e.g.
    ''' btnCena0 with an empty OrgEdSoa, or a failed NajdiCeniITar. wSoaRabat changes only on the
    ''' PresmNabCenaOdLanvenex path, and OdTekRedicaVoGrid gates every CenaKgrPresm step.
    ''' </summary>
    Private Sub PresmFixProdCena(ByRef Cena As Decimal, ByVal selCmd As SqlCommand, ByVal OrgEdSoa As String, ByVal wSifArt As String, ByRef wSoaRabat As Decimal, ByVal OdTekRedicaVoGrid As Boolean)
        Dim wProcentZgol As Decimal
        Dim wProcOsn As Decimal
        Dim DaliSoDanok As String
        Dim Prn0 As String
        Dim Vra As Decimal
        ' Prn0 is the document-level switch that, alongside TekParam.VleciKatPros, lets btnCena0
        ' take the FIFO purchase price.
        Prn0 = bVoForma.MojDokr.VleciKatProsORG
        If btnCena1.Checked = True Then
            Cena = ObjVoDec(selCmd.Parameters("@dogcena").Value)
            ' The override sources are exclusive and tried in order: UnvForsSer when a prefix is
            ' set, CeniForsSer is "D" and the article passes DozvKakoSifraNaVozilo; then the
            ' contract-condition lookup; then the other-party list; then CenaKgrPresm.
            If TekParam.PrefixForsSer <> "" AndAlso TekParam.CeniForsSer = "D" AndAlso Kluc.DozvKakoSifraNaVozilo(wSifArt) = True Then
                UnvForsSer.PresmBaznaCenaSer(OrgEdSoa, wSifArt, "1", Cena)

            ElseIf bVoForma.UslCeniFixIma = True Then


                ' The Boolean result is not acted on, and the tax conversion below runs on
                ' whatever Cena holds after the call.
                If UnvUslKomerc.NajdiUslCena(True, 1, wSifArt, bVoForma.MojDokr.Sifra_Kup, Cena, bVoForma.MojDokr.Datum_dok, bVoForma.UslCeniFixMap, wProcentZgol) = False Then


                End If

            ElseIf bVoForma.CenovZaKDrugo1 = "D" AndAlso bVoForma.SegaKomintKDrugo1 <> "" Then


                ' This applies only to price 1, and only when CenovZaKDrugo1 is "D" and
                ' SegaKomintKDrugo1 is not empty. It looks up that code instead of the document's
                ' Sifra_Kup.
                If UnvUslKomerc.NajdiUslCena1(1, wSifArt, bVoForma.SegaKomintKDrugo1, Cena, bVoForma.MojDokr.Datum_dok, wProcentZgol) = False Then


                End If
            Else ' poglavina
                ' CenaKgrPresm runs only for the grid's current row and only when CenaGol is
                ' non-zero. Here it runs before the tax conversion below, which is the reverse of
                ' the order in PresmFixProdCenaM.
                If TekParam.KonvZelezo = "D" AndAlso bTekZelPellelor.CenaGol <> 0 Then
                    If OdTekRedicaVoGrid = True Then

                        CenaKgrPresm(Cena, selCmd.Parameters("@procosn").Value, bVoForma.chkSoDanok.Checked)
                    End If
                End If
            End If
            ' Example: with Cena1SoDanok "D", the box clear, @dogcena 118 and @procosn 18, the
            ' result is 118 / 1.18 = 100. With "N" and the box ticked, 100 becomes 118. Any other
            ' combination or flag value leaves Cena as it is.
            If TekParam.Cena1SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                Cena = Cena / (1 + wProcOsn / 100)
            ElseIf TekParam.Cena1SoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                Cena = Cena * (1 + wProcOsn / 100)
            End If

        ElseIf btnCena2.Checked = True Then
            Cena = ObjVoDec(selCmd.Parameters("@malcena").Value)

            If TekParam.PrefixForsSer <> "" AndAlso TekParam.CeniForsSer = "D" AndAlso Kluc.DozvKakoSifraNaVozilo(wSifArt) = True Then
                UnvForsSer.PresmBaznaCenaSer(OrgEdSoa, wSifArt, "2", Cena)
            ElseIf bVoForma.UslCeniFixIma = True Then
                If UnvUslKomerc.NajdiUslCena(True, 2, wSifArt, bVoForma.MojDokr.Sifra_Kup, Cena, bVoForma.MojDokr.Datum_dok, bVoForma.UslCeniFixMap, wProcentZgol) = False Then


                End If
            Else ' poglavina

                ' Unlike price 1, this step replaces the @malcena value with
                ' bTekZelPellelor.CenaMal before recalculating.
                If TekParam.KonvZelezo = "D" AndAlso bTekZelPellelor.CenaMal <> 0 Then
                    If OdTekRedicaVoGrid = True Then

                        ' Here the base comes from bTekZelPellelor.CenaMal, not from @malcena.
                        Cena = bTekZelPellelor.CenaMal
                        CenaKgrPresm(Cena, selCmd.Parameters("@procosn").Value, bVoForma.chkSoDanok.Checked)

                    End If
                End If
            End If
            If TekParam.Cena2SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                Cena = Cena / (1 + wProcOsn / 100)
            ElseIf TekParam.Cena2SoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                Cena = Cena * (1 + wProcOsn / 100)
            End If

        ElseIf btnCena3.Checked = True Then
            Cena = ObjVoDec(selCmd.Parameters("@gotcena").Value)
            ' Price 3 has UnvForsSer and contract overrides but no CenaKgrPresm step.
            If TekParam.PrefixForsSer <> "" AndAlso TekParam.CeniForsSer = "D" AndAlso Kluc.DozvKakoSifraNaVozilo(wSifArt) = True Then
                UnvForsSer.PresmBaznaCenaSer(OrgEdSoa, wSifArt, "3", Cena)
            ElseIf bVoForma.UslCeniFixIma = True Then
                If UnvUslKomerc.NajdiUslCena(True, 3, wSifArt, bVoForma.MojDokr.Sifra_Kup, Cena, bVoForma.MojDokr.Datum_dok, bVoForma.UslCeniFixMap, wProcentZgol) = False Then


                End If
            End If
            If TekParam.Cena3SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                Cena = Cena / (1 + wProcOsn / 100)
            ElseIf TekParam.Cena3SoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                Cena = Cena * (1 + wProcOsn / 100)
            End If

        ElseIf btnSpeCena.Checked = True Then
            ' The special price has no override source; only the tax conversion applies.
            Cena = ObjVoDec(selCmd.Parameters("@specena").Value)
            If TekParam.CenaSpeSoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                Cena = Cena / (1 + wProcOsn / 100)
            ElseIf TekParam.CenaSpeSoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                Cena = Cena * (1 + wProcOsn / 100)
            End If

        ElseIf btnKatNabCena.Checked = True Then
            ' For "D" or "F", PresmNabCenaOdLanvenex sets Cena and wSoaRabat and does its own tax
            ' handling, so nothing follows it here.
            Select Case bVoForma.MojDokr.NabCenaOdLanvenex
                Case "D", "F"
                    PresmNabCenaOdLanvenex(selCmd, Cena, bVoForma.MojDokr.NabCenaOdLanvenex, bVoForma.chkSoDanok.Checked, wSoaRabat)
                Case Else
                    ' Under any of these flags, @nabavna is treated as a net price and tax is
                    ' added only when the box is ticked, e.g. 100 at 18% gives 118.
                    If TekParam.DM5 = "D" OrElse TekParam.UpMal _
                    OrElse bVoForma.bNabCKatArtBezDDV = "D" Then  'upsuv cena so DDV; od Sarajevo; cena ne treba da se presmetuva
                        Cena = ObjVoDec(selCmd.Parameters("@nabavna").Value)
                        If bVoForma.chkSoDanok.Checked = True Then

                            wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                            Cena = Cena * (1 + wProcOsn / 100)
                        End If
                    Else


                        ' Otherwise @nabavna is treated as gross and reduced only when the box is
                        ' clear, e.g. 118 at 18% gives 100.
                        Cena = ObjVoDec(selCmd.Parameters("@nabavna").Value)

                        If bVoForma.chkSoDanok.Checked = False Then
                            wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                            Cena = Cena / (1 + wProcOsn / 100)
                        End If

                    End If
            End Select
        Else
            ' NabFifoPresmetana records that OdrNNabCena produced the price, so the catalog and
            ' planned-price lookups below are skipped for this call.
            Dim NabFifoPresmetana As Boolean = False
            If btnCena0.Checked Then
                If TekParam.VleciKatPros = "D" OrElse Prn0 = "D" Then
                    ' FIFO pricing needs both NabFifo "D" and VlIzl "I"; otherwise btnCena0 falls
                    ' through to the lookups below.
                    If bVoForma.MojDokr.NabFifo = "D" AndAlso bVoForma.MojDokr.VlIzl = "I" Then


                        Call OdrNNabCena(selCmd, Cena)
                        NabFifoPresmetana = True
                    End If
                End If
            End If
            If NabFifoPresmetana = False Then
                If btnCena0.Checked AndAlso OrgEdSoa <> "" Then
                    If bVoForma.MojDokr.VleciPlanskaC = "D" Then
                        Dim ProcOsn As Decimal
                        ProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                        ' NajdiPlanskaC receives the rate, article, org unit, document date and
                        ' tax box state, and returns its price in Vra, which then replaces Cena.
                        Call NajdiPlanskaC(ProcOsn, wSifArt, OrgEdSoa, bVoForma.MojDokr.Datum_dok, Vra, bVoForma.chkSoDanok.Checked)
                        Cena = Vra
                        If DaliSoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then


                            wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                            Cena = Cena / (1 + wProcOsn / 100)
                        ElseIf DaliSoDanok = "N" And bVoForma.chkSoDanok.Checked Then

                            wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                            Cena = Cena * (1 + wProcOsn / 100)
                        End If
                    Else


                        ' Cena changes only when NajdiCeniITar returns True; the tax conversion
                        ' then depends on DaliSoDanok as it stands after the call. On False, Cena
                        ' keeps its prior value.
                        If UnvMater.NajdiCeniITar(OrgEdSoa, wSifArt, Vra, "", 0, "", "", DaliSoDanok) = True Then
                            Cena = Vra
                            If DaliSoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                                wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                                Cena = Cena / (1 + wProcOsn / 100)
                            ElseIf DaliSoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                                wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                                Cena = Cena * (1 + wProcOsn / 100)
                            End If
                        End If
                    End If
                ElseIf btnFakturna.Checked Then
                    ' The invoice price takes its tax form from Cena1SoDanok, not from a flag of
                    ' its own.
                    Cena = ObjVoDec(selCmd.Parameters("@fakturna").Value)
                    If TekParam.Cena1SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                        wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                        Cena = Cena / (1 + wProcOsn / 100)
                    ElseIf TekParam.Cena1SoDanok = "N" And bVoForma.chkSoDanok.Checked Then
                        wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                        Cena = Cena * (1 + wProcOsn / 100)
                    End If

                End If
            End If
        End If
        ' The markup applies after every branch, FIFO and purchase prices included. Example: 100
        ' with ProcMarza 25 gives 125.0. Math.Round defaults to banker's rounding, so 11.45 rounds
        ' to 11.4.
        If bVoForma.FraMarza = "M" AndAlso bVoForma.MojDokr.ProcMarza <> 0 Then
            Cena = Math.Round(Cena * (1 + bVoForma.MojDokr.ProcMarza / 100), 1)
        End If
    End Sub
    ''' <summary>
    ''' Mirrors PresmFixProdCena for the chkMagSoDanok box, with the source picked by
    ''' PredvidenaCenaM: 1 to 3 are list prices, and CeniFixKolku+1 to +4 are catalog, special,
    ''' purchase and invoice. For example, with CeniFixKolku 3, codes 4 to 7 select those four.
    ''' There is no markup step and no discount output.
    ''' </summary>
    Private Sub PresmFixProdCenaM(ByRef Cena As Decimal, ByVal selCmd As SqlCommand, ByVal OrgEdSoa As String, ByVal wSifArt As String, ByVal OdTekRedicaVoGrid As Boolean)
        Dim wProcentZgol As Decimal
        Dim wProcOsn As Decimal
        Dim DaliSoDanok As String
        Dim Prn0 As String
        Dim Vra As Decimal
        Prn0 = bVoForma.MojDokr.VleciKatProsORG
        ' The +2 and +3 codes are tested before 1 to 3, so they win if the codes overlap.
        If PredvidenaCenaM = TekParam.CeniFixKolku + 2 Then
            Cena = ObjVoDec(selCmd.Parameters("@specena").Value)
            If TekParam.CenaSpeSoDanok = "D" And bVoForma.chkMagSoDanok.Checked = False Then
                wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                Cena = Cena / (1 + wProcOsn / 100)
            ElseIf TekParam.CenaSpeSoDanok = "N" And bVoForma.chkMagSoDanok.Checked Then
                wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                Cena = Cena * (1 + wProcOsn / 100)
            End If

        ElseIf PredvidenaCenaM = TekParam.CeniFixKolku + 3 Then

            Select Case bVoForma.MojDokr.NabCenaOdLanvenex
                Case "D", "F"
                    ' A literal passed ByRef goes through a temporary, so the discount written by
                    ' PresmNabCenaOdLanvenex is dropped here.
                    PresmNabCenaOdLanvenex(selCmd, Cena, bVoForma.MojDokr.NabCenaOdLanvenex, bVoForma.chkMagSoDanok.Checked, 0)
                Case Else
                    ' Here @nabavna is always treated as gross. The DM5, UpMal and
                    ' bNabCKatArtBezDDV switches used in PresmFixProdCena play no part.
                    Cena = ObjVoDec(selCmd.Parameters("@nabavna").Value)
                    If bVoForma.chkMagSoDanok.Checked = False Then
                        wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                        Cena = Cena / (1 + wProcOsn / 100)
                    End If
            End Select

        Else

            If PredvidenaCenaM = TekParam.CeniFixKolku + 1 Then

                If TekParam.VleciKatPros = "D" OrElse Prn0 = "D" Then
                    ' Compared with PresmFixProdCena, this also requires IgnVleciKatProsPrima to
                    ' differ from "D".
                    If bVoForma.MojDokr.NabFifo = "D" AndAlso bVoForma.MojDokr.VlIzl = "I" AndAlso bVoForma.IgnVleciKatProsPrima <> "D" Then
                        Call OdrNNabCena(selCmd, Cena)
                        ' Leaving here stops the catalog lookup just below from replacing the FIFO
                        ' price.
                        Exit Sub
                    End If
                End If
            End If
            ' There is no planned-price option on this path; only NajdiCeniITar is consulted, and
            ' a False result leaves Cena unchanged.
            If PredvidenaCenaM = TekParam.CeniFixKolku + 1 AndAlso OrgEdSoa <> "" Then
                If UnvMater.NajdiCeniITar(OrgEdSoa, wSifArt, Vra, "", 0, "", "", DaliSoDanok) = True Then
                    Cena = Vra
                    If DaliSoDanok = "D" And bVoForma.chkMagSoDanok.Checked = False Then
                        wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                        Cena = Cena / (1 + wProcOsn / 100)
                    ElseIf DaliSoDanok = "N" And bVoForma.chkMagSoDanok.Checked Then
                        wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                        Cena = Cena * (1 + wProcOsn / 100)
                    End If
                End If
            ElseIf PredvidenaCenaM = 1 Then
                Cena = ObjVoDec(selCmd.Parameters("@dogcena").Value)
                If TekParam.PrefixForsSer <> "" AndAlso TekParam.CeniForsSer = "D" AndAlso Kluc.DozvKakoSifraNaVozilo(wSifArt) = True Then
                    UnvForsSer.PresmBaznaCenaSer(OrgEdSoa, wSifArt, "1", Cena)
                ElseIf bVoForma.UslCeniFixIma = True Then
                    If UnvUslKomerc.NajdiUslCena(True, 1, wSifArt, bVoForma.MojDokr.Sifra_Kup, Cena, bVoForma.MojDokr.Datum_dok, bVoForma.UslCeniFixMap, wProcentZgol) = False Then

                    End If
                End If
                ' In this method the tax conversion runs before CenaKgrPresm, so CenaKgrPresm sees
                ' a price already in the box's tax form.
                If TekParam.Cena1SoDanok = "D" And bVoForma.chkMagSoDanok.Checked = False Then
                    wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                    Cena = Cena / (1 + wProcOsn / 100)
                ElseIf TekParam.Cena1SoDanok = "N" And bVoForma.chkMagSoDanok.Checked Then
                    wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                    Cena = Cena * (1 + wProcOsn / 100)
                End If
                If TekParam.KonvZelezo = "D" Then
                    If bTekZelPellelor.CenaGol <> 0 Then
                        If OdTekRedicaVoGrid = True Then

                            CenaKgrPresm(Cena, selCmd.Parameters("@procosn").Value, bVoForma.chkMagSoDanok.Checked)
                        End If
                    End If
                End If
            ElseIf PredvidenaCenaM = 2 Then
                ' Price 2 here has no CenaKgrPresm step.
                Cena = ObjVoDec(selCmd.Parameters("@malcena").Value)
                If TekParam.PrefixForsSer <> "" AndAlso TekParam.CeniForsSer = "D" AndAlso Kluc.DozvKakoSifraNaVozilo(wSifArt) = True Then
                    UnvForsSer.PresmBaznaCenaSer(OrgEdSoa, wSifArt, "2", Cena)
                ElseIf bVoForma.UslCeniFixIma = True Then
                    If UnvUslKomerc.NajdiUslCena(True, 2, wSifArt, bVoForma.MojDokr.Sifra_Kup, Cena, bVoForma.MojDokr.Datum_dok, bVoForma.UslCeniFixMap, wProcentZgol) = False Then

                    End If
                End If
                If TekParam.Cena2SoDanok = "D" And bVoForma.chkMagSoDanok.Checked = False Then
                    wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                    Cena = Cena / (1 + wProcOsn / 100)
                ElseIf TekParam.Cena2SoDanok = "N" And bVoForma.chkMagSoDanok.Checked Then
                    wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                    Cena = Cena * (1 + wProcOsn / 100)
                End If
            ElseIf PredvidenaCenaM = 3 Then
                Cena = ObjVoDec(selCmd.Parameters("@gotcena").Value)
                ' Price 3 has only the contract-condition override, with no UnvForsSer step.
                If bVoForma.UslCeniFixIma = True Then
                    If UnvUslKomerc.NajdiUslCena(True, 3, wSifArt, bVoForma.MojDokr.Sifra_Kup, Cena, bVoForma.MojDokr.Datum_dok, bVoForma.UslCeniFixMap, wProcentZgol) = False Then
                    End If
                End If
                If TekParam.Cena3SoDanok = "D" And bVoForma.chkMagSoDanok.Checked = False Then
                    wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                    Cena = Cena / (1 + wProcOsn / 100)
                ElseIf TekParam.Cena3SoDanok = "N" And bVoForma.chkMagSoDanok.Checked Then
                    wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                    Cena = Cena * (1 + wProcOsn / 100)
                End If
            ElseIf PredvidenaCenaM = TekParam.CeniFixKolku + 4 Then
                Cena = ObjVoDec(selCmd.Parameters("@fakturna").Value)
                If TekParam.Cena1SoDanok = "D" And bVoForma.chkMagSoDanok.Checked = False Then
                    wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                    Cena = Cena / (1 + wProcOsn / 100)
                ElseIf TekParam.Cena1SoDanok = "N" And bVoForma.chkMagSoDanok.Checked Then
                    wProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                    Cena = Cena * (1 + wProcOsn / 100)
                End If
            End If
        End If
    End Sub
    Private Function PresmNabCenaOdLanvenex(ByVal selCmd As SqlCommand, ByRef Cena As Decimal, ByVal wDaliNabCenaOdLanvenex As String, ByVal DaliSoDanok As Boolean, ByRef wSoaRabat As Decimal) As Boolean
        Dim lb0 As Boolean
        Dim ProcOsn As Decimal

        wSoaRabat = -1
        If wDaliNabCenaOdLanvenex = "F" Then   ' ako pregazuvanjeto e fakturna cena
            Cena = ObjVoDec(selCmd.Parameters("@SoaDokCena").Value)
            wSoaRabat = ObjVoDec(selCmd.Parameters("@SoaUces").Value)
            If DaliSoDanok = False Then

                ProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                Cena = Cena / (1 + ProcOsn / 100)
            End If
        Else
            Cena = ObjVoDec(selCmd.Parameters("@SoaNabCena").Value)
            If DaliSoDanok = True Then

                ProcOsn = CType(selCmd.Parameters("@procosn").Value, Decimal)
                Cena = Cena * (1 + ProcOsn / 100)
            End If
        End If
        PresmNabCenaOdLanvenex = lb0
    End Function
    ''' <summary>
    ''' Stores the purchase price in bBeseNabavnaKata without touching Cena. For "F" it applies the
    ''' discount with no tax change, so 200 with 10 gives 180. Otherwise it adds tax, so 100 at 18%
    ''' gives 118.
    ''' </summary>
    Private Sub ZapametiPrethNabCenaOdLanvenex(ByVal selCmd As SqlCommand, ByVal wDaliNabCenaOdLanvenex As String)
        Dim WProcOsn As Decimal

        If wDaliNabCenaOdLanvenex = "F" Then   ' ako pregazuvanjeto e fakturna cena
            bBeseNabavnaKata = ObjVoDec(selCmd.Parameters("@SoaDokCena").Value) * (1 - ObjVoDec(selCmd.Parameters("@SoaUces").Value) / 100)
        Else
            ' Option Strict Off allows the Object parameter value to be converted to Decimal
            ' implicitly.
            WProcOsn = selCmd.Parameters("@procosn").Value
            bBeseNabavnaKata = ObjVoDec(selCmd.Parameters("@SoaNabCena").Value) * (1 + WProcOsn / 100)
        End If
    End Sub
    Private Sub ProvRazlGot(ByVal selCmd As SqlCommand, ByVal PCena As Decimal)
        bBeseOrigGot = CDec(selCmd.Parameters("@gotcena").Value)
    End Sub
    ''' <summary>
    ''' Shows pnlFce first, then calls FcePresm.
    ''' </summary>
    Private Sub PrikFceSite()
        pnlFce.BringToFront()
        FcePresm()
    End Sub
    ''' <summary>
    ''' Shows pnlSkol by bringing it in front of the other panels.
    ''' </summary>
    Private Sub PrikSKolSite()
        pnlSkol.BringToFront()
    End Sub

End Class
