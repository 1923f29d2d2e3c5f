Partial Class MaskFKluc
    Inherits WTrgP.MaskOpst

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'Objekti
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents txtIme As New WTrgP.StrTextBox(30, "", False, GreskaProv)
    Private WithEvents txtKonto As New WTrgP.NumTextBox
    Private WithEvents txtDPKluc As New WTrgP.StrTextBox(1, "DP ", False, GreskaProv)
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private lblKonto As New System.Windows.Forms.Label
    Private lblDPKluc As New System.Windows.Forms.Label
    Private lblProcent As New System.Windows.Forms.Label
    Private WithEvents txtSumProc As New WTrgP.NumTextBox
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxProc As New System.Windows.Forms.GroupBox
    Private lblTipPodatok As New System.Windows.Forms.Label
    Private WithEvents lstTipPodatok As New WTrgP.OpstComboBox(System.Windows.Forms.ComboBoxStyle.DropDown, False)
    Private WithEvents txtImePodatok As New WTrgP.OpstTextBox
    Private WithEvents txtSifra_PodO As New WTrgP.TugaSifra("PodOblast", 10, txtImePodatok, GreskaProv, True)
    Private WithEvents txtProcent As New WTrgP.NumTextBox
    Private WithEvents txtZabelKluc As New WTrgP.OpstTextBox
    Private WithEvents txtSifra As WTrgP.Kluc
    Private WithEvents lstStavki As WTrgP.NasLstEd

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(690, 365)
        Me.Name = "MaskFKluc"
    End Sub

#End Region

End Class
