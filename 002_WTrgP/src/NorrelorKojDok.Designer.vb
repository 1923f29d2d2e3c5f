Partial Class NorrelorKojDok
    Inherits WTrgP.NorrelorOpst


#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private GreskaProv As New ErrorProvider()

    Private lblOe As Label = New Label
    Private lblImeOe As Label = New Label
    Public WithEvents txtOE As WTrgP.TugaSifra = New WTrgP.TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)

    Private lblDok As Label = New Label
    Private lblImeDok As Label = New Label
    Public WithEvents txtDok As WTrgP.TugaSifra = New WTrgP.TugaSifra("TipDok", 3, lblImeDok, GreskaProv)

    Private lblBroj As Label = New Label
    Public WithEvents txtBroj As NumTextBox = New NumTextBox(0)

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorKojArt"

    End Sub

#End Region

End Class
