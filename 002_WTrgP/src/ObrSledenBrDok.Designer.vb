Partial Public Class ObrSledenBrDok

#Region " Windows Form Designer generated code "

#Region "WinForm sledenBr GIP -NovaObraboka"

    Private WithEvents txtSifra_Dok As TugaSifra
    Private WithEvents txtSifra_Oe As TugaSifra
    Dim lblSifra_Oe As New System.Windows.Forms.Label
    Dim lblImeOrg As New System.Windows.Forms.Label
    Dim lblSifra_Dok As New System.Windows.Forms.Label
    Dim lblImeDok As New System.Windows.Forms.Label

#End Region

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub
#End Region

End Class
