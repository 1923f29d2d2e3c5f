Partial Public Class MaskPrevoznik

#Region " Windows Form Designer generated code "
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private lblAdresa As New System.Windows.Forms.Label
    Private lblSMesto As New System.Windows.Forms.Label
    Private lblPosta As New System.Windows.Forms.Label
    Private lblTelefon As New System.Windows.Forms.Label
    Private lblSifra_Kup As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    '_____Osnovni vrednosti ___________
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private WithEvents txtAdresa As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtSMesto As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtPosta As New StrTextBox(10, "", True, GreskaProv)
    Private WithEvents txtTelefon As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtSifra_Kup As New WTrgP.TugaSifra("Komint", 6, lblImeKup, GreskaProv, True)
    Private lblKto As New System.Windows.Forms.Label
    Private lblImeKto As New System.Windows.Forms.Label
    Private lblSifNal As New System.Windows.Forms.Label
    Private lblImeNal As New System.Windows.Forms.Label
    Private lblSifOE As New System.Windows.Forms.Label
    Private lblImeOE As New System.Windows.Forms.Label
    Private WithEvents txtSifOE As New WTrgP.TugaSifra("OrgEd", 3, lblImeOE, Nothing)
    Private WithEvents txtSifNal As New WTrgP.TugaSifra("TipNal", 3, lblImeNal, Nothing)
    Private WithEvents txtKto As New WTrgP.TugaSifra("Anal", 10, lblImeKto, Nothing)
    'labeli
    Private lblVozilo As New System.Windows.Forms.Label
    Private WithEvents txtVozilo As New StrTextBox(20, "", True, GreskaProv)
    Private lblRegistracija As New System.Windows.Forms.Label
    Private WithEvents txtRegistracija As New StrTextBox(20, "", True, GreskaProv)
    'grupa
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxDr As New System.Windows.Forms.GroupBox
    Private lblOpis As New System.Windows.Forms.Label
    Public WithEvents txtOpis As New OpstTextBox
    Private lblIdentif_Br As New System.Windows.Forms.Label
    Private WithEvents txtIdentif_br As New OpstTextBox
    Private lblVidVozilo As New System.Windows.Forms.Label
    Private WithEvents txtVidVozilo As New OpstTextBox
    Private WithEvents txtSifra As Kluc
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskArt"

    End Sub
#End Region

End Class
