' Gathers the filters for another report: Komint, organisational unit or unit group, group,
' subgroup and a date range. The constructor builds all controls and group boxes before
' InitializeComponent. NacrtajEkran places the code fields and dates in the left panel. DrugoLoad
' focuses the Komint field, sets the From date and ticks chKomStr. IzvrsiPrikaz passes the raw
' field texts and the chKomStr state straight to IzvKomerc.ProdNaplPodgrupi.
Imports System.ComponentModel
Imports WTrgP.ETabelaIzv
Imports WTrgP.VarGlobConst
Imports WTrgP.TekProm

Public Class PodgProdNaplPodgrupi
    Inherits PodgOpst

    Dim sKojIzv As String

    Private GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)

    ''' <summary>
    ''' Read once from TekParam when the form object is created, not each time the report runs.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        lblKom = New Label
        lblImeKom = New Label

        txtKom = New TugaSifra("Komint", 6, lblImeKom, Nothing)

        lblOrgEd = New Label
        lblImeOrgEd = New Label

        ' The unit and unit-group boxes both take an extra trailing True argument here that the
        ' other code boxes do not receive.
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing, True)

        lblGOrgEd = New Label
        lblGImeOrgEd = New Label

        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing, True)

        lblOd = New Label
        lblDo = New Label

        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        lblGr = New Label
        lblImeGr = New Label

        ' The group code box is three characters wide, while the other code boxes are six.
        txtGr = New TugaSifra("Grupi", 3, lblImeGr, Nothing)

        lblPodg = New Label
        lblImePodg = New Label

        txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

        lblKomStr = New Label
        chKomStr = New OpstCheckBox

        grboxSelect = New GroupBox
        grboxKupObj = New GroupBox
        grboxKoiCeni = New GroupBox
        grboxDesno = New GroupBox
        grboxLevo = New GroupBox
        grboxPodKom = New GroupBox
        grboxPodArt = New GroupBox

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Plain storage for sKojIzv with no checks on the value.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    ''' <summary>
    ''' Supplies no fixed title, whereas other forms of this kind return a literal heading.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        Return Nothing
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        NovContainer(Me.pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1F)


        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        ' The subgroup caption is looked up through altIm.najdiOpcImeMaska, not taken directly
        ' from a resource key like the other rows.
        DodPoleOpisMe(altIm.najdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The To date is placed to the right of From and shares the lblOd caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)


        ' Closes the field block, then opens and immediately closes a second, empty block.
        ZavrsiNovBezGroup() : NovBezGroup()

        ZavrsiNovBezGroup()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKom
        txtOd.Value = PrvDatumGod(Now)
        chKomStr.Text = resTek.GetStrRob("p-komint_strana")
        ' chKomStr starts ticked, so the report receives True unless the user clears it.
        chKomStr.Checked = True
        PopolniListi()
    End Sub

    Private Sub PopolniListi()

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKom
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim Greska As Boolean = True
        Dim sOdDatum As String
        Dim sDoDatum As String
        Dim sOEOdNav As String = ""
        Dim iOrgEd As String
        Dim sOEDoNav As String
        Dim sArtDo As String
        Dim sArtOd As String
        Dim daNeRedm As String = "D"
        Dim daNeVkKol As DaNe = DaNe.Ne
        Dim daNeVkDod As DaNe = DaNe.Da
        Dim OrgVred As DaNe = DaNe.Da
        Dim OrgEdRedosled As Integer
        Dim PoRedosled As PodreduvanjeKomerc

        PoRedosled = PodreduvanjeKomerc.PoSifra

        ' Argument order differs from the screen order: unit group comes before unit, and subgroup
        ' before group. The dates are passed as their Text, so an empty date box reaches the
        ' report as an empty string rather than Nothing.
        IzvKomerc.ProdNaplPodgrupi(KadeIzv, txtKom.Text, txtGOrgEd.Text, txtOrgEd.Text, txtPodg.Text, txtGr.Text, txtOd.Text, txtDo.Text, chKomStr.Checked)


        Dim iGOrgEd As String
        Dim sVoAnal As String
        Dim sNazivAnalitika As String
        Dim GreskiPodigni As Greski
        If txtOrgEd.Text.Trim <> "" Then
            iOrgEd = txtOrgEd.Text.Trim
            iGOrgEd = ""
        Else
            If txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
                Dim BazaGr As New BazaGrOrg
                With BazaGr
                    If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GreskiPodigni) = Greska Then
                        iGOrgEd = .DajNizaOrgEd
                    End If
                End With
                sVoAnal = txtGOrgEd.Text.Trim & " " & Me.lblGOrgEd.Text.Trim
                iOrgEd = ""
            Else
                iOrgEd = ""
                sOdDatum = Convert.ToString(txtOd.Value)    'datum
                sDoDatum = Convert.ToString(txtDo.Value)    'datum

                sOdDatum = ""
                sDoDatum = ""

            End If
        End If

    End Sub

#Region "Tekovni promeni"

    Private Sub chKomStr_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKomStr.CheckedChanged
    End Sub
#End Region

End Class
