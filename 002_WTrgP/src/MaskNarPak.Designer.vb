Partial Class MaskNarPak
    Inherits MaskOpst
#Region " Windows Form Designer generated code "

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskNarPak
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskNarPak"

    End Sub

#End Region

    Private GreskaProv As New ErrorProvider
    Private lblDatum As New Label
    Private lblPrikVkupno As New Label
    Private lblVkupno As New Label
    Private WithEvents txtDatum_Dok As New DatumTextBox

    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)

    Private lblBrDok As New Label
    Private WithEvents txtBrDok As New NumTextBox(True)

    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtKolku_Nar As New NumTextBox
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtVkKolic As New NumTextBox
    Private WithEvents txtPloviKutija As New OpstTextBox
    Private lblImePloviTipKutija As New Label
    Private WithEvents txtPloviTipKutija As New TugaSifra("KatSpecTipMat", lblImePloviTipKutija, Nothing, True)

    Private grboxOsn As New GroupBox

    Private WithEvents cmdOdProfra As New System.Windows.Forms.Button
    Private WithEvents cmdPrikNar As New System.Windows.Forms.Button
    Private WithEvents btnNapredok As New System.Windows.Forms.Button
    Private lblCistoPromenaKutija As New Label
    Private WithEvents cmdCistoPromenaKutija As New System.Windows.Forms.Button
    Private lblArtBezKod As New Label
    Private WithEvents cmdArtBezKod As New System.Windows.Forms.Button
    Private WithEvents cmdViewNar As New System.Windows.Forms.Button

    Private lblOePak As New Label
    Private txtOePak As New Label
    Private txtNarPak As New Label
    Private txtBrPak As New OpstTextBox
    Private txtDatumPak As New Label

    Private lblOeNar As New Label
    Private txtOeNar As New Label
    Private txtNarNar As New Label
    Private txtBrNar As New Label

    Private lblKup As New Label
    Private lbltxtKup As New Label
    Private lblImeKup As New Label
    Private lblObj As New Label
    Private lbltxtObj As New Label
    Private lblImeObj As New Label

    Private lbltxtDatumNar As New Label
    Private lbltxtRokDosp As New Label

    Private lblKutija As New Label
    Private txtKutija As New OpstTextBox

    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Private lblKolic As New Label
    Private WithEvents txtKolicPak As New NumTextBox("0+")

    Private lblKolicNar As New Label
    Private lblOpisKolicNar As New Label
    Private lblKolicOst As New Label
    Private lblOpisKolicOst As New Label
    Private lblKolicZaPak As New Label
    Private WithEvents txtKolicZaPak As New System.Windows.Forms.Label

    Private chkPecDekl As New OpstCheckBox
    Private WithEvents btnPrikKadeE As New System.Windows.Forms.Button
    Private chkKutEtik As New OpstCheckBox
    Private WithEvents btnPecEtik As New System.Windows.Forms.Button

    Private WithEvents lstPak As NasLstEd

End Class
