Partial Class ObrPromKartKorJalvarex
    Inherits ObrOpst

    Private WithEvents txtAkcija As StrTextBox

    Private WithEvents txtAktiven As StrTextBox
    Private WithEvents txtSifra_Kor_Od As TugaSifra
    Private WithEvents txtSifra_Kor_Do As TugaSifra

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private lblSifra_Kor_Od As New System.Windows.Forms.Label
    Private lblSifra_Kor_Do As New System.Windows.Forms.Label
    Private lblImeKor_Od As New System.Windows.Forms.Label
    Private lblImeKor_Do As New System.Windows.Forms.Label
    Private lblAktiven As New System.Windows.Forms.Label
    Private lblAktDaNe As New System.Windows.Forms.Label
    Private lblAkcija As New System.Windows.Forms.Label

#Region " Windows Form Designer generated code "

    'This call is required by the Windows Form Designer.
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

End Class
