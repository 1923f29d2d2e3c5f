Partial Class ObrZbirnaNaracka
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ObrZbirnaNaracka
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "ObrZbirnaNaracka"

    End Sub

#End Region

    Private GreskaProv As New ErrorProvider()
    Dim lblDatumDo As New Label
    Dim WithEvents txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblKomint As New Label
    Dim lblImeKomint As New Label
    Dim WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Dim WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)

    Dim lblSifra_Obj As New Label

    Dim lblPecati As New Label
    Dim lblKopii As New Label
    Dim txtPecati As New NumTextBox("0+")

End Class
