Partial Class PodgAnalAkt
    Inherits WTrgP.PodgOpst

    Private lblDatOd As New Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatDo As New Label
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblPat As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 10, lblImePat, Nothing)

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgAnalAkt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgSpOtv"

    End Sub	'InitializeComponent

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class	'PodgAnalAkt
