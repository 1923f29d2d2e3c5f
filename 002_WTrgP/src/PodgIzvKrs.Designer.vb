Partial Class PodgIzvKrs
    Inherits WTrgP.PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As Label = New Label, lblImeOrgEd As Label = New Label
    Private WithEvents txtOrgEd As WTrgP.TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblOd As Label = New Label, lblDo As Label = New Label
    Private WithEvents txtOd As WTrgP.DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As WTrgP.DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
