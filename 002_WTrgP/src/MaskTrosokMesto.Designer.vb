Partial Class MaskTrosokMesto
    Inherits MaskOpst

#Region " Windows Form Designer generated code "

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
        '
        'MaskTrosokMesto
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTrosokMesto"

    End Sub

#End Region

    Private GreskaProv As New ErrorProvider
    Private WithEvents txtImeTrosM As New StrTextBox(30, "", False, GreskaProv)
    Private lblSifra_Oe, lblImeSifra_Oe, lblEdMera, lblKapacitet, lblVid, lblNavodnuvanje, lblNavOpis, lblVidOpis As New Label
    Private WithEvents txtSifra_Oe As New TugaSifra("OrgEd", 6, lblImeSifra_Oe, GreskaProv, True)
    Private WithEvents txtKapacitet As New NumTextBox
    Private WithEvents txtEdMera As New OpstTextBox
    Private WithEvents txtVid As New StrTextBox(2, "1 2 3 4 5 6 7 8 9 10110 ", True, GreskaProv)
    Private WithEvents txtNavodnuvanje As New StrTextBox(1, "1230", True, GreskaProv)
    Private lblImeTrosM As New Label
    Private grboxOsn As New GroupBox
    Private lblSifra As New Label
    Private WithEvents txtSifra As Kluc
End Class
