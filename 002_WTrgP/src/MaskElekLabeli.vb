' Edits an organisational unit code, an article code and a label ID bound to a BazaElekLabeli
' object. Each text box's Validated handler copies its text into the matching property, and
' txtBrAntena is converted to an integer first. When the object raises DodeliOdObj, only IDLabela
' is copied back into its box. On load, the unit code is prefilled and the window gets a fixed
' size. OdPocetok clears the article and label fields, resets the object, refreshes, and returns
' focus to the unit code. DrugoProveriAkc always accepts.
Partial Public Class MaskElekLabeli
    Inherits MaskOpst

    Private WithEvents MojElekLabeli As BazaElekLabeli

#Region "Osnovni"
    Public Sub New(ByVal LokObj As BazaElekLabeli, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MojElekLabeli = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-lpopis", 500, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NadoluTek(0.2)
        NovGroup(grboxOsn)

        NadoluTek(0.2)
        DodPoleOpis("m-oe", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPoleOpis("m-sifart", 6, lblSifArt, txtSifArt, lblImeArt, 30)

        NadoluTek(0.7)
        DodPole("id-labela", 6, lblIDLabela, txtIDLabela)

        ZavrsiGroup(550)

        ZavrsiNovBezGroup()
        txtSifOE.DelOdKluc = True
        txtSifArt.DelOdKluc = True

    End Sub

    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojElekLabeli.SifOE = txtSifOE.Text
    End Sub

    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        MojElekLabeli.SifArt = txtSifArt.Text
    End Sub


    Private Sub txtIDLabela_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIDLabela.Validated
        MojElekLabeli.IDLabela = txtIDLabela.Text
    End Sub

    Private Sub txtBrAntena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrAntena.Validated
        MojElekLabeli.BrAntena = Konv.ObjVoInt(txtBrAntena.Text)
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Setting Text in code raises no Validated event, so SifOE reaches the object only once
        ' the user leaves this field.
        txtSifOE.Text = Konv.ObjVoStr(zemi.MojaOrgEd)
        Me.ActiveControl = txtSifOE
        ' The size set here replaces whatever width the base form had when the screen was built.
        Me.Width = 600
        Me.Height = 350
    End Sub


    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return True
    End Function

    Protected Overrides Sub OdPocetok()

        ' The unit code is left as it is, so consecutive entries keep the same unit, while the
        ' article and label fields start empty.
        txtSifArt.Text = ""


        txtIDLabela.Text = ""

        MojElekLabeli.Odnovo()
        ' The handler is called directly so the label field shows the value after Odnovo.
        MojElekLabeli_DodeliOdObj()
        Me.ActiveControl = txtSifOE
    End Sub

    Private Sub MojElekLabeli_DodeliOdObj() Handles MojElekLabeli.DodeliOdObj
        With MojElekLabeli
            txtIDLabela.Text = Konv.ObjVoStr(.IDLabela)
        End With
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function


    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Sub CistPregled()
        izvMatic.PreglElekLabeli("G")
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' These keys are returned as the form's left-menu options.
        Dim opcii() As String = {"a-proizfazi", "a-proizproces", _
                                     "a-proizprocesfazi", "a-rabnal-pp-fazi"}
        Return opcii
    End Function

#End Region


End Class
