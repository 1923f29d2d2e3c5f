Imports WTrgP.Konstatni
Partial Class MaskRabNalPPFazi

#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> Private Sub InitializeComponent()

        'MaskDefNormi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskDefNormi"

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " Forma "
    Private WithEvents lstDefNormi As NasLstEd
    Private GreskaProv As New ErrorProvider()

    Private grboxOsn As New GroupBox
    Private lblSifOETros As New Label
    Private lblImeOrgTros As New Label
    Private lblSifDok As New Label
    Private lblImeDok As New Label

    Private WithEvents txtSifOETros As New TugaSifra("OrgEd", 3, lblImeOrgTros, GreskaProv)
    Private lblBrRabNal As New Label
    Private WithEvents txtBrRabNal As New NumTextBox(True)
    Private lblSifFaza As New Label
    Private WithEvents cmbFazi As New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private WithEvents lblProc As New Label
    Private WithEvents lblImeProc As New Label
    Private WithEvents lblImeProcOpis As New Label

    Private lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifraArt As New TugaSifra("KatArt", lblImeArt, GreskaProv, True)

    Private lblKOlic As New Label
    Private WithEvents txtKolic As New NumTextBox
    Private lblAltKolic As New Label
    Private WithEvents txtAltKolic As New NumTextBox
    Private lblCenaNeto As New Label
    Private WithEvents txtCenaNeto As New NumTextBox
    Private lblLotBr As New Label
    Private WithEvents txtLotBr As New OpstTextBox
    Private lblVodecki As New Label
    Private lblVodeckiOpis As New Label
    Private WithEvents txtVodecki As New StrTextBox(1, "DN", True, GreskaProv)
    Private lblOpisFaza As New Label
    Private WithEvents txtOpisFaza As New OpstTextBox
    Private WithEvents lblRbrFaza As New Label
    Private WithEvents lblImeRbrFaza As New Label

#End Region

End Class
