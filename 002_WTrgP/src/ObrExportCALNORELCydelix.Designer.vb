Partial Public Class ObrExportCALNORELCydelix
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblDatumOd As New Label
    Private lblDatumDo As New Label
    Private txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private dirBrowser As New OpenFileDialog
    Private lblPateka As New Label
    Private WithEvents txtPatekaExport As New OpstTextBox
    Private WithEvents cmdBrowFile As New Button
    Private grpBox As New GroupBox

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

End Class
