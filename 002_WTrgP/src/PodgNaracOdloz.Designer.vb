Partial Class PodgNaracOdloz

    Private GreskaProv As New ErrorProvider()
    Private lblOrgEd As New Label()
    Private lblImeOrgEd As New Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblOd As New Label()
    Private lblDo As New Label()
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox()

    Private lblTipNar As New Label()
    Private lblImeTipNar As New Label()
    Private WithEvents txtTipNar As New TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
    Private lblch As New Label()
    Private lblch1 As New Label()
    Private lblZbirno As New Label()
    Private WithEvents chZbirno As New OpstCheckBox()
    Private components As System.ComponentModel.IContainer


    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
