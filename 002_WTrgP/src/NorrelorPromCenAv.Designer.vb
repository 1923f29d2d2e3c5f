Partial Class NorrelorPromCenAv
    Inherits WTrgP.NorrelorOpst

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            'Form overrides dispose to clean up the component list.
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
        'NorrelorPromCenAv
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorPromCenAv"

    End Sub

#End Region

    Private lblTekGr As New Label
    Private lblImeTekGr As New Label
    Public WithEvents txtTekGr As New TugaSifra("Grupi", 3, lblImeTekGr, Nothing)

    Private lblTekPGr As New Label
    Private lblImeTekPGr As New Label
    Public WithEvents txtTekPGr As New TugaSifra("Podgrupi", 6, lblImeTekPGr, Nothing)

    Private lblZgolemiNamali As New Label
    Private lblOpisZgolNamal As New Label
    Public WithEvents txtZgolemiNamali As New NumTextBox()

    Private lblFiksnaCena As New Label
    Public WithEvents txtFiksnaCena As New NumTextBox("0+")

    Private lblBrDec As New Label
    Private lblZaokOpis As New Label
    Public WithEvents txtBrDec As New NumTextBox(True)

End Class 'NorrelorPromCenAv
