Partial Class ObrZatvDenIsp
    Inherits WTrgP.ObrOpst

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container


    End Sub

    Private GreskaProv As New ErrorProvider

    Private lblSifGOe As New Label
    Private lblSifDok As New Label
    Private lblSifDok2 As New Label
    Private lblSifDok3 As New Label
    Private lblSifDok4 As New Label
    Private lblDatumPrev As New Label
    Private lblMarkirani As New Label
    Private lblMarkiraniOpis As New Label
    Private lblIzberi As New Label

    Private lblImeDok As New Label
    Private lblImeDok2 As New Label
    Private lblImeDok3 As New Label
    Private lblImeDok4 As New Label
    Private lblImeGOrg As New Label

    Private WithEvents txtSifGOe As New TugaSifra("GrOrg", 6, lblImeGOrg, True, Nothing, False)
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtSifDok2 As New TugaSifra("TipDok", 3, lblImeDok2, GreskaProv)
    Private WithEvents txtSifDok3 As New TugaSifra("TipDok", 3, lblImeDok3, GreskaProv)
    Private WithEvents txtSifDok4 As New TugaSifra("TipDok", 3, lblImeDok4, GreskaProv)
    Private WithEvents txtDatumPrev As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatumPrevDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblPrenesiNaDatum As New Label
    Private txtPrenesiNaDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblRaspr As New Label
    Private WithEvents cmdRaspr As New System.Windows.Forms.Button
    Private grboxOsn As New GroupBox
    Private grboxEkst As New GroupBox
    Private WithEvents txtPlus As New OpstTextBox
    Private txtImePrev As New OpstTextBox
    Private WithEvents txtSifPrev As New TugaSifra("Prevoznik", 6, txtImePrev, Nothing)
    Private txtSifPrevStar As New OpstTextBox
    Private txtOeDokBroj As New OpstTextBox
    Private txtDatum As New OpstTextDatum
    Private WithEvents txtIznos As New NumTextBox
    Private txtSifKup As New OpstTextBox
    Private txtSifObj As New OpstTextBox
    Private txtImeKup As New OpstTextBox
    Private txtImeGrad As New OpstTextBox
    Private txtPatnik As New OpstTextBox
    Private txtOe As New OpstTextBox
    Private txtDok As New OpstTextBox
    Private txtBroj As New OpstTextBox
    Private txtDokrID As New OpstTextBox
    Private txtBrojNal As New OpstTextBox

    Private pnlStavki As New Panel

    Private WithEvents bTimer As System.Windows.Forms.Timer
    Private WithEvents MojList As NasLstEd

End Class
