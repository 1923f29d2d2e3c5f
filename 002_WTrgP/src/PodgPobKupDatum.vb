''' <summary>
''' Builds a two-panel filter form for customer receivables and exports the result to Excel.
''' NacrtajEkran puts the org unit, date limits, customer range, level and traveller fields in the
''' left group. It puts the customer type, group, document type and four checklists in the right
''' group. DrugoLoad fills those checklists and sets their height before the form is used.
''' IzvrsiPrikaz then passes every field and each list's checked items, with the Excel settings, to
''' IzvMater.PobaruvanjaNaKupuvaci.
''' </summary>
Public Class PodgPobKupDatum

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(Me.pnlLev)
        NadoluTekMe(0.01)
        NovGroup(grpBox)

        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPole("dat-dok-do", 8, lblDatumDokDo, txtDatumDokDo)
        DodPole("m-datnal-do", 8, lblDatumNalDo, txtDatumNalDo)


        DodPoleOpis("p-kup-od", 6, lblKupuvacOd, txtKupuvacOd, lblImeKupuvacOd, 10)
        DodPoleOpis("p-kup-do", 6, lblKupuvacDo, txtKupuvacDo, lblImeKupuvacDo, 10)


        DodPoleOpis("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpis("m-patnik", 3, lblPatnik, txtPatnik, lblImePatnik, 10)


        NadoluTekMe(0.5)
        ZavrsiGroup(400)

        NovContainer(Me.pnlDesen)
        NovGroup(grpBoxD)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpis("p-gr-kup", 6, lblGrKup, txtGrKup, lblImeGrKup, 10)
        DodPoleOpis("m-TipDok", 3, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPole("p-komerc-kako", 3, lblKomercKako, txtKomercKako)

        ' The four lists added from here start empty and are filled by PopolniLista in DrugoLoad.
        DodPole("p-po_grad", 12, lblGradovi, lstGradovi)
        NadoluTekMe(1)

        DodPole("m-region", 12, lblReg, lstReg)
        NadoluTekMe(1)

        DodPole("p-pokonta", 12, lblKta, lstKta)
        NadoluTekMe(1)

        DodPole("p-po_orged", 12, lblOE, lstOE)
        NadoluTekMe(1)


        ZavrsiGroup(400)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        DefKontrola()
        ' Each list is filled from its named source and then fixed at 80 pixels high, so the four
        ' lists fit in the right group.
        lstReg.PopolniLista("Gregion")
        lstReg.Height = 80
        lstGradovi.PopolniLista("Grad")
        lstGradovi.Height = 80
        lstOE.PopolniLista("OrgEd")
        lstOE.Height = 80
        lstKta.PopolniLista("Anal")
        lstKta.Height = 80
        ' The screen option starts checked.
        btnEkran.Checked = True
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return (620)
    End Function

    Private Sub DefKontrola()
        Me.ActiveControl = Me.txtOrgEd
    End Sub

    Protected Overrides Sub NaknPoPotv()
        DefKontrola()

    End Sub

    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim Ekstra As DaNe = DaNe.Ne
        Dim ParamStru As OfficeExcel.ExcelGenerator.ExcelParamStru

        ' These Excel settings are set before the call: Excel-only output "D", a hidden report,
        ' and a silent save.
        ParamStru.SamoVoExcel = "D"
        ParamStru.SkrijRepDali = True
        ParamStru.ZacuvajVoTisina = True
        ' Date.Now fills both of the first two date arguments. Each list passes its checked items
        ' through DajCekiraniPoNovo, and the text boxes are passed without trimming.
        IzvMater.PobaruvanjaNaKupuvaci("", ParamStru, "", Date.Now, Date.Now, txtDatumDokDo.Value, txtDatumNalDo.Value, txtKupuvacOd.Text, txtKupuvacDo.Text, txtNivo.Text, lstGradovi.DajCekiraniPoNovo, lstReg.DajCekiraniPoNovo, txtPatnik.Text, txtKomercKako.Text, txtTipKup.Text, txtGrKup.Text, txtOrgEd.Text, lstOE.DajCekiraniPoNovo, lstKta.DajCekiraniPoNovo, txtTipDok.Text)
    End Sub

End Class
