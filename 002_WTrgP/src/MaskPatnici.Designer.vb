Partial Class MaskPatnici
    Inherits WTrgP.MaskOpst

    Private GreskaProv As New ErrorProvider()

    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private WithEvents txtAdresa As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtAdresa2 As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtSMesto As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtPosta As New StrTextBox(5, "", True, GreskaProv)
    Private WithEvents txtZemja As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtAktiven As New StrTextBox(1, "NA", True, GreskaProv)
    Private WithEvents txtTelefon As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtTelmobil As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtFax As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtEmail As New StrTextBox(25, "", True, GreskaProv)
    Private WithEvents txtLK As New StrTextBox(13, "", True, GreskaProv)
    Private WithEvents txtSopst_mat As New StrTextBox(13, "", True, GreskaProv)

    Private lblDivizija As New Label()
    Private lblImeDivizija As New Label()
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

    Private lblTrosM As New Label()
    Private lblImeTrosM As New Label()
    Private WithEvents txtSifra_TrosM As New TugaSifra("TrosokMesto", 4, lblImeTrosM, GreskaProv)

    Private lblSifra As New Label()
    Private lblIme As New Label()
    Private lblAdresa As New Label()
    Private lblAdresa2 As New Label()
    Private lblSMesto As New Label()
    Private lblPosta As New Label()
    Private lblZemja As New Label()
    Private lblAktiven As New Label()
    Private lblTelefon As New Label()
    Private lblTelmobil As New Label()
    Private lblFax As New Label()
    Private lblEmail As New Label()
    Private lblLK As New Label()
    Private lblSopst_mat As New Label()
    Private lblDod_Akt As New Label()
    Private lblProcNagr As New Label()
    Private lblOsnPlata As New Label()

    Private WithEvents txtProcNagr As New NumTextBox()
    Private WithEvents txtOsnPlata As New NumTextBox()

    Private lblOE_OS As New Label()
    Private lblImeOE_OS As New Label()
    Private WithEvents txtOE_OS As New TugaSifra("OrgEd", 3, lblImeOE_OS, GreskaProv, True)
    Private lblOE_REK As New Label()
    Private lblImeOE_REK As New Label()
    Private WithEvents txtOE_REK As New TugaSifra("OrgEd", 3, lblImeOE_REK, GreskaProv, True)
    Private lblOE_REP As New Label()
    Private lblImeOE_REP As New Label()
    Private WithEvents txtOE_REP As New TugaSifra("OrgEd", 3, lblImeOE_REP, GreskaProv, True)

    Private grboxDrug As New System.Windows.Forms.GroupBox()
    Private grboxOsn As New System.Windows.Forms.GroupBox()
    Private lblDaliMan As New System.Windows.Forms.Label()
    Private lblDaliManDod As New System.Windows.Forms.Label()
    Private WithEvents txtDaliMan As New StrTextBox(1, "MR ", True, GreskaProv)
    Private lblKadeRab As New System.Windows.Forms.Label()
    Private lblKadeRabDod As New System.Windows.Forms.Label()
    Private WithEvents txtKadeRab As New StrTextBox(1, "123 ", True, GreskaProv)
    Private lblOE_OSB As New System.Windows.Forms.Label()
    Private lblImeOE_OSB As New System.Windows.Forms.Label()
    Private WithEvents txtOE_OSB As New TugaSifra("OrgEd", 3, lblImeOE_OSB, GreskaProv, True)

    Private WithEvents txtSifra As Kluc

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskPatnici
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskPatnici"

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
