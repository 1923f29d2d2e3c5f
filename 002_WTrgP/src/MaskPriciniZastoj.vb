''' <summary>
''' A MaskOpst form for editing one BazaPriciniZaZastoj record, which has a code and a name. The
''' constructor binds the object and wraps the code box in a Kluc with the navigation buttons. A
''' DodeliOdObj event copies both properties into the boxes, and validating txtImePZ writes the name
''' back. OdPocetok resets the object with Odnovo and refills the boxes itself, and CistPregled
''' calls IzvMatic.PregPriciniZastoj with "G".
''' </summary>
Public Class MaskPriciniZastoj
    Inherits WTrgP.MaskOpst
    Private WithEvents PriciniZaZastoj As BazaPriciniZaZastoj
    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaPriciniZaZastoj, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        PriciniZaZastoj = LokObj
        ' The length 20 matches the width given to the code field in NacrtajEkran.
        txtSifra = New Kluc("PriciniZaZastoj", 20, PriciniZaZastoj, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = CType(Me, ContainerControl)
        OpstiPodatociForma("meni-tar", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("h-sifr-pz", 20, lblSifraPZ, txtSifra)
        DodPole("h-ime-pz", 35, lblImePZ, txtImePZ)
        ZavrsiGroup(624)
    End Sub
    Protected Overrides Sub DrugoLoad()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub
    Protected Overrides Sub OdPocetok()
        PriciniZaZastoj.Odnovo()
        PriciniZaZastoj_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub
    Private Sub PriciniZaZastoj_DodeliOdObj() Handles PriciniZaZastoj.DodeliOdObj
        With PriciniZaZastoj
            txtSifra.Text = .Sifra_PZ
            txtImePZ.Text = .ImePZ
        End With
    End Sub
    Protected Overrides Sub CistPregled()
        IzvMatic.PregPriciniZastoj("G")
    End Sub

#Region "destruktori"
    Private Sub txtImePZ_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImePZ.Validated
        ' Stored untrimmed, as typed.
        PriciniZaZastoj.ImePZ = txtImePZ.Text
    End Sub
#End Region
    Protected Overrides Function TocnaVisina() As Integer
        ' Returns 300 for this two-field layout.
        Return 300
    End Function
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-sifr-mas", "a-opermas", "a-pricini-zastoj", "a-vnes-def-normi", "a-zastoi", "a-izvzastoi"}
    End Function

End Class
