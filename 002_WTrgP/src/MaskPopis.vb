''' <summary>
''' Edit form for a BazaPopis object, built on MaskOpst. NacrtajEkran lays out two groups of fields.
''' Each field's Validated handler writes its value back to the object. When the object raises
''' DodeliOdObj, the handler copies the object's values back into the controls. OdPocetok resets the
''' object and then calls that handler directly to clear the screen, and both the navigation and
''' preview buttons are turned off.
''' </summary>
Public Class MaskPopis
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' One error provider is shared by every TugaSifra and StrTextBox field that receives it, and
    ''' NacrtajEkran binds it to this form.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

    Private lblSifOE As New Label
    Private lblImeOE As New Label
    Private lblCelosen As New Label
    Private lblDatum As New Label
    Private lblZatvoren As New Label
    Private lblOpis As New Label
    Private lblOZatv As New Label
    Private lblSifDokK As New Label
    Private lblImeDokK As New Label
    Private lblOBrDokK As New Label
    Private lblOBrDokV As New Label
    Private lblBrDokK As New Label
    Private lblBrDokV As New Label
    Private lblZatv As New Label
    Private lblDaNe As New Label
    Private lblSifDokV As New Label
    Private lblImeDokV As New Label
    Private lblSifKup As New Label
    Private lblImeKup As New Label

    ''' <summary>
    ''' Each TugaSifra fills its paired name label, such as lblImeOE, which DodPoleOpis places
    ''' beside the code box.
    ''' </summary>
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
    Private WithEvents txtDatum As New DatumTextBox
    Private WithEvents txtOpis As New OpstTextBox
    Private WithEvents txtCelosen As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtSifDokK As New TugaSifra("TipDok", 3, lblImeDokK, GreskaProv, True)
    Private WithEvents txtSifDokV As New TugaSifra("TipDok", 3, lblImeDokV, GreskaProv, True)
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv, True)
    ''' <summary>
    ''' Declared WithEvents so that mojPopis_DodeliOdObj is wired once New assigns it.
    ''' </summary>
    Private WithEvents MojPopis As BazaPopis
    
    Dim grboxOsn As New GroupBox
    Dim grboxDr As New GroupBox

    Private lblPopis As New Label
    Private txtIDPopis As New TugaSifra("POPIS", 6, lblPopis, Nothing)
    
    Dim sPoraka As String = ""


    'Methods

    Public Sub New(ByVal LokObj As BazaPopis, ByVal AktMoznost As String)
        ' The base constructor receives the same object and mode before InitializeComponent runs,
        ' and MojPopis is set only after both.
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojPopis = LokObj

    End Sub

    Protected Overrides Sub NacrtajEkran()
        ' Set first so the shared provider can draw its error icons on this form.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-popis", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPoleOpis("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPole("m-datpopis", 8, lblDatum, txtDatum)

        ZavrsiGroup(624)

        NovGroup(grboxDr)
        DodPole("m-opis", 30, lblOpis, txtOpis)
        DodPole("m-celosen", 2, lblCelosen, txtCelosen, lblDaNe, "m-dod-neda")
        DodPoleOpis("m-dokkus", 3, lblSifDokK, txtSifDokK, lblImeDokK, 30)
        DodPoleOpis("m-dokvis", 3, lblSifDokV, txtSifDokV, lblImeDokV, 30)
        DodPoleOpis("komint", 6, lblSifKup, txtSifKup, lblImeKup, 30)
        ' The document numbers and status sit in labels, so they are read-only and only
        ' mojPopis_DodeliOdObj fills them.
        DodPole("m-brdokkus", 7, lblOBrDokK, lblBrDokK)
        DodPole("m-brdokvis", 7, lblOBrDokV, lblBrDokV)
        DodPole("status", 20, lblOZatv, lblZatv)
        ZavrsiGroup(624)

        txtSifOE.DelOdKluc = True
        txtDatum.DelOdKluc = True

    End Sub


    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function


    Protected Overrides Sub DrugoLoad()
        ' When a restriction value is present, the OE code is fixed to it and locked, and focus
        ' still starts on that field.
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            txtSifOE.Text = Zemi.OgraniciSamoNaOrgedVns
            txtSifOE.ReadOnly = True
        End If
        Me.ActiveControl = txtSifOE
    End Sub


    Protected Overrides Sub OdPocetok()
        ' Odnovo must run first so that the direct handler call shows the reset values, and
        ' passing an empty name clears lblImeDokK.
        MojPopis.Odnovo()

        mojPopis_DodeliOdObj("")
        ' ReadOnly does not block focus, but a hidden or disabled field would, so both are
        ' checked.
        If txtSifOE.Visible = True And txtSifOE.Enabled = True Then
            Me.ActiveControl = txtSifOE
        End If

    End Sub


    ''' <summary>
    ''' Datum and Sifra_OE are not refreshed here, and ImeTipDok goes only to lblImeDokK, never to
    ''' lblImeDokV.
    ''' </summary>
    Private Sub mojPopis_DodeliOdObj(ByVal ImeTipDok As String) _
    Handles MojPopis.DodeliOdObj
        With MojPopis
            txtOpis.Text = .Opis

            txtCelosen.Text = .Celosen

            txtSifDokK.Text = .Sifra_dokK
            txtSifDokV.Text = .Sifra_dokV

            lblBrDokK.Text = Konv.IntVoStr(.Broj_dok_k)
            lblBrDokV.Text = Konv.IntVoStr(.Broj_dok_v)

            txtSifKup.Text = .Sifra_Kup

            ' For example, "D" shows the closed text, "N" the open text, and any other value
            ' leaves the status label empty.
            If .Zatvoren = "D" Then
                lblZatv.Text = resTek.GetStrRob("zatvoren")
            ElseIf .Zatvoren = "N" Then
                lblZatv.Text = resTek.GetStrRob("otvoren")
            Else
                lblZatv.Text = ""
            End If
            lblImeDokK.Text = ImeTipDok

        End With
    End Sub


    ''' <summary>
    ''' Each Validated handler pushes one value, so the object changes only after its control passes
    ''' validation.
    ''' </summary>
    Private Sub txtDatum_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        MojPopis.Datum = txtDatum.Value
    End Sub

    Private Sub txtSifOE_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojPopis.Sifra_OE = txtSifOE.Text
    End Sub

    Private Sub txtSifDokK_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifDokK.Validated
        MojPopis.Sifra_dokK = txtSifDokK.Text
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojPopis.Opis = txtOpis.Text
    End Sub

    Private Sub txtCelosen_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCelosen.Validated
        MojPopis.Celosen = txtCelosen.Text
    End Sub

    Private Sub txtSifDokV_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifDokV.Validated
        MojPopis.Sifra_dokV = txtSifDokV.Text
    End Sub

    Private Sub txtSifKup_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifKup.Validated
        MojPopis.Sifra_Kup = txtSifKup.Text
    End Sub


    ''' <summary>
    ''' Keys for the left menu entries, starting with an empty first slot.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() _
            {"", _
            "a-lpopis", _
            "a-od-scanpal", _
            "a-art_popis", _
            "a-art_vo_popis", _
            "a-lista_popis", _
            "a-sostart", _
            "a-tekzal", _
            "a-kartart"}
    End Function

End Class
