Partial Class PodgProdNaplPodgrupi

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents chKomStr As OpstCheckBox

    Private WithEvents txtDo As DatumTextBox
    Private WithEvents txtOd As DatumTextBox
    Private WithEvents txtGOrgEd As WTrgP.TugaSifra
    Private WithEvents txtKom As WTrgP.TugaSifra
    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private WithEvents txtGr As WTrgP.TugaSifra
    Private WithEvents txtPodg As WTrgP.TugaSifra

    Private lblKom As System.Windows.Forms.Label
    Private lblImeKom As System.Windows.Forms.Label
    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblGOrgEd As System.Windows.Forms.Label
    Private lblGImeOrgEd As System.Windows.Forms.Label
    Private lblOd As System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label
    Private lblGr As System.Windows.Forms.Label
    Private lblImeGr As System.Windows.Forms.Label
    Private lblPodg As System.Windows.Forms.Label
    Private lblImePodg As System.Windows.Forms.Label
    Private lblKomStr As System.Windows.Forms.Label

    Private grboxSelect As System.Windows.Forms.GroupBox
    Private grboxKupObj As System.Windows.Forms.GroupBox
    Private grboxKoiCeni As System.Windows.Forms.GroupBox
    Private grboxDesno As System.Windows.Forms.GroupBox
    Private grboxLevo As System.Windows.Forms.GroupBox
    Private grboxPodKom As System.Windows.Forms.GroupBox
    Private grboxPodArt As System.Windows.Forms.GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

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

#End Region

End Class
