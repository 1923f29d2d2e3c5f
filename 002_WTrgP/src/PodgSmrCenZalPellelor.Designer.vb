Partial Class PodgSmrCenZalPellelor
    Inherits WTrgP.PodgOpst

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgSmrCenZalPellelor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgSmrZal"

    End Sub

#Region " komponenti: textBox,checkbox,...  "

#Region " pomosni komponeti koi ne gi razmeruvame "
    Private GreskaProv As New ErrorProvider()

    Private lblOrgEd As New Label()
    Private lblImeOrgEd As New Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label()
    Private lblGImeOrgEd As New Label()
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)

#End Region

    Private lblStavki As New System.Windows.Forms.Label()
    Private chStavki As New OpstCheckBox()

    Private lblDanok As New System.Windows.Forms.Label()
    Private chDanok As New OpstCheckBox()

#Region " podatoci na Forma Podaga: "
    Private lblPodr As New System.Windows.Forms.Label()
    Private WithEvents lstPodr As New OpstListBox()
    Private grboxPodr As New System.Windows.Forms.GroupBox()

    Private grboxOrg As New System.Windows.Forms.GroupBox()
    Private lblGrupiraj As New System.Windows.Forms.Label()  'left-kolona
    Private lstGrupiraj As New OpstChkListBox() 'right-kolona

    Private lblPodg As New System.Windows.Forms.Label()
    Private WithEvents lstSifPodg As New OpstTugaComboBox("Podgrupi", True, IIf(TekParam.AlfaPodgrupa = "D", OpstSifrovnik.KakovSifrovnikString.ImePaSifra, OpstSifrovnik.KakovSifrovnikString.SifraPaIme))

    Private lblDrugo1 As New System.Windows.Forms.Label()
    Private WithEvents lstDrugo1 As New OpstTugaComboBox("Drugo1", False, OpstSifrovnik.KakovSifrovnikString.SamoIme)

    Private lblPodvProsek As New Label()
    Private chkPodvProsek As New OpstCheckBox()
#End Region ' komponenti: textBox,checkbox,...

#End Region

End Class
