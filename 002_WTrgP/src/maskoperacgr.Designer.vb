Imports WTrgP.Opsti
Imports WTrgP.SrcTabeli
Imports WTrgP.TP
Imports WTrgP.OobjBazi
Partial Class MaskOperacGr
    Inherits WTrgP.MaskOpst

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)

    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskGrDiviz"

    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private WithEvents txtIme As New WTrgP.StrTextBox(30, "", False, GreskaProv)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents txtSifra As Kluc
End Class
