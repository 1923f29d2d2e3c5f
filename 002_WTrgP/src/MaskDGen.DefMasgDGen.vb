' Loads the per-option document-generation settings into a DGenDefStru and handles this form's
' actions: copying an existing order into a new document, writing planned prices into the item
' grid, routing packaging entry through the Norrelor dialogs, and extra steps before printing.
' DefMasgDGen reads one row from sp_PodigniSkrOznaka, turns "D" flags into Booleans and splits
' list columns into arrays. PrevzOdProfra and StaviPlanskiCeni read the resulting settings through
' DGen. The packaging methods share the bacAmbStavki array, which each dialog gets as input and
' may replace. Every query runs on the shared connection cn.
Imports System.Data.SqlClient
Imports WTrgP.MaskOpst

Partial Public Class MaskDGen
    Inherits MaskOpst

    ''' <summary>
    ''' Settings for one option code. The Boolean fields come from "D" flags, the string flags keep
    ''' the raw column text, and each DGenOgranic field holds what RazdeliProveri reported for the
    ''' array with the same suffix.
    ''' </summary>
    Structure DGenDefStru
        Dim SkrOznaka As String

        Dim DaliDvaDok As Boolean
        Dim DaliPrenosnica As Boolean
        Dim IstiOrg As Boolean
        Dim IstiTipDok As Boolean
        Dim IstiPrima As Boolean
        Dim DaliOrgEd1 As DGenOgranic
        Dim DaliTipDok1 As DGenOgranic
        Dim DaliPrima1 As DGenOgranic
        Dim DaliOrgEd2 As DGenOgranic
        Dim DaliTipDok2 As DGenOgranic
        Dim DaliPrima2 As DGenOgranic

        Dim OrgEd1() As String
        Dim OrgEd2() As String
        Dim TipDok1() As String
        Dim TipDok2() As String
        Dim Prima1() As String
        Dim Prima2() As String

        ''' <summary>
        ''' Raw text flags that callers compare themselves; in this file Rabat_Od_Kom is tested for
        ''' "D" and KoiCeniMag for "L".
        ''' </summary>
        Dim DaliShift As String
        Dim DaliDat As String
        Dim DaliKom As String
        Dim DaliRok As String
        Dim DaliRabat As String

        Dim DaliKasa As String

        Dim DaliIspr As String
        Dim DaliOpis As String

        Dim PoFaktura As String
        Dim PresmNabCenaKako As String

        Dim MozeDokCena0 As String
        Dim MozeMagCena0 As String
        Dim DaliDokCena As String
        Dim DaliMagCena As String
        Dim KoiCeniDok As String
        Dim KoiCeniMag As String
        Dim StaviNabcVoProd As String

        Dim IstiKolic As String
        Dim ProdCOdShift As String

        Dim Naslov As String
        Dim NslKolic1Tocen As String
        Dim NslKolic2Tocen As String
        Dim NslOrgedKod As String
        Dim NslPrimaKod As String

        Dim Obrazec1Pec As String
        Dim Obrazec2Pec As String
        Dim Obrazec3Pec As String
        ''' <summary>
        ''' Counts read with ObjVoInt, paired with the Obrazec*Pec fields above.
        ''' </summary>
        Dim Obrazec1Kolku As Integer
        Dim Obrazec2Kolku As Integer
        Dim Obrazec3Kolku As Integer

        Dim RokKontrSer As String

        Dim ZemiFaktKolic As String
        Dim ZemiAltKolic As String
        Dim ZemiOpisEdMera As String

        Dim Povrz_Subj As String
        Dim Dali_Prev As String
        Dim Rok_Od_Kom As String
        Dim Rabat_Od_Kom As String
        Dim DaliKor As String

    End Structure
    ''' <summary>
    ''' Three-state result that RazdeliProveri returns for a list column; it is stored next to each
    ''' split array.
    ''' </summary>
    Enum DGenOgranic
        Nema
        TocnoEden
        Poveke
    End Enum

    ''' <summary>
    ''' Fills wDGen from the first row that sp_PodigniSkrOznaka returns for wAktMoznost. It returns
    ''' True only when a row was read. If there is no row, wDGen is left untouched and the result is
    ''' False. On an exception the error is shown and the result is False.
    ''' </summary>
    Private Function DefMasgDGen(ByRef wDGen As DGenDefStru, _
                            ByVal wAktMoznost As String) As Boolean

        Dim FRS As SqlDataReader
        Dim SelCmd As New SqlClient.SqlCommand
        Dim TmpStr As String
        Dim DaliObl As DGenOgranic
        Dim wRez As Boolean = False

        Try
            With SelCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniSkrOznaka"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@skroznaka", wAktMoznost))
                ' @SkrGrupa is added only when bPodigniDGenSite is not "D". With "D" the procedure
                ' gets the option code alone and no SpecMeniMag group.
                If bPodigniDGenSite <> "D" Then
                    .Parameters.Add(New SqlParameter("@SkrGrupa", SpecMeniMag))
                End If
                FRS = .ExecuteReader()
            End With
            If FRS.Read Then

                ' Only the exact text "D" gives True; any other value, empty included, gives
                ' False.
                TmpStr = ObjVoStr(FRS.Item("DaliDvaDok"))
                If TmpStr = "D" Then wDGen.DaliDvaDok = True Else wDGen.DaliDvaDok = False
                TmpStr = ObjVoStr(FRS.Item("DaliPrenosnica"))
                If TmpStr = "D" Then wDGen.DaliPrenosnica = True Else wDGen.DaliPrenosnica = False

                TmpStr = ObjVoStr(FRS.Item("IstiOrgEd"))
                If TmpStr = "D" Then wDGen.IstiOrg = True Else wDGen.IstiOrg = False
                TmpStr = ObjVoStr(FRS.Item("IstiTipDok"))
                If TmpStr = "D" Then wDGen.IstiTipDok = True Else wDGen.IstiTipDok = False
                TmpStr = ObjVoStr(FRS.Item("IstiPrima"))
                If TmpStr = "D" Then wDGen.IstiPrima = True Else wDGen.IstiPrima = False

                ' The six RazdeliProveri calls reuse the single DaliObl variable. Each result is
                ' copied into its own field right away, before the next call overwrites it.
                TmpStr = ObjVoStr(FRS.Item("OrgEd1"))
                wDGen.OrgEd1 = RazdeliProveri(TmpStr, DaliObl)
                wDGen.DaliOrgEd1 = DaliObl
                TmpStr = ObjVoStr(FRS.Item("TipDok1"))
                wDGen.TipDok1 = RazdeliProveri(TmpStr, DaliObl)
                wDGen.DaliTipDok1 = DaliObl
                TmpStr = ObjVoStr(FRS.Item("Prima1"))
                wDGen.Prima1 = RazdeliProveri(TmpStr, DaliObl)
                wDGen.DaliPrima1 = DaliObl

                TmpStr = ObjVoStr(FRS.Item("OrgEd2"))
                wDGen.OrgEd2 = RazdeliProveri(TmpStr, DaliObl)
                wDGen.DaliOrgEd2 = DaliObl
                TmpStr = ObjVoStr(FRS.Item("TipDok2"))
                wDGen.TipDok2 = RazdeliProveri(TmpStr, DaliObl)
                wDGen.DaliTipDok2 = DaliObl
                TmpStr = ObjVoStr(FRS.Item("Prima2"))
                wDGen.Prima2 = RazdeliProveri(TmpStr, DaliObl)
                wDGen.DaliPrima2 = DaliObl

                wDGen.DaliShift = ObjVoStr(FRS.Item("DaliShift"))
                wDGen.DaliDat = ObjVoStr(FRS.Item("DaliDat"))
                wDGen.DaliRok = ObjVoStr(FRS.Item("DaliRok"))
                wDGen.DaliKom = ObjVoStr(FRS.Item("DaliKom"))
                wDGen.DaliDokCena = ObjVoStr(FRS.Item("DaliDokCena"))
                wDGen.DaliMagCena = ObjVoStr(FRS.Item("DaliMagCena"))
                wDGen.KoiCeniDok = ObjVoStr(FRS.Item("KoiCeniDok"))
                wDGen.KoiCeniMag = ObjVoStr(FRS.Item("KoiCeniMag"))
                wDGen.MozeDokCena0 = ObjVoStr(FRS.Item("MozeDokCena0"))
                wDGen.MozeMagCena0 = ObjVoStr(FRS.Item("MozeMagCena0"))
                wDGen.IstiKolic = ObjVoStr(FRS.Item("IstiKolic"))
                wDGen.ProdCOdShift = ObjVoStr(FRS.Item("ProdCOdShift"))
                ' Trim is applied only to the heading and form fields; the other strings keep the
                ' column text as it came.
                wDGen.NslKolic1Tocen = ObjVoStr(FRS.Item("NslKolic1Tocen")).Trim
                wDGen.NslKolic2Tocen = ObjVoStr(FRS.Item("NslKolic2Tocen")).Trim
                wDGen.NslOrgedKod = ObjVoStr(FRS.Item("NslOrgedKod")).Trim
                wDGen.NslPrimaKod = ObjVoStr(FRS.Item("NslPrimaKod")).Trim

                wDGen.Obrazec1Pec = ObjVoStr(FRS.Item("Obrazec1Pec")).Trim
                wDGen.Obrazec2Pec = ObjVoStr(FRS.Item("Obrazec2Pec")).Trim
                wDGen.Obrazec3Pec = ObjVoStr(FRS.Item("Obrazec3Pec")).Trim
                wDGen.Obrazec1Kolku = ObjVoInt(FRS.Item("Obrazec1Kolku"))
                wDGen.Obrazec2Kolku = ObjVoInt(FRS.Item("Obrazec2Kolku"))
                wDGen.Obrazec3Kolku = ObjVoInt(FRS.Item("Obrazec3Kolku"))

                wDGen.DaliIspr = ObjVoStr(FRS.Item("DaliIspr"))
                wDGen.DaliOpis = ObjVoStr(FRS.Item("DaliOpis"))
                wDGen.PoFaktura = ObjVoStr(FRS.Item("PoFaktura"))
                wDGen.StaviNabcVoProd = ObjVoStr(FRS.Item("StaviNabcVoProd"))

                wDGen.PresmNabCenaKako = ObjVoStr(FRS.Item("PresmNabCenaKako"))

                ' These fields read columns with different names: RokKontr, Alt_Kolic and
                ' Opis_EdMera.
                wDGen.RokKontrSer = ObjVoStr(FRS.Item("RokKontr"))
                wDGen.ZemiFaktKolic = ObjVoStr(FRS.Item("ZemiFaktKolic"))
                wDGen.ZemiAltKolic = ObjVoStr(FRS.Item("Alt_Kolic"))
                wDGen.ZemiOpisEdMera = ObjVoStr(FRS.Item("Opis_EdMera"))
                wDGen.Dali_Prev = ObjVoStr(FRS.Item("Dali_Prev"))
                wDGen.Povrz_Subj = ObjVoStr(FRS.Item("Povrz_Subj"))
                wDGen.Rok_Od_Kom = ObjVoStr(FRS.Item("Rok_Od_Kom"))
                wDGen.Rabat_Od_Kom = ObjVoStr(FRS.Item("Rabat_Od_Kom"))
                wDGen.DaliRabat = ObjVoStr(FRS.Item("DaliRabat"))
                wDGen.DaliKor = ObjVoStr(FRS.Item("DaliKor"))

                wRez = True
            End If
            ' The reader is closed before returning so the shared cn can run the next command. A
            ' connection without multiple active result sets allows only one open reader.
            FRS.Close()
        Catch Ex As Exception
            Try
                FRS.Close()
            Catch Ex2 As Exception

            End Try

            MessageBox.Show(Ex.GetBaseException.ToString & " " & Ex.Message)
        End Try

        Return wRez
    End Function


    ''' <summary>
    ''' Delete permission is checked by asking the current user about the document's org unit,
    ''' document type, partner and object state.
    ''' </summary>
    Protected Overrides Function BrisiProverkaPrivil() As Boolean
        With MojIspr
            Return TekKorisnik.ProvDozvOrgTip(.Sifra_OeTros, .Sifra_Dok_Tros, .SifraPrimTros, .SostObj, True, "")
        End With
    End Function
    ''' <summary>
    ''' Returns the two quantity headings from the first SkrDok row whose tipdok1 matches
    ''' wSifra_Dok. If no row is found or the query fails, the caller's wNaslov1 and wNaslov2 keep
    ''' their previous values.
    ''' </summary>
    Public Shared Sub NaslovKolicDvaDokOdredi(ByVal wSifra_Dok As String, _
            ByRef wNaslov1 As String, ByRef wNaslov2 As String)

        Dim FRS As SqlDataReader
        Dim SelCmd As New SqlClient.SqlCommand
        Try
            With SelCmd
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT top 1 * FROM SkrDok where tipdok1 = @tipdok1"
                ' A Nothing code is replaced with an empty string, so the parameter always carries
                ' a value and simply matches no row.
                .Parameters.Add(New SqlParameter("@tipdok1", If(wSifra_Dok, "")))
                FRS = .ExecuteReader()
            End With
            With FRS
                If .Read() Then
                    wNaslov1 = .Item("NslKolic1Tocen").ToString.Trim
                    wNaslov2 = .Item("NslKolic2Tocen").ToString.Trim
                End If
                .Close()
            End With
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Codes for the entries offered in the form's left menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-katart", "a-komint", "a-pregart", "a-pregkomint", _
                             "a-kartart", "a-tekzal", "a-analmatdok"}
    End Function
    Private Sub cmdOdProfra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOdProfra.Click
        PrevzOdProfra()
    End Sub
    ''' <summary>
    ''' Lets outside code trigger the take-over as if the button were clicked. It does nothing
    ''' unless the button is enabled, visible and placed on a parent. Moving focus to the button
    ''' first lets the previously focused control run its validation, as a real click would.
    ''' </summary>
    Public Sub PrevzOdProfraAct()
        If cmdOdProfra.Enabled Then
            If cmdOdProfra.Visible = False Then Exit Sub
            If cmdOdProfra.Parent Is Nothing Then Exit Sub
            Me.ActiveControl = cmdOdProfra
            PrevzOdProfra()
        End If
    End Sub
    ''' <summary>
    ''' Copies a chosen existing order into the new document being edited. It checks the document
    ''' state, asks for the source keys, loads and checks the order, copies it into MojIspr and
    ''' records the source keys.
    ''' </summary>
    Private Sub PrevzOdProfra()
        Dim wOE As String
        Dim wTipdok As String
        Dim wBroj As String

        ' The copy is allowed only into a new document; one loaded from the database, or no
        ' document at all, is rejected.
        If MojIspr.SostObj = SostDataObj.DefiniranOdBaza Then
            MsgBox("Moze da se prevzema samo vo NOV dokument", 0 + 0) : Exit Sub
        ElseIf MojIspr.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument", 0 + 0) : Exit Sub
        End If

        ' Parameter defaults for org unit and document type prefill the selection dialog.
        wOE = TekParam.ZemiStr("prof_prevz_oe")
        wTipdok = TekParam.ZemiStr("prof_prevz_dok")

        If Izbor.Opcii("prevz-dok", "OrgEd", wOE, "OrgEd", 3, "tipdok", wTipdok, "TipNarac", 3, "prevz-dok-broj", wBroj, 8) = False Then MsgBox("Ne izbra nisto", 0 + 0) : Exit Sub
        ' All three keys must convert to positive integers; for example a blank or "0" number
        ' stops here.
        If TxtVoInt(wBroj) <= 0 OrElse TxtVoInt(wOE) <= 0 OrElse TxtVoInt(wTipdok) <= 0 Then MsgBox("Neispraven broj na dokument", 0 + 0) : Exit Sub
        Dim wNacin As String
        Dim wGreski As Greski
        Dim wProfBacNar As New BazaNaracki

        wOE = wOE.Trim : wTipdok = wTipdok.Trim : wBroj = wBroj.Trim
        If wProfBacNar.Podigni(wOE, wTipdok, wBroj, _
               PodigniOpcii.Postoecki, wGreski) = False Then MsgBox("Prof-ra/Naracka " & _
                       UnvFormat.OeDokBroj(wOE, wTipdok, wBroj) & " ne postoi", 0 + 0) : Exit Sub

        wNacin = wProfBacNar.NacinZatv
        ' An order that already counts as fully realized, given its close mode, cannot be copied
        ' again.
        If UnvMater.NarCelaRealDali(wProfBacNar.Realiziran, wNacin) = True Then _
              MsgBox("Prof-ra/Naracka " & UnvFormat.OeDokBroj(wOE, wTipdok, wBroj) & _
                    " e veke realizirana", 0 + 0) : Exit Sub

        Dim wRabat_Od_Kom As Boolean = False
        ' Whether discounts are copied from the order follows the Rabat_Od_Kom setting.
        If DGen.Rabat_Od_Kom = "D" Then wRabat_Od_Kom = True

        MojIspr.KopirajOdDrugNar(wProfBacNar, True, True, False, False, False, False, _
                False, True, wRabat_Od_Kom, wNacin, False, False)
        ' The date is set before StaviPlanskiCeni, because that method looks up prices by
        ' MojIspr.Datum_Dok.
        MojIspr.DenesenDatumStavi()
        MojIspr_DodeliOdObj()
        If DGen.KoiCeniMag = "L" Then StaviPlanskiCeni()
        ' The source order's keys, operator and close mode are stored on the new document so it
        ' refers back to the order it realizes.
        With MojIspr
            .RealOe = wOE
            .RealDok = wTipdok
            .RealBroj = wBroj
            .RealOper = wProfBacNar.SifraOper
            .RealNacinZatv = wProfBacNar.NacinZatv
        End With
        PostaviDefControl(False)
    End Sub
    ''' <summary>
    ''' For each grid row with an item code, looks up the planned price and converts it to the tax
    ''' basis given by MojIspr.DanMagCenaTros. It writes the result into the pcena column and shows
    ''' the first row's price in txtPCena.
    ''' </summary>
    Public Sub StaviPlanskiCeni()
        Dim wStav As Integer
        Dim wPom As String

        ' With no item set there is nothing to price.
        If MojIspr.MatTrosStavki Is Nothing Then Exit Sub
        Dim wKoiCeniMag As String = MojIspr.DanMagCenaTros

        lstStavki.OdiNaRedicaKolona(1, "sifra_art")
        For wStav = 1 To lstStavki.BrojNaRedici
            wPom = lstStavki.Pole("sifra_art", wStav).Trim
            If wPom <> "" Then
                Dim wNabCena As Decimal = 0
                ' wSoDanokTmp starts at "D", so a price is taken as tax-inclusive if the lookup
                ' does not change the flag.
                Dim wSoDanokTmp As String = "D"
                UnvMater.NajdiPlanskaCena(MojIspr.Sifra_OeTros, wPom, MojIspr.Datum_Dok, wNabCena, wSoDanokTmp)
                ' Conversion runs only when the price's tax basis differs from the wanted one.
                ' With posn 18: an inclusive 118 becomes 118 / 1.18 = 100, and an exclusive 100
                ' becomes 100 * 1.18 = 118.
                If wKoiCeniMag <> wSoDanokTmp Then
                    Dim wPropDanok As Decimal = Konv.TxtVoDec(lstStavki.Pole("posn", wStav))
                    If wKoiCeniMag <> "D" AndAlso wSoDanokTmp = "D" Then
                        wNabCena = wNabCena / (1 + (wPropDanok / 100))
                    ElseIf wKoiCeniMag = "D" AndAlso wSoDanokTmp <> "D" Then
                        wNabCena = wNabCena * (1 + (wPropDanok / 100))
                    End If
                End If

                ' The pcena column is written even when the lookup leaves the price at 0.
                lstStavki.Stavi("pcena", wStav, wNabCena.ToString)
                If wStav = 1 Then txtPCena.Text = wNabCena.ToString
            End If
        Next
    End Sub

    Private Sub txtSifPrev_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifPrev.Validated
        MojIspr.Sifra_Prev = txtSifPrev.Text
    End Sub


    ''' <summary>
    ''' When KorVoDokr is "D" or "2", the free text before the document is rebuilt from the user
    ''' code, or cleared when the code is empty.
    ''' </summary>
    Private Sub txtSifra_Kor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kor.Validated
        MojIspr.Sifra_Kor = txtSifra_Kor.Text
        If TekParam.KorVoDokr = "D" OrElse TekParam.KorVoDokr = "2" Then
            If MojIspr.Sifra_Kor = "" Then
                MojIspr.TekstPred = ""
            Else
                MojIspr.TekstPred = MaskProd.SpoiDetaliZaKorisnik("", MojIspr.Sifra_Kor)
            End If
            Me.SlobTekstG.Text = MojIspr.TekstPred
        End If
    End Sub

    ''' <summary>
    ''' Returns True when at least one item code in the grid has a non-null Sifra_Amb in KatArt. The
    ''' IN list is built only from parameter names.
    ''' </summary>
    Private Function ImaArtSoAmbal() As Boolean
        Dim wKorigSif As String = ""
        Dim wBroj As Integer
        Dim wSifArt As String
        Dim SelCmd As System.Data.SqlClient.SqlCommand
        Dim wPoz As Integer
        Dim wSifri As New List(Of String)

        With lstStavki
            For wBroj = 1 To .BrojNaRedici
                wSifArt = .Pole("sifra_art", wBroj).Trim
                If wSifArt <> "" Then
                    If wKorigSif <> "" Then wKorigSif = wKorigSif & ","
                    ' The name index comes from wSifri.Count before Add, so it matches the loop
                    ' below. For rows "A", "", "B" this gives "@art0,@art1" and the values
                    ' ["A","B"].
                    wKorigSif = wKorigSif & "@art" & wSifri.Count
                    wSifri.Add(wSifArt)
                End If
            Next
        End With
        ' An empty grid returns False without querying.
        If wKorigSif = "" Then Return False
        Try
            SelCmd = New SqlClient.SqlCommand("SELECT Count(*) FROM KatArt Where Sifra_Art IN (" & _
                      wKorigSif & ") AND Sifra_Amb IS NOT NULL", cn)
            For wBroj = 0 To wSifri.Count - 1
                SelCmd.Parameters.Add(New SqlParameter("@art" & wBroj, wSifri(wBroj)))
            Next
            wPoz = ObjVoInt(SelCmd.ExecuteScalar)
            If wPoz > 0 Then Return True
            Return False
        Catch ex As Exception
            ' A query error is shown and treated as "no packaging".
            MsgBox(ex.Message) : Return False
        End Try
    End Function

    ''' <summary>
    ''' Chooses the dialog's default action. With no packaging lines it uses VnesiNanovo for a
    ''' negative Znak and CelosnoZameneta otherwise; with existing lines it uses IspravkaVneseno. It
    ''' returns False when the user picks nothing or a follow-up dialog is backed out of, and then
    ''' focus goes to txtSifArt. PotvrdiVneseno changes nothing and returns True.
    ''' </summary>
    Private Function NorrelorSrediAmb() As Boolean
        Dim wfrm As NorrelorOpcAmb
        Dim wPr As NorrelorOpcAmb.OpciiPotvrdaAmbalaza
        ' UBound below 0 covers an empty array as well as Nothing.
        If bacAmbStavki Is Nothing OrElse UBound(bacAmbStavki) < 0 Then
            If MojIspr.Znak < 0 Then
                wPr = NorrelorOpcAmb.OpciiPotvrdaAmbalaza.VnesiNanovo
            Else
                wPr = NorrelorOpcAmb.OpciiPotvrdaAmbalaza.CelosnoZameneta
            End If
        Else
            wPr = NorrelorOpcAmb.OpciiPotvrdaAmbalaza.IspravkaVneseno
        End If
        wfrm = New NorrelorOpcAmb("a-qwe", wPr)
        wfrm.ShowDialog()
        ' The print flag is reset before the follow-up dialogs, which may set it through ByRef.
        SepakPecatiDivo = False
        With wfrm
            If .Izbra = False Then Return False
            Select Case .AkcijaPotv
                Case NorrelorOpcAmb.OpciiPotvrdaAmbalaza.CelosnoZameneta
                    CelosnoZamenetaAmb()
                Case NorrelorOpcAmb.OpciiPotvrdaAmbalaza.NemaAmbalaza
                    AmbOdPocetok()
                Case NorrelorOpcAmb.OpciiPotvrdaAmbalaza.VnesiNanovo
                    If VnesiNanovo(SepakPecatiDivo) = False Then Me.ActiveControl = txtSifArt : Return False
                Case NorrelorOpcAmb.OpciiPotvrdaAmbalaza.IspravkaVneseno
                    If IspravkaVneseno(SepakPecatiDivo) = False Then Me.ActiveControl = txtSifArt : Return False
                Case NorrelorOpcAmb.OpciiPotvrdaAmbalaza.PotvrdiVneseno
            End Select
        End With
        Return True
    End Function
    Private Sub CelosnoZamenetaAmb()
        NorrelorKatAmb.CelosnoZamenetaAmbalaza(MojIspr.Znak, lstStavki, bacAmbStavki)
    End Sub
    Private Function VnesiNanovo(ByRef DaliPecati As Boolean) As Boolean
        Return AmbIfcNorrelor(NorrelorKatAmb.KakoPopolniVrateno.Nisto, DaliPecati)
    End Function
    Private Function IspravkaVneseno(ByRef DaliPecati As Boolean) As Boolean
        Return AmbIfcNorrelor(NorrelorKatAmb.KakoPopolniVrateno.ZapisanoVrateno, DaliPecati)
    End Function
    ''' <summary>
    ''' Runs the dialog in NemaVrateno mode and ignores both its result and the print flag.
    ''' </summary>
    Private Sub CistoAmb()
        Call AmbIfcNorrelor(NorrelorKatAmb.KakoPopolniVrateno.NemaVrateno, False)
    End Sub
    ''' <summary>
    ''' Opens the packaging dialog on the current bacAmbStavki in the given fill mode. When the
    ''' dialog has a result, the array and DaliPecati are replaced, and the method still returns
    ''' False if the user chose to go back to the document. Without a result, nothing changes and
    ''' the method returns False.
    ''' </summary>
    Private Function AmbIfcNorrelor(ByVal KakoVrateno As NorrelorKatAmb.KakoPopolniVrateno, _
                                       ByRef DaliPecati As Boolean) As Boolean

        Dim wRez As Boolean = True
        Dim wfrm As New NorrelorKatAmb(bacAmbStavki, MojIspr, lstStavki, KakoVrateno)
        wfrm.ShowDialog()
        If wfrm.ImaRezultat Then
            bacAmbStavki = wfrm.acAmbStav
            If wfrm.KakoPotvrda = NorrelorKatAmb.KakoPopolniPotvrda.PotvrdaNazadNaDok Then
                wRez = False
            End If
            DaliPecati = wfrm.PecatiDali
        Else
            wRez = False
        End If
        Return wRez
    End Function
    Public Sub AmbOdPocetok()
        ' Erase leaves the array Nothing, which NorrelorSrediAmb treats as having no packaging lines.
        Erase bacAmbStavki
    End Sub
    Private Sub NajdiFixNabCena(ByRef Cena As Decimal, ByRef wSoDanok As String, ByVal selCmd As System.Data.SqlClient.SqlCommand)
        Cena = ObjVoDec(selCmd.Parameters("@nabavna").Value)
        wSoDanok = "D"
    End Sub
    ''' <summary>
    ''' Steps run before printing. Document type 132 at a firm with FirmaSoMagR gets its record
    ''' saved by SocuvajDevKalk. When Avt_F8_Preview is "D", FakturaKalkulacija is also run for this
    ''' document.
    ''' </summary>
    Protected Overrides Sub DrugoSrabotiPredPec()
        If TekParam.FirmaSoMagR Then
            If TxtVoInt(MojIspr.Sifra_Dok_Tros) = 132 Then SocuvajDevKalk(MojIspr.Sifra_OeTros, MojIspr.Sifra_Dok_Tros, MojIspr.BrojDokDok, MojIspr.Datum_Dok)
        End If

        If TekParam.Avt_F8_Preview = "D" Then IzvMater.FakturaKalkulacija("E", MojIspr.Sifra_OeTros, _
             MojIspr.Sifra_Dok_Tros, MojIspr.BrojDokDok, "", TipObrazec.Priemnica, False, DaNe.Ne, _
                   1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Da, DaNe.Da, DaNe.Ne)
    End Sub
    ''' <summary>
    ''' Passes the document keys and date to sp_Dodaj_Devk_Adh. Errors are shown but not rethrown,
    ''' so the caller's print continues.
    ''' </summary>
    Private Sub SocuvajDevKalk(ByVal wSifraOe As String, ByVal wSifDok As String, _
                            ByVal wBrojDok As String, ByVal wDatumDok As Date)

        Dim selCmd As System.Data.SqlClient.SqlCommand

        Try
            selCmd = New SqlClient.SqlCommand
            With selCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Dodaj_Devk_Adh"
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_Oe", wSifraOe))
                .Parameters.Add(New SqlParameter("@sifra_Dok", wSifDok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wBrojDok))
                .Parameters.Add(New SqlParameter("@Datum_Dok", wDatumDok))
                .ExecuteNonQuery()
            End With
        Catch Ex As Exception
            MsgBox(Ex.Message)
        End Try
    End Sub

End Class
