' One form serves two reports, chosen by KojIzv: "Sost" adds division, org-unit and price-on-date
' fields and a control-report checkbox, while "Kart" puts an article field in their place. The
' base class calls the overridden hooks, and each of ImeIzvestaj, NacrtajEkran, DrugoLoad,
' NaknPoPotv and IzvrsiPrikaz branches on the same value, so it must be set before the form is
' drawn. Leaving the client box refills the object list, and editing either date unticks the "all"
' checkbox. IzvrsiPrikaz turns the controls into strings and DaNe flags and calls one of three
' IzvMater reports.
Imports WTrgP.modPrv

Public Class PodgSostKons

    ''' <summary>
    ''' Client code whose objects are currently loaded in lstObj, so the list is reloaded only when
    ''' the code changes.
    ''' </summary>
    Private bBeseKom As String

    ''' <summary>
    ''' Report selector set through KojIzv, either "Sost" or "Kart".
    ''' </summary>
    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "Sost" Then
            Return "SOSTOJBA NA MAGACIN TIP S"
        ElseIf sKojIzv = "Kart" Then
            Return "KARTICA NA MAGACIN TIP S"
        End If
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)
        ' The first slot holds the article field for "Kart" and the control-report checkbox
        ' otherwise.
        If sKojIzv = "Kart" Then
            DodPoleOpisMe("p-art", 6, lblArt, txtArt, lblImeArt, 10)
        Else
            DodPoleMe("prazen", 15, lblKontPreg, chKontPreg)
        End If

        DodPoleOpisMe("komint", 6, lblSifra, txtSifraOd, lblImeSifra, 15)
        DodPoleMe("m-obj", 18, lblSifra_Obj, lstObj)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        ' The division field only exists for "Sost", since only the two Sost reports take a
        ' division.
        If sKojIzv = "Sost" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        End If

        DodPoleMe("prazen", 10, lblDanok, chDanok)
        ' Org unit and price date are shown only for "Sost", where IzvrsiPrikaz requires the org
        ' unit.
        If sKojIzv = "Sost" Then
            NadoluTekMe()
            DodPoleOpisMe("p-ceniod_orged", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleMe("m-datdok", 4, lblCenaNaDat, chCenaNaDat)
            DodPoleMeDesnoTxt(1, 8, lblCenaNaDat, txtCenaDat)
        End If

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        If sKojIzv = "Sost" Then
            Me.ActiveControl = chKontPreg
        Else
            Me.ActiveControl = txtArt
        End If

        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = DatVre.PrvDatumGod(Now)

        chDanok.Checked = True
        chDanok.Text = resTek.GetStrRob("mp-So_danok")

        lblCenaNaDat.Text = resTek.GetStrRob("cenanadat")
        chKontPreg.Text = resTek.GetStrRob("kontrolen-izv")
        ' The date box is moved 15 pixels right of the checkbox's left edge and raised so it sits
        ' over it, not under it.
        txtCenaDat.Left = chCenaNaDat.Left + 15
        txtCenaDat.BringToFront()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        If sKojIzv = "Sost" Then
            Me.ActiveControl = chKontPreg
        Else
            Me.ActiveControl = txtArt
        End If
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim True1 As Boolean = True
        Dim bEdenDa As DaNe
        Dim bDanokDa As DaNe
        Dim sOd As String
        Dim sDo As String
        Dim bObj As String
        Dim sCen As String

        sOd = ""
        sDo = ""
        bDanokDa = DaNe.Da
        bEdenDa = DaNe.Ne
        ' The price date is always read from its box; the checkbox only decides bEdenDa.
        sCen = Convert.ToString(txtCenaDat.Value)

        ' This check runs before anything else is read, so a "Sost" report never starts without an
        ' org unit.
        If sKojIzv = "Sost" AndAlso txtOrgEd.Text = "" Then
            Msg.Por("VnOrgEd")
            Return
        End If

        ' No selection and the code "0" both leave bObj as an empty string.
        bObj = ""
        If lstObj.SelektiranaSifra <> "" Then
            If lstObj.SelektiranaSifra <> "0" Then
                bObj = lstObj.SelektiranaSifra
            End If
        End If

        ' With chSite ticked both dates stay empty strings; otherwise both date values are passed
        ' as text.
        If chSite.Checked = False Then
            sOd = Convert.ToString(txtOd.Value)
            sDo = Convert.ToString(txtDo.Value)
        End If

        If chDanok.Checked = False Then
            bDanokDa = DaNe.Ne
        End If

        If chCenaNaDat.Checked = True1 Then
            bEdenDa = DaNe.Da
        End If

        ' The control report gets no bEdenDa, which matches chKontPreg_CheckedChanged hiding the
        ' price-date checkbox.
        If sKojIzv = "Sost" Then
            If chKontPreg.Checked = False Then
                IzvMater.SostKons(KadeIzv, txtSifraOd.Text, bObj, sOd, sDo, txtOrgEd.Text, bDanokDa, bEdenDa, sCen, txtDivizija.Text)
            Else
                IzvMater.SostKonsKontr(KadeIzv, txtSifraOd.Text, bObj, sOd, sDo, bDanokDa, sCen, txtOrgEd.Text, txtDivizija.Text)
            End If
        ElseIf sKojIzv = "Kart" Then
            IzvMater.KartKons(KadeIzv, txtSifraOd.Text, bObj, sOd, sDo, txtArt.Text, bDanokDa)
        End If
    End Sub

    Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated
        Dim sTek As String = txtSifraOd.Text.Trim

        ' Example: leaving the box with "100" after "100" was loaded does nothing; clearing it
        ' empties the list and bBeseKom, so typing "100" again reloads the objects.
        If bBeseKom <> sTek Then
            lstObj.BrisiCelaLista()
            bBeseKom = ""
            If sTek <> "" Then
                UnvKomObj.KomObjZemi(sTek, lstObj)
                bBeseKom = txtSifraOd.Text.Trim
            End If
        End If
    End Sub

    ''' <summary>
    ''' Choosing either date means a range is wanted, so chSite is unticked; setting txtOd in
    ''' DrugoLoad fires this too whenever the value changes.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub chKontPreg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chKontPreg.CheckedChanged
        Dim True1 As Boolean = True
        ' The price-date option is hidden while the control report is selected, since that report
        ' never uses it.
        If chKontPreg.Checked = True1 Then
            chCenaNaDat.Visible = False
        Else
            chCenaNaDat.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Must be assigned before the form is drawn, because layout, title and focus depend on it.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"", "a-sost_kons", "a-kart_kons", "h-F8p", "h-F11", "h-F12"}
    End Function

End Class
