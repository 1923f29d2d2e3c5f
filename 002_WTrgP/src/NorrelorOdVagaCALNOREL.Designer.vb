Imports System.ComponentModel

Partial Class NorrelorOdVagaCALNOREL
    Inherits NorrelorOpst

    Private GreskaProv As New ErrorProvider
    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblPoraka As New Label
    Private lblPak As New Label
    Private WithEvents txtPak As New NumTextBox
    Private lblTezina As New Label
    Private WithEvents txtTezina As New NumTextBox
    Private lblLot As New Label
    Private WithEvents txtLot As New OpstTextBox
    Private lblRokRed As New Label
    Private WithEvents txtRokRed As New OpstTextBox
    Private lblTara As New Label '20.08.2016
    Private WithEvents txtTara As New NumTextBox '20.08.2016
    Private WithEvents cmdVoRed As New System.Windows.Forms.Button  '20.08.2016
    Private WithEvents cmdVaga1 As New System.Windows.Forms.Button
    Private WithEvents cmdVaga2 As New System.Windows.Forms.Button
    Private lblKojaVaga As New Label '20.08.2016
    Private lblProcKalo As New Label

    '19.11.2013
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskOdVaga"

    End Sub

End Class
