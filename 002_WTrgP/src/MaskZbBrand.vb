''' <summary>
''' Ekran za zbirnite brendovi (grupi na brendovi, sifrovnik DrgPodel1): sifra i ime.
''' </summary>
Public Class MaskZbBrand
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Its DodeliOdObj event refreshes both fields through MojZbBrand_DodeliOdObj.
    ''' </summary>
    Private WithEvents MojZbBrand As BazaZbBrand

    Private WithEvents txtSifra As Kluc
    Private GreskaProv As New ErrorProvider

    Dim WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Dim lblSifra As New Label
    Dim lblIme As New Label
    Dim grboxOsn As New System.Windows.Forms.GroupBox

    Public Sub New(ByVal LokObj As BazaZbBrand, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        MojZbBrand = LokObj
        ' Set before the key field below is built on this object.
        MojZbBrand.ImeTugaSifra = True
        ' Built here rather than as a field initializer because it needs MojZbBrand, which is set
        ' just above, and the base form's navigation buttons.
        txtSifra = New Kluc("DrgPodel1", 5, MojZbBrand, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("zbbrand", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)
        DodPole("Sifra", 4, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Switches the name box to the numeric font but keeps its current size.
        txtIme.Font = New System.Drawing.Font(TekProm.fontTekNum, txtIme.Font.Size)
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Resets the object, then refreshes the screen directly from it.
        MojZbBrand.Odnovo()
        Call MojZbBrand_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MojZbBrand_DodeliOdObj() Handles MojZbBrand.DodeliOdObj
        With MojZbBrand
            txtSifra.Text = CStr(.Sifra_ZBrand)
            txtIme.Text = .ImeBrend
        End With
    End Sub

    ''' <summary>
    ''' Only the name is pushed back to the object; the code field has no Validated handler here.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojZbBrand.ImeBrend = txtIme.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"a-podgr", "a-grupi", "a-drgpodel", "a-drgpodel1"}
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 325
    End Function

End Class
