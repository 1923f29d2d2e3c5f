Option Strict Off
Option Explicit On 

Partial Class PodgPrNedNarac
    Inherits PodgOpst

    'Required by the Windows Form Designer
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

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

    Private lblArtOd As New Label, lblImeArtOd As New Label
    Private WithEvents txtArtOd As New WTrgP.TugaSifra("KatArt", 6, lblImeArtOd)
    Private lblArtDo As New Label, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New WTrgP.TugaSifra("KatArt", 6, lblImeArtDo)

    Private grboxArt As New GroupBox
    Private lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New WTrgP.TugaSifra("Grupi", 3, lblImeGr)

    Private lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg)
    Private lblKom As New Label, lblImeKom As New Label
    Private WithEvents txtKom As New WTrgP.TugaSifra("Komint", 6, lblImeKom)

    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox

End Class
