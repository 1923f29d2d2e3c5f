Partial Class MaskKartKor1
       Inherits WTrgP.MaskOpst

    Private lblSifOe As New System.Windows.Forms.Label
    Private lblImeOe As New System.Windows.Forms.Label
    Private lblSifKor As New System.Windows.Forms.Label
    Private lblImeKor As New System.Windows.Forms.Label
    Private lblImeKor2 As New System.Windows.Forms.Label
    Private lblMatBr As New System.Windows.Forms.Label
    Private lblMatBr2 As New System.Windows.Forms.Label
    Private lblAdresa As New System.Windows.Forms.Label
    Private lblPosta As New System.Windows.Forms.Label
    Private lblMesto As New System.Windows.Forms.Label
    Private lblTel As New System.Windows.Forms.Label
    Private lblLK As New System.Windows.Forms.Label
    Private lblAktiven As New System.Windows.Forms.Label
    Private lblDodAktiven As New System.Windows.Forms.Label
    Private lblSifKup As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private lblLimit As New System.Windows.Forms.Label
    Private lblSifra_TipKartKor As New System.Windows.Forms.Label
    Private lblIme_TipKartKor As New System.Windows.Forms.Label
    Private lblPoc_Popust As New System.Windows.Forms.Label
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private WithEvents txtSifKor As New StrTextBox(8, "", False, GreskaProv)
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
    Private WithEvents txtImeKor As New StrTextBox(30, "", False, GreskaProv)
    Private WithEvents txtImeKor2 As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtImeKor3 As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtAdresa As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtPosta As New StrTextBox(5, "", True, GreskaProv)
    Private WithEvents txtMesto As New StrTextBox(15, "", True, GreskaProv)
    Private WithEvents txtTel As New StrTextBox(12, "", True, GreskaProv)
    Private WithEvents txtLK As New OpstTextBox
    Private WithEvents txtMatBr2 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 13)
    Private WithEvents txtMatBr3 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 13)
    Private WithEvents txtAktiven As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtLimit As New NumTextBox("+0")
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private WithEvents txtSifra_TipKartKor As New TugaSifra("TipKartKor", 4, lblIme_TipKartKor, GreskaProv)
    Private WithEvents txtPoc_Popust As New NumTextBox("+0")

    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxDrPod As New System.Windows.Forms.GroupBox
    Private grboxKraj As New System.Windows.Forms.GroupBox

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        'MaskKartKor1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKartKor1"

    End Sub

End Class
