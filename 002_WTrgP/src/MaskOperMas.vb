' Edits one BazaOperMas record on a form. The constructor binds the object and builds the key
' field, and NacrtajEkran lays out the code and name fields. The object's DodeliOdObj event copies
' its values into the text boxes, and the name box's Validated event writes user edits back to the
' object.
Imports WTrgP.TP

Public Class MaskOperMas

    Private WithEvents MojOperMas As BazaOperMas

    Public Sub New(ByVal LokObj As BazaOperMas, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojOperMas = LokObj
        ' Built after InitializeComponent so it replaces the designer's key box. It takes
        ' MojOperMas and the four navigation buttons. It must follow the assignment above, or Kluc
        ' would receive Nothing.
        txtSifra_Op = New Kluc("OperaciiNaMasini", 20, MojOperMas, True, Me.cmdNazad, Me.cmdNapred, Me.cmdPrv, Me.cmdPosleden)
    End Sub


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-oper", 550, fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("m-sifop", 20, lblSifra, txtSifra_Op)
        DodPole("m-imeop", 20, lblIme, txtImeoP)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        If txtSifra_Op.Visible And txtSifra_Op.Enabled Then
            Me.ActiveControl = txtSifra_Op
        End If
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Resets the object first, then calls the fill handler directly so the boxes show the
        ' object's state after Odnovo.
        MojOperMas.Odnovo()
        MoiTarifi_DodeliOdObj()
        If txtSifra_Op.Visible And txtSifra_Op.Enabled Then
            Me.ActiveControl = txtSifra_Op
        End If
    End Sub

    Private Sub MoiTarifi_DodeliOdObj() Handles MojOperMas.DodeliOdObj
        With MojOperMas
            txtSifra_Op.Text = .Sifra_Op
            txtImeoP.Text = .ImeOp
        End With
    End Sub
    Protected Overrides Sub CistPregled()
        IzvMatic.PregOperaciiNaMasini("G")
    End Sub

    ''' <summary>
    ''' VB names are case-insensitive, so txtImeOp in the Handles clause and txtImeoP refer to the
    ''' same control.
    ''' </summary>
    Private Sub txtImeOp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeOp.Validated
        MojOperMas.ImeOp = txtImeoP.Text
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function
    ''' <summary>
    ''' Returns the menu keys the base form shows on the left for this screen.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-sifr-mas", "a-opermas", "a-pricini-zastoj", "a-vnes-def-normi", "a-zastoi", "a-izvzastoi"}
    End Function

End Class
