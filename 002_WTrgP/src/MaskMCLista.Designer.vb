Partial Public Class MaskMCLista

    Private GreskaProv As New ErrorProvider

    Private lblBrMCLista As New Label
    Private WithEvents txtBrMCLista As New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)

    Private lblSif_MCPozicija As New Label
    Private lblImeMCPoz As New Label
    Private WithEvents txtSif_MCPozicija As New TugaSifra("MCKatPozicija", 4, lblImeMCPoz, GreskaProv, False)

    Private lblImeMCLista As New Label
    Private WithEvents txtImeMCLista As New StrTextBox(50, "", False, GreskaProv)
    Private lblSkrImeMCLista As New Label
    Private WithEvents txtSkrImeMCLista As New StrTextBox(10, "", False, GreskaProv)
    Private lblRbr As New Label
    Private WithEvents txtRbr As New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)

    Private lblAktiven As New Label
    Private lblOpisAktiven As New Label
    Private WithEvents txtAktiven As New StrTextBox(1, "DN", False, GreskaProv)

    Private grboxKluc As New GroupBox
    Private grbPodat As New GroupBox

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
