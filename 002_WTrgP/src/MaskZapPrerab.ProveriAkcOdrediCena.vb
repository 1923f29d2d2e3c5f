' Validates a production record before it is accepted and then sets the prices of the produced
' items from the value of the consumed items. DrugoProveriAkc runs the checks in a fixed order:
' lot rules, the produced and consumed grids, lot assignment, the quantity tolerance, plan prices,
' price calculation and the negative-stock check. It then picks one of the four OdrediCena
' routines. All of them read and write the item arrays held in MojRabNal, and they share
' OdrediCelaVrednostNeto for totals. DodeliMat loads an item array into a grid, and SlobTekst
' copies its text into the record.
Imports WTrgP.KontrolaKniz
Imports WTrgP.KarakPartner
Imports WTrgP.Mas.Utils
Imports WTrgP.ZemiParametri
Imports WTrgP.MMShemi
Imports WTrgP.ProizSoStandComp
Imports WTrgP.ProvMinusJako
Imports WTrgP.RabotnaData
Imports System.Data.SqlClient

Partial Public Class MaskZapPrerab
    Inherits MaskOpst

    ''' <summary>
    ''' Clears the grid and adds one row per item that has an article code, then appends an empty
    ''' row. A Nothing array sets IndKraj to -1, so the loop is skipped and only the empty row is
    ''' left. After the loop, bPoslLot holds the lot of the last row written.
    ''' </summary>
    Private Sub DodeliMat(ByVal lstOpst As NasLstEd, ByVal MatStavki() As Stavr)
        Dim i As Integer, IndKraj As Integer
        Dim Pole() As String, wKontrSer As String
        Dim KontrSer As String = ""
        Dim Opis As String

        If MatStavki Is Nothing Then IndKraj = -1 Else IndKraj = UBound(MatStavki)

        lstOpst.PocniCrtanje()
        lstOpst.BrisiLista()

        For i = 0 To IndKraj
            With MatStavki(i)
                If .STSifra_Art = "" Then Continue For

                ' Only the first item can carry its supplier into txtDobav, and only when
                ' DobavVoZPrerab is "D" and the supplier is not blank.
                If i = 0 Then
                    If Me.DobavVoZPrerab = "D" AndAlso .STDobav.Trim <> "" Then txtDobav.Text = .STDobav
                End If

                If .STKontrSer Is Nothing Then
                    wKontrSer = ""
                Else
                    wKontrSer = .STKontrSer
                End If
                Opis = Konv.ObjVoStr(.STTokenKontr)

                bPoslLot = wKontrSer

                ' The row has 19 columns in the grid's order. The fifth column gets KontrSer,
                ' which is never assigned and so stays "". The item's lot goes into column 13.
                Pole = New String() {.STSifra_Art, .STImeArt, .STEdMera, Convert.ToString(.STAlt_Kolic), KontrSer, _
                   Convert.ToString(.STKolic), Convert.ToString(.STDokCena), Convert.ToString(.STMagCena), _
                   .STPTar, Convert.ToString(.STPOsn), "", "", wKontrSer, Opis, _
                   "", Konv.ObjVoStr(.STRok), Konv.ObjVoStr(.STLokacija), _
                   Konv.ObjVoStr(.STSifra_KatStatus), ""}

                lstOpst.DodajRedica(Pole)

            End With
        Next

        ' The trailing empty row is added after the items and before drawing ends.
        lstOpst.DodajRedica()

        lstOpst.ZavrsiCrtanjeBezFokus()
        lstOpst.PocniBezFokus()

    End Sub

    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojRabNal.TekstPosle = SlobTekst.Text
    End Sub

    ''' <summary>
    ''' Returns False at the first failed check, usually after showing a message. Along the way it
    ''' fills MojRabNal's lot arrays, may rescale consumed quantities and sets product prices, so
    ''' these side effects are in place before the record is saved.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        MojRabNal.Pomosen = bPomosen
        Dim Rez As Boolean
        Dim KolProiz As Decimal = 0, KolTros As Decimal = 0

        ' For records generated from a work order, the fixed order id and the two semi-product
        ' fields are copied into MojRabNal before any check reads them.
        If MojRabNal.RabNalGenZapTek Then
            MojRabNal.RabNalId = Konv.TxtVoInt(bFixRabNalId)
            MojRabNal.SmestiId_Fors()
            MojRabNal.PoluprDaliProiz = txtPoluprProiz.Text
            MojRabNal.PoluprDaliTros = txtPoluprTros.Text
        End If
        MojRabNal.Sifra_OeProiz = MojRabNal.Sifra_OeProiz

        Dim OgrLotOdTros() As String, IstLot As Boolean, OgrGledaProiz() As String
        Dim Art As BazaArtikl, Greska As Greski, ProcKalo As Decimal, wSifArt As String
        Dim i, IndKraj As Integer, KolPrvProiz As Decimal, OgrPresm() As String

        ' Lot checks apply only when warehouse handling is on, the newer mode is enabled and its
        ' start date is set. A lot mode of "X" turns them off for that side.
        If TekParam.Whm = "D" AndAlso TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
            If MojRabNal.LotoviEvidProiz <> "X" Then
                If Not ProvImaSeZaWHM(lstStavki, "P") Then Return False

                IstLot = False
                OgrLotOdTros = ZapPrerabProizLotOdTros.Split(","c)
                ' The same-lot rule applies only to production units listed in
                ' ZapPrerabProizLotOdTros. It also needs OgrVnsSamo1ArtProiz to be "D" or to list
                ' the same unit.
                If ZapPrerabProizLotOdTros <> "" AndAlso Not OgrLotOdTros Is Nothing AndAlso Array.IndexOf(OgrLotOdTros, MojRabNal.Sifra_OeProiz) >= 0 Then
                    If OgrVnsSamo1ArtProiz = "D" Then
                        IstLot = True
                    ElseIf OgrVnsSamo1ArtProiz <> "" Then
                        OgrGledaProiz = OgrVnsSamo1ArtProiz.Split(","c)
                        If Array.IndexOf(OgrGledaProiz, MojRabNal.Sifra_OeProiz) >= 0 Then IstLot = True
                    End If
                End If

                ' Only the first row of each grid is compared. The produced lot must equal the
                ' consumed lot.
                If IstLot AndAlso lstStavki.Pole("kontrser", 1) <> lstStavki2.Pole("kontrser", 1) Then
                    Msg.Por("MoraIstLot")
                    Return False
                End If
            End If

            If MojRabNal.LotoviEvidTros <> "X" AndAlso Not ProvImaSeZaWHM(lstStavki2, "T") Then Return False
        End If

        ' ProveriStavki also returns the summed quantity of each grid, which the tolerance check
        ' below uses.
        If Not ProveriStavki(lstStavki, "P", KolProiz) Then Return False

        ' AndAlso binds tighter than OrElse. Lots are assigned when the newer warehouse mode is
        ' active with lots not "X", or when the produced lot mode is "D" or "S", or when
        ' Zemi.OrgTrosSoLot is set.
        If MojRabNal.LotoviEvidProiz <> "X" AndAlso TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum _
           OrElse (MojRabNal.LotoviEvidProiz = "D" OrElse MojRabNal.LotoviEvidProiz = "S" OrElse Zemi.OrgTrosSoLot <> "") Then
            If Zemi.OrgTrosSoLot <> "" Then
                MojRabNal.MatProizMagStavr = BazaMagStavr.UnvPostaviLotovi(MojRabNal.VlIzlProiz, MojRabNal.Datum_Otv, MojRabNal.MatProizStavki, True, AltKolicZaedMag)
            Else
                MojRabNal.MatProizMagStavr = BazaMagStavr.UnvPostaviLotovi(MojRabNal.VlIzlProiz, MojRabNal.Datum_Otv, MojRabNal.MatProizStavki, False, AltKolicZaedMag, MojRabNal.DokrID_Proiz)
            End If
        Else
            MojRabNal.MatProizMagStavr = Nothing
        End If

        If Not ProveriStavki(lstStavki2, "T", KolTros) Then Return False

        ' The kalo percentage comes from the article in the first consumed row. If that article
        ' cannot be loaded or has no kalo, the check is skipped.
        If ZPZabraniRazlKolic = "D" Then
            Art = New BazaArtikl
            wSifArt = lstStavki2.Pole("sifart", 1)
            ProcKalo = 0
            If Art.Podigni(wSifArt, PodigniOpcii.Postoecki, Greska) Then ProcKalo = Art.ProcKalo

            If ProcKalo > 0 Then
                ' For example, with 100 consumed, 5% kalo and 2% tolerance, the produced total
                ' must lie between 100·0.95·0.98 = 93.1 and 100·1.05·1.02 = 107.1.
                If KolProiz < KolTros * (1 - ProcKalo / 100) * (1 - ZPTolerRazlKolic / 100) _
                   OrElse KolProiz > KolTros * (1 + ProcKalo / 100) * (1 + ZPTolerRazlKolic / 100) Then
                    Msg.Por("gol-otstap-proizvpotr")
                    Return False
                End If
            End If
        End If

        If MojRabNal.LotoviEvidTros <> "X" AndAlso TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum _
           OrElse (MojRabNal.LotoviEvidTros = "D" OrElse MojRabNal.LotoviEvidTros = "S") Then
            MojRabNal.MatTrosMagStavr = BazaMagStavr.UnvPostaviLotovi(MojRabNal.VlIzlTros, MojRabNal.Datum_Otv, MojRabNal.MatTrosStavki, True, AltKolicZaedMag)
        Else
            MojRabNal.MatTrosMagStavr = Nothing
        End If

        ' For a new record, consumed quantities are taken as per one unit of the first product and
        ' multiplied by that product's quantity. For example, 2 per unit with a first product of
        ' 50 becomes 100. Only new records are rescaled.
        If ZapisPrik1Tros = "D" AndAlso MojRabNal.SostObj = SostDataObj.DefiniranNov AndAlso Not MojRabNal.MatProizStavki Is Nothing _
           AndAlso Not MojRabNal.MatTrosStavki Is Nothing AndAlso UBound(MojRabNal.MatProizStavki) >= 0 Then
            KolPrvProiz = MojRabNal.MatProizStavki(0).STKolic
            IndKraj = UBound(MojRabNal.MatTrosStavki)
            For i = 0 To IndKraj
                With MojRabNal.MatTrosStavki(i)
                    .STKolic = .STKolic * KolPrvProiz
                End With
            Next
        End If

        If MoraDaImaPlanCena = "D" AndAlso MojRabNal.VleciPlanskaCProiz = "D" AndAlso Not ProvPlanC() Then Return False

        ' bPomosen "D" takes priority. Otherwise ZapisnPresmProd selects the method: "D" general,
        ' "K" by total quantity, "E" by recipe. Any other value is a comma list of production
        ' units that use the general method.
        If bPomosen = "D" Then
            OdrediCenaGlavna()
        ElseIf ZapisnPresmProd = "D" Then
            OdrediCenaGotovGeneralno()
        ElseIf ZapisnPresmProd = "K" Then
            OdrediCenaNabavSamo()
        ElseIf ZapisnPresmProd = "E" Then
            OdrediCenaNabavSamoPoSostav()
        ElseIf ZapisnPresmProd <> "" Then
            OgrPresm = ZapisnPresmProd.Split(","c)
            If Array.IndexOf(OgrPresm, MojRabNal.Sifra_OeProiz) >= 0 Then OdrediCenaGotovGeneralno()
        End If

        Rez = True
        ' Under PreduprNeg "D" a failed negative-stock check can still pass when Msg.Norrelor
        ' returns True. Under "Z" a failure always stops the accept.
        If TekParam.ZabrMinusFors = "D" Then
            If MojRabNal.MojDokrTrosObj.PreduprNeg = "D" OrElse MojRabNal.MojDokrTrosObj.PreduprNeg = "Z" Then
                Rez = ProvMinusJako.ProvMinusDokr(MojRabNal.MojDokrTrosObj, MojRabNal.SostObj = SostDataObj.DefiniranNov, False, True)
                If Not Rez AndAlso MojRabNal.MojDokrTrosObj.PreduprNeg = "D" AndAlso Msg.Norrelor("prodolzi", DaNe.Ne, True) Then Rez = True
                If Not Rez Then Return False
            End If
        End If

        If Not ProveriMozeLiPotvrdaZaradiProknizenDok() Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Each non-blank article in the produced grid, read from row 1 up to BrojNaRedici, needs a
    ''' plan price above zero for the production unit on the document date. The first article
    ''' without one shows a message and ends the check.
    ''' </summary>
    Private Function ProvPlanC() As Boolean
        Dim i As Integer
        Dim wSifArt, wPlanC As String
        Dim PlanC As Decimal

        With lstStavki
            For i = 1 To .BrojNaRedici
                wSifArt = .Pole("sifart", i).Trim
                If wSifArt = "" Then Continue For

                If UnvMater.NajdiPlanskaCena(Me.txtSifOEProiz.Text, wSifArt, txtDatDok.Value, PlanC, wPlanC) Then
                    If PlanC <= 0 Then
                        Msg.Por("nema-cenaplan", "art. " & wSifArt)
                        Return False
                    End If
                Else
                    Msg.Por("nema-cenaplan", "art. " & wSifArt)
                    Return False
                End If
            Next
        End With

        Return True

    End Function

    ''' <summary>
    ''' Works out the unit cost of an article from its recipe. Each raw material takes its price
    ''' from the first consumed row with the same code and is weighted by the recipe quantity, and
    ''' the sum is divided by Za_Kolku. For example, a recipe for 10 units with 2 of A at 30 and 5
    ''' of B at 4 gives (60+20)/10 = 8. A raw material with no consumed row adds 0, and a recipe
    ''' that cannot be loaded gives 0.
    ''' </summary>
    Private Function OdrediNabCenaArtPoSostavNeto(ByVal wSifArt As String, ByVal DaliESoDanokTros As Boolean) As Decimal
        Dim i, i1, KrajSur, KrajTros As Integer
        Dim wKolTrebaArt As Decimal
        Dim sSur As String, Sos As New BazaSostav
        Dim Greska As Greski, NabCena, ThisNabCena As Decimal

        If Sos.Podigni(wSifArt, PodigniOpcii.Postoecki, Greska) Then
            If Not Sos.StavkiSur Is Nothing Then
                KrajSur = UBound(Sos.StavkiSur)
                KrajTros = UBound(MojRabNal.MatTrosStavki)
                For i = 0 To KrajSur
                    sSur = Sos.StavkiSur(i).Sifra_Sur
                    wKolTrebaArt = Sos.StavkiSur(i).Kolicina
                    ThisNabCena = 0
                    For i1 = 0 To KrajTros
                        With MojRabNal.MatTrosStavki(i1)
                            If .STSifra_Art = sSur Then
                                ThisNabCena = .STDokCena
                                ' With tax-inclusive prices the tax is removed first, so 118 at
                                ' 18% counts as 100.
                                If DaliESoDanokTros Then ThisNabCena = ThisNabCena / (1 + .STPOsn / 100)
                                Exit For
                            End If
                        End With
                    Next
                    NabCena = NabCena + wKolTrebaArt * ThisNabCena
                Next
                ' A Za_Kolku of zero leaves the sum undivided.
                If Sos.Za_Kolku <> 0 Then
                    NabCena = NabCena / Sos.Za_Kolku
                End If
            End If
        End If

        Return NabCena
    End Function

    ''' <summary>
    ''' Sums price times quantity for rows from PocStav to the end, removing tax from each price
    ''' when DaliESoDanok is set. Callers pass a start index to skip rows, for example the main
    ''' products in OdrediCenaGlavna.
    ''' </summary>
    Private Function OdrediCelaVrednostNeto(ByVal Stavkite() As Stavr, ByVal PocStav As Integer, ByVal DaliESoDanok As Boolean) As Decimal
        Dim vri As Integer
        Dim NabCena As Decimal = 0, ThisCena As Decimal = 0

        For vri = PocStav To UBound(Stavkite)
            With Stavkite(vri)
                ThisCena = .STDokCena
                If DaliESoDanok Then ThisCena = ThisCena / (1 + .STPOsn / 100)
                NabCena = NabCena + ThisCena * .STKolic
            End With
        Next

        Return NabCena
    End Function

    ''' <summary>
    ''' Gives the main products the consumed value that is not already covered by the by-products.
    ''' The first BrGotovi rows (at least one) are main products and the rest are by-products. For
    ''' example, consumed 1000, by-products 200 and main quantities 30+50 give 800/80 = 10 per unit.
    ''' </summary>
    Private Sub OdrediCenaGlavna()
        Dim i As Integer
        Dim PodDanokProiz As Boolean, chkDaliEMag As Boolean
        Dim PomVredTros, RazlikaVr As Decimal, BrRazm As Integer, ZbirKol As Decimal
        Dim PomVredProiz2 As Decimal, EdinPomNabCenaProiz As Decimal

        If MojRabNal.MatTrosStavki Is Nothing Then Exit Sub
        If MojRabNal.MatProizStavki Is Nothing Then Exit Sub
        If UBound(MojRabNal.MatTrosStavki) < 0 Then Exit Sub
        If UBound(MojRabNal.MatProizStavki) < 0 Then Exit Sub

        PomVredTros = OdrediCelaVrednostNeto(MojRabNal.MatTrosStavki, 0, chkSoDanokTros.Checked)
        PodDanokProiz = chkSoDanokProiz.Checked
        chkDaliEMag = chkMagSoDanokProiz.Checked

        BrRazm = MojRabNal.BrGotovi
        If BrRazm < 1 Then BrRazm = 1
        PomVredProiz2 = OdrediCelaVrednostNeto(MojRabNal.MatProizStavki, BrRazm, PodDanokProiz)
        RazlikaVr = PomVredTros - PomVredProiz2

        ' Prices stay unchanged when the by-products already cover the consumed value, or when the
        ' first product's quantity is not positive.
        If RazlikaVr <= 0 Then Exit Sub
        If MojRabNal.MatProizStavki(0).STKolic <= 0 Then Exit Sub

        ZbirKol = 0
        For i = 0 To BrRazm - 1
            ZbirKol = ZbirKol + MojRabNal.MatProizStavki(i).STKolic
        Next

        EdinPomNabCenaProiz = RazlikaVr / ZbirKol
        EdinPomNabCenaProiz = System.Math.Round(EdinPomNabCenaProiz, 4)

        For i = 0 To BrRazm - 1
            MojRabNal.MatProizStavki(i).STDokCena = EdinPomNabCenaProiz
            ' The stock price includes tax unless ProizSoBezDDVPazi is "D" and the stock-with-tax
            ' box is unchecked. In that case it equals the document price.
            If ProizSoBezDDVPazi = "D" Then
                If chkDaliEMag Then
                    MojRabNal.MatProizStavki(i).STMagCena = MojRabNal.MatProizStavki(i).STDokCena * (1 + MojRabNal.MatProizStavki(i).STPOsn / 100)
                Else
                    MojRabNal.MatProizStavki(i).STMagCena = MojRabNal.MatProizStavki(i).STDokCena
                End If
            Else
                MojRabNal.MatProizStavki(i).STMagCena = MojRabNal.MatProizStavki(i).STDokCena * (1 + MojRabNal.MatProizStavki(i).STPOsn / 100)
            End If
        Next

        MojRabNal.StaviNabCenaStavki(MojRabNal.MatProizStavki, PodDanokProiz)

    End Sub

    ''' <summary>
    ''' Every produced row gets the same unit price: the net consumed value divided by the total
    ''' produced quantity, rounded to 4 places. For example, 900 over 40+50 gives 10, or 11.8 when
    ''' tax of 18% is added for tax-inclusive products.
    ''' </summary>
    Private Sub OdrediCenaNabavSamo()
        Dim Vkupno, i As Integer
        Dim PodDanokProiz As Boolean, np As Stavr()
        Dim PomVredTros, NabPocet As Decimal, ZbirKol As Decimal

        If MojRabNal.MatTrosStavki Is Nothing Then Exit Sub
        If MojRabNal.MatProizStavki Is Nothing Then Exit Sub
        If UBound(MojRabNal.MatTrosStavki) < 0 Then Exit Sub
        If UBound(MojRabNal.MatProizStavki) < 0 Then Exit Sub

        PomVredTros = OdrediCelaVrednostNeto(MojRabNal.MatTrosStavki, 0, chkSoDanokTros.Checked)

        Vkupno = UBound(MojRabNal.MatProizStavki)
        ZbirKol = 0
        For i = 0 To Vkupno
            ZbirKol = ZbirKol + MojRabNal.MatProizStavki(i).STKolic
        Next
        PodDanokProiz = chkSoDanokProiz.Checked

        NabPocet = Math.Round(PomVredTros / ZbirKol, 4)

        For i = 0 To Vkupno
            With MojRabNal.MatProizStavki(i)
                .STDokCena = NabPocet
                If PodDanokProiz Then
                    .STDokCena = .STDokCena * (1 + .STPOsn / 100)
                End If
                .STDokCena = Math.Round(.STDokCena, 4)
            End With
        Next
        np = MojRabNal.MatProizStavki
        MojRabNal.MatProizStavki = np

    End Sub

    ''' <summary>
    ''' Sets each product's price from its recipe cost, then scales all prices by one factor so that
    ''' the produced value equals the consumed value. For example, recipe costs 8 and 5 with
    ''' quantities 10 and 20 give 180. With 360 consumed the factor is 2, so the prices become 16
    ''' and 10.
    ''' </summary>
    Private Sub OdrediCenaNabavSamoPoSostav()
        Dim Vkupno, i As Integer
        Dim PodDanokProiz As Boolean, SoDanokTros As Boolean, np As Stavr()
        Dim PomVredTros, NabPocet, FinPoef, PomVredProizNeto As Decimal

        If MojRabNal.MatTrosStavki Is Nothing Then Exit Sub
        If MojRabNal.MatProizStavki Is Nothing Then Exit Sub
        If UBound(MojRabNal.MatTrosStavki) < 0 Then Exit Sub
        If UBound(MojRabNal.MatProizStavki) < 0 Then Exit Sub

        SoDanokTros = chkSoDanokTros.Checked
        PomVredTros = OdrediCelaVrednostNeto(MojRabNal.MatTrosStavki, 0, SoDanokTros)

        Vkupno = UBound(MojRabNal.MatProizStavki)
        PomVredProizNeto = 0

        For i = 0 To Vkupno
            With MojRabNal.MatProizStavki(i)
                NabPocet = OdrediNabCenaArtPoSostavNeto(.STSifra_Art, SoDanokTros)
                .STDokCena = NabPocet
                PomVredProizNeto = PomVredProizNeto + NabPocet * .STKolic
            End With
        Next

        FinPoef = 1
        ' If the recipe costs add up to zero, the factor stays 1 and the recipe prices, possibly
        ' 0, are kept.
        If PomVredProizNeto <> 0 Then
            FinPoef = PomVredTros / PomVredProizNeto
        End If

        PodDanokProiz = chkSoDanokProiz.Checked
        For i = 0 To Vkupno
            With MojRabNal.MatProizStavki(i)
                .STDokCena = .STDokCena * FinPoef
                If PodDanokProiz Then .STDokCena = .STDokCena * (1 + .STPOsn / 100)
                .STDokCena = Math.Round(.STDokCena, 4)
            End With
        Next
        np = MojRabNal.MatProizStavki
        MojRabNal.MatProizStavki = np

    End Sub

    ''' <summary>
    ''' Puts the whole consumed value on the first product's article. Its stock price and document
    ''' price are computed separately, with tax taken from the first row's rate.
    ''' </summary>
    Private Sub OdrediCenaGotovGeneralno()
        Dim i, j, indUniRed As Integer
        Dim PodDanokProiz, DaliEMag As Boolean, DaliGoZemiZaProv As Boolean
        Dim mUnijaGotovi As ArtKolic()
        Dim PomVredTros As Decimal, ZbirKol As Decimal, OgrGledaProiz() As String
        Dim PomCenaProiz, PomVredProiz2 As Decimal, nabCena, MagCena As Decimal

        If MojRabNal.MatTrosStavki Is Nothing Then Exit Sub
        If MojRabNal.MatProizStavki Is Nothing Then Exit Sub
        If UBound(MojRabNal.MatTrosStavki) < 0 Then Exit Sub
        If UBound(MojRabNal.MatProizStavki) < 0 Then Exit Sub

        PomVredTros = OdrediCelaVrednostNeto(MojRabNal.MatTrosStavki, 0, chkSoDanokTros.Checked)

        ZbirKol = MojRabNal.MatProizStavki(0).STKolic
        DaliGoZemiZaProv = False
        ' When OgrVnsSamo1ArtProiz is "D" or lists this production unit, quantities are merged by
        ' trimmed article code. The first article's total then becomes the divisor, and all of its
        ' rows are priced.
        If OgrVnsSamo1ArtProiz = "D" Then
            DaliGoZemiZaProv = True
        ElseIf OgrVnsSamo1ArtProiz <> "" Then
            OgrGledaProiz = OgrVnsSamo1ArtProiz.Split(","c)
            If Array.IndexOf(OgrGledaProiz, MojRabNal.Sifra_OeProiz) >= 0 Then DaliGoZemiZaProv = True
        End If

        indUniRed = -1
        If DaliGoZemiZaProv Then
            ReDim mUnijaGotovi(UBound(MojRabNal.MatProizStavki))
            For i = 0 To UBound(MojRabNal.MatProizStavki)
                With MojRabNal.MatProizStavki(i)
                    DaliEMag = False
                    For j = 0 To indUniRed
                        If mUnijaGotovi(j).Sifra_Art = .STSifra_Art.Trim Then
                            DaliEMag = True
                            Exit For
                        End If
                    Next
                    If Not DaliEMag Then
                        indUniRed = indUniRed + 1
                        mUnijaGotovi(indUniRed).Sifra_Art = .STSifra_Art.Trim
                        mUnijaGotovi(indUniRed).Kolic = .STKolic
                    Else
                        ' After Exit For, j still points at the matching entry, so the quantity is
                        ' added to that article.
                        mUnijaGotovi(j).Kolic = mUnijaGotovi(j).Kolic + .STKolic
                    End If
                End With
            Next

            ZbirKol = mUnijaGotovi(0).Kolic
        End If

        If ZbirKol <= 0 Then Exit Sub

        PodDanokProiz = chkSoDanokProiz.Checked
        DaliEMag = chkMagSoDanokProiz.Checked

        ' For example, consumed 500 over 20+30 of the first article gives 10, and 11.8 at 18% when
        ' that price is with tax.
        nabCena = PomVredTros / ZbirKol
        MagCena = MojRabNal.MatProizStavki(0).STPOsn
        PomCenaProiz = nabCena
        If PodDanokProiz Then PomCenaProiz = PomCenaProiz * (1 + MagCena / 100)

        PomVredProiz2 = nabCena
        If DaliEMag Then PomVredProiz2 = PomVredProiz2 * (1 + MagCena / 100)

        If DaliGoZemiZaProv Then
            For i = 0 To UBound(MojRabNal.MatProizStavki)
                If MojRabNal.MatProizStavki(i).STSifra_Art = mUnijaGotovi(0).Sifra_Art Then
                    MojRabNal.MatProizStavki(i).STDokCena = Math.Round(PomCenaProiz, 4)
                    MojRabNal.MatProizStavki(i).STMagCena = Math.Round(PomVredProiz2, 4)
                End If
            Next
        Else
            ' Without merging, only the first row is priced, and its own quantity is the divisor.
            MojRabNal.MatProizStavki(0).STDokCena = Math.Round(PomCenaProiz, 4)
            MojRabNal.MatProizStavki(0).STMagCena = Math.Round(PomVredProiz2, 4)
        End If
        MojRabNal.StaviNabCenaStavki(MojRabNal.MatProizStavki, PodDanokProiz)

    End Sub

End Class
