Partial Class PodgAnalWHM
    Inherits PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents txtDo As WTrgP.DatumTextBox
    Private WithEvents txtLot As WTrgP.OpstTextBox
    Private WithEvents txtOrgEdWHM As WTrgP.TugaSifra
    Private WithEvents txtRokOd As WTrgP.OpstTextBox
    Private WithEvents txtGOrgEd As WTrgP.TugaSifra
    Private WithEvents txtRokDo As WTrgP.OpstTextBox
    Private WithEvents txtStatus As WTrgP.TugaSifra
    Private WithEvents txtLok As WTrgP.OpstTextBox
    Private WithEvents txtSSCC As WTrgP.TugaSifra
    Private WithEvents txtSifArtDo As WTrgP.TugaSifra
    Private WithEvents txtOperator As WTrgP.TugaSifra
    Private WithEvents txtSifArt As WTrgP.TugaSifra
    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private WithEvents txtKomint As WTrgP.TugaSifra
    Private WithEvents txtOd As WTrgP.DatumTextBox

    Private lblOrgEdWHM As Label
    Private lblImeOrgEdWHM As Label
    Private lblOrgEd As Label
    Private lblImeOrgEd As Label
    Private lblGOrgEd As Label
    Private lblGImeOrgEd As Label
    Private lblSifArt As Label
    Private lblImeArt As Label
    Private lblSifArtDo As Label
    Private lblImeArtDo As Label
    Private lblLot As Label
    Private lblLok As Label
    Private lblRok As Label
    Private lblStatus As Label
    Private lblImeStatus As Label
    Private lblOd As Label
    Private lblDo As Label
    Private chSite As WTrgP.OpstCheckBox
    Private lblch As Label
    Private lblTipDok As Label
    Private lstTipDok As WTrgP.OpstChkListBox
    Private lblKomint As Label
    Private lblImeKomint As Label
    Private lblOperator As Label
    Private lblImeOperator As Label
    Private lblSSCC As Label
    Private lblImeSSCC As Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub


End Class
