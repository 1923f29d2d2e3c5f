''' <summary>
''' Edit form for one assortment record held in a BazaAsortiman object. The constructor ties a Kluc
''' key box to that object and to the navigation buttons. NacrtajEkran lays out the code and name
''' fields, with captions resolved through AltIm, and the DodeliOdObj event fills both boxes from
''' the object. The name is written back on Validated, and DefMeniLevo picks the side menu entries
''' according to TekParam.DM5.
''' </summary>
Public Class MaskAsortiman

    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(100, "", False, GreskaProv)
    Private WithEvents txtSifra As Kluc
    Private WithEvents MojAsortiman As BazaAsortiman
    Private grboxOsn As New GroupBox
    Private lblIme As New Label
    Private lblSifra As New Label

    Public Sub New(ByVal LokObj As BazaAsortiman, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojAsortiman = LokObj

        ' The key box uses the navigation buttons made by InitializeComponent, so it must follow
        ' that call.
        txtSifra = New Kluc("Asortiman", 10, MojAsortiman, False, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)

        DodPole(AltIm.NajdiOpcImeMaska("p-sifra_asort"), 8, lblSifra, txtSifra)
        DodPole(AltIm.NajdiOpcImeMaska("p-ime_asort"), 30, lblIme, txtIme)
        ' The name box gets the Unicode form font.
        txtIme.Font = TekProm.FontMaskiUnicode
        ZavrsiGroup(624)
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub
    Protected Overrides Sub OdPocetok()
        MojAsortiman.Odnovo()
        MojAsortiman_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If

    End Sub
    Private Sub MojAsortiman_DodeliOdObj() Handles MojAsortiman.DodeliOdObj
        With MojAsortiman
            txtSifra.Text = .Sifra_Asort
            txtIme.Text = .Ime_Asort
        End With
    End Sub
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojAsortiman.Ime_Asort = txtIme.Text
    End Sub
    Protected Overrides Sub CistPregled()
        IzvMatic.PregAsortimani("G")
    End Sub
    Protected Overloads Overrides Function DefMeniLevo() As String()
        ' When DM5 is "D" the menu has ten entries, including "-" items; otherwise it has three.
        If TekParam.DM5 = "D" Then

            DefMeniLevo = New String() {"a-podgr", _
                               "a-grupi", "a-podoblast", "a-oblast", "a-asortiman", _
                               "-", "a-drgpodel", "a-drgpodel1", _
                               "-", "a-layoutunit"}
        Else
            DefMeniLevo = New String() {"a-preggr", "a-podgr", "a-pregpgr"}
        End If
    End Function


End Class
