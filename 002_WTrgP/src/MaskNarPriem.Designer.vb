Partial Class MaskNarPriem
    Inherits WTrgP.MaskOpst

    Private WithEvents btnPrikKadeE As System.Windows.Forms.Button
    Private WithEvents cmdOdProfra As System.Windows.Forms.Button
    Private WithEvents txtPloviKutija As WTrgP.OpstTextBox
    Private WithEvents txtKolicZaPak As System.Windows.Forms.Label
    Private WithEvents txtPloviTipKutija As WTrgP.TugaSifra
    Private WithEvents txtVkKolic As WTrgP.NumTextBox

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskNarPriem"

    End Sub

#End Region

End Class
