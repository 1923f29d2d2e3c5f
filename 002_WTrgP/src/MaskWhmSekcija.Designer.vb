Partial Class MaskWhmSekcija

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
        Me.Name = "MaskWhmSekcija"
    End Sub

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrg As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private lblSolsalixID As New System.Windows.Forms.Label
    Private WithEvents txtSolsalixID As New OpstTextBox
    Private lblSolsalixIme As New System.Windows.Forms.Label
    Private WithEvents txtSolsalixIme As New OpstTextBox
    Private lblSolsalixBarkod As New System.Windows.Forms.Label
    Private WithEvents txtSolsalixBarkod As New OpstTextBox
    Private lblSolsalixOpis As New System.Windows.Forms.Label
    Private WithEvents txtSolsalixOpis As New OpstTextBox
    Private lblXMin As New System.Windows.Forms.Label
    Private WithEvents txtXMin As New StrTextBox(TekParam.WHM_X_Dolz, "", True, Nothing)
    Private lblXMax As New System.Windows.Forms.Label
    Private WithEvents txtXMax As New StrTextBox(TekParam.WHM_X_Dolz, "", True, Nothing)
    Private lblYMin As New System.Windows.Forms.Label
    Private WithEvents txtYMin As New StrTextBox(TekParam.WHM_Y_Dolz, "", True, Nothing)
    Private lblYMax As New System.Windows.Forms.Label
    Private WithEvents txtYMax As New StrTextBox(TekParam.WHM_Y_Dolz, "", True, Nothing)
    Private lblZMin As New System.Windows.Forms.Label
    Private WithEvents txtZMin As New StrTextBox(TekParam.WHM_Z_Dolz, "", True, Nothing)
    Private lblZMax As New System.Windows.Forms.Label
    Private WithEvents txtZMax As New StrTextBox(TekParam.WHM_Z_Dolz, "", True, Nothing)
    Private lblWMin As New System.Windows.Forms.Label
    Private WithEvents txtWMin As New StrTextBox(TekParam.WHM_W_Dolz, "", True, Nothing)
    Private lblWMax As New System.Windows.Forms.Label
    Private WithEvents txtWMax As New StrTextBox(TekParam.WHM_W_Dolz, "", True, Nothing)
    Private lblAktiven As New System.Windows.Forms.Label
    Private lblDodAktiven As New System.Windows.Forms.Label
    Private WithEvents txtAktiven As New StrTextBox(1, "ND", False, Nothing)
    Private grboxOsn As New System.Windows.Forms.GroupBox

End Class
