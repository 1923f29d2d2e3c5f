' A small form for editing a `BazaTrosokVid` record, made of a numeric key, a name and a
' one-character type. The key control `Kluc` is bound to the object and to the form's first,
' previous, next and last buttons. When the object raises `DodeliOdObj`, all three fields are
' refilled from it. Name and type are written back to the object as each field passes validation.
Partial Public Class MaskTrosokvid : Inherits MaskOpst


    ''' <summary>
    ''' Read once when the form is created and upper-cased, so a stored "d" also counts as "D".
    ''' </summary>
    Private PrikLinijaBrivalin As String = TekParam.ZemiStr("PrikLinijaBrivalin").ToUpper()
    Dim GreskaProv As New System.Windows.Forms.ErrorProvider

    Private WithEvents txtImeTrosV As New StrTextBox(30, "", , GreskaProv)
    ''' <summary>
    ''' One-character type field. Its `Validated` handler copies the text into `MojTrosokVid.Tip`.
    ''' </summary>
    Private WithEvents txtTip As New StrTextBox(1, "PDSZ ", False, GreskaProv)
    Dim lblImeTrosV As New System.Windows.Forms.Label
    Dim lblTip As New System.Windows.Forms.Label
    Dim lblTipOpis As New System.Windows.Forms.Label
    Dim grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents txtSifra As Kluc
    Private WithEvents MojTrosokVid As BazaTrosokVid
    Private lblSifra As New System.Windows.Forms.Label

    Public Sub New(ByVal LokObj As BazaTrosokVid, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MojTrosokVid = LokObj
        ' Created only after `MojTrosokVid` is assigned, because the key control receives that
        ' object together with the navigation buttons.
        txtSifra = New Kluc("TrosokVid", 3, MojTrosokVid, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma(" ", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("m-sifra", 4, lblSifra, txtSifra)
        ' The label text is looked up through `AltIm.NajdiOpcImeMaska` instead of being used
        ' directly as a key.
        DodPole(AltIm.NajdiOpcImeMaska("m-imetrosv"), 36, lblImeTrosV, txtImeTrosV)
        ' The type field appears only when PrikLinijaBrivalin is "D". DodeliOdObj still loads txtTip
        ' either way.
        If PrikLinijaBrivalin = "D" Then
            DodPole("m-tip", 3, lblTip, txtTip, lblTipOpis, "opistrosokvid")
            NadoluTek(0.3F)
        End If
        ZavrsiGroup(624)

    End Sub

    ''' <summary>
    ''' Fixed form height of 560, regardless of whether the type row is shown.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 560
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    ''' <summary>
    ''' Resets the object, then calls the load handler directly so all fields show the reset values.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojTrosokVid.Odnovo()
        MojTrosokVid_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MojTrosokVid_DodeliOdObj() Handles MojTrosokVid.DodeliOdObj
        With MojTrosokVid
            txtSifra.Text = Convert.ToString(.Sifra_TrosV)
            txtImeTrosV.Text = .ImeTrosV
            txtTip.Text = .Tip
        End With
    End Sub

    Private Sub txtImeTrosV_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeTrosV.Validated
        MojTrosokVid.ImeTrosV = txtImeTrosV.Text
    End Sub
    Private Sub txtTip_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTip.Validated
        MojTrosokVid.Tip = txtTip.Text
    End Sub

End Class
