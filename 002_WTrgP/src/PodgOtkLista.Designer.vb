Partial Class PodgOtkLista
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        'PodgOtkLista
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgOtkLista"

    End Sub

#End Region

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblTipDok As New Label
    Private lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Private lblDatDok As New Label
    Private WithEvents txtDatDokOd As New DatumTextBox
    Private WithEvents txtDatDokDo As New DatumTextBox
    Private lblSifKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, Nothing)
    Private optPoArt As New OpstRadioButton
    Private optPoArtCena As New OpstRadioButton
    Private optPoArtDen As New OpstRadioButton
    Private grboxGroup As New System.Windows.Forms.GroupBox
    Private lblIsplatna As New System.Windows.Forms.Label
    Private chkIsplatna As New OpstCheckBox
    Private lblLista As New Label
    Private lblOpisLista As New Label
    Private lblBrOtkLst As New Label
    Private WithEvents txtLista As New OpstTextBox
    Private WithEvents txtBrOtkLst As New OpstTextBox
    Private lblSamoNeMark As New Label
    Private WithEvents chkSamoNeMark As New OpstCheckBox
    Private lblSamoMark As New Label
    Private WithEvents chkSamoMark As New OpstCheckBox
    Private lblDatKniz As New System.Windows.Forms.Label
    Private WithEvents txtDatKniz As New DatumTextBox

End Class
