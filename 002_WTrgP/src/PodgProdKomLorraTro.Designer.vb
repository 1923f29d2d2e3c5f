Partial Class PodgProdKomLorraTro
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label

    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Private lbllstOrgEd As New System.Windows.Forms.Label

    Private lstOrgEd As New WTrgP.OpstChkListBox(True)

    Private lbllstTipDok As New System.Windows.Forms.Label

    Private lstTipDok As New WTrgP.OpstChkListBox(True)

    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New LormeLor.DatumTextBox(LormeLor.DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New LormeLor.DatumTextBox(LormeLor.DatumTextBox.OgranicuvanjaDatum.Nema)

    Private grpBox As New System.Windows.Forms.GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
