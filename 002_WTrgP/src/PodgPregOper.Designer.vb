Partial Class PodgPregOper

    Private WithEvents lstPodr As OpstListBox
    Private WithEvents txtSifra_GrOper As TugaSifra
    Private WithEvents txtOrgEd As TugaSifra
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private lblDaNe As System.Windows.Forms.Label
    Private WithEvents txtAktiven As StrTextBox
    Private lblAktiven As System.Windows.Forms.Label
    Private lblGrOper As System.Windows.Forms.Label
    Private lblImeGrOper As System.Windows.Forms.Label
    Private lblPodr As System.Windows.Forms.Label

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgPregOper
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgKorisnici"

    End Sub

End Class
