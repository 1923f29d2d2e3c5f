' Edit form for one BazaVidVozila record. Only the name travels both ways: DodeliOdObj copies
' ImeVidVoz into txtIme, and validation copies it back. The code box is a Kluc of length 20 given
' the object and the navigation buttons. OdPocetok resets the object and then refreshes the boxes
' through the handler.
Option Strict On

Public Class MaskvidVozila
    Inherits WTrgP.MaskOpst

    Private WithEvents MoeVidVoz As WTrgP.BazaVidVozila

    Dim sPoraka As String = ""

#Region "Pomosni funkcii"

    Public Sub New(ByVal LokObj As BazaVidVozila, ByVal AktMoznost As String)

        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' prvin go dodeluva objektot
        ' pa ja napravia kontrolata, bidejki ima potreba da gi javi pri validacija
        MoeVidVoz = LokObj
        txtSifra = New Kluc("VidVozila", 20, MoeVidVoz, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("m-tipkup", 550, fontTekNum, 9)

        ' go SETIRA PARAMETRITE
        SetirajParamForma(TipoviMaski.Mala)

        NovGroup(grboxOsn)

        ' The field keys here are "Sifra" and "Ime", not the "m-" prefixed keys the other forms
        ' use.
        DodPole("Sifra", 15, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)

        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()

        ActiveControl = txtSifra

    End Sub

    Protected Overrides Sub OdPocetok()

        MoeVidVoz.Odnovo()
        MoeVidVoz_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then
            ActiveControl = txtSifra
        End If

    End Sub

#End Region

#Region "Dodeli od objekt"

    Private Sub MoeVidVoz_DodeliOdObj() Handles MoeVidVoz.DodeliOdObj

        With MoeVidVoz

            ' Only the name is copied from the object, so txtSifra is not set in this handler.
            txtIme.Text = .ImeVidVoz


        End With

    End Sub

#End Region

#Region "Dodeli kon objekt"

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated

        MoeVidVoz.ImeVidVoz = txtIme.Text

    End Sub

#End Region

#Region "MeniLevo"

    Protected Overrides Function DefMeniLevo() As String()

        ' The left menu has four entries, each ending in _vidvozila.
        Return New String() {"a-vnes_vidvozila", _
        "a-cen_vidvozila", _
        "a-preg_vidvozila", _
        "a-pregC_vidvozila"}

    End Function

#End Region

End Class
