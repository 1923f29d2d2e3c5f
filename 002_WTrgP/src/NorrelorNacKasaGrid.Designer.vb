Imports NasOpsGrid
Imports gGeneralno
Imports Fbp

Partial Class NorrelorNacKasaGrid
Inherits NorrelorOpst

    Private lblIznosSmetka As New Label
    Private lbltxtIznosSmetka As New Label
    Private txtImeNac As New OpstTextBox
    Private WithEvents txtSifNac As New TugaSifra("NacPlak", txtImeNac, Nothing, False)
    Private WithEvents txtIznos As New NumTextBox
    Private WithEvents txtProcKamata As New NumTextBox
    Private txtIznSoKamata As New NumTextBox
    Private txtFiscNacin As New OpstTextBox
    Private lblNacVrak As New Label
    Private lbltxtNacVrak As New LblTxtPlak
    Private lblIznSoQualerex As New Label
    Private pnlOdluka As New Panel
    Private lblOdluka As New Label
    Private WithEvents btnPnlPotvrdi As New Button
    Private WithEvents btnPnlIzmena As New Button
    Private WithEvents lstStavki As NasLstEd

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'NorrelorNacKasaGrid
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorNacKasaGrid"

    End Sub

End Class
