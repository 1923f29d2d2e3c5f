Partial Class PodgExpVaga
    Inherits WTrgP.PodgOpst

    Dim GreskaProv As New ErrorProvider
    Dim grboxOsn As New GroupBox
    Dim grboxFakt As New GroupBox
    Private WithEvents cmdPrik As New System.Windows.Forms.Button
    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 4, lblImeOrgEd, GreskaProv, True)
    Dim lblLok As New Label
    Private WithEvents txtLok As New WTrgP.OpstTextBox
    Dim lblSamoPregl As New Label
    Private WithEvents chSamoPregl As New WTrgP.OpstCheckBox

#Region " Windows Form Designer generated code "


    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    'Can be modified using the Windows Form Designer.  
    'Do not modify using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgCar
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgCar"

    End Sub

#End Region


End Class
