Partial Class PodgSporedba
    Inherits WTrgP.PodgOpst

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Private lblBtn As New Label
    Private lblSamoSoZal As New Label
    Private lblSamoRazliki As New Label
    Private WithEvents optSiteArt As New OpstRadioButton
    Private WithEvents optSamoSoZal As New OpstRadioButton

    Private WithEvents optSiteArt2 As New OpstRadioButton
    Private WithEvents optSamoRazliki As New OpstRadioButton

    Private lblPoraka As New Label
    Private lblPoraka1 As New Label
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private WithEvents chSamoSoZal As New OpstCheckBox
    Private WithEvents chSamoRazliki As New OpstCheckBox
    Private grboxKoiArt As New GroupBox
    Private grboxKoiArt2 As New GroupBox

End Class
