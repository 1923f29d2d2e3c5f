' Copies an existing document into the document being edited on this form, from the local database
' or from a second SQL Server database, and then reworks its prices and the tax-included checkbox.
' PrevzOdDokAct and the button handler both call PrevzOdDok. PrevzOdDok checks state, asks for the
' source key, loads the source and copies it into MojDokr. It then runs price adjustments through
' MatStavki and reconciles chkSoDanok with the source's tax flag through one of the
' VidiCheckSoDanok helpers. All steps share MojDokr, MatStavki, the tax checkboxes and the wStar*
' key fields.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports WTrgP.Firma
Imports WTrgP.BazaGlavna
Imports WTrgP.UnvFunkcii
Imports WTrgP.Subs
Imports WTrgP.UnvFormat
Imports WTrgP.TextBoxi
Imports WTrgP.BazaFinans
Imports WTrgP.BazaGlob
Imports WTrgP.Konverzii
Imports WTrgP.BazaDrugi
Imports WTrgP.UnvPresmetki
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports WTrgP.BazaArticli
Imports WTrgP.BazaKomint

Partial Public Class MaskDokr
    Inherits MaskOpst

    ''' <summary>
    ''' Runs only when Sifra_Za is "1" and VlIzl is "I". For each item it looks up a price with
    ''' CenaTendNajdi, using the order's customer and the document date. The item's STDokCena is
    ''' replaced only when that price is positive, so a zero result keeps the existing price.
    ''' </summary>
    Private Sub StaviProdCeniOdCenovnik(ByVal MojNarPrevz As BazaNaracki)
        Dim i As Integer
        Dim vParitetNaOsnova As String
        Dim vDaliEURvalutaParit As Boolean
        Dim vCenaOsnovicaEUR As Decimal
        Dim cenatend As Decimal
        Dim wSifArt As String

        ' With no items there is nothing to reprice.
        If MojDokr.Stavki Is Nothing Then Exit Sub

        If MojDokr.Sifra_Za = "1" Then
            If MojDokr.VlIzl <> "I" Then Exit Sub

            For i = 0 To MojDokr.Stavki.Length - 1
                wSifArt = MojDokr.Stavki(i).STSifra_Art
                cenatend = UnvMater.CenaTendNajdi(wSifArt, MojNarPrevz.Sifra_Kup, MojDokr.Datum_dok, vCenaOsnovicaEUR, vDaliEURvalutaParit, vParitetNaOsnova, "")
                If cenatend > 0 Then MojDokr.Stavki(i).STDokCena = cenatend
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reconciles the source order's DanDokCena with the checkbox. In mode "D" the document takes
    ''' the source flag and the checkbox follows it. In mode "C" the checkbox stays and the prices
    ''' are converted instead. Example: source "D", box unchecked, mode "C" gives
    ''' SvediCeniDodajDanok(False, TekDokr). When flag and box already agree, or the mode is
    ''' anything else, nothing changes.
    ''' </summary>
    Private Sub VidiCheckSoDanokNar(ByVal StarNar As BazaNaracki, ByVal TekDokr As BazaDokr)
        If NarPrevzDanDokC = "D" Then
            If StarNar.DanDokCena = "D" AndAlso Me.chkSoDanok.Checked = False Then
                TekDokr.DanDokCena = "D"
                Me.chkSoDanok.Checked = True
            ElseIf StarNar.DanDokCena = "N" AndAlso Me.chkSoDanok.Checked = True Then
                TekDokr.DanDokCena = "N"
                Me.chkSoDanok.Checked = False
            End If
        ElseIf NarPrevzDanDokC = "C" Then
            If StarNar.DanDokCena = "D" AndAlso Me.chkSoDanok.Checked = False Then
                MatStavki.SvediCeniDodajDanok(False, TekDokr)
            ElseIf StarNar.DanDokCena = "N" AndAlso Me.chkSoDanok.Checked = True Then
                MatStavki.SvediCeniDodajDanok(True, TekDokr)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same logic as VidiCheckSoDanokNar, but it reads the flag from a source document, so a change
    ''' to one helper must be repeated in the others.
    ''' </summary>
    Private Sub VidiCheckSoDanokDok(ByVal StarDokr As BazaDokr, ByVal TekDokr As BazaDokr)
        If NarPrevzDanDokC = "D" Then
            If StarDokr.DanDokCena = "D" AndAlso Me.chkSoDanok.Checked = False Then
                TekDokr.DanDokCena = "D"
                Me.chkSoDanok.Checked = True
            ElseIf StarDokr.DanDokCena = "N" AndAlso Me.chkSoDanok.Checked = True Then
                TekDokr.DanDokCena = "N"
                Me.chkSoDanok.Checked = False
            End If
        ElseIf NarPrevzDanDokC = "C" Then
            If StarDokr.DanDokCena = "D" AndAlso Me.chkSoDanok.Checked = False Then
                MatStavki.SvediCeniDodajDanok(False, TekDokr)
            ElseIf StarDokr.DanDokCena = "N" AndAlso Me.chkSoDanok.Checked = True Then
                MatStavki.SvediCeniDodajDanok(True, TekDokr)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same reconciliation again, taking the flag as a plain string instead of from an object.
    ''' </summary>
    Private Sub VidiCheckSoDanokOrigDan(ByVal OrigDanDokCena As String, ByVal TekDokr As BazaDokr)
        If NarPrevzDanDokC = "D" Then
            If OrigDanDokCena = "D" AndAlso Me.chkSoDanok.Checked = False Then
                TekDokr.DanDokCena = "D"
                Me.chkSoDanok.Checked = True
            ElseIf OrigDanDokCena = "N" AndAlso Me.chkSoDanok.Checked = True Then
                TekDokr.DanDokCena = "N"
                Me.chkSoDanok.Checked = False
            End If
        ElseIf NarPrevzDanDokC = "C" Then
            If OrigDanDokCena = "D" AndAlso Me.chkSoDanok.Checked = False Then
                MatStavki.SvediCeniDodajDanok(False, TekDokr)
            ElseIf OrigDanDokCena = "N" AndAlso Me.chkSoDanok.Checked = True Then
                MatStavki.SvediCeniDodajDanok(True, TekDokr)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the customer loads and MozeIsporaka is "N" or "B". A customer that
    ''' cannot be loaded counts as not blocked. It is Shared, so it can be called without a form
    ''' instance.
    ''' </summary>
    Public Shared Function BlokiranKom(ByVal wSifKup As String) As Boolean
        Dim MyKom As New BazaKomint
        Dim IzvPodigni As Boolean
        Dim ZosdgKom As String
        Dim Gr As Greski

        IzvPodigni = MyKom.Podigni(wSifKup, PodigniOpcii.Postoecki, Gr)
        If IzvPodigni Then
            ZosdgKom = MyKom.MozeIsporaka
            If ZosdgKom = "N" OrElse ZosdgKom = "B" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Does nothing unless the takeover button is enabled, visible and placed on a parent, the mask
    ''' type is not IzlFriFix and bDozvoliFunk is set. Focus moves to the button before the local
    ''' takeover starts.
    ''' </summary>
    Public Sub PrevzOdDokAct()
        If cmdPrevz.Enabled = False OrElse cmdPrevz.Visible = False OrElse cmdPrevz.Parent Is Nothing _
            OrElse bTipMaska = TipoviMaskaDokr.IzlFriFix OrElse bDozvoliFunk = False Then Exit Sub
        ActiveControl = cmdPrevz

        PrevzOdDok(False)
    End Sub

    ''' <summary>
    ''' Same takeover, but the source document is read from the other database.
    ''' </summary>
    Private Sub cmdPrevzDokOdDrBaza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevzDokOdDrBaza.Click

        PrevzOdDok(True)
    End Sub

    Public Sub PrevzOdDok(ByVal OdDrugaBaza As Boolean)
        '----deklaracii---
        Dim wPostoecki As Boolean = False
        Dim vWBroj As String
        Dim vOe As String
        Dim vWDok As String
        Dim Gr As Greski, MnRep As Integer
        Dim StarDokr As New BazaDokr
        Dim StarDokrZb As New BazaDokrZb
        Dim vBrDok As String
        Dim DaliPrevzOd3 As Boolean
        Dim PrevzSamoTekMag As String
        Dim Dali_Accru As Boolean = False
        '-----------------
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok") : Exit Sub
        ElseIf MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok") : Exit Sub
        End If

        ' When Sifra_Za is "3", a recipient is required before anything is loaded.
        If MojDokr.Sifra_Za = "3" AndAlso MojDokr.Sifra_prim.Trim = "" Then
            Msg.Por("vnorgedprima") : Exit Sub
        End If

        DaliPrevzOd3 = False
        ' Parameter prevzdok3 "D" asks for org unit, document type and number. Otherwise only the
        ' number is asked for and the other two come from parameters.
        If TekParam.ZemiStr("prevzdok3") = "D" Then DaliPrevzOd3 = True
        PrevzSamoTekMag = TekParam.ZemiStr("prevz_tek_magc")

        If DaliPrevzOd3 = True Then
            ' The fra_brz_* defaults are used only when positive, and PrevzOdSifDok overrides the
            ' type default. After the prompt, all three values must parse to positive integers.
            MnRep = TekParam.ZemiInt("fra_brz_oe")
            If MnRep > 0 Then vOe = MnRep.ToString
            MnRep = TekParam.ZemiInt("fra_brz_dok")
            If MnRep > 0 Then vWDok = MnRep.ToString
            If MojDokr.PrevzOdSifDok <> "" Then vWDok = MojDokr.PrevzOdSifDok
            If Not Izbor.Opcii("prevz-dok", "OrgEd", vOe, "OrgEd", 3, "tipdok", vWDok, "TipDok", 3, "prevz-dok-broj", vBrDok, 8) Then Msg.Por("neizbra") : Exit Sub
            If Konv.TxtVoInt(vBrDok) <= 0 OrElse Konv.TxtVoInt(vOe) <= 0 OrElse Konv.TxtVoInt(vWDok) <= 0 Then Msg.Por("neispbrdok") : Exit Sub
        Else
            If Not Izbor.Opcii("prevz-dok", "prevz-dok-broj", vBrDok, 8) Then Msg.Por("neizbra") : Exit Sub
            If Konv.TxtVoInt(vBrDok) <= 0 Then Msg.Por("neispbrdok") : Exit Sub
            ' Defaults are org unit "100" and type "1". PrevzDokFra replaces the type for Sifra_Za
            ' "1" only when PrevzDokMal is set. Example: with PrevzDokMal empty, the type stays
            ' "1" even for Sifra_Za "1".
            vOe = "100"
            If TekParam.PrevzOeMal <> "" Then vOe = TekParam.PrevzOeMal
            vWDok = "1"
            If TekParam.PrevzDokMal <> "" Then
                vWDok = TekParam.PrevzDokMal
                If MojDokr.Sifra_Za = "1" Then vWDok = TekParam.PrevzDokFra
            End If

        End If

        ' A document bound to one source type rejects any other type. The accepted key is kept in
        ' wStarOE, wStarTipDok and wStarBrDok.
        If MojDokr.PrevzOdSifDok <> "" Then
            If vWDok <> MojDokr.PrevzOdSifDok Then
                Msg.Por("moraprevzodtipd", MojDokr.PrevzOdSifDok) : Exit Sub
            End If
            wStarOE = vOe
            wStarTipDok = vWDok
            wStarBrDok = vBrDok
        End If

        vWBroj = vBrDok.Trim

        If OdDrugaBaza = True Then
            Dim PrevzSo3Karakteri As String
            Dim cnDrBaza As SqlConnection
            Dim PrevzOdIstSrvDrBaza As String

            ' When alt_sifra_od_druga_baza is "D", item codes are refilled through the other
            ' connection while it is still open.
            PrevzSo3Karakteri = TekParam.ZemiStr("alt_sifra_od_druga_baza").Trim

            Try
                PrevzOdIstSrvDrBaza = TekParam.ZemiStr("PrevzOdIstSrv")
                ' OtvoriDrugaBaza chooses the server and credentials from PrevzOdIstSrv.
                If OtvoriDrugaBaza(PrevzOdIstSrvDrBaza, cnDrBaza, PrevzOdImeDrugaBaza) = False Then
                    MessageBox.Show("Ne moze da se prevzeme od drugata baza") : Exit Sub
                End If

                StarDokr.Sifra_oe = vOe : StarDokr.Sifra_dok = vWDok : StarDokr.Broj_dok = vWBroj
                If StarDokr.Podigni(True, PodigniOpcii.Postoecki, Gr, cnDrBaza) = False Then
                    Msg.Por("doknepost", UnvFormat.OeDokBroj(vOe, vWDok, vWBroj)) : Exit Sub
                End If

                ' Outside same-server mode, a customer filter that is set and is not "X" requires
                ' the source document's customer to match it exactly.
                If PrevzOdIstSrvDrBaza <> "D" AndAlso Me.PrevzFriOdDrugaBazaZaKup.Trim <> "" AndAlso Me.PrevzFriOdDrugaBazaZaKup.Trim <> "X" Then
                    If StarDokr.Sifra_Kup <> Me.PrevzFriOdDrugaBazaZaKup Then
                        MessageBox.Show("Dokumentot e za drug kupuvac i ne moze da se prevzeme")
                        Exit Sub
                    End If
                End If

                If PrevzSo3Karakteri = "D" Then MatStavki.NapolniSoAltSifra(StarDokr.Stavki, cnDrBaza)

            Catch ex As Exception
                MessageBox.Show("Ne moze da se prevzeme od drugata baza")
                Try
                    cnDrBaza.Close()
                Catch ex2 As Exception
                End Try
                Exit Sub
            Finally
                If cnDrBaza IsNot Nothing Then cnDrBaza.Close()
            End Try
        Else
            ' A document type whose Dali_Accru is "D" is loaded as a BazaDokrZb with its own item
            ' query; any other type loads as BazaDokr.
            Dim MojTipD As New BazaTipDok
            Dim GrTipDok As Greski
            With MojTipD
                If .Podigni(vWDok, PodigniOpcii.Postoecki, GrTipDok) Then
                    If .Dali_Accru = "D" Then Dali_Accru = True
                End If
            End With

            If Dali_Accru = True Then
                If StarDokrZb.Podigni(vOe, vWDok, vWBroj, PodigniOpcii.Postoecki, Gr) = False Then Msg.Por("zbirdoknepostoi", UnvFormat.OeDokBroj(vOe, vWDok, vWBroj)) : Exit Sub
            Else
                If StarDokr.Podigni(vOe, vWDok, vWBroj, "", "", PodigniOpcii.Postoecki, Gr) = False Then Msg.Por("doknepost", UnvFormat.OeDokBroj(vOe, vWDok, vWBroj)) : Exit Sub
            End If
        End If

        ' The summary source copies selected header fields one by one and replaces all items with
        ' the loaded list. Setting StarDokr.DanDokCena to "D" makes the later checkbox
        ' reconciliation treat this source as flag "D".
        If Dali_Accru Then
            With MojDokr
                .Identif_Br = StarDokrZb.Identif_Br
                .Sifra_Kup = StarDokrZb.Sifra_Kup
                .Toc200 = StarDokrZb.Toc200
                .Kto = StarDokrZb.Kto
                .Sifra_Pat = StarDokrZb.Sifra_Pat
                .Kasa = StarDokrZb.Kasa
                Dim stavkiZb() As Stavr

                BazaDokrZb.PodigniStavkiStavr(StarDokrZb.Sifra_oe, StarDokrZb.Sifra_dok, StarDokrZb.Broj_Dok, stavkiZb)
                MojDokr.Stavki = stavkiZb
                MatStavki.SpakIstiCeni()

                StarDokr.DanDokCena = "D"
                wPostoecki = False


            End With
        Else

            ' Sifra_Za "1" or "2" copies with mode "D", and two flags turn on when SifAvtoDel or
            ' DokPrevzRokUces is "D". Every other Sifra_Za copies with mode "M".
            If MojDokr.Sifra_Za = "1" OrElse MojDokr.Sifra_Za = "2" Then
                If TekParam.SifAvtoDel = "D" Then
                    MojDokr.KopirajOdDrugObj(StarDokr, True, True, True, False, False, False, "D", True, False)
                ElseIf Me.DokPrevzRokUces = "D" Then
                    MojDokr.KopirajOdDrugObj(StarDokr, True, True, True, False, False, False, "D", True, False)
                Else
                    MojDokr.KopirajOdDrugObj(StarDokr, True, True, False, False, False, False, "D", False, False)
                End If
                If MojDokr.Sifra_Za = "2" Then
                    'Vo slucaj dokt da e od fira 2, i da se povikuva po vtor pat odat vo istata godina dokt, 
                    'ne treba da stigne ista pratenica so ist ident. broj za vtor pat
                    If OdDrugaBaza Then MojDokr.Identif_Br = UnvFormat.OeDokBroj(vOe, vWDok, vWBroj)
                End If
            Else
                MojDokr.KopirajOdDrugObj(StarDokr, True, True, False, False, False, False, "M", False, False)
            End If
        End If

        ' Records the source DokrID on documents bound to a source type.
        If MojDokr.PrevzOdSifDok <> "" Then
            MojDokr.DokrIDDrFirma = StarDokr.DokrID.ToString
        End If

        If MojDokr.Sifra_Za = "3" AndAlso MojDokr.PrimaSpecPopust > 0 AndAlso Me.GledajPopustMar = "D" Then
            MatStavki.SrediSpecCeni(MojDokr.PrimaSpecPopust)
        End If

        ' Unless prevz_orig_usldok is "D", at most one price rewrite runs, in this priority order.
        ' Each one sets wPostoecki, which later skips the tax-checkbox reconciliation because the
        ' prices were rebuilt. The fixed-price case also ticks both tax checkboxes.
        If TekParam.ZemiStr("prevz_orig_usldok") <> "D" Then
            If MatStavki.PredvidenaCena > 0 OrElse MatStavki.PredvidenaCenaM > 0 Then
                MatStavki.SrediPredvCeni()
                wPostoecki = True
            ElseIf MojDokr.Sifra_Za = "3" AndAlso MaskDokrStavki.TrebaPredlSpecDok(MojDokr) = True Then
                MatStavki.SrediFixCeniTX("", False)
                wPostoecki = True
            ElseIf MojDokr.Sifra_Za = "3" AndAlso TekParam.PrevzFixcMal > 0 Then
                MatStavki.StaviFixCenOdKata(TekParam.PrevzFixcMal)
                chkSoDanok.Checked = True
                chkMagSoDanok.Checked = True
                wPostoecki = True
            End If
        End If

        ' When the document type equals TipdKursPaz (not empty and not "0"), prices are multiplied
        ' by the rate returned for currency "001" on the document date.
        If TipdKursPaz <> "" AndAlso TipdKursPaz <> "0" AndAlso MojDokr.Sifra_dok = TipdKursPaz Then
            Dim UpKurs As Decimal = 0.0
            Dim NewKurs As Decimal = 0.0
            Dim Paritet As Decimal = 0.0
            BazaKrsVaznost.DajKursZaDatum("001", MojDokr.Datum_dok, Paritet, NewKurs, UpKurs)
            MatStavki.MnoziCeniKurs(UpKurs)
        End If

        ' Current-warehouse prices apply for other-database takeovers with prevz_tek_magc "D", or
        ' for Sifra_Za "1" under strict selling prices.
        If (OdDrugaBaza AndAlso PrevzSamoTekMag = "D") OrElse (RabStrogoProdC = "D" AndAlso MojDokr.Sifra_Za = "1") Then
            MatStavki.PrevzTekMagCeni(MojDokr.Sifra_oe)
        End If

        If MojDokr.VleciPlanskaC = "D" AndAlso (MojDokr.Sifra_Za = "1" OrElse MojDokr.Sifra_Za = "2") Then
            MatStavki.StaviPlanskiCeni(MojDokr.DanDokCena, MojDokr.DanMagCena)
        End If

        ' The order matters here. The item position is reset, today's date is set and the document
        ' is assigned to the form before the tax check. The grid is then reloaded from the object,
        ' and the fixed prices, tender prices and sales conditions are applied last.
        MatStavki.StavkiOdPocetok()
        MojDokr.DenesenDatumStavi()
        CistoMojDokrDodeli("D")

        If wPostoecki = False Then VidiCheckSoDanokDok(StarDokr, MojDokr)
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then MatStavki.ZemiStavkiOdObj(Me.MojDokr)

        If TekParam.ForsBTekC = "D" AndAlso TekOpcijaFixCena > 0 Then FiksniCeniResi(TekOpcijaFixCena)
        If TekParam.DaliAvic = "D" AndAlso MojDokr.VlIzl = "I" Then MatStavki.StaviTendCeniGrid()
        NapolniOsnUslProd()
        ActiveControl = txtDatum_dok
    End Sub

    ''' <summary>
    ''' Always puts a new connection in the ByRef argument, even when opening fails. Mode "D" uses
    ''' the current server, user and password. Any other mode uses the other server with the
    ''' credentials written in the string. It returns True once the connection is open; on an
    ''' exception it shows the message and returns False.
    ''' </summary>
    Public Shared Function OtvoriDrugaBaza(ByVal wPrevzOdIstSrv As String, ByRef cnDrBaza As System.Data.SqlClient.SqlConnection, ByVal PrevzOdImeDrugaBaza As String) As Boolean
        cnDrBaza = New System.Data.SqlClient.SqlConnection
        If wPrevzOdIstSrv = "D" Then
            cnDrBaza.ConnectionString = "server=" & ImeNaSQLServerot & ";database=" & PrevzOdImeDrugaBaza & ";user ID=" & ImeNaUserot & ";password=" & Passwordot
        Else
            cnDrBaza.ConnectionString = "server=" & ImeNaDrugServer & ";database=" & PrevzOdImeDrugaBaza & ";user ID=<user>;password=<password>"
        End If
        Try
            cnDrBaza.Open()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return False
    End Function
End Class
