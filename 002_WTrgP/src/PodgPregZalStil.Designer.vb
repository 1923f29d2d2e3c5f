Option Explicit On
Option Strict On

Partial Class PodgPregZalStil
    Inherits PodgOpst

    Private WithEvents optNeNula, optKartica, optKarticaStil, optNamalCeni As OpstRadioButton
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents optPregledSken As OpstRadioButton
    Private WithEvents txtPodgGr As TugaSifra
    Private WithEvents optPoStilovi As OpstRadioButton '20111013
    Private WithEvents optDetalnoArt As OpstRadioButton
    Private WithEvents optBrokenSizes As OpstRadioButton
    Private WithEvents optSumarnoOrgEd As OpstRadioButton
    Private WithEvents cmdImportLista As Button

    Private WithEvents btnIzborLista As Button
    Private WithEvents btnOpasPromCena As Button
    Private WithEvents btnOpasPromCenaPoList As Button
    Private WithEvents optNula As OpstRadioButton '20170628

    Private grpBox, grpBoxD, grpBoxLista, grpBoxCeni As New GroupBox
    Private optTekKat, optCena1, optCena2 As OpstRadioButton
    Private grboxKoiArt As GroupBox
    Private lblOrgEd, lblImeOrgEd, lblPodgr, lblImePodgGr, lblStilTXT, lblImeStilTXT As Label
    Private WithEvents txtStilTXT As TugaSifra
    Private WithEvents optNeg, optSite, optPoz As OpstRadioButton
    Private grboxOpt As GroupBox

    Private lblListaBroj As New Label
    Private txtListaBroj As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank) 'Txt20N.msk
    Private lblProcZgol As New Label
    Private txtProcZgol As New NumTextBox

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        '
        'PodgPregZalStil
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub
End Class
