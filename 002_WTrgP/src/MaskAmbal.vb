''' <summary>
''' Form that edits one BazaAmbal record in a single group of fields. Each textbox's Validated
''' handler writes its text into the matching property, and numeric ones are converted with
''' Konv.TxtVoDec. The DodeliOdObj handler copies every property back into the textboxes, turning
''' numbers into text with ToString. txtSifra is a Kluc built in the constructor from the object and
''' the four navigation buttons. OdPocetok resets the object, clears lblImeGAmb and refills the
''' fields.
''' </summary>
Public Class MaskAmbal

    Public Sub New(ByVal LokObj As BazaAmbal, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MoiAmb = LokObj

        ' Must come after MoiAmb is assigned, because the Kluc receives that object along with the
        ' navigation buttons.
        txtSifra = New Kluc("KatAmb", 6, MoiAmb, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Private WithEvents MoiAmb As BazaAmbal

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("meni-Amb", 550, TekProm.fontTekNum, 9)
        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Me.NovGroup(grboxOsn)

        Me.DodPole("m-SifAmb", 6, lblSifra, txtSifra)
        Me.DodPole("m-ImeAmb", 30, lblIme, txtIme)
        Me.DodPole("m-SodrziArt", 4, lblSodrziArt, txtSodrziArt)

        NadoluTek(1)
        Me.DodPole("povratna", 2, lblPovratna, txtPovratna, lblDodPovratna, "m-dod-neda")

        NadoluTek(1)
        Me.DodPoleOpis("m-SifGAmb", 6, lblSifra_GAmb, txtSifra_GAmb, lblImeGAmb, 20)
        Me.DodPole("m-VoGAmb", 4, lblVoGAmb, txtVoGAmb)

        NadoluTek(1)
        Me.DodPole(EkranOpst.PrefixNeKod & "Plastika", 2, lblPlastika, txtPlastika, lblDodPlastika, "m-dod-neda")
        Me.DodPole("plast-tezina", 4, lblPlastTez, txtPlastTez)

        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        'Do stuff after form first loads

    End Sub

    Protected Overrides Sub OdPocetok()
        'Clear stuff and set mask to RDBData Object
        MoiAmb.Odnovo()
        ' Cleared here because the DodeliOdObj handler sets the textboxes but not this label, so
        ' an old name would otherwise remain.
        lblImeGAmb.Text = ""
        MoiAmb_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = Me.txtSifra
    End Sub

    ''' <summary>
    ''' SodrziArt, VoGAmb and PlastTez are shown through ToString. The other properties are assigned
    ''' as text directly.
    ''' </summary>
    Private Sub MoiAmb_DodeliOdObj() Handles MoiAmb.DodeliOdObj
        With MoiAmb
            txtSifra.Text = .Sifra_Amb
            txtIme.Text = .ImeAmb
            txtSodrziArt.Text = .SodrziArt.ToString
            txtSifra_GAmb.Text = .Sifra_GAmb
            txtVoGAmb.Text = .VoGAmb.ToString
            txtPovratna.Text = .Povratna
            txtPlastika.Text = .Plastika
            txtPlastTez.Text = .PlastTez.ToString
        End With
    End Sub

    ''' <summary>
    ''' Each Validated handler pushes one field into the object, so a value reaches MoiAmb only once
    ''' its textbox has been validated.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiAmb.ImeAmb = txtIme.Text
    End Sub

    Private Sub txtSodrziArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSodrziArt.Validated
        ' Numeric fields go through Konv.TxtVoDec before being stored, the reverse of the ToString
        ' used when filling the form.
        MoiAmb.SodrziArt = Konv.TxtVoDec(txtSodrziArt.Text)
    End Sub

    Private Sub txtVoGAmb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoGAmb.Validated
        MoiAmb.VoGAmb = Konv.TxtVoDec(txtVoGAmb.Text)
    End Sub

    ''' <summary>
    ''' Bound through the Handles clause to txtSifra_GAmb, so the handler's own name plays no part
    ''' in the binding.
    ''' </summary>
    Private Sub txtSifa_GAmb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_GAmb.Validated
        MoiAmb.Sifra_GAmb = txtSifra_GAmb.Text
    End Sub

    Private Sub txtPovratna_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPovratna.Validated
        MoiAmb.Povratna = txtPovratna.Text
    End Sub

    Private Sub txtPlastika_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPlastika.Validated
        MoiAmb.Plastika = txtPlastika.Text
    End Sub

    Private Sub txtPlastTez_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPlastTez.Validated
        MoiAmb.PlastTez = Konv.TxtVoDec(txtPlastTez.Text)
    End Sub

    Private sPoraka As String = ""

    ''' <summary>
    ''' Four menu entries, all non-empty here.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-ambal", "a-gambal", "a-katart", "a-pregart"}
    End Function
End Class
