' Provides an edit form for one market record held in a BazaMarketi object. The constructor hands
' the object to the MaskOpst base, then builds the code field around the same object and the base
' form's four navigation buttons. NacrtajEkran lays out six labelled fields in one group. Data
' flows both ways: the object's DodeliOdObj event fills the boxes, and each box's Validated
' handler writes its accepted text back to the object. OdPocetok resets the object and reloads the
' boxes.
Option Explicit On


Partial Public Class MaskMarketi
    Inherits WTrgP.MaskOpst
    Private GreskaProv As New ErrorProvider
    Dim lblSifra As New Label
    Dim lblIme As New Label
    Dim lblIDServer As New Label
    Dim lblImeBaza As New Label
    ''' <summary>
    ''' The name box is handed GreskaProv, while the server and database boxes get Nothing in that
    ''' position.
    ''' </summary>
    Private WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    Private WithEvents txtSifra As Kluc
    Private WithEvents txtIDServer As New StrTextBox(30, "", True, Nothing)
    Private WithEvents txtImeBaza As New StrTextBox(15, "", True, Nothing)
    Dim lblBrVrab As New Label
    Private WithEvents txtBrVrab As New NumTextBox("+0")
    Dim lblMKvadr As New Label
    Private WithEvents txtMKvadr As New NumTextBox("+0")
    Private WithEvents MoiMarketi As BazaMarketi
    Dim grboxOsn As New GroupBox

    Private sPoraka As String = ""

    Dim MojFontLat As New Font(fontTekNum, 10)

    Public Sub New(ByVal LokObj As BazaMarketi, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MoiMarketi = LokObj
        ' This must run after MoiMarketi is assigned, or the Kluc would receive Nothing instead of
        ' the record object.
        txtSifra = New Kluc("Marketi", 6, MoiMarketi, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    'Подесува промена на боите, фонтовите и сл.
    Protected Overrides Sub NacrtajEkran()
        ' The provider shows its icons on the controls of its container, so it is attached to this
        ' form before any field is added.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma( _
                "meni-marketi", _
                550, _
                fontTekNum, _
                9 _
                )

        SetirajParamForma(TekProm.TipoviMaski.Mala)
        ' Fields added between NovGroup and ZavrsiGroup go into grboxOsn.
        NovGroup(grboxOsn)
        DodPole("m-sif_mark", 6, lblSifra, txtSifra)
        DodPole("m-ime_mark", 25, lblIme, txtIme)
        DodPole("m-IDServer", 25, lblIDServer, txtIDServer)
        DodPole("m-ime_baza", 15, lblImeBaza, txtImeBaza)
        DodPole("p-br_vrab", 6, lblBrVrab, txtBrVrab)
        DodPole("p-m_kvadr", 6, lblMKvadr, txtMKvadr)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        ' Only these two boxes switch to MojFontLat, a 10-point font built from fontTekNum; the
        ' other boxes keep the form's font.
        txtImeBaza.Font = MojFontLat
        txtIDServer.Font = MojFontLat
    End Sub

    Protected Overloads Overrides Sub OdPocetok()

        MoiMarketi.Odnovo()
        MoiMarketi_DodeliOdObj()
        ' ActiveControl is set only when the code box is both visible and enabled.
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If

    End Sub
    ''' <summary>
    ''' Runs when the object raises DodeliOdObj, and is also called directly by OdPocetok to refresh
    ''' the boxes after a reset.
    ''' </summary>
    Private Sub MoiMarketi_DodeliOdObj() Handles MoiMarketi.DodeliOdObj
        With MoiMarketi
            txtSifra.Text = .Sifra_Market
            txtIme.Text = .ImeMarketi
            txtIDServer.Text = .ID_Server
            txtImeBaza.Text = .Ime_Baza
            txtBrVrab.Text = .BrVrab
            txtMKvadr.Text = .MKvadr
        End With
    End Sub

    ''' <summary>
    ''' Validated fires only after the box loses focus and its validation is not cancelled, so only
    ''' accepted text reaches the object.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiMarketi.ImeMarketi = txtIme.Text
    End Sub

    Private Sub txtIDServer_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIDServer.Validated
        MoiMarketi.ID_Server = txtIDServer.Text
    End Sub

    Private Sub txtImeBaza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeBaza.Validated
        MoiMarketi.Ime_Baza = txtImeBaza.Text
    End Sub

    Private Sub txtBrVrab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrVrab.Validated
        MoiMarketi.BrVrab = txtBrVrab.Text
    End Sub

    Private Sub txtMKvadr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMKvadr.Validated
        MoiMarketi.MKvadr = txtMKvadr.Text
    End Sub

    ''' <summary>
    ''' Returns the keys of the three left-menu entries offered on this form.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregmarket", "a-orged", "a-pregorg"}
    End Function

End Class
