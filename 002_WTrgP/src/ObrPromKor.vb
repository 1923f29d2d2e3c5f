' Two Windows forms built on a shared base class that supplies the layout helpers, the connection
' cn, the message area TekstPoraki and the IzvrsiObrabotka hook. The first form changes an
' article's storage location. Leaving the article code runs Dodeli, which reads the current
' location and copies it into the new-location box. IzvrsiObrabotka then calls a stored procedure
' only when the trimmed new value differs from the old one and is not empty. The second form sends
' a user code, old and new client codes, a date range and a selection letter to one stored
' procedure, and paints the message area red when that call fails.
Imports System.Data.SqlClient


Public Class ObrPromLok

    ''' <summary>
    ''' Passes an empty string and the option code to the base constructor before the designer
    ''' controls are created.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Podatoci za kardeks
    Private bSifOe As String = "1"

    Protected Overrides Function ImeObrabotka() As String
        Return "PROMENA NA LOKACIJA"

    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False


    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("meni-promlok", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.7)

        DodPoleOpisMe("p-art", 10, lblSifArt, txtSifArt, lblImeArt, 20)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-kolicina"), 8, lblKolic, lbltxtKolic, lbltxtEdm, 6)

        DodPoleMe("lok-stara", 10, lblStaraLok, lbltxtStaraLok)
        DodPoleMe("lok-nova", 10, lblNovaLok, txtNovaLok)

        NadoluTekMe(0.3)

        ZavrsiNovBezGroup()
    End Sub


    ''' <summary>
    ''' Applies an 11-point font to the message area, article code and location fields, then puts
    ''' focus on the article code.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Dim fontEden As New Font(fontTekNum, 11)

        TekstPoraki.Height = 50
        TekstPoraki.Font = fontEden

        txtSifArt.Font = fontEden
        lblStaraLok.Font = fontEden
        lblNovaLok.Font = fontEden
        lbltxtStaraLok.Font = fontEden
        txtNovaLok.Font = fontEden
        Me.ActiveControl = Me.txtSifArt
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420

    End Function

    ''' <summary>
    ''' The old location comes from the label that Dodeli fills, not from the database at run time,
    ''' and only the article, the new location and the fixed text "promena" are sent.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim cmd As SqlCommand
        Dim StaraLok, NovaLok As String
        StaraLok = lbltxtStaraLok.Text.Trim
        NovaLok = txtNovaLok.Text.Trim

        ' This early exit keeps every field as it is, unlike the other paths, which all reach the
        ' clearing steps below.
        If txtSifArt.Text.Trim = "" Then
            MessageBox.Show("Vnesete artikl")
            Exit Sub
        End If


        ' Equality is tested before emptiness. If both locations are empty, the message is "Nema
        ' promena." rather than the empty-location error. Input such as old "A1" and new " A1 "
        ' trims to equal values, so no call is made.
        If NovaLok = StaraLok Then
            TekstPoraki.Text = "Nema promena."
        ElseIf NovaLok = "" Then
            MsgBox("Nedozvolena e prazna lokacija")
            TekstPoraki.Text = "Nedozvolena e prazna nova lokacija."
        Else
            Try

                cmd = New SqlCommand

                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZacuvajKatLokProm"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_art", txtSifArt.Text.Trim))
                    .Parameters.Add(New SqlParameter("@Nova_Lok", NovaLok))
                    .Parameters.Add(New SqlParameter("@Opis_Dok", "promena"))

                    .ExecuteNonQuery()

                    TekstPoraki.Text = "Promeneto za artikl " & Me.txtSifArt.Text & "."
                End With
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
        ' This runs after a no-change result, a rejection, a success or a caught error, so the
        ' form is always ready for the next article.
        Me.txtSifArt.Text = ""
        lblImeArt.Text = ""
        lbltxtStaraLok.Text = ""
        txtNovaLok.Text = ""
        Me.BlanPolinja()
        Me.ActiveControl = Me.txtSifArt

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtSifArt
    End Sub

    ' ======================================================================================
    '                    Dodeluvanje na volnost. Dodelba na ime i najdi na staro i nova lokacija.
    ' ======================================================================================

    Private Sub txtSifArt_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated

        ' Validated fires each time focus leaves the article box and validation passes, so the
        ' lookup repeats even when the code did not change.
        Dodeli()
    End Sub

    ''' <summary>
    ''' Clears the quantity and unit, stops on an empty code, fills the quantity and unit from the
    ''' price lookup, then reads the current location.
    ''' </summary>
    Private Sub Dodeli()
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader
        Dim cTarifa As Decimal
        Dim NazArt As String
        Dim decStapka As Decimal
        Dim VidArt, Edm, NazPakuv As String
        Dim decPakuvanje As Decimal
        Dim barkod As String = ""
        Dim decMarza As Decimal

        BlanPolinja()

        Dim SifArt As String = txtSifArt.Text.Trim

        If SifArt = "" Then
            Exit Sub
        End If
        decMarza = 0

        ' Of the values passed in, only decPakuvanje and Edm are shown, and only when the lookup
        ' returns True. For example, 1234.5 is formatted as "1,234.5".
        If NajdiCeniITar(bSifOe, SifArt, cTarifa, NazArt, decStapka, VidArt, Edm, NazPakuv, decPakuvanje, barkod, decMarza) Then
            lbltxtKolic.Text = Format(decPakuvanje, "###,###,###,###.##")
            lbltxtEdm.Text = Edm
        End If

        ' The label is reset before the query, so an unknown article or a failed query leaves the
        ' old location empty.
        lbltxtStaraLok.Text = ""
        Try

            cmd = New SqlCommand

            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Pregl_Katart_Kratok"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_art", SifArt))

                dr = .ExecuteReader

            End With

            With dr
                ' Only the first row is read. If there are no rows, the label stays empty.
                If .Read Then

                    lbltxtStaraLok.Text = dr.Item("lokacija")
                End If

                .Close()
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Closes the reader if it was opened before the error. If it was never opened, the
            ' failed Close is swallowed by the empty Catch.
            Try
                dr.Close()
            Catch
            End Try

        End Try

        ' Copying the old location into the input means that saving without editing yields "Nema
        ' promena."
        txtNovaLok.Text = lbltxtStaraLok.Text
    End Sub

    ''' <summary>
    ''' Clears only the quantity and unit labels, which both Dodeli and IzvrsiObrabotka reset.
    ''' </summary>
    Private Sub BlanPolinja()
        lbltxtEdm.Text = ""
        lbltxtKolic.Text = ""
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-izv_prom_ceni", "a-katart", "a-pregart", "a-kartart", "a-tekzal", "a-ispfakt"}

    End Function


    ''' <summary>
    ''' F7 opens the stock view for the current article, and setting Handled stops further
    ''' processing of that key.
    ''' </summary>
    Private Sub Jas_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F7 Then
            PrikSiteOeZaliha(sender, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' With no article code, this only beeps. Otherwise it opens a modal window with the code and
    ''' the displayed article name.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SifArt As String = txtSifArt.Text.Trim
        If SifArt = "" Then
            Beep()
            Exit Sub
        End If
        Dim ImeArt As String = lblImeArt.Text.Trim
        Dim f3 As New PrikZalSiteOe(SifArt, ImeArt)
        f3.ShowDialog()
    End Sub

End Class


Public Class ObrPromKorNaSka

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub 'New

    ''' <summary>
    ''' Holds the message area's colour from before it was turned red, so a later success can
    ''' restore it.
    ''' </summary>
    Private bBojaPoraki As Color

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False


    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("meni-findok", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroupRadio(grboxOpt, pnlLev, "prazen")
        DodPoleRadio("site", optSite)
        DodPoleRadio("fakturi", optFri)
        DodPoleRadio("p-uplati", optUpl)
        ZavrsiGroupRadio(190)


        NovBezGroup()
        DodPoleOpisMe("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblSifra_Kor, txtSifra_Kor, lblImeKor, 30)
        '
        DodPoleOpisMe("m-starkomint", 6, lblSifKupStar, txtSifKupStar, lblImeKupStar, 30)
        '
        DodPoleOpisMe("m-novkomint", 6, lblSifKupNov, txtSifKupNov, lblImeKupNov, 30)
        '
        DodPoleMe("m-datdok", 8, lblDatum, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatum, txtDatDo)
        ZavrsiNovBezGroup()
    End Sub

    ''' <summary>
    ''' "site" starts checked, so VidSel stays "S" unless another option is chosen.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = optSite
        optSite.Checked = True
        Dim fontEden As New Font(fontTekNum, 11)

        TekstPoraki.Height = 80
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420

    End Function

    ''' <summary>
    ''' Maps the radio choice to one letter: "F" for fakturi, "U" for uplati, and otherwise "S".
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()


        Dim cmd As SqlCommand

        Dim VidSel As String = "S"

        If optFri.Checked Then
            VidSel = "F"
        Else
            If optUpl.Checked Then
                VidSel = "U"
            End If
        End If

        Try

            cmd = New SqlCommand

            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PromeniKomint_KartProm"
                .Parameters.Clear()
                ' Each empty text box is sent as a database NULL instead of an empty string. IIf
                ' returns Object, so either value fits the parameter.
                .Parameters.Add(New SqlParameter("@Sifra_Kor", IIf(txtSifra_Kor.Text = "", DBNull.Value, txtSifra_Kor.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Star", IIf(txtSifKupStar.Text = "", DBNull.Value, txtSifKupStar.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Nov", IIf(txtSifKupNov.Text = "", DBNull.Value, txtSifKupNov.Text)))
                ' The two dates go through as the controls' values, with no check that the start
                ' is before the end.
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
                .Parameters.Add(New SqlParameter("@FraUpl", VidSel))

                .ExecuteNonQuery()

                TekstPoraki.Text = "Postapkata e uspe{no zavr{ena"
                ' The colour is restored only when the area is currently red, so a success after
                ' earlier successes leaves it unchanged.
                If TekstPoraki.BackColor = Color.Red Then TekstPoraki.BackColor = bBojaPoraki
            End With
        Catch ex As Exception
            TekstPoraki.Text = "POSTAPKATA NE E ZAVR[ENA"
            ' The colour is saved only when the area is not already red, so repeated failures
            ' never overwrite the saved colour with red.
            If TekstPoraki.BackColor <> Color.Red Then bBojaPoraki = TekstPoraki.BackColor
            TekstPoraki.BackColor = Color.Red
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' After confirmation, focus goes to the user code field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifra_Kor
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-vnes_kor", "a-tipkartkor", " ", "a-nivocenikartkor", "a-cenkartkor", " ", "a-pregl_kor", " ", "a-dnizv_kor", "a-spec_kor", "a-kart_kor", "a-speckomint_kor", " ", "a-kartprom", "a-kartupl", "a-kartupl_kom", "a-grpuplkor", "a-prom_kartkor", " ", "a-vnes_fakt_za_kom", " ", "a-kart_preglfakt", "a-kart_preglkomint"}

    End Function

End Class
