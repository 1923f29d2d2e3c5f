Partial Public Class ObrOpst
    Inherits WTrgP.EkranOpst

    Private WithEvents txtMaf As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Protected pnlLev As System.Windows.Forms.Panel = New System.Windows.Forms.Panel
    Protected pnlDesen As System.Windows.Forms.Panel = New System.Windows.Forms.Panel
    Public splitVert As System.Windows.Forms.Splitter = New System.Windows.Forms.Splitter
    Private lblPor As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Protected TekstPoraki As WTrgP.OpstTextBox = New WTrgP.OpstTextBox
    Protected WithEvents cmdObrabotka As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Protected WithEvents cmdPonisti As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Protected WithEvents cmdBrisi As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Protected WithEvents cmdPecati As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Protected WithEvents cmdDodatni As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Protected WithEvents cmdKraj As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Protected WithEvents MojTabCel As System.Windows.Forms.TabControl = New System.Windows.Forms.TabControl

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

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ObrOpst
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(776, 413)
        Me.Name = ""
        Me.Text = ""

    End Sub

End Class
