Partial Class ObrExpVaga
    Inherits ObrOpst
#Region "Declaration"
	Dim WithEvents txtFolder As OpstTextBox
	Dim WithEvents txtSifOE As TugaSifra
	Dim WithEvents txtLokacija As OpstTextBox
	Dim GreskaProv As New ErrorProvider
	Dim lblSifOE As New Label
	Dim lblImeOE As New Label
	Dim lblLokacija As New Label
	Dim lblImeFolder As New Label
#End Region

#Region "Dispose"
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
        components = New System.ComponentModel.Container
    End Sub
#End Region
End Class
