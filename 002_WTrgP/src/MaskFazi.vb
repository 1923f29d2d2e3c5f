' Edits a BazaFazi record in a small form built on MaskOpst. The record's fields are copied into
' the text boxes whenever it raises DodeliOdObj, and edits to Ime and Sifra_Oe are written back as
' each box passes validation. The same record object goes to the base constructor and is kept in
' MojaFazi so that its events reach this form.
Imports WTrgP.TekProm
Imports WTrgP.BaznaKlasa
Partial Public Class MaskFazi
    Inherits WTrgP.MaskOpst

    Public Sub New(ByVal LokObj As BazaFazi, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojaFazi = LokObj

        ' Built after MojaFazi is assigned, so the key control gets the record together with the
        ' four navigation buttons.
        txtSifra = New Kluc("Fazi", 4, _
         MojaFazi, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Private WithEvents MojaFazi As BazaFazi


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kdr1", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)

        NovGroup(grboxOsn)
        DodPole("Sifra", 5, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        DodPoleOpis("m-oe", 3, lblSifra_Oe, txtSifra_Oe, lblImeOe, 20)
        ZavrsiGroup(624)

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 375
    End Function
    Protected Overrides Sub OdPocetok()
        ' Odnovo resets the record, then its fields are copied back explicitly. Focus moves to the
        ' key box only when that box is visible and enabled.
        MojaFazi.Odnovo()
        MojaFazi_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

    Private Sub MojaFazi_DodeliOdObj() Handles MojaFazi.DodeliOdObj
        With MojaFazi
            txtSifra.Text = System.Convert.ToString(.Sifra)
            txtIme.Text = .Ime
            txtSifra_Oe.Text = .Sifra_Oe
        End With
    End Sub
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojaFazi.Ime = txtIme.Text
    End Sub
    Private Sub txtSifra_oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        MojaFazi.Sifra_Oe = txtSifra_Oe.Text
    End Sub

    ''' <summary>
    ''' This form adds no check of its own, so it always accepts.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean

        Return True

    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() _
         {"a-boi-t", "a-velicini-t", _
          "a-def-serii-t", "a-sostav-t"}

    End Function

    Protected Overrides Sub CistPregled()
        IzvMatic.PreglFazi("G")
    End Sub

End Class
