Partial Public Class NorrelorNarLok

    Private GreskaProv As New ErrorProvider
    Private lblSifNar As New Label
    Private lblImeNar As New Label
    Public WithEvents txtSifNar As New TugaSifra("TipNarac", 3, lblImeNar, Nothing)
    Private lblBrDok As New Label
    Public WithEvents txtBrDok As New OpstTextBox
    Private lblLokac As New Label
    Private lblDodLokac As New Label
    Public WithEvents txtLokac As New StrTextBox(2, "", False, GreskaProv)
    Private lblTocLokac As New Label
    Public WithEvents txtTocLokac As New OpstTextBox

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

    'Required by the Windows Form Designer
    'Do not modify the following procedure using the code editor.
    'You can modify it using the Windows Form Designer.  
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'NorrelorNarLok
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorNarLok"
    End Sub

#End Region

End Class
