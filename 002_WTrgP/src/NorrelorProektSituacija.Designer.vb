Partial Class NorrelorProektSituacija
    Inherits WTrgP.NorrelorOpst

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            'Form overrides dispose to clean up the component list.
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
        'NorrelorProektSituacija
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorProektSituacija"

    End Sub

#End Region

    Private lblNaslovPoraka As New Label
    Private lblBrProekt As New Label
    Private lblImeBrProekt As New Label
    Public WithEvents txtProekt As New TugaSifra("Proekt", 6, lblImeBrProekt, Nothing)

    Private lblSifOe As New Label
    Private lblImeOe As New Label
    Public WithEvents txtSifOe As New TugaSifra("OrgEd", 5, lblImeOe, Nothing)

    Private lblDo As New Label
    Public WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblch As New Label
    Public WithEvents chSite As New OpstCheckBox()

#Region "ostanati polinja"

    Private grboxOsn As New GroupBox

#End Region

End Class 'NorrelorProektSituacija
