' Handles the item grid and header fields of a document form that keeps two item sets, a "T" set
' and, when DGen.DaliDvaDok is set, a "P" set. Header Validated handlers copy control values into
' MojIspr, and MojIspr's change events push values back into the text boxes. DodeliMat fills the
' grid from an array of Stavr items, merging repeated articles. Before the action completes,
' DrugoProveriAkc calls ProveriStavki once per item set to turn grid rows into Stavr arrays stored
' on MojIspr, then runs the serial-number check and save. IznosRed and PrikSumi compute the row
' amounts and totals shown in the labels.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports WTrgP.Konv
Imports WTrgP.DaNe
Imports WTrgP.UnvDatum
Imports WTrgP.UnvMater
Imports WTrgP.BazaArtikl
Imports WTrgP.BazaParamSif
Imports WTrgP.BazaKatSerKlas
Imports WTrgP.UnvDepozAmb
Imports WTrgP.UnvRokKontr
Imports WTrgP.PrebCirKom
Imports WTrgP.ZemiSif
Imports WTrgP.UnvStr
Imports WTrgP.BazaArtLager
Imports WTrgP.PrebFisk
Imports WTrgP.BazaPoteklo
Imports WTrgP.BazaKartSifraD
Imports WTrgP.BazaDokrSif

Partial Public Class MaskDGen
    Inherits MaskOpst

    ''' <summary>
    ''' Loads each Stavr with a non-blank article code into the grid. wOdTros True puts the quantity
    ''' into the "kolic" column; otherwise it goes into "drgkolic", and the other column gets 0. A
    ''' row is merged into an existing one when the item has no KontrSer text and bOstaviDuplArt is
    ''' not "D".
    ''' </summary>
    Private Sub DodeliMat(ByVal lstOpst As NasLstEd, ByVal MatStavki() As Stavr, ByVal wOdTros As Boolean)
        Dim BrStav As Integer
        Dim GornaGranica As Integer
        Dim NeesSmetki As Greski
        Dim redica() As String

        Dim ImeArt As String
        Dim EdM As String
        Dim SifraKup As String
        Dim KontrSer As String
        Dim BrSer As String
        Dim DatEval As Date
        Dim KatBr As String
        Dim EdMKatBr As String
        Dim Ml As Decimal

        Dim VoDokSekoj As String = "" '-- inaku agregiranoto ja krsi stavkata - no ne sakame
        ' A Nothing array gives an upper bound of -1, so the loop body never runs.
        If MatStavki Is Nothing Then
            GornaGranica = -1
        Else
            GornaGranica = UBound(MatStavki)
        End If
        For BrStav = 0 To GornaGranica
            With MatStavki(BrStav)
                SifraKup = .STSifra_Art.Trim
                If SifraKup <> "" Then
                    BrSer = ""
                    KontrSer = ""
                    If .STKontrSer IsNot Nothing Then
                        ' In "E" mode the stored serial text goes to BazaDokr.DajKontrSer together
                        ' with DatEval and BrSer. BrSer is what ends up in the second grid value
                        ' and in the duplicate lookup, and KontrSer stays empty. In any other mode
                        ' the raw text goes into KontrSer.
                        If DGen.RokKontrSer = "E" Then
                            BazaDokr.DajKontrSer(.STKontrSer, DatEval, BrSer)
                        Else
                            KontrSer = .STKontrSer
                        End If
                    End If
                    KatBr = ""
                    If TekParam.KatalBrSys = "D" Then
                        ' The Boolean result is not used; only what the call leaves in KatBr
                        ' matters for the new row.
                        If DajEdmKatBr(SifraKup, EdMKatBr, KatBr, Ml) Then
                        End If
                    End If

                    Dim PrimKolic As Decimal = 0
                    Dim DrgKolic As Decimal = 0
                    ImeArt = .STImeArt
                    EdM = .STSEdmera
                    If wOdTros Then
                        PrimKolic = .STKolic
                    Else
                        DrgKolic = .STKolic
                        ' The shift below only applies on the drgkolic path, to numeric codes
                        ' strictly between bLadnoShift and twice that value. With bLadnoShift
                        ' 1000, code 1234 becomes 234, padded by SrediSifra to TekParam.ArtSir. It
                        ' undoes the upward shift ProveriStavki applies to the "P" set.
                        Dim KolkuPlusL As Integer = TxtVoInt(SifraKup)
                        If DGen.DaliShift = "D" AndAlso bLadnoShift > 0 Then
                            If KolkuPlusL > bLadnoShift AndAlso KolkuPlusL < (2 * bLadnoShift) Then
                                Dim NoSifDadPlsL As Integer
                                ' For very large shift bases the lowered number is used as plain
                                ' text, without padding.
                                If bLadnoShift > 100000 Then
                                    NoSifDadPlsL = KolkuPlusL - bLadnoShift
                                    SifraKup = NoSifDadPlsL.ToString
                                Else
                                    NoSifDadPlsL = KolkuPlusL - bLadnoShift
                                    SifraKup = TekProm.SrediSifra(NoSifDadPlsL.ToString, TekParam.ArtSir)
                                End If
                                Dim MatIntPosl As New BazaArtikl
                                ' Name and unit are taken from the article record only when
                                ' Podigni finds it. Otherwise the item's own STImeArt and
                                ' STSEdmera stay.
                                If MatIntPosl.Podigni(SifraKup, PodigniOpcii.Postoecki, NeesSmetki) Then
                                    ImeArt = MatIntPosl.ImeArt
                                    EdM = MatIntPosl.EdM
                                End If
                            End If
                        End If
                    End If

                    Dim MaybeBR As Integer
                    ' MaybeBR 0 forces a new row: items that carry KontrSer text are never merged,
                    ' and neither is anything when bOstaviDuplArt is "D".
                    If KontrSer <> "" Then
                        MaybeBR = 0
                    Else
                        If bOstaviDuplArt = "D" Then
                            MaybeBR = 0
                        Else
                            MaybeBR = NajdiRedicaArt(lstOpst, SifraKup, BrSer)
                        End If
                    End If

                    ' NajdiRedicaArt returns -1 when nothing matches, so only a real 1-based row
                    ' number merges. With wOdTros True and a zero quantity, PrimKolic is 0, so the
                    ' drgkolic branch runs and adds 0 there.
                    If MaybeBR > 0 Then
                        If PrimKolic <> 0 Then
                            PrimKolic += TxtVoDec(lstOpst.Pole("kolic", MaybeBR))
                            lstOpst.Stavi("kolic", MaybeBR, PrimKolic.ToString)
                        Else
                            DrgKolic += TxtVoDec(lstOpst.Pole("drgkolic", MaybeBR))
                            lstOpst.Stavi("drgkolic", MaybeBR, DrgKolic.ToString)
                        End If
                    Else
                        ' Nineteen values are passed positionally to DodajRedica, so their order
                        ' must follow the grid's column layout. STDokCena appears twice and an
                        ' empty string sits in the fourteenth place.
                        redica = New String() {SifraKup, BrSer, ImeArt, KatBr, EdM, .STAlt_Kolic.ToString, VoDokSekoj, PrimKolic.ToString, DrgKolic.ToString, .STDokCena.ToString, CDec(.STMagCena).ToString, .STPTar, CDec(.STPOsn).ToString, "", .STDokCena.ToString, .STTros, .STEdMera, .STUces.ToString, KontrSer}
                        lstOpst.DodajRedica(redica)
                    End If

                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Linear scan over 1-based grid rows comparing the trimmed "sifra_art" and "kontrser" cells.
    ''' It returns the first matching row, or -1 when none match, including on an empty grid.
    ''' </summary>
    Private Function NajdiRedicaArt(ByVal lstOpst As NasLstEd, ByVal wSifArt As String, ByVal wKontrSer As String) As Integer
        Dim BrRedici As Integer = lstOpst.BrojNaRedici
        For I As Integer = 1 To BrRedici
            If lstOpst.Pole("sifra_art", I).Trim = wSifArt AndAlso lstOpst.Pole("kontrser", I).Trim = wKontrSer Then Return I
        Next I
        Return -1
    End Function

    Private Sub txtSifOETros_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifOETros.Validated
        ' When a fixed unit is configured in Zemi.OgraniciSamoNaOrgedVns, any other entry is
        ' overwritten with it and the name label is reloaded. MojIspr therefore always receives
        ' the fixed value.
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            If txtSifOETros.Text.Trim <> Zemi.OgraniciSamoNaOrgedVns Then
                txtSifOETros.Text = Zemi.OgraniciSamoNaOrgedVns
                lblImeOrgTros.Text = BazaOrgEd.ImeDaj(txtSifOETros.Text)
            End If
        End If
        MojIspr.Sifra_OeTros = txtSifOETros.Text
    End Sub

    Private Sub txtSifDokTros_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifDokTros.Validated
        MojIspr.Sifra_Dok_Tros = txtSifDokTros.Text
    End Sub

    Private Sub VidiLabelaKomint()
        ' The label caption is chosen from MojIspr.VlIzlez1: "V" picks the "mp-Sifra_dob" resource
        ' text, and anything else picks "mp-Sifra_kup".
        If MojIspr.VlIzlez1 = "V" Then
            lblSifra_kup.Text = " " & resTek.GetStrRob("mp-Sifra_dob")
        Else
            lblSifra_kup.Text = " " & resTek.GetStrRob("mp-Sifra_kup")
        End If
    End Sub

    ''' <summary>
    ''' The handlers for MojIspr's change events copy its values back into the text boxes, the
    ''' reverse direction of the Validated handlers.
    ''' </summary>
    Private Sub MojIspr_SmenetBroj() Handles MojIspr.SmenetBroj
        txtBrDokDokr.Text = MojIspr.BrojDokDok
    End Sub

    Private Sub MojIspr_SmenetTipDokTros() Handles MojIspr.SmenetTipDokTros
        txtSifDokTros.Text = MojIspr.Sifra_Dok_Tros
    End Sub
    Private Sub MojIspr_SmenetTipDokProiz() Handles MojIspr.SmenetTipDokProiz
        txtSifDokProiz.Text = MojIspr.Sifra_Dok_Proiz
    End Sub

    Private Sub txtBrDokDokr_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtBrDokDokr.Validated
        ' The text box is refilled from MojIspr after assignment, so it shows the value MojIspr
        ' kept rather than what was typed.
        MojIspr.BrojDokDok = txtBrDokDokr.Text.Trim
        txtBrDokDokr.Text = MojIspr.BrojDokDok
        VidiLabelaKomint()
    End Sub

    Private Sub txtBrDokDokr_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtBrDokDokr.Enter
        ' An empty number field is pre-filled with MojIspr.SledenBroj when it gains focus, so the
        ' user can accept the next number.
        If txtBrDokDokr.Text = "" Then txtBrDokDokr.Text = MojIspr.SledenBroj
    End Sub

    Private Sub txtSifPrimTros_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifPrimTros.Validated
        MojIspr.SifraPrimTros = txtSifPrimTros.Text.Trim
        ' The restriction check runs only once the data object's state is no longer Nedefiniran. A
        ' failed check cancels the action through Ponisti_Akc(True).
        If MojIspr.SostObj <> SostDataObj.Nedefiniran Then
            If Not ProvOgranPrima() Then Ponisti_Akc(True)
        End If
    End Sub

    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles SlobTekst.Validated
        MojIspr.TekstPosle = SlobTekst.Text
    End Sub

    Private Sub SlobTekstG_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles SlobTekstG.Validated
        MojIspr.TekstPred = SlobTekstG.Text
    End Sub

    Private Sub txtDatDok_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatDok.Enter
        ' The date is remembered on entry so the Validated handler can restore it when the user
        ' rejects a date warning.
        bBeseDatum = txtDatDok.Value
    End Sub

    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtRok.Validated
        ' The due date is recomputed first from the term and document date, then the term is
        ' stored.
        PresmDospevanje(True)
        MojIspr.Rok = TxtVoInt(txtRok.Text)
    End Sub

    Private Sub txtDatum_dosp_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatum_dosp.Validated
        ' Here the term is recomputed from the edited due date before it is read back into
        ' MojIspr.Rok.
        PresmDospevanje(False)
        MojIspr.Rok = TxtVoInt(txtRok.Text)
    End Sub

    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatDok.Validated
        ' With TekParam.PreduprDni "P", a date more than PreduprDniNanazad days before today, or
        ' more than PreduprDniNanapred days after it, raises a confirmation. Declining restores
        ' bBeseDatum. The due date is then recomputed from the term.
        If TekParam.PreduprDni = "P" Then
            If txtDatDok.Value < DateAdd(DateInterval.Day, (-CDbl(TekParam.PreduprDniNanazad)), Date.Today) Then
                If Not Msg.Norrelor("star-datum", Ne, True) Then txtDatDok.Value = bBeseDatum
            ElseIf txtDatDok.Value > DateAdd(DateInterval.Day, CDbl(TekParam.PreduprDniNanapred), Date.Today) Then
                If Not Msg.Norrelor("iden-datum", Ne, True) Then txtDatDok.Value = bBeseDatum
            End If
        End If
        PresmDospevanje(True)
        MojIspr.Datum_Dok = txtDatDok.Value
    End Sub

    ''' <summary>
    ''' True moves the due date: a document date of 1 March with term 30 gives 31 March. False
    ''' derives the term from the two dates, so the same dates give 30, and a due date before the
    ''' document date gives a negative term.
    ''' </summary>
    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)
        If PresmDatum Then
            txtDatum_dosp.Value = DateAdd(DateInterval.Day, TxtVoDouble(txtRok.Text), txtDatDok.Value)
        Else
            txtRok.Text = CStr(DateDiff(DateInterval.Day, txtDatDok.Value, txtDatum_dosp.Value))
        End If
    End Sub

    ''' <summary>
    ''' Each failed step returns False and stops the action. The steps run in this order: komintent
    ''' check, account and packaging, item sets, serial numbers. The packaging stavki are stored
    ''' only after everything passes.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If DGen.DaliKom = "F" Then
            If MojIspr.Sifra_Kup.Trim = "" Then
                MsgBox("Ne e vnesen KOMINTENT")
                Return False
            End If
        End If

        ' MojIspr.Likvid is forced to "M" when LikvidMag is "D". The account is always taken as
        ' the first account of the T document type.
        If LikvidMag = "D" Then MojIspr.Likvid = "M"
        MojIspr.Kto = BazaTipDok.PrvoKonto(MojIspr.Sifra_Dok_Tros)

        If MojIspr.AmbDali = "D" Then
            If ImaArtSoAmbal() Then
                If Not NorrelorSrediAmb() Then Return False
            End If
        End If

        Dim SiteOk As Boolean
        SiteOk = ProveriStavki(lstStavki, "T", MojIspr.TipdImaDanokTros)
        ' The "P" item set is built and checked only when the form works with two documents.
        ' Otherwise MatProizStavki is left untouched.
        If SiteOk AndAlso DGen.DaliDvaDok Then
            SiteOk = ProveriStavki(lstStavki, "P", MojIspr.TipdImaDanokProiz)
        End If
        If Not SiteOk Then Return False
        Dim MatIzvorStav(-1) As KatSerKlasStru
        ' MatIzvorStav starts empty and the same array goes from the serial-number check into the
        ' save call, so the check must run first.
        If Not SrvKatSerKlas.ProveriPoSeriskiBroevi(MojIspr.MojDokrTros, MatIzvorStav, MojIspr.Sifra_OeTros) Then Return False
        If Not SrvKatSerKlas.ZacuvajSeriskiBroevi(MojIspr.MojDokrTros, MatIzvorStav) Then Return False

        MojIspr.KatAmbStavki = bacAmbStavki
        Return SiteOk
    End Function

    ''' <summary>
    ''' Turns grid rows into a Stavr array for set "T" (quantity from "kolic") or "P" (quantity from
    ''' "drgkolic"). Rows with a blank code or zero quantity are skipped without checks. Any
    ''' negative quantity or price, or a disallowed zero price, shows a message and returns False.
    ''' On success the array is stored in MojIspr.MatTrosStavki or MatProizStavki.
    ''' </summary>
    Private Function ProveriStavki(ByVal lstOpst As NasLstEd, ByVal KoiStavki As String, ByVal wTipdImaDanok As String) As Boolean
        Dim BrStav As Integer
        Dim NajgolemaStavka As Integer = lstOpst.BrojNaRedici
        Dim IndekStavka As Integer
        Dim MatStavki(-1) As Stavr

        If NajgolemaStavka > 0 Then
            ' One spare slot more than the row count is allocated. The ReDim Preserve after the
            ' loop trims it to the kept rows, and IndekStavka -1 yields an empty array.
            ReDim MatStavki(NajgolemaStavka)
            IndekStavka = -1
            For BrStav = 0 To NajgolemaStavka - 1
                Dim NajnovSifArt As String = lstOpst.Pole("sifra_art", BrStav + 1).Trim
                If NajnovSifArt <> "" Then

                    ' The numeric value of the article code is used only for the shift test below.
                    Dim NajnovMagacin As Integer = TxtVoInt(NajnovSifArt)
                    Dim NajnovKolic As Decimal
                    Dim NajnovDrgKolic As Decimal
                    Dim NajnovCena As Decimal
                    Dim NajnovPCena As Decimal
                    If KoiStavki = "T" Then
                        NajnovKolic = TxtVoDec(lstOpst.Pole("kolic", BrStav + 1))
                    Else
                        NajnovKolic = TxtVoDec(lstOpst.Pole("drgkolic", BrStav + 1))
                        NajnovDrgKolic = TxtVoDec(lstOpst.Pole("kolic", BrStav + 1))
                    End If

                    ' For the "P" set with the shift on, codes below bLadnoShift are moved up by
                    ' it and padded. With bLadnoShift 1000, code 234 becomes 1234.
                    If KoiStavki = "P" AndAlso DGen.DaliShift = "D" AndAlso bLadnoShift > 0 Then
                        If NajnovMagacin < bLadnoShift Then
                            Dim NoSifDadPlsL As Integer = NajnovMagacin + bLadnoShift
                            NajnovSifArt = TekProm.SrediSifra(NoSifDadPlsL.ToString, TekParam.ArtSir)
                        End If
                    End If

                    If NajnovKolic <> 0 Then
                        NajnovCena = TxtVoDec(lstOpst.Pole("cena", BrStav + 1))
                        NajnovPCena = TxtVoDec(lstOpst.Pole("pcena", BrStav + 1))

                        If NajnovKolic < 0 Then
                            MsgBox("Ne e dozvolena negativna KOLICINA")
                            Return False
                        End If
                        If NajnovCena < 0 OrElse NajnovPCena < 0 Then
                            MsgBox("Ne e dozvolena negativna CENA")
                            Return False
                        End If
                        ' A zero price is accepted unless DGen.MozeDokCena0, or DGen.MozeMagCena0
                        ' for the "pcena" price, is "N".
                        If NajnovCena = 0 And DGen.MozeDokCena0 = "N" Then
                            MsgBox("Ne e dozvolena CENA = 0")
                            Return False
                        End If
                        If NajnovPCena = 0 And DGen.MozeMagCena0 = "N" Then
                            MsgBox("Ne e dozvolena MAG.CENA = 0")
                            Return False
                        End If

                        IndekStavka += 1
                        Dim iRed As Integer = IndekStavka
                        ' STRBr numbers only the kept rows. If grid rows 1 and 3 are kept and row
                        ' 2 has zero quantity, they get 1 and 2.
                        MatStavki(iRed).STRBr = IndekStavka + 1
                        MatStavki(iRed).STSifra_Art = NajnovSifArt
                        MatStavki(iRed).STKolic = NajnovKolic
                        MatStavki(iRed).STDokCena = NajnovCena
                        MatStavki(iRed).STMagCena = NajnovPCena
                        MatStavki(iRed).STKod_Danok = "D"
                        MatStavki(iRed).STTros = ""
                        If DGen.ZemiFaktKolic = "D" Then MatStavki(iRed).STTros = lstOpst.Pole("tros", BrStav + 1).Trim

                        MatStavki(iRed).STAlt_Kolic = TxtVoDec(lstOpst.Pole("altkolic", BrStav + 1))

                        Dim SerKontr As String = ""
                        Dim StrSerBr As String = lstOpst.Pole("kontrser", BrStav + 1).Trim
                        ' In "E" mode a non-empty "kontrser" cell is rebuilt into serial text by
                        ' BazaDokr.NapraviKontrSer with today's date. In other modes the
                        ' "kontrser1" cell is taken as is.
                        If DGen.RokKontrSer = "E" Then
                            If StrSerBr <> "" Then
                                Dim MatBrser As String = ""
                                BazaDokr.NapraviKontrSer(MatBrser, Date.Today, StrSerBr, "D")
                                SerKontr = MatBrser
                            End If
                        Else
                            SerKontr = lstOpst.Pole("kontrser1", BrStav + 1).Trim
                        End If
                        MatStavki(iRed).STKontrSer = SerKontr

                        MatStavki(iRed).STUces = TxtVoDec(lstOpst.Pole("uces", BrStav + 1))

                        MatStavki(iRed).STCenaIznos = "N"
                        MatStavki(iRed).STPTar = lstOpst.Pole("ptar", BrStav + 1)
                        MatStavki(iRed).STPOsn = TxtVoDec(lstOpst.Pole("posn", BrStav + 1))
                        ' When the document type carries no tax, STPOsnPren is 0. STPOsn is also
                        ' cleared when Sifra_Za_Tros (or Sifra_Za_Proiz for the P set) is "1".
                        ' Otherwise STPOsnPren copies STPOsn, and it is the rate used by the "D"
                        ' price path and the deposit cost.
                        If KoiStavki = "T" Then
                            If wTipdImaDanok = "N" Then
                                MatStavki(iRed).STPOsnPren = 0
                                If MojIspr.Sifra_Za_Tros = "1" Then MatStavki(iRed).STPOsn = 0
                            Else
                                MatStavki(iRed).STPOsnPren = MatStavki(iRed).STPOsn
                            End If
                        Else
                            If wTipdImaDanok = "N" Then
                                MatStavki(iRed).STPOsnPren = 0
                                If MojIspr.Sifra_Za_Proiz = "1" Then MatStavki(iRed).STPOsn = 0
                            Else
                                MatStavki(iRed).STPOsnPren = MatStavki(iRed).STPOsn
                            End If
                        End If

                        MatStavki(iRed).STDobav = ""    '-- Inicijalna Vrednost

                        MatStavki(iRed).STNabCena = 0   '-- Inicijalna Vrednost
                        ' "M" derives STNabCena from the magazine price with no discount and
                        ' STPOsn. "D" uses the document price, STUces as the discount percent, and
                        ' STPOsnPren. Any other setting leaves it at 0.
                        If DGen.PresmNabCenaKako = "M" Then
                            MatStavki(iRed).STNabCena = PresmNabCenaNeto(MatStavki(iRed).STMagCena, 0, MojIspr.DanMagCenaTros, MatStavki(iRed).STPOsn, 0D)
                        ElseIf DGen.PresmNabCenaKako = "D" Then
                            MatStavki(iRed).STNabCena = PresmNabCenaNeto(MatStavki(iRed).STDokCena, MatStavki(iRed).STUces, MojIspr.DanCenaTros, MatStavki(iRed).STPOsnPren, 0D)
                        End If

                        MatStavki(iRed).STTrsCena = 0      '-- Inicijalna Vrednost
                        MatStavki(iRed).STImeMat = ""    '-- Inicijalna Vrednost
                        MatStavki(iRed).STEdMera = ""
                        If DGen.ZemiOpisEdMera = "D" Then MatStavki(iRed).STEdMera = lstOpst.Pole("opisedm", BrStav + 1).Trim
                    End If

                End If
            Next BrStav
            ReDim Preserve MatStavki(IndekStavka)
        End If

        ' This must run after STNabCena and STPOsnPren are set, because the deposit step adds to
        ' and reads them. Its result is not checked.
        If DepozAmbDali = "T" Then StaviDepozAmbKakoTros(MatStavki)

        If KoiStavki = "T" Then
            MojIspr.MatTrosStavki = MatStavki
        Else
            MojIspr.MatProizStavki = MatStavki
        End If

        Return True
    End Function

    ''' <summary>
    ''' Asks for a serial range in a dialog and writes it into txtPloviKontrSer1 as prefix, 10-digit
    ''' start, "-", 10-digit end. The loop repeats only when the user rejects a warning. Closing the
    ''' dialog without a choice ends it and leaves the text unchanged.
    ''' </summary>
    Private Sub ResiKontrSer(ByVal wArt As String)
        Dim SerBrOd As String
        Dim SerBrDo As String
        Dim NeeList As String
        Dim DoKoga As Boolean = True

        Do While DoKoga
            NeeList = txtPloviKontrSer1.Text
            If NeeList.StartsWith(BazaDokr.OznSerBrStav) = True Then
                ' The Substring offsets assume the three-character prefix layout that this method
                ' writes: start at positions 3 to 12, the dash at 13, and end at 14 to 23.
                SerBrOd = NeeList.Substring(3, 10)
                SerBrDo = NeeList.Substring(14, 10)
            Else
                SerBrOd = ""
                SerBrDo = ""
            End If

            Dim FormNorrelor As New NorrelorKodOdDo("qwe")
            With FormNorrelor
                DoKoga = False
                .txtOd.Text = SerBrOd
                .txtDo.Text = SerBrDo
                .ShowDialog()
                If .Izbra Then
                    If .txtOd.Text.Trim <> "" Then
                        ' An empty end copies the start, so a single serial number counts as a
                        ' quantity of 1.
                        If .txtDo.Text.Trim = "" Then .txtDo.Text = .txtOd.Text
                        txtPloviKontrSer1.Text = BazaDokr.OznSerBrStav & UnvStr.LevoPopolni(.txtOd.Text, 10, "0"c) & "-" & LevoPopolni(.txtDo.Text, 10, "0"c)
                        ' Range size is inclusive: 5 to 9 gives 5. If the quantity field holds 4,
                        ' the mismatch warning appears, and declining reopens the dialog.
                        Dim Razlika As Decimal = 1 + TxtVoDec(.txtDo.Text) - TxtVoDec(.txtOd.Text)
                        If Razlika <> TxtVoDec(txtKolic.Text) Then
                            If Not Msg.Norrelor("kolic-ser-br", Razlika.ToString, Ne, True) Then DoKoga = True
                        End If
                    Else
                        If Not Msg.Norrelor("nevnes-ser-br", Ne, True) Then
                            DoKoga = True
                        Else
                            txtPloviKontrSer1.Text = ""
                        End If
                    End If
                End If
            End With
            FormNorrelor.Dispose()
        Loop
    End Sub

    ''' <summary>
    ''' For each item whose article maps through DepozAmbArt to a code in the deposit table,
    ''' STTrsCena is set from the first matching entry, rounded to 6 places. Changes through
    ''' SiteStavki land in the caller's array because the parameter refers to the same array object.
    ''' </summary>
    Private Function StaviDepozAmbKakoTros(ByVal SiteStavki() As Stavr) As Boolean
        If SiteStavki Is Nothing Then Return True
        Dim Tekn As Integer
        Dim I As Integer
        Dim BrojStavki As Integer = SiteStavki.Length
        Dim MatOpis As New BazaArtikl
        Dim TekSifra As String
        Dim DepozTros As Decimal
        Dim MatDepozAmb() As StavkiFakt = Nothing

        ' Returns False only when the table cannot be loaded. An empty (Nothing) table means there
        ' is nothing to add.
        If Not DajTabelaDepozAmb(MatDepozAmb) Then Return False
        If MatDepozAmb Is Nothing Then Return True

        DepozTros = 0
        Dim NeezVo As String = MojIspr.Nabavni
        For Tekn = 0 To BrojStavki - 1
            Dim TD As Integer = Tekn
            TekSifra = DepozAmbArt(SiteStavki(TD).STSifra_Art).Trim
            If TekSifra <> "" Then
                For I = 0 To UBound(MatDepozAmb)
                    If MatDepozAmb(I).Sifra.Trim = TekSifra Then
                        SiteStavki(TD).STTrsCena = Math.Round(MatDepozAmb(I).Iznos, 6)
                        ' On "V" documents the deposit raises STNabCena and adds amount times (1 +
                        ' rate/100) times quantity to the total. With 0.5, 18 and 10 that is 5.9,
                        ' and the total becomes MojIspr.PTrosok.
                        If MojIspr.VlIzl = "V" Then
                            '-- Dodavame Depozit na Vlez Nabavna
                            SiteStavki(TD).STNabCena += SiteStavki(TD).STTrsCena
                            '-- kalkulacija na vlezna
                            DepozTros += (SiteStavki(TD).STTrsCena * (1 + (SiteStavki(TD).STPOsnPren / 100)) * SiteStavki(TD).STKolic)
                        End If
                        Exit For
                    End If
                Next
            End If
        Next Tekn
        If MojIspr.VlIzl = "V" Then MojIspr.PTrosok = DepozTros
        Return True
    End Function

    ''' <summary>
    ''' Applies the discount and cash percentages multiplicatively, then strips tax when wDanDokCena
    ''' is "D". A price of 118 with 10% discount and an 18 rate gives 106.2, then 90.
    ''' </summary>
    Private Function PresmNabCenaNeto(ByVal wDokCena As Decimal, ByVal wProcRabat As Decimal, ByVal wDanDokCena As String, ByVal wPosnPren As Decimal, ByVal wProcKasa As Decimal) As Decimal
        Dim R As Decimal
        R = wDokCena * (1 - (wProcRabat / 100)) * (1 - wProcKasa / 100)
        If wDanDokCena = "D" Then R = R / (1 + (wPosnPren / 100))
        Return R
    End Function

    Private Sub txtIdentif_br_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtIdentif_Br.Validated
        MojIspr.Identif_Br = txtIdentif_Br.Text
    End Sub
    Private Sub txtIspratnica_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtIspratnica.Validated
        MojIspr.Ispratnica = txtIspratnica.Text
    End Sub
    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtOpis.Validated
        MojIspr.Opis = txtOpis.Text
    End Sub

    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Escape sends focus back to the "sifra_art" cell of the current row and resets the
        ' default control.
        If e.KeyValue = Keys.Escape Then '-- NE VO SINGLEEDIT !!!
            lstStavki.VratiSeVoKelija("sifra_art")
            PostaviDefControl(False)
        End If
    End Sub

    Private Sub txtDSifTar_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDSifTar.Validated
        ObrDSifTar(txtDSifTar, lblDPOsn, lstStavki, txtSifTar, txtPOsn)
    End Sub

    ''' <summary>
    ''' Reads the tax rate for the typed code through sp_PodigniTarifa. The last returned row's
    ''' "procosn" goes into the label, and the rate is then copied into the current grid row's
    ''' "ptar" and "posn" cells and both text boxes. With no rows, or after an error, the label
    ''' keeps its earlier text and that is what gets copied.
    ''' </summary>
    Private Sub ObrDSifTar(ByVal wtxtDSifTar As System.Windows.Forms.TextBox, ByVal wlblDPOsn As System.Windows.Forms.Label, ByVal lstOpst As NasLstEd, ByVal wtxtSifTar As System.Windows.Forms.TextBox, ByVal wtxtPOsn As System.Windows.Forms.TextBox)
        Dim Citac As SqlDataReader = Nothing
        Dim Naredba As SqlCommand
        Dim ex As Exception

        Try
            Naredba = New SqlCommand
            With Naredba
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniTarifa"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_tar", wtxtDSifTar.Text))
                Citac = .ExecuteReader
            End With
            With Citac
                Do While .Read
                    wlblDPOsn.Text = Convert.ToString(.Item("procosn"))
                Loop
                .Close()
            End With
        Catch ex
            ' The inner Try swallows a failure of Close, for example when the command failed
            ' before Citac was assigned.
            Try
                MessageBox.Show(ex.Message)
                Citac.Close()
            Catch ex
            End Try
        End Try
        lstOpst.Stavi("ptar", wtxtDSifTar.Text)
        lstOpst.Stavi("posn", wlblDPOsn.Text)
        wtxtSifTar.Text = wtxtDSifTar.Text
        wtxtPOsn.Text = wlblDPOsn.Text
    End Sub

    ''' <summary>
    ''' Refreshes the extra fields for the typed code. In "E" mode it lets OdberiRecepturaOdLista
    ''' replace the serial text. It always returns True, so leaving the field is never blocked here.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        Dim NSif As String = txtSifArt.Text.Trim

        NajdiDodPolinja(NSif, txtSifArt.ImaPromena, 1)
        PrikDodPolinja()
        Dim PloviKontr1 As String = Nothing
        If NSif <> "" AndAlso DGen.RokKontrSer = "E" Then
            UnvRokKontr.OdberiRecepturaOdLista(NSif, txtPloviKontrSer.Text, PloviKontr1)
            txtPloviKontrSer.Text = PloviKontr1
        End If

        Return True
    End Function

    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena, 1)
        PrikDodPolinja()
    End Sub

    ''' <summary>
    ''' Moving to another row reloads the extra fields for that row's code, recalculates packaging
    ''' and refreshes the totals.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifra_art"), False, 1)
        PrikDodPolinja()
        PresmPakuv()
        PrikSumi(lstStavki, lblDokVr, lblMagVr)
    End Sub

    ''' <summary>
    ''' Adds up each row's amounts from IznosRed, then rounds the document and magazine totals to
    ''' bZaokrSumaDok places and formats them with bSumaFormat. Rows with a blank code contribute 0.
    ''' </summary>
    Private Sub PrikSumi(ByVal lstOpst As NasLstEd, ByVal wlblDokVr As Windows.Forms.Label, ByVal wlblMagVr As Windows.Forms.Label)
        Dim BrRedici As Integer = lstOpst.BrojNaRedici
        Dim SumaDokVr As Decimal = 0
        Dim SumaDokVrStav As Decimal
        Dim SumaMagVr As Decimal = 0
        Dim SumaMagVrStav As Decimal
        Dim SumaDanokDok As Decimal = 0
        Dim SumaDanokMag As Decimal = 0
        Dim SumaDanokStav1 As Decimal
        Dim SumaDanokStav2 As Decimal

        For I As Integer = 1 To BrRedici
            IznosRed(SumaDokVrStav, SumaMagVrStav, lstOpst, I, False, False, SumaDanokStav1, SumaDanokStav2)
            SumaDokVr += SumaDokVrStav
            SumaMagVr += SumaMagVrStav
            SumaDanokDok += SumaDanokStav1
            SumaDanokMag += SumaDanokStav2
        Next I

        SumaDanokDok = Decimal.Round(SumaDanokDok, 2)
        SumaDanokMag = Decimal.Round(SumaDanokMag, 2)

        SumaDokVr = Decimal.Round(SumaDokVr, bZaokrSumaDok)
        SumaMagVr = Decimal.Round(SumaMagVr, bZaokrSumaDok)
        wlblDokVr.Text = SumaDokVr.ToString(bSumaFormat)
        wlblMagVr.Text = SumaMagVr.ToString(bSumaFormat)
    End Sub

    ''' <summary>
    ''' The row quantity is "kolic", reduced by "drgkolic" when two documents are used: 10 minus 4
    ''' at price 2.5 gives 15. Tax from the document price goes to Danok1 when the row's rate
    ''' exceeds bGranDanok, else to Danok2. The amounts are rounded to bZaokrStavkaDok places.
    ''' </summary>
    Private Sub IznosRed(ByRef IznosDok As Decimal, ByRef IznosMag As Decimal, ByVal lstOpst As NasLstEd, ByVal KojRed As Integer, ByVal BaraSoDanDok As Boolean, ByVal BaraSoDanMag As Boolean, ByRef Danok1 As Decimal, ByRef Danok2 As Decimal)
        '-- BaraSoDanDok: so True trebe da se izracuna danokot za DOKUMENT
        '-- BaraSoDanMag: so True trebe da se izracuna danokot za MAGACIN

        Dim POsn As Decimal
        Dim SifArt As String
        Dim IznKolic As Decimal
        Dim IznKolic2 As Decimal
        Dim IznKolic3 As Decimal
        Dim DokCena As Decimal
        Dim MagCena As Decimal

        Dim tLstOpst As NasLstEd = lstOpst
        POsn = TxtVoDec(tLstOpst.Pole("posn", KojRed))
        SifArt = tLstOpst.Pole("sifra_art", KojRed).Trim

        If SifArt = "" Then
            IznosDok = 0
            IznosMag = 0
            Danok1 = 0
            Danok2 = 0
        Else
            IznKolic = 1
            IznKolic2 = 1
            IznKolic3 = TxtVoDec(tLstOpst.Pole("kolic", KojRed))
            DokCena = TxtVoDec(tLstOpst.Pole("cena", KojRed))
            MagCena = TxtVoDec(tLstOpst.Pole("pcena", KojRed))

            If DGen.DaliDvaDok Then
                IznKolic3 -= TxtVoDec(tLstOpst.Pole("drgkolic", KojRed))
            End If

            If POsn > bGranDanok Then
                Danok2 = 0
                Danok1 = (IznKolic3 * DokCena) * POsn / 100
            Else
                Danok1 = 0
                Danok2 = (IznKolic3 * DokCena) * POsn / 100
            End If

            IznosDok = Decimal.Round((IznKolic3 * DokCena), bZaokrStavkaDok)
            IznosMag = Decimal.Round((IznKolic3 * MagCena), bZaokrStavkaDok)
        End If
        tLstOpst = Nothing
    End Sub

End Class
