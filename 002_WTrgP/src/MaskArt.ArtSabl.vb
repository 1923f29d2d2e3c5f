' Maintains the article entry form (MaskArt, derived from MaskOpst) by keeping the shared
' MojArtikl object in step with its controls. Most Validated handlers copy one control's text into
' a MojArtikl property, converting numbers with Konv and trimming or uppercasing text. Template
' entry copies many attributes from a category "1" reference article into MojArtikl and then
' repaints the matching controls. Other routines assign a final article code, check the
' calculation group, copy a declaration from another article on F4, move an article to a new
' reference code, and look for duplicate alternate codes through a stored procedure. The last part
' parses combined integer.fraction values in two fields and matches brand codes against model
' numbers.
Imports WTrgP.Utils
Imports ADODB
Imports System.Data.SqlClient

Partial Public Class MaskArt
    Inherits MaskOpst

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Template fields apply only to category "2" articles. For any other category the code and its
    ''' label are cleared first, so the assignment below stores an empty template code.
    ''' </summary>
    Private Sub txtArtSabl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArtSabl.Validated
        If txtKategArt.Text.Trim <> "2" Then
            ' se rapezenja definicijata
            txtArtSabl.Text = ""
            lblImeArtSabl.Text = ""
        End If
        Dim _Greski As Greski
        Dim nArtikl As BazaArtikl
        Dim ImeArtSabl As String
        Dim nPromD As Decimal
        Dim nPromI As Integer

        With MojArtikl
            ' Stored before the parameter check, so MojArtikl keeps the typed template code even
            ' when nothing is copied.
            .Sifra_Art_Sablon = txtArtSabl.Text
            ' Copying runs only under the DM5 parameter or UpMalArt, and only for a non-blank
            ' template on a category "2" article. In every other case the handler just records the
            ' code.
            If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
                If .Sifra_Art_Sablon.Trim <> "" AndAlso .KategArt = "2" Then
                    nArtikl = New BazaArtikl
                    ' Loads the template as an existing article. If the load fails, nothing is
                    ' copied and no message is shown.
                    If nArtikl.Podigni(.Sifra_Art_Sablon, PodigniOpcii.Postoecki, _Greski) Then
                        ' Only a category "1" article can serve as a reference. Any other category
                        ' stops the handler after the message, with MojArtikl left untouched apart
                        ' from the code.
                        If nArtikl.KategArt <> "1" Then
                            Msg.Kazi("art-ne-e-ref-nema-prevz")
                            Exit Sub
                        End If
                        Msg.Kazi("prevz-od-ref-art", ".(" & .Sifra_Art_Sablon & ")")

                        ' All attributes are copied into MojArtikl first, and the controls are
                        ' filled from MojArtikl afterwards. The display therefore shows what will
                        ' be saved.
                        .ASirina = nArtikl.ASirina
                        .AVisina = nArtikl.AVisina
                        .ADolzina = nArtikl.ADolzina

                        .Imakomerc = nArtikl.Imakomerc
                        .Imabroevi = nArtikl.Imabroevi
                        .ImaPaleta = nArtikl.ImaPaleta
                        .Tezina = nArtikl.Tezina
                        .BrutoTezina = nArtikl.BrutoTezina
                        .Sifra_LayOutUnit = nArtikl.Sifra_LayOutUnit

                        .MultiFaktorNar = nArtikl.MultiFaktorNar
                        .ProcAlkoh = nArtikl.ProcAlkoh

                        .TipEtiketa = nArtikl.TipEtiketa
                        .PrivLabel = nArtikl.PrivLabel
                        .IzvorNab = nArtikl.IzvorNab
                        .CarBroj = nArtikl.CarBroj
                        .SeVodiNaZaliha = nArtikl.SeVodiNaZaliha
                        .EdM = nArtikl.EdM
                        .SMatUsl = nArtikl.SMatUsl
                        .DrgPodel = nArtikl.DrgPodel
                        .Kto = nArtikl.Kto
                        .Sifra_Tar = nArtikl.Sifra_Tar
                        .Sifra_podg = nArtikl.Sifra_podg
                        .Sifra_Pat_Man = nArtikl.Sifra_Pat_Man
                        .Sifra_Pat_Ref = nArtikl.Sifra_Pat_Ref
                        .RokTraDen = nArtikl.RokTraDen
                        .CarProcKata = nArtikl.CarProcKata
                        .Sifra_TipArtZal = nArtikl.Sifra_TipArtZal

                        txtLayOutUnit.Text = .Sifra_LayOutUnit
                        lblImeLayOutUnit.Text = BazaLayOutUnit.ImeDaj(.Sifra_LayOutUnit)

                        ' Flags are stored as "D" strings. Any other value, including blank,
                        ' leaves the box unchecked.
                        If .PrivLabel = "D" Then
                            chkPrivLabel.Checked = True
                        Else
                            chkPrivLabel.Checked = False
                        End If
                        txtIzvorNab.Text = .IzvorNab
                        If .SeVodiNaZaliha = "D" Then
                            chkSeVodiNaZal.Checked = True
                        Else
                            chkSeVodiNaZal.Checked = False
                        End If

                        txtPatMan.Text = .Sifra_Pat_Man
                        lblImePatMan.Text = BazaPatnici.ImeDaj(.Sifra_Pat_Man)
                        txtPatRef.Text = .Sifra_Pat_Ref
                        lblImePatRef.Text = BazaPatnici.ImeDaj(.Sifra_Pat_Ref)
                        txtEdM.Text = .EdM
                        ' The unit-of-measure list is positioned only under these parameters;
                        ' otherwise only the text box shows the unit.
                        If EdMSifri = "D" OrElse TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
                            lstEdMera.NajdiPrikazi(.EdM, BazaEdmeri.DajIme(.EdM))
                        End If
                        txtMatUsl.Text = .SMatUsl
                        txtTipEtik.Text = .TipEtiketa
                        txtSirina.Text = .ASirina
                        txtVisina.Text = .AVisina
                        txtDolzina.Text = .ADolzina
                        txtKolicZaNar.Text = .MultiFaktorNar.ToString("0.##")
                        txtProcAlkoh.Text = .ProcAlkoh.ToString("0.###")
                        txtMultiFaktor.Text = .ProcAlkoh.ToString("0.###")
                        txtRokTraDen.Text = .RokTraDen.ToString("0")
                        txtCarProcKata.Text = .CarProcKata.ToString("0.##")
                        txtImakomerc.Text = .Imakomerc.ToString
                        txtImabroevi.Text = .Imabroevi.ToString
                        txtImaPaleti.Text = .ImaPaleta.ToString
                        ' Weights go through PresmTezinaZaPrikaz before formatting with
                        ' bFormatTez, so the box may show a scaled value rather than the raw
                        ' stored weight.
                        txtTezina.Text = BazaArtikl.PresmTezinaZaPrikaz(.Tezina).ToString(bFormatTez)
                        txtBruto.Text = BazaArtikl.PresmTezinaZaPrikaz(.BrutoTezina).ToString(bFormatTez)
                        ' ImeArtSabl is reused here as a scratch variable for each looked-up name,
                        ' one lookup after another.
                        ImeArtSabl = BazaPodgrupi.ImeDaj(.Sifra_podg)
                        lstSifPodg.NajdiPrikazi(.Sifra_podg, ImeArtSabl)
                        txtSifPodg.Text = .Sifra_podg
                        lblImePodg.Text = ImeArtSabl
                        ImeArtSabl = BazaBrand.ImeDaj(.DrgPodel)
                        lstSifBrand.NajdiPrikazi(.DrgPodel, ImeArtSabl)
                        ImeArtSabl = BazaKomint.ImeDaj(.Kto)
                        txtSifKom.Text = .Kto
                        lblImeKom.Text = ImeArtSabl

                        ImeArtSabl = BazaTarifi.ImeDaj(.Sifra_Tar)
                        lstSifTar.NajdiPrikazi(.Sifra_Tar, ImeArtSabl)

                        ImeArtSabl = BazaCBroevi.ImeDaj(.CarBroj)
                        txtCarBr.Text = .CarBroj
                        lblImeCarBr.Text = ImeArtSabl
                        txtTipArtZal.Text = .Sifra_TipArtZal
                        lblImeTipArtZal.Text = BazaTipArtZal.ImeDaj(.Sifra_TipArtZal)

                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sends a message key with a field name taken from the resource table by its key, wrapped as
    ''' ".(name)".
    ''' </summary>
    Private Shared Sub JaviKontr(ByVal wKodGreska As String, ByVal wKodPole As String)
        Msg.Kazi(wKodGreska, ".(" & resTek.GetStrRob(wKodPole) & ")")
    End Sub

    ''' <summary>
    ''' Same as JaviKontr, but the field name is passed as literal text instead of a resource key.
    ''' </summary>
    Private Shared Sub JaviKontrSlob(ByVal wKodGreska As String, ByVal wImePole As String)
        Msg.Kazi(wKodGreska, ".(" & wImePole & ")")
    End Sub

    ''' <summary>
    ''' Asks UnvDM for a code for the current article. A different non-blank result is padded or
    ''' trimmed by SrediSifra to the ArtSir width. The code is adopted only if it is numeric and
    ''' greater than zero and still differs from the current code, and the user is told about it.
    ''' Errors are shown in a message box and the current code is kept.
    ''' </summary>
    Private Sub ObezbediSifraArtikl()
        Dim wNovaSifAr As String
        Try
            wNovaSifAr = ""
            If UnvDM.ObezbediSifraArt(MojArtikl.Sifra_Art, wNovaSifAr) Then
                If wNovaSifAr <> "" AndAlso wNovaSifAr <> MojArtikl.Sifra_Art Then
                    wNovaSifAr = TekProm.SrediSifra(wNovaSifAr, TekParam.ArtSir)
                End If
                If Konv.ObjVoInt(wNovaSifAr) > 0 AndAlso wNovaSifAr <> MojArtikl.Sifra_Art Then
                    Msg.Kazi("sifra-artikl-ke-bide", "." & wNovaSifAr)
                    MojArtikl.PostaviSifraArtKogaMoras(wNovaSifAr)
                    txtSifra.Text = wNovaSifAr
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A zero group number or a blank Kto means there is nothing to check, so the result is True.
    ''' Otherwise the groups for that Kto are loaded and True is returned only when one of them has
    ''' the same number. A failed load or a missing list gives False.
    ''' </summary>
    Private Function PostoiPresmetkovnaGrupa() As Boolean
        Dim _Greski As Greski

        Dim nBroj_PresmGrupa As Integer
        Dim nKto As String

        nBroj_PresmGrupa = MojArtikl.Broj_PresmGrupa
        nKto = MojArtikl.Kto.Trim
        If nBroj_PresmGrupa = 0 OrElse nKto = "" Then
            Return True
        End If

        Dim br As BazaPresmGrupi
        br = New BazaPresmGrupi
        If br.Podigni(nKto, "", PodigniOpcii.Postoecki, _Greski) Then
            Dim warr() As BazaPresmGrupi.StaPresmGrupi
            Dim i As Integer
            warr = br.StavkiPresmGrupa
            If warr Is Nothing Then Return False
            For i = 0 To warr.Length - 1
                If warr(i).Broj_PresmGrupa = nBroj_PresmGrupa Then
                    Return True
                End If
            Next i
        End If
        Return False
    End Function

    Private Sub txtDenIsp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDenIsp.Validated
        MojArtikl.DenIspor = txtDenIsp.Text
    End Sub

    Private Sub txtPoteklo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPoteklo.Validated
        ' Uppercased in the control too, so the screen matches the stored value.
        txtPoteklo.Text = txtPoteklo.Text.ToUpper
        MojArtikl.PotekloArt = txtPoteklo.Text
    End Sub

    Private Sub txtGrupa_GrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrupa_GrOrg.Validated
        ' Non-numeric text is stored as whatever Konv.ObjVoInt returns for it.
        MojArtikl.Grupa_GrOrg = Konv.ObjVoInt(txtGrupa_GrOrg.Text)
    End Sub

    Private Sub txtGrupa_Marza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrupa_Marza.Validated
        MojArtikl.Grupa_Marza = Konv.ObjVoInt(txtGrupa_Marza.Text)
    End Sub

    Private Sub txtZemja_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZemja.Validated
        MojArtikl.Sifra_Zemja = Konv.ObjVoInt(txtZemja.Text)
    End Sub

    Private Sub txtTipEtalon_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipEtalon.Validated
        MojArtikl.Tip_Etalon = txtTipEtalon.Text.Trim
    End Sub

    Private Sub txtKolicEtalon_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolicEtalon.Validated
        MojArtikl.Kolic_Etalon = Konv.ObjVoDec(txtKolicEtalon.Text)
    End Sub

    Private Sub txtDenZaRokIspor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDenZaRokIspor.Validated
        MojArtikl.DenZaRokIspor = Konv.ObjVoInt(txtDenZaRokIspor.Text)
    End Sub

    Private Sub txtBrivalin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrivalin.Validated
        MojArtikl.Brivalin = Konv.ObjVoDec(txtBrivalin.Text)
    End Sub

    Private Sub txtDolzinaPak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDolzinaPak.Validated
        MojArtikl.DolzinaPak = txtDolzinaPak.Text.Trim
    End Sub

    Private Sub txtSirinaPak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSirinaPak.Validated
        MojArtikl.SirinaPak = txtSirinaPak.Text.Trim
    End Sub

    Private Sub txtVisinaPak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVisinaPak.Validated
        MojArtikl.VisinaPak = txtVisinaPak.Text.Trim
    End Sub

    Private Sub txtDolzinaPal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDolzinaPal.Validated
        MojArtikl.DolzinaPal = txtDolzinaPal.Text.Trim
    End Sub

    Private Sub txtSirinaPal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSirinaPal.Validated
        MojArtikl.SirinaPal = txtSirinaPal.Text.Trim
    End Sub

    Private Sub txtVisinaPal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVisinaPal.Validated
        MojArtikl.VisinaPal = txtVisinaPal.Text.Trim
    End Sub

    Private Sub txtProizvoditel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProizvoditel.Validated
        MojArtikl.Proizvoditel = txtProizvoditel.Text.Trim
    End Sub

    Private Sub txtAmbalaza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAmbalaza.Validated
        MojArtikl.Ambalaza = txtAmbalaza.Text.Trim
    End Sub

    ''' <summary>
    ''' Limits the subgroup lookup to the chosen group. A blank group clears the subgroup, and so
    ''' does a subgroup whose code does not start with the group code. For example, with group "12",
    ''' subgroup "1205" stays while "1305" is cleared. Errors are ignored.
    ''' </summary>
    Private Sub txtTekGr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTekGr.Validated
        Try
            txtTekPGr.SifKupKartFilt = txtTekGr.Text
            If txtTekGr.Text.Trim = "" Then
                txtTekPGr.Text = ""
                lblImeTekPGr.Text = ""
                Exit Sub
            End If
            If Not txtTekPGr.Text.StartsWith(txtTekGr.Text.Trim) Then
                txtTekPGr.Text = ""
                lblImeTekPGr.Text = ""
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtTekPGr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTekPGr.Validated
        Try
            ' Passes the subgroup to the article code field as its system parameter. Errors are
            ' ignored.
            txtSifra.TekSysParam = txtTekPGr.Text
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SmestiPrvBarKod()
        ' Only when both parameters are set is AltIme2 placed in row 1 of the "barkod" column. The
        ' list is then refreshed so the grid shows it.
        If TekParam.FirmaSoMagR AndAlso TekParam.KatalBrSys = "D" Then
            lstBarKod.Stavi("barkod", 1, MojArtikl.AltIme2.Trim)
            lstBarKod.OsveziOdLista()
        End If

    End Sub

    ''' <summary>
    ''' Runs only for a defined article and not under DM5 "D". The dialog is preset with the last
    ''' cut article when one exists.
    ''' </summary>
    Private Sub KopirajDekl()
        If MojArtikl.SostObj = SostDataObj.Nedefiniran Then Exit Sub

        If TekParam.DM5 = "D" Then Exit Sub
        Dim _NorrelorKoj As NorrelorKojArt

        _NorrelorKoj = New NorrelorKojArt("")
        Dim nArt As String = ""
        If UnvMater.DajPoslCepnatArt(nArt) AndAlso nArt <> "" Then
            _NorrelorKoj.txtArt.Text = nArt
            _NorrelorKoj.lblImeArt.Text = BazaArtikl.ImeDaj(nArt)
        End If
        _NorrelorKoj.StaviPojasn(resTek.GetStrRob("prevz-dekl-od-art"))
        _NorrelorKoj.ShowDialog()
        If _NorrelorKoj.Izbra Then
            Dim wSifraArt As String = _NorrelorKoj.txtArt.Text.Trim
            If wSifraArt <> "" Then
                Dim _Greski As Greski
                Dim nArtikl As BazaArtikl
                nArtikl = New BazaArtikl
                ' A source article that fails to load leaves the declaration unchanged, and no
                ' message is shown.
                If nArtikl.Podigni(wSifraArt, PodigniOpcii.Postoecki, _Greski) Then
                    Dim nDekl As String = nArtikl.DeklArt.Trim
                    If nDekl = "" Then
                        Msg.Kazi("deklart-prazen")
                        Exit Sub
                    End If
                    txtDeklArt.Text = nDekl
                    ' Calls the field's Validated handler directly, so the copied text is handled
                    ' the same way as typed input.
                    txtDeklArt_Validated(Nothing, Nothing)
                End If
            End If
        End If
    End Sub

    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F4 anywhere on the form starts the declaration copy.
        If e.KeyCode = Keys.F4 Then
            KopirajDekl()
        End If
    End Sub

    ''' <summary>
    ''' Works only on an article loaded from the database. The proposed new code is "-" plus the
    ''' current code, so "1234" is offered as "-1234". Input is limited to 20 characters and
    ''' uppercased. The rename happens only after a confirmation that defaults to No, and only when
    ''' the new code is not yet used. On success the form is reset through Ponisti_Akc(True).
    ''' </summary>
    Private Sub cmdPromRefBroj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPromRefBroj.Click
        Dim nNovSif As String
        If MojArtikl.SostObj <> SostDataObj.DefiniranOdBaza Then
            MsgBox("Prvo vnesi artikl")
            Exit Sub
        End If
        nNovSif = "-" & MojArtikl.Sifra_Art
        If Izbor.Opcii("promena-ref-broj", "nov-ref-broj", nNovSif, 20) Then
            nNovSif = nNovSif.ToUpper
            If Msg.Norrelor("promena-ref-broj", "vo:" & nNovSif, DaNe.Ne) Then
                If UnvMater.ImaLiArtikl(nNovSif) Then
                    MsgBox("Sifrata " & nNovSif & " veke postoi")
                    Exit Sub
                End If
                If BazaArtikl.PrefrlNaNovArt(MojArtikl.Sifra_Art, nNovSif) Then
                    MsgBox("Uspesno prefleno na " & nNovSif)
                    Ponisti_Akc(True)
                Else
                    MsgBox("Ne e prefrleno")
                    Exit Sub
                End If
            End If
        End If
    End Sub

#Region " statici "

    ''' <summary>
    ''' Runs the stored procedure on the shared connection cn. The result is True only when the
    ''' first row has a non-null Sifra_Art, which is returned through rSifra_Art. No row, a null
    ''' value or any exception gives False with an empty code. The reader is closed on both paths,
    ''' and errors during that close are ignored.
    ''' </summary>
    Private Shared Function PostoiDuplaAltSifra(ByVal Sifra_Art As String, ByVal Alt_Sifra As String, Optional ByRef rSifra_Art As String = "") As Boolean
        Dim _Cmd As New SqlClient.SqlCommand
        Dim _Rdr As SqlDataReader

        Try
            With _Cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ProveriKatartAlt_Sifra"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", Sifra_Art))
                .Parameters.Add(New SqlParameter("@Alt_Sifra", Alt_Sifra))
                _Rdr = .ExecuteReader
            End With

            If _Rdr.Read Then
                If Not _Rdr("Sifra_Art") Is DBNull.Value Then
                    rSifra_Art = Konv.ObjVoStr(_Rdr("Sifra_Art"))
                    PostoiDuplaAltSifra = True
                Else
                    rSifra_Art = ""
                    PostoiDuplaAltSifra = False
                End If
            Else
                rSifra_Art = ""
                PostoiDuplaAltSifra = False
            End If
            _Rdr.Close()

        Catch ex As Exception
            Try
                _Rdr.Close()
            Catch ex2 As Exception
            End Try
            PostoiDuplaAltSifra = False
        End Try
    End Function

#End Region

    Private Sub SetSiriniAvtoDelPL()
        ' Both fields use the combined integer.fraction format FormatMesGodAuto, with at most 7
        ' characters.
        txtZaKolicBK.MaxLength = 7
        txtZaKolicBK.PostaviFormat(FormatMesGodAuto)

        txtNomCenaPak.MaxLength = 7
        txtNomCenaPak.PostaviFormat(FormatMesGodAuto)
    End Sub

    ''' <summary>
    ''' Splits the number into an integer part and a four-digit fraction and checks each separately.
    ''' An integer part outside 0 to 12 becomes 0. A fraction scaled to between 1 and 1899, or above
    ''' 2050, becomes 0. For example, "5.2023" gives 5 and 2023 and returns 5.2023, while "15.1800"
    ''' returns 0.
    ''' </summary>
    Private Function FormGodMesSpec(ByVal wGodMes As String) As Decimal
        Dim nGodina As Decimal
        Dim nMesec As Decimal
        Dim wZacRaboti As Decimal

        wZacRaboti = Konv.TxtVoDec(wGodMes)
        nGodina = Math.Floor(CDbl(wZacRaboti))
        If nGodina < 0 OrElse nGodina >= 13 Then nGodina = 0

        nMesec = 10000 * (CDbl(wZacRaboti) - Math.Floor(CDbl(wZacRaboti)))
        If (nMesec > 0 AndAlso nMesec < 1900) OrElse nMesec > 2050 Then nMesec = 0

        FormGodMesSpec = nGodina + nMesec / 10000
    End Function

    Private Sub NajdiGodMesSpec(ByVal wnGodMes As Decimal, ByRef wGodMes As String)
        ' Formats the value with the same FormatMesGodAuto pattern used by the two fields.
        wGodMes = wnGodMes.ToString(FormatMesGodAuto)
    End Sub

#Region " BarBrand "

    ''' <summary>
    ''' The brand code is the model number divided by 100 and rounded down, so model 1234 gives
    ''' brand 12. A result of zero or less, such as any model below 100, blanks both outputs and
    ''' returns False.
    ''' </summary>
    Private Function NajdiBarBrand(ByVal wModel As String, ByRef wSifBrand As String, ByRef wImeBrand As String) As Boolean
        Dim nSifBrand As Integer
        nSifBrand = Math.Floor(Konv.ObjVoInt(wModel) / 100)
        If nSifBrand <= 0 Then
            wSifBrand = ""
            wImeBrand = ""
            Return False
        End If
        wSifBrand = nSifBrand.ToString
        wImeBrand = BazaBrand.ImeDaj(wSifBrand)
        Return True
    End Function

    ''' <summary>
    ''' Uses the same rule as NajdiBarBrand, so brand 12 matches models 1200 to 1299. A mismatch is
    ''' reported with the row number wRedica and returns False.
    ''' </summary>
    Private Function OdgovaraBrendModel(ByVal wBrend As String, ByVal wRedica As Integer, ByVal wModel As String) As Boolean
        Dim nSifBrand1 As Integer
        Dim nSifBrand2 As Integer
        nSifBrand1 = Konv.ObjVoInt(Math.Floor(Konv.ObjVoInt(wModel) / 100))
        nSifBrand2 = Konv.ObjVoInt(wBrend)
        If nSifBrand2 <> nSifBrand1 Then
            MsgBox("Brendot i Modelot ne odgovaraat (linija " & wRedica.ToString & ")")
            Return False
        End If
        Return True
    End Function


#End Region

    Private Function GodOd_Izlez() As Boolean
        ' Normalizes the field on exit through FormGodMesSpec, so out-of-range parts show as zero.
        ' It always returns True, so leaving the field is never blocked.
        txtZaKolicBK.Text = FormGodMesSpec(txtZaKolicBK.Text).ToString(FormatMesGodAuto)
        Return True
    End Function

    Private Function GodDo_Izlez() As Boolean
        ' Same normalization as GodOd_Izlez, applied to the other combined field.
        txtNomCenaPak.Text = FormGodMesSpec(txtNomCenaPak.Text).ToString(FormatMesGodAuto)
        Return True
    End Function

    ''' <summary>
    ''' On entry, the lookup on txtDrugo2BK is filtered to the brand in txtBarBrand when that brand
    ''' is positive. Otherwise the filter is removed.
    ''' </summary>
    Private Function txtDrugo2BK_Vlez() As Boolean
        Dim nSifBrand As Integer
        nSifBrand = Konv.ObjVoInt((txtBarBrand.Text))
        If nSifBrand > 0 Then
            txtDrugo2BK.SifKupKartFilt = nSifBrand.ToString
        Else
            txtDrugo2BK.SifKupKartFilt = ""
        End If
        Return True
    End Function
End Class
