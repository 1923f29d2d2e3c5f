' A data-entry form for one line record held in a BazaLinii object, following the same MaskOpst
' pattern as the other mask forms. DodeliOdObj pushes the object's fields into the boxes, and the
' name box's Validated handler writes its text back. OdPocetok resets the object and redisplays
' it. The code box has no Validated handler here, so only the name is copied back by this form.
Option Strict On
Option Explicit On 

Public Class MaskLinii
    Inherits WTrgP.MaskOpst

    Private WithEvents txtSifra As Kluc
    Private WithEvents txtImeLinija As WTrgP.StrTextBox
    Private WithEvents SifrLinii As BazaLinii
    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private lblSifraLinija As System.Windows.Forms.Label
    Private lblImeLinija As System.Windows.Forms.Label
    Private grboxOsn As System.Windows.Forms.GroupBox
    Private sPoraka As String

    Public Sub New(ByVal LokObj As BazaLinii, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        GreskaProv = New System.Windows.Forms.ErrorProvider
        txtImeLinija = New WTrgP.StrTextBox(40, "", False, GreskaProv)

        lblSifraLinija = New System.Windows.Forms.Label
        lblImeLinija = New System.Windows.Forms.Label

        Me.grboxOsn = New System.Windows.Forms.GroupBox
        sPoraka = ""
        InitializeComponent()
        Me.SifrLinii = LokObj
        ' Kluc gets length 15 and True as its fourth argument, and is created after SifrLinii is
        ' assigned so that it receives the live object.
        txtSifra = New Kluc("Linii", 15, Me.SifrLinii, True, Me.cmdNazad, Me.cmdNapred, Me.cmdPrv, Me.cmdPosleden)

    End Sub

    Protected Overloads Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-tar", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        ' Label keys are passed straight to DodPole here, without a NajdiOpcImeMaska lookup.
        DodPole("h-sifra-linija", 15, lblSifraLinija, txtSifra)
        DodPole("h-ime-linija", 30, lblImeLinija, txtImeLinija)

        ZavrsiGroup(624)

    End Sub

    Protected Overloads Overrides Sub DrugoLoad()
        ' Focus moves to the code box only if it can take it.
        If txtSifra.Visible = True And txtSifra.Enabled = True Then Me.ActiveControl = txtSifra
    End Sub

    Protected Overloads Overrides Sub OdPocetok()

        SifrLinii.Odnovo()

        SifrLinii_DodeliOdObj()

        If txtSifra.Visible = True And txtSifra.Enabled = True Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub SifrLinii_DodeliOdObj() Handles SifrLinii.DodeliOdObj
        With SifrLinii
            ' Sifra_Linija is assigned to Text directly, with no Konv.ObjVoStr conversion.
            txtSifra.Text = .Sifra_Linija
            Me.txtImeLinija.Text = .ImeLinija
        End With
    End Sub

    Private Sub txtImeLinija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeLinija.Validated
        SifrLinii.ImeLinija = txtImeLinija.Text
    End Sub

    Protected Overloads Overrides Sub CistPregled()
        IzvMatic.PregLinii("G")
    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    Protected Overloads Overrides Function DefMeniLevo() As String()
        Dim TekAkcii() As String

        ' Six action keys, indices 0 to 5.
        ReDim TekAkcii(5)
        TekAkcii(0) = "a-sifr-mas"
        TekAkcii(1) = "a-opermas"
        TekAkcii(2) = "a-pricini-zastoj"
        TekAkcii(3) = "a-vnes-def-normi"
        TekAkcii(4) = "a-zastoi"
        TekAkcii(5) = "a-izvzastoi"
        Return TekAkcii


    End Function

End Class
