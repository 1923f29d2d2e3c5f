Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Partial Class PodgRandGR
    Inherits PodgOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: the following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As Label = New Label
    Private lblImeGOrgEd As Label = New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblImeGOrgEd, True, Nothing)
    Private lblOd As Label = New Label
    Private lblDo As Label = New Label
    Private WithEvents txtOd As New DatumTextBox
    Private WithEvents txtDo As New DatumTextBox
    Private chSite As New OpstCheckBox
    Private lblch As Label = New Label
    Private lblKom As Label = New Label
    Private lblImeKom As Label = New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, )
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As Label = New Label
    Private lblArt As Label = New Label
    Private WithEvents lstArt As New OpstChkListBox
    Private lblKontrSer As Label = New Label
    Private txtKontrSer As New OpstTextBox
    Private lblOrgEd1 As Label = New Label
    Private lblImeOrgEd As Label = New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblSifraDok As Label = New Label
    Private lblImeDok As Label = New Label
    Private WithEvents txtSifraDok As New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
    Private lblBrDok As Label = New Label
    Private WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblKoef As Label = New Label
    Private WithEvents txtKoef As New NumTextBox("0+")
    Private lblBrPlan As Label = New Label
    Private WithEvents txtBrPlan As New OpstTextBox()
    Private lblTipNar As Label = New Label
    Private lblImeTipNar As Label = New Label
    Private WithEvents txtTipNar As New TugaSifra("TipNarac", 6, lblImeTipNar, , )
    Private WithEvents optNe As New OpstRadioButton
    Private WithEvents optPoslNab As New OpstRadioButton
    Private WithEvents optProsNab As New OpstRadioButton
    Private WithEvents optPlanska As New OpstRadioButton
    Private WithEvents chSoDanok As New OpstCheckBox
    Private lblDatCena As Label = New Label
    Private WithEvents txtDatCena As New DatumTextBox
    Private grboxOpt As New GroupBox
    Private lblSifOE As New Label
    Private lblImeOE As New Label
    Private lblDatum As New Label
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
    Private grboxDok As New GroupBox

End Class
