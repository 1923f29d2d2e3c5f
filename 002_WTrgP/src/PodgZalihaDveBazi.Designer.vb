Partial Class PodgZalihaDveBazi
    Inherits PodgOpst

#Region "Kontroli"
#Region "Tekstualni"
    Private WithEvents txtArtOd As TugaSifra
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents txtOe As TugaSifra
#End Region
#End Region

#Region "Deklaracii"
    Private lblOe, lblImeOe As New Label
    Private lblArt, lblImeArt, lblArtDo, lblImeArtDo As New Label
    Private WithEvents txtArtDo As TugaSifra
    Private grboxPodArt As New GroupBox
    Private grboxPodKom As New GroupBox
    Private grboxOpt As New GroupBox
#End Region

    'Required by the Windows Form Designer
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

    'Form overrides dispose to clean up the component list.
    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
