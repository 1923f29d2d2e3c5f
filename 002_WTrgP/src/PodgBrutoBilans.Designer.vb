Partial Class PodgBrutoBilans
    Inherits WTrgP.PodgOpst

#Region " Controlite "

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblDatNalOd As New System.Windows.Forms.Label
    Private lblDatNalDo As New System.Windows.Forms.Label
    Private WithEvents txtDatNalOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblSKto As New System.Windows.Forms.Label
    Private lblSImeKto As New System.Windows.Forms.Label
    Private WithEvents txtSKto As New WTrgP.TugaSifra("Sint", 3, lblSImeKto, True, GreskaProv)
    Private lblGKto As New System.Windows.Forms.Label
    Private WithEvents txtGKto As New WTrgP.OpstTextBox
    Private WithEvents optBB As New WTrgP.OpstRadioButton
    Private WithEvents optZakl As New WTrgP.OpstRadioButton
    Private WithEvents optSamoKlasi As New WTrgP.OpstRadioButton
    Private WithEvents optPoGrupi As New WTrgP.OpstRadioButton
    Private grboxOpt As New System.Windows.Forms.GroupBox
    Private lblPoOrgEd As New System.Windows.Forms.Label
    Private WithEvents chPoOrgEd As New WTrgP.OpstCheckBox
    Private lblKratok As New System.Windows.Forms.Label
    Private WithEvents chKratok As New WTrgP.OpstCheckBox
    Private grboxCh As New System.Windows.Forms.GroupBox
    Private lblKlasi As New System.Windows.Forms.Label
    Private lstKlasi As New WTrgP.OpstChkListBox
    Private lblDivizija As New System.Windows.Forms.Label
    Private lblImeDivizija As New System.Windows.Forms.Label
    Private WithEvents txtDivizija As New WTrgP.TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private lblBezDiv As New System.Windows.Forms.Label
    Private WithEvents chBezDiv As New WTrgP.OpstCheckBox
    Private lblFirParal As New System.Windows.Forms.Label
    Private WithEvents lstFirParal As New WTrgP.OpstChkListBox
    Private lblSifKtoDel As New System.Windows.Forms.Label
    Private WithEvents txtSifKtoDel As New WTrgP.OpstTextBox
    Private WithEvents chPoDivizii As New WTrgP.OpstCheckBox
    Private lblMstTros As New System.Windows.Forms.Label
    Private WithEvents lstMstTros As New WTrgP.OpstChkListBox
    Private lblVidTros As New System.Windows.Forms.Label
    Private WithEvents lstVidTros As New WTrgP.OpstChkListBox
    Private lbl4VidTros As New System.Windows.Forms.Label
    Private WithEvents lst4VidTros As New WTrgP.OpstChkListBox
    Private lblStranski As New System.Windows.Forms.Label
    Private WithEvents chStranski As New WTrgP.OpstCheckBox
    Private lblKurs As New System.Windows.Forms.Label
    Private WithEvents txtKurs As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblDonos As New System.Windows.Forms.Label
    Private WithEvents chDonos As New WTrgP.OpstCheckBox

#End Region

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
        'PodgBrutoBilans
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgBrutoBilans"

    End Sub

End Class
