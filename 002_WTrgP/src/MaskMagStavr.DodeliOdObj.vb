' The partial class shows a stock document in form fields and a line list, decides whether the
' loaded document may be edited, and before saving checks the lines, groups them and prices them.
' MojDokr_DodeliOdObj runs when the document object raises DodeliOdObj. It copies header values,
' fills lstStavki through DodeliMat, may cancel through Ponisti_Akc, and ends with VidiKonfCeni.
' DrugoProveriAkc is the save-time check and calls ProveriStavr, which turns list rows into
' per-article Stavr entries and stores them with totals in MojDokr. The form fields bacOdLista,
' bSifNar, bBrNar and bPoslLot carry state between loading, checking and DrugoSrabotiPredPec.
Imports System.Data.SqlClient

Partial Public Class MaskMagStavr
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Order matters here: header fields first, then lines, then the edit-permission checks that
    ''' can cancel, and last the price-configuration check.
    ''' </summary>
    Private Sub MojDokr_DodeliOdObj() Handles MojDokr.DodeliOdObj

        ' Empties the scan-list array so DrugoSrabotiPredPec cannot mark lists from an earlier
        ' document with this document's DokrID.
        ReDim bacOdLista(-1)

        Dim odDok As BazaMagStavr = MojDokr

        txtSifOETros.Text = odDok.Sifra_oe
        txtSifDok.Text = odDok.Sifra_dok
        txtBrDok.Text = odDok.Broj_dok
        txtDatDok.Value = odDok.Datum_dok
        txtSifra_kup.Text = odDok.Sifra_Kup
        txtSifra_Pat.Text = odDok.Sifra_Pat
        lblImePat.Text = BazaPatnici.ImeDaj(odDok.Sifra_Pat)
        txtIdentif_br.Text = odDok.Identif_Br
        txtSifOEPrim.Text = odDok.Sifra_prim

        ' The receiving org unit is loaded only when a code is present. Its LotoviEvid value is
        ' copied to LotoviImaPrim only if the load succeeds, otherwise the old value stays.
        ' DodeliMat reads LotoviImaPrim to decide whether to swap location columns.
        If txtSifOEPrim.Text <> "" Then
            Dim ODPrim As New BazaOrgEd
            Dim Greska As Greski
            If ODPrim.Podigni(txtSifOEPrim.Text, PodigniOpcii.Postoecki, Greska) Then
                With ODPrim
                    MojDokr.LotoviImaPrim = .LotoviEvid
                End With
            End If
        End If

        SlobTekst.Text = odDok.TekstPosle

        'Site funkcii vo koi go editirale RealOe i t.n.
        'Edna za sekogas - dokolku se Prenesuva vo fakt
        'Ako se prenesuva vo faktura, (za sega)
        'Ako se prenesuva vo FIFO-vrka (vo mag.st.upotr(P.F), po definicija vcituvame i menuvame.

        If Array.IndexOf(acMagStTipDMoraNar, MojDokr.Sifra_dok) >= 0 Then
            ' Kept in form fields because DrugoProveriAkc refuses to save these document types
            ' when bSifNar or bBrNar is empty.
            bSifOeNar = MojDokr.RealOe
            bSifNar = MojDokr.RealDok
            bBrNar = MojDokr.RealBroj
        End If

        If odDok.SostObj = SostDataObj.DefiniranNov Then
            'Novo vcituvavme, neka ja poseme vo str.konfig.
            odDok.Kto = BazaTipDok.PrvoKonto(odDok.Sifra_dok)
        End If

        ' The label shows the SSCC only when one exists and is cleared otherwise, so text from a
        ' previous document does not remain.
        If Not odDok.SSCC_Oznaka Is Nothing AndAlso odDok.SSCC_Oznaka <> "" Then
            lblSSCCDokr.Text = "SSCC: " & odDok.SSCC_Oznaka
        Else
            lblSSCCDokr.Text = ""
        End If

        'Tuka gi napolnuvame stavkite na MAGACIN-SKIOT DOKUMENT vo soodveten izgled
        odDok = Nothing

        DaliOdRabNal()

        ' Rebuilds the visible list from the document's MagStavr array.
        DodeliMat(lstStavki, MojDokr.MagStavr)

        ' Under WHMNov10, unless LotoviEvid is "X", the same line array is also assigned to
        ' DokrMagStavr.
        If TekParam.WHMNov10 AndAlso MojDokr.LotoviEvid <> "X" Then
            MojDokr.DokrMagStavr = MojDokr.MagStavr
        End If

        'Za da ne odi ponatamu vo validation
        If MojDokr.Broj_nal <> 0 Then
            ' The three cancellation reasons form one ElseIf chain, so only the first one that
            ' applies is reported: posted (nonzero Broj_nal), then blocked, then no permission.
            MsgBox("Proknizen dokument--ne moze da se menuva")
            Ponisti_Akc()
        ElseIf MojDokr.Blokiran = "D" Then
            Msg.Por("blokdok")
            Ponisti_Akc(True)
        ElseIf Not TekKorisnik.ProvDozvOrgTip _
            (MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Sifra_prim, MojDokr.SostObj, False, "") Then
            'Ne mu ja dava ni greske- vo prv slucaj do-greski vo slucaj na niza od greski
            Korisnik.NemaPriv()
            Ponisti_Akc(True)
        End If

        ' Only documents loaded from the database face the age and warning checks. Each failure
        ' cancels and returns, so MapArtNapolni and VidiKonfCeni are skipped.
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then

            ' An empty or "N" setting turns the rule off. Any other value is read as a number of
            ' days.
            If TekParam.IzmSamoNaDenesniDok <> "" AndAlso TekParam.IzmSamoNaDenesniDok <> "N" Then
                Dim DatMomenCas As Date
                Dim iBr As Integer

                DatMomenCas = TekParam.ZemiDenesenDatumOdServer
                ' Negated so AddDays goes back in time: a setting of "3" gives iBr = -3, and with
                ' server day D anything before D-3 is rejected. The server date is used, not the
                ' local clock.
                iBr = Konv.TxtVoInt(TekParam.IzmSamoNaDenesniDok) * -1

                ' IzmSamoDDDatVnes = "D" compares the entry date, otherwise the document date.
                If TekParam.IzmSamoDDDatVnes = "D" Then
                    If MojDokr.Datum_Vnes < DatMomenCas.AddDays(iBr) Then
                        Msg.Por("nemozeizmstdok")
                        Ponisti_Akc(True)
                        Return
                    End If
                Else
                    If MojDokr.Datum_dok < DatMomenCas.AddDays(iBr) Then
                        Msg.Por("nemozeizmstdok")
                        Ponisti_Akc(True)
                        Return
                    End If
                End If
            End If

            ' With IzmMatPredupredi set, the user must confirm through DaliDaProdolziSoIzm.
            ' Declining cancels.
            If TekParam.IzmMatPredupredi Then
                If Not DaliDaProdolziSoIzm() Then
                    Ponisti_Akc(True)
                    Return
                End If
            End If

        End If

        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            ' Existing documents pass their lines, sign, org unit and Sifra_Za. New ones pass
            ' empty values with sign 1.
            MapArtNapolni(True, MojDokr.Stavki, MojDokr.Znak, MojDokr.Sifra_oe, MojDokr.Sifra_Za)
        Else
            MapArtNapolni(False, Nothing, 1, "", "")
        End If

        ' Undefined documents skip the price-configuration check.
        If MojDokr.SostObj <> SostDataObj.Nedefiniran Then VidiKonfCeni()

    End Sub

    ''' <summary>
    ''' Active only when KonfICeni is "D", "C" or "K" and both the issuing unit and the document
    ''' type are filled in. A Status of "N" from DajKoiCeniIMoze cancels the action with the
    ''' "nedkomb" message. A False return from that call leaves bPrekin unset.
    ''' </summary>
    Private Sub VidiKonfCeni()
        Dim Status As String = ""
        Dim wCenaOpsta As String = ""
        Dim wCenaKatS As String = ""
        Dim bPrekin As Boolean = False
        Dim lTipStavr As Integer = -1
        Dim lTip As Integer = -1

        Dim wKompzSifOE As String = ""
        Dim wKompzBrdok As String = ""

        If TekParam.KonfICeni = "D" OrElse TekParam.KonfICeni = "C" OrElse TekParam.KonfICeni = "K" Then
            If txtSifOETros.Text.Trim <> "" AndAlso _
               txtSifDok.Text.Trim <> "" Then

                ' For Sifra_Za "3" with no receiving unit the empty Then branch skips the check.
                If MojDokr.Sifra_Za = "3" AndAlso txtSifOEPrim.Text.Trim = "" Then
                Else
                    If Not UnvMater.DajKoiCeniIMoze(txtSifDok.Text, txtSifOETros.Text, txtSifOEPrim.Text, _
                                                wCenaOpsta, wCenaKatS, Status, wKompzSifOE, _
                                                wKompzBrdok) Then
                    Else
                        If Status = "N" Then
                            bPrekin = True
                        End If
                    End If
                End If

            End If

        End If

        If bPrekin Then
            ' Pending window messages are processed before the message box appears.
            Application.DoEvents()
            Msg.Por("nedkomb")
            MojDokr.PostaviCepnatKogaVekeMoras(False)
            Ponisti_Akc(True)
        End If
    End Sub

    ''' <summary>
    ''' A Nothing array gives iCnt = -1, so the loop does not run and only the trailing empty row is
    ''' added. Lines with an empty Sifra_Art are not shown.
    ''' </summary>
    Private Sub DodeliMat(ByVal lstOpst As NasLstEd, ByVal MatStavki() As BazaMagStavr.MagStavrStav)
        Dim iCnt, iBr As Integer
        Dim wRedica() As String

        Dim Lot As String = ""

        If MatStavki Is Nothing Then
            iCnt = -1
        Else
            iCnt = UBound(MatStavki)
        End If

        ' PocniCrtanje and ZavrsiCrtanjeBezFokus bracket all row changes, so both must stay
        ' paired.
        lstOpst.PocniCrtanje()

        lstOpst.BrisiLista()

        For iBr = 0 To iCnt

            If MatStavki(iBr).Sifra_Art <> "" Then
                ' With MagSerBr "D" the lot column shows SpecOzn as stored. Otherwise it is built
                ' from SpecOzn and LotBr by OdSpecOznVoLot.
                If MagSerBr = "D" Then
                    Lot = Konv.ObjVoStr(MatStavki(iBr).SpecOzn)
                Else
                    Lot = BazaMagStavr.OdSpecOznVoLot(Konv.ObjVoStr(MatStavki(iBr).SpecOzn), Konv.ObjVoStr(MatStavki(iBr).LotBr))
                End If

                Dim lDatVaz As String

                ' In GS1Plus mode this column takes SpecOzn, except that a 23-character value
                ' starting with "M" is blanked. In every other mode it is blank.
                If TekParam.PosebniMaski = PosebniMaskiMozni.GS1Plus Then
                    lDatVaz = MatStavki(iBr).SpecOzn
                    If lDatVaz <> "" AndAlso lDatVaz.StartsWith("M") AndAlso lDatVaz.Length = 23 Then
                        lDatVaz = ""
                    End If
                Else
                    lDatVaz = ""
                End If

                ' bPoslLot ends up holding the lot of the last shown line. It is not set in
                ' LotSoRok mode, nor in GS1_128 mode when Lot_RokDatProiz is "R".
                If TekParam.PosebniMaski <> PosebniMaskiMozni.LotSoRok AndAlso (TekParam.PosebniMaski <> PosebniMaskiMozni.GS1_128 OrElse TekParam.FormaBarGS1.Lot_RokDatProiz <> "R") Then
                    bPoslLot = Lot
                End If

                Dim Lokc As String
                Dim LokcPrima As String
                Lokc = MatStavki(iBr).Lokacija
                LokcPrima = MatStavki(iBr).LokacPrima

                ' For Sifra_Za "3" with a negative Znak and LotoviImaPrim not "X", the source and
                ' receiving locations trade columns.
                If MojDokr.Sifra_Za = "3" AndAlso MojDokr.Znak < 0 AndAlso MojDokr.LotoviImaPrim <> "X" Then
                    Dim p As String
                    p = Lokc
                    Lokc = LokcPrima
                    LokcPrima = p
                End If

                ' The element order must match the list's column layout. ProveriStavr later reads
                ' the "sifart", "kolic" and "altserbr" columns by name.
                wRedica = New String() {
MatStavki(iBr).Sifra_Art,
MatStavki(iBr).ImeArt,
MatStavki(iBr).EdMera,
MatStavki(iBr).Paketi.ToString,
MatStavki(iBr).Kolic.ToString,
Lot,
Konv.ObjVoStr(MatStavki(iBr).ImaKomerc),
MatStavki(iBr).RokRed,
Lokc,
MatStavki(iBr).SifraKatStatus,
MatStavki(iBr).SifraKatPak,
LokcPrima,
MatStavki(iBr).AltSerBr,
lDatVaz,
MatStavki(iBr).SSCC,
MatStavki(iBr).Sifra_Oe_WHM.ToString,
"",
MatStavki(iBr).Sifra_Oper.ToString,
MatStavki(iBr).NarID.ToString
}

                lstOpst.DodajRedica(wRedica)
            End If
        Next iBr

        ' An empty row is always appended after the data rows.
        lstOpst.DodajRedica()
        lstOpst.ZavrsiCrtanjeBezFokus()
        lstOpst.PocniBezFokus()

    End Sub

    Private Sub SlobTekst_Validated(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles SlobTekst.Validated
        ' Copies the text on every validation, so the object holds what was typed before the save
        ' runs.
        MojDokr.TekstPosle = SlobTekst.Text
    End Sub

    ''' <summary>
    ''' Pre-save check that returns False at the first rule that fails, usually after a message. The
    ''' order is: defaults for new documents, inventory date, work order, required order, single
    ''' location, line checks, then negative-stock checks.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        ' New documents take both tax-inclusion flags from OEDanCena and clear the tax code. For
        ' Sifra_Za "3" with KonfForsDanMag "D" or "F", the warehouse flag comes from the receiving
        ' unit's DanDokMaska if that unit loads.
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then
            'Sme vcitale nov, nemora da ima promena
            MojDokr.DanDokCena = MojDokr.OEDanCena
            MojDokr.DanMagCena = MojDokr.OEDanCena
            MojDokr.Kod_Danok = ""

            If MojDokr.Sifra_Za = "3" Then
                If KonfForsDanMag = "D" OrElse KonfForsDanMag = "F" Then
                    Dim OEPrim As New BazaOrgEd
                    Dim Greska As Greski
                    If OEPrim.Podigni(MojDokr.Sifra_prim, PodigniOpcii.Postoecki, Greska) Then
                        MojDokr.DanMagCena = OEPrim.DanDokMaska
                    End If
                End If
            End If
        End If

        ' With ZabrVnesDokPoPopis "D", a document dated before the last closed inventory cannot be
        ' saved.
        If ZabrVnesDokPoPopis = "D" AndAlso txtDatDok.Value < MojDokr.bDat_Zatv_PoslPopis Then
            Msg.Por("DatDokPomalDatPoslPop")
            Return False
        End If

        ' For types in acTDRabNalLot a work order number is required, and the order must load and
        ' must not be closed. For other types the stored work order number is cleared. The third
        ' branch is reached only when the number is filled in.
        If Array.IndexOf(acTDRabNalLot, MojDokr.Sifra_dok) >= 0 AndAlso txtBrRabNal.Text = "" Then
            Msg.Por("MoraBrNal")
            Return False
        ElseIf Array.IndexOf(acTDRabNalLot, MojDokr.Sifra_dok) < 0 Then
            MojDokr.Broj_RabNal = ""
        ElseIf Array.IndexOf(acTDRabNalLot, MojDokr.Sifra_dok) >= 0 AndAlso txtBrRabNal.Text <> "" Then
            Dim RabN As New BazaRabN
            Dim Greska As Greski
            If RabN.Podigni(MojDokr.Proiz_Org_Trosok, txtBrRabNal.Text, PodigniOpcii.Postoecki, Greska) Then
                If RabN.DaliZatvoren = "D" Then
                    Msg.Por("ZatvNal")
                    Return False
                End If
            Else
                MsgBox("Greska - vcituvanje na rab.naog!")
                Return False
            End If
        End If

        'Ovo bilo vo presmetka na lotovi, namesto prava provera!

        If Array.IndexOf(acMagStTipDMoraNar, MojDokr.Sifra_dok) >= 0 Then
            ' Uses the order fields set when the document was loaded.
            If bSifNar = "" OrElse bBrNar = "" Then
                Msg.Por("MoraPrevzNar")
                Return False
            End If
        End If

        If MojDokr.SostObj = SostDataObj.DefiniranNov Then
            ' ParcZatvNar is "D" for new documents and blank for existing ones.
            MojDokr.ParcZatvNar = "D"
        Else
            MojDokr.ParcZatvNar = ""
        End If

        If TipD_EdnaLok <> "" Then
            ' TipD_EdnaLok is a comma-separated list of type codes. A listed type must pass
            ' IstaLokacija, and this method shows no message of its own when it fails.
            If Array.IndexOf(TipD_EdnaLok.Split(","c), MojDokr.Sifra_dok) >= 0 _
               AndAlso Not IstaLokacija() Then

                Return False
            End If
        End If

        If Not ProveriStavki(lstStavki) Then Return False

        If Not ProveriStavr() Then Return False

        Dim Odg As Boolean = True

        If TekParam.ZabrMinusFors = "D" Then
            ' "D" lets the user override a failed negative-stock check by confirming. "Z" gives no
            ' override.
            If MojDokr.PreduprNeg = "D" OrElse MojDokr.PreduprNeg = "Z" Then 'Pocetocno Z !!!
                Odg = ProvMinusJako.ProvMinusDokr(MojDokr, MojDokr.SostObj = SostDataObj.DefiniranNov, False, True)
                If Not Odg AndAlso MojDokr.PreduprNeg = "D" Then
                    If Msg.Norrelor("prodolzi", DaNe.Ne, True) Then Odg = True
                End If
                If Not Odg Then Return False
            End If
        End If

        If TekParam.WHMNov10 AndAlso MojDokr.LotoviEvid <> "X" Then
            ' The WMS stock check offers no override.
            Odg = ProvMinusJako.ProvMinusDokrWMS(MojDokr, MojDokr.SostObj = SostDataObj.DefiniranNov, False, True)
            If Not Odg Then Return False
        End If

        Return True
    End Function

    Protected Overrides Sub DrugoSrabotiPredPec()

        ' OdmaStavr runs first. Then every scan list gathered in bacOdLista is marked with this
        ' document's DokrID; an empty array marks nothing.
        OdmaStavr()

        If bacOdLista Is Nothing Then Exit Sub
        Dim bM1 As Integer

        For bM1 = 0 To bacOdLista.Length - 1
            VrziVoScanLista(bacOdLista(bM1), MojDokr.DokrID)
        Next bM1

    End Sub

    ''' <summary>
    ''' Runs on the shared connection cn. An error is shown and swallowed, so the caller's loop goes
    ''' on with the remaining lists.
    ''' </summary>
    Private Sub VrziVoScanLista(ByVal acOdLista As ScanListaStru, ByVal wDokrID As Integer)
        Try
            Dim cmd As New System.Data.SqlClient.SqlCommand
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Mark_ScanLista"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", acOdLista.Sifra_Oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_Lista", acOdLista.Tip_Lista))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Lista", acOdLista.Broj_Lista))
                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", wDokrID))
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Types not in acMagStTipd pass unchanged. Rows are grouped by article: STKolic sums
    ''' quantities, and STAlt_Kolic sums "altserbr" when AltKolicDali is "D" and otherwise counts
    ''' rows. Example: rows A 2, B 1, A 3 give A with 5 and alt 2, B with 1 and alt 1, and wSumKol
    ''' 6. Any exception shows a message and returns False.
    ''' </summary>
    Private Function ProveriStavr() As Boolean
        If Array.IndexOf(acMagStTipd, MojDokr.Sifra_dok) < 0 Then Return True

        Dim bM1, bM2 As Integer
        Dim DaliL As Boolean
        Dim wStavki() As Stavr
        Dim wStTop As Integer
        Dim Procent As Decimal = 0
        Dim SifObj As String ' Za debugiranje
        wStTop = -1
        ReDim wStavki(-1)

        Dim wSumKol As Decimal
        Dim VkTezTros As Decimal

        Try

            ' The return value is not used. When no total is fetched, VkTezTros stays 0 and
            ' Procent stays 0.
            DajZaProcRand(VkTezTros)
            wSumKol = 0

            For bM1 = 0 To lstStavki.BrojNaRedici() - 1
                ' Pole takes 1-based row numbers, hence bM1 + 1.
                SifObj = lstStavki.Pole("sifart", bM1 + 1).Trim

                If SifObj = "" Then Continue For

                DaliL = False

                ' Linear search. On a match Exit For leaves bM2 at that entry. Otherwise the loop
                ' leaves bM2 one past the end, so it is reset to the new index below.
                For bM2 = 0 To wStTop
                    If wStavki(bM2).STSifra_Art = SifObj Then
                        DaliL = True
                        Exit For
                    End If
                Next bM2

                If Not DaliL Then
                    wStTop += 1
                    ReDim Preserve wStavki(wStTop)
                    wStavki(wStTop).STSifra_Art = SifObj
                    wStavki(wStTop).STKolic = 0
                    wStavki(wStTop).STAlt_Kolic = 0
                    bM2 = wStTop
                End If

                wStavki(bM2).STKolic += Konv.TxtVoDec(lstStavki.Pole("kolic", bM1 + 1))
                If MojDokr.AltKolicDali = "D" Then
                    wStavki(bM2).STAlt_Kolic += Konv.TxtVoDec(lstStavki.Pole("altserbr", bM1 + 1))
                Else
                    wStavki(bM2).STAlt_Kolic += 1
                End If
                wSumKol += Konv.TxtVoDec(lstStavki.Pole("kolic", bM1 + 1))

            Next bM1

            ReDim Preserve wStavki(wStTop)

            If VkTezTros > 0 Then
                ' Quantity as a percentage of the fetched total, rounded to two places: 6 against
                ' 40 gives 15.00.
                Procent = Math.Round((wSumKol * 100) / VkTezTros, 2)
            End If

            If Not SitePodatMatStavki(wStavki, Procent) Then
                Return False
            End If

            ' Planned prices apply when VleciPlanskaC is "D", but for Sifra_Za "2" only if
            ' PlanCPriemMagStavr is also "D". Otherwise serial numbers with Sifra_Za "1" get
            ' purchase prices with the "0" option. Otherwise FIFO or serial numbers get them
            ' unless Sifra_Za is "2", or is "1" with DaliAnalKto "D".
            If (MojDokr.VleciPlanskaC = "D" AndAlso MojDokr.Sifra_Za <> "2") _
               OrElse (MojDokr.VleciPlanskaC = "D" AndAlso MojDokr.Sifra_Za = "2" AndAlso PlanCPriemMagStavr = "D") Then

                If Not StaviPlanskiCeni(MojDokr.DanDokCena, MojDokr.DanMagCena, wStavki) Then
                    Return False
                End If

            ElseIf MagSerBr = "D" AndAlso MojDokr.Sifra_Za = "1" Then
                StaviNabCeni_Ili_0(MojDokr.DanDokCena, MojDokr.DanMagCena, wStavki, "0")

            ElseIf MojDokr.NabFifo = "D" OrElse MagSerBr = "D" Then
                If MojDokr.Sifra_Za <> "2" AndAlso _
                   (MojDokr.Sifra_Za <> "1" OrElse MojDokr.DaliAnalKto <> "D") Then

                    StaviNabCeni_Ili_0(MojDokr.DanDokCena, MojDokr.DanMagCena, wStavki, "")

                End If
            End If

            Dim bPresmetPocenaPri As Boolean = False
            If MojDokr.Sifra_Za = "3" AndAlso MagSt_KoiPren_MagCena <> "" Then
                If Array.IndexOf(MagSt_KoiPren_MagCena.Split(","c), MojDokr.Sifra_dok) >= 0 _
                    AndAlso MojDokr.PosCenaPriPren <> "D" Then
                    bPresmetPocenaPri = True
                End If
            End If

            ' The warehouse price starts as the document price and is converted when the two
            ' tax-inclusion flags differ. With STDokCena 100 and STPOsn 18, warehouse "D" and
            ' document "N" gives 118, and the reverse gives 100 / 1.18 ≈ 84.75.
            If bPresmetPocenaPri Then
                For bM1 = 0 To UBound(wStavki)
                    wStavki(bM1).STMagCena = wStavki(bM1).STDokCena

                    If wStavki(bM1).STDanMagCena = "D" AndAlso wStavki(bM1).STDanDokCena = "N" Then
                        'Vo soodnos stoi da se zema od DanderCena - pa za da dademagcen
                        wStavki(bM1).STMagCena = wStavki(bM1).STMagCena * _
                        (1 + (wStavki(bM1).STPOsn / 100))

                    ElseIf wStavki(bM1).STDanMagCena = "N" AndAlso wStavki(bM1).STDanDokCena = "D" Then
                        'Vo soodnos stoi da se zema od DanderCena
                        wStavki(bM1).STMagCena = wStavki(bM1).STMagCena / _
                        (1 + (wStavki(bM1).STPOsn / 100))

                    End If
                Next bM1
            End If

            Dim bPresmetKoiPrenMagCena As Boolean = False
            If MojDokr.Sifra_Za = "3" AndAlso MagSt_KoiPren_MagCenaKatC <> "" Then
                If Array.IndexOf(MagSt_KoiPren_MagCenaKatC.Split(","c), MojDokr.Sifra_dok) >= 0 _
                    AndAlso MojDokr.PosCenaPriPren = "D" Then
                    bPresmetKoiPrenMagCena = True
                End If
            End If

            Dim wCena As Decimal
            Dim wDanokProc As Decimal
            Dim CenaSoPdv As String
            Dim wProdagen As String

            ' The warehouse price comes from the receiving unit's price list. A tax-inclusive list
            ' price is reduced when DanMagCena is not "D": 118 at 18% becomes 100. A tax-exclusive
            ' one is raised when DanMagCena is not "N".
            If bPresmetKoiPrenMagCena Then
                For bM1 = 0 To UBound(wStavki)
                    Dim DaliKomp As String = ""
                    Dim wMagacin As String = ""
                    If UnvMater.NajdiCeniITar(MojDokr.Sifra_prim, wStavki(bM1).STSifra_Art, _
                                            wCena, CenaSoPdv, wDanokProc, DaliKomp, _
                                            wMagacin, wProdagen) Then
                        If wProdagen = "D" AndAlso MojDokr.DanMagCena <> "D" Then
                            wCena = wCena / (1 + (wDanokProc / 100))
                        ElseIf wProdagen = "N" AndAlso MojDokr.DanMagCena <> "N" Then
                            wCena = wCena * (1 + (wDanokProc / 100))
                        End If
                    End If
                    wStavki(bM1).STMagCena = wCena
                Next bM1
            End If

            'Za sukcesivni
            MojDokr.Stavki = wStavki

            ' ImaDanokTipD "N" selects the totals routine without rounding.
            If MojDokr.ImaDanokTipD = "N" Then
                MojDokr.NajdiSmestiZbiroviBezZaokr(MojDokr.DanDokCena, MojDokr.DanMagCena, MojDokr.Kod_Danok)
            Else
                MojDokr.NajdiSmestiZbirovi(MojDokr.DanDokCena, MojDokr.DanMagCena, MojDokr.Kod_Danok)
            End If

            MojDokr.BeseToc200 = MojDokr.Toc200

            ' A blank account falls back to the type's first account, as for new documents on
            ' load.
            If MojDokr.Kto.Trim = "" Then MojDokr.Kto = BazaTipDok.PrvoKonto(MojDokr.Sifra_dok)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Fetches the total through the stored procedure only for documents from a work order whose
    ''' VlIzl is "V", and only when the issuing unit fails to load or has DobavStavrKoga "V". Every
    ''' other path returns True and leaves wTezTros unchanged.
    ''' </summary>
    Private Function DajZaProcRand(ByRef wTezTros As Decimal) As Boolean
        Dim Greska As Greski

        If Not bDokrOdRabNal Then Return True
        'Za pluseven dokr ne treba
        If MojDokr.VlIzl <> "V" Then Return True

        Dim OED As New BazaOrgEd
        If OED.Podigni(txtSifOETros.Text, PodigniOpcii.Postoecki, Greska) AndAlso OED.DobavStavrKoga <> "V" Then
            Return True
        End If

        Try
            Dim cmd As New System.Data.SqlClient.SqlCommand
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajVkTezTrosZaRabNal"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", MojDokr.DokrID))
                ' The output parameter is Decimal with scale 4, so the returned total keeps four
                ' decimal places.
                .Parameters.Add(New SqlClient.SqlParameter("@VkTezinaTros", SqlDbType.Decimal))
                .Parameters("@VkTezinaTros").Direction = ParameterDirection.Output
                .Parameters("@VkTezinaTros").Scale = 4
                .ExecuteNonQuery()

                wTezTros = Konv.ObjVoDec(.Parameters("@VkTezinaTros").Value)
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True
    End Function

End Class
