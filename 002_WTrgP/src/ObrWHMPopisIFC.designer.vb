Partial Class ObrWHMPopisIFC
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider()
    Private grboxOsn As New GroupBox()

    Private lblDatumPopis As New System.Windows.Forms.Label()
    Private WithEvents txtDatumPopis As New DatumTextBox()

    Private lblOrgEd As New System.Windows.Forms.Label()
    Private lblImeOrgEd As New System.Windows.Forms.Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)

    Private lblOrgEdWHM As New System.Windows.Forms.Label()
    Private lblImeOrgEdWHM As New System.Windows.Forms.Label()
    Private WithEvents txtOrgEdWHM As New TugaSifra("OrgEd", 3, lblImeOrgEdWHM, GreskaProv, True)

    Private lblDivizija As New System.Windows.Forms.Label()
    Private WithEvents lstDivizija As New OpstTugaComboBox("Divizii", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Private lblDetalnoPoLokac As New System.Windows.Forms.Label()
    Private WithEvents chDetalnoPoLokac As New OpstCheckBox()

    ' UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
