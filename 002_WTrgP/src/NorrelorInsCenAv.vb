' A selection form for a group code, a subgroup code and an article range. On load it restores the
' group and subgroup last remembered in TekParam and shows their names. Validating the group
' passes it to the subgroup field as a filter and clears a subgroup that no longer fits.
' Confirming sets bIzbra, stores both codes back into TekParam for the next opening, and closes
' the form.
Imports System.ComponentModel


Partial Public Class NorrelorInsCenAv
    Inherits NorrelorOpst

    Dim GreskaProv As New ErrorProvider()

    Dim lblTekGr As New Label
    Dim lblImeTekGr As New Label
    Public WithEvents txtTekGr As New TugaSifra("Grupi", 3, lblImeTekGr, Nothing)

    Dim lblTekPGr As New Label
    Dim lblImeTekPGr As New Label
    Public WithEvents txtTekPGr As New TugaSifra("Podgrupi", 6, lblImeTekPGr, Nothing)

    Dim lblArt As New Label
    Dim lblImeArt As New Label
    Public WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Dim lblArtDo As New Label
    Dim lblImeArtDo As New Label
    Public WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)


    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Protected Overrides Function ImeIzvestaj() As String

        Return ""

    End Function


    Protected Overrides Function TocnaVisina() As Integer

        Return 350

    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)


        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("Grupa", 6, lblTekGr, txtTekGr, lblImeTekGr, 20)
        DodPoleOpisMe("Podgrupa", 6, lblTekPGr, txtTekPGr, lblImeTekPGr, 20)
        DodPoleOpisMe("p-art", 15, lblArt, txtArt, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 15, lblArtDo, txtArtDo, lblImeArtDo, 15)


        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        ' The form is widened by a fixed 180 pixels after the base layout.
        Me.Width += 180

        ' The name labels are filled from the restored codes so that the labels match the codes
        ' before the user edits anything.
        txtTekGr.Text = TekParam.TekGrPamti
        lblImeTekGr.Text = BazaGrupi.ImeDaj(txtTekGr.Text)
        txtTekPGr.Text = TekParam.TekPGrPamti
        lblImeTekPGr.Text = BazaPodgrupi.ImeDaj(txtTekPGr.Text)

        Me.ActiveControl = txtTekGr

    End Sub

    Public Property Sifra_Gr() As String
        Get
            ' The getters return trimmed codes, while the setters store the value exactly as
            ' given.
            Return txtTekGr.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtTekGr.Text = Value
        End Set
    End Property
    Public Property Sifra_PGr() As String
        Get
            Return txtTekPGr.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtTekPGr.Text = Value
        End Set
    End Property
    Protected Overrides Sub IzvrsiPrikaz()

        bIzbra = True

        ' The untrimmed text is remembered, so DrugoLoad restores exactly what was typed.
        TekParam.TekGrPamti = txtTekGr.Text
        TekParam.TekPGrPamti = txtTekPGr.Text

        Me.Close()

    End Sub

    Private Sub txtTekGr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTekGr.Validated

        Try
            ' The subgroup field receives the group code as a filter, including when the group is
            ' blank.
            Me.txtTekPGr.SifKupKartFilt = Me.txtTekGr.Text

            If Me.txtTekGr.Text.Trim = "" Then
                Me.txtTekPGr.Text = ""
                lblImeTekPGr.Text = ""
            Else
                ' A subgroup is kept only if it begins with the trimmed group code. For example,
                ' group "01" keeps subgroup "0105" but clears "0205". Any exception here is
                ' swallowed.
                If txtTekPGr.Text.StartsWith(txtTekGr.Text.Trim) = False Then
                    Me.txtTekPGr.Text = ""
                    lblImeTekPGr.Text = ""
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub


End Class
