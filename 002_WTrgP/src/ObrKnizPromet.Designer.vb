Option Strict On
Partial Public Class ObrKnizPromet
    Inherits WTrgP.ObrOpst

    Private WithEvents txtDatOd As DatumTextBox
    Private WithEvents txtDatDo As DatumTextBox
    Private WithEvents txtBrDokDo As NumTextBox
    Private WithEvents txtBrNal As NumTextBox
    Private WithEvents txtBrDokOd As NumTextBox
    Private WithEvents txtSifNal As TugaSifra
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents cmdOtv As System.Windows.Forms.Button
    Private GreskaProv As ErrorProvider
    Private lblSifNal As Label
    Private lblImeNal As Label
    Private lblImeOrgEd As Label
    Private lblOrgEd As Label
    Private lblBrDokOd As Label
    Private lblDatOd As Label
    Private lblPrazen As Label
    Private lblBrNal As Label
    Private grbOpcii As GroupBox
    Private lblZatvNal As Label
    Private lblOtvNovNal As Label
    Private chZatvNal As OpstCheckBox
    Private chOtvNovNal As OpstCheckBox
    Private grboxOtv As System.Windows.Forms.GroupBox

    'UserControl overrides dispose to clean up the component list.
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
        components = New System.ComponentModel.Container()
    End Sub

End Class
