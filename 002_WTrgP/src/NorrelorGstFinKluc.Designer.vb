Partial Public Class NorrelorGstFinKluc
    Inherits NorrelorOpst

    Dim GreskaProv As New ErrorProvider
    Dim lblHelp As New Label
    Dim lblKonto As New Label
    Dim lbltxtKonto As New Label
    Dim lblGlkIznos As New Label
    Dim lbltxtGlkIznos As New Label
    Dim lblSumaOrg As New Label
    Dim lbltxtSumaOrg As New Label
    Dim lblSumaArt As New Label
    Dim lbltxtSumaArt As New Label

    Dim txtImeKluc As New OpstTextBox
    Private WithEvents txtSifra As New TugaSifra("FKluc", 10, txtImeKluc, Nothing, True)
    Dim txtImeTipPodatok As New OpstTextBox
    Private WithEvents txtTipPodatok As New OpstTextBox
    Dim txtImePodO As New OpstTextBox
    Private WithEvents txtSifra_PodO As New TugaSifra("PodOblast", 10, txtImePodO, GreskaProv, True)
    Private WithEvents txtProcent As New NumTextBox
    Dim txtImeKlucSl As New OpstTextBox
    Private WithEvents txtSifraSl As New TugaSifra("FKluc", 10, txtImeKlucSl, Nothing, True)
    Private WithEvents txtIskluci As New StrTextBox(1, "DN ", True, Nothing)
    Private WithEvents txtIznos As New NumTextBox
    Private WithEvents txtZabelKluc As New OpstTextBox
    Private WithEvents cmdVmetniRed As New Button
    Private WithEvents lstStavki As NasLstEd

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'NorrelorGstFinKluc
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(690, 365)
        Me.Name = "NorrelorGstFinKluc"

    End Sub

End Class
