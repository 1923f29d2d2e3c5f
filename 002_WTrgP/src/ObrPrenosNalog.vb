' Copies a ledger entry, identified by an entry type code and an entry number, from the current
' database into another database on the same server that the user picks from a list.
' IzvrsiObrabotka runs the whole transfer in a fixed order: it validates the three inputs, calls
' ProveriNalog to make sure the target has no rows for that code and number, and calls
' PodigniNalog to load the entry's date and items into the fields Datum_Nal and MojGStavUI. It
' then points the shared connection modPrv.cn at the target database, creates the header once and
' writes each item through SrvGlk.AzStavka. Finally it rebuilds modPrv.cn for the home database.
Imports System.Data.SqlClient

Partial Public Class ObrPrenosNalog
    Inherits ObrOpst

    ''' <summary>
    ''' This one ErrorProvider is passed to txtSifra_Nal's constructor and is bound to this form in
    ''' NacrtajEkran.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

    Dim lblSifra_Nal As Label = New Label
    Dim lblImeNal As Label = New Label
    ''' <summary>
    ''' Receives lblImeNal and GreskaProv. NacrtajEkran places that same label next to this field.
    ''' </summary>
    Dim WithEvents txtSifra_Nal As TugaSifra = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv, False)

    Dim lblBroj_Nal As Label = New Label
    Dim WithEvents txtBroj_Nal As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)

    Dim lblFirParal As New Label
    ''' <summary>
    ''' IzvrsiObrabotka reads its SelektiranoIme as the name of the target database.
    ''' </summary>
    Dim WithEvents lstFirParal As OpstTugaComboBox = New OpstTugaComboBox("Firparal", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Dim BaziParal() As String

    Dim FirmiParal() As String

    ''' <summary>
    ''' PodigniNalog sets this value, and IzvrsiObrabotka then uses it as the date for both the
    ''' header and every item written to the target.
    ''' </summary>
    Dim Datum_Nal As Date

    ''' <summary>
    ''' PodigniNalog resets this to Nothing before each load, so items from an earlier run never
    ''' carry over into a new transfer.
    ''' </summary>
    Dim MojGStavUI As GStavUI()

    Sub New(ByVal AktMoznost As String)
        ' The base class receives an empty string as its first argument and the menu option as its
        ' second.
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The steps must stay in this order: open the container, open the group, add the fields, close
    ''' the group, then DefContainer.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-azurdok", Me.TocnaVisina, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(Me.pnlLev)

        NovBezGroup()

        ' Code field with a width of 3 and a name label with a width of 20, matching the length of
        ' 3 given to txtSifra_Nal.
        DodPoleOpisMe("m-SifNal", 3, lblSifra_Nal, txtSifra_Nal, lblImeNal, 20)
        DodPoleMe("m-brnal", 5, lblBroj_Nal, txtBroj_Nal)
        DodPoleMe("m-imebaza", 15, lblFirParal, lstFirParal)

        NadoluTekMe(2)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        ' No extra options for this screen.
        Return False
    End Function

    Protected Overrides Sub DrugoLoad()
        ' The cursor starts in the code field, which is the first input that IzvrsiObrabotka
        ' validates.
        Me.ActiveControl = txtSifra_Nal
        lstFirParal.Font = Me.Font
    End Sub

    Private Sub NapolniListaBazi()
        Dim bi(), fi() As String
        UnvFunkcii.DajFirParal(BaziParal, FirmiParal, bi, fi)
        If Not BaziParal Is Nothing Then
            Dim daImaDev As Boolean = False
            Dim Lista As ArrayList
            Me.lstFirParal.Height = 80
            Lista = New ArrayList
            Me.lstFirParal.Font = New Font(TekProm.fontTekNum, 9)
            For i As Integer = 0 To UBound(BaziParal)
                Lista.Add(New ArrListBox(BaziParal(i), BaziParal(i)))
                daImaDev = True
            Next
            If daImaDev Then
                With Me.lstFirParal
                    .DataSource = Lista
                    .DisplayMember = "getIme"
                    .ValueMember = "getKod"
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each check that fails shows its message and exits before any connection is touched. In that
    ''' case the connection restore at the end of this method is also skipped.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        TekstPoraki.Text = ""

        Dim Sif_Nal As String = txtSifra_Nal.Text.Trim
        Dim Br_Nal As String = txtBroj_Nal.Text.Trim
        Dim WimeBaza As String = Me.lstFirParal.SelektiranoIme

        Dim i As Integer
        Dim uspeh As Boolean = False

        If txtSifra_Nal.Text = "" Then
            Msg.Por("VnSifNal") : Exit Sub
        End If

        If txtBroj_Nal.Text.Trim = "" Then
            Msg.Por("VnBrNal") : Exit Sub
        End If

        If WimeBaza.Trim = "" OrElse WimeBaza.Length <= 0 Then
            Msg.Por("izberete-baza") : Exit Sub
        End If

        ' The target is checked before the entry is loaded, so an entry that already exists there
        ' is never read or written.
        If Not ProveriNalog(WimeBaza) Then Exit Sub
        If Not PodigniNalog() Then Exit Sub

        Try

            ' From here until the restore below, modPrv.cn points at the chosen database, and the
            ' header and item writes run against it.
            modPrv.cn.Close()
            If UnvKonekcija.NapraviKonekcija_IstServerDrugaBaza(WimeBaza, modPrv.cn) Then

            For i = 0 To MojGStavUI.Length - 1

                ' The header is created only on the first pass, so an entry with items gets
                ' exactly one header.
                If i = 0 Then ' Dodadi Nalog !
                    SrvGlk.KreirajNalog(Sif_Nal, Br_Nal, Datum_Nal, False)
                End If

                ' Each item keeps its own fields. The code, number and date are the ones typed or
                ' loaded above, and the marker "P" and the two zeros are the same for every item.
                Dim EnZS As SrvGlk.RezAzStavkaGlk = SrvGlk.AzStavka(Sif_Nal, _
                                                                    Br_Nal, _
                                                                    Datum_Nal, _
                                                                    Konv.TxtVoInt(MojGStavUI(i).sRbrNalog), _
                                                                    MojGStavUI(i).sKto_Anal, _
                                                                    MojGStavUI(i).sDatum_Dok, _
                                                                    Konv.ObjVoStr(MojGStavUI(i).sRok), _
                                                                    MojGStavUI(i).sBrojDok, _
                                                                    MojGStavUI(i).sSifra_OE, _
                                                                    MojGStavUI(i).sSifra_Kup, _
                                                                    Konv.ObjVoStr(MojGStavUI(i).sDolzi), _
                                                                    Konv.ObjVoStr(MojGStavUI(i).sPobaruva), _
                                                                    MojGStavUI(i).sOpis, _
                                                                    "P", _
                                                                    MojGStavUI(i).sAvtKont, _
                                                                    0, 0, _
                                                                    Konv.ObjVoStr(MojGStavUI(i).sDanok1), _
                                                                    Konv.ObjVoStr(MojGStavUI(i).sDanok2), _
                                                                    MojGStavUI(i).sKojaVal, _
                                                                    Konv.ObjVoStr(MojGStavUI(i).sKurs), _
                                                                    Konv.ObjVoStr(MojGStavUI(i).sDev_Dolzi), _
                                                                    Konv.ObjVoStr(MojGStavUI(i).sDev_Pobaruva), _
                                                                    Nothing, _
                                                                    "", _
                                                                    MojGStavUI(i).sSifra_Div, _
                                                                    MojGStavUI(i).sSifra_Pat, _
                                                                    "")

                ' Only the failure result shows a message, and the loop goes on to the next item
                ' either way.
                If EnZS = SrvGlk.RezAzStavkaGlk.Zacuvano Then
                ElseIf EnZS = SrvGlk.RezAzStavkaGlk.NeEZacuvanoGreska Then
                    MsgBox("Greska")
                Else
                End If

            Next
            ' This is set once the loop ends, even if some items reported a failure. The success
            ' text in Finally depends only on this flag.
            uspeh = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally

            If uspeh Then TekstPoraki.Text = "Uspe{no prenesen nalog " & Sif_Nal & "/" & Br_Nal

        End Try
        ' Closes the connection and reopens it against the home server and database from the
        ' modPrv settings, whether the transfer succeeded, failed or threw.
        modPrv.cn.Close()
        modPrv.cn.ConnectionString = "server=" & modPrv.ImeNaSQLServerot & _
        ";database=" & modPrv.ImeNaBazata & _
        ";user ID=" & modPrv.ImeNaUserot & _
        ";password=" & modPrv.Passwordot
        modPrv.cn.Open()
    End Sub

    ''' <summary>
    ''' Opens its own connection to the target database and counts GStav rows with the entered code
    ''' and number. It returns True only when the count is zero; for example, a count of 3 shows a
    ''' message and returns False.
    ''' </summary>
    Private Function ProveriNalog(ByVal wImeBaza As String) As Boolean

        ProveriNalog = False

        Dim wtr As New SqlCommand

        Dim Sif_Nal As String = txtSifra_Nal.Text.Trim
        Dim Br_Nal As String = txtBroj_Nal.Text.Trim
        Dim brojnalozi As Integer
        Dim cn As SqlConnection
        ' If no connection can be made, the function returns False.
        If Not UnvKonekcija.NapraviKonekcija_IstServerDrugaBaza(wImeBaza, cn) Then Exit Function
        Try
            With wtr
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT COUNT(*) FROM GStav WHERE Sifra_Nal = @Sifra_Nal AND Broj_Nal = @Broj_Nal"
                .Parameters.AddWithValue("@Sifra_Nal", Sif_Nal)
                .Parameters.AddWithValue("@Broj_Nal", Br_Nal)
                ' An exception skips both returns, so the function keeps the False set at the
                ' start.
                brojnalozi = Konv.ObjVoInt(.ExecuteScalar)
            End With
            If brojnalozi > 0 Then
                Msg.Por("nalogot-postoi")
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' The local connection is closed on every path, and modPrv.cn is never used here.
            UnvKonekcija.ZatvoriKonekcija(cn)
        End Try

    End Function

    ''' <summary>
    ''' Loads the entry from the current database with the Postoecki option. It returns True only
    ''' when Podigni returns True, and in that case it copies the items and the date into the fields
    ''' that IzvrsiObrabotka uses.
    ''' </summary>
    Private Function PodigniNalog() As Boolean

        Dim Sif_Nal As String = txtSifra_Nal.Text.Trim
        Dim Br_Nal As String = txtBroj_Nal.Text.Trim

        Dim WGNal As BazaGKNal = New BazaGKNal

        Dim wGrski As Greski = Nothing

        Dim wUBound As Integer

        PodigniNalog = False

        Try

            If WGNal.Podigni(Sif_Nal, Br_Nal, PodigniOpcii.Postoecki, wGrski) = True Then

                With WGNal

                    MojGStavUI = Nothing
                    If Not .StavkiUI Is Nothing Then
                        ' For example, with UBound 4, ReDim makes 5 slots and Array.Copy fills all
                        ' 5 (4 + 1).
                        wUBound = UBound(.StavkiUI)
                        ReDim MojGStavUI(wUBound)
                        Array.Copy(.StavkiUI, MojGStavUI, wUBound + 1)
                    End If

                    Datum_Nal = .Datum_Nal

                End With

                Return True

            End If

        Catch ex As Exception
            ' Any load error shows the exception and returns False, which stops the transfer
            ' before the connection is switched.
            PodigniNalog = False
            MsgBox(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Nothing to do after confirmation on this screen.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()

    End Sub

End Class
