Partial Class PodgSMAkciskaProd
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
        'PodgSMAkciskaProd
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgSMAkciskaProd"

    End Sub

#Region " komponenti: textBox,checkbox,...  "

#Region " pomosni komponeti koi ne gi razmeruvame "
    Private GreskaProv As New ErrorProvider()

    Private KojaFirma As String = TekParam.KojaFirma.Trim
    Private bPrikCTAB As String = TekParam.ZemiStr("akt_ctab_a").Trim.PadRight(5)

    Private lblOrgEd As New Label()
    Private lblImeOrgEd As New Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label()
    Private lblGImeOrgEd As New Label()
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)

#End Region

#Region " psod:  datum od-do, organizaciona edinica"
    Private lblOd As New System.Windows.Forms.Label(), lblDo As New System.Windows.Forms.Label(), lblCh As New System.Windows.Forms.Label()
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)  'm-datdok
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)  'm-datdok
    Private chSite As New OpstCheckBox()
#End Region

    Private lblAkcId As New Label()
    Private txtAkcId As New OpstTextBox()

    Private lblDnevno As New Label()
    Private WithEvents chDnevno As New OpstCheckBox()

    Private lblPrikPoObj As New System.Windows.Forms.Label()
    Private WithEvents chPrikPoObj As New OpstCheckBox()

    Private lblbtnArt As New Label()
    Private WithEvents btnArt As New System.Windows.Forms.Button()

    Private PU As New NasPanelPopUpArtikli()

    Private lblOrgKoloni As New Label()
    Private WithEvents chOrgKoloni As New OpstCheckBox()
#End Region

End Class
