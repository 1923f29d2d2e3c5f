Option Strict Off
Option Explicit On
Partial Class MaskOpst
    Inherits WTrgP.EkranOpst

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(776, 413)
        Me.Name = "TekContainer"
        Me.Text = "MaskOpst"

    End Sub

    Private WithEvents txtMaf As New Label
    Private WithEvents cmdPotv As New Button
    Private WithEvents cmdPotvPec As New Button
    Private WithEvents cmdPonisti As New Button
    Private WithEvents cmdKraj As New Button
    Protected WithEvents cmdNapred As New Button
    Protected WithEvents cmdNazad As New Button
    Protected WithEvents cmdPrv As New Button
    Protected WithEvents cmdPosleden As New Button
    Private WithEvents cmdBrisi As New Button
    Private WithEvents cmdPreg As New Button
    Protected WithEvents MojTabCel As New TabControl
    Private lblPor As New Label

End Class
