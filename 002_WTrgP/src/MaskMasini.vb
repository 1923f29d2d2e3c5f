' Edits one machine record held in a BazaMasini object, on a form built from the MaskOpst base.
' Values flow two ways. When the object raises DodeliOdObj, its fields are copied into the text
' boxes. When a text box passes validation, its text is written back to the matching property.
' NacrtajEkran lays out the fields, and which ones appear depends on TekParam.Zemjod. OdPocetok
' resets the object and then refreshes the boxes.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Public Class MaskMasini
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on SifrMasini_DodeliOdObj is connected. It
    ''' holds the same object that is passed to the base constructor.
    ''' </summary>
    Private WithEvents SifrMasini As WTrgP.BazaMasini

    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaMasini, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        SifrMasini = LokObj
        ' The key box is replaced by a Kluc that is tied to this object and to the four navigation
        ' buttons. It must be built after SifrMasini is assigned, because it receives that field.
        txtSifra = New Kluc("Masini", 15, SifrMasini, True _
                    , Me.cmdNazad, Me.cmdNapred, Me.cmdPrv, Me.cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-tar", 550, TekProm.fontTekNum, 9)


        'ova e pravilnata varijanta , zosto ako za ime ne e dozv nema da se prosledi
        'greska, ne ke znam su da go namestis , vo sekoj slucaj moze da se smeni i bez
        'najseriozne analiza , no tuku ostanuva pravilnata varijanta
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(Me.grboxOsn)
        DodPole("h-sifra-mas", 15, Me.lblSifraMas, Me.txtSifra)
        DodPole("h-ime-mas", 30, Me.lblImeMas, Me.txtImeMas)
        ' When Zemjod is "D", the form shows the organisational unit, machine type and inventory
        ' number, each with a description label. Otherwise it shows only the line field.
        If TekParam.Zemjod = "D" Then
            DodPoleOpis("m-oe", 6, Me.lblSifra_Oe, Me.txtSifra_Oe, Me.lblImeSifra_Oe, 10)
            DodPoleOpis("vid-masina", 6, Me.lblSifra_MasVid, Me.txtSifra_MasVid, Me.lblImeMasVid, 10)
            DodPoleOpis("inv-broj", 10, Me.lblInv_Broj, Me.txtInv_Broj, Me.lblImeInv_Broj, 10)

        Else
            DodPoleOpis("h-linija", 10, Me.lblLinija, Me.txtLinija, Me.lblImeLinija, 10)

        End If
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = Me.txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        ' The object is cleared first, so the copy that follows fills the boxes with the reset
        ' values.
        SifrMasini.Odnovo()
        SifrMasini_DodeliOdObj()
        '*dodadeno
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = Me.txtSifra

    End Sub

    Private Sub SifrMasini_DodeliOdObj() Handles SifrMasini.DodeliOdObj
        With SifrMasini
            txtSifra.Text = .Sifra_Mas
            txtImeMas.Text = .ImeMas
            ' All four boxes are filled whichever branch of NacrtajEkran ran. These values go
            ' through Konv.ObjVoStr, while Sifra_Mas and ImeMas are assigned directly.
            txtLinija.Text = Konv.ObjVoStr(.Linija)
            txtSifra_Oe.Text = Konv.ObjVoStr(.Sifra_Oe)
            txtSifra_MasVid.Text = Konv.ObjVoStr(.Sifra_MasVid)
            txtInv_Broj.Text = Konv.ObjVoStr(.Inv_Broj)
        End With
    End Sub

    Private Sub txtImeMas_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeMas.Validated
        ' Validated fires only after validation has not been cancelled, so the object receives
        ' only text the control accepted.
        SifrMasini.ImeMas = Me.txtImeMas.Text
    End Sub

    Private Sub txtLinija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLinija.Validated
        ' Option Strict Off lets this text assignment convert implicitly if Linija is not a
        ' String.
        SifrMasini.Linija = Me.txtLinija.Text
    End Sub

    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        SifrMasini.Sifra_Oe = Me.txtSifra_Oe.Text
    End Sub
    Private Sub txtSifra_MasVid_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_MasVid.Validated
        SifrMasini.Sifra_MasVid = Me.txtSifra_MasVid.Text
    End Sub

    Private Sub txtInv_Broj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInv_Broj.Validated
        SifrMasini.Inv_Broj = Me.txtInv_Broj.Text
    End Sub

    Protected Overrides Sub CistPregled()
        IzvMatic.PregMasini("G")
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        ' Upper bound 5 gives six entries, indexes 0 through 5.
        Dim defmeni(5) As String
        defmeni(0) = "a-sifr-mas"
        defmeni(1) = "a-opermas"
        defmeni(2) = "a-pricini-zastoj"
        defmeni(3) = "a-vnes-def-normi"
        defmeni(4) = "a-zastoi"
        defmeni(5) = "a-izvzastoi"
        Return defmeni
    End Function

End Class
