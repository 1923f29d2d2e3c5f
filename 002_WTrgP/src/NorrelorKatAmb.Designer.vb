Imports WTrgP.DB_00

Partial Public Class NorrelorKatAmb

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
        'NorrelorKatAmb
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(800, 400)
        Me.Name = "NorrelorKatAmb"

    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider()
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private txtImeAmb As New OpstTextBox
    Private WithEvents txtSifAmb As New TugaSifra("KatAmb", 6, txtImeAmb, Nothing)
    Private WithEvents txtPakuv As New NumTextBox
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtSoGAmb As New StrTextBox(1, "NGD", False, GreskaProv)
    Private WithEvents txtSporedDadeno As New NumTextBox
    Private WithEvents btnPotvrdi As New System.Windows.Forms.Button
    Private WithEvents btnPotvrdiPec As New System.Windows.Forms.Button
    Private WithEvents btnDadeno As New System.Windows.Forms.Button
    Private WithEvents btnPotv_OdiNazad As New System.Windows.Forms.Button
    Private WithEvents btnSoGajbi As New System.Windows.Forms.Button
    Private lblSoGajbi As New System.Windows.Forms.Label
    Private pnlStavki As New System.Windows.Forms.Panel
    Private WithEvents lstStavki As NasLstEd

End Class
