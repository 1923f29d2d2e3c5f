Partial Class ObrRasprPopis
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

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
        'ObrRasprPopis
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Name = "ObrRasprPopis"

    End Sub

#End Region

    Private GreskaProv As New ErrorProvider '      Za prikaz na greski

#Region "Deklarirani Controls --------------------------------------------"

    Private lblSifOE, lblImeOE As New System.Windows.Forms.Label
    Private lblDatum As New System.Windows.Forms.Label, lblDatZal As New System.Windows.Forms.Label
    Private lblCh As New System.Windows.Forms.Label
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
    Private WithEvents txtDatum, txtDatZal As New DatumTextBox
    Private chZalNaDat As New OpstCheckBox
    Private lblSifVtora, lblImeVtora As New System.Windows.Forms.Label
    Private WithEvents txtVtora As New TugaSifra("OrgEd", 3, lblImeVtora, GreskaProv)
    Private grboxKako As New GroupBox
    Private WithEvents btnTocnaPrvata, btnTocnaVtorata, btnSamoVtorata As New OpstRadioButton

#End Region

End Class
