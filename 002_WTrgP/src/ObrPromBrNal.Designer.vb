Partial Class ObrPromBrNal

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        'ObrPromBrNal
        '
        components = New System.ComponentModel.Container

    End Sub

#End Region

End Class
