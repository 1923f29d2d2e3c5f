Partial Class MaskPlanPro
    Inherits MaskOpst

    Private GreskaProv As New ErrorProvider()

    Private lblSifGrOrg As New Label()
    Private lblImeGrOrg As New Label()
    Private lblSifNar As New Label()
    Private lblImeNar As New Label()
    Private lblBrPlan As New Label
    Private WithEvents txtSifGrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, GreskaProv)
    Private WithEvents txtSifNar As New TugaSifra("TipNarac", 3, lblImeNar, GreskaProv)
    Private WithEvents txtBrPlan As New OpstTextBox()
    Private lblDatPlan As New Label
    Private WithEvents txtDatPlan As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblZaDatumOd As New Label
    Private WithEvents txtZaDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtZaDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblZabelPlan As New Label()
    Private txtZabelPlan As New OpstTextBox
    Private WithEvents cmdPoRecept As New Button()

    Private grboxOsn As New GroupBox()

    Private WithEvents cmdPoSostav As New Button()
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtEdM As New OpstTextBox
    Private WithEvents txtKontrSer As New OpstTextBox
    Private WithEvents txtKolic As New NumTextBox()
    Private WithEvents txtZaliha As New NumTextBox()
    Private WithEvents txtKoefic As New NumTextBox()
    Private WithEvents txtPotrebno As New NumTextBox()
    Private WithEvents txtPresm_Kolic As New NumTextBox()


    Private pnlStavki As New Panel()
    Private WithEvents lstStavki As NasLstEd
    Private txtImeArt2 As New OpstTextBox
    Private WithEvents txtSifArt2 As New TugaSifra("KatArt", 6, txtImeArt2, Nothing)
    Private WithEvents txtEdM2 As New OpstTextBox
    Private WithEvents txtKontrSer2 As New OpstTextBox
    Private WithEvents txtKolic2 As New NumTextBox()
    Private WithEvents txtZaliha2 As New NumTextBox()
    Private WithEvents txtKoefic2 As New NumTextBox()
    Private WithEvents txtPotrebno2 As New NumTextBox()
    Private WithEvents txtPresm_Kolic2 As New NumTextBox()
    Private pnlStavki2 As New Panel()
    Private WithEvents lstStavki2 As NasLstEd

    Private lblpSumPlan As New Label
    Private lblSumPlan As New Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskFinDok
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFinDok"

    End Sub

#End Region

End Class
