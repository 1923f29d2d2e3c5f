Partial Class NorrelorPlanStav
    Inherits NorrelorOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public WithEvents txtSifra_Plan As WTrgP.TugaSifra
    Public WithEvents txtGodina As WTrgP.NumTextBox
    Private GreskaProv As New ErrorProvider
    Private lblSifra_Plan As New System.Windows.Forms.Label
    Private lblImePlan As New System.Windows.Forms.Label
    Private lblGodina As New System.Windows.Forms.Label
    Private lblMesec As New System.Windows.Forms.Label
    Public WithEvents txtMesec As WTrgP.NumTextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorPlanStav"

    End Sub

End Class

Partial Class NorrelorOznGrOrg
    Inherits NorrelorOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private GreskaProv As New ErrorProvider
    Private lblOzn As New System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorDiviz"

    End Sub

End Class
