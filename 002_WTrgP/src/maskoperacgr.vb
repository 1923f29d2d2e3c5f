' Edits one BazaOperacGr record. It follows the same pattern as the other masks: the base form
' gets the object, and a Kluc with navigation buttons replaces the key box. DodeliOdObj fills the
' code and name boxes from the object. Validated on the name box copies edits back. OdPocetok
' resets the object and refreshes the screen.
Imports WTrgP.Opsti
Imports WTrgP.SrcTabeli
Imports WTrgP.TP
Imports WTrgP.OobjBazi
Public Class MaskOperacGr

    Private WithEvents MojOperacGr As BazaOperacGr

    Public Sub New(ByVal LokObj As BazaOperacGr, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojOperacGr = LokObj
        ' Created after InitializeComponent, so this Kluc replaces the designer instance. It is
        ' bound to MojOperacGr and the first, previous, next and last buttons.
        txtSifra = New Kluc("OperacGr", 6, MojOperacGr, True, Me.cmdNazad, Me.cmdNapred, Me.cmdPrv, Me.cmdPosleden)
    End Sub

    Dim bGridAktiven As Boolean = False
    Protected Overrides Sub NacrtajEkran()
        Dim wFont As New System.Drawing.Font(fontTekNum, 10)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-gr_Diviz", 550, fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("Sifra", 10, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)
        wFont.Dispose()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Unlike OdPocetok, focus goes to the key box here without checking Visible or Enabled.
        Me.ActiveControl = txtSifra
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function
    Protected Overrides Sub OdPocetok()
        MojOperacGr.Odnovo()
        ' Calls the handler directly after Odnovo so the boxes match the reset object.
        MojOperacGr_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

    Private Sub MojOperacGr_DodeliOdObj() Handles MojOperacGr.DodeliOdObj
        With MojOperacGr
            txtSifra.Text = .Sif_OperGr
            txtIme.Text = .ImeOperGr
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojOperacGr.ImeOperGr = txtIme.Text
    End Sub
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Overrides the base default to return True for this form.
        Return True
    End Function
    Protected Overrides Sub CistPregled()
        IzvMatic.PreglOperacGr("G")
    End Sub

End Class
