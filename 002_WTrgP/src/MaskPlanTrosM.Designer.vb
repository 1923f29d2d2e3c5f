Partial Class MaskPlanTrosM

    Inherits WTrgP.MaskOpst

    Dim GreskaProv As New ErrorProvider

    Private lblGodina As New Label
    Private lblSifra_TrosM As New Label
    Private lblSifra_Div As New Label
    Private lblRbrZetva As New Label
    Private lblKolicKapac As New Label
    Private lblKolicPrinos As New Label
    Private lblZabeleska As New Label
    Private lblIme_TrosM As New Label
    Private lblIme_Div As New Label

    Private WithEvents txtGodina As New OpstTextBox
    Private WithEvents txtSifra_TrosM As New TugaSifra("TrosokMesto", 6, lblIme_TrosM, GreskaProv)
    Private WithEvents txtSifra_Div As New TugaSifra("Divizii", 6, lblIme_Div, GreskaProv)
    Private WithEvents txtRbrZetva As New NumTextBox
    Private WithEvents txtKolicKapac As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private WithEvents txtKolicPrinos As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private WithEvents txtZabeleska As New OpstTextBox

    Private grboxOsn As New GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PlanTrosM
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(550, 365)
        Me.Name = "PlanTrosM"

    End Sub

End Class
