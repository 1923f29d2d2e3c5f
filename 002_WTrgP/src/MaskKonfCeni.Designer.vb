Partial Class MaskKonfCeni
#Region " Windows Form Designer generated code "

    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxDrugo As New System.Windows.Forms.GroupBox

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private lblSifDok As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
    Private lblSifOe As New System.Windows.Forms.Label
    Private lblImeOe As New System.Windows.Forms.Label
    Private lblSifPrim As New System.Windows.Forms.Label
    Private lblImePrim As New System.Windows.Forms.Label
    Private WithEvents txtSifDok As New WTrgP.TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtSifOe As New WTrgP.TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
    Private WithEvents txtSifPrim As New WTrgP.TugaSifra("OrgEd", 3, lblImePrim, GreskaProv)
    Private lblDaliMoze As New System.Windows.Forms.Label
    Private WithEvents chkDaliMoze As New WTrgP.OpstCheckBox
    Private lblVleziCena As New System.Windows.Forms.Label
    Private WithEvents chkVleziCena As New WTrgP.OpstCheckBox
    Private lblVleziCenaM As New System.Windows.Forms.Label
    Private WithEvents chkVleziCenaM As New WTrgP.OpstCheckBox
    Private lblNabcena As New System.Windows.Forms.Label
    Private lblDogCena As New System.Windows.Forms.Label
    Private lblMalCena As New System.Windows.Forms.Label
    Private lblGotCena As New System.Windows.Forms.Label
    Private lblSpeCena As New System.Windows.Forms.Label
    Private lblKatNabCena As New System.Windows.Forms.Label
    Private lblFakturna As New System.Windows.Forms.Label
    Private WithEvents chkNabCena As New WTrgP.OpstCheckBox(True)
    Private WithEvents chkDogCena As New WTrgP.OpstCheckBox(True)
    Private WithEvents chkMalCena As New WTrgP.OpstCheckBox(True)
    Private WithEvents chkGotCena As New WTrgP.OpstCheckBox(True)
    Private WithEvents chkSpeCena As New WTrgP.OpstCheckBox(True)
    Private WithEvents chkKatNabCena As New WTrgP.OpstCheckBox(True)
    Private WithEvents chkFakturna As New WTrgP.OpstCheckBox(True)
    Private lblOpisNabcena As New System.Windows.Forms.Label
    Private lblOpisDogCena As New System.Windows.Forms.Label
    Private lblOpisMalCena As New System.Windows.Forms.Label
    Private lblOpisGotCena As New System.Windows.Forms.Label
    Private lblOpisSpeCena As New System.Windows.Forms.Label
    Private lblOpisKatNabCena As New System.Windows.Forms.Label
    Private lblOpisFakturna As New System.Windows.Forms.Label

    Private lblNabCenaM As New System.Windows.Forms.Label
    Private lblDogCenaM As New System.Windows.Forms.Label
    Private lblMalCenaM As New System.Windows.Forms.Label
    Private lblGotCenaM As New System.Windows.Forms.Label
    Private lblSpeCenaM As New System.Windows.Forms.Label
    Private lblKatNabCenaM As New System.Windows.Forms.Label
    Private lblFakturnaM As New System.Windows.Forms.Label
    Private WithEvents chkNabCenaM As New WTrgP.OpstCheckBox
    Private WithEvents chkDogCenaM As New WTrgP.OpstCheckBox
    Private WithEvents chkMalCenaM As New WTrgP.OpstCheckBox
    Private WithEvents chkGotCenaM As New WTrgP.OpstCheckBox
    Private WithEvents chkSpeCenaM As New WTrgP.OpstCheckBox
    Private WithEvents chkKatNabCenaM As New WTrgP.OpstCheckBox
    Private WithEvents chkFakturnaM As New WTrgP.OpstCheckBox
    Private lblOpisNabcenaM As New System.Windows.Forms.Label
    Private lblOpisDogCenaM As New System.Windows.Forms.Label
    Private lblOpisMalCenaM As New System.Windows.Forms.Label
    Private lblOpisGotCenaM As New System.Windows.Forms.Label
    Private lblOpisSpeCenaM As New System.Windows.Forms.Label
    Private lblOpisKatNabCenaM As New System.Windows.Forms.Label
    Private lblOpisFakturnaM As New System.Windows.Forms.Label


    Private lblKojaOpcija As New Label

    Private components As System.ComponentModel.IContainer


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Oviie mora da go ima za toa ne brii go potrebien e za Form da se kompajlira
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region
End Class
