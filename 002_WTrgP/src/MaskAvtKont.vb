' Edits one record of a BazaAvtKont object: three header code fields, a txtSifNal field and a grid
' (lstAvtKont) whose columns are edited through the TugaSifra, StrTextBox and NumTextBox fields
' declared here. MojAvtKont_DodeliOdObj loads the object's values and its Stavki array into the
' header and grid, both when the object raises DodeliOdObj and from OdPocetok after Odnovo. Each
' header field is written back to the object as soon as it validates. Grid rows are written back
' only when DrugoProveriAkc runs ProveriStavki, which rejects a row lacking a DP value and packs
' the rows with an account into a new Stavki array. bGridAktiven tracks whether focus last entered
' a grid editor or a header field, and MozePreviewNavig reads it.
Partial Public Class MaskAvtKont

   ''' <summary>
   ''' True after focus enters any grid column editor and False after it enters a header field
   ''' (wired in DodajHandleri); while True, MozePreviewNavig returns False.
   ''' </summary>
   Dim bGridAktiven As Boolean = False
   Dim GreskaProv As New ErrorProvider
   Dim lblLegenda As New Label
   Dim lblLegenda1 As New Label
   Dim lblLegenda2 As New Label
   Dim lblLegenda3 As New Label
   Dim lblLegenda4 As New Label
   Dim lblSifGrOrg As New Label
   Dim lblImeGrOrg As New Label
   Dim lblSifGrDok As New Label
   Dim lblImeGrDok As New Label
   Dim lblSifGrOrgPr As New Label
   Dim lblImeGrOrgPr As New Label
   ''' <summary>
   ''' txtSifGrOrg and txtSifGrOrgPr both use the "GrOrg" source, but only txtSifGrOrg is built with
   ''' the True flag and the GreskaProv error provider.
   ''' </summary>
   Private WithEvents txtSifGrOrg As TugaSifra = New TugaSifra("GrOrg", 6, lblImeGrOrg, True, GreskaProv)
   Private WithEvents txtSifGrOrgPr As TugaSifra = New TugaSifra("GrOrg", 6, lblImeGrOrgPr)
   Private WithEvents txtSifGrDok As New OpstTextBox
   Dim grboxOsn As New GroupBox
   ''' <summary>
   ''' The form's own working rows: copied from MojAvtKont.Stavki on load, rebuilt from the grid by
   ''' ProveriStavki and only then assigned back to MojAvtKont.
   ''' </summary>
   Dim Stavki() As AvtKont
   Dim lblSifNal As New Label
   Dim lblImeNal As New Label
   Private WithEvents txtSifNal As TugaSifra = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
   ''' <summary>
   ''' txtImeKto is the name target of txtKto and also the editor of the "imekto" column;
   ''' txtImeKniziVoOE plays the same double part for txtKniziVoOE and the "imevooe" column.
   ''' </summary>
   Dim txtImeKto As OpstTextBox = New OpstTextBox
   Dim txtImeKniziVoOE As OpstTextBox = New OpstTextBox
   Private WithEvents txtKto As TugaSifra = New TugaSifra("Anal", 10, txtImeKto, True, GreskaProv)
   Private WithEvents txtDP As StrTextBox = New StrTextBox(1, "DP", False, GreskaProv)
   Private WithEvents txtKumul As StrTextBox = New StrTextBox(1, "ND", False, GreskaProv)
   Private WithEvents txtFillRazl As StrTextBox = New StrTextBox(1, "DN", False, GreskaProv)
   Private WithEvents txtPOsn As NumTextBox = New NumTextBox("0+")
   ''' <summary>
   ''' Every character allowed here has its own branch in VratiKojIznos, so each accepted code is
   ''' expanded to a text on save.
   ''' </summary>
   Private WithEvents txtKojIzn As StrTextBox = New StrTextBox(1, "0123456789*ABCDEFGHIJKLMNOPRSTU!@Y", False, GreskaProv)
   Private WithEvents txtPlusMinus As StrTextBox = New StrTextBox(1, "-+", False, GreskaProv)
   Private WithEvents txtOrgEd_OdPrima As StrTextBox = New StrTextBox(1, "DNM", False, Nothing)
   Private WithEvents txtKtoOdDok As StrTextBox = New StrTextBox(1, "DKN", False, Nothing)
   Private WithEvents txtKniziVoOE As TugaSifra = New TugaSifra("OrgEd", 3, txtImeKniziVoOE, Nothing)
   Private WithEvents txtKtoPoArt As StrTextBox = New StrTextBox(1, "DN", True, Nothing)
   Dim sPoraka As String = ""
   Private WithEvents cmdVmetniRed As New System.Windows.Forms.Button
   Private WithEvents MojAvtKont As BazaAvtKont
   Private WithEvents lstAvtKont As NasLstEd
   
   ''' <summary>
   ''' Keeps LokObj as MojAvtKont so its DodeliOdObj event reaches MojAvtKont_DodeliOdObj, and sets
   ''' OstaviVrednosti on it.
   ''' </summary>
   Public Sub New(ByVal LokObj As BazaAvtKont, ByVal AktMoznost As String)
       MyBase.New(LokObj, False, AktMoznost)
       'This call is required by the Windows Form Designer.
       InitializeComponent()

       'Add any initialization after the InitializeComponent() call
       MojAvtKont = LokObj
       MojAvtKont.OstaviVrednosti = True
   End Sub
   
   ''' <summary>
   ''' Builds the header group, whose legend labels DrugoLoad later fills, and then the grid with
   ''' one column per row field.
   ''' </summary>
   Protected Overrides Sub NacrtajEkran()
       Dim Font10 As New Font (TekProm.fontTekNum, 10)
       Dim FontSeg10 As New Font (TekProm.fontTek, 10)
       GreskaProv.ContainerControl = Me
       OpstiPodatociForma("meni-avtkont", 600, TekProm.fontTekNum, 9)
       SetirajParamForma(TekProm.TipoviMaski.Gusta)
       NovGroup(grboxOsn)
       DodPoleOpis ("p-gr_orged", 6, lblSifGrOrg, txtSifGrOrg, lblImeGrOrg, 30)
       
       DodPole ("m-grdok", 4, lblSifGrDok, txtSifGrDok)
       DodPoleDesnoBezLbl ( 8, cmdVmetniRed, lblSifGrDok, 10)
       cmdVmetniRed.Text = resTek.GetStrRob ( "p-prik")
       
       DodPoleOpis ("m-grorgpr", 6, lblSifGrOrgPr, txtSifGrOrgPr, lblImeGrOrgPr, 30)
       DodPoleDesnoOpis ("p-TN", 3, lblSifNal, txtSifNal, lblImeNal, 8)
       DodLabela("avt-d-netobezddv", lblLegenda)
       DodLabela("avt-m-soddv", lblLegenda1)
       DodLabela("avt-f-domddv", lblLegenda2)
       DodLabela("m-osttrosdk", lblLegenda3)
       ZavrsiGroup (624)
       NovBezGroup ()
       
       lstAvtKont = New NasLstEd ("akont", 3, 218, 530, 286, Nothing, True, Font10, FontSeg10)
       lstAvtKont.PocniCrtanje ()
       ' Column order matters: MojAvtKont_DodeliOdObj fills each row by position, index 0 for
       ' "kto" through 12 for "ktoodart". Adding, removing or moving a column here must be matched
       ' in its sRedica array.
       lstAvtKont.DodajKolona ("kto", resTek.GetStrRob("m-kto"), txtKto, 80, false)
       lstAvtKont.DodajKolona ("imekto", resTek.GetStrRob("Ime"), txtImeKto, 120, true)
       lstAvtKont.DodajKolona ("dp", resTek.GetStrRob("m-dp"), txtDP, 45)
       lstAvtKont.DodajKolona ("koji", resTek.GetStrRob("m-kojizn"), txtKojIzn, 80)
       lstAvtKont.DodajKolona ("plusminus", "+ / -", txtPlusMinus, 40)
       
       lstAvtKont.DodajKolona ("posn", resTek.GetStrRob("m-ProcOsn"), txtPOsn, 65)
       lstAvtKont.DodajKolona ("kumul", resTek.GetStrRob("m-kumulvonal"), txtKumul, 80)
       lstAvtKont.DodajKolona ("fill", resTek.GetStrRob("m-izramni"), txtFillRazl, 90)
       lstAvtKont.DodajKolona ("oepr", resTek.GetStrRob("p-prima"), txtOrgEd_OdPrima, 60)
       lstAvtKont.DodajKolona ("ktooddok", resTek.GetStrRob("m-ktooddok"), txtKtoOdDok, 50)
       lstAvtKont.DodajKolona ("knvooe", "OE", txtKniziVoOE, 50)
       lstAvtKont.DodajKolona ("imevooe", "", txtImeKniziVoOE, 0, true)
       lstAvtKont.DodajKolona ("ktoodart", resTek.GetStrRob("p-kontart"), txtKtoPoArt, 50)
       ' Starts the grid with one empty row so there is an entry line before any data is loaded.
       lstAvtKont.DodajRedica ()
       lstAvtKont.ZavrsiCrtanje ()
       lstAvtKont.PostaviCallBackRutini (AddressOf OdiVoNovRed)
       DodajHandleri()
       lstAvtKont.Pocni ()
       ' The column editors are placed on the form as well as being registered with the grid.
       Controls.AddRange ( New Control() {lstAvtKont, txtKto, txtImeKto, txtDP, txtKojIzn, txtPlusMinus, txtPOsn, txtKumul, txtFillRazl, txtOrgEd_OdPrima, txtKtoOdDok, txtKniziVoOE, txtImeKniziVoOE, txtKtoPoArt} )
       txtSifGrOrg.DelOdKluc = True
       txtSifGrDok.DelOdKluc = True
       txtSifGrOrgPr.DelOdKluc = True
   End Sub

   ''' <summary>
   ''' Header fields route to Pole_Enter and grid column editors to Pole_Enter1. An editor missing
   ''' from this list leaves bGridAktiven unchanged when it gets focus.
   ''' </summary>
   Private Sub DodajHandleri()
       AddHandler txtSifGrOrg.Enter, AddressOf Pole_Enter
       AddHandler txtSifGrDok.Enter, AddressOf Pole_Enter
       AddHandler txtSifGrOrgPr.Enter, AddressOf Pole_Enter
       AddHandler txtSifNal.Enter, AddressOf Pole_Enter
       AddHandler txtKto.Enter, AddressOf Pole_Enter1
       AddHandler txtDP.Enter, AddressOf Pole_Enter1
       AddHandler txtKumul.Enter, AddressOf Pole_Enter1
       AddHandler txtFillRazl.Enter, AddressOf Pole_Enter1
       AddHandler txtPOsn.Enter, AddressOf Pole_Enter1
       AddHandler txtKojIzn.Enter, AddressOf Pole_Enter1
       AddHandler txtPlusMinus.Enter, AddressOf Pole_Enter1
       AddHandler txtOrgEd_OdPrima.Enter, AddressOf Pole_Enter1
       AddHandler txtKtoOdDok.Enter, AddressOf Pole_Enter1
       AddHandler txtKniziVoOE.Enter, AddressOf Pole_Enter1
       AddHandler txtKtoPoArt.Enter, AddressOf Pole_Enter1
   End Sub

   Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
       bGridAktiven = False
   End Sub

   Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
       bGridAktiven = True
   End Sub

   ''' <summary>
   ''' Grid callback registered in NacrtajEkran. It ignores the row index, calls ForsCepnat on
   ''' MojAvtKont and always returns True.
   ''' </summary>
   Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
       MojAvtKont.ForsCepnat ()
       Return True
   End Function

   Protected Overrides Sub DrugoLoad()
      lstAvtKont.MozeBrisenjeRed = True
      cmdVmetniRed.Text = resTek.GetStrRob("cmd-vmetni-red")
      cmdVmetniRed.TabStop = False
      With cmdVmetniRed
         .Left += 200
      End With
      With grboxOsn
         .Width += 160
      End With
      ' Turns the header labels into a legend for the "koji" codes: each label gets a code prefix
      ' on its existing text plus further code descriptions. For example, lblLegenda starts with
      ' "0-" and its own text, then ", 1-", ", 2-" and so on.
      With lblLegenda
         .Width += 170
         .Text = "0-" & .Text
         .Text &= ", 1-" & resTek.GetStrRob("avt-d-zadolz") & "(!)"
         .Text &= ", 2-" & resTek.GetStrRob("avt-d-ddv") & "(@)"
         .Text &= ", 3-" & resTek.GetStrRob("avt-d-netopredrabat")
         .Text &= ", 4-" & resTek.GetStrRob("avt-d-netorabat")
         .Text &= ", 5-" & resTek.GetStrRob("avt-m-netorazl")
         .Text &= ", 6-" & resTek.GetStrRob("avt-m-neto")
      End With
      With lblLegenda1
         .Width += 150
         .Text = "7-" & .Text
         .Text &= ",8-" & resTek.GetStrRob("avt-m-ddv")
         .Text &= ",9-" & resTek.GetStrRob("avt-f-izn")
         .Text &= ",P-" & resTek.GetStrRob("avt-osnovica")
         .Text &= ",A-" & resTek.GetStrRob("avt-m-nab")
         .Text &= ",B-" & resTek.GetStrRob("avt-f-findevkalk")
         .Text &= ",C-" & resTek.GetStrRob("avt-f-carddv")
         .Text &= ",S-" & resTek.GetStrRob("p-kasa")
      End With
      With lblLegenda2
         .Width += 150
         .Text = "D-" & .Text
         .Text &= ",E-" & resTek.GetStrRob("m-osnovica") & "C"
         .Text &= ",F-" & resTek.GetStrRob("m-osnovica") & "D"
         .Text &= ",G-" & resTek.GetStrRob("m-prevoz")
         .Text &= ",H-" & resTek.GetStrRob("m-spedicija")
         .Text &= ",I-" & resTek.GetStrRob("m-bproviz")
         .Text &= ",R-" & resTek.GetStrRob("avt-netofakvr")
      End With
      With lblLegenda3
         .Width += 150
         .Text = "J-" & .Text
         .Text &= ",L-" & resTek.GetStrRob("m-prelevman")
         .Text &= ",K-" & resTek.GetStrRob("m-kalo")
         .Text &= ",M-" & resTek.GetStrRob("m-car-bez-prel")
         .Text &= ",N-" & resTek.GetStrRob("avt-razl-so-nab")
         .Text &= ",O-" & resTek.GetStrRob("avt-osig-devkalk")
         .Text &= ",T-" & resTek.GetStrRob("dok-mag")
         .Text &= ",U-" & resTek.GetStrRob("m-akciza")
      End With
       
       Me.Width += 190
       Me.ActiveControl = txtSifGrOrg
   End Sub
   
   ''' <summary>
   ''' Resets the object with Odnovo, reloads the form from it, and moves focus to the first header
   ''' field only when that field can take focus.
   ''' </summary>
   Protected Overrides Sub OdPocetok()
       MojAvtKont.Odnovo ()
       MojAvtKont_DodeliOdObj ()
       If txtSifGrOrg.Visible And txtSifGrOrg.Enabled Then
            Me.ActiveControl = txtSifGrOrg
        End If
   End Sub
   
   ''' <summary>
   ''' Runs on the object's DodeliOdObj event and from OdPocetok. It replaces the header values and
   ''' every grid row with the object's current data.
   ''' </summary>
   Private Sub MojAvtKont_DodeliOdObj() Handles MojAvtKont.DodeliOdObj
       Dim JL As BazaAvtKont = MojAvtKont
       txtSifGrOrg.Text = JL.Sif_GrOrg
       txtSifGrDok.Text = JL.Sif_GrDok
       txtSifGrOrgPr.Text = JL.Sif_GrOrg_Prima
        Dim MaxStav As Integer
        ' With no rows, MaxStav stays -1, so the loop below adds nothing and the grid keeps only
        ' its empty entry row.
        If JL.Stavki Is Nothing Then
            MaxStav = -1
            Stavki = Nothing
        Else
            ' The form works on its own array so that grid edits reach MojAvtKont.Stavki only
            ' through ProveriStavki.
            MaxStav = UBound(JL.Stavki)
            ReDim Stavki(MaxStav)
            Array.Copy(JL.Stavki, Stavki, MaxStav + 1)
        End If
        JL = Nothing
        
        lstAvtKont.PocniCrtanje ()
        lstAvtKont.BrisiLista ()
        Dim i As Integer
        ' txtSifNal is a single header value for all rows. It is read from the first row on load,
        ' and ProveriStavki copies it into every row on save.
        txtSifNal.Text = ""
        For i = 0 To MaxStav
            If i = 0 Then
                txtSifNal.Text = Stavki(i).SifNal
            End If
            Dim sRedica(12) As String
            sRedica(0) = Stavki(i).Kto
            sRedica(1) = Stavki(i).ImeKto
            sRedica(2) = Stavki(i).DP
            ' KojIznos holds the code followed by a text built by VratiKojIznos, for example "2
            ' dok-ddv", so its first character returns the code "2" to the grid.
            sRedica(3) = Stavki(i).KojIznos.Substring(0, 1)
            sRedica(4) = Stavki(i).PlusMinus.Trim()
            sRedica(5) = Konv.ObjVoStr(Stavki(i).POsn)
            sRedica(6) = Stavki(i).Kumul
            sRedica(7) = Stavki(i).FillRazl
            sRedica(8) = Stavki(i).OrgEd_OdPrima
            sRedica(9) = Stavki(i).Kto_OdDok
            sRedica(10) = Stavki(i).Knizi_VoOE
            ' Index 11 is the "imevooe" name column, which is left blank on load.
            sRedica(11) = ""
            sRedica(12) = Stavki(i).Po_Art_Kto
            lstAvtKont.DodajRedica (sRedica)
        Next
        ' Ends the grid with a blank row after the loaded ones for new entries.
        lstAvtKont.DodajRedica ()
        lstAvtKont.ZavrsiCrtanjeBezFokus ()
        lstAvtKont.PocniBezFokus ()
   End Sub
   
   Protected Overrides Function DrugoProveriAkc() As Boolean
       Dim Vrati As Boolean
       Vrati = ProveriStavki ()
       Return Vrati
   End Function
   
   ''' <summary>
   ''' Validates and collects the grid rows, which are numbered from 1 by lstAvtKont.Pole. Returns
   ''' False, leaving MojAvtKont.Stavki untouched, at the first row that has an account but no DP.
   ''' </summary>
   Private Function ProveriStavki() As Boolean
       Dim BrStav As Integer
       Dim i As Integer
       BrStav = lstAvtKont.BrojNaRedici
       GreskaProv.SetError(lstAvtKont, "")
       oForm.staPrv.Panels(0).Text = ""
       ' The message carries the 1-based grid row number of the offending row.
       For i = 1 To BrStav
            If lstAvtKont.Pole ("kto", i).Trim <> "" And lstAvtKont.Pole ("dp", i) = "" Then
                Msg.Por ("vnesiDP", i.ToString)
                Return False
            End If
        Next
        
        ' Starts Stavki as an empty array. With zero grid rows, the block below is skipped and
        ' MojAvtKont.Stavki keeps its previous array.
        ReDim Stavki(-1)
        If BrStav > 0 Then
            ' Sizes Stavki for every grid row before packing. Rows with a blank account are
            ' dropped, and the array is trimmed afterwards.
            ReDim Stavki(BrStav)
            Dim MaxStav As Integer = -1
            For i = 0 To BrStav - 1
                If lstAvtKont.Pole ("kto", i + 1).Trim <> "" Then
                    MaxStav += 1
                    Stavki(MaxStav).SifNal = txtSifNal.Text
                    Stavki(MaxStav).Kto = lstAvtKont.Pole ("kto", i + 1)
                    Stavki(MaxStav).ImeKto = lstAvtKont.Pole ("imekto", i + 1)
                    Stavki(MaxStav).DP = lstAvtKont.Pole ("dp", i + 1)
                    Stavki(MaxStav).Kumul = lstAvtKont.Pole ("kumul", i + 1)
                    Stavki(MaxStav).FillRazl = lstAvtKont.Pole ("fill", i + 1)
                    Stavki(MaxStav).POsn = Konv.TxtVoDec ( lstAvtKont.Pole ("posn", i + 1))
                    Stavki(MaxStav).KojIznos = VratiKojIznos ( lstAvtKont.Pole ("koji", i + 1))
                    Stavki(MaxStav).PlusMinus = lstAvtKont.Pole ("plusminus", i + 1)
                    
                    Stavki(MaxStav).OrgEd_OdPrima = lstAvtKont.Pole ("oepr", i + 1)
                    Stavki(MaxStav).Kto_OdDok = lstAvtKont.Pole ("ktooddok", i + 1)
                    Stavki(MaxStav).Knizi_VoOE = lstAvtKont.Pole ("knvooe", i + 1)
                    Stavki(MaxStav).Po_Art_Kto = lstAvtKont.Pole ("ktoodart", i + 1)
                    ' Rbr is the packed 0-based position. For example, with grid rows 1 and 3
                    ' filled and row 2 blank, the entries get Rbr 0 and 1.
                    Stavki(MaxStav).Rbr = MaxStav
                End If
            Next
            ' Trims Stavki to the packed count. When every account is blank, MaxStav is -1 and
            ' Stavki becomes an empty array.
            ReDim Preserve Stavki(MaxStav)
            MojAvtKont.Stavki = Stavki
        End If
        Return True
    End Function
    
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function
    
    ''' <summary>
    ''' Returns False while focus is in a grid editor.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Private Sub txtSifGrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifGrOrg.Validated
        MojAvtKont.Sif_GrOrg = txtSifGrOrg.Text
    End Sub

   Private Sub txtSifGrOrg_Prima_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifGrOrgPr.Validated
       MojAvtKont.Sif_GrOrg_Prima = txtSifGrOrgPr.Text
   End Sub

   ''' <summary>
   ''' Upper-cases the value before storing it, so "ab12" reaches MojAvtKont as "AB12".
   ''' </summary>
   Private Sub txtSifGrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifGrDok.Validated
       txtSifGrDok.Text = UCase(txtSifGrDok.Text)
       MojAvtKont.Sif_GrDok = txtSifGrDok.Text
   End Sub

   ''' <summary>
   ''' Four entries: an empty first entry followed by three menu keys.
   ''' </summary>
   Protected Overrides Function DefMeniLevo() As String()
       Dim MenuZaLevoMeni(3) As String
       MenuZaLevoMeni(0) = ""
       MenuZaLevoMeni(1) = "a-ktoan"
       MenuZaLevoMeni(2) = "a-tipdok"
       MenuZaLevoMeni(3) = "a-grorg"
       DefMeniLevo = MenuZaLevoMeni
   End Function
    
    ''' <summary>
    ''' Inserts a row at the grid's current row and refreshes the grid. Focus then moves to
    ''' txtSifNal, a header field, so Pole_Enter clears bGridAktiven.
    ''' </summary>
    Private Sub cmdVmetniRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVmetniRed.Click
        lstAvtKont.InsertRedica (lstAvtKont.TekovnaRedica)
        lstAvtKont.OsveziOdLista ()
        Me.ActiveControl = txtSifNal
    End Sub
    
    ''' <summary>
    ''' Appends a text to the one-character "koji" code, separated by a space. A code with no
    ''' branch, including an empty string, gets only the trailing space, so the result always has at
    ''' least one character for the Substring(0, 1) used on load.
    ''' </summary>
    Private Function VratiKojIznos(ByVal i As String) As String
        Dim s As String
        s = i & " "
        If i = "0" Then
            s &= "dok-netobezddv"
        ElseIf i = "1" Then
            s &= "dok-zadolz"
        ElseIf i = "!" Then
            s &= "doksoddvodtar"
        ElseIf i = "2" Then
            s &= "dok-ddv"
        ElseIf  i = "@" Then
            s &= "dokddv-malo"
        ElseIf i = "3" Then
            s &= "dok-netopredrabat"
        ElseIf i = "4" Then
            s &= "dok-netorabat"
        ElseIf i = "5" Then
            s &= "mag-netorazl"
        ElseIf i = "N" Then
            s &= "mag-netorazlnab"
        ElseIf i = "6" Then
            s &= "mag-neto"
        ElseIf i = "7" Then
            s &= "mag-soddv"
        ElseIf i = "8" Then
            s &= "mag-ddv"
        ElseIf i = "9" Then
            s &= "fin-iznos"
        ElseIf i = "*" Then
            s &= "fin-kontraizn"
        ElseIf i = "A" Then
            s &= "mag-nab"
        ElseIf i = "B" Then
            s &= "fin-devkalk"
        ElseIf i = "C" Then
            s &= "car-ddv"
        ElseIf i = "D" Then
            s &= "dom-ddv"
        ElseIf i = "E" Then
            s &= "car-osn"
        ElseIf i = "F" Then
            s &= "dom-osn"
        ElseIf i = "G" Then
            s &= "dk-prevoz"
        ElseIf i = "H" Then
            s &= "dk-sped"
        ElseIf i = "I" Then
            s &= "dk-bproviz"
        ElseIf i = "J" Then
            s &= "dk-ost"
        ElseIf i = "L" Then
            s &= "dk-prelev"
        ElseIf i = "K" Then
            s &= "dk-kalo"
        ElseIf i = "M" Then
            s &= "dk-carbezprel"
        ElseIf i = "O" Then
            s &= "osig-devkalk"
        ElseIf i = "P" Then
            s &= "osn-ddv"
        ElseIf i = "T" Then
            s &= "dok-mag"
        ElseIf i = "R" Then
            s &= "neto-fak-vr"
        ElseIf i = "S" Then
            s &= "kasa"
        ElseIf i = "U" Then
            s &= "dk-akciza"
        ElseIf i = "Y" Then
            s &= "mag-minus-nab"
        End If
        Return s
    End Function

End Class
