''' <summary>
''' A data-entry form derived from MaskOpst that edits one BazaBrojacVlezDen record. NacrtajEkran
''' lays out five fields in one group box, then marks the Sifra_Oe, Kapija and Biznis_Den fields as
''' DelOdKluc, so these three together act as the key. MojBrojacVlezDen_DodeliOdObj fills every
''' field from the object, and the Validated handlers write each field back one at a time.
''' CistPregled opens a listing through IzvMatic that covers today through the next 60 days.
''' </summary>
Public Class MaskBrojacVlezDen
    Inherits WTrgP.MaskOpst
    Private WithEvents MojBrojacVlezDen As BazaBrojacVlezDen
    Private GreskaProv As New ErrorProvider

#Region "Objekti na maska      " '  &&&&&&&&&&&&&&&&&&&&&&&&&&&&

    Dim lblSifra_Oe As New Label      '=1=
    Private WithEvents txtSifra_Oe As TugaSifra
    Dim lblKapija As New Label    '=2=
    Dim WithEvents txtKapija As New NumTextBox(True)
    Dim lblBiznis_Den As New Label    '=3=
    Dim WithEvents txtBiznis_Den As New DatumTextBox
    Dim lblBrVlezovi As New Label    '=4=
    Dim WithEvents txtBrVlezovi As New NumTextBox(True)
    Dim lblOpisVlez As New Label    '=5=
    Dim WithEvents txtOpisVlez As New OpstTextBox
    Dim lblImeOe As New Label
    Dim grboxOsn As New System.Windows.Forms.GroupBox

#End Region

#Region "Konstruktor za MaskBrojacVlezDen "
    Public Sub New(ByVal LokObj As BazaBrojacVlezDen, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' Field initializers run right after MyBase.New, so lblImeOe and GreskaProv already exist
        ' when the TugaSifra receives them here, before InitializeComponent.
        txtSifra_Oe = New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)

        InitializeComponent()
        MojBrojacVlezDen = LokObj

    End Sub
#End Region

#Region "NacrtajEkran           " '  &&&&&&&&&&&&&&&&&&&&&&&&&&&&

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovGroup(grboxOsn)
        ' Places the code box with lblImeOe beside it, so the name that matches the code appears
        ' next to the entered value.
        DodPoleOpis("m-oe", 6, lblSifra_Oe, Me.txtSifra_Oe, Me.lblImeOe, 10)
        DodPole("m-kapija", 5, lblKapija, txtKapija)
        DodPole("datum", 10, lblBiznis_Den, txtBiznis_Den)
        DodPole("m-brvlez", 10, lblBrVlezovi, txtBrVlezovi)
        DodPole("m-opis", 10, lblOpisVlez, txtOpisVlez)
        ZavrsiGroup(624)

        ' Set after the fields are added, so it marks controls that are already placed on the
        ' form.
        txtSifra_Oe.DelOdKluc = True
        txtKapija.DelOdKluc = True
        txtBiznis_Den.DelOdKluc = True

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Oe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 300
    End Function

    Protected Overrides Sub OdPocetok()
        MojBrojacVlezDen.Odnovo()
        Call MojBrojacVlezDen_DodeliOdObj()
        ' Unlike the other forms, this moves focus without first checking that the field is
        ' visible and enabled.
        Me.ActiveControl = txtSifra_Oe
    End Sub
#End Region

    Private Sub MojBrojacVlezDen_DodeliOdObj() Handles MojBrojacVlezDen.DodeliOdObj
        With MojBrojacVlezDen
            txtSifra_Oe.Text = .Sifra_Oe
            txtKapija.Text = .Kapija
            txtBiznis_Den.Text = .Biznis_Den
            txtBrVlezovi.Text = .BrVlezovi
            txtOpisVlez.Text = .OpisVlez
        End With
    End Sub

    Private Sub txtSifra_oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        MojBrojacVlezDen.Sifra_Oe = txtSifra_Oe.Text
    End Sub
    Private Sub txtKapija_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKapija.Validated
        MojBrojacVlezDen.Kapija = txtKapija.Text
    End Sub
    Private Sub txtBiznis_Den_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBiznis_Den.Validated
        MojBrojacVlezDen.Biznis_Den = txtBiznis_Den.Text
    End Sub
    Private Sub txtBrVlezovi_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBrVlezovi.Validated
        MojBrojacVlezDen.BrVlezovi = txtBrVlezovi.Text
    End Sub
    Private Sub txtOpisVlez_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOpisVlez.Validated
        MojBrojacVlezDen.OpisVlez = txtOpisVlez.Text
    End Sub

    Protected Overrides Sub CistPregled()
        Dim vo_D As Date = System.DateTime.Today
        ' Passes the text currently in txtKapija, even if it has not yet validated into the
        ' object. The two dates are today and today plus 60 days, so a form opened on day N covers
        ' day N through day N+60.
        IzvMatic.PregBrojacVlezDen("G", "", txtKapija.Text, vo_D, vo_D.AddDays(60))
    End Sub
End Class
