Partial Class NorrelorOrgTipDat
    Inherits NorrelorOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public WithEvents txtSifDok As WTrgP.TugaSifra
    Public WithEvents txtSifOe As WTrgP.TugaSifra
    Private GreskaProv As New ErrorProvider
    Private lblSifOe As New System.Windows.Forms.Label
    Private lblImeOe As New System.Windows.Forms.Label
    Private lblSifDok As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
    Private lblDatOd As New System.Windows.Forms.Label
    Public txtDatOd As WTrgP.DatumTextBox
    Private lblDatDo As New System.Windows.Forms.Label
    Public txtDatDo As WTrgP.DatumTextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorOrgTipDat"

    End Sub

End Class

Partial Class NorrelorOrg
    Inherits NorrelorOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public WithEvents txtSifOe As WTrgP.TugaSifra
    Private GreskaProv As New ErrorProvider
    Private lblSifOe As New System.Windows.Forms.Label
    Private lblImeOe As New System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorOrg"

    End Sub

End Class
