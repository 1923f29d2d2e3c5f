Partial Class frmSelektCena
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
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
        '
        'frmSelektCena
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(616, 365)
        Me.Name = "frmSelektCena"
        Me.Text = "Cena za articl"

    End Sub

#End Region

    Private WithEvents btnOdberi As New Button
    Private WithEvents lsvMatic As NasLstEd

    Private txtIdCena As New OpstTextBox
    Private txtVaziOd As New OpstTextBox
    Private txtVaziDo As New OpstTextBox
    Private txtCena As New OpstTextBox
    Private txtAktiven As New OpstTextBox
    Private txtRedAkc As New OpstTextBox
    Private txtGrupenID As New OpstTextBox
    Private txtGrupenOpis As New OpstTextBox

    Private WithEvents btnNovRedoven As New Button
    Private WithEvents btnNovAkciski As New Button

End Class
