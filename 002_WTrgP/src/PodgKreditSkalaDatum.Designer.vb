Imports System.ComponentModel
Partial Public Class PodgKreditSkalaDatum
  Inherits PodgOpst

  'UserControl overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As IContainer

  Private GreskaProv As New ErrorProvider
  Private lblSifOE As New Label
  Private lblImeOE As New Label
  Private lblSifra_kor As New Label
  Private lblImeKor As New Label
  Private lblBrKredit As New Label
  Private lblDatumOd As New Label
  Private lblDatumDo As New Label
  Private lblBrkreditDo As New Label
  Private WithEvents txtDatum_Kredit_Do As New DatumTextBox
  Private WithEvents txtDatum_Presm As New DatumTextBox
  Private WithEvents txtSifra_Kor As New TugaSifra("KartKor", 8, lblImeKor, Nothing)
  Private lblSkala As New Label
  Private WithEvents lstSkala As New OpstChkListBox
  Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, Nothing)
  Private lblGOrgEd As New Label
  Private lblGImeOrgEd As New Label
  Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
  Private WithEvents txtBrKreditOd As New NumTextBox
  Private WithEvents txtBrKreditDo As New NumTextBox
  Private lblOptI As New Label
  Private lblOptII As New Label
  Private WithEvents optI As New OpstRadioButton
  Private WithEvents optII As New OpstRadioButton
  Private WithEvents optIII As New OpstRadioButton
  Private WithEvents optIV As New OpstRadioButton
  Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
  Private grboxDesen As New GroupBox
  Private grboxDesenII As New GroupBox
  Private grboxKojIzvestaj As New GroupBox
  Private lblNadPodX As New Label
  Private WithEvents txtNadPodX As New NumTextBox(True)
  Private lblLstStatus As New Label
  Private WithEvents lstStatus As New OpstChkListBox
  Private lblLstStatusZatv As New Label
  Private WithEvents lstStatusZatv As New OpstChkListBox
  Private lblNacin_Presm As New Label
  Private WithEvents txtNacin_presm As New NumTextBox
  Private lblTipOpom As New Label
  Private WithEvents lstTipOpom As New OpstChkListBox

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    '
    'MyBase
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(656, 365)
    Me.Name = "PodgKartKredit"

  End Sub

End Class
