' Form that shows and edits one BazaStilovi record through a code box and a name box. Object
' values reach the boxes through its DodeliOdObj event, and the name box writes back when it
' validates.
Option Strict On
Option Explicit On 

Imports System.ComponentModel
Imports System.Windows.Forms

Public Class MaskStilovi
    Private WithEvents MojStilovi As BazaStilovi

    Sub New(ByVal LokObj As BazaStilovi, ByVal AktMoznost As String)
        ' This call is required by the Windows Form Designer.
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()


        ' Assigning the WithEvents field hooks DodeliOdObj, and it must precede the Kluc
        ' constructor, which receives this field.
        MojStilovi = LokObj
        txtSifra = New Kluc("Stil", 40, MojStilovi, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("a-stilovi", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("Sifra", 6, lblSifra, txtSifra)
        DodPole("Ime", 35, lblIme, txtIme)
        ZavrsiGroup(631)
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        Me.Width = Me.Width + 50
        txtIme.Font = FontMaskiUnicode
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function
    Protected Overrides Sub OdPocetok()
        ' Calls Odnovo before copying, so the boxes show the object's state after that call.
        MojStilovi.Odnovo()
        MojStilovi_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MojStilovi_DodeliOdObj() Handles MojStilovi.DodeliOdObj
        With MojStilovi
            Me.txtSifra.Text = .Sifra_Stil
            Me.txtIme.Text = .ImeStil
        End With
    End Sub
    ''' <summary>
    ''' Validated runs only after validation succeeds, so rejected text never reaches ImeStil.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojStilovi.ImeStil = txtIme.Text
    End Sub

    Protected Overrides Sub CistPregled()
        IzvMatic.PreglStilovi("G")
    End Sub
End Class
