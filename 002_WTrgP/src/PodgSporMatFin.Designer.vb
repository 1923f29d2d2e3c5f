Partial Public Class PodgSporMatFin
    Inherits PodgOpst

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
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

#Region " Deklaracii "
    Private GreskaProv As New ErrorProvider
    Private lblDatOd As New Label
    Private lblDatDo As New Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblch As New Label
    Private WithEvents chSite As New OpstCheckBox
    Private lblDatNeaz As New Label
    Private WithEvents txtDatNeazOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNeazDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblch1 As New Label
    Private WithEvents chSite1 As New OpstCheckBox
    Private grboxNeazDok As New GroupBox
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblChOrgEd As New Label
    Private WithEvents chOrged As New OpstCheckBox
    Private lblKonto As New Label
    Private lblImeKonto As New Label
    Private WithEvents txtKonto As New TugaSifra("Anal", 10, lblImeKonto, Nothing)
    Private lblKonto2 As New Label
    Private lblImeKonto2 As New Label
    Private WithEvents txtKonto2 As New TugaSifra("Anal", 10, lblImeKonto2, Nothing)
    Private lblKonto3 As New Label
    Private lblImeKonto3 As New Label
    Private WithEvents txtKonto3 As New TugaSifra("Anal", 10, lblImeKonto3, Nothing)
    Private lblKonto4 As New Label
    Private lblImeKonto4 As New Label
    Private WithEvents txtKonto4 As New TugaSifra("Anal", 10, lblImeKonto4, Nothing)
    Private lblChSoDanok As New Label
    Private chSoDanok As New OpstCheckBox
    Private lblPoMes As New Label
    Private chPoMes As New OpstCheckBox
    Private lblDokBezNal As New Label
    Private WithEvents chDokBezNal As New OpstCheckBox
    Private lblSifNal As New Label
    Private lblImeNal As New Label
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private WithEvents optStandard As New OpstRadioButton
    Private WithEvents optNabCeni As New OpstRadioButton
    Private WithEvents optMagCeni As New OpstRadioButton
    Private WithEvents chPrikRazl As New OpstCheckBox
    Private grboxKojaCena As New GroupBox
    Private txtImeKontoG As New OpstTextBox
    Private WithEvents txtKontoG As New TugaSifra("Anal", 10, txtImeKontoG, Nothing)
    Private WithEvents lstKonto As NasLstEd
#End Region

End Class
