Partial Class ObrImpExcelKolona
    Inherits WTrgP.ObrOpst

    Private WithEvents cmdBrowFile As New System.Windows.Forms.Button
    Private WithEvents txtKolona As New WTrgP.NumTextBox(True)
    Private WithEvents txtPatekaExcel As New WTrgP.OpstTextBox

    'Control overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
         If disposing Then
             If Not (components Is Nothing) Then
                 components.Dispose()
             End If
         End If
         MyBase.Dispose(disposing)
    End Sub


    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the windows form designer
    'It can be modified using the windows form designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
