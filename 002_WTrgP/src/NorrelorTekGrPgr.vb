''' <summary>
''' A dialog that picks a current group and subgroup, prefilled from TekParam.TekGrPamti and
''' TekPGrPamti and written back there on confirmation. DrugoLoad fills the codes and their names,
''' and txtTekGr_Validated keeps the subgroup consistent with the chosen group. IzvrsiPrikaz sets
''' bIzbra, stores both codes and closes, after which a caller can read Sifra_Gr and Sifra_PGr.
''' </summary>
Public Class NorrelorTekGrPgr
    Inherits NorrelorOpst
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        GreskaProv = New System.Windows.Forms.ErrorProvider

        lblTekGr = New System.Windows.Forms.Label
        lblImeTekGr = New System.Windows.Forms.Label
        txtTekGr = New TugaSifra("Grupi", 3, lblImeTekGr, Nothing)
        lblTekPGr = New System.Windows.Forms.Label
        lblImeTekPGr = New System.Windows.Forms.Label
        txtTekPGr = New TugaSifra("Podgrupi", 6, lblImeTekPGr, Nothing)

        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " funkcii "
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return 250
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
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' The width grows by 150 each time the form loads, on top of whatever the layout produced.
        Me.Width = Me.Width + 150
        txtTekGr.Text = TekParam.TekGrPamti
        ' The name labels are filled from the stored codes, so the dialog opens showing both
        ' names.
        lblImeTekGr.Text = BazaGrupi.ImeDaj(txtTekGr.Text)
        txtTekPGr.Text = TekParam.TekPGrPamti
        lblImeTekPGr.Text = BazaPodgrupi.ImeDaj(txtTekPGr.Text)
        Me.ActiveControl = txtTekGr
    End Sub

    Property Sifra_Gr() As String
        Get
            ' The getters trim, while the setters write the value as given and do not refresh the
            ' name labels.
            Return txtTekGr.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtTekGr.Text = Value
        End Set
    End Property

    Property Sifra_PGr() As String
        Get
            Return txtTekPGr.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtTekPGr.Text = Value
        End Set
    End Property


    Protected Overrides Sub IzvrsiPrikaz()
        ' bIzbra marks a confirmed choice; closing the form any other way leaves it unchanged.
        bIzbra = True
        ' The untrimmed text is stored, unlike the trimmed value that Sifra_Gr returns.
        TekParam.TekGrPamti = txtTekGr.Text
        TekParam.TekPGrPamti = txtTekPGr.Text
        Me.Close()
    End Sub

    Private Sub txtTekGr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTekGr.Validated
        Try
            ' The subgroup filter is set before the empty check, so clearing the group also clears
            ' the filter.
            txtTekPGr.SifKupKartFilt = txtTekGr.Text
            If txtTekGr.Text.Trim = "" Then
                txtTekPGr.Text = ""
                lblImeTekPGr.Text = ""
                Exit Sub
            End If

            ' A subgroup survives only if it begins with the group code. With group "12", subgroup
            ' "1204" is kept and "1304" is cleared along with its name.
            If Not txtTekPGr.Text.StartsWith(txtTekGr.Text.Trim) Then
                txtTekPGr.Text = ""
                lblImeTekPGr.Text = ""
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
