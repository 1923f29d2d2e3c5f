' Edits one customer group held in a BazaGrKupObj: its code, name, active flag, checked divisions
' and a grid of customer/object pairs. When the object raises DodeliOdObj, its values are copied
' into the controls and the grid is rebuilt. Header edits go back field by field on Validated, but
' grid rows are written to StavkiKomint only when DrugoProveriAkc runs. Focus handlers record
' whether the grid or a header field was entered last, and MozePreviewNavig reads that flag. Rows
' repeating the same customer and object codes are painted red after each grid fill.
Imports CrystalDecisions.CrystalReports.Engine
Public Class MaskGrKupObj

    Private WithEvents lstKomint As NasLstEd
    Private WithEvents MojGrKup As BazaGrKupObj

    Public Sub New(ByVal LokObj As BazaGrKupObj, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        MojGrKup = LokObj
        ' The key field is built here rather than at its declaration because it takes MojGrKup,
        ' which is only set on the line above, together with the four navigation buttons.
        txtSifra = New Kluc("GrKup", 6, MojGrKup, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

#Region " Sopstveni IZMENI.VB "
#Region " Deklaracii "
    ''' <summary>
    ''' Set True when any grid editor gets focus and False when any header field does;
    ''' MozePreviewNavig reads it to block navigation preview while the grid is in use.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private WithEvents txtSifra As Kluc
    Private GreskaProv As New ErrorProvider
    Private lblSifra As New Label
    Private lblIme, lblImeKup As New Label
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private lblAktivna As New Label
    Private lblDaNe1, lblch As New Label
    Private WithEvents txtAktivna As New StrTextBox(1, "ND", False, GreskaProv)
    Private grboxOsn As New GroupBox
    Private sPoraka As String = ""
    ''' <summary>
    ''' Working copy of the checked division codes, filled from MojGrKup on load and from the list
    ''' on Validated.
    ''' </summary>
    Private sDiviz() As String
    Private WithEvents lstDiviz As New OpstChkListBox
    Private WithEvents chSite As New OpstCheckBox
    Private txtImeKup As New OpstTextBox
    ''' <summary>
    ''' Customer code editor for the grid; it is tied to txtImeKup, the name column editor.
    ''' </summary>
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, txtImeKup, Nothing)
    Private txtImeObj As New OpstTextBox
    Private WithEvents txtSifObj As New OpstTextBox
#End Region
#Region " Sopstveni IZMENI_NacrtajEkran "
    Protected Overrides Sub NacrtajEkran()
        Dim fontLokal As New Font(TekProm.fontTekNum, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("p-gr_Diviz", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("p-gr_Diviz", 6, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        DodPole("m-aktiven", 2, lblAktivna, txtAktivna, lblDaNe1, "m-dod-dane")
        ZavrsiGroup(624)

        NovBezGroup()
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleMe("p-diviz", 15, lblImeKup, lstDiviz)

        NacrtajKomint()
    End Sub

    Private Sub NacrtajKomint()
        Dim iGolFont As Integer = 12
        Dim FontSifra As New Font(TekProm.fontTekNum, iGolFont)
        Dim FontIme As New Font(TekProm.fontTek, iGolFont)

        txtSifKup.Font = FontSifra
        txtImeKup.Font = FontIme
        txtSifObj.Font = FontSifra
        txtImeObj.Font = FontIme

        ' The four text boxes declared above serve as the column editors, and each is bound to a
        ' column key that ProveriKomint and ProveriDupliKomint later read back through Pole.
        lstKomint = New NasLstEd("Komint", 12, 240, 570, 240, Nothing, True, FontSifra, FontIme)
        With lstKomint
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("sif", resTek.GetStrRob("m-komint"), txtSifKup, 85, False, Nothing)
            .DodajKolona("imekup", resTek.GetStrRob("Ime"), txtImeKup, 280, True, Nothing)
            ' Only the object code column has an exit callback, so an object code is checked
            ' against the customer code typed in the same row.
            .DodajKolona("sifobj", resTek.GetStrRob("m-obj"), txtSifObj, 85, False, New NasLstEd.IzlezOdPole(AddressOf txtSifra_Obj_Izlez))
            .DodajKolona("imeobj", resTek.GetStrRob("Ime"), txtImeObj, 280, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' Attached before Pocni so the grid editors already report focus to bGridAktiven when
            ' editing starts.
            DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstKomint, txtSifKup, txtImeKup, txtSifObj, txtImeObj})


    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        lstDiviz.Height = 100
        lstDiviz.Width += 100
        lstDiviz.PopolniLista("Divizii")
        chSite.Text = resTek.GetStrRob("p-site")
    End Sub

    ''' <summary>
    ''' Exit check for the object code cell. An empty code, or one whose numeric value is 32768 or
    ''' more, clears the object name and is accepted. Otherwise the object is loaded by customer
    ''' code and object code as an existing record. On success its name is copied in if it is not
    ''' blank. On failure both object cells are cleared and False is returned. For example, customer
    ''' "100" with object "5" fills the name when that object exists.
    ''' </summary>
    Private Function txtSifra_Obj_Izlez() As Boolean
        Dim MojaGreska As Greski
        Dim MojObj As New BazaKObj
        If txtSifObj.Text <> "" And Konv.ObjVoInt(txtSifObj.Text) < 32768 Then
            If MojObj.Podigni(txtSifKup.Text, txtSifObj.Text, PodigniOpcii.Postoecki, MojaGreska) Then
                If MojObj.ImeObj <> "" Then
                    txtImeObj.Text = MojObj.ImeObj
                End If
                Return True
            Else
                txtSifObj.Clear()
                txtImeObj.Clear()
                Return False
            End If
        Else
            txtImeObj.Clear()
            Return True
        End If
    End Function

    Private Sub DodajHandleri()
        AddHandler txtSifra.Enter, AddressOf Pole_Enter
        AddHandler txtIme.Enter, AddressOf Pole_Enter
        AddHandler txtAktivna.Enter, AddressOf Pole_Enter
        AddHandler chSite.Enter, AddressOf Pole_Enter
        AddHandler lstDiviz.Enter, AddressOf Pole_Enter
        AddHandler txtSifKup.Enter, AddressOf Pole_Enter1
        AddHandler txtImeKup.Enter, AddressOf Pole_Enter1
        AddHandler txtSifObj.Enter, AddressOf Pole_Enter1
        AddHandler txtImeObj.Enter, AddressOf Pole_Enter1
    End Sub

    ''' <summary>
    ''' Resets the business object, then pushes its values into the controls directly, so the form
    ''' shows the cleared state.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojGrKup.Odnovo()
        MojGrKup_DodeliOdObj()
        If txtSifra.Visible = True And txtSifra.Enabled = True Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

    ''' <summary>
    ''' Runs whenever the business object hands out its values. The division array is copied into
    ''' sDiviz. For example, three divisions give UBound 2, so sDiviz is sized 0 to 2 and Array.Copy
    ''' copies 3 items.
    ''' </summary>
    Private Sub MojGrKup_DodeliOdObj() Handles MojGrKup.DodeliOdObj
        Dim iDivUgor As Integer

        With MojGrKup
            iDivUgor = UBound(.Divizii)
            ReDim sDiviz(iDivUgor)

            txtSifra.Text = .Sif_GrKup
            txtIme.Text = .ImeGrKup
            txtAktivna.Text = .Aktivna

            Array.Copy(.Divizii, sDiviz, iDivUgor + 1)
        End With       'MojGrKup

        ' The extra parentheses make VB pass the array as an expression, so the callee cannot
        ' replace the sDiviz variable itself.
        lstDiviz.CekirajOdLista((sDiviz))

        NapolniKomint()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from StavkiKomint. A Nothing array sets the upper bound to -1, so the loop
    ''' is skipped and only the blank entry row is added.
    ''' </summary>
    Private Sub NapolniKomint()
        Dim iKomintUgor As Integer
        Dim sKomint() As String
        Dim iBroevWHST() As BazaGrKupObj.KomintSta

        iBroevWHST = MojGrKup.StavkiKomint

        If iBroevWHST Is Nothing Then
            iKomintUgor = -1
        Else
            iKomintUgor = iBroevWHST.Length - 1
        End If
        lstKomint.PocniCrtanje()
        lstKomint.BrisiLista()

        For iKomint As Integer = 0 To iKomintUgor
            ' A fresh four-element array is created for each row, in the column order sif, imekup,
            ' sifobj, imeobj.
            ReDim sKomint(3)
            With iBroevWHST(iKomint)
                sKomint(0) = .Sifra_Kup
                sKomint(1) = .ImeKup
                sKomint(2) = .Sifra_Obj
                sKomint(3) = .imeObj
            End With
            lstKomint.DodajRedica(sKomint)
        Next

        ' The trailing empty row is the place where the user enters a new pair.
        lstKomint.DodajRedica()
        lstKomint.ZavrsiCrtanjeBezFokus()
        lstKomint.PocniBezFokus()
        MojGrKup.StavkiKomint = iBroevWHST
        ' Runs on every fill, so duplicates already present in the loaded data are shown in red at
        ' once.
        ProveriDupliKomint()
    End Sub

    ''' <summary>
    ''' Copies every grid row with a non-blank customer code into StavkiKomint, packing them to the
    ''' front. Pole rows are 1-based. For example, with 3 rows where row 2 is blank, the array is
    ''' sized 0 to 3, entries 0 and 1 are filled, and ReDim Preserve trims it to 0 to 1. With no
    ''' filled rows the result is an empty array, not Nothing.
    ''' </summary>
    Private Function ProveriKomint() As Boolean
        Dim iLokBrRedica, i As Integer
        Dim iBroevWHST(-1) As BazaGrKupObj.KomintSta
        Dim iBroList As Integer                             'Index vo iBroevWHST

        iLokBrRedica = lstKomint.BrojNaRedici
        iBroList = -1
        If iLokBrRedica > 0 Then
            ReDim iBroevWHST(iLokBrRedica)
            For i = 0 To iLokBrRedica - 1
                If lstKomint.Pole("sif", i + 1).Trim <> "" Then
                    iBroList += 1
                    iBroevWHST(iBroList).Sifra_Kup = lstKomint.Pole("sif", i + 1).Trim
                    iBroevWHST(iBroList).ImeKup = lstKomint.Pole("imekup", i + 1).Trim
                    iBroevWHST(iBroList).Sifra_Obj = lstKomint.Pole("sifobj", i + 1).Trim
                    iBroevWHST(iBroList).imeObj = lstKomint.Pole("imeobj", i + 1).Trim
                End If
            Next
        End If

        ReDim Preserve iBroevWHST(iBroList)
        MojGrKup.StavkiKomint = iBroevWHST
        Return True
    End Function

#End Region 'Sopstveni IZMENI_NacrtajEkran

#End Region 'Sopstveni IZMENI.VB

#Region " Cuvanje Promeni "
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojGrKup.ImeGrKup = txtIme.Text
    End Sub

    Private Sub lstDiviz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDiviz.Validated
        ' The checked codes replace the whole array, so the object always receives the current
        ' selection.
        ReDim sDiviz(0)
        sDiviz = lstDiviz.DajListaCekirani
        MojGrKup.Divizii = sDiviz
    End Sub

    ''' <summary>
    ''' Pushes the grid rows into the business object before the base class saves, and reports
    ''' success in every case.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim res As Boolean
        res = ProveriKomint()
        Return True
    End Function

    ''' <summary>
    ''' Preview navigation is allowed only when a header field, not the grid, was entered last.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region 'Cuvanje Promeni
#Region " Prevzemanje Promeni "
    Private Sub txtAktivna_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktivna.Validated
        MojGrKup.Aktivna = txtAktivna.Text
    End Sub

    ''' <summary>
    ''' Checking the box selects every division, while unchecking it leaves the current selection as
    ''' it is.
    ''' </summary>
    Private Sub chSite_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSite.CheckedChanged
        If chSite.Checked = True Then
            lstDiviz.CekirajSve()
        End If
    End Sub
#End Region 'Prevzemanje Promeni

#Region " Black List "
#Region " Sopstveni Izmeni "
    '*****************************************************************************************************************************
    '***************************************************************   PROVERKI OD FORMA *********************************
    '*****************************************************************************************************************************
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Handler for the four grid editors.
        bGridAktiven = True
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Handler for the header fields and the division controls.
        bGridAktiven = False
    End Sub
    Private Sub lstKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKomint.Validated

    End Sub

    ''' <summary>
    ''' Compares every pair of rows i &lt; j on the customer code joined with the object code,
    ''' skipping rows whose customer code is blank. The first match paints both rows red, shows a
    ''' message and stops. Items is 0-based, while Pole is 1-based, hence i and i + 1 for the same
    ''' row.
    ''' </summary>
    Private Function ProveriDupliKomint() As Boolean
        Dim iLokBrRedica, i, j As Integer
        Dim iBroevWHST(-1) As BazaGrKupObj.KomintSta
        Dim iBroList As Integer                             'Index vo iBroevWHST
        Dim SifraKup1, SifraKup2 As String
        Dim sifraObj1, sifraObj2 As String
        Dim sr1, sr2 As String

        iLokBrRedica = lstKomint.BrojNaRedici
        iBroList = -1
        If iLokBrRedica > 0 Then
            ReDim iBroevWHST(iLokBrRedica)
            For i = 0 To iLokBrRedica - 1
                If lstKomint.Pole("sif", i + 1).Trim <> "" Then
                    SifraKup1 = Konv.ObjVoStr(lstKomint.Pole("sif", i + 1).Trim)
                    sifraObj1 = Konv.ObjVoStr(lstKomint.Pole("sifobj", i + 1).Trim)

                    sr1 = SifraKup1 & sifraObj1
                    For j = i + 1 To iLokBrRedica - 1

                        SifraKup2 = Konv.ObjVoStr(lstKomint.Pole("sif", j + 1).Trim)
                        sifraObj2 = Konv.ObjVoStr(lstKomint.Pole("sifobj", j + 1).Trim)
                        sr2 = SifraKup2 & sifraObj2
                        If sr1 = sr2 Then
                            If sr1 <> "" Then
                                If sr2 <> "" Then
                                    lstKomint.Items(i).BackColor = Color.Red
                                    lstKomint.Items(j).BackColor = Color.Red
                                    MsgBox("Isti vrednosti!")
                                    Return False
                                End If
                            End If
                        End If

                    Next
                End If
            Next
        End If
    End Function
#End Region
#End Region 'Black List

#Region " Pregled naizvestai "
    ''' <summary>
    ''' Requests the customer group report from IzvMatic in mode "G", passing the Filter and Naslov
    ''' variables.
    ''' </summary>
    Protected Overrides Sub CistPregled()
        Dim nredi As String = "N"

        Dim Naslov, Filter As String
        IzvMatic.PregGrKupOdObj("G", Filter, Naslov)
    End Sub
#End Region 'Pregled Na Izvestaj

End Class
