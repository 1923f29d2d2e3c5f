Partial Class MaskOtkup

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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskOtkup"

    End Sub

#End Region

    Private GreskaProv As System.Windows.Forms.ErrorProvider = New System.Windows.Forms.ErrorProvider

    Dim lblSifOE As Label = New Label
    Dim lblImeOrg As Label = New Label
    Dim lblBrDok As Label = New Label
    Dim lblDatDok As Label = New Label
    Dim lblDatZatv As Label = New Label
    Dim lblOpis As Label = New Label
    Dim lblDatOcekZatv As Label = New Label
    Dim lblSifKup As Label = New Label
    Dim lblImeKup As Label = New Label
    Dim lblImeKlient As Label = New Label
    Dim lblDogovor As Label = New Label
    Dim lblZabel As Label = New Label
    Dim lblDatOtv As Label = New Label

    Private WithEvents txtSifOe As WTrgP.TugaSifra = New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtBrDok As WTrgP.NumTextBox = New NumTextBox(True)
    Private WithEvents txtDatumDok As WTrgP.DatumTextBox = New DatumTextBox
    Private WithEvents txtSifKup As WTrgP.TugaSifra = New TugaSifra("Komint", 6, lblImeKup, Nothing)
    Private WithEvents lbltxtImeKlient As Label = New Label
    Private WithEvents txtDogovor As OpstTextBox = New OpstTextBox
    Dim lblSifra_Pat As Label = New Label
    Dim lblImePat As Label = New Label
    Private WithEvents txtSifra_Pat As WTrgP.TugaSifra = New TugaSifra("Patnici", 4, lblImePat, Nothing)
    Private WithEvents txtZabel As WTrgP.OpstTextBox = New OpstTextBox
    Private WithEvents txtPloviTekSost As WTrgP.OpstTextBox = New OpstTextBox
    Private WithEvents txtPloviTekCena As WTrgP.OpstTextBox = New OpstTextBox
    Dim txtImeArt As WTrgP.OpstTextBox = New OpstTextBox
    Private WithEvents txtSifArt As WTrgP.TugaSifra = New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtPakuv As WTrgP.NumTextBox = New NumTextBox("+0")
    Private WithEvents txtKolic As WTrgP.NumTextBox = New NumTextBox
    Dim txtEdM As WTrgP.OpstTextBox = New OpstTextBox
    Private WithEvents txtCena As WTrgP.NumTextBox = New NumTextBox
    Private WithEvents txtIznos As WTrgP.NumTextBox = New NumTextBox
    Private WithEvents txtBrAmb As WTrgP.NumTextBox = New NumTextBox
    Private WithEvents txtBruto As WTrgP.NumTextBox = New NumTextBox
    Private WithEvents txtTara As WTrgP.NumTextBox = New NumTextBox
    Private WithEvents txtNeto As WTrgP.NumTextBox = New NumTextBox
    Private WithEvents txtKalo As WTrgP.NumTextBox = New NumTextBox
    Private WithEvents txtKaloKolic As WTrgP.NumTextBox = New NumTextBox

    Dim grboxOsn As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox
    Dim grboxDrugo As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox
    Dim grboxDodStavki As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox

    Dim lblpBrutoKolic As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Dim lblBrutoKolic As System.Windows.Forms.Label = New System.Windows.Forms.Label

    Private WithEvents pnlStavki As System.Windows.Forms.Panel = New System.Windows.Forms.Panel

    Dim lblpDokKolic As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Dim lblDokKolic As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Dim lblpDokVr2 As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Dim lblDokVr2 As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Dim lblpTekSost As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Dim lblTekSost As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Dim lblPlatenDDV As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Public WithEvents chkPlatenDDV As WTrgP.OpstCheckBox = New OpstCheckBox

    Dim lblSifDok As Label = New Label
    Dim lblImeDok As Label = New Label
    Private WithEvents txtSifDok As WTrgP.TugaSifra = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)

    Private WithEvents lstStavki As WTrgP.NasLstEd

End Class
