' Edits one financial approval document that is bound to a BazaFinDok object. Each header field's
' Validated handler copies its value into the object, and the object's DodeliOdObj event pushes a
' loaded or reset document back into the fields and refills the item grid from its StaOdobr array.
' NacrtajEkran builds the layout and the grid, DrugoLoad then adjusts positions and hides the
' foreign-currency fields, and OdPocetok resets the object before each new entry. Validating the
' document type reads the type's flags to choose the sign, the party label and the domestic or
' foreign layout. State shared across handlers includes the sign iZnak, the grid total
' decVkIznStav, the last validated field in TekCtrl, and whether focus is in the grid.
Option Strict Off
Option Explicit On

Imports WTrgP.SrvKonfObj
Imports WTrgP.modPrv
Imports System.Math

Public Class MaskFinOdobr
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Read once from the parameters when the form is created. The value "D" makes the customer
    ''' code's Validated handler copy the customer's sales code into txtSifPat.
    ''' </summary>
    Public KomercOdKom As String = TekParam.ZemiStr("komerc_od_kom")

    Private WithEvents txtBrDok As New NumTextBox(True)

    ''' <summary>
    ''' True while focus is in the grid's ok column, because Pole_Enter1 sets it there. It becomes
    ''' false as soon as any header field is entered, through Pole_Enter. It decides where F6 and
    ''' Alt+T/Alt+D move focus, and whether preview navigation is allowed.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Private GreskaProv As New ErrorProvider
    'indikator za ne/uspesna provera.


    Private WithEvents lstStavki As NasLstEd
    ''' <summary>
    ''' These boxes, together with CtrlOk and DatDosp, are the editors handed to
    ''' lstStavki.DodajKolona for the grid's columns. They are also added directly to the form's
    ''' Controls.
    ''' </summary>
    Private WithEvents DatDok As New OpstTextBox
    Private WithEvents BrDok As New OpstTextBox
    Private WithEvents IznDok As New OpstTextBox
    Private WithEvents IznZatv As New OpstTextBox

    ''''forma

    Private lblSifOE As New Label
    Private lblImeOrg As New Label
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private lblBrDok As New Label
    Private lblExtBrDok As New Label
    Private lblBrNal As New Label
    Private lblDrNal As New Label
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private lblPatnik As New Label
    Private lblImePatnik As New Label
    Private lblSifKom As New Label
    Private lblImeKom As New Label
    Private lblDatDok As New Label
    Private lblRok As New Label
    Private lblIznos As New Label
    Private lblDatDosp As New Label
    Private lblOpis As New Label
    Private lblDDV1 As New Label
    Private lblDDV2 As New Label
    Private lblNeodanocen As New Label
    Private lblOsnovica As New Label
    Private lblOsn1 As New Label
    Private lblOsn2 As New Label
    Private lblND As New Label

    Private lblSlobText As New Label
    ''' <summary>
    ''' Has two placements set by SlobTekstLok: compact next to the header, or expanded over the
    ''' form while it has focus. SlobTekstRasiren records which placement is currently shown.
    ''' </summary>
    Private WithEvents SlobTekst As New OpstTextMultBox("D")

    Private lblKtoKontra As New Label
    Private lblImeKtoKontra As New Label
    ''' <summary>
    ''' Its value only travels between this box and the object's Kto_Kontra: DodeliOdObj fills it
    ''' and its Validated handler writes it back.
    ''' </summary>
    Private WithEvents txtKtoKontra As New TugaSifra("Anal", 10, lblImeKtoKontra, Nothing)

    Private lblTipN As New Label
    Private lblTipNal As New Label
    Public SlobTekstRasiren As Boolean

    ''''DEVIZNA

    Private lblSifVal As New Label
    Private lblImeVal As New Label
    Private lblKurs As New Label
    Private lblIznDen As New Label
    Private lblNeZatvZb As New Label
    Private lblNeZatvIzn As New Label
    Private grboxOsn As New GroupBox
    Private grboxDrPod As New GroupBox

    Private sPoraka As String = ""

    ''' <summary>
    ''' Either +1 or -1, taken from the document type's plus/minus flag in txtSifDok_Validated. With
    ''' -1, the amount and both tax fields are forced negative when validated, so 250 becomes -250.
    ''' </summary>
    Private iZnak As Integer = 1
    ''' <summary>
    ''' Order number taken from the object when the document type is validated. DodeliOdObj shows it
    ''' whenever the object's own Broj_Nal is 0.
    ''' </summary>
    Private iBrNal As Integer
    Private MojStavkiZatv() As WTrgP.FinZatv
    Private MoiStavOdobr() As StaFinOdobr
    ''' <summary>
    ''' Total of the grid's open amounts as computed by PresmZbirSt, sign-aligned with the document
    ''' amount. txtExtBrDok_Validated only searches the grid while this total is 0.
    ''' </summary>
    Private decVkIznStav As Decimal
    Private decPrethSost As Decimal
    ''' <summary>
    ''' The amount as it stood when txtIznos got focus. txtIznos_Validated uses it to detect a sign
    ''' change and to restore the old value.
    ''' </summary>
    Private PrethIznDok As Decimal
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtSifKom As New TugaSifra("Komint", 6, lblImeKom, GreskaProv)
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, GreskaProv)
    Private WithEvents txtBrNal As New NumTextBox(True)
    Private WithEvents CtrlOk As New OpstTextBox
    Private WithEvents txtRok As New NumTextBox(True)
    Private DatDosp As New OpstTextBox
    Private WithEvents txtDatDok As New DatumTextBox
    Private WithEvents txtDatDosp As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtSifVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv)
    Private WithEvents txtKurs As New NumTextBox(HorizontalAlignment.Right, "+0")
    Private WithEvents txtIznos As New NumTextBox
    Private WithEvents txtDDV1 As New NumTextBox
    Private WithEvents txtDDV2 As New NumTextBox
    Private WithEvents txtBezDanok As New NumTextBox
    Private WithEvents txtIznDenZaDevDok As New NumTextBox

    Private WithEvents txtSifPat As New TugaSifra("Patnici", 3, lblImePatnik, Nothing)
    Private WithEvents txtExtBrDok As New StrTextBox(25, "", True, GreskaProv)
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtOpis As New StrTextBox(40, "", True, GreskaProv)
    Private lblZbirStavki As New Label
    Private bGledajStavki As Boolean = False
    Private WithEvents chkZatvEdnaOE As New OpstCheckBox
    Private bBeseIznos As Decimal

    Private WithEvents MojFinDok As BazaFinDok

    Private WithEvents MeniKomint As New ContextMenu
    ''' <summary>
    ''' Each field's value at its Enter event, compared on Validated to tell whether the user
    ''' changed it. StOE and StTipDok are different: they refill an empty OE or document type field
    ''' after a reset.
    ''' </summary>
    Private StKto As String
    Private StVal As String
    Private StKom As String
    Private StOE As String
    Private StTipDok As String

    ''' <summary>
    ''' Key of the last header field validated, such as "komint", "konto" or "izn". When F6 is
    ''' pressed in the grid, this key decides which field gets focus back.
    ''' </summary>
    Private TekCtrl As String
    ''' <summary>
    ''' Set by F6 and cleared when txtIznos is entered. While it is set, validating the amount does
    ''' not jump focus to the account field.
    ''' </summary>
    Private bSoF6 As Boolean

    ''' <summary>
    ''' MojFinDok is assigned after the base constructor and InitializeComponent. Through
    ''' WithEvents, that assignment is what attaches the DodeliOdObj handler.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaFinDok, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)
        InitializeComponent()
        MojFinDok = LokObj
    End Sub

    '******************************************************************************************************
    Protected Overrides Sub NacrtajEkran()
        ' The base-class helpers place each field after the ones before it, so the order of the
        ' calls below is the on-screen order. The grid is placed 30 pixels below txtOpis, so
        ' txtOpis must already be laid out.
        Dim FinDopolPol As New ToolTip
        Dim FontOsn As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim FontRed As New System.Drawing.Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me 'Zosto se security vo pitanje, znaci ne e vo ramkite na Me ja zema forma.

        OpstiPodatociForma("meni-findok", 590, TekProm.fontTekNum, 9, 848)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ''''''''''''''''''''''''''''''''''''''''''''''
        '''NOV GROUPBOX''''
        ''''''''''''''''''''''''''''''''''''''''''''''
        NovGroup(grboxOsn)
        ' Each DodPoleOpis row shows a code box followed by a label that receives the looked-up
        ' name, and the TugaSifra box writes into that label.
        DodPoleOpis("m-SifOE", 3, lblSifOE, txtSifOE, lblImeOrg, 30)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPole("m-brdok", 6, lblBrDok, txtBrDok)
        DodPoleDesno("m-brnal", 6, lblBrNal, txtBrNal)
        ' The tooltip advertises the F11 shortcut that txtBrNal_KeyDown handles.
        FinDopolPol.SetToolTip(txtBrNal, "F11 za vnes na nov nalog")
        ' The order type caption and value sit to the right of the order number; DrugoLoad later
        ' moves them next to the box.
        DodPoleDesnoTxt(1, 3, lblBrNal, lblTipN)
        DodPoleDesnoTxt(2, 3, lblBrNal, lblTipNal)

        ZavrsiGroup(600)

        ''''''''''''''''''''''''''''''''''''''''''''''
        '''NOV GROUPBOX''''
        ''''''''''''''''''''''''''''''''''''''''''''''
        NovGroup(grboxDrPod)
        DodPoleOpis("komint", 6, lblSifKom, txtSifKom, lblImeKom, 30)
        DodPole("m-extbrdok", 25, lblExtBrDok, txtExtBrDok)
        DodPole("m-datdok", 10, lblDatDok, txtDatDok)
        ' The caption for the sales-code field comes from an alternative name lookup rather than a
        ' resource key.
        DodPoleDesnoOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 3, lblPatnik, txtSifPat, lblImePatnik, 10)
        DodPole("m-rok", 3, lblRok, txtRok)
        DodPoleDesno("m-datdosp", 10, lblDatDosp, txtDatDosp)

        ZavrsiGroup(600)

        ''''''''''''''''''''''''''''''''''''''''''''''
        '''NOV GROUPBOX''''
        ''''''''''''''''''''''''''''''''''''''''''''''
        NovBezGroup()
        NadoluTekMe(0.1)


        DodPoleMe("m-iznos", 7, lblIznos, txtIznos)
        DodPoleMeDesno("m-kurs", 7, lblKurs, txtKurs)
        DodPoleMeDesno("m-iznos", 7, lblIznDen, txtIznDenZaDevDok)
        ' Each tax row pairs a tax-amount box with a right-aligned label showing its computed base
        ' (lblOsn1, lblOsn2, lblND). PresmOsnovici fills those labels.
        DodPoleMeDesnoTxt2Lbl(1, 8, lblIznos, txtDDV1, lblDDV1, "m-danok1", lblOsn1)
        DodPoleMeDesnoTxt2Lbl(2, 8, lblIznos, txtDDV2, lblDDV2, "m-danok2", lblOsn2)
        DodPoleMeDesnoTxt2Lbl(3, 8, lblIznos, txtBezDanok, lblNeodanocen, "m-bezdanok", lblND)
        lblOsn1.TextAlign = ContentAlignment.TopRight
        lblOsn2.TextAlign = ContentAlignment.TopRight
        lblND.TextAlign = ContentAlignment.TopRight

        ' The currency row stays hidden for domestic documents; PostDevizni shows it.
        DodPoleOpisMe("m-val", 3, lblSifVal, txtSifVal, lblImeVal, 10)

        NadoluTekMe(-1)

        DodLabelaMe("m-osnovica", lblOsnovica)
        DodPoleOpisMe("m-kto", 7, lblKto, txtKto, lblImeKto, 30)
        DodPoleMeDesnoTxt(1, 14, lblKto, lblNeZatvZb)

        DodPoleMe("m-opis", 30, lblOpis, txtOpis)
        DodPoleMeDesnoTxt(1, 8, lblOpis, lblNeZatvIzn)

        ' The free-text box starts in its compact placement and only expands when it receives
        ' focus.
        SlobTekstLok(False)
        Me.Controls.Add(SlobTekst)

        ' OE, document type and document number are marked as key parts. OdPocetok likewise
        ' redisplays the document only when all three of them are filled.
        txtSifOE.DelOdKluc = True
        txtSifDok.DelOdKluc = True
        txtBrDok.DelOdKluc = True


        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        lstStavki = New NasLstEd(resTek.GetStrRob("m-stavzazatv"), 5, txtOpis.Top + 30, 670, 114, Nothing, True, FontOsn, FontRed)


        '''''''
        With lstStavki
            .PocniCrtanje()

            .DodajKolona("ok", "", CtrlOk, 20, False, Nothing) 'ok-kolonata sekogas e prva i za neja ne se zima zborot od resources tuku prazno.
            .DodajKolona("brdok", resTek.GetStrRob("m-brdok"), BrDok, 160, True, Nothing)

            .DodajKolona("datum", resTek.GetStrRob("datum"), DatDok, 70, True, Nothing)
            .DodajKolona("dosp", resTek.GetStrRob("m-datdosp"), DatDosp, 70, True, Nothing)
            .DodajKolona("izndok", resTek.GetStrRob("m-iznos"), IznDok, 90, True, Nothing)
            .DodajKolona("nezatv", resTek.GetStrRob("m-nezatvizn"), IznZatv, 100, True, Nothing)
            .DodajRedica() 'Praznata, prva linija.
            .ZavrsiCrtanje()
            ' Registers OdiVoNovRed as the grid's row callback, so the open total is refreshed
            ' through it.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Handlers are attached before Pocni puts the cursor into the grid, so CtrlOk's Enter
            ' already runs Pole_Enter1 and sets bGridAktiven.
            DodajHandleri()
            .Pocni() 'Iscrta red vo grid-ot i miska ja stava vo gridot.
        End With

        ''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''' DODAVANJE POLINJA
        ''''''''''''''''''''''''''''''''''''''''''''''''''
        CtrlOk.MaxLength = 1

        ' The cell editors are children of the form itself, not of the grid.
        Me.Controls.AddRange(New Control() {lstStavki, CtrlOk, BrDok, DatDok, IznDok, IznZatv})

        ' The one-OE closing checkbox exists on screen only when the parameter is "D". DrugoLoad
        ' sets its initial state from the same parameter.
        If TekParam.ZatvFinEdnaOE = "D" Then
            With chkZatvEdnaOE
                .Location = New Point(625, 50)
                .Size = New Size(180, 35)
                .TabStop = False
                .Text = resTek.GetStrRob("m-zatvednaoe")
            End With
            Me.Controls.Add(chkZatvEdnaOE)
        End If

    End Sub

    ''' <summary>
    ''' Every header field shares Pole_Enter, which clears bGridAktiven. Only CtrlOk gets
    ''' Pole_Enter1, which sets it. A header field left out of this list leaves bGridAktiven at its
    ''' previous value when entered.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrNal.Enter, AddressOf Pole_Enter
        AddHandler txtSifKom.Enter, AddressOf Pole_Enter
        AddHandler txtExtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtRok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDosp.Enter, AddressOf Pole_Enter
        AddHandler txtIznos.Enter, AddressOf Pole_Enter
        AddHandler txtDDV1.Enter, AddressOf Pole_Enter
        AddHandler txtDDV2.Enter, AddressOf Pole_Enter
        AddHandler txtBezDanok.Enter, AddressOf Pole_Enter
        AddHandler txtKto.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtKurs.Enter, AddressOf Pole_Enter
        AddHandler txtIznDenZaDevDok.Enter, AddressOf Pole_Enter
        AddHandler txtSifVal.Enter, AddressOf Pole_Enter
        AddHandler SlobTekst.Enter, AddressOf Pole_Enter
        AddHandler CtrlOk.Enter, AddressOf Pole_Enter1

    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is blocked while focus is in the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        End If
        Return True
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False

    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)

        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Row-change callback for the grid. It refreshes the open total and always allows the move.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        PresmZbirSt()
        Return True

    End Function


    ''' <summary>
    ''' Sums the "nezatv" column over all grid rows, flipping the sign of any row that is opposite
    ''' to the document amount. It then shows amount minus that total beside the description. For
    ''' amount 100 with rows -30 and 20, the total is 30 + 20 = 50 and the label shows 50. A zero
    ''' amount flips nothing, so the rows are summed as they stand.
    ''' </summary>
    Private Sub PresmZbirSt()
        Dim i As Integer
        Dim decIznDok As Decimal = TxtVoDec(txtIznos.Text)
        Dim brojstavki As Integer = lstStavki.BrojNaRedici
        Dim decNegIzn As Decimal
        Dim decVkupno As Decimal = 0
        ' Grid rows are addressed from 1.
        For i = 1 To brojstavki
            decNegIzn = TxtVoDec(lstStavki.Pole("nezatv", i))
            If (decNegIzn < 0 And decIznDok > 0) Or (decNegIzn > 0 And decIznDok < 0) Then
                decVkupno = decVkupno + decNegIzn * -1
            Else
                decVkupno = decVkupno + decNegIzn
            End If
        Next
        decVkIznStav = decVkupno

        lblNeZatvIzn.Text = (decIznDok - decVkIznStav).ToString

    End Sub

    ''' <summary>
    ''' Runs after the form is drawn. It moves the order number and type labels, places both
    ''' open-amount labels to the right of txtOpis, and hides the rate and domestic-amount fields
    ''' until PostDevizni decides the layout.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        ImaKopcePotvrda = False


        Me.ActiveControl = txtSifOE

        txtBrNal.Left = txtBrNal.Left - 10

        txtBrNal.BringToFront()


        With lblTipN
            .Text = resTek.GetStrRob("m-tip")
            ' The type caption sits 5 pixels right of the order number box, and the type value 1
            ' pixel after the caption.
            .Left = txtBrNal.Left + txtBrNal.Width + 5
            lblTipNal.Left = .Left + .Width + 1
        End With

        lblNeZatvZb.Left = txtOpis.Left + txtOpis.Width + 15
        lblNeZatvZb.Text = resTek.GetStrRob("m-iznzazatv")
        lblNeZatvIzn.Left = txtOpis.Left + txtOpis.Width + 15
        lblNeZatvIzn.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        CtrlOk.MozeReadOnly = False

        SrediDesnoMeniKomint()


        'gi sokrivame, a dole gi vrakjame devizni pod. i indikatorot vo prep.

        lblKurs.Visible = False
        txtKurs.Visible = False
        lblKurs.Width = 40

        lblKurs.Left = lblKurs.Left - 60

        txtKurs.Left = txtKurs.Left - 140

        txtIznDenZaDevDok.Visible = False
        lblIznDen.Visible = False
        txtIznDenZaDevDok.Left = txtIznDenZaDevDok.Left + 10
        txtIznDenZaDevDok.Width = txtIznDenZaDevDok.Width + 20

        lblIznDen.Left = lblIznDen.Left + 75
        lblIznDen.Width = lblIznDen.Width - 60

        ' Clearing the remembered OE and type means the first entry starts with those fields
        ' empty.
        StOE = ""
        StTipDok = ""

        ' The object's flag is assigned after Checked, so any toggle fired by setting Checked is
        ' overwritten. chkZatvEdnaOE_CheckedChanged flips the flag instead of reading Checked, so
        ' the box and the flag agree only because they start equal.
        If TekParam.ZatvFinEdnaOE = "D" Then
            chkZatvEdnaOE.Checked = True
            MojFinDok.ZatvFinEdnaOE = "D"
        Else
            chkZatvEdnaOE.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' The same four-item menu serves both the customer code box and the external number box. Each
    ''' item runs a report for the code currently in txtSifKom.
    ''' </summary>
    Private Sub SrediDesnoMeniKomint()
        With MeniKomint.MenuItems
            .Add(New MenuItem(resTek.GetStrRob("p-ios") & " " & resTek.GetStrRob("m-kupuvac"), AddressOf IosKup))
            .Add(New MenuItem(resTek.GetStrRob("p-ios") & " " & resTek.GetStrRob("m-dobavuvac"), AddressOf IosDob))
            .Add(New MenuItem(resTek.GetStrRob("p-kart") & " " & resTek.GetStrRob("m-kupuvac"), AddressOf KartKup))
            .Add(New MenuItem(resTek.GetStrRob("p-kart") & " " & resTek.GetStrRob("m-dobavuvac"), AddressOf KartDob))
        End With
        txtSifKom.ContextMenu = MeniKomint
        txtExtBrDok.ContextMenu = MeniKomint

    End Sub

    ''' <summary>
    ''' The four handlers call KartIOS with identical arguments except two: the fifth flag, which is
    ''' Da for the IOS items and Ne for the card items, and the customer or supplier side.
    ''' </summary>
    Private Sub IosKup(ByVal sender As Object, ByVal e As System.EventArgs)
        IzvFin.KartIOS("G", txtSifKom.Text.Trim, "", "", DaNe.Da, KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    Private Sub IosDob(ByVal sender As Object, ByVal e As System.EventArgs)
        IzvFin.KartIOS("G", txtSifKom.Text.Trim, "", "", DaNe.Da, KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    Private Sub KartKup(ByVal sender As Object, ByVal e As System.EventArgs)
        IzvFin.KartIOS("G", txtSifKom.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    Private Sub KartDob(ByVal sender As Object, ByVal e As System.EventArgs)
        IzvFin.KartIOS("G", txtSifKom.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    '************************************************************************************************************
    Protected Overrides Sub OdPocetok()
        MojFinDok.Odnovo()
        MojFinDok.OdKojaMaska = "OD"
        If txtSifOE.Text <> "" And txtSifDok.Text <> "" And txtBrDok.Text <> "" Then
            MojFinDok_DodeliOdObj(lblImeOrg.Text, lblImeDok.Text, lblImeKom.Text, lblImeKto.Text, "", "")
        End If

        If txtSifOE.Visible = True And txtSifOE.Enabled = True Then
            Me.ActiveControl = txtSifOE
        End If

        iZnak = 1
        lblNeZatvIzn.Text = ""

        lblTipNal.Text = ""

        PrethIznDok = 0
        TekCtrl = ""
        If txtSifDok.Text = "" Then txtSifDok.Text = StTipDok
    End Sub

    ''' <summary>
    ''' Fills every field from the object. The object raises this as an event, and OdPocetok also
    ''' calls it directly. After filling the fields it reloads the grid, may abandon editing of a
    ''' stored document, and checks whether this object may hold the document.
    ''' </summary>
    Private Sub MojFinDok_DodeliOdObj(ByVal ImeOrg As String, ByVal ImeDok As String, ByVal ImeKom As String, ByVal ImeKto As String, ByVal ImeVal As String, ByVal ImePat As String) Handles MojFinDok.DodeliOdObj
        With MojFinDok
            txtSifOE.Text = .Sifra_OE
            txtSifDok.Text = .Sifra_Dok
            txtBrDok.Text = .Broj_dok
            txtKto.Text = .Kto
            txtKtoKontra.Text = .Kto_Kontra
            txtSifKom.Text = .Sifra_Kup
            lblTipNal.Text = .Sifra_Nal

            ' An order number of 0 on the object falls back to the number remembered when the
            ' document type was validated.
            Select Case .Broj_Nal
                Case 0
                    txtBrNal.Text = iBrNal
                Case Else
                    txtBrNal.Text = .Broj_Nal
            End Select

            txtExtBrDok.Text = .Brojdok


            txtRok.Text = .Rok

            txtDatDok.Value = .Datum_Dok
            ' The due date is derived rather than read from the object: the document date plus the
            ' term in days.
            PresmDospevanje(True)
            txtDDV1.Text = .Danok1
            txtDDV2.Text = .Danok2
            txtOpis.Text = .Opis
            txtKurs.Text = .Kurs
            txtSifVal.Text = .KojaVal


            txtSifPat.Text = .Sifra_pat


            SlobTekst.Text = .SlobText

            Dim decIznos As Decimal = 0
            Dim decPlatIznos As Decimal = 0
            Dim decPlatIznDen As Decimal = 0
            Dim decIznDen As Decimal = 0

            decIznos = .Dolzi
            decPlatIznos = .Pobaruva
            decPlatIznDen = .Dev_Dolzi
            decIznDen = .Dev_Pobaruva

            ' A domestic document shows Dolzi if it is nonzero, otherwise Pobaruva; with Dolzi 0
            ' and Pobaruva 500 it shows 500. A foreign document shows Dev_Dolzi, or else
            ' Dev_Pobaruva, and puts the sum Dolzi + Pobaruva in the domestic-amount box.
            If MojFinDok.bTDDev <> "D" Then  'Domasna
                If decIznos <> 0 Then
                    txtIznos.Text = decIznos
                Else
                    txtIznos.Text = decPlatIznos
                End If

                PresmOsnovici()
                PostDevizni(False)   ' Domasna 
            Else
                If decPlatIznDen <> 0 Then
                    txtIznos.Text = decPlatIznDen
                Else
                    txtIznos.Text = decIznDen
                End If
                txtIznDenZaDevDok.Text = decIznos + decPlatIznos
                PostDevizni(True) 'Devizna 
            End If

            ' A new document takes the first account of its type. If the type has fixed text, it
            ' also gets its default free text, which is pushed to the object through the Validated
            ' handler.
            If .SostObj = SostDataObj.DefiniranNov Then
                txtKto.Text = BazaTipDok.PrvoKonto(.Sifra_Dok)
                .Kto = txtKto.Text
                If .FixTekstKoi.Trim <> "" Then
                    SlobTekst.DefTekst(txtSifDok.Text)
                    SlobTekst_Validated(Nothing, Nothing)
                End If
            End If
            lblImeDok.Text = ImeDok
            lblImeKom.Text = ImeKom
            lblImeKto.Text = ImeKto
        End With 'MojFinDok

        DodeliStavki()

        If MojFinDok.SostObj = SostDataObj.DefiniranOdBaza Then
            If TekParam.IzmFinPredupredi AndAlso Not DaliDaProdolziSoIzm() Then
                Ponisti_Akc(True)
            End If

            If MojFinDok.Odnadvor = "F" Then
                Por("fin-doagaodglk", MojFinDok.Sifra_Nal & "/" & CStr(MojFinDok.Broj_Nal))
                Ponisti_Akc(True)
            ElseIf MojFinDok.Odnadvor = "I" Then
                Por("fin-doagaoddevfra")
                Ponisti_Akc(True)
            ElseIf MojFinDok.Odnadvor = "D" Then
                Por("fin-doagaoddevkalk")
                Ponisti_Akc(True)
            End If
        End If

        ' The permission check runs for any defined object, new or stored.
        If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
            MozeVoOvojObjProv()
        End If

    End Sub

    ''' <summary>
    ''' Returns True when no object name is configured, or when OE or type is empty. Otherwise the
    ''' ANFINDOK configuration for this OE and type must exist and name this object as its Izvor. If
    ''' not, it warns, calls PostaviCepnatKogaVekeMoras(False), cancels the action and returns
    ''' False.
    ''' </summary>
    Private Function MozeVoOvojObjProv() As Boolean
        If TekParam.ImeOvojObj.Trim = "" Then Return True
        Dim NKDOvaa As NasKonfDokObj
        Dim Rez As Boolean = True
        If txtSifOE.Text.Trim <> "" AndAlso txtSifDok.Text.Trim <> "" Then
            Rez = NajdiOdKonfObj("ANFINDOK", TxtVoInt(txtSifOE.Text), TxtVoInt(txtSifDok.Text), 0, NKDOvaa)
            If Rez Then
                If NKDOvaa.Izvor.Trim = "" Then
                    Rez = False
                Else
                    If NKDOvaa.Izvor <> TekParam.ImeOvojObj Then
                        Rez = False
                    End If
                End If
            End If
            If Not Rez Then
                Kazi("nedozv-ovoj-obj")
                Application.DoEvents()
                MojFinDok.PostaviCepnatKogaVekeMoras(False)
                Ponisti_Akc(True)
            End If
        End If
        Return Rez
    End Function


    ''' <summary>
    ''' Rebuilds the grid from the object's StaOdobr, skipping entries whose Sifra_OEF is empty.
    ''' Each row holds a blank ok cell, the OE/type/number label, the date, the due date, the
    ''' invoice amount and the paid amount. The due date is the date plus RokF days, so the 10th
    ''' with RokF 15 gives the 25th.
    ''' </summary>
    Private Sub DodeliStavki()
        Dim stav_broj As Integer = 0
        decVkIznStav = 0
        Dim Oznaka, StavBr(), StavE() As String
        Dim j, uBndF As Integer
        With MojFinDok
            ' With no items, uBndF is -1 and the loop below does not run.
            If .StaOdobr Is Nothing Then
                MoiStavOdobr = Nothing
                uBndF = -1
            Else
                uBndF = UBound(.StaOdobr)
                ReDim MoiStavOdobr(uBndF)
                ' Copies uBndF + 1 elements, which is the whole array.
                Array.Copy(.StaOdobr, MoiStavOdobr, uBndF + 1)
            End If
        End With

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        For j = 0 To uBndF
            If MoiStavOdobr(j).Sifra_OEF <> "" Then
                Oznaka = UnvFormat.OeDokBroj(MoiStavOdobr(j).Sifra_OEF, MoiStavOdobr(j).Sifra_DokF, MoiStavOdobr(j).Broj_DokF)

                ' Dates are shown as two-digit day, month and year, and the amounts use their
                ' default string form.
                StavBr = {"", Oznaka.Trim, Format(MoiStavOdobr(j).Datum_DokF, "dd/MM/yy").ToString, Format(DateAdd(DateInterval.Day, MoiStavOdobr(j).RokF, MoiStavOdobr(j).Datum_DokF), "dd/MM/yy").ToString, MoiStavOdobr(j).Iznos_Fak.ToString, MoiStavOdobr(j).Platen_IznF.ToString}
                StavE = StavBr
                lstStavki.DodajRedica(StavE)

            End If
        Next

        ' A blank row is appended as the grid's final line, including when there are no items.
        lstStavki.DodajRedica() 'Praznata, prva linija.
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
    End Sub


    ''' <summary>
    ''' Foreign layout hides the tax fields, bases and totals, shows the rate, domestic amount and
    ''' currency, and relabels the amount. Domestic layout does the reverse. Only visibility and the
    ''' amount caption change; no values are cleared. Other handlers treat txtKurs.Visible as the
    ''' sign that the document is foreign.
    ''' </summary>
    Private Sub PostDevizni(ByVal DaliDev As Boolean)

        If DaliDev = True Then  'devizna
            lblOsnovica.Visible = False
            lblOsn1.Visible = False
            lblOsn2.Visible = False
            lblND.Visible = False

            lblDDV1.Visible = False
            lblDDV2.Visible = False
            lblNeodanocen.Visible = False

            txtDDV1.Visible = False
            txtDDV2.Visible = False

            txtBezDanok.Visible = False

            lblKurs.Visible = True
            txtKurs.Visible = True
            txtIznDenZaDevDok.Visible = True
            lblIznDen.Visible = True

            lblIznos.Text = resTek.GetStrRob("m-dev-iznos")



            lblSifVal.Visible = True
            txtSifVal.Visible = True
            lblImeVal.Visible = True

        Else 'Domasna

            lblOsnovica.Visible = True
            lblOsn1.Visible = True
            lblOsn2.Visible = True
            lblND.Visible = True

            lblDDV1.Visible = True
            lblDDV2.Visible = True
            lblNeodanocen.Visible = True

            txtDDV1.Visible = True
            txtDDV2.Visible = True

            txtBezDanok.Visible = True


            lblKurs.Visible = False
            txtKurs.Visible = False
            txtIznDenZaDevDok.Visible = False
            lblIznDen.Visible = False

            lblIznos.Text = resTek.GetStrRob("m-iznos")


            lblSifVal.Visible = False
            txtSifVal.Visible = False
            lblImeVal.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Derives each base by dividing its tax amount by 0.18 or 0.05, and puts the rest of the
    ''' amount in txtBezDanok. For amount 1180 with tax1 180 and tax2 0, base1 is 1000 and the rest
    ''' is 1180 − 1000 − 180 = 0. A rest under 10 either way is treated as 0, so amount 1185 also
    ''' gives 0 and the total label still shows 1180.
    ''' </summary>
    Private Sub PresmOsnovici()
        Dim decBezDDV As Decimal
        Dim decDanok1 As Decimal
        Dim decDanok2 As Decimal
        Dim decOsn1 As Decimal
        Dim decOsn2 As Decimal
        Dim decVkupno As Decimal
        Dim decIzn As Decimal
        ' An empty box leaves its value at 0.
        If txtDDV1.Text.Trim <> "" Then decDanok1 = CDec(txtDDV1.Text)
        If txtDDV2.Text.Trim <> "" Then decDanok2 = CDec(txtDDV2.Text)
        If txtIznos.Text.Trim <> "" Then decIzn = CDec(txtIznos.Text)

        decBezDDV = CDec(decIzn - (decDanok1 / 0.18 + decDanok2 / 0.05) - decDanok1 - decDanok2)

        If Abs(decBezDDV) < 10 Then
            decBezDDV = 0
        End If

        decBezDDV = Round(decBezDDV, 2)
        txtBezDanok.Text = CStr(decBezDDV)

        decOsn1 = Round(decDanok1 / 0.18, 2)
        decOsn2 = Round(decDanok2 / 0.05, 2)
        lblOsn1.Text = decOsn1
        lblOsn2.Text = decOsn2

        decVkupno = decDanok1 + decDanok2 + decOsn1 + decOsn2 + decBezDDV

        lblND.Text = resTek.GetStrRob("vkupno") & " " & decVkupno.ToString
    End Sub

    ''' <summary>
    ''' With True, the due date becomes the document date plus the term in days, so the 10th with
    ''' term 15 gives the 25th. With False, the term becomes the number of days between the two
    ''' dates, which is negative when the due date is earlier.
    ''' </summary>
    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)
        If PresmDatum = True Then
            txtDatDosp.Value = DateAdd(DateInterval.Day, TxtVoDouble(txtRok.Text), txtDatDok.Value)
        Else
            txtRok.Text = CStr(DateDiff(DateInterval.Day, txtDatDok.Value, txtDatDosp.Value))
        End If
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns True when there is no list to close. Otherwise it copies each grid amount into
    ''' MojStavkiZatv and refreshes the total. It fails with a status-bar message when that total
    ''' exceeds the document amount in absolute value, and hands the list to the object only on
    ''' success.
    ''' </summary>
    Private Function ProveriStavki() As Boolean

        If MojStavkiZatv Is Nothing Then Return True

        Dim stav_broj As Integer = 0
        For stav_broj = 0 To UBound(MojStavkiZatv)
            MojStavkiZatv(stav_broj).IznZaZatv = TxtVoDec(lstStavki.Pole("iznzazatv", stav_broj + 1))
        Next stav_broj

        PresmZbirSt()

        If Math.Abs(decVkIznStav) > Math.Abs(CDec(txtIznos.Text)) Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("neokiznzatv")

            Return False
        Else
            MojFinDok.StavkiZatv = MojStavkiZatv
            Return True
        End If
    End Function

    ''' <summary>
    ''' A number is proposed only when the box is empty. When SledenBrFinDokDo is above 0 it comes
    ''' from the database below that ceiling; otherwise it comes from the object.
    ''' </summary>
    Private Sub txtBrDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        MojFinDok.OdKojaMaska = "OD"
        If txtBrDok.Text = "" Then
            If TekParam.SledenBrFinDokDo > 0 Then
                txtBrDok.Text = DajSledenBroj()
            Else
                txtBrDok.Text = MojFinDok.SledenBroj()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns one more than the highest stored number for this OE and type below the ceiling, or 1
    ''' when there is none, and an empty string when OE or type is missing. With ceiling 500 and a
    ''' highest stored number of 41 it returns 42, since numbers at or above 500 are ignored. It
    ''' uses the shared connection cn, which must be open.
    ''' </summary>
    Private Function DajSledenBroj() As String
        If txtSifOE.Text = "" Or txtSifDok.Text = "" Then Return ""
        Dim Dr As SqlClient.SqlDataReader
        Dim Kom As SqlClient.SqlCommand
        Dim Broj As Integer = 0

        Kom = New SqlClient.SqlCommand
        With Kom
            .Connection = cn
            .CommandType = CommandType.Text
            .CommandText = "SELECT MAX(Broj_Dok) FROM AnFinDok WHERE Sifra_OE = @SifOE AND Sifra_Dok = @SifDok AND Broj_Dok < @DoBroj"
            .Parameters.AddWithValue("@SifOE", TxtVoInt(txtSifOE.Text))
            .Parameters.AddWithValue("@SifDok", TxtVoInt(txtSifDok.Text))
            .Parameters.AddWithValue("@DoBroj", TekParam.SledenBrFinDokDo)
            Dr = .ExecuteReader
        End With
        If Dr.Read() Then
            If Not Dr.Item(0) Is DBNull.Value Then
                Broj = CInt(Dr.Item(0)) + 1
            End If
        End If
        Dr.Close()
        ' A NULL maximum, meaning no matching rows, starts numbering at 1.
        If Broj = 0 Then Broj = 1
        Return Broj.ToString
    End Function

    ''' <summary>
    ''' Once the number reaches the object the key is complete, so the permission check runs again.
    ''' </summary>
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated

        MojFinDok.OdKojaMaska = "OD"
        MojFinDok.Broj_dok = txtBrDok.Text
        MozeVoOvojObjProv()
    End Sub

    Private Sub txtSifKom_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKom.Enter
        StKom = txtSifKom.Text
    End Sub
    ''' <summary>
    ''' Passes the code and the current account to the object. With KomercOdKom "D" it loads the
    ''' customer. For a new document or a changed code, it copies the customer's sales code into
    ''' txtSifPat and runs that field's Validated handler so the object gets it too.
    ''' </summary>
    Private Sub txtSifKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKom.Validated

        MojFinDok.Sifra_Kup = txtSifKom.Text
        MojFinDok.Kto = txtKto.Text

        If KomercOdKom = "D" Then
            Dim BkKomint As New BazaKomint
            Dim Gres As Greski

            If BkKomint.Podigni(txtSifKom.Text, PodigniOpcii.Postoecki, Gres) Then
                If MojFinDok.SostObj = SostDataObj.DefiniranNov OrElse StKom <> txtSifKom.Text Then
                    txtSifPat.Text = BkKomint.Sifra_pat.Trim
                    txtSifPat_Validated(Nothing, Nothing)
                End If
            End If
        End If

        If txtSifKom.Text <> "" Then DajStavki()

        TekCtrl = "komint"

    End Sub

    Private Sub txtKto_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Enter
        StKto = txtKto.Text
    End Sub

    ''' <summary>
    ''' The account is compared with its value on Enter before the items are refreshed.
    ''' </summary>
    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated

        MojFinDok.Kto = txtKto.Text
        If StKto <> txtKto.Text Then DajStavki()

        TekCtrl = "konto"

    End Sub

    Private Sub DajStavki()

    End Sub

    ''' <summary>
    ''' An order number of 0 is shown as "0" with an error mark. A valid number clears the mark and
    ''' copies the order date into the document date, unless the document came from the database or
    ''' PredlDatNaDok is "N".
    ''' </summary>
    Private Sub txtBrNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Validated
        MojFinDok.Broj_Nal = Konv.TxtVoInt(txtBrNal.Text)
        If MojFinDok.Broj_Nal = 0 Then
            txtBrNal.Text = "0"
            GreskaProv.SetError(txtBrNal, resTek.GetStrRob("otvorinal"))
        Else
            GreskaProv.SetError(txtBrNal, "")
            If MojFinDok.SostObj <> SostDataObj.DefiniranOdBaza AndAlso MojFinDok.PredlDatNaDok <> "N" Then
                txtDatDok.Value = MojFinDok.Datum_Nal
                MojFinDok.Datum_Dok = txtDatDok.Value
            End If
        End If

    End Sub

    ''' <summary>
    ''' Looks for the external number among the grid's document labels and moves to the ok cell of
    ''' the first match, but only while nothing is closed yet. The first pass needs the number
    ''' followed by ")" after the label's first character. The second pass prefixes a space, so a
    ''' match at the very start also counts with IndexOf &gt; 0. Number 77 matches "5/2/10 (77)" in
    ''' the first pass and "77-A" only in the second.
    ''' </summary>
    Private Sub txtExtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExtBrDok.Validated
        Dim JaNaj As Boolean
        Dim BrOdRed As Integer
        Dim BrNaRedici As Integer = lstStavki.BrojNaRedici
        Dim xx As String
        Dim i As Integer
        JaNaj = False

        MojFinDok.Brojdok = txtExtBrDok.Text
        If txtExtBrDok.Text <> "" AndAlso decVkIznStav = 0 AndAlso Not MojStavkiZatv Is Nothing Then
            For i = 1 To BrNaRedici
                xx = lstStavki.Pole("brdok", i)
                If xx.IndexOf(txtExtBrDok.Text & ")") > 0 Then
                    lstStavki.OdiNaRedicaKolona(i, "ok", False)
                    JaNaj = True
                    Exit For
                End If
            Next
            If Not JaNaj Then
                For i = 1 To BrNaRedici
                    xx = " " & lstStavki.Pole("brdok", i)
                    If xx.IndexOf(txtExtBrDok.Text) > 0 Then
                        lstStavki.OdiNaRedicaKolona(i, "ok", False)
                        JaNaj = True
                        Exit For
                    End If
                Next
            End If
        End If
        TekCtrl = "ekstbr"
    End Sub

    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        PresmDospevanje(True)
        MojFinDok.Rok = TxtVoInt(txtRok.Text)
        TekCtrl = "rok"
    End Sub

    ''' <summary>
    ''' Changing the date moves the due date while keeping the term.
    ''' </summary>
    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        PresmDospevanje(True)
        MojFinDok.Datum_Dok = txtDatDok.Value
        TekCtrl = "dat"
    End Sub

    ''' <summary>
    ''' Records the amount before editing and clears the F6 mark.
    ''' </summary>
    Private Sub txtIznos_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Enter
        PrethIznDok = TxtVoDec(txtIznos.Text)
        bSoF6 = False
    End Sub

    Private Sub txtIznos_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Validated
        Dim decIzn As Decimal
        decIzn = TxtVoDec(txtIznos.Text)

        ' A stored document that already has payments cannot change the sign of its amount. The
        ' old amount is restored with a message and nothing else runs. The paid sum is taken from
        ' the foreign fields when the rate box is shown.
        If MojFinDok.SostObj = SostDataObj.DefiniranOdBaza Then
            Dim decSpl As Decimal
            If txtKurs.Visible Then
                decSpl = MojFinDok.Dev_Plat_Pob + MojFinDok.Dev_Plat_Dol
            Else
                decSpl = MojFinDok.PlatDolzi + MojFinDok.PlatPobar
            End If
            If decSpl <> 0 Then
                If (decIzn > 0 AndAlso PrethIznDok < 0) OrElse (decIzn < 0 AndAlso PrethIznDok > 0) Then
                    Por("NeMozeDrStr")
                    txtIznos.Text = PrethIznDok.ToString
                    Exit Sub
                End If
            End If
        End If

        ' Minus-type documents force a negative amount whatever sign was typed.
        If iZnak < 0 Then
            decIzn = Math.Abs(decIzn) * iZnak
            txtIznos.Text = CStr(decIzn)
        End If

        ' For a foreign document, the domestic amount is the amount times the rate, rounded to 2
        ' places; 100 × 61.5 gives 6150.
        If txtKurs.Visible Then
            txtIznDenZaDevDok.Text = CStr(Math.Round(decIzn * TxtVoDec(txtKurs.Text), 2))
            MojFinDok.DenIznosOdDev = TxtVoDec(txtIznDenZaDevDok.Text)
        End If

        PresmOsnovici()
        MojFinDok.IznosPoNovo = decIzn

        PresmZbirSt()


        If iZnak > 0 AndAlso (decIzn < 0 And PrethIznDok >= 0 Or decIzn > 0 And PrethIznDok < 0) Then
            DajStavki()
        End If
        TekCtrl = "izn"
        ' For domestic documents of type "2", focus jumps to the account field, unless F6 was
        ' pressed since the amount was entered.
        If MojFinDok.bTDTipDok = "2" And Not bSoF6 And Not txtKurs.Visible Then
            Me.ActiveControl = txtKto
        End If

    End Sub

    ''' <summary>
    ''' The tax fields follow the same forced-negative rule as the amount. The bases are recomputed
    ''' before the object receives the value.
    ''' </summary>
    Private Sub txtDDV1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDV1.Validated
        If iZnak < 0 Then
            txtDDV1.Text = CStr(Math.Abs(CDec(txtDDV1.Text)) * iZnak)
        End If
        PresmOsnovici()
        MojFinDok.Danok1 = CDec(txtDDV1.Text)
        TekCtrl = "ddv1"
    End Sub

    Private Sub txtDDV2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDV2.Validated
        If iZnak < 0 Then
            txtDDV2.Text = CStr(Math.Abs(CDec(txtDDV2.Text)) * iZnak)
        End If
        PresmOsnovici()
        MojFinDok.Danok2 = CDec(txtDDV2.Text)
        TekCtrl = "ddv2"
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojFinDok.Opis = txtOpis.Text
        TekCtrl = "opis"
    End Sub

    ''' <summary>
    ''' Editing the due date recomputes the term, which the object then stores.
    ''' </summary>
    Private Sub txtDatDosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDosp.Validated
        PresmDospevanje(False)
        MojFinDok.Rok = TxtVoInt(txtRok.Text)
        TekCtrl = "dosp"
    End Sub

    Private Sub txtBezDanok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBezDanok.Validated
        PresmOsnovici()

        TekCtrl = "bezddv"
    End Sub

    ''' <summary>
    ''' Material documents are refused here: the field and the object's type are both cleared. For
    ''' other types, the flags set the party caption (bTDSifZa "1" means customer, otherwise
    ''' supplier), the sign and the domestic or foreign layout. The document number, order number
    ''' and order type shown are read from the object after the type has been set on it.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        MojFinDok.OdKojaMaska = "OD"

        txtSifDok.Text = txtSifDok.Text.Trim
        StTipDok = txtSifDok.Text
        MojFinDok.Sifra_Dok = txtSifDok.Text

        If MojFinDok.bTDDaliMater <> "D" Then

            If MojFinDok.bTDSifZa = "1" Then
                lblSifKom.Text = resTek.GetStrRob("m-kupuvac")
            Else
                lblSifKom.Text = resTek.GetStrRob("m-dobavuvac")
            End If
            If MojFinDok.bTDPlusMinus = "-" Then iZnak = -1 Else iZnak = 1


            txtBrDok.Text = MojFinDok.Broj_dok

            iBrNal = CInt(MojFinDok.Broj_Nal)

            lblTipNal.Text = MojFinDok.Sifra_Nal

            If MojFinDok.bTDDev = "D" Then
                PostDevizni(True)
            Else
                PostDevizni(False)
            End If

        Else

            MsgBox(resTek.GetStrRob("nematerdok"))
            txtSifDok.Text = ""
            MojFinDok.Sifra_Dok = ""
        End If

    End Sub

    ''' <summary>
    ''' F11 opens an empty order entry form as a child window of the main form.
    ''' </summary>
    Private Sub txtBrNal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrNal.KeyDown
        Dim objN As BazaNalozi
        Dim New_formN As MaskNalozi
        If e.KeyCode = Keys.F11 Then
            objN = New BazaNalozi

            New_formN = New MaskNalozi(objN, "a-vnesnal")
            New_formN.MdiParent = oForm
            New_formN.Show()
        End If
    End Sub

    Private Sub CtrlOk_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CtrlOk.KeyPress
        Dim ch As String = e.KeyChar
        Dim rez As Integer
        rez = 1
    End Sub

    Private Function IznZaZatvProv() As Boolean
        Return True
    End Function

    Private Sub PresVkIznStav(ByVal decIzn As Decimal)

        decVkIznStav = decPrethSost + decIzn

    End Sub
    ''' <summary>
    ''' The trimmed OE is remembered so that an empty OE field can be refilled on the next entry.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojFinDok.OdKojaMaska = "OD"

        txtSifOE.Text = txtSifOE.Text.Trim
        StOE = txtSifOE.Text
        MojFinDok.Sifra_OE = txtSifOE.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim StavkiMeni() As String = {"a-komint", "a-pregkomint", "a-kartkup", "a-kartdob", "a-specifkup", "a-specifdob"}

        Return StavkiMeni
    End Function

    ''' <summary>
    ''' The domestic amount is the rate times the amount, rounded to 2 places. Both the rate and the
    ''' amount are sent to the object.
    ''' </summary>
    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        Dim decKurs, decDenIzn As Decimal

        decKurs = TxtVoDec(txtKurs.Text)
        decDenIzn = Math.Round(decKurs * TxtVoDec(txtIznos.Text), 2)

        txtIznDenZaDevDok.Text = CStr(decDenIzn)

        MojFinDok.KursPoNovo = decKurs
        MojFinDok.DenIznosOdDev = decDenIzn

    End Sub

    Private Sub txtSifVal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifVal.Enter
        StVal = txtSifVal.Text
    End Sub


    Private Sub txtSifVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifVal.Validated
        MojFinDok.KojaVal = txtSifVal.Text

        If StVal <> txtSifVal.Text Then DajStavki()
        TekCtrl = "val"
    End Sub

    ''' <summary>
    ''' F6 switches between the header and the grid. From a header field it goes to the grid's ok
    ''' cell; from the grid it goes to the field named by TekCtrl. F9 prints the order when both its
    ''' number and type are known. Alt+T or Alt+D switches between the free-text box and the
    ''' document date, and marks the key as handled.
    ''' </summary>
    Private Sub MaskFinDok_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F6 Then
            bSoF6 = True
            If bGridAktiven = False Then
                Me.ActiveControl = CtrlOk
            ElseIf TekCtrl = "komint" Then
                Me.ActiveControl = txtSifKom
            ElseIf TekCtrl = "konto" Then
                Me.ActiveControl = txtKto
            ElseIf TekCtrl = "ekstbr" Then
                Me.ActiveControl = txtExtBrDok
            ElseIf TekCtrl = "rok" Then
                Me.ActiveControl = txtRok
            ElseIf TekCtrl = "dat" Then
                Me.ActiveControl = txtDatDok
            ElseIf TekCtrl = "izn" Then
                Me.ActiveControl = txtIznos
            ElseIf TekCtrl = "ddv1" Then
                Me.ActiveControl = txtDDV1
            ElseIf TekCtrl = "ddv2" Then
                Me.ActiveControl = txtDDV2
            ElseIf TekCtrl = "bezddv" Then
                Me.ActiveControl = txtBezDanok
            ElseIf TekCtrl = "dosp" Then
                Me.ActiveControl = txtDatDosp
            ElseIf TekCtrl = "val" Then
                Me.ActiveControl = txtSifVal
            ElseIf TekCtrl = "pat" Then
                Me.ActiveControl = txtSifPat
            End If
        ElseIf e.KeyCode = Keys.F9 Then
            If txtBrNal.Text <> "" And lblTipNal.Text <> "" Then
                IzvNal.NalogFin("G", lblTipNal.Text, txtBrNal.Text, "", Podreduvanje.PoKomintent, DaNe.Ne, Date.Today.ToString, "")
            End If
        ElseIf (e.KeyCode = Keys.T And e.Alt) OrElse (e.KeyCode = Keys.D And e.Alt) Then
            If SlobTekstRasiren = True Then
                ToggleDefKontrola()
            Else
                OdiVoSlobTekst(Nothing, Nothing)
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while focus is in the grid.
    ''' </summary>
    Private Sub OdiVoSlobTekst(ByVal sender As Object, ByVal e As System.EventArgs)
        If bGridAktiven = False Then
            Me.ActiveControl = SlobTekst
        End If
    End Sub

    Private Sub ToggleDefKontrola()
        If bGridAktiven = False Then
            Me.ActiveControl = txtDatDok
        End If
    End Sub

    Private Sub txtSifPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifPat.Validated
        MojFinDok.Sifra_pat = txtSifPat.Text
        TekCtrl = "pat"
    End Sub

    Private Sub txtSifOE_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Enter
        If txtSifOE.Text = "" Then
            txtSifOE.Text = StOE
        End If
    End Sub

    Private Sub txtSifDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Enter
        If txtSifDok.Text = "" Then
            txtSifDok.Text = StTipDok
        End If
    End Sub

    ''' <summary>
    ''' The rate is the domestic amount divided by the foreign amount, to 4 places, and a zero
    ''' amount gives rate 0. 6150 / 100 gives 61.5.
    ''' </summary>
    Private Sub txtIznDenZaDevDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznDenZaDevDok.Validated
        Dim decKurs As Decimal

        Dim decIznDen As Decimal = TxtVoDec(txtIznDenZaDevDok.Text)
        Dim decIzn As Decimal = TxtVoDec(txtIznos.Text)
        decKurs = 0
        If decIzn <> 0 Then
            decKurs = Math.Round(decIznDen / decIzn, 4)
        End If

        txtKurs.Text = CStr(decKurs)

        MojFinDok.DenIznosOdDev = decIznDen
        MojFinDok.KursPoNovo = decKurs
    End Sub

    ''' <summary>
    ''' Flips the object's flag on every change instead of reading Checked; see DrugoLoad for how
    ''' the two start in step.
    ''' </summary>
    Private Sub chkZatvEdnaOE_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkZatvEdnaOE.CheckedChanged
        Select Case MojFinDok.ZatvFinEdnaOE
            Case "D"
                MojFinDok.ZatvFinEdnaOE = "N"
            Case Else
                MojFinDok.ZatvFinEdnaOE = "D"
        End Select
        DajStavki()
    End Sub

    ''' <summary>
    ''' Returns "P" when the party flag and the document type are 1 and 2, or 2 and 1; any other
    ''' pair, including unknown codes, returns "I".
    ''' </summary>
    Private Shared Function StranaKP(ByVal wSifZa As String, ByVal wTipDok As String) As String
        If (wSifZa = "1" AndAlso wTipDok = "2") OrElse (wSifZa = "2" AndAlso wTipDok = "1") Then
            Return "P"
        Else
            Return "I"
        End If
    End Function

    ''' <summary>
    ''' When OdmaKP is above 0, it asks for a copy count and calls KasaPrimi once per copy for this
    ''' document number. An ArithmeticException retries that copy once; any other error shows a
    ''' message and stops the loop. Otherwise it asks for the count and prints the approval form
    ''' once, passing the count, with the same retry rule.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim brkopii As Integer = 1
        Dim i As Integer
        Dim strKP As String
        If MojFinDok.OdmaKP > 0 Then
            If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", brkopii) Then
                strKP = StranaKP(MojFinDok.SifraZa, MojFinDok.TipDok)
                Application.DoEvents()
                For i = 1 To brkopii
                    Try
                        IzvFin.KasaPrimi("P", MojFinDok.Sifra_Dok, MojFinDok.Broj_dok, MojFinDok.Broj_dok, strKP, DaNe.Da, MojFinDok.Sifra_OE, 1, "")
                    Catch ax As ArithmeticException
                        IzvFin.KasaPrimi("P", MojFinDok.Sifra_Dok, MojFinDok.Broj_dok, MojFinDok.Broj_dok, strKP, DaNe.Da, MojFinDok.Sifra_OE, 1, "")
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                        Exit For
                    End Try
                Next
            End If
        ElseIf brkopii <> 0 Then
            If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", brkopii) Then
                Application.DoEvents()
                Try
                    IzvMater.Odobrenie("P", txtSifOE.Text, txtSifDok.Text, MojFinDok.Broj_dok, TipObrazec.Odobrenie, False, brkopii)
                Catch ax As ArithmeticException
                    IzvMater.Odobrenie("P", txtSifOE.Text, txtSifDok.Text, MojFinDok.Broj_dok, TipObrazec.Odobrenie, False, brkopii)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-vlez")
                End Try
            End If
        End If
    End Sub

    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)
    End Sub
    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub

    ''' <summary>
    ''' Expanded: a large box over the grid area, brought to the front, with the selection cleared.
    ''' Compact: a small box at the top right, sent behind the other controls.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            With SlobTekst
                .Location = New Point(16, 100)
                .Size = New Size(765, 205)
            End With
            SlobTekst.BringToFront()
            SlobTekst.SelectionLength = 0
            SlobTekstRasiren = True
        Else 'Skrien
            With SlobTekst
                .Location = New Point(628, 85)
                .Size = New Size(210, 45)
            End With
            SlobTekst.SendToBack()
            SlobTekstRasiren = False
        End If
    End Sub

    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojFinDok.SlobText = SlobTekst.Text
    End Sub

    ''' <summary>
    ''' Alt with the numeric-keypad plus key calls SledenLista with the trimmed document type and
    ''' clears the selection.
    ''' </summary>
    Private Sub SlobTekst_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles SlobTekst.KeyDown
        If e.KeyCode = Keys.Add And e.Alt Then
            SlobTekst.SledenLista(txtSifDok.Text.Trim)
            SlobTekst.SelectionLength = 0
        End If
    End Sub

    Private Sub txtKtoKontra_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKtoKontra.Validated
        MojFinDok.Kto_Kontra = txtKtoKontra.Text
    End Sub
    
End Class
