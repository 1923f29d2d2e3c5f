''' <summary>
''' Shows and edits one BazaGolProdMesto object through a code box and a name box laid out in a
''' single group. Values reach the form when the object raises DodeliOdObj, whose handler copies the
''' code and the name into the boxes. The name goes back to the object only when its box passes
''' validation. The code box is a Kluc built in the constructor from the object and the four
''' navigation buttons, and OdPocetok resets the object and then refreshes the boxes.
''' </summary>
Public Class MaskGolProdMesto

    Private WithEvents MojGolProdMesto As BazaGolProdMesto
    Dim GreskaProv As New ErrorProvider
    Private WithEvents ImeGolemina As New StrTextBox(30, "", False, GreskaProv)
    Dim lblSifra As New Label
    Dim lblIme As New Label

    Dim grboxOsn As New GroupBox
    Private WithEvents txtSifra As Kluc

#Region " Okolina "


    Public Sub New(ByVal LokObj As BazaGolProdMesto, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()

        MojGolProdMesto = LokObj
        ' Built here rather than at its declaration because it needs the object passed to this
        ' constructor.
        txtSifra = New Kluc("FrizGolemina", 3, MojGolProdMesto, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        MyBase.OpstiPodatociForma("meni-Nal", 550, TekProm.fontTekNum, 9)
        MyBase.SetirajParamForma(TekProm.TipoviMaski.Sredna)

        MyBase.NovGroup(grboxOsn)

        MyBase.DodPole("m-sifravelic", 3, lblSifra, txtSifra)
        MyBase.DodPole("m-velicina", 30, lblIme, ImeGolemina)

        MyBase.ZavrsiGroup()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

#End Region

    Protected Overrides Sub OdPocetok()
        MojGolProdMesto.Odnovo()
        MojGolProdMesto_DodeliOdObj()
        If Me.txtSifra.Visible And Me.txtSifra.Enabled Then
            Me.ActiveControl = Me.txtSifra
        End If
    End Sub

    Private Sub MojGolProdMesto_DodeliOdObj() Handles MojGolProdMesto.DodeliOdObj
        With MojGolProdMesto
            txtSifra.Text = Konv.ObjVoStr(.Sifra_Golemina)
            ImeGolemina.Text = .ImeGolemina
        End With
    End Sub
    Private Sub txtImeGolemina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImeGolemina.Validated
        MojGolProdMesto.ImeGolemina = ImeGolemina.Text
    End Sub


#Region "Meni"

    Protected Overrides Function DefMeniLevo() As String()

        Dim lok(1) As String
        lok(0) = "a-tipdok"
        lok(1) = "a-pregtipkup"

        Return lok

    End Function
#End Region

End Class
