Partial Class MaskKasStav1
    Inherits MaskOpst

    Private lblSifra_Nal As New Label()
    Private lblIme_Nal As New Label()
    Private lblBroj_Nal As New Label()
    Private lblDatum_Nal As New Label()
    Private WithEvents txtSifra_Nal As New TugaSifra("TipNal", 6, lblIme_Nal, Nothing)
    Private WithEvents txtBroj_Nal As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtDatum_Nal As New DatumTextBox()

    Private WithEvents txtOpis As New OpstTextBox
    Private WithEvents txtDod_Datum As New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.BezIdniPovekeOd30)
    Private txtImeAnal As New OpstTextBox
    Private WithEvents txtKto_Anal As New TugaSifra("Anal", 6, txtImeAnal, Nothing)
    Private WithEvents txtDolzi As New NumTextBox
    Private WithEvents txtPobaruva As New NumTextBox
    Private WithEvents txtOpis2 As New OpstTextBox
    Private txtImeOe As New OpstTextBox
    Private WithEvents txtSifra_Oe As New TugaSifra("OrgEd", 6, txtImeOe, Nothing)
    Private WithEvents lstKasStav As NasLstEd

    Private lblDolzi As New Label
    Private lblPobar As New Label
    Private lblZDolzi As New Label
    Private lblZPobar As New Label
    Private lblSaldo As New Label
    Private lblZSaldo As New Label

    Private grboxOsn As New GroupBox
    Private grboxDr As New GroupBox

    Private components As System.ComponentModel.IContainer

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
        'MaskKasStav1
        ' 
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKasStav1"

    End Sub
End Class
