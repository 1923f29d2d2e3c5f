''' <summary>
''' A data-entry form that edits, for a user, a privilege type, a menu option and a grid of
''' privilege name and content pairs held by a BazaPrivFiltOper object. NacrtajEkran builds the
''' header fields and the two-column grid. The object's DodeliOdObj event, also called directly from
''' OdPocetok, copies the object's values into the controls. Each header field writes its value back
''' to the object when it is validated, but grid rows reach the object's Stavki only when the save
''' check DrugoProveriAkc runs. Focus-enter handlers record whether the grid or a header field was
''' entered last, and that choice switches preview navigation off or on.
''' </summary>
Public Class MaskPrivFiltOper
    Inherits WTrgP.MaskOpst

    Private WithEvents lstPrivFiltOper As WTrgP.NasLstEd
    Private WithEvents MojPrivFiltOper As BazaPrivFiltOper
    ''' <summary>
    ''' The object is assigned to the WithEvents field after InitializeComponent, which attaches the
    ''' Handles clauses such as the one for DodeliOdObj.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaPrivFiltOper, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)
        Call InitializeComponent()
        MojPrivFiltOper = LokObj
    End Sub

    ''' <summary>
    ''' True after a grid cell editor gains focus and False after a header field does;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private bImaDaOdisNaLin As Integer = 0

    ''' <summary>
    ''' One error provider shared by the header boxes and the grid; NacrtajEkran sets its container
    ''' to this form.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Dim lblNIme_User, lblDodNIme_User As New System.Windows.Forms.Label
    Private WithEvents txtNIme_User As New WTrgP.TugaSifra("DBUSERS", 30, lblDodNIme_User, True, GreskaProv)
    Dim lblTipPrivil As New System.Windows.Forms.Label
    Private WithEvents lstTipPrivil As New OpstTugaComboBox("PrivFiltTipPrivil", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Dim lblOpcMeni As New System.Windows.Forms.Label
    Private WithEvents txtOpcMeni As New WTrgP.StrTextBox(30, "", True, GreskaProv)
    ''' <summary>
    ''' These two boxes are the editors for the grid's two columns, so they are also added to the
    ''' form's Controls.
    ''' </summary>
    Dim txtImePrivil, txtPrivilSodrz As New OpstTextBox
    Dim grboxOsn, grboxDrug As New System.Windows.Forms.GroupBox

    Protected Overrides Sub NacrtajEkran()

        Dim brzinaMax As Integer = 10
        Dim fontZaGrid As New Font(TekProm.fontTekNum, brzinaMax)
        Dim fontZaGridString As New Font(TekProm.fontTek, brzinaMax)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-", 550, "Tahoma", 9, 840)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("p-operator", 10, lblNIme_User, txtNIme_User, lblDodNIme_User, 20)
        txtNIme_User.DelOdKluc = True
        DodPole("m-tipprivil", 10, lblTipPrivil, lstTipPrivil)
        DodPole("m-meni", 10, lblOpcMeni, txtOpcMeni)

        ' DodajRedica without arguments appends an empty row, so the grid starts with one blank
        ' line for input.
        lstPrivFiltOper = New WTrgP.NasLstEd("PrivFiltOper", 15, 125, 800, 270, Nothing, True, fontZaGrid, fontZaGridString)
        With lstPrivFiltOper
            .PocniCrtanje()
            .DodajKolona("imeprivil", resTek.GetString("m-imeprivil"), txtImePrivil, 120, False, Nothing)
            .DodajKolona("privilsodrz", resTek.GetString("p-vrednosti"), txtPrivilSodrz, 400, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))

            ' Enter handlers are attached after the grid is drawn and before Pocni starts it.
            DodajHandleri()
            .Pocni()
            .MozeBrisenjeRed = True
        End With
        ZavrsiGroup(4 + 100 + 5 + 15 + 500)

        Controls.AddRange(New System.Windows.Forms.Control() {Me.lstPrivFiltOper, Me.txtImePrivil, Me.txtPrivilSodrz})
        txtOpcMeni.DelOdKluc = True
        lstTipPrivil.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler Me.txtNIme_User.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtOpcMeni.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtImePrivil.Enter, AddressOf Me.Pole_Enter1
        AddHandler Me.txtPrivilSodrz.Enter, AddressOf Me.Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Every row change forces ForsCepnat on the object and always allows the move by returning
    ''' True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojPrivFiltOper.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtNIme_User
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Odnovo resets the object, then the controls are refilled at once instead of waiting for
        ' its event.
        MojPrivFiltOper.Odnovo()
        MojPrivFiltOper_DodeliOdObj()
        If Me.txtNIme_User.Visible And Me.txtNIme_User.Enabled Then Me.ActiveControl = txtNIme_User
    End Sub

    Private Sub MojPrivFiltOper_DodeliOdObj() Handles MojPrivFiltOper.DodeliOdObj
        Dim L As BazaPrivFiltOper = MojPrivFiltOper
        Dim i As Integer
        Dim stavka() As String
        Dim brr As Integer

        txtNIme_User.Text = L.NIme_User
        txtOpcMeni.Text = L.OpcMeni
        lstTipPrivil.NajdiPrikazi(L.TipPrivil, L.OpisTipPrivil)
        ' UBound gives the last index, so brr + 1 items are copied; for three items brr is 2 and
        ' three rows are filled. An empty array gives -1, copies nothing and skips the loop.
        brr = UBound(L.Stavki)
        ReDim Me.Stavki(brr)
        Array.Copy(L.Stavki, Me.Stavki, brr + 1)

        L = Nothing

        lstPrivFiltOper.PocniCrtanje()
        lstPrivFiltOper.BrisiLista()
        For i = 0 To brr
            ReDim stavka(1)
            stavka(0) = Stavki(i).ImePrivil
            stavka(1) = Stavki(i).PrivilSodrz
            lstPrivFiltOper.DodajRedica(stavka)
        Next i
        ' A trailing blank row is always added after the data rows for new input.
        lstPrivFiltOper.DodajRedica()
        lstPrivFiltOper.ZavrsiCrtanjeBezFokus()
        lstPrivFiltOper.PocniBezFokus()
    End Sub

#Region "Snimanje"
    Protected Overrides Function DrugoProveriAkc() As Boolean
        DrugoProveriAkc = ProveriStavki()
    End Function 'DrugoProveriAkc

    ''' <summary>
    ''' Grid rows are numbered from 1 in Pole, hence i + 1. Only rows whose name and content are
    ''' both non-blank are kept, and each kept item also gets the current header values. With four
    ''' rows and row 2 blank, K ends at 2 and the array is trimmed to three items. If no row
    ''' qualifies, K stays at -1 and the array becomes empty. With no rows at all, the object's
    ''' Stavki is left as it was. The result is always True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i As Integer
        Dim brr As Integer = lstPrivFiltOper.BrojNaRedici
        Dim K As Integer
        Dim GT As Decimal = 0
        ' Clears any earlier grid error and the status bar text before the check.
        GreskaProv.SetError(lstPrivFiltOper, "")
        modPrv.oForm.staPrv.Panels(0).Text = ""
        ReDim Me.Stavki(-1)
        If brr > 0 Then
            ReDim Me.Stavki(brr)
            K = -1
            For i = 0 To brr - 1
                If lstPrivFiltOper.Pole("imeprivil", i + 1).Trim <> "" And lstPrivFiltOper.Pole("privilsodrz", i + 1).Trim <> "" Then
                    K += 1
                    Stavki(K).NIme_User = txtNIme_User.Text
                    Stavki(K).TipPrivil = lstTipPrivil.SelektiranaSifra.Trim
                    Stavki(K).OpcMeni = txtOpcMeni.Text
                    Stavki(K).ImePrivil = lstPrivFiltOper.Pole("imeprivil", i + 1)
                    Stavki(K).PrivilSodrz = lstPrivFiltOper.Pole("privilsodrz", i + 1)
                End If
            Next
            ReDim Preserve Me.Stavki(K)
            MojPrivFiltOper.Stavki = Me.Stavki
        End If
        Return True
    End Function

#End Region 'Snimanje

#Region "Hendleri na glavni meni"

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is offered only while a header field, not a grid cell, was entered last.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Header values go to the object on each validation, so the object matches the fields before
    ''' saving.
    ''' </summary>
    Private Sub txtNIme_User_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNIme_User.Validated
        MojPrivFiltOper.NIme_User = txtNIme_User.Text
    End Sub

    Private Sub txtOpcMeni_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpcMeni.Validated
        MojPrivFiltOper.OpcMeni = txtOpcMeni.Text
    End Sub

    Private Sub lstTipPrivil_Validate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipPrivil.Validated
        MojPrivFiltOper.TipPrivil = lstTipPrivil.SelektiranaSifra.Trim
    End Sub


#End Region 'Hendleri na glavni meni

    ' Ja napravi defaultnata postava na meniata
    Protected Overrides Function DefMeniLevo() As String()
        'azuriraj koga vo default e promeneta postavata
        Return New String() {"", "a-katart", "a-pregart"}

    End Function

    ''' <summary>
    ''' Local copy of the items: filled from the object on display and rebuilt from the grid on
    ''' save.
    ''' </summary>
    Private Stavki() As PrivFiltOper
    Private sPoraka As String = ""

End Class
