Partial Public Class ObrPromSifArt

    Private GreskaProv As New ErrorProvider

    Dim grboxOsn As New GroupBox

    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblSifArtNova As New Label
    Private WithEvents txtSifArtNova As New OpstTextBox

    Private lblNemaNovaSifra As New Label
    Private WithEvents chkNemaNovaSifra As New OpstCheckBox
    Private lblObediniSifra As New Label
    Private WithEvents chkObediniSifra As New OpstCheckBox
    Private lblSifraVoBar As New Label
    Private WithEvents chkSifraVoBar As New OpstCheckBox

    'Required by the Windows Form Designer 
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer 
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor. 
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
