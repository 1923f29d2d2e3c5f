Partial Class ObrVnesTrgKniga
    Inherits WTrgP.ObrOpst

    'UserControl1 overrides dispose to clean up the component list.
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

    Private GreskaProv As New ErrorProvider

    ' opis - pocetok
    Private grboxOsn As New GroupBox
    Private WithEvents cmdPrik As New Button

    Private lblDatum As New Label
    Private txtDatum As New DatumTextBox

    Private lblGrOrgEd As New Label
    Private lblImeGrOdrEd As New Label
    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOdrEd, True, GreskaProv, True)

    Private txtImeOe1 As New OpstTextBox
    Private txtImeOe2 As New OpstTextBox

    Private txtDok As New StrTextBox(30, "", True, Nothing)
    Private txtDokID As New OpstTextBox

    'samo pocetno punenje
    Private WithEvents txtSifOe1 As New TugaSifra("OrgEd", 3, txtImeOe1, Nothing)
    Private WithEvents txtSifOe2 As New TugaSifra("OrgEd", 3, txtImeOe2, Nothing)
    'samo pocetno punenje - kraj

    Private lblPrikDok As New Label

    Private lblOe As New Label
    Private lblImeOe As New Label

    Private WithEvents chPrikDok As New OpstCheckBox
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOe, Nothing) ' ZA SIFRA_OE na korisnicki
    ' opis - kraj

    Private WithEvents lstStavki As NasLstEd

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub
End Class
