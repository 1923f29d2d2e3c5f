Partial Class MaskGrArt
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
        '
        'MaskGrKup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskGrKup"

    End Sub

    Private GreskaProv As New ErrorProvider
    Private lblSifra As New Label, lblIme As New Label, lblImeArt As New Label
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private lblAktivna As New Label, lblDaNe1 As New Label
    Private lblch As New Label
    Private WithEvents txtAktivna As New StrTextBox(1, "ND", False, GreskaProv)
    Private grboxOsn As New GroupBox
    Private WithEvents lstDiviz As New OpstChkListBox
    Private WithEvents chSite As New OpstCheckBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents lstArt As NasLstEd
    Private WithEvents txtSifra As Kluc
End Class
