Imports System
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class NorrelorSmCenGrOrg
    Inherits NorrelorOpst
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    Dim grboxOsn As New GroupBox
    Dim GreskaProv As New ErrorProvider
    Dim lblSifArt As New Label
    Dim lblImeArt As New Label
    Dim lbltxtSifArt As New Label
    Dim lblNabCena As New Label
    Dim lbltxtNabCena As New Label
    Dim lblSifGrpMarza As New Label
    Dim lblImeGrpMarza As New Label
    Private WithEvents txtGrpMarza As New TugaSifra("GrpMarza", 3, lblImeGrpMarza, Nothing)
    Dim WithEvents cmdPredl As New System.Windows.Forms.Button
    Dim txtSifGrOrg, txtImeGrOrg As New OpstTextBox
    Private WithEvents txtCena As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtCenaR As New NumTextBox(HorizontalAlignment.Right, "0+")
    Private WithEvents txtDozv As New StrTextBox(1, "ND", True, GreskaProv)
    Private WithEvents txtMarza As New NumTextBox
    Private WithEvents txtZaliha As New NumTextBox
    Private WithEvents txtMarzaSt As New NumTextBox
    Dim lblOznakaGrOrg As New Label
    Private WithEvents lstCenGrOrg As NasLstEd


    Dim components As System.ComponentModel.IContainer
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorSMCenGrOrg"

    End Sub
End Class
