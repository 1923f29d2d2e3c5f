Partial Public Class PodgPlanRabat
    Inherits PodgOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Dim lblGodina As New Label
    Private WithEvents txtGodina As New NumTextBox(4)
    Dim lblImePlan As New Label
    Dim txtImePlan As New OpstTextBox
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabProba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim lblOrged As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox
    Dim lblChOrgEd As New Label
    Private WithEvents chOrged As New OpstCheckBox
    Dim lblGOrgEd As New Label
    Dim lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblDatOd As New Label
    Dim lblDatDo As New Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblch As New Label
    Dim chSite As New OpstCheckBox
    Dim lblFixSir As New Label
    Dim txtFixSir As New NumTextBox("+0")
    Dim lblChSoDanok As New Label
    Dim chSoDanok As New OpstCheckBox
    Dim lblGrupa As New Label
    Private WithEvents lstGrupa As New OpstChkListBox
    Dim lblPGrupa As New Label
    Private WithEvents lstPGrupa As New OpstChkListBox
    Dim lblChGrupa As New Label
    Private WithEvents chGrupa As New OpstCheckBox
    Dim lblChPGrupa As New Label
    Private WithEvents chPGrupa As New OpstCheckBox
    Dim lblDob As New Label
    Dim lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Dim lblChKto As New Label
    Private WithEvents chKto As New OpstCheckBox
    Dim lblBrand As New Label
    Private WithEvents lstBrand As New OpstChkListBox
    Dim lblChBrand As New Label
    Private WithEvents chBrand As New OpstCheckBox
    Dim lblArt As New Label
    Dim lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
