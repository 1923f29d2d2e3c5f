Partial Class PodgPregKatPrior
    Inherits WTrgP.PodgOpst

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgPregKatPrior
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    Dim lblVidProdM As New Label
    Dim WithEvents lstVidProdM As New WTrgP.OpstTugaComboBox("VidProdObj", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Dim lblDivizija As New Label
    Dim lblImeDivizija As New Label
    Dim WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, Nothing)
    Dim lblArtOd As New Label
    Dim lblImeArtOd As New Label
    Dim WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Dim lblArtDo As New Label
    Dim lblImeArtdo As New Label
    Dim WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtdo, Nothing)

End Class
