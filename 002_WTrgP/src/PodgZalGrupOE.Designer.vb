Imports System.Windows.Forms

Partial Class PodgZalGrupOE
#Region " VO VRASKA SO FORMATA..."
    Dim lblOrgEd As New Label
    Dim WithEvents lstOrgEd As New OpstChkListBox
    Dim lblGOrgEd As New Label
    Dim lblGImeOrgEd As New Label
    Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, _
           True, Nothing)
    Dim lblPodr As New Label
    Dim WithEvents lstPodr As New OpstListBox
    Dim lblListArt As New Label
    Dim WithEvents lstArt As New OpstListBox
    Dim lblArt As New Label
    Dim lblImeArt As New Label
    Dim WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim WithEvents txtArtDo As New OpstTextBox
    Dim lblKto As New Label
    Dim lblImeKto As New Label
    Dim WithEvents txtKto As New TugaSifra("Komint", 10, lblImeKto, Nothing)
    Dim lblGr As New Label
    Dim lblImeGr As New Label
    Dim WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Dim lblPodg As New Label
    Dim lblImePodg As New Label
    Dim WithEvents txtPodg As New TugaSifra("Podgrupi", 6, _
                      lblImePodg, Nothing)
    Dim lblstavki As New Label
    Dim chStavki As New OpstCheckBox
    Dim lblLok As New Label
    Dim WithEvents txtLok As New OpstTextBox
    Dim optSoDDV As New OpstRadioButton
    Dim optBezDDV As New OpstRadioButton
    Dim optNPS As New OpstRadioButton
    Dim lblCeni As New Label
    Dim lblBrands As New Label
    Dim lblImeBrand As New Label
    Dim WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, _
                                         lblImeBrand, Nothing, True)
    Dim lblSifZbiren As New Label
    Dim lblImeSifZbiren As New Label
    Dim WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, _
                        Nothing, True)
    Dim lblUL As New Label
    Dim chUL As New OpstCheckBox

    Dim lblChLok As New Label
    Dim WithEvents chLok As New OpstCheckBox
    Dim grboxPrikazi As New GroupBox
    Dim lblPrikPakuv As New Label
    Dim WithEvents chPrikPakuv As New OpstCheckBox
    Dim lblPrikTezina As New Label
    Dim WithEvents chPrikTezina As New OpstCheckBox
    Dim grboxSelect As New GroupBox
    Dim grboxKoiCeni As New GroupBox
#End Region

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
End Class
