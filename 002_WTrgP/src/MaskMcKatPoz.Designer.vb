Partial Class MaskMCKatPoz

    Private GreskaProv As New ErrorProvider
    Private lblSifra As New Label, lblImeMCPoz As New Label, lblSkrMCPoz As New Label, lblTip As New Label
    Private lblDozvVredC As New Label, lblDozvVredOd As New Label, lblDozvVredDo As New Label, lblOpisTip As New Label

    Private WithEvents txtImeMCPoz As New WTrgP.StrTextBox(50, "", False, GreskaProv)
    Private WithEvents txtSkrMCPoz As New WTrgP.StrTextBox(10, "", False, GreskaProv)
    Private WithEvents txtTip As New WTrgP.StrTextBox(1, "IC", False, GreskaProv)
    Private WithEvents txtDozvVredC As New WTrgP.StrTextBox(300, "", True, Nothing)
    Private WithEvents txtDozvVredOd As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
    Private WithEvents txtDozvVredDo As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
    Private WithEvents txtSifra As WTrgP.Kluc

    Private grboxOsn As New GroupBox '*dodadeno zosn - Vo vistinski tab
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

        ' Add any cleanup code here.

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
