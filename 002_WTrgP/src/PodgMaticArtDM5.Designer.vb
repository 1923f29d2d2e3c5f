Partial Class PodgMaticArtDM5

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Dim lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label

    Private lblOd_Kr As New Label, lblDo_Kr As New Label
    Private WithEvents txtOd_Kr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDo_Kr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite_Kr As New OpstCheckBox
    Private lblch_Kr As New Label

    Dim lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Dim lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim lblOblast As New Label, lblImeOblast As New Label
    Private WithEvents txtOblast As New TugaSifra("Oblast", 10, lblImeOblast, Nothing)
    Dim lblAsort As New Label, lblImeAsort As New Label
    Private WithEvents txtAsort As New TugaSifra("Asortiman", 10, lblImeAsort, Nothing)
    Dim lblStatusArt As New Label
    Private WithEvents txtStatusArt As New OpstTextBox
    Dim lblArt As New Label, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblArtDo As New Label, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Dim lblDob As New Label, lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Dim lblPodOblast As New Label, lblImePodOblast As New Label
    Private WithEvents txtPodOblast As New TugaSifra("PodOblast", 10, lblImePodOblast, Nothing)
    Dim lblBrand As New Label, lblImeBrand As New Label
    Private WithEvents txtBrand As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Dim lblZBrand As New Label, lblImeZBrand As New Label
    Private WithEvents txtZBrand As New TugaSifra("DrgPodel1", 4, lblImeZBrand, Nothing, True)

    Private grboxTek As New System.Windows.Forms.GroupBox
    Private WithEvents optPropisan As New OpstRadioButton, optKompleten As New OpstRadioButton, optLogistika As New OpstRadioButton, _
        optRez4 As New OpstRadioButton, optRez5 As New OpstRadioButton, optRez6 As New OpstRadioButton, optRez7 As New OpstRadioButton

    Private WithEvents btnArt As New System.Windows.Forms.Button

End Class
