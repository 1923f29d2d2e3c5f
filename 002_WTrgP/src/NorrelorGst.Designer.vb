Partial Class NorrelorGst
    Inherits WTrgP.NorrelorOpst

    Private plblOrgEd As New Label
    Public plblImeOrgEd As New Label
    Public WithEvents ptxtOrgEd As New TugaSifra("OrgEd", 6, plblImeOrgEd, Nothing)
    Private plblDiv As New Label
    Public plblImeDiv As New Label
    Public WithEvents ptxtDiv As New TugaSifra("Divizii", 4, plblImeDiv, Nothing)
    Private plblImePat As New Label
    Private plblSifPat As New Label
    Public WithEvents ptxtSifPat As New TugaSifra("Patnici", plblImePat, Nothing, True)
    Private plblBrojDok As New Label
    Public WithEvents ptxtBrojDok As New OpstTextBox
    Private plblSifKup As New Label
    Public plblImeKup As New Label
    Public WithEvents ptxtSifKup As New TugaSifra("Komint", 6, plblImeKup, Nothing)
    Private plblDolzi As New Label
    Public WithEvents ptxtDolzi As New NumTextBox
    Private plblPobar As New Label
    Public WithEvents ptxtPobar As New NumTextBox
    Private plblDanok1 As New Label
    Public WithEvents ptxtDanok1 As New NumTextBox
    Private plblDanok2 As New Label
    Public WithEvents ptxtDanok2 As New NumTextBox
    Private plblRazlika As New Label
    Public WithEvents ptxtRazlika As New NumTextBox
    Private plblKojaVal As New Label
    Public plblImeVal As New Label
    Public WithEvents ptxtKojaVal As New TugaSifra("KrsLista", 3, plblImeVal, Nothing)
    Private plblKurs As New Label
    Public WithEvents ptxtKurs As New NumTextBox
    Private plblDolziDev As New Label
    Public WithEvents ptxtDolziDev As New NumTextBox
    Private plblPobarDev As New Label
    Public WithEvents ptxtPobarDev As New NumTextBox
    Private plblDanokNeOdb As New Label
    Public WithEvents ptxtDanokNeOdb As New NumTextBox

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

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
