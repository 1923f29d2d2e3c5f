' Builds a filter form for a weekly orders report and passes the chosen filters to
' IzvPlan.PrNedNarac. NacrtajEkran lays out the fields, and DrugoLoad fills the ordering list.
' When the partner code changes, txtKom_Validated reloads the objects for that partner into
' lstObj. IzvrsiPrikaz turns the selected object and ordering into arguments for the report call.
Option Strict Off
Option Explicit On 
Imports WTrgP.modPrv


Public Class PodgPrNedNarac

    Dim GreskaProv As New ErrorProvider

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Trimmed partner code whose objects were last loaded into lstObj, so the list is cleared and
    ''' refilled only when the code actually changes.
    ''' </summary>
    Dim bBeseKom As String

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA NEDELNI NARA^KI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' Layout calls run in order and place fields in the current container: the left panel, its
        ' ungrouped fields, the article group and more ungrouped fields, then the right panel,
        ' with DefContainer closing the layout.
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("m-obj", 20, lblSifra_Obj, lstObj)
        ZavrsiNovBezGroup()
        NovGroup(grboxArt, "meni-art")
        DodPoleOpis("p-art_od", 6, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKom
        ' The ordering list is filled only after the layout exists; its height then grows by 5
        ' pixels.
        PopolniLstPodr()
        lstPodr.Height += 5
    End Sub

    ''' <summary>
    ''' Adds exactly two entries, code first and name second, so IzvrsiPrikaz maps index 1 to
    ''' ordering by name.
    ''' </summary>
    Private Sub PopolniLstPodr()
        Dim arrDefLista As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With arrDefLista
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), ""))
        End With

        With lstPodr
            .DataSource = arrDefLista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKom
    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim staaObj As String

        Dim staaPodred As Integer
        Dim eKatPodr As PodreduvanjeKomerc = PodreduvanjeKomerc.PoSifra

        staaObj = ""
        ' An empty selection or the code "0" means no object filter, and an empty string is
        ' passed.
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then staaObj = lstObj.SelektiranaSifra

        ' The item at the list's top index is marked selected, and that same index picks the
        ' ordering: 1 gives PoIme, and 0 keeps PoSifra.
        staaPodred = lstPodr.TopIndex
        lstPodr.SetSelected(staaPodred, True)

        If lstPodr.TopIndex = 1 Then eKatPodr = PodreduvanjeKomerc.PoIme

        IzvPlan.PrNedNarac(KadeIzv, txtArtOd.Text, txtArtDo.Text, txtKom.Text, eKatPodr, txtGr.Text, txtPodg.Text, txtLok.Text, staaObj)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniPo() As String
        MeniPo = New String() {"", "a-nar-skr", "a-planper", "a-plan_pvo", "a-plan_isp", "a-pregl_nednar", "a-spor_pvo_narac",
                             "a-naracka_scan", "h-F8p", "h-F11", "h-F12"}
        Return MeniPo
    End Function

    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        Dim Komint = txtKom.Text.Trim
        ' Until the first load, bBeseKom is Nothing, and VB compares Nothing as equal to "". An
        ' empty code on the first validation therefore leaves lstObj alone.
        If bBeseKom <> Komint Then
            lstObj.BrisiCelaLista()
            If Komint <> "" Then UnvKomObj.KomObjZemi(Komint, lstObj)
            bBeseKom = txtKom.Text.Trim
        End If
    End Sub


End Class
