' Edit form for one BazaVidProdObj record with a three-character code, a description and an
' alternate name. The WithEvents object fills all three boxes on DodeliOdObj. Separate Validated
' handlers write the description and the alternate name back. The form also overrides TocnaVisina
' and gives the alternate-name box the fontTekNum font at load.
Option Strict On
Public Class MaskVidProdObj
    Inherits WTrgP.MaskOpst


#Region "Deklaracija varijabli"

    Private WithEvents MojVPO As WTrgP.BazaVidProdObj
#End Region

#Region "Pomosni funkcija"

    Public Sub New(ByVal LokObj As BazaVidProdObj, ByVal AktMoznost As String)

        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' prvin go dodeluva objektot
        ' pa ja napravia kontrolata, bidejki ima potreba da gi javi pri validacija
        MojVPO = LokObj
        ' This Kluc call passes no boolean flag between the object and the navigation buttons,
        ' unlike the calls in the other forms.
        txtSifra = New Kluc("VidProdObj", 3, MojVPO, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-podgr", 550, fontTekNum, 9)

        ' go SETIRA PARAMETRITE
        SetirajParamForma(TipoviMaski.Mala)

        NovGroup(grboxOsn)

        DodPole("m-vidprodobj", 3, lblSifra, txtSifra)
        DodPole("m-opis", 35, lblIme, txtIme)
        ' The alternate name is a third field, on top of the two fields the other forms have.
        DodPole("p-alt_ime", 35, lblAltIme, txtAltIme)

        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Rebuilds the alternate-name font from fontTekNum while keeping the box's current font
        ' size.
        txtAltIme.Font = New System.Drawing.Font(fontTekNum, txtAltIme.Font.Size)

        ActiveControl = txtSifra

    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        ' Returns the same 550 that NacrtajEkran passes to OpstiPodatociForma.
        Return 550

    End Function


    Protected Overrides Sub OdPocetok()

        MojVPO.Odnovo()
        MojVPO_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then
            ActiveControl = txtSifra
        End If

    End Sub

#End Region

#Region "Dodeli od objekt"



    Private Sub MojVPO_DodeliOdObj() Handles MojVPO.DodeliOdObj

        With MojVPO


            txtSifra.Text = .Sifra_VPJ
            txtIme.Text = .Ime_VPJ
            ' All three properties are copied here, while the handlers below write back only the
            ' description and the alternate name.
            txtAltIme.Text = .Alt_Ime_VPJ


        End With

        
    End Sub

#End Region

#Region "Dodeli kon objekt"

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated

        MojVPO.Ime_VPJ = txtIme.Text

    End Sub

    Private Sub txtAltIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAltIme.Validated

        MojVPO.Alt_Ime_VPJ = txtAltIme.Text

    End Sub

#End Region

#Region "MeniLevo"

    Protected Overrides Function DefMeniLevo() As String()

        ' Returns two empty entries instead of menu keys.
        Return New String() {"", ""}

    End Function

#End Region

End Class
