Partial Public Class NorrelorNarZalGrp

    Private GreskaProv As New ErrorProvider
    Private lblSifGrNar As New Label
    Private lblImeGrNar As New Label
    Public WithEvents txtSifGrNar As New TugaSifra("GrNar", 3, lblImeGrNar, GreskaProv)
    Private lblSifOE As New Label
    Private lblImeOE As New Label
    Public WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)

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
        'NorrelorNarZalGrp
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"
    End Sub

#End Region

End Class
