Option Explicit On

Partial Class MaskPerCenCeniRedov

#Region " Windows Form Designer generated code "
    Private WithEvents txtNabCenaStara As New NumTextBox
    Private WithEvents txtProdCenaStara As New NumTextBox
    Private WithEvents txtProcMarza As New NumTextBox
    Private WithEvents txtNabCenaNova As New NumTextBox
    Private WithEvents txtProdCenaNova As New NumTextBox
    Private WithEvents txtPOsn As New NumTextBox

    Private WithEvents lstPerCenCeniRedov As NasLstEd

    'Required by the Windows Form Designer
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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskPerCenCeniRedov"
    End Sub

    Private WithEvents cmdImpExcel As New System.Windows.Forms.Button
#End Region

End Class
