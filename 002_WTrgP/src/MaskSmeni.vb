' Edits shift records held in a BazaSmeni object. Validated handlers write the name and active
' flag into the object, and its DodeliOdObj event copies the code, name and flag back into the
' fields. The code field is a Kluc wired to the form's navigation buttons. DrugoLoad and OdPocetok
' both prefill it with the value from BazaSmeni.SledenBrojOdSmeni, passed through
' TekProm.SrediSifra.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient

Public Class MaskSmeni
    Inherits MaskOpst

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Dim lblSifra_Smeni As New System.Windows.Forms.Label
    Dim lblIme_Smeni As New System.Windows.Forms.Label
    Dim lblAktivna As New Label

    Dim grboxOsn As New GroupBox
    Private WithEvents txtIme_Smeni As New OpstTextBox
    Private WithEvents txtAktivna As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtSifra_Smeni As Kluc
    Private WithEvents MoiSmeni As BazaSmeni

    Public Sub New(ByVal LokObj As BazaSmeni, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        '---------
        InitializeComponent()
        '---------
        MoiSmeni = LokObj

        ' Built in the constructor rather than as a field initializer because it needs MoiSmeni,
        ' assigned just above, and the base form's navigation buttons.
        txtSifra_Smeni = New Kluc("Smeni", 2, MoiSmeni, False, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovGroup(grboxOsn)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-sifSmena"), 2, lblSifra_Smeni, txtSifra_Smeni, lblIme_Smeni, 30)
        DodPole("m-ime", 30, lblIme_Smeni, txtIme_Smeni)
        DodPole("m-aktiven", 2, lblAktivna, txtAktivna)
        ZavrsiGroup(24 * 26)

    End Sub


    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Smeni
        txtSifra_Smeni.Text = TekProm.SrediSifra(BazaSmeni.SledenBrojOdSmeni(modPrv.cn).Trim, 1)
    End Sub


    Protected Overrides Sub OdPocetok()
        MoiSmeni.Odnovo()
        ' Repaints from the reset object first, then overwrites the code with a fresh one when the
        ' field is usable; SelectAll lets the user type over the prefilled value.
        MoiSmeni_DodeliOdObj()
        If txtSifra_Smeni.Visible And txtSifra_Smeni.Enabled Then
            Me.ActiveControl = txtSifra_Smeni
            txtSifra_Smeni.Text = TekProm.SrediSifra(BazaSmeni.SledenBrojOdSmeni(modPrv.cn).Trim, 1)
        End If
        txtSifra_Smeni.SelectAll()
    End Sub

    Private Sub MoiSmeni_DodeliOdObj() Handles MoiSmeni.DodeliOdObj
        With MoiSmeni
            txtSifra_Smeni.Text = .Sifra_Smena.Trim
            txtIme_Smeni.Text = .Ime_Smena.Trim
            txtAktivna.Text = .Aktivna

        End With

    End Sub

    Private Sub txtIme_Smeni_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme_Smeni.Validated
        MoiSmeni.Ime_Smena = txtIme_Smeni.Text
    End Sub


    Private Sub txtAktivna_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktivna.Validated
        MoiSmeni.Aktivna = txtAktivna.Text
    End Sub

End Class
