Partial Public Class MaskKatSpecPakuv
#Region " Windows Form Designer generated code "
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblSifArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private WithEvents txtTezina As New NumTextBox
    Private WithEvents txtOpis As New OpstTextBox
    Private WithEvents txtVidPak As New StrTextBox(1, "024 ", False, Nothing)
    Private txtImeTipMat As New OpstTextBox
    Private WithEvents txtTipMat As New TugaSifra("KatSpecTipMat", 3, txtImeTipMat, Nothing)
    Private lblOpisVid As New System.Windows.Forms.Label
    Private lblOpisVnes As New System.Windows.Forms.Label
    Private lblDatum As New System.Windows.Forms.Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblOdArt As New System.Windows.Forms.Label
    Private WithEvents cmdOdArt As New System.Windows.Forms.Button
    Private WithEvents lstStavki As NasLstEd

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskArt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskArt"

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region
End Class
