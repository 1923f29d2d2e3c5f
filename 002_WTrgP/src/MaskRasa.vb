''' <summary>
''' Edit form, built on MaskOpst, that shows one BazaRasa record as a code box and a name box. The
''' constructor ties the key box txtSifra to the record and the navigation buttons. Whenever the
''' record raises DodeliOdObj, its code and name are copied into the boxes. Only the name goes back
''' to the record, when txtIme is validated.
''' </summary>
Public Class MaskRasa
    Inherits MaskOpst
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtSifra As Kluc
    Private WithEvents txtIme As New StrTextBox(50, "", False, GreskaProv)
    Private WithEvents MojRasa As BazaRasa
    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaRasa, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojRasa = LokObj

        ' Created after MojRasa is assigned, so the key box receives the record and not Nothing.
        txtSifra = New Kluc("Rasa", 4, MojRasa, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)


    End Sub

    Protected Overrides Sub NacrtajEkran()
        ' Binds the error provider that txtIme reports to, so its error icons appear on this form.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-gr", 300, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("m-sif_rasa", 4, lblSifra, txtSifra)
        DodPole("m-ime_rasa", 35, lblIme, txtIme)
        NadoluTek(0.2)
        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub


    Protected Overrides Sub OdPocetok()
        MojRasa.Odnovo()
        MojRasa_DodeliOdObj()
        ' ActiveControl is set only when the key box can take focus, since WinForms rejects
        ' activating a hidden or disabled control.
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub


    Private Sub MojRasa_DodeliOdObj() Handles MojRasa.DodeliOdObj
        Dim objRasa As BazaRasa = MojRasa
        txtSifra.Text = Convert.ToString(objRasa.Sif_Rasa)
        txtIme.Text = objRasa.ImeRasa

        objRasa = Nothing
    End Sub


    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        ' Only the name is written back here; the code text is never copied to the record by this
        ' form.
        MojRasa.ImeRasa = txtIme.Text
    End Sub

    Protected Overrides Sub CistPregled()
        IzvMatic.PregledRasa("G")
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim sPom() As String = {"a-preggr", "a-podgr", "a-pregpgr"}
        Return sPom
    End Function

End Class
