Imports WTrgP.Opsti
Imports WTrgP.TP

Partial Class MaskOperatori
    Inherits WTrgP.MaskOpst

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)

    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskOperatori"

    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private lblLozinka As New System.Windows.Forms.Label
    Private lblSifra_Oe As New System.Windows.Forms.Label
    Private lblImeOrg As New System.Windows.Forms.Label
    Private lblSifra_GrOper As New System.Windows.Forms.Label
    Private lblImeGrOper As New System.Windows.Forms.Label
    Private lblLogin_Ime As New System.Windows.Forms.Label
    Private lblSifGrOrg As New System.Windows.Forms.Label
    Private lblImeGrOrg As New System.Windows.Forms.Label
    Private WithEvents txtIme As New WTrgP.StrTextBox(30, "", False, GreskaProv)
    Private WithEvents txtSifra_Oe As New TugaSifra("OrgEd", 3, lblImeOrg, Nothing)
    Private WithEvents lstSifra_GrOper As New OpstTugaComboBox("GrupiOper", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    Private WithEvents txtSif_GrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, Nothing)
    Private lblMaxPopust As New System.Windows.Forms.Label
    Private WithEvents txtMaxPopust As New WTrgP.NumTextBox("0+")
    Private lblAktiven As New System.Windows.Forms.Label
    Private lblAktivenIme As New System.Windows.Forms.Label
    Private WithEvents txtAktiven As New WTrgP.StrTextBox(1, "ND", False, GreskaProv)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents txtLogin_Ime As StrTextBox
    Private WithEvents txtLozinka As StrTextBox
    Private WithEvents txtSifra As Kluc
End Class
