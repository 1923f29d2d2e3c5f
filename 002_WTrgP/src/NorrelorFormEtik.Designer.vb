Partial Class NorrelorFormEtik
    Inherits System.Windows.Forms.Form

    Private WithEvents btnOdiNazad As New System.Windows.Forms.Button
    Private WithEvents btnBrisiRed As New System.Windows.Forms.Button
    Private WithEvents btnBrisiEtik As New System.Windows.Forms.Button
    Private WithEvents btnPotvrdi As New System.Windows.Forms.Button
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtStavr As New NumTextBox
    Private WithEvents txtMagStavr1 As New NumTextBox
    Private WithEvents txtMagStavr2 As New NumTextBox
    Private WithEvents txtMagStavr3 As New NumTextBox
    Private WithEvents txtBrEtik As New NumTextBox
    Private WithEvents txtPecEtik As New OpstTextBox
    Private pnlStavki As New System.Windows.Forms.Panel
    Private WithEvents lstStavki As NasLstEd

#Region " Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'NorrelorFormEtik
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(SirinaForma, 400)
        Me.Name = "NorrelorFormEtik"

    End Sub
#End Region

End Class
