Partial Public Class NorrelorNaslovIzv

    Private GreskaProv As New ErrorProvider
    Private lblNaslov As New Label
    Public WithEvents txtNaslov As New OpstTextMultBox("D")
    Private lblPotvrda As New Label
    Public WithEvents txtPotvrda As New OpstTextBox
    Private lblGarancBr As New Label
    Public WithEvents txtGarancBr As New OpstTextBox
    Private lblDatum As New Label
    Public WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblBroj As New Label
    Public WithEvents txtBroj As New OpstTextBox

#Region " Windows Form Designer generated code "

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

    'Required by the Windows Form Designer
    'Do not modify the following procedure using the code editor.
    'You can modify it using the Windows Form Designer.  
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'NorrelorNaslovIzv
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorNaslovIzv"

    End Sub

#End Region

End Class
