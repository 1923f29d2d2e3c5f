Imports System
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class NorrelorSMDatIdentif
    Inherits NorrelorOpst
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public WithEvents txtDatum_dok As New DatumTextBox
    Public WithEvents txtIdentif_br As New OpstTextBox

    Dim GreskaProv As New ErrorProvider
    Dim lblInterenBroj As New Label
    Dim lblIdentif_br As New Label
    Dim lblDatum_dok As New Label
    Public lbltxtInterenBroj As New Label

    Dim components As System.ComponentModel.IContainer
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'NorrelorSMDatIdentif
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(900, 365)
        Me.Name = "NorrelorSMDatIdentif"

    End Sub
End Class
