Partial Public Class MaskLayOutElem

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblSifra_LayOut As New System.Windows.Forms.Label
    Private lblImeLayOut As New System.Windows.Forms.Label
    Private WithEvents txtSifra_LayOut As New TugaSifra("LayOut", 4, lblImeLayOut, False, Nothing)
    Private txtImeLayOutUnit As New OpstTextBox
    Private WithEvents txtSifra_LayOutUnit As New TugaSifra("LayOutUnit", 4, txtImeLayOutUnit, False, Nothing)
    Private WithEvents lstLayOutElem As NasLstEd

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskLayOutElem
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskLayOutElem"

    End Sub

End Class
