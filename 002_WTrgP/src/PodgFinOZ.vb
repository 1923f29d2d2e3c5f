
''' <summary>
''' A report-parameter form that serves three report variants, chosen by the string held in sKojIzv:
''' "AnalOdob", "OZArt", and any other value, which takes the same path as "PecFinOdob".
''' NacrtajEkran lays out only the fields for the chosen variant. DrugoLoad and NaknPoPotv put focus
''' on that variant's first field. IzvrsiPrikaz reads the fields and calls the matching IzvMater
''' routine. For the two document-based variants, the report runs once per document number in a
''' from–to range and checks SakaPrekin after each document.
''' </summary>
Public Class PodgFinOZ
    Inherits WTrgP.PodgOpst
    ''' <summary>
    ''' One error provider is shared by the org-unit, document-code and IstTek fields. NacrtajEkran
    ''' binds it to this form before any field is laid out.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblSifraDok, lblImeDok As New Label
    Private WithEvents txtSifraDok As New WTrgP.TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
    Private lblBrDok As New Label
    Private WithEvents txtBrDok As New WTrgP.NumTextBox(WTrgP.NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New WTrgP.NumTextBox(WTrgP.NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblOd, lblDo As New Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' When checked, IzvrsiPrikaz leaves sOd and sDo as Nothing, so the analytic report gets no
    ''' date bounds. Changing either date clears it.
    ''' </summary>
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblKom, lblImeKom As New Label
    ''' <summary>
    ''' The customer, region and txtPat code fields get Nothing instead of the shared error
    ''' provider.
    ''' </summary>
    Private WithEvents txtKom As New WTrgP.TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblRegion, lblImeRegion As New Label
    Private WithEvents txtRegion As New WTrgP.TugaSifra("Gregion", 4, lblImeRegion, Nothing, True)
    Private lblStavki As New Label
    Private WithEvents chStavki As New OpstCheckBox
    Private lblPresmDDV As New Label
    Private WithEvents chPresmDDV As New OpstCheckBox
    Private lblPatnik, lblImePat As New Label
    Private WithEvents txtPat As New WTrgP.TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblIstTek As New Label
    ''' <summary>
    ''' DrugoLoad sets it to "I", so the analytic report always starts with that value.
    ''' </summary>
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label
    ''' <summary>
    ''' Selects the report variant. It must be set through KojIzv before the screen is drawn,
    ''' because NacrtajEkran, DrugoLoad and IzvrsiPrikaz all branch on it.
    ''' </summary>
    Private sKojIzv As String


    Public Sub New( _
         ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Maps the variant to its report title. A value that matches none of the three strings returns
    ''' Nothing.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "PecFinOdob" Then Return "PE^ATEWE NA FINANSISKI ODOBRENIJA"
        If sKojIzv = "AnalOdob" Then Return "ANALITIKA NA ODOBRENIJA"
        If sKojIzv = "OZArt" Then Return "PE^ATEWE NA ODOBRENIJA/ZADOL@ENIJA PO ARTIKLI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-kalk", 550, tekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)


        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.1)

        ' The analytic variant asks for dates, customer, region, txtPat and IstTek instead of a
        ' document. The other two variants share org unit, document code and a number range, and
        ' only the default variant adds region.
        If sKojIzv = "AnalOdob" Then
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            ' txtDo goes in with lblOd rather than a label of its own.
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            DodPoleMe("prazen", 9, lblch, chSite)
            DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleOpisMe("m-region", 4, lblRegion, txtRegion, lblImeRegion, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 4, lblPatnik, txtPat, lblImePat, 10)
            DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
            DodPoleMe("prazen", 11, lblStavki, chStavki)

        Else
            If sKojIzv = "OZArt" Then
                DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
                DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
                DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
                DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
            Else
                DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
                DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
                DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
                DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
                DodPoleOpisMe("m-region", 4, lblRegion, txtRegion, lblImeRegion, 10)
            End If
        End If

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()


        ' Focus goes to the first field drawn for the variant, matching the branch in
        ' NacrtajEkran.
        If sKojIzv = "AnalOdob" Then
            Me.ActiveControl = txtOd
        Else
            Me.ActiveControl = txtOrgEd
        End If

        txtOd.Value = DatVre.PrvDatumGod(Now())
        chSite.Text = resTek.GetStrRob("p-check")
        chStavki.Text = resTek.GetStrRob("p-stavki")
        ' Starts checked, so lStavki in IzvrsiPrikaz stays Da unless the user unticks it.
        chStavki.CheckState = CheckState.Checked
        chPresmDDV.Text = resTek.GetStrRob("mp-presm-danok")
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        txtIstTek.Text = "I"
    End Sub

    ''' <summary>
    ''' After a confirmation, focus returns to the same first field that DrugoLoad chose.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If sKojIzv = "AnalOdob" Then
            Me.ActiveControl = txtOd
        Else
            Me.ActiveControl = txtOrgEd
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.7)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        ' BrRec is the number of consecutive document numbers to print.
        Dim i, BrRec As Integer
        Dim sOd, sDo, sBroj As String
        Dim btest As Boolean = True
        Dim greska As Greski
        Dim greskapriizveduvanje As Boolean

        ' Both flags start as Da and drop to Ne only when their checkbox is unticked.
        Dim lStavki As DaNe = DaNe.Da
        Dim lDDV As DaNe = DaNe.Da
        If Not chSite.Checked Then
            sOd = txtOd.Value.ToString
        End If
        If Not chSite.Checked Then
            sDo = txtDo.Value.ToString
        End If
        If Not chStavki.Checked Then
            lStavki = DaNe.Ne
        End If
        If Not chPresmDDV.Checked Then
            lDDV = DaNe.Ne
        End If

        If sKojIzv = "AnalOdob" Then

            ' Empty code fields pass through as empty strings. The only check this branch makes is
            ' chSite for the dates.
            IzvMater.AnalFinOdob(KadeIzv, txtKom.Text, sOd, sDo, lStavki, txtRegion.Text, txtPat.Text, txtIstTek.Text)

        ElseIf sKojIzv = "OZArt" Then
            ' Org unit, document code and starting number are all required. If any is blank, a
            ' message is shown and nothing runs.
            If txtOrgEd.Text = "" OrElse txtSifraDok.Text = "" OrElse txtBrDok.Text = "" Then
                If Not greskapriizveduvanje Then
                    Msg.Por("MoraOrgSifBrDok")
                End If
                Exit Sub
            Else
                If txtBrDokDo.Text.Trim = "" Then
                    BrRec = 1
                Else
                    ' The range is inclusive. For example, from 100 to 104 gives 104 - 100 + 1 = 5
                    ' documents, and a blank "to" gives 1.
                    BrRec = Konv.TxtVoInt(txtBrDokDo.Text.Trim) - Konv.TxtVoInt(txtBrDok.Text.Trim) + 1
                End If
                ' The flag is True only when more than one document will be processed.
                If BrRec > 1 Then
                    greskapriizveduvanje = True
                Else
                    greskapriizveduvanje = False
                End If
                ' A range of 50 or more documents asks for confirmation with Ne as the default.
                ' Declining leaves btest False, so the loop never runs.
                If BrRec >= 50 Then
                    btest = Msg.Norrelor("p-brdok", DaNe.Ne)
                End If
                If bTest Then
                    For i = 0 To BrRec - 1
                        ' The document number is the start plus the offset, so a start of 100
                        ' yields 100, 101 and so on.
                        sBroj = Convert.ToString(Konv.TxtVoInt(txtBrDok.Text.Trim) + i)

                        ' A fresh BazaDokr gets the three key values for each number. SostObj is
                        ' then tested for DefiniranOdBaza.
                        Dim BazaTD As New BazaDokr
                        BazaTD.Sifra_oe = txtOrgEd.Text
                        BazaTD.Sifra_dok = txtSifraDok.Text
                        BazaTD.Broj_dok = sBroj


                        Dim sDob As String
                        Dim bMozeDaFin As Boolean = False
                        ' The document is printed only if its customer code is not blank and that
                        ' customer loads as an existing BazaKomint. Otherwise it is skipped
                        ' without a message.
                        If BazaTD.SostObj = SostDataObj.DefiniranOdBaza Then
                            sDob = BazaTD.Sifra_Kup

                            If Not sDob = "" Then
                                Dim AKup As New BazaKomint
                                If AKup.Podigni(sDob, PodigniOpcii.Postoecki, greska) Then
                                    bMozeDaFin = True
                                End If
                            End If
                        Else
                            ' A document that is not defined stops the whole range at that number,
                            ' after naming it in the message.
                            Msg.Por("doknepos", txtOrgEd.Text + "-" + txtSifraDok.Text + "\" + sBroj)
                            Exit Sub
                        End If

                        If bMozeDaFin Then

                            IzvMater.OdobZadolPoArt(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, sBroj, DaNe.Nisto)
                        End If
                        ' Polled after every document, so a cancel takes effect between documents
                        ' rather than in the middle of one.
                        If SakaPrekin() Then Exit For
                    Next
                End If
            End If

        Else
            ' The default variant uses the same required fields, inclusive range and 50-document
            ' confirmation as the OZArt branch.
            If txtOrgEd.Text = "" OrElse txtSifraDok.Text = "" OrElse txtBrDok.Text = "" Then
                If Not greskapriizveduvanje Then
                    Msg.Por("MoraOrgSifBrDok")
                End If
                Exit Sub
            Else
                If txtBrDokDo.Text.Trim = "" Then
                    BrRec = 1
                Else
                    BrRec = Konv.TxtVoInt(txtBrDokDo.Text.Trim) - Konv.TxtVoInt(txtBrDok.Text.Trim) + 1
                End If
                If BrRec > 1 Then
                    greskapriizveduvanje = True
                Else
                    greskapriizveduvanje = False
                End If
                If BrRec >= 50 Then
                    btest = Msg.Norrelor("p-brdok", DaNe.Ne)
                End If
                If bTest Then
                    For i = 0 To BrRec - 1
                        sBroj = Convert.ToString(Konv.TxtVoInt(txtBrDok.Text.Trim) + i)
                        ' Each call receives the multi-document flag, so it can tell a single
                        ' document from a range. It does not check customer or document existence
                        ' first.
                        IzvMater.FinOdobrenie(KadeIzv, txtOrgEd.Text, txtSifraDok.Text, sBroj, greskapriizveduvanje, 1)
                        If SakaPrekin() Then Exit For
                    Next
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Editing either date clears chSite, so the typed range is actually sent to the report.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Returns the left-menu option keys. The empty strings keep their places between the keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim pom As String() = _
                {"", _
                "a-vnes_finodb", _
                 "a-pec_finodb", _
                 "a-anal_finodb", _
                 "", _
                 "a-stadokrodobr"}
        Return pom

    End Function
    ''' <summary>
    ''' Must be assigned before the form draws its screen, since every variant-dependent method
    ''' reads sKojIzv.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

End Class
