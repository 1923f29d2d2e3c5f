' Prints the documents of the current warehouse document after it is saved, and holds two small
' form helpers and the left-menu list. PecatiTekObjekt goes through several stages in a fixed
' order. A receipt document ("V") or a transfer (Sifra_Za "3") prints its calculation and
' attachment forms. An issue document ("I") or a transfer then prints its fiscal receipt,
' invoices, dispatch notes and purchase-price notes, and optionally transport orders and food
' commercial documents. Labels come last. Each stage reads TekParam defaults, lets
' MojDokr.KolkuDokPec override the copy counts, and asks through Izbor.Opcii or Msg.Norrelor
' before printing.
Imports System.IO.Ports

Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Runtime.InteropServices

Partial Public Class MaskDokr
    Inherits MaskOpst

    Protected Overrides Sub PecatiTekObjekt()
        Dim Status As Greski

        Dim Sorta As String

        ' sifOrg is the organisational unit used for all issue-side prints. SifOrgPG starts equal
        ' to it but is switched to the receiving unit for transfers on the receipt side.
        Dim sifOrg As String = txtSifra_oe.Text
        Dim SifOrgPG As String = sifOrg


        ' A document marked SamoNivel "D" only gets the PecCistaNivel print, and the method
        ' returns before any other stage.
        If MojDokr.SamoNivel = "D" Then
            PecCistaNivel()
            Exit Sub
        End If

        ' Sorta is passed unchanged to every FakturaKalkulacija call. It is "N" when the document
        ' code appears in the comma-separated TipDTrebBezDDV list, otherwise "X".
        Sorta = "X"


        If TipDTrebBezDDV <> "" Then
            Dim i As Integer
            Dim pgg() As String = TipDTrebBezDDV.Split(",")
            For i = 0 To UBound(pgg)
                If MojDokr.Sifra_dok = pgg(i) Then
                    Sorta = "N"
                    Exit For
                End If
            Next
        End If


        ' Transfers (Sifra_Za "3") pass this receipt-side block and also the issue-side block
        ' below, so both sets of forms are printed for them.
        If MojDokr.VlIzl = "V" Or MojDokr.Sifra_Za = "3" Then
            Dim KolkuPriem As Integer = 0
            Dim KolkuPrList As Integer = 0
            Dim BazObrazecPriem As String = "KAL"

            ' Base form code precedence, from lowest to highest: "KAL", then Zemi.DefObrazecPriem,
            ' then TekParam.DefObrazecPriem, then the document's own TipObr. A TipObr of "TRE" is
            ' treated as "PRI".
            If Zemi.DefObrazecPriem <> "" Then
                BazObrazecPriem = Zemi.DefObrazecPriem
            End If
            If TekParam.DefObrazecPriem <> "" Then
                BazObrazecPriem = TekParam.DefObrazecPriem
            End If
            If MojDokr.TipObr <> "" Then
                BazObrazecPriem = MojDokr.TipObr

                If BazObrazecPriem = "TRE" Then
                    BazObrazecPriem = "PRI"
                End If
            End If

            Dim ObrazecPriem As TipObrazec

            ' For transfers the receipt forms are printed for the receiving unit from
            ' txtSifra_prim instead of the sending unit.
            If MojDokr.Sifra_Za = "3" Then
                SifOrgPG = txtSifra_prim.Text
            End If


            If BazObrazecPriem = "PLT" Then
                ObrazecPriem = TipObrazec.PLT
                KolkuPriem = 1
            ElseIf BazObrazecPriem = "PLI" Then
                ObrazecPriem = TipObrazec.PList
                KolkuPrList = 1
            ElseIf BazObrazecPriem = "PRI" Then
                ObrazecPriem = TipObrazec.Priemnica
                KolkuPrList = 1
            Else
                ObrazecPriem = TipObrazec.Kalkulacija
                KolkuPriem = 1
            End If

            Dim PecPrilog As Boolean = True

            ' Copy counts come from TekParam: the F3Kalk pair for receipts, the F3Pren pair for
            ' transfers. An attachment count above 6 encodes "print as calculation instead of
            ' attachment". For example, 8 becomes 1 copy with PecPrilog False.
            If MojDokr.VlIzl = "V" Then
                KolkuPriem = TekParam.F3KalkKalk
                KolkuPrList = TekParam.F3KalkPrlist
                If KolkuPrList > 6 Then
                    KolkuPrList = KolkuPrList - 7
                    PecPrilog = False
                End If
            Else
                KolkuPriem = TekParam.F3PrenKalk
                KolkuPrList = TekParam.F3PrenPrlist
                If KolkuPrList > 6 Then
                    KolkuPrList = KolkuPrList - 7
                    PecPrilog = False
                End If

                ' Only when the configured transfer count is zero or negative does a match of the
                ' document code in the comma-separated lists force one copy.
                If KolkuPriem <= 0 Then
                    If Array.IndexOf(F3PrenKalkTipd.Split(","), MojDokr.Sifra_dok.ToString()) >= 0 Then
                        KolkuPriem = 1 'prenos na KALKULACIJA
                    End If
                End If

                If KolkuPrList <= 0 Then
                    If Array.IndexOf(F3PrenPrListTipd.Split(","), MojDokr.Sifra_dok.ToString()) >= 0 Then
                        KolkuPrList = 1 'prenos na PRILOG NA KALKULACIJJA
                    End If
                End If

            End If

            Dim broj_n As String
            Dim broj_NPr As String
            Dim TxtKolku As String

            ' broj_n and broj_NPr are the prompt keys shown to the user next to the two counts.
            ' They follow the chosen form and whether the attachment is replaced by a calculation.
            If ObrazecPriem = TipObrazec.PLT Then
                broj_n = "kolku-plt"
            Else
                If ObrazecPriem = TipObrazec.Priemnica Then
                    broj_n = "kolku-pri"
                Else
                    broj_n = "kolku-kalkulacii"
                End If
            End If

            broj_NPr = "kolku-priemni"
            If PecPrilog = False Then
                broj_NPr = "kolku-kalkulacii"
            End If

            'PLTPri
            TxtKolku = MojDokr.KolkuDokPec.Trim()
            ' KolkuDokPec characters 5 and 6 (indexes 4 and 5) override the receipt and attachment
            ' counts. For example, "21DN13" gives 1 receipt copy and 3 attachment copies. "--",
            ' blanks or a string shorter than 6 characters keep the configured counts.
            If TxtKolku <> "" Then
                If TxtKolku.Length >= 6 Then
                    TxtKolku = TxtKolku.Substring(4, 2)
                    If TxtKolku.Trim() <> "" Then
                        If TxtKolku <> "--" Then
                            KolkuPriem = Konv.TxtVoInt(TxtKolku.Substring(0, 1))
                            KolkuPrList = Konv.TxtVoInt(TxtKolku.Substring(1, 1))
                        End If
                    End If
                End If
            End If

            Dim DoloniPecatenjeto As Boolean = True

            ' The prompt is shown only when something is to be printed. A negative attachment
            ' count is reset to 0 and only the first count is offered. The returned flag decides
            ' whether printing goes ahead.
            If KolkuPriem > 0 Or KolkuPrList > 0 Then
                If KolkuPrList < 0 Then
                    KolkuPrList = 0
                    DoloniPecatenjeto = Izbor.Opcii("pec-dokumenti", broj_n, KolkuPriem)
                Else
                    DoloniPecatenjeto = Izbor.Opcii("pec-dokumenti", broj_n, KolkuPriem, broj_NPr, KolkuPrList)
                End If
            End If

            If KolkuPriem > 0 Or KolkuPrList > 0 Then
                If DoloniPecatenjeto = True Then
                    Application.DoEvents()


                    ' The form is chosen again from the base code. Here any code other than PLT,
                    ' PRI or KAL maps to the attachment form (PList).
                    If BazObrazecPriem = "PLT" Then
                        ObrazecPriem = TipObrazec.PLT
                    ElseIf BazObrazecPriem = "PRI" Then
                        ObrazecPriem = TipObrazec.Priemnica
                    ElseIf BazObrazecPriem = "KAL" Then
                        ObrazecPriem = TipObrazec.Kalkulacija
                    Else
                        ObrazecPriem = TipObrazec.PList
                    End If

                    ' PecSoVred is passed to the first receipt print only; the second print always
                    ' uses DaNe.Ne.
                    Dim PecSoVred As DaNe = DaNe.Ne

                    If MojDokr.Obrazec = "S" Or MojDokr.Obrazec = "M" And ObrazecPriem = TipObrazec.Priemnica Then
                        PecSoVred = DaNe.Da
                    ElseIf MojDokr.Obrazec = "P" Or MojDokr.Obrazec = "M" And ObrazecPriem = TipObrazec.PLT Then
                        PecSoVred = DaNe.Da
                    End If

                    Try

                        ' A transfer whose document code equals Plt2_Fors_TipD prints through the
                        ' PLT2 form for MojDokr.Sifra_prim. Every other case prints the
                        ' calculation form for SifOrgPG.
                        If MojDokr.Sifra_Za = "3" AndAlso Plt2_Fors_TipD <> "" AndAlso Plt2_Fors_TipD = MojDokr.Sifra_dok Then
                            'pec PLT2 Formi
                            IzvMater.PLT2("P", MojDokr.Sifra_prim, txtSifra_dok.Text, MojDokr.Broj_dok,
                                          "", TipObrazec.PLT, False, KolkuPriem, KojaCena.Osnovna, KojaCena.Osnovna, "",
                                          DaNe.Da, DaNe.Ne)
                        Else
                            IzvMater.FakturaKalkulacija("P", SifOrgPG, txtSifra_dok.Text, MojDokr.Broj_dok, "", ObrazecPriem, False, PecSoVred, KolkuPriem, KojaCena.Osnovna,
                                                    KojaCena.Osnovna, Sorta, DaNe.Ne, DaNe.Da, DaNe.Ne)
                        End If


                        ' The second print uses KolkuPrList copies. Its form is the receipt when
                        ' F3PriMestoPrList is "D", otherwise the attachment, or the calculation
                        ' when PecPrilog was cleared by the count above 6.
                        If F3PriMestoPrList = "D" Then
                            ObrazecPriem = TipObrazec.Priemnica
                        Else
                            If PecPrilog = True Then
                                ObrazecPriem = TipObrazec.PList
                            Else
                                ObrazecPriem = TipObrazec.Kalkulacija
                            End If
                        End If

                        IzvMater.FakturaKalkulacija("P", SifOrgPG, txtSifra_dok.Text, MojDokr.Broj_dok, "", ObrazecPriem, False, DaNe.Ne, KolkuPrList, KojaCena.Osnovna,
                                                    KojaCena.Osnovna, Sorta, DaNe.Ne, DaNe.Da, DaNe.Ne)

                    Catch ex As ArithmeticException
                        ' On an ArithmeticException both receipt-side prints are repeated through
                        ' FakturaKalkulacija with the same arguments. Any other error only shows a
                        ' message box, and the method continues.
                        IzvMater.FakturaKalkulacija("P", SifOrgPG, txtSifra_dok.Text, MojDokr.Broj_dok, "", ObrazecPriem, False, PecSoVred, KolkuPriem, KojaCena.Osnovna,
                                                    KojaCena.Osnovna, Sorta, DaNe.Ne, DaNe.Da, DaNe.Ne)

                        If F3PriMestoPrList = "D" Then
                            ObrazecPriem = TipObrazec.Priemnica
                        Else
                            If PecPrilog = True Then
                                ObrazecPriem = TipObrazec.PList
                            Else
                                ObrazecPriem = TipObrazec.Kalkulacija
                            End If
                        End If

                        IzvMater.FakturaKalkulacija("P", SifOrgPG, txtSifra_dok.Text, MojDokr.Broj_dok, "", ObrazecPriem, False, DaNe.Ne, KolkuPrList, KojaCena.Osnovna,
                                                    KojaCena.Osnovna, Sorta, DaNe.Ne, DaNe.Da, DaNe.Ne)

                    Catch ex As Exception
                        MsgBox(ex.Message, 64, modPrv.resTek.GetStrRob("grespec-vl"))
                    End Try
                End If
            End If
        End If

        ' Issue documents and transfers print their issue-side forms here.
        If MojDokr.VlIzl = "I" Or MojDokr.Sifra_Za = "3" Then

            Try
                ' This fiscal print runs only when a fiscal driver is active or bDefPecFisc is "F"
                ' or "Y". "Y" prints without asking; otherwise the user is asked with "yes" as the
                ' default. The second fiscal block further down covers the opposite configuration.
                ' Errors are reported and printing continues.
                If FiskDriv.AktivenDriv = True Or bDefPecFisc = "F" Or bDefPecFisc = "Y" Then
                    If MojDokr.DaliFisc = "V" Or MojDokr.Obrazec = "S" Or MojDokr.Obrazec = "K" Or MojDokr.Sifra_dok = bPmalDok Then
                        Dim DaliPecFisc As DaNe = DaNe.Da
                        If bDefPecFisc = "Y" Then
                            'pecati na fiskalen ured bez vprasuvanje
                            IzvFiscGeneralen.FiscSmetka(sifOrg, txtSifra_dok.Text, MojDokr.Broj_dok, False, True)
                        Else

                            If Msg.Norrelor("pec-fisc", DaliPecFisc) = True Then

                                IzvFiscGeneralen.FiscSmetka(sifOrg, txtSifra_dok.Text, MojDokr.Broj_dok, False, True)

                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Msg.Por("grpecfisk")
            End Try

            ' Defaults are one invoice, no dispatch notes and no replacement print. They are
            ' replaced by the F3Pren values for transfers or the F3Fri values for issues.
            Dim KolkuFakt As Integer = 1
            Dim KolkuIspr As Integer = 0
            Dim PecZamenska As String = "N"
            Dim PecFaktVnapred As DaNe = DaNe.Da
            Dim PecKopijaIsp As String = "N"

            If MojDokr.Sifra_Za = "3" Then
                KolkuFakt = TekParam.F3PrenFri
                KolkuIspr = TekParam.F3PrenIsp
                PecZamenska = TekParam.F3PrenDaliIsp

                ' When the partner loaded by Sifra_prim has a buyer code different from
                ' Sifra_Prev, the dispatch-note copies are folded into the invoice count. For
                ' example, 1 invoice and 2 notes become 2 invoices, 0 notes, and no replacement.
                ' If loading fails, nothing changes.
                If FirDrugo5 = "D" AndAlso MojDokr.Sifra_Prev <> "" Then
                    Dim SmeniPravec As Boolean = False

                    Dim pp As New BazaOrgEd
                    If pp.Podigni(MojDokr.Sifra_prim, PodigniOpcii.Postoecki, Status) = True Then
                        If pp.Sifra_Kup <> "" AndAlso pp.Sifra_Kup <> MojDokr.Sifra_Prev Then
                            SmeniPravec = True
                        End If
                    End If

                    pp = Nothing
                    If SmeniPravec = True Then
                        KolkuFakt = Math.Max(KolkuFakt, KolkuIspr)
                        KolkuIspr = 0
                        PecZamenska = "N"
                    End If
                End If
            Else
                If MojDokr.VlIzl = "I" Then
                    KolkuFakt = TekParam.F3FriFri
                    KolkuIspr = TekParam.F3FriIsp
                    PecZamenska = TekParam.F3FriDaliIsp
                End If
            End If

            Dim PecIspSoVred As String = TekParam.F3IspVredn
            Dim TxtPecKol As String

            ' KolkuDokPec is padded to 4 characters. Its first four characters give the invoice
            ' count, the dispatch-note count, the replacement/copy flag (used for both PecZamenska
            ' and PecKopijaIsp), and the dispatch value flag. For example, "21DN" gives 2 invoices
            ' and 1 note with flag "D" and value flag "N". Blank or "----" keeps the defaults.
            TxtPecKol = MojDokr.KolkuDokPec.Trim()
            If TxtPecKol <> "" Then
                TxtPecKol = TxtPecKol.PadRight(4)
                If TxtPecKol.Substring(0, 4).Trim() <> "" AndAlso TxtPecKol.Substring(0, 4) <> "----" Then
                    KolkuFakt = Konv.TxtVoInt(TxtPecKol.Substring(0, 1))
                    KolkuIspr = Konv.TxtVoInt(TxtPecKol.Substring(1, 1))
                    PecZamenska = TxtPecKol.Substring(2, 1)
                    PecKopijaIsp = TxtPecKol.Substring(2, 1)
                    PecIspSoVred = TxtPecKol.Substring(3, 1)
                End If
            End If

            ' Any value flag other than "D", including an empty one, is treated as "N".
            If PecIspSoVred <> "D" Then
                PecIspSoVred = "N"
            End If

            Dim ObrazecFakt As TipObrazec

            ObrazecFakt = TipObrazec.Faktura

            ' A document-level form code replaces the invoice form; a receipt form code is turned
            ' into a requisition (Trebuvanje).
            If MojDokr.TipObr <> "" Then
                ObrazecFakt = UnvMater.ObrazecVoKod(MojDokr.TipObr)
                If ObrazecFakt = TipObrazec.Priemnica Then
                    ObrazecFakt = TipObrazec.Trebuvanje
                End If
            End If

            ' The block is entered when there are invoices to print or a replacement is requested,
            ' so dispatch notes can still print with zero invoices.
            If KolkuFakt <> 0 Or PecZamenska <> "N" Then
                Dim broj_n As String

                If ObrazecFakt = TipObrazec.Trebuvanje Then
                    broj_n = "kolku-trebuv"
                Else
                    If MojDokr.Sifra_Za = "3" Then
                        broj_n = "kolku-izlezni"
                    Else
                        broj_n = "kolku-fakturi"
                    End If
                End If

                Dim PecVaseStil As DaNe = DaNe.Ne
                If bFakt_Stil = "D" Then
                    PecVaseStil = UnvMater.PrasajDaliPoStilovi()
                End If

                Dim GotovPecFaktura As DaNe = DaNe.Ne
                If KolkuFakt > 0 Then
                    Dim PecKomin As Boolean
                    ' The document code matches only when it is followed by a comma in
                    ' F3DaliPecKomint. For example, list "10,20," with code 20 yields ",10,20,"
                    ' containing ",20,". Answering "N" or cancelling sets PecFaktVnapred to Ne for
                    ' all later prints.
                    If TekParam.F3DaliPecKomint <> "" AndAlso InStr("," & TekParam.F3DaliPecKomint, "," & txtSifra_dok.Text & ",") > 0 Then
                        PecKomin = True
                        Dim OdgPecKomint As String = "D"
                        PecKomin = Izbor.Opcii("prazen", "dali-pec-komint", OdgPecKomint, 2)
                        If UCase(OdgPecKomint) = "N" OrElse PecKomin = False Then
                            PecFaktVnapred = DaNe.Ne
                        Else
                            PecFaktVnapred = DaNe.Da
                        End If
                    End If

                    Dim DoloniPecatenjeto As Boolean
                    ' For requisitions, when the MaskDokr_Pec_Treb_Norrelor parameter is "D", the
                    ' user also decides whether values are shown. Answering "N" switches to the
                    ' quantities-only requisition form.
                    If ObrazecFakt = TipObrazec.Trebuvanje AndAlso TekParam.ZemiStr("MaskDokr_Pec_Treb_Norrelor") = "D" Then
                        Dim DaPecTreb As String = "D"
                        DoloniPecatenjeto = Izbor.Opcii("pec-dokumenti", "kolku-trebuv", KolkuFakt, _
                               "vredn-da-ne", DaPecTreb)
                        If DaPecTreb.ToUpper = "N" Then
                            ObrazecFakt = TipObrazec.TrebuvanjeKolic
                        End If
                    Else
                        ' When bDaliSodrziEd is "D" or "K", the prompt adds the retail-unit
                        ' question. An answer starting with "D" sets GotovPecFaktura for every
                        ' invoice print.
                        If bDaliSodrziEd = "D" OrElse bDaliSodrziEd = "K" Then
                            Dim OdgMalopr As String = "N"
                            ' For firm code CALNOREL the retail-unit question defaults to "D", unless
                            ' CigFirma is "D".
                            If TekParam.KojaFirma.Trim() = "CALNOREL" AndAlso TekParam.CigFirma <> "D" Then
                                OdgMalopr = "D"
                            End If
                            DoloniPecatenjeto = Izbor.Opcii("pec-dokumenti", broj_n, KolkuFakt, _
                               AltIm.MaloprEdNorrelor("vo-malopr-ed"), OdgMalopr)
                            If OdgMalopr <> "" AndAlso OdgMalopr.Substring(0, 1).ToUpper = "D" Then
                                GotovPecFaktura = DaNe.Da
                            End If
                        Else
                            DoloniPecatenjeto = Izbor.Opcii("pec-dokumenti", broj_n, KolkuFakt)
                        End If
                    End If

                    ' Declining the prompt only cancels the invoices. The fiscal, dispatch,
                    ' transport and label stages below still run.
                    If DoloniPecatenjeto = False Then
                        KolkuFakt = 0
                    End If
                End If

                If KolkuFakt > 0 Then
                    Application.DoEvents()

                    Try
                        Dim SoRaspisani As DaNe = DaNe.Ne

                        ' Forms "S", "M" and "K" are printed one copy per call in a loop; all
                        ' other forms go in a single call with the full count. Copy flag "S"
                        ' forces DaNe.Nisto and the single-call path.
                        If MojDokr.Obrazec = "S" OrElse MojDokr.Obrazec = "M" OrElse MojDokr.Obrazec = "K" Then
                            SoRaspisani = DaNe.Da
                        End If

                        If PecKopijaIsp = "S" Then
                            'bez otkaci double
                            SoRaspisani = DaNe.Nisto
                        End If


                        If SoRaspisani = DaNe.Da Then
                            Dim brf As Integer
                            For brf = 1 To KolkuFakt
                                IzvMater.FakturaKalkulacija("P", sifOrg, txtSifra_dok.Text, MojDokr.Broj_dok, "", _
                                                            ObrazecFakt, False, SoRaspisani, 1, KojaCena.Osnovna, KojaCena.Osnovna, _
                                                            Sorta, GotovPecFaktura, PecFaktVnapred, PecVaseStil)
                            Next
                        Else
                            'pecati gi site kako blok ISTOVREMENO
                            IzvMater.FakturaKalkulacija("P", sifOrg, txtSifra_dok.Text, MojDokr.Broj_dok, "", _
                                                        ObrazecFakt, False, SoRaspisani, KolkuFakt, KojaCena.Osnovna, KojaCena.Osnovna, _
                                                        Sorta, GotovPecFaktura, PecFaktVnapred, PecVaseStil)

                        End If

                    Catch ex As ArithmeticException
                        'NE MOZE DA SE POSPEE PARALELNO

                        Dim SoRaspisani As DaNe = DaNe.Ne

                        ' The ArithmeticException handler rebuilds the same SoRaspisani choice and
                        ' repeats the invoice print exactly as in the Try block.
                        If MojDokr.Obrazec = "S" OrElse MojDokr.Obrazec = "M" OrElse MojDokr.Obrazec = "K" Then
                            SoRaspisani = DaNe.Da
                        End If
                        If PecKopijaIsp = "S" Then
                            'bez otkaci double
                            SoRaspisani = DaNe.Nisto
                        End If
                        If SoRaspisani = DaNe.Da Then
                            Dim brf As Integer
                            For brf = 1 To KolkuFakt
                                IzvMater.FakturaKalkulacija("P", sifOrg, txtSifra_dok.Text, MojDokr.Broj_dok, "", _
                                                            ObrazecFakt, False, SoRaspisani, 1, KojaCena.Osnovna, KojaCena.Osnovna, _
                                                            Sorta, GotovPecFaktura, PecFaktVnapred, PecVaseStil)
                            Next
                        Else
                            'pecati gi site kako blok ISTOVREMENO
                            IzvMater.FakturaKalkulacija("P", sifOrg, txtSifra_dok.Text, MojDokr.Broj_dok, "", _
                                                        ObrazecFakt, False, SoRaspisani, KolkuFakt, KojaCena.Osnovna, KojaCena.Osnovna, _
                                                        Sorta, GotovPecFaktura, PecFaktVnapred, PecVaseStil)

                        End If
                    Catch ex As Exception
                        MsgBox(ex.Message, 64, modPrv.resTek.GetStrRob("grespec-izl"))
                    End Try

                End If

                ' This second fiscal print applies only when no fiscal driver is active and
                ' bDefPecFisc is neither "F" nor "Y". The default answer is "yes" only when
                ' bDefPecFisc is "D".
                Try
                    If FiskDriv.AktivenDriv = True Then
                        'веќе е испечатено нешто
                    Else
                        If bDefPecFisc = "F" Then
                            'ќе биде испечатено со OTKAZI double
                        Else
                            If bDefPecFisc = "Y" Then
                                'ќе биде испечатено со OTKAZI double
                            Else
                                If MojDokr.DaliFisc = "V" Or MojDokr.Obrazec = "S" Or MojDokr.Obrazec = "K" OrElse MojDokr.Sifra_dok = bPmalDok Then
                                    Dim DaliPecFisc As DaNe = DaNe.Ne
                                    If bDefPecFisc = "D" Then
                                        DaliPecFisc = DaNe.Da
                                    End If

                                    If Msg.Norrelor("pec-fisc", DaliPecFisc) = True Then
                                        IzvFiscGeneralen.FiscSmetka(sifOrg, txtSifra_dok.Text, MojDokr.Broj_dok, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Msg.Por("grpecfisk")
                End Try


                ' Dispatch notes print only when the replacement flag is exactly "D". The same
                ' prompt gives the note count and value flag, and a value flag starting with "D"
                ' selects the priced note form.
                If PecZamenska = "D" Then
                    'pecati zamenska faktura/kalkulacija/nalog?
                    If Izbor.Opcii("pec-dokumenti", "kolku-ispratnici", KolkuIspr, "vredn-da-ne", PecIspSoVred) = True Then
                        Application.DoEvents()

                        Dim ObrazecIspr As TipObrazec
                        If PecIspSoVred.ToUpper.StartsWith("D") Then
                            ObrazecIspr = TipObrazec.IspratnicaSoVrednost
                        Else
                            ObrazecIspr = TipObrazec.IspratnicaBezVrednost
                        End If

                        Try
                            ' With IsprVredESka "D" the notes are printed on the invoice form with
                            ' DaNe.Nisto. An invoice form of IspratnicaPoNabavni is routed to
                            ' IspNabCeni instead of FakturaKalkulacija.
                            If IsprVredESka = "D" Then
                                IzvMater.FakturaKalkulacija("P", sifOrg, txtSifra_dok.Text, MojDokr.Broj_dok, "", _
                                                            TipObrazec.Faktura, False, DaNe.Nisto, KolkuIspr, KojaCena.Osnovna, KojaCena.Osnovna, _
                                                            Sorta, DaNe.Ne, PecFaktVnapred, DaNe.Ne)
                            Else
                                If ObrazecFakt = TipObrazec.IspratnicaPoNabavni Then
                                    'izleznica po nabavni e poseben slucaj zatoa sto ne ide po grupi
                                    IzvMater.IspNabCeni("P", sifOrg, txtSifra_dok.Text, MojDokr.Broj_dok, "", _
                                                        TipObrazec.Faktura, False, DaNe.Ne, DaNe.Ne)
                                Else
                                    IzvMater.FakturaKalkulacija("P", sifOrg, txtSifra_dok.Text, MojDokr.Broj_dok, "", _
                                                                ObrazecIspr, False, DaNe.Ne, KolkuIspr, KojaCena.Osnovna, KojaCena.Osnovna, _
                                                                Sorta, DaNe.Ne, PecFaktVnapred, PecVaseStil)

                                End If
                            End If
                        Catch ex As ArithmeticException
                            ' The retry after an ArithmeticException prints the chosen note form
                            ' with PecVaseStil forced to Ne.
                            IzvMater.FakturaKalkulacija("P", sifOrg, txtSifra_dok.Text, MojDokr.Broj_dok, "", _
                                                          ObrazecIspr, False, DaNe.Ne, KolkuIspr, KojaCena.Osnovna, KojaCena.Osnovna, _
                                                          Sorta, DaNe.Ne, PecFaktVnapred, DaNe.Ne)
                        Catch ex As Exception
                            Msg.Por("grpecizl")
                        End Try
                    End If
                End If


                'ispratnici po nabavni ceni
                Dim KolkuNabCeni As Integer = 1
                ' Purchase-price dispatch notes, when enabled, are printed one copy per IspNabCeni
                ' call. The count defaults to 1 before the prompt.
                If bDaliIspNabCeni = "D" Then
                    If Izbor.Opcii("pec-dokumenti", "kolku-ispratnici-nabceni", KolkuNabCeni) = True Then
                        Dim brn As Integer
                        For brn = 1 To KolkuNabCeni
                            IzvMater.IspNabCeni("P", sifOrg, txtSifra_dok.Text, MojDokr.Broj_dok, "", _
                                                TipObrazec.Faktura, False, DaNe.Ne, PecVaseStil)
                        Next
                    End If
                End If

            End If


            ' Transport orders follow issue documents, or receipts as well when f3_transp_za_vlez
            ' is "D". The default count comes from f3_transp_kopii and one copy is printed per
            ' call. These calls use MojDokr.Sifra_oe rather than the text box unit.
            If TekParam.ZemiStr("transp_nal_odmapec") = "D" Then
                'transportni nalozi po pecatenje na IZLEZ ili Od PATNICKA
                If MojDokr.VlIzl = "I" OrElse TekParam.ZemiStr("f3_transp_za_vlez") = "D" Then
                    Dim KolkuPatn As Integer = TekParam.ZemiInt("f3_transp_kopii")
                    If Izbor.Opcii("pec-dokumenti", "kolku-transportni", KolkuPatn) = True Then
                        Application.DoEvents()
                        Dim brk As Integer
                        For brk = 1 To KolkuPatn
                            IzvMater.TovarenList("P", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", False, 1, DaNe.Ne, DaNe.Da)
                        Next
                    End If
                End If
            End If


            ' Food commercial documents are printed only for issue documents, using the same
            ' one-copy-per-call pattern with f3_komdok_hrana_kopii as the default count.
            If TekParam.ZemiStr("komdok_hrana_odmapec") = "D" Then
                'komercijalname dokumenti za hrana
                If MojDokr.VlIzl = "I" Then
                    Dim KolkuPatn As Integer = TekParam.ZemiInt("f3_komdok_hrana_kopii")
                    If Izbor.Opcii("pec-dokumenti", "kolku-komdok-hrana", KolkuPatn) = True Then
                        Application.DoEvents()
                        Dim brk As Integer
                        For brk = 1 To KolkuPatn
                            IzvMater.KomercDokHrana("P", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, False, 1)
                        Next
                    End If
                End If
            End If

        End If


        'etikecirak pecatenje
        If Me.PecEtik.Trim <> "" Then
            ' Labels are offered when PecEtik equals the document direction, or is "S" for both
            ' directions. An answer of "1" still prints but passes DaNe.Ne instead of Da. The
            ' PecEtikNov instance is created here and not kept.
            If Me.PecEtik = MojDokr.VlIzl OrElse Me.PecEtik = "S" Then
                Dim DaliPecEtiketi As DaNe = DaNe.Da
                Dim PecV As String
                If Izbor.Opcii("pec_etik", "etik-po-dok", PecV, 3) = True Then
                    If PecV.ToUpper = "D" OrElse PecV = "1" Then
                        If PecV = "1" Then
                            DaliPecEtiketi = DaNe.Ne
                        End If
                        Dim pe As New PecEtikNov(Me, MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, _
                                                "", 1, Me.PecEtikFajl.Trim(), DaliPecEtiketi,
                                                KojaCena.Osnovna, "", "", DaNe.Nisto, DaNe.Ne, KojaCena.Osnovna, "", 0)

                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the 17 left-menu keys (indexes 0 to 16): nine "a-" entries followed by eight "h-"
    ''' key entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim pp(16) As String
        pp(0) = "a-katart"
        pp(1) = "a-komint"
        pp(2) = "a-kartart"
        pp(3) = "a-tekzal"
        pp(4) = "a-kartkup"
        pp(5) = "a-kartdob"
        pp(6) = "a-analmatdok"
        pp(7) = "a-nalog"
        pp(8) = "a-profak"

        pp(9) = "h-F12"
        pp(10) = "h-MF11"
        pp(11) = "h-MF10"

        pp(12) = "h-MF9"
        pp(13) = "h-MF7"
        pp(14) = "h-MF6"
        pp(15) = "h-MF5"
        pp(16) = "h-MF4"
        Return pp
    End Function



    ''' <summary>
    ''' With PresmDatum True the due date becomes the document date plus the term in days, so a term
    ''' of 30 moves it 30 days later. Otherwise the term is recomputed as the day difference between
    ''' the two dates.
    ''' </summary>
    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)
        If PresmDatum = True Then
            txtDatum_dosp.Value = DateAdd("d", Konv.TxtVoDouble(txtRok.Text), txtDatum_dok.Value)
        Else
            txtRok.Text = CStr(DateDiff("d", txtDatum_dok.Value, txtDatum_dosp.Value))
        End If
    End Sub

    ''' <summary>
    ''' Delegates the Scanpal button to PrevzOdScanpal.
    ''' </summary>
    Private Sub cmdScanpal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdScanpal.Click
        PrevzOdScanpal()
    End Sub


End Class
