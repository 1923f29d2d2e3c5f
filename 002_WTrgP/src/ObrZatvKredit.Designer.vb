Partial Class ObrZatvKredit
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Dim lblSifra_Oe As New Label
    Dim lblImeOe As New Label
    Private WithEvents txtSifra_Oe As New TugaSifra("OrgEd", lblImeOe, GreskaProv, True)
    Dim lblSifra_kor As New Label
    Dim lblImeKor As New Label
    Dim lblBrKredit As New Label
    Private WithEvents txtSifra_Kor As New TugaSifra("KartKor", 8, lblImeKor, Nothing)
    Private WithEvents txtBrKredit As New NumTextBox
    Dim lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox
    Dim lblKreditStatus As New Label
    Private WithEvents lstKreditStatus As New OpstTugaComboBox("KreditStatus", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    Dim lblVrateniPari As New Label
    Private WithEvents txtVrateniPari As New NumTextBox
    Dim lblSaldo As New Label
    Private WithEvents txtSaldo As New NumTextBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
