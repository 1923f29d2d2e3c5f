Partial Class MaskGrpMarza
    Inherits MaskOpst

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
        '
        'MaskGrpMarza
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskGrpMarza"

    End Sub

    Private grboxOsn As New GroupBox
    Private GreskaProv As New ErrorProvider
    Private lblGrupa_Marza As New Label
    Private lblImeGrpMarza As New Label
    Private WithEvents txtGrupa_Marza As New NumTextBox
    Private lblIme_GrM As New Label
    Private WithEvents txtIme_GrM As New OpstTextBox
    Private txtImeGrOrg As New OpstTextBox
    Private txtSifGrOrg As New TugaSifra("GrOrg", 6, txtImeGrOrg, True, Nothing)
    Private WithEvents txtMarza As New NumTextBox
    Private WithEvents lstMarzi As NasLstEd

End Class
