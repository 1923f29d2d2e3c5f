''' <summary>
''' Shows and edits one BazaGrad object through a code box and boxes for ImeGrad, Oddalecenost and
''' BrZiteli in one group. The DodeliOdObj handler copies all four values from the object into the
''' boxes. Each non-code box writes its value back in its own Validated handler, converting text to
''' a decimal or an integer through Konv. The code box is a Kluc created in the constructor with the
''' object and the navigation buttons. OdPocetok resets the object and refreshes the boxes.
''' </summary>
Public Class MaskGrad

    Private WithEvents MojGrad As BazaGrad
    Dim GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(20, "", False, GreskaProv)
    Dim lblSifra As New Label
    Dim lblIme As New Label

    Dim grboxOsn As New GroupBox
    Private WithEvents txtSifra As Kluc
    Dim lblOddal As New Label
    Private WithEvents txtOddal As New NumTextBox("+0")
    Dim lblBrZiteli As New Label
    Private WithEvents txtBrZiteli As New NumTextBox
    Dim sPoraka As String = ""

#Region " Okolina "


    Public Sub New(ByVal LokObj As BazaGrad, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()

        MojGrad = LokObj
        txtSifra = New Kluc("Grad", 4, MojGrad, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        MyBase.OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
        MyBase.SetirajParamForma(TekProm.TipoviMaski.Mala)

        MyBase.NovGroup(grboxOsn)

        MyBase.DodPole("p-sif_grad", 3, lblSifra, txtSifra)
        MyBase.DodPole("p-ime_grad", 30, lblIme, txtIme)
        MyBase.DodPole("p-oddal", 5, lblOddal, txtOddal)
        MyBase.DodPole("p-brziteli", 5, lblBrZiteli, txtBrZiteli)

        MyBase.ZavrsiGroup()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

#End Region

    Protected Overrides Sub OdPocetok()
        MojGrad.Odnovo()
        ' Called directly so that the boxes show the reset values at once rather than waiting for
        ' the event.
        MojGrad_DodeliOdObj()
        If Me.txtSifra.Visible And Me.txtSifra.Enabled Then
            Me.ActiveControl = Me.txtSifra
        End If
    End Sub

    Private Sub MojGrad_DodeliOdObj() Handles MojGrad.DodeliOdObj
        With MojGrad
            txtSifra.Text = Convert.ToString(.Sifra_Grad)
            txtIme.Text = .ImeGrad
            txtOddal.Text = Konv.ObjVoStr(.Oddalecenost)
            txtBrZiteli.Text = Konv.ObjVoStr(.BrZiteli)
        End With
    End Sub
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojGrad.ImeGrad = txtIme.Text
    End Sub
    Private Sub txtOddal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOddal.Validated
        ' Oddalecenost is stored as a decimal from TxtVoDec, whereas BrZiteli below is stored as
        ' an integer from TxtVoInt.
        MojGrad.Oddalecenost = Konv.TxtVoDec(txtOddal.Text)
    End Sub
    Private Sub txtBrZiteli_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrZiteli.Validated
        MojGrad.BrZiteli = Konv.TxtVoInt(txtBrZiteli.Text)
    End Sub


#Region "Meni"

    Protected Overrides Function DefMeniLevo() As String()

        Dim lok(2) As String
        lok(0) = "a-preggr"
        lok(1) = "a-podgr"
        lok(2) = "a-pregpgr"

        Return lok

    End Function
#End Region

End Class
