Partial Class MaskKStapki
    Dim GreskaProv As New ErrorProvider
    Dim lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox
    Dim lblGReal As New Label
    Dim lblGReval As New Label
    Private WithEvents txtGReal As New NumTextBox(True)
    Private WithEvents txtGReval As New NumTextBox(True)
    Dim grboxOsn As New GroupBox

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

End Class
