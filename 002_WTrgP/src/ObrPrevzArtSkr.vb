' Imports articles from another database through a web service. The user enters a number of days,
' 5 by default. ZemiArt then asks the service for articles and their extra barcodes for a buyer
' code read from settings, and creates locally each article code that is not already present. Two
' settings are read when the form is constructed: the buyer code, without which IzvrsiObrabotka
' stops with a message, and a value written into each new article's Kto. Progress and a closing
' summary appear in TekstPoraki.
Partial Public Class ObrPrevzArtSkr
    Inherits WTrgP.ObrOpst
    ''' <summary>
    ''' The constructor creates this box before InitializeComponent runs.
    ''' </summary>
    Private WithEvents txtKlkDena As NumTextBox
    ''' <summary>
    ''' Field initializers run at construction, so a setting changed while the form is open is not
    ''' picked up until the form is created again.
    ''' </summary>
    Private PrevzFriOdDrugaBazaZaKup As String = TekParam.ZemiStr("PrevzFriOdDrugaBazaZaKup")
    Private SifDobPrevzArt As String = TekParam.ZemiStr("SifDobPrevzArt")
    Private PrevzOdImeDrugaBaza As String = ""
    Private GreskaProv As New ErrorProvider
    Private lblKlkDena As New System.Windows.Forms.Label

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        Me.txtKlkDena = New NumTextBox(True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("meni-otvkniz", TocnaVisina(), TekProm.fontTekNum, 9, 880)

        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Me.NovContainer(Me.pnlLev)

        DodPoleMe("m-izmprethdena", 8, lblKlkDena, Me.txtKlkDena)
        Me.NadoluTekMe(2)

        Me.NovContainer(Me.pnlDesen)

        Me.DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.txtKlkDena.Text = "5"
        TekstPoraki.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        TekstPoraki.Top += 20
        TekstPoraki.Height -= 20

        Me.ActiveControl = txtKlkDena
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 480
    End Function

    Protected Overrides Sub IzvrsiObrabotka()

        If PrevzFriOdDrugaBazaZaKup = "" Then
            Me.TekstPoraki.Text = "Ne e definirana sifra koj kupuvac e ovaa firma"
            Exit Sub
        Else
            Me.TekstPoraki.Text = ""
            ' The number of days goes to ZemiArt as an integer. Its Boolean result is not used
            ' here, because ZemiArt writes its own summary.
            Call ZemiArt(Konv.TxtVoInt(txtKlkDena.Text))
        End If

    End Sub

    ''' <summary>
    ''' Takes recently added articles from the other database and creates only the codes missing
    ''' locally, together with their barcodes. Articles that already exist are skipped and never
    ''' updated, so running it again over the same days adds nothing new. Returns False when
    ''' the service call fails or throws, or when an article cannot be saved; otherwise True.
    ''' </summary>
    Private Function ZemiArt(ByVal KlkDena As Integer) As Boolean
        Dim MenStek As Integer = 0
        Dim dsArtikli, dsNomen, dsPrevz As DataSet
        Dim tabela As DataTable
        Dim Nk, Na, BrVnes, L As Integer
        Dim SifraTek As String
        Dim arrBK() As ABarKod
        Dim Greska As Greski
        Dim Ima As Boolean

        Dim NomenTek As String
        Dim RedenBR As Integer = 0
        Dim TekArt As New BazaArtikl
        Dim BAzPrevz As BazaArtikl
        Dim SifraArt As String
        Dim Uspesno As Boolean = False
        dsArtikli = New DataSet
        dsNomen = New DataSet
        Dim PrevzOdSifraBaza As String = ""
        dsPrevz = New DataSet


        ' Builds dsPrevz with one table, "prevz", which has a single string column. The tabela
        ' variable receives that table through ByRef.
        Call FormirajDataSet(dsPrevz, tabela)
        Try
            Dim Wmod As New WebRefSrv.wTrgSrv
            ' The service fills dsArtikli with article rows and dsNomen with extra barcode rows.
            ' If it returns False or throws, a message box appears and the function exits,
            ' returning the default False.
            If Not Wmod.ZemiArtikliZaKup(dsArtikli, dsNomen, PrevzFriOdDrugaBazaZaKup, KlkDena) Then
                MessageBox.Show("NE DOBIV ARTIKLI")
                Exit Function
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Function
        End Try


        Nk = dsArtikli.Tables(0).Rows.Count

        Uspesno = True

        Try

            With dsArtikli.Tables(0)
                For Na = 0 To .Rows.Count - 1
                    RedenBR = RedenBR + 1
                    SifraArt = CStr(.Rows(Na).Item("Sifra_Art").ToString)

                    ' Loading in Postoecki mode succeeds only for a code already present locally,
                    ' and such codes are skipped.
                    If TekArt.Podigni(SifraArt, PodigniOpcii.Postoecki, Greska) Then
                        Ima = True
                    Else
                        Ima = False
                    End If
                    If Ima = False Then
                        ' The counter goes up before the article is loaded or saved. The summary
                        ' count therefore includes articles whose save failed.
                        MenStek = MenStek + 1
                        TekstPoraki.Text = "Zemam art. " & SifraArt
                        ' Lets the window repaint the progress text during a long loop.
                        System.Windows.Forms.Application.DoEvents()
                        BAzPrevz = New BazaArtikl


                        ' If the article cannot be prepared in Nepostoecki mode, it is skipped
                        ' without changing Uspesno.
                        If BAzPrevz.Podigni(SifraArt, PodigniOpcii.Nepostoecki, Greska) Then
                            BAzPrevz.ImeArt = Konv.ObjVoStr(.Rows(Na).Item("ImeArt"))
                            BAzPrevz.EdM = Konv.ObjVoStr(.Rows(Na).Item("EdMera"))
                            BAzPrevz.AltIme = Konv.ObjVoStr(.Rows(Na).Item("Alt_ime"))
                            ' Every imported article gets this fixed value instead of one taken
                            ' from the service row.
                            BAzPrevz.Sifra_podg = "000001"

                            BAzPrevz.Sifra_Tar = Konv.ObjVoStr(.Rows(Na).Item("Sifra_Tar"))
                            BAzPrevz.SMatUsl = Konv.ObjVoStr(.Rows(Na).Item("SMatUsl"))
                            BAzPrevz.KolkuDrg = Konv.ObjVoDec(.Rows(Na).Item("KolkuDrg"))
                            BAzPrevz.Imabroevi = Konv.ObjVoInt(.Rows(Na).Item("ImaBroevi"))
                            BAzPrevz.Imakomerc = Konv.ObjVoInt(.Rows(Na).Item("ImaKomerc"))
                            BAzPrevz.Tezina = Konv.ObjVoDec(.Rows(Na).Item("Tezina"))
                            BAzPrevz.AltSifra = Konv.ObjVoStr(.Rows(Na).Item("Alt_Sifra"))
                            BAzPrevz.Iskluci = "N"
                            BAzPrevz.BrutoTezina = Konv.ObjVoDec(.Rows(Na).Item("BTezina"))
                            BAzPrevz.Volumen = Konv.ObjVoDec(.Rows(Na).Item("Volumen"))
                            BAzPrevz.SodrziEd = Konv.ObjVoDec(.Rows(Na).Item("SodrziEd"))
                            ' Kto comes from the SifDobPrevzArt setting, not from the service
                            ' data.
                            BAzPrevz.Kto = SifDobPrevzArt

                            BrVnes = 0
                            ' Slot 0 holds the barcode from the article row itself. Each dsNomen
                            ' row with the same Sifra_Art is then added after it. For example, an
                            ' article with two matching dsNomen rows ends up with three entries,
                            ' at indices 0 to 2.
                            ReDim arrBK(BrVnes)
                            arrBK(BrVnes).Nom = Konv.ObjVoStr(.Rows(Na).Item("Nom"))
                            ' ''''''''''''''''''''Rakovodenje so Barkodovi
                            For L = 0 To dsNomen.Tables(0).Rows.Count - 1
                                ' The codes are compared as exact strings, so a difference in case
                                ' or spacing means no match.
                                SifraTek = CStr(dsNomen.Tables(0).Rows(L).Item("Sifra_Art").ToString)
                                If SifraTek = SifraArt Then
                                    NomenTek = CStr(dsNomen.Tables(0).Rows(L).Item("Nom").ToString)
                                    BrVnes = BrVnes + 1
                                    ReDim Preserve arrBK(BrVnes)
                                    arrBK(BrVnes).Nom = NomenTek
                                End If
                            Next
                            BAzPrevz.BarKodovi = arrBK

                            ' A failed save only marks the run as unsuccessful, and the loop goes
                            ' on with the next article.
                            If Not BAzPrevz.Zacuvaj(Greska) Then
                                Uspesno = False
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            ' An exception stops the loop, so the articles after the failing row are not
            ' processed.
            Uspesno = False
            MsgBox(ex.Message)
        End Try


        ' The summary replaces the progress text. It reports how many articles were attempted and
        ' adds a note if any save failed or an exception occurred.
        TekstPoraki.Text = "Postapkata zavrsi. " & vbCrLf
        If MenStek > 0 Then
            TekstPoraki.Text = TekstPoraki.Text & "Prevzemeni novi art. " & MenStek.ToString
        Else
            TekstPoraki.Text = TekstPoraki.Text & "Nema novi art. "
        End If
        If Not Uspesno Then
            TekstPoraki.Text = TekstPoraki.Text & vbCrLf & "Nekoi art. ne se zacuvani"
        End If

        Return Uspesno

    End Function

    ''' <summary>
    ''' Both parameters are ByRef. The caller's DataSet gets the new table added, and the caller's
    ''' table variable receives that new table.
    ''' </summary>
    Private Sub FormirajDataSet(ByRef dsPrevz As DataSet, ByRef Tabela1 As DataTable)
        Tabela1 = New DataTable("prevz")
        dsPrevz.Tables.Add(Tabela1.TableName)
        With dsPrevz.Tables(Tabela1.TableName).Columns
            .Add("Sifra", GetType(String))
        End With
    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the days box.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKlkDena
    End Sub
End Class
