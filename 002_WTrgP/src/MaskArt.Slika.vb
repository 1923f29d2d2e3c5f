' Part of the item-entry form: each Validated handler copies one control's value into MojArtikl,
' sometimes normalising it first, and the object gathers the edits for the rest of the form. The
' item picture is kept in two places at once, the pboxSlika control and the byte array
' MojArtikl.Slika. The loading, clearing and display code keeps those two in step. A context menu
' and a left click on the picture drive loading and clearing; that menu also switches the box
' between a small layout tied to lstBarKod and a fixed large one. Other handlers derive purchase
' price and volume from text boxes, fill the characteristics list from a stored procedure, and
' open price forms only after ProverkaRelevIzmeni confirms that the key fields of the item are
' saved.
Option Strict Off
Option Explicit On 
Imports System.IO
Imports System.Drawing
Imports System
'******************************************************************************************
'
'  Ova e parcijalna klasa za maskata za vnesuvanje podatoci za artikal
'
'******************************************************************************************
Partial Public Class MaskArt
    Inherits MaskOpst


    ' ---- Slikata ---


    Private Sub txtProcKalo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcKalo.Validated
        ' Konv.TxtVoDec turns the text into a Decimal, so the object holds a number rather than
        ' the typed string.
        MojArtikl.ProcKalo = Konv.TxtVoDec(txtProcKalo.Text)
    End Sub


    Private Sub txtNomPakuv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNomPakuv.Validated
        MojArtikl.BarKodPakuv = txtNomPakuv.Text
    End Sub

    Private Sub txtVoPDA_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoPDA.Validated
        ' The value is first trimmed and upper-cased. Only when bPrikPDA is "S" is it narrowed
        ' further, and then "1" becomes "S" and anything else but "S" becomes blank: " s " gives
        ' "S", "1" gives "S", "x" gives "". The normalised text is written back to the box as well
        ' as the object.
        txtVoPDA.Text = txtVoPDA.Text.Trim.ToUpper
        If bPrikPDA = "S" Then
            If txtVoPDA.Text = "1" Then txtVoPDA.Text = "S"
            If txtVoPDA.Text <> "S" Then txtVoPDA.Text = ""
        End If
        MojArtikl.VoPDA = txtVoPDA.Text
    End Sub

    Private Sub txtRefTend_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRefTend.Validated

        ' The comparisons are case-sensitive and untrimmed, so "R" gives 2 and "T" gives 1.
        ' Anything else, including "r", " T" or blank, gives 0.
        If txtRefTend.Text = "R" Then
            MojArtikl.Malcena = 2
        ElseIf txtRefTend.Text = "T" Then
            MojArtikl.Malcena = 1
        Else
            MojArtikl.Malcena = 0
        End If


    End Sub
    ' ------------- SLIKA
    Private Sub CistoBrisiSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clears the displayed image and the stored bytes together, so the picture does not come
        ' back when the object is saved or shown again.
        pboxSlika.Image = Nothing
        MojArtikl.Slika = Nothing
    End Sub
    Private Sub CistoZemiSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim otvrajkae As OpenFileDialog
        otvrajkae = New OpenFileDialog
        Try
            ' Setting Filter throws ArgumentException if the pattern string is malformed; the
            ' dialog is still shown afterwards, with no filter set.
            otvrajkae.Filter = "Image Files(*.jpg, *.jpeg, *.bmp, *.gif, *.png, *.ico)|*.jpg;*.jpeg;*.bmp;*.gif;*.png;*.ico|All files (*.*)|*.*"

        Catch ae_exc As System.ArgumentException
            MsgBox("Argument exception: " & vbCrLf & ae_exc.Message, MsgBoxStyle.Critical)
        End Try
        ' Cancel or closing the dialog leaves both the picture box and MojArtikl.Slika as they
        ' were.
        If otvrajkae.ShowDialog() = DialogResult.OK Then
            Dim mojafajl As String
            mojafajl = otvrajkae.FileName.Trim
            ' The existence check comes before any stream is opened, so a missing file gives a
            ' plain message instead of an exception.
            If Not File.Exists(mojafajl) Then
                MsgBox("Datotekata ne postoi", MsgBoxStyle.Critical)
            Else
                Dim buf() As Byte
                Try
                    Dim fs As FileStream = Nothing
                    ' FileShare.ReadWrite lets the file be read even while another program has it
                    ' open for writing.
                    fs = New FileStream(mojafajl, FileMode.Open, FileAccess.Read, FileShare.ReadWrite) 'Open the file
                    Dim fi As New FileInfo(mojafajl)
                    Dim slobG As Long
                    Dim Bafer As Integer
                    slobG = fi.Length
                    ' The buffer is sized to the whole file length. A file longer than
                    ' Int32.MaxValue bytes makes Convert.ToInt32 throw, and the general handler
                    ' below reports it.
                    Bafer = Convert.ToInt32(slobG)
                    ' For a zero-length file, ReDim to -1 gives an empty array. Image.FromStream
                    ' then throws on it, so nothing is assigned.
                    ReDim buf(Bafer - 1)
                    fs.Read(buf, 0, Bafer) 'Read from file
                    fs.Close()
                    ' The image is decoded before the bytes are stored. If the file is not a
                    ' readable image, FromStream throws and MojArtikl.Slika keeps its previous
                    ' bytes. The MemoryStream is left open because a GDI+ image built from a
                    ' stream needs that stream for as long as the image lives.
                    pboxSlika.Image = Image.FromStream(New MemoryStream(buf))
                    MojArtikl.Slika = buf
                Catch ioe As IOException
                    MsgBox("IOException" & vbCrLf & ioe.Message, MsgBoxStyle.Exclamation)
                Catch exc As Exception
                    MsgBox(exc.Message, MsgBoxStyle.Exclamation)
                End Try
            End If
        End If
    End Sub
    Private Sub PodigniSlika()
        If Not MojArtikl.DigniSlikaDali Then
            'ovie se koga ne gi digniv slikite od bazata 
            pboxSlika.Image = Nothing
            Exit Sub
        End If

        Try
            ' A Nothing array means the item has no picture. An empty, non-Nothing array would
            ' instead reach FromStream, throw, and show a message.
            If MojArtikl.Slika Is Nothing Then
                pboxSlika.Image = Nothing
                Exit Sub
            End If
            Dim data As System.IO.MemoryStream
            data = New MemoryStream(MojArtikl.Slika)
            ' Only the display is refreshed here; MojArtikl.Slika is not changed, even when
            ' decoding fails.
            pboxSlika.Image = Image.FromStream(data)

        Catch ioe As IOException
            MsgBox("IOException" & vbCrLf & ioe.Message, MsgBoxStyle.Critical)
        Catch exc As Exception
            MsgBox(exc.Message, MsgBoxStyle.Critical)

        End Try

    End Sub
    Private Sub SrediDesnoMeniSlika()
        ' The four handlers have the sender/EventArgs signature, so they fit MenuItem click
        ' delegates. Items are appended, not replaced, so a second call would show each entry
        ' twice.
        With DesnoMeniSlika.MenuItems
            .Add(New System.Windows.Forms.MenuItem("Stavi slika", AddressOf CistoZemiSlika))
            .Add(New System.Windows.Forms.MenuItem("Brisi slika", AddressOf CistoBrisiSlika))
            .Add(New System.Windows.Forms.MenuItem("Zgolemi", AddressOf ZgolemiSlika))
            .Add(New System.Windows.Forms.MenuItem("Namali", AddressOf NamaliSlika))
        End With

        pboxSlika.ContextMenu = DesnoMeniSlika
    End Sub
    Private Sub pboxSlika_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pboxSlika.MouseDown

        ' A left click opens the file dialog directly, while a right click brings up
        ' DesnoMeniSlika through the ContextMenu property. Passing Nothing is harmless because
        ' CistoZemiSlika does not read its arguments.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            CistoZemiSlika(Nothing, Nothing)
        End If
    End Sub
    Private Sub ZgolemiSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        LokSlikaGolema()
    End Sub
    Private Sub NamaliSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        LokSlikaMala()
    End Sub
    Private Sub LokSlikaMala()
        With pboxSlika
            ' The small layout sits at x = 10, level with the top of lstBarKod and just as tall.
            ' Width is height × 1.43 rounded to a whole pixel: a height of 140 gives 200.2, which
            ' becomes 200.
            .Location = New System.Drawing.Point(10, lstBarKod.Top)
            .Height = lstBarKod.Height
            .Width = Convert.ToInt32(Math.Round(.Height * 1.43, 0))

        End With

    End Sub

    Private Sub LokSlikaGolema()
        With pboxSlika
            ' The large layout is fixed at 400×280, about the same 1.43 ratio as the small one.
            ' BringToFront lets it draw over the controls it now covers; going back to the small
            ' layout does not send it back.
            .Location = New System.Drawing.Point(50, 110)
            .Size = New System.Drawing.Size(400, 280)
            .BringToFront()
        End With

    End Sub

    Private Sub NacrtajSlika()
        ' The box is added to the form's controls before it is positioned. LokSlikaMala reads
        ' lstBarKod's Top and Height, so that list must already be laid out when this runs.
        Me.Controls.Add(pboxSlika)

        With pboxSlika
            LokSlikaMala()
            .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            ' StretchImage fills the box whatever the picture's proportions, so pictures with
            ' another ratio appear distorted.
            .SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
            .TabStop = False
            .BackColor = Color.Gray

        End With

    End Sub

    Private Sub NapolniLstKaraktZaDrugo7(ByVal sSifra_7 As String, ByVal Sifra_Art As String)
        Dim psc As SqlClient.SqlCommand
        Dim prdr As SqlClient.SqlDataReader
        Dim prekin As Boolean
        Dim IU As String
        Dim IK As String
        Dim iVred As String
        Dim p_ As String()


        ' The list is reset to a single blank row before anything else. A blank sSifra_7 therefore
        ' still leaves an empty, usable row.
        lstKarakt.PocniCrtanje()
        lstKarakt.BrisiLista()
        lstKarakt.DodajRedica()
        lstKarakt.ZavrsiCrtanjeBezFokus()
        lstKarakt.PocniBezFokus()

        If sSifra_7.Trim = "" Then Exit Sub
        Try
            psc = New SqlClient.SqlCommand
            With psc
                .Connection = modPrv.cn
                .CommandText = "sp_DajKaraktZaDrugo7"
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                ' sSifra_7 is converted to Int16 for the parameter. Non-numeric text or a value
                ' outside Int16 throws here and is reported by the general handler.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_7", Convert.ToInt16(sSifra_7)))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art", Sifra_Art))
                prdr = .ExecuteReader()
                lstKarakt.PocniCrtanje()
                lstKarakt.BrisiLista()
                ' Each result row becomes one list row of three cells: code, name and value, with
                ' the value trimmed.
                While prdr.Read
                    IK = Konv.ObjVoStr(prdr.Item("Sifra_Karakt"))
                    IU = Konv.ObjVoStr(prdr.Item("ImeKarakt")).ToString
                    iVred = Konv.ObjVoStr(prdr.Item("Karakt")).Trim
                    p_ = {IK, IU, iVred}
                    lstKarakt.DodajRedica(p_)
                    prekin = True
                End While

                ' If the procedure returned no rows, one blank row is added back so the list is
                ' never left with none.
                If lstKarakt.BrojNaRedici <= 0 Then lstKarakt.DodajRedica()
                lstKarakt.ZavrsiCrtanjeBezFokus()
                lstKarakt.PocniBezFokus()
                prdr.Close()

            End With
        Catch sql As SqlClient.SqlException
            MsgBox(sql.Message, MsgBoxStyle.Critical, "SQL Exception")
        Catch exc As Exception
            MsgBox(exc.Message, MsgBoxStyle.Critical, "Exception")
        End Try

    End Sub

    Private Sub txtPresmNabCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPresmNabCena.Validated
        ' The typed purchase price reaches the object only when bEditNabCSifr is "D"; otherwise
        ' the text change is ignored.
        If bEditNabCSifr <> "D" Then Exit Sub
        MojArtikl.Nabavna = Konv.TxtVoDec(txtPresmNabCena.Text)
    End Sub
    Protected Overrides Sub DrugoSrabotiPredPec()
        Dim dNovaC As Decimal
        Dim StariCeni As Boolean

        ' The selling price in txtProdCena is passed on with today's date only when all three are
        ' true: OrgNezavisCenKat is "D", TekParam.OrgNezavis is "D", and DefOrg is not blank. A
        ' price of zero or less is not sent.
        StariCeni = OrgNezavisCenKat = "D"
        StariCeni = StariCeni AndAlso TekParam.OrgNezavis = "D" AndAlso TekParam.DefOrg <> ""

        If StariCeni Then
            dNovaC = Konv.TxtVoDec(txtProdCena.Text)

            If dNovaC > 0 Then
                UnvMater.SmeniCenaVoSoa(TekParam.DefOrg, MojArtikl.Sifra_Art, dNovaC, "D", Date.Today)
            End If
        End If
        ' default podsifra pri insert
        If AvtFormKatPodSifra = "D" OrElse AvtFormKatPodSifra = "A" Then

            ' A default sub-code is stored only when the form parameter is "D" or "A" and the item
            ' forces colour or size, that is, ForsBoi or ForsVelic is "D".
            If MojArtikl.ForsBoi = "D" OrElse MojArtikl.ForsVelic = "D" Then
                'ne proveruvam dali maybe i bez ovoj uslov ima smisla da zacuvam
                BazaKatPodSifra.ZacuvajDefPodSifra(MojArtikl.Sifra_Art)
            End If

        End If


    End Sub

    Private Sub PreinacciKontroli()
        ' The fields are pointed at new StrTextBox instances with other arguments: 1 and "PN" for
        ' txtLokac, 40 for txtIme. This happens only when the matching parameters are set.
        If TekParam.AptFondIntegr Then
            txtLokac = New StrTextBox(1, "PN", True, Nothing)
        End If

        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
            txtIme = New StrTextBox(40, "", True, Nothing)
        End If

    End Sub
    Private Sub AdjLabelTez()
        ' Only a factor of exactly 1000 gives "kgr"; any other factor gives "gr". The unit is
        ' appended to the label's current text, so a second call would add it again.
        If TekParam.TezFaktor = 1000 Then
            lblTezina.Text = lblTezina.Text & " kgr"
            Exit Sub
        End If
        lblTezina.Text = lblTezina.Text & " gr"
    End Sub

    Private Sub txtSifra_VelSkala_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_VelSkala.Validated

        MojArtikl.Sifra_VelSkala = txtSifra_VelSkala.Text.Trim()
    End Sub

    Private Sub txtForsVelic_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtForsVelic.Validated

        MojArtikl.ForsVelic = txtForsVelic.Text.Trim()
    End Sub

    Private Sub txtForsBoja_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtForsBoja.Validated

        MojArtikl.ForsBoi = txtForsBoja.Text.Trim()
    End Sub

    Private Sub cmdGrKup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGrKup.Click

        IzvMatic.PregGrArtOdArt("G", txtSifra.Text)
    End Sub

    Private Sub txtAvtNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAvtNar.Validated

        MojArtikl.AvtNar = txtAvtNar.Text.Trim
    End Sub

    Private Sub txtTipArtZal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipArtZal.Validated

        MojArtikl.Sifra_TipArtZal = txtTipArtZal.Text
        'Ovie koga bukvalno se brise vrednosta treba za zaliha da se aktualizira
        If MojArtikl.Sifra_TipArtZal = "" Then
            lblImeTipArtZal.Text = ""

        End If
    End Sub

    Private Sub txtLayOutUnit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLayOutUnit.Validated
        MojArtikl.Sifra_LayOutUnit = txtLayOutUnit.Text
    End Sub

    Private Sub txtPrivLabel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPrivLabel.Validated

        ' Check boxes are stored as "D" when checked and "N" when not, the same convention every
        ' flag handler in this class uses.
        If chkPrivLabel.Checked Then MojArtikl.PrivLabel = "D" Else MojArtikl.PrivLabel = "N"

    End Sub
    Private Sub txtKategArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKategArt.Validated

        ' Only the exact texts "0", "1" and "2" are accepted. For "0" and "1", the template link
        ' is cleared in the object, the text box and the name label; "2" keeps it.
        If txtKategArt.Text = "0" OrElse txtKategArt.Text = "1" OrElse txtKategArt.Text = "2" Then
            MojArtikl.KategArt = txtKategArt.Text
            If txtKategArt.Text.Trim <> "2" Then
                MojArtikl.Sifra_Art_Sablon = ""
                txtArtSabl.Text = ""
                lblImeArtSabl.Text = ""
            End If
        Else

            ' On any other text the object keeps its old category. When the object is in a defined
            ' state, focus goes back to the box with the text selected; for an undefined object
            ' the bad text is left as it is.
            If MojArtikl.SostObj <> SostDataObj.Nedefiniran Then
                txtKategArt.Focus()
                txtKategArt.SelectAll()
            End If
        End If


    End Sub

    Private Sub txtIzvorNab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzvorNab.Validated

        MojArtikl.IzvorNab = txtIzvorNab.Text
        ' Any value other than "0" or "1", blank included, is forced to "1" and written back to
        ' the box, so the box and the object always agree.
        If MojArtikl.IzvorNab <> "0" AndAlso MojArtikl.IzvorNab <> "1" Then
            MojArtikl.IzvorNab = "1"
        End If
        txtIzvorNab.Text = MojArtikl.IzvorNab
    End Sub

    Private Sub chkBlokadaPop_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBlokadaPop.Validated

        If chkBlokadaPop.Checked Then MojArtikl.BlokadaPopust = "D" Else MojArtikl.BlokadaPopust = "N"

    End Sub

    Private Sub txtPatMan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatMan.Validated
        MojArtikl.Sifra_Pat_Man = txtPatMan.Text
        ' Blanking the code clears the displayed name. A non-blank code leaves the label as it is
        ' in this handler.
        If MojArtikl.Sifra_Pat_Man = "" Then
            lblImePatMan.Text = ""
        End If
    End Sub

    Private Sub txtPatRef_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatRef.Validated
        MojArtikl.Sifra_Pat_Ref = txtPatRef.Text
        If MojArtikl.Sifra_Pat_Ref = "" Then
            lblImePatRef.Text = ""
        End If
    End Sub

    Private Sub txtTipEtik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipEtik.Validated

        MojArtikl.TipEtiketa = txtTipEtik.Text
    End Sub

    Private Sub txtSirina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSirina.Validated

        MojArtikl.ASirina = txtSirina.Text
        ' Each of the three dimension handlers recomputes the displayed volume straight after
        ' storing its own value.
        PresmPrikVolumen()
    End Sub

    Private Sub txtVisina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVisina.Validated

        MojArtikl.AVisina = txtVisina.Text
        PresmPrikVolumen()
    End Sub

    Private Sub txtDolzina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDolzina.Validated

        MojArtikl.ADolzina = txtDolzina.Text
        PresmPrikVolumen()
    End Sub
    Private Sub PresmPrikVolumen()
        Dim iMera As Decimal
        iMera = PresmVolumen()
        lblDodVolumen.Text = iMera.ToString
    End Sub
    Private Function PresmVolumen() As Decimal
        ' The volume is taken from the three text boxes, not from MojArtikl, then divided by 1000
        ' and rounded to 4 decimals: 10 × 20 × 30 = 6000 gives 6.
        Return Math.Round((Konv.ObjVoDec(txtSirina.Text) * Konv.ObjVoDec(txtVisina.Text) * Konv.ObjVoDec(txtDolzina.Text)) / 1000D, 4)
    End Function
    Private Sub txtPodTipUsl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodTipUsl.Validated

        MojArtikl.PodTipUsl = txtPodTipUsl.Text
    End Sub

    Private Sub txtKolicZaNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolicZaNar.Validated

        ' The order quantity is stored as an integer via Konv.ObjVoInt.
        MojArtikl.MultiFaktorNar = Konv.ObjVoInt(txtKolicZaNar.Text)
    End Sub
    Private Sub txtDatArtPoc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatArtPoc.Validated
        ' The date handlers store each control's Value directly, without any check of start
        ' against end.
        MojArtikl.Datum_Art_Poc = txtDatArtPoc.Value
    End Sub
    Private Sub txtDatArtKr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatArtKr.Validated
        MojArtikl.Datum_Art_Kr = txtDatArtKr.Value
    End Sub
    Private Sub txtDatArtmozenarPoc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatArtMozeNarPoc.Validated
        MojArtikl.Datum_Art_MozeNar_Poc = txtDatArtMozeNarPoc.Value
    End Sub
    Private Sub txtDatArtMozenarKr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatArtMozeNarKr.Validated
        MojArtikl.Datum_Art_MozeNar_Kr = txtDatArtMozeNarKr.Value
    End Sub
    Private Sub txtDatArtmozepriemPoc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatArtMozePriemPoc.Validated
        MojArtikl.Datum_Art_MozePriem_Poc = txtDatArtMozePriemPoc.Value
    End Sub
    Private Sub txtDatArtMozePriemKr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatArtMozePriemKr.Validated
        MojArtikl.Datum_Art_MozePriem_Kr = txtDatArtMozePriemKr.Value
    End Sub
    Private Sub chkStatusArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkStatusArt.Validated
        If chkStatusArt.Checked Then
            MojArtikl.StatusArt = "D"
        Else
            MojArtikl.StatusArt = "N"
        End If
    End Sub

    Private Sub chkSezonski_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSezonski.Validated
        If chkSezonski.Checked Then
            MojArtikl.Sezonski = "D"
        Else
            MojArtikl.Sezonski = "N"
        End If
    End Sub

    Private Sub chkPromotiven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPromotiven.Validated
        If chkPromotiven.Checked Then
            MojArtikl.Promotiven = "D"
        Else
            MojArtikl.Promotiven = "N"
        End If

    End Sub

    Private Sub chkSeVodiNaZal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSeVodiNaZal.Validated
        If chkSeVodiNaZal.Checked Then
            MojArtikl.SeVodiNaZaliha = "D"
        Else
            MojArtikl.SeVodiNaZaliha = "N"
        End If
    End Sub

    Private Sub dmNab()
        ' ovaa procedura zema fakturna i goteclna 
        ' pres gotovcena ja presmetuva nab i staivja 
        ' ja vo txtPresmNabCena.Text
        Dim FakturnaCena As Decimal
        ' NabavnaC first holds the discount percentage read from txtGotcena, then the computed
        ' price.
        Dim NabavnaC As Decimal

        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt Then Exit Sub

        FakturnaCena = Konv.TxtVoDec(txtFakturna.Text)
        NabavnaC = Konv.TxtVoDec(txtGotcena.Text)
        ' A percentage below 0 or above 100 is reset to 0 in both the box and the object, so the
        ' price equals the invoice price. An invoice price of 200 with 150% therefore gives 200.
        If NabavnaC < 0 OrElse NabavnaC > 100 Then
            NabavnaC = 0
            MojArtikl.Gotcena = NabavnaC
            txtGotcena.Text = "0"
        End If
        ' Invoice price less the percentage: 200 with 15 gives 200 × 0.85 = 170.
        NabavnaC = FakturnaCena * (1 - NabavnaC / 100)
        txtPresmNabCena.Text = NabavnaC.ToString("0.####")
        ' The price is formatted to at most 4 decimals and parsed back, so the object holds
        ' exactly the value that is shown.
        MojArtikl.Nabavna = Konv.TxtVoDec(txtPresmNabCena.Text)
    End Sub

    Private Sub cmdKomercUsl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKomercUsl.Click
        ' A supplier code that is not a positive integer stops here with a message, before the
        ' saved-changes check.
        If Konv.ObjVoInt(txtSifKom.Text.Trim) <= 0 Then
            Msg.Kazi("ne-e-vnesen-dob")
            Exit Sub
        End If

        If Not ProverkaRelevIzmeni() Then Exit Sub
        Dim ObrSMNabC As New ObrSMCenDob(AktMoznost, txtSifKom.Text.Trim)
        ObrSMNabC.ShowDialog()
    End Sub

    Private Sub cmdProdC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProdC.Click
        If Not ProverkaRelevIzmeni() Then Exit Sub
        ' Both price forms open non-modally as MDI children of modPrv.oForm, so this handler
        ' returns without waiting for them.
        If TekParam.DM5 = "D" Then
            Dim ObrSMNabC As New ObrSMCenArtProdTab(AktMoznost, txtSifra.Text.Trim)
            ObrSMNabC.MdiParent = modPrv.oForm
            ObrSMNabC.Show()
        Else
            Dim ObrSMNabC2 As New ObrSMCenArtProdGen(AktMoznost, txtSifra.Text.Trim)
            ObrSMNabC2.MdiParent = modPrv.oForm
            ObrSMNabC2.Show()

        End If
    End Sub
    Private Sub cmdNabC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNabC.Click
        If Not ProverkaRelevIzmeni() Then Exit Sub
        Dim ObrSMNabC As New ObrSMCenArtNab(AktMoznost, txtSifra.Text.Trim)
        Dim prk As Greski
        'naum ako se promena izvorot, toa uste ne se snimil
        ObrSMNabC.ShowDialog()
        Dim ArtVoDM5 As New BazaArtikl
        With ArtVoDM5
            ' The item is read again from the database into a separate BazaArtikl so that price
            ' changes made in the dialog are picked up. If the read fails, the object and the
            ' boxes keep their old prices.
            If .Podigni(MojArtikl.Sifra_Art, PodigniOpcii.Postoecki, prk) Then
                MojArtikl.Fakturna = .Fakturna
                MojArtikl.Gotcena = .Gotcena
                MojArtikl.Nabavna = .Nabavna
                txtFakturna.Text = MojArtikl.Fakturna.ToString("0.###")
                txtGotcena.Text = MojArtikl.Gotcena.ToString("0.###")
                txtPresmNabCena.Text = MojArtikl.Nabavna.ToString("0.####")
            End If
        End With
    End Sub

    Private Sub cmdIstorNabC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIstorNabC.Click

        Try
            ' Both date arguments are today, so the history covers only the current day.
            IzvDM5.PreglEffNabCeni("G", txtSifra.Text, True, Date.Today, Date.Today, "")

        Catch exc As Exception
            MsgBox(exc.Message)

        End Try

    End Sub
    Private Function ProverkaRelevIzmeni() As Boolean
        'Ovaa funkcija vrakja false ako nesto od osnovnite 
        'ne e backupirano tuka se susreduvat situacii 
        'koga se dava merka option buton a ja nema sifrata
        'MojArtikl - vo slucaj da nema sifra, dava objekt vo nedefinirana sostojba
        If MojArtikl.SostObj = SostDataObj.DefiniranNov Then
            Msg.Kazi("prvo-potvrdi-vnes-art")
            Return False
        End If

        If MojArtikl.SostObj = SostDataObj.DefiniranOdBaza Then
            ' For a loaded item, a change to Kto, Specena, Broj_PresmGrupa or Sifra_Tar since the
            ' bOrig* values were taken blocks the price forms until the item is saved again.
            If MojArtikl.Kto <> bOrigKto OrElse _
                MojArtikl.Specena <> bOrigSpeCena OrElse _
                MojArtikl.Broj_PresmGrupa <> bOrigPresmGrupa OrElse _
                MojArtikl.Sifra_Tar <> bOrigSifra_Tar Then
                Msg.Kazi("prvo-potvrdi-izm-art")
                Return False
            End If
        End If
        Return True

    End Function


    Private Sub txtDeklArt_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDeklArt.Enter
        ' Setting SelectionLength to 0 on entry means the existing declaration text is not
        ' highlighted, so typing does not overwrite it.
        txtDeklArt.SelectionLength = 0
    End Sub

    Private Sub txtImeArt2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeArt2.Enter
        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt Then Exit Sub
        If txtImeArt2.Text <> "" Then Exit Sub
        ' The short name is filled in only when its box is empty, the mode applies, and the
        ' trimmed full name fits within MaxSirKratkoImeDM. A longer name leaves the box blank
        ' rather than cutting it.
        If txtIme.Text.Trim.Length > MaxSirKratkoImeDM Then Exit Sub

        txtImeArt2.Text = AdjSirKratkoIme(txtIme.Text)

    End Sub

    Private Sub txtPresmGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPresmGrupa.Validated
        MojArtikl.Broj_PresmGrupa = Konv.ObjVoInt(txtPresmGrupa.Text)
    End Sub

    Private Function AdjSirKratkoIme(ByVal wIme As String) As String
        ' Keeps the first MaxSirKratkoImeDM characters: with a limit of 5, "Kafe Bar" gives "Kafe
        ' ".
        If wIme.Length > MaxSirKratkoImeDM Then
            Return wIme.Substring(0, MaxSirKratkoImeDM)

        Else
            Return wIme
        End If
    End Function


End Class
