Partial Public Class NorrelorSporKolicDokScan
    Inherits NorrelorOpst

    Private WithEvents txtDo As WTrgP.DatumTextBox
    Private WithEvents txtTipNarScan As WTrgP.TugaSifra
    Private WithEvents txtTipNarDok As WTrgP.TugaSifra
    Private WithEvents txtOd As WTrgP.DatumTextBox
    Private WithEvents txtBrojNarDok As WTrgP.NumTextBox
    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private GreskaProv As System.Windows.Forms.ErrorProvider
    'GroupBoxes
    Private grboxOsn As System.Windows.Forms.GroupBox
    Private grboxNarDok As System.Windows.Forms.GroupBox
    Private grboxNarScan As System.Windows.Forms.GroupBox
    'Labels
    Private lblOd As System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label
    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblTipNarDok As System.Windows.Forms.Label
    Private lblImeNarDok As System.Windows.Forms.Label
    Private lblBrojNarDok As System.Windows.Forms.Label
    Private lblTipNarScan As System.Windows.Forms.Label
    Private lblImeNarScan As System.Windows.Forms.Label

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        'NorrelorSporKolicDokScan
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorSporKolicDokScan"

    End Sub

#End Region

End Class
