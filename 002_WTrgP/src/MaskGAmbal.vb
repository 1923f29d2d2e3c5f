' Edits one BazaGAmbal record: its code, its name and the decimal SodrziAmb value. Object values
' are copied into the boxes on DodeliOdObj and written back field by field when each box is
' validated. OdPocetok resets the object and shows the reset values. The form also supplies four
' entries for its left-hand menu.
Imports WTrgP.BazaGAmbal
Imports WTrgP.TekProm

Public Class MaskGAmbal

    Private WithEvents MoiGAmb As BazaGAmbal

    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaGAmbal, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()

        MoiGAmb = LokObj


        '''''
        ' Konstruiranje na kluc
        txtSifra = New Kluc("KatGAmb", 6, MoiGAmb, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-GAmb", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)

        ''''''''''''''''''''''''''''''
        'Vo osnovniot tab - tab 0
        NovGroup(grboxOsn)
        DodPole("m-SifGAmb", 6, lblSifra, txtSifra)
        DodPole("m-ImeGAmb", 30, lblIme, txtIme)
        DodPole("m-SodrziAmb", 4, lblSodrziAmb, txtSodrziAmb)
        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiGAmb.Odnovo()
        MoiGAmb_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

    Private Sub MoiGAmb_DodeliOdObj() Handles MoiGAmb.DodeliOdObj
        With MoiGAmb
            ' This copy also writes the key box, so navigating or resetting shows the record's
            ' code as well.
            txtSifra.Text = .Sifra_GAmb
            txtIme.Text = .ImeGAmb
            txtSodrziAmb.Text = .SodrziAmb.ToString
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiGAmb.ImeGAmb = txtIme.Text
    End Sub


    Private Sub txtSodrziAmb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSodrziAmb.Validated
        ' The text is converted to a decimal by Konv.TxtVoDec before it is stored.
        MoiGAmb.SodrziAmb = Konv.TxtVoDec(txtSodrziAmb.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' An upper bound of 3 gives four slots, indexes 0 to 3, one for each menu key below.
        Dim wDefMeni(3) As String
        wDefMeni(0) = "a-ambal"
        wDefMeni(1) = "a-gambal"
        wDefMeni(2) = "a-katart"
        wDefMeni(3) = "a-pregart"
        Return wDefMeni

    End Function

End Class
