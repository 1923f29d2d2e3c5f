Partial Class obrNabCeniFIFO
    Inherits ObrOpst

    
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents txtDatDo As New WTrgP.DatumTextBox
    Private WithEvents txtDatOd As New WTrgP.DatumTextBox


    Private GreskaProv As New ErrorProvider()

    Private lblDatOd As New Label
    Private lblPocDat As New Label


    Private lblInicDat As New Windows.Forms.Label
    


    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
    End Sub

End Class
