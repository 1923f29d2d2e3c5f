' A data-entry form for one layout-unit record, built on the shared MaskOpst base form. The
' constructor creates the controls and keeps the BazaLayOutUnit object it was given, and
' NacrtajEkran lays the controls out. Data moves in two directions. The object's DodeliOdObj event
' copies its fields into the text boxes, and each text box's Validated handler writes its text
' back into the matching property of that same object. OdPocetok clears the object with Odnovo and
' refreshes the boxes from it.
Option Strict On
Option Explicit On 

Public Class MaskLayOutUnit
    Inherits WTrgP.MaskOpst

    Private WithEvents txtSifra As Kluc
    Private WithEvents txtIme As WTrgP.StrTextBox
    ''' <summary>
    ''' The same object that is handed to the base constructor; the form reads it through
    ''' DodeliOdObj and writes to it through the Validated handlers.
    ''' </summary>
    Private WithEvents MojLayOutUnit As BazaLayOutUnit
    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private lblSifra As System.Windows.Forms.Label
    Private lblIme As System.Windows.Forms.Label
    Private grboxOsn As System.Windows.Forms.GroupBox
    Private lblParamLayoutUnit1 As System.Windows.Forms.Label
    Private WithEvents txtParamLayoutUnit1 As StrTextBox
    Private lblParamLayoutUnit2 As System.Windows.Forms.Label
    Private WithEvents txtParamLayoutUnit2 As StrTextBox

    Public Sub New(ByVal LokObj As BazaLayOutUnit, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        GreskaProv = New System.Windows.Forms.ErrorProvider
        txtIme = New WTrgP.StrTextBox(100, "", False, GreskaProv)

        lblSifra = New System.Windows.Forms.Label
        lblIme = New System.Windows.Forms.Label

        Me.grboxOsn = New System.Windows.Forms.GroupBox

        Me.lblParamLayoutUnit1 = New System.Windows.Forms.Label
        ' The two parameter boxes get 1 as their first argument and no ErrorProvider, whereas
        ' txtIme gets 100 and reports to GreskaProv.
        Me.txtParamLayoutUnit1 = New StrTextBox(1, "", True, Nothing)
        Me.lblParamLayoutUnit2 = New System.Windows.Forms.Label
        Me.txtParamLayoutUnit2 = New StrTextBox(1, "", True, Nothing)

        InitializeComponent()
        Me.MojLayOutUnit = LokObj
        ' Kluc is built only after MojLayOutUnit is assigned, so it receives the live object
        ' rather than Nothing, along with the base form's four navigation buttons.
        txtSifra = New Kluc("LayOutUnit", 5, Me.MojLayOutUnit, False, Me.cmdNazad, Me.cmdNapred, Me.cmdPrv, Me.cmdPosleden)

    End Sub

    Protected Overloads Overrides Sub NacrtajEkran()

        ' Attaches the ErrorProvider to this form so that errors reported by txtIme appear here.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)
        ' Each label caption is looked up by key through NajdiOpcImeMaska. The numeric argument
        ' differs per field: 5 for the code, 30 for the name and 2 for each parameter.
        DodPole(NajdiOpcImeMaska("m-sif_layout_unit"), 5, lblSifra, txtSifra)
        With lblSifra
            ' Only the code label is made 15 taller.
            .Height += 15
        End With
        NadoluTek(1)
        DodPole(NajdiOpcImeMaska("m-ime_layout_unit"), 30, lblIme, txtIme)
        ' The Unicode font is applied after DodPole has placed the name box.
        txtIme.Font = TekProm.FontMaskiUnicode
        DodPole(NajdiOpcImeMaska("m-param1"), 2, lblParamLayoutUnit1, txtParamLayoutUnit1)
        DodPole(NajdiOpcImeMaska("m-param2"), 2, lblParamLayoutUnit2, txtParamLayoutUnit2)

        ZavrsiGroup(624)

    End Sub

    Protected Overloads Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtSifra
    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    Protected Overloads Overrides Sub OdPocetok()

        MojLayOutUnit.Odnovo()

        MojLayOutUnit_DodeliOdObj()

        ' Focus goes to the code box only when it is both visible and enabled, unlike DrugoLoad,
        ' which sets it unconditionally.
        If Me.txtSifra.Visible = True And Me.txtSifra.Enabled = True Then Me.ActiveControl = Me.txtSifra
    End Sub

    Private Sub MojLayOutUnit_DodeliOdObj() Handles MojLayOutUnit.DodeliOdObj
        With MojLayOutUnit
            Me.txtSifra.Text = Konv.ObjVoStr(.Sifra_LayOutUnit)
            Me.txtIme.Text = .Ime_LayoutUnit
            Me.txtParamLayoutUnit1.Text = .ParamLayoutUnit1
            Me.txtParamLayoutUnit2.Text = .ParamLayoutUnit2
        End With

    End Sub

    ''' <summary>
    ''' A blank or zero code clears the box, keeps focus on it and resets the object with Odnovo.
    ''' For example, " 0 " trims to "0" and converts to 0, so the field is emptied and its text
    ''' selected.
    ''' </summary>
    Private Sub txtSifra_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra.Validated

        If Me.txtSifra.Text.Trim = "" OrElse Konv.ObjVoInt(Me.txtSifra.Text.Trim) = 0 Then
            Me.txtSifra.Text = ""
            Me.txtSifra.Focus()
            MojLayOutUnit.Odnovo()
            Me.txtSifra.SelectAll()
        End If

    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojLayOutUnit.Ime_LayoutUnit = Me.txtIme.Text
    End Sub

    Private Sub txtParamLayoutUnit1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParamLayoutUnit1.Validated
        MojLayOutUnit.ParamLayoutUnit1 = Me.txtParamLayoutUnit1.Text
    End Sub

    Private Sub txtParamLayoutUnit2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParamLayoutUnit2.Validated
        MojLayOutUnit.ParamLayoutUnit2 = Me.txtParamLayoutUnit2.Text
    End Sub

    Protected Overloads Overrides Sub CistPregled()
        IzvMatic.PreglLayOutUnit("G")
    End Sub
    ''' <summary>
    ''' Returns ten keys, since ReDim TekAkcii(9) gives indices 0 to 9. The "-" entries sit at
    ''' positions 5 and 8 among the action keys.
    ''' </summary>
    Protected Overloads Overrides Function DefMeniLevo() As String()
        Dim TekAkcii() As String

        ReDim TekAkcii(9)
        TekAkcii(0) = "a-podgr"
        TekAkcii(1) = "a-grupi"
        TekAkcii(2) = "a-podoblast"
        TekAkcii(3) = "a-oblast"
        TekAkcii(4) = "a-asortiman"
        TekAkcii(5) = "-"
        TekAkcii(6) = "a-drgpodel"
        TekAkcii(7) = "a-drgpodel1"
        TekAkcii(8) = "-"
        TekAkcii(9) = "a-layoutunit"

        Return TekAkcii
    End Function

End Class
