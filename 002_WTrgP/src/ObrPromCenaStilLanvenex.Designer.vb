Partial Public Class ObrPromCenaStilLanvenex
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

    Private WithEvents cmdPreglArtikli As System.Windows.Forms.Button
    Private WithEvents grd_Data As System.Windows.Forms.DataGrid

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblNovaCena As New System.Windows.Forms.Label
    Private WithEvents txtNovaCena As New NumTextBox("0+")
    Private lblStil As New System.Windows.Forms.Label
    Private lblImeStil As New System.Windows.Forms.Label
    Private WithEvents txtStil As New TugaSifra("Stil", 20, lblImeStil, False, Nothing)
End Class
