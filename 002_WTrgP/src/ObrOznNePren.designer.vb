Partial Class ObrOznNePren
    Inherits ObrOpst

    Private WithEvents txtDatOd As DatumTextBox
    Private WithEvents txtDatDo As DatumTextBox
    Private WithEvents txtBrDokDo As NumTextBox
    Private WithEvents txtSifDok As TugaSifra
    Private WithEvents txtOrgEdPr As TugaSifra
    Private WithEvents txtBrDokOd As NumTextBox
    Private WithEvents txtOrgEd As TugaSifra

    Dim GreskaProv As New ErrorProvider
    Dim lblOrgEd As Label
    Dim lblImeOrgEd As Label
    Dim lblSifDok As Label
    Dim lblImeDok As Label
    Dim lblBrDokOd As Label
    Dim lblOrgEdPr As Label
    Dim lblImeOrgEdPr As Label
    Dim lblDatOd As Label
    Dim lblDodInf As Label
    Dim lblDodInfTX As Label
    Dim lblPrazen As Label


    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'ObrOznNePren
        '
        Me.components = New System.ComponentModel.Container

    End Sub

#Region " Windows Form Designer generated code "

    'Dispose overrides dispose to clean up component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


#End Region
End Class
