Partial Class MaskProizProcesFazi
    Inherits WTrgP.MaskOpst

#Region " Windows Form Designer generated code "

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
        '
        'MaskKomint
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKomint"

    End Sub

#End Region
    Private GreskaProv As New ErrorProvider()
    Private lblSifra_PProces As New Label()
    Private lblSifra_PFaza As New Label()
    Private lblRbrFaza As New Label()
    Private lblDodOpisFaza As New Label()
    Private lblImePProces As New Label()
    Private WithEvents txtSifra_PProces As New TugaSifra("ProizProces", 6, lblImePProces, Nothing)
    Private WithEvents txtIme_PFaza As New OpstTextBox
    Private WithEvents txtSifra_PFaza As New TugaSifra("ProizFazi", 6, txtIme_PFaza, GreskaProv, True)
    Private WithEvents txtImeKalo1 As New OpstTextBox
    Private WithEvents txtImeKalo2 As New OpstTextBox
    Private WithEvents txtImeKalo1INV As New OpstTextBox
    Private WithEvents txtImeKalo2INV As New OpstTextBox
    Private WithEvents txtSifra_Faza_Kalo1 As New TugaSifra("ProizFazi", 6, txtImeKalo1INV, GreskaProv, True)
    Private WithEvents txtSifra_Faza_Kalo2 As New TugaSifra("ProizFazi", 6, txtImeKalo2INV, GreskaProv, True)
    Private WithEvents txtRbrFaza As New NumTextBox
    Private WithEvents txtDodOpisFaza As New OpstTextBox
    Private lblSifra_PFaza_Priem As New Label
    Private lblSifra_PFaza_Treb As New Label
    Private lblImeSifra_PFaza_Priem As New Label
    Private lblImeSifra_PFaza_Treb As New Label
    Private WithEvents txtSifra_PFaza_Treb As New TugaSifra("ProizFazi", 6, lblImeSifra_PFaza_Treb, GreskaProv, True)
    Private WithEvents txtSifra_PFaza_Priem As New TugaSifra("ProizFazi", 6, lblImeSifra_PFaza_Priem, GreskaProv, True)

    Private grboxOsn As New GroupBox
    Private WithEvents lstProizProcesFazi As NasLstEd

End Class
