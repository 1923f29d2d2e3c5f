' Edits a list document: header fields (number, customer code, date, description) plus a grid of
' invoice rows with invoice number, invoice date, term in days, due date, payment date, amount and
' three hidden columns. Each header field writes into the shared BazaKLista object as soon as it
' is validated, and that object's DodeliOdObj event pushes its values back into the fields and
' rebuilds the grid. Leaving a grid row recomputes the total and checks the payment date against
' the due date. On acceptance the grid rows with a nonzero amount are copied into the object's
' StavkiKLista array.
Imports System.collections

Imports System.Threading.Thread
Imports MaterijalnoKnigovodstvo.frmMaterM
Imports WTrgP.Konv
Imports System.Data.SqlClient

Partial Public Class MaskKLista
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' The same object the base class receives in the constructor; declared WithEvents so
    ''' MojaKLista_DodeliOdObj runs whenever it raises DodeliOdObj.
    ''' </summary>
    Private WithEvents MojaKlista As BazaKLista

    ''' <summary>
    ''' True while focus is in one of the grid's editor boxes and false while it is in a header
    ''' field; set by Pole_Enter1 and Pole_Enter and read by MozePreviewNavig.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Private sPoraka As String = ""
    ''' <summary>
    ''' Working copy of the rows, filled from the object in DodeliStavki and rebuilt from the grid
    ''' in ProveriStavki before being handed back to the object.
    ''' </summary>
    Private StavkiDok() As KLista
    Private bGledajStavki As Boolean = False
    Private bBeseIznos As Decimal

    Public Sub New(ByVal LokObj As BazaKLista, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        ' Kept as the typed reference used throughout this class and for the event wiring.
        MojaKlista = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim toolT As New System.Windows.Forms.ToolTip
        Dim fontT As Font, fontN As Font
        fontN = New Font(fontTekNum, 10)
        fontT = New Font(fontTek, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-KLista", 590, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPole("m-brdok", 6, lblBrDok, txtBrDok)
        DodPoleOpis("komint", 6, lblSifKom, txtSifKom, lblImeKom, 30)
        DodPole("m-datkli", 8, lblDatKli, txtDatKli)
        DodPole("m-opis", 30, lblOpis, txtOpis)
        ZavrsiGroup(600)

        NovBezGroup()
        DodPoleMe("m-vkupno", 10, lblZbirStavki, lblVkIzn)
        DodPoleMeDesno("p-zgol", 5, lblZgol, txtZgol)
        ' Default percentage passed to the print routine in PecatiTekObjekt.
        txtZgol.Text = "10"
        txtBrDok.DelOdKluc = True

        ' The grid sits 30 pixels below the total label, 605 wide and 300 high.
        lstStavki = New NasLstEd("dok", 5, lblVkIzn.Top + 30, 605, 300, Nothing, True, fontN, fontT)

        With lstStavki
            .PocniCrtanje()
            ' The column keys are the names later passed to Pole, and their order matches indexes
            ' 0 to 8 of StavkaData in DodeliStavki; the last three columns have width 0 and are
            ' hidden.
            .DodajKolona("brdok", resTek.GetStrRob("m-brdok"), txtExtBrDok, 120, False, Nothing)
            .DodajKolona("datfak", resTek.GetStrRob("m-datdok"), txtDatDok, 120, False, AddressOf ProvDatFak)
            .DodajKolona("rok", resTek.GetStrRob("m-rok"), txtRok, 40, False, AddressOf ProvRok)
            .DodajKolona("datdosp", resTek.GetStrRob("m-datdosp"), txtDatDosp, 120, False, AddressOf ProvDatDosp)
            .DodajKolona("datupl", resTek.GetStrRob("p-dat_upl"), txtDatUpl, 120, False, AddressOf ProvDatUpl)
            .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 95, False, Nothing)
            .DodajKolona("ekster", "ekst", txtEkster, 0, True, Nothing)
            .DodajKolona("anid1", "1", txtAnID1, 0, True, Nothing)
            .DodajKolona("anid2", "2", txtAnID2, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed runs when the user moves to another row; returning False keeps the user
            ' on the current row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Called here, after the grid and its editor boxes are set up, so that both the header
            ' fields and the grid editors get focus handlers.
            DodajHandleri()
            .Pocni()
        End With
        ' The editor boxes, and the DatumBox of each date editor, are added to the form itself so
        ' they can be shown over the grid cells.
        Me.Controls.AddRange(New System.Windows.Forms.Control() _
        {lstStavki, txtExtBrDok, txtDatDok, txtDatDok.DatumBox, txtRok, _
        txtDatDosp, txtDatDosp.DatumBox, txtDatUpl, txtDatUpl.DatumBox, _
        txtIznos, txtEkster, txtAnID1, txtAnID2})

    End Sub

    Private Sub DodajHandleri()

        AddHandler txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtDatKli.Enter, AddressOf Pole_Enter
        AddHandler txtSifKom.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter

        AddHandler txtExtBrDok.Enter, AddressOf Pole_Enter1
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter1
        AddHandler txtRok.Enter, AddressOf Pole_Enter1
        AddHandler txtDatDosp.Enter, AddressOf Pole_Enter1
        AddHandler txtDatUpl.Enter, AddressOf Pole_Enter1
        AddHandler txtIznos.Enter, AddressOf Pole_Enter1
        AddHandler txtEkster.Enter, AddressOf Pole_Enter1
        AddHandler txtAnID1.Enter, AddressOf Pole_Enter1
        AddHandler txtAnID2.Enter, AddressOf Pole_Enter1

    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is allowed only while focus is in the header fields.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Only a row with a nonzero amount is checked; its due date must be strictly earlier than its
    ''' payment date, so equal dates are rejected. The total is refreshed even when the row is
    ''' rejected.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        PresmZbirSt()
        If Konv.TxtVoDec(txtIznos.Text) <> 0 Then
            If txtDatDosp.DatumBox.Value >= txtDatUpl.DatumBox.Value Then
                MsgBox("Datumot na uplata treba da e pogolem od Dospevanje")
                Return False
            Else
                Return True
            End If
        End If
        Return True
    End Function

    Private Sub PresmZbirSt()
        Dim i As Integer
        Dim iBrStavki As Integer
        Dim vkIzn As Decimal
        vkIzn = 0
        ' Grid rows are numbered from 1 in Pole, so the loop runs from 1 to the row count.
        iBrStavki = lstStavki.BrojNaRedici
        Dim Saldo As Decimal
        Saldo = 0
        For i = 1 To iBrStavki
            vkIzn = vkIzn + Konv.TxtVoDec(lstStavki.Pole("iznos", i))
        Next
        ' For example, rows with amounts 100 and 25.5 show 125.5.
        lblVkIzn.Text = vkIzn.ToString
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtBrDok
    End Sub

    Protected Overrides Sub OdPocetok()
        ' The object is reset first; the fields are refilled from it only when a document number
        ' is already entered.
        MojaKlista.Odnovo()
        If txtBrDok.Text <> "" Then
            MojaKLista_DodeliOdObj()
        End If

        If txtBrDok.Visible And txtBrDok.Enabled Then
            Me.ActiveControl = txtBrDok
        End If
    End Sub

    Private Sub MojaKLista_DodeliOdObj() Handles MojaKlista.DodeliOdObj
        With MojaKlista
            txtBrDok.Text = Convert.ToString(.BrojQualerexLista)
            txtOpis.Text = .Opis
            txtDatKli.Value = .Datum_KLi
            txtSifKom.Text = .Sifra_Kup

        End With
        DodeliStavki()

    End Sub

    Private Sub DodeliStavki()
        Dim i As Integer
        Dim iBrst As Integer
        With MojaKlista
            If MojaKlista.StavkiKLista Is Nothing Then
                StavkiDok = Nothing
                iBrst = -1
            Else
                ' UBound gives the last index, so iBrst + 1 elements are copied; when the object
                ' has no rows, iBrst stays -1 and the loop below is skipped.
                iBrst = UBound(.StavkiKLista)
                ReDim StavkiDok(iBrst)
                Array.Copy(.StavkiKLista, StavkiDok, iBrst + 1)
            End If
        End With

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        For i = 0 To iBrst
            ' Rows with a zero amount are not shown, matching ProveriStavki, which never stores
            ' them.
            If StavkiDok(i).Iznos <> 0 Then
                Dim StavkaData(8) As String
                StavkaData(0) = StavkiDok(i).BrojFak
                StavkaData(1) = Format(StavkiDok(i).DatFak, "dd/MM/yy").ToString
                StavkaData(2) = StavkiDok(i).Rok.ToString
                ' The due date is not stored but derived from the invoice date plus the term; a
                ' term of 30 gives a date 30 days after the invoice date.
                StavkaData(3) = Format(DateAdd(DateInterval.Day, StavkiDok(i).Rok, StavkiDok(i).DatFak), "dd/MM/yy").ToString
                StavkaData(4) = Format(StavkiDok(i).DatUpl, "dd/MM/yy").ToString
                StavkaData(5) = StavkiDok(i).Iznos.ToString
                StavkaData(6) = StavkiDok(i).Ekster
                StavkaData(7) = StavkiDok(i).AnIDF.ToString
                StavkaData(8) = StavkiDok(i).AnIDU.ToString
                lstStavki.DodajRedica(StavkaData)
            End If
        Next
        ' A trailing empty row is always added so new rows can be typed in.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

        PresmZbirSt()

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bProveriWin As Boolean
        bProveriWin = ProveriStavki()
        Return bProveriWin
    End Function

    Private Function ProveriStavki() As Boolean
        Dim i As Integer
        Dim LokIzn As Decimal
        Dim iBrst As Integer
        ' Rows kept are packed from index 0 with j as the last filled index, so StavkiDok ends
        ' with exactly as many elements as rows with a nonzero amount; amounts 50, 0 and 20 give
        ' two elements.
        iBrst = lstStavki.BrojNaRedici()
        ' An empty grid leaves an empty array rather than Nothing.
        ReDim StavkiDok(-1)
        If iBrst > 0 Then
            ReDim StavkiDok(iBrst)
            Dim j As Integer
            j = -1
            For i = 0 To iBrst - 1
                LokIzn = Konv.TxtVoDec(lstStavki.Pole("iznos", i + 1))
                If LokIzn <> 0 Then
                    j = j + 1
                    StavkiDok(j).BrojFak = lstStavki.Pole("brdok", i + 1).Trim
                    StavkiDok(j).DatFak = Konv.TxtVoDate(lstStavki.Pole("datfak", i + 1))
                    StavkiDok(j).Rok = Konv.TxtVoInt(lstStavki.Pole("rok", i + 1))
                    StavkiDok(j).DatUpl = Konv.TxtVoDate(lstStavki.Pole("datupl", i + 1))
                    StavkiDok(j).Iznos = LokIzn
                    StavkiDok(j).Ekster = lstStavki.Pole("ekster", i + 1)
                    StavkiDok(j).AnIDF = Konv.TxtVoInt(lstStavki.Pole("anid1", i + 1))
                    StavkiDok(j).AnIDU = Konv.TxtVoInt(lstStavki.Pole("anid2", i + 1))
                End If
            Next
            ' Trims the spare slots; if no row had an amount, j is -1 and the array becomes empty.
            ReDim Preserve StavkiDok(j)
        End If
        MojaKlista.StavkiKLista = StavkiDok
        ' Always succeeds, so acceptance is never blocked by this check.
        Return True
    End Function

    Private Sub txtBrDok_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        ' When this field gets focus without a document number, its text is replaced with the
        ' next number from BazaKLista.
        If Konv.TxtVoInt(txtBrDok.Text) = 0 Then
            txtBrDok.Text = BazaKLista.SledenBroj().ToString
        End If
    End Sub

    Private Sub txtBrDok_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        ' Each Validated handler writes its field into the object at once, so the object matches
        ' the screen before acceptance.
        MojaKlista.BrojQualerexLista = Konv.TxtVoInt(txtBrDok.Text)
    End Sub

    Private Sub txtSifKom_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifKom.Validated
        MojaKlista.Sifra_Kup = txtSifKom.Text
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojaKlista.Opis = txtOpis.Text
    End Sub

    Private Sub txtDatKli_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatKli.Validated
        MojaKlista.Datum_KLi = txtDatKli.Value
    End Sub

    Private Function ProvRok() As Boolean
        ' A changed term or invoice date moves the due date; a changed due date instead rewrites
        ' the term, and the payment date triggers nothing.
        PresmDospevanje(True)
        Return True
    End Function

    Private Function ProvDatFak() As Boolean
        PresmDospevanje(True)
        Return True
    End Function

    Private Function ProvDatDosp() As Boolean
        PresmDospevanje(False)
        Return True
    End Function

    Private Function ProvDatUpl() As Boolean
        Return True
    End Function

    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)
        If PresmDatum Then
            ' For example, term 15 sets the due date 15 days after the invoice date.
            txtDatDosp.DatumBox.Value = _
            DateAdd(DateInterval.Day, Konv.TxtVoDouble(txtRok.Text), txtDatDok.DatumBox.Value)
        Else
            txtRok.Text = _
            Convert.ToString(DateDiff(DateInterval.Day, txtDatDok.DatumBox.Value, txtDatDosp.DatumBox.Value))
        End If

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Keys of the left-hand menu entries for this screen.
        Return New String() {"a-kstapki", "a-klistad", "a-klpokart", "a-pecklisti"}
    End Function

    Protected Overrides Sub PecatiTekObjekt()
        Dim ii As Integer = 1
        If ii Then
            ' Printing goes ahead only when the options dialog returns True.
            If Izbor.Opcii("pec-klista", "kolku-listi", ii) Then
                System.Windows.Forms.Application.DoEvents()
                Try
                    ' Prints by the document number and the percentage in txtZgol; after an
                    ' ArithmeticException the same call is tried once more, and a second failure
                    ' is shown in a message box.
                    IzvMater.PecKLista("P", Konv.ObjVoInt(txtBrDok.Text), Konv.ObjVoDec(txtZgol.Text), "")
                Catch exArAr As ArithmeticException
                    Try
                        IzvMater.PecKLista("P", Konv.ObjVoInt(txtBrDok.Text), Konv.ObjVoDec(txtZgol.Text), "")
                    Catch ex2 As Exception
                        MsgBox(ex2.Message, 64, "Greska pri pecatenje-vlez")
                    End Try
                Catch ex As Exception
                    MsgBox(ex.Message, 64, "Greska pri pecatenje-vlez")
                End Try
            End If
        End If
    End Sub

End Class
