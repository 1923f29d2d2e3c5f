Partial Public Class ObrExpDeta
    Inherits ObrOpst

    Private WithEvents txtDatum_Do As DatumTextBox

    Private WithEvents chExpZal As OpstCheckBox

    Private WithEvents txtDatum_Od As DatumTextBox
    Private WithEvents txtKurs As NumTextBox
    Private WithEvents optNab As OpstRadioButton
    Private WithEvents txtOrgEd As TugaSifra

    Private WithEvents optPord As OpstRadioButton
    Private lblIme As System.Windows.Forms.Label
    Private lblOrgEd As System.Windows.Forms.Label
    Private lblDatum_Od As System.Windows.Forms.Label
    Private lblDatum_Do As System.Windows.Forms.Label
    Private lblKurs As System.Windows.Forms.Label
    Private grboxOpt As System.Windows.Forms.GroupBox
    Private optCSV As OpstRadioButton
    Private optXML As OpstRadioButton
    Private grboxIzv As System.Windows.Forms.GroupBox
    Private lblTipDok As System.Windows.Forms.Label
    Private txtTipDok As OpstTextBox
    Private lblExpZal As System.Windows.Forms.Label

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        components = New System.ComponentModel.Container
    End Sub

#End Region

End Class
