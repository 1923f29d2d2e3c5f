''' <summary>
''' Ekran za sprema (sifrovnik Spremac): sifra i ime. Sifrata e alfanumericka, so dolzina od
''' karakteristikite na sifrovnikot.
''' </summary>
Public Class MaskSpremac
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Bound object for the screen. Its DodeliOdObj event fills the two fields, and OdPocetok calls
    ''' the same handler directly after Odnovo.
    ''' </summary>
    Private WithEvents MojSpremac As BazaSpremac

    Private WithEvents txtSifra As Kluc
    Private GreskaProv As New ErrorProvider

    Dim WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Dim lblSifra As New Label
    Dim lblIme As New Label
    Dim grboxOsn As New System.Windows.Forms.GroupBox

    Public Sub New(ByVal LokObj As BazaSpremac, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        MojSpremac = LokObj
        MojSpremac.ImeTugaSifra = True
        ' The key field gets the object and the base form's four navigation buttons. It is built
        ' here, after MyBase.New, because those buttons come from the base form.
        txtSifra = New Kluc("Spremac", MojSpremac, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        ' txtIme was created with this error provider before the form existed, so the provider
        ' gets its container only when the screen is drawn.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("a-spremac", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)
        DodPole("Sifra", 5, lblSifra, txtSifra)
        ' The width of 30 matches the 30 passed to the StrTextBox constructor for the name.
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        txtIme.Font = New System.Drawing.Font(TekProm.fontTekNum, txtIme.Font.Size)
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MojSpremac.Odnovo()
        ' Odnovo resets the object, and the handler then copies its now-empty values into the
        ' fields.
        Call MojSpremac_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MojSpremac_DodeliOdObj() Handles MojSpremac.DodeliOdObj
        With MojSpremac
            txtSifra.Text = .Sif_Spremac
            txtIme.Text = .ImeSpremac
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        ' The name reaches the object only on Validated, so an edit stays on screen only until the
        ' focus leaves the field.
        MojSpremac.ImeSpremac = txtIme.Text
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 325
    End Function

End Class
