Partial Class NorrelorKojArt
    Inherits WTrgP.NorrelorOpst


#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private GreskaProv As New ErrorProvider()

    Private lblArt As Label = New Label
    Public lblImeArt As Label = New Label

    Public WithEvents txtArt As WTrgP.TugaSifra = New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Public lblObjasn As Label = New Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorKojArt"

    End Sub

#End Region

End Class
