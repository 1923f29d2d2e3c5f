Partial Class PodgSostKomintK
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider()

    Private lblKomint As New Label()
    Private lbImelKomint As New Label()
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lbImelKomint)

    Private lblKonto As New Label()
    Private lblImeKonto As New Label()
    Private WithEvents txtKonto As New TugaSifra("Anal", 6, lblImeKonto, True)

    Private lblDatumDo As New Label()

    Private lblKDZ As New Label()
    Private lblKDZIme As New Label()

    Private WithEvents txtDatumOd As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Private WithEvents txtKDZ As New StrTextBox(1, "", True, Nothing)

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

End Class
