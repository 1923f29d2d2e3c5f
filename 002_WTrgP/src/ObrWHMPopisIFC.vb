' Builds a new inventory list for a material organisational unit and a count date. The list is
' filled from the stock quantities that sp_Whm_Sost_Selekt returns for a warehouse unit, an
' optional division and a detail-by-location flag. IzvrsiObrabotka disables the button, clears
' messages and calls CistObr. CistObr finds the inventory header for that date and unit and
' reserves the next list number. It then has NajdiArtKolic fill the item array and saves
' everything as one new list. The message area is hidden at load and only receives text
' internally.
Option Explicit On 

Imports System.Data
Imports System.Data.SqlClient

Public Class ObrWHMPopisIFC
    Inherits ObrOpst

    'JaviPor, za da Javi PorakaCekaj i dr.
    Private PorakaCekajPec As JaviPor

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim fontTRed As Font
        Dim fontTNum70 As New Font(TekProm.fontTekNum, 10)
        fontTRed = New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        ' The height comes from TocnaVisina, which keeps the layout and the reported height (400)
        ' in step.
        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 600)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        NovContainer(Me.pnlLev)

        NovGroup(grboxOsn)

        DodPoleOpis("orged-wms", 3, lblOrgEdWHM, txtOrgEdWHM, lblImeOrgEdWHM, 20)
        ' The warehouse unit is prefilled from the parameter unless the parameter holds "S".
        If TekParam.WHM_Def_Org <> "S" Then
            txtOrgEdWHM.Text = TekParam.WHM_Def_Org
        End If
        NadoluTek(1)

        DodPoleOpis("orged-mat", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPole("m-datpopis", 8, lblDatumPopis, txtDatumPopis)
        NadoluTek(1)

        ' The extra label text marks the division as optional; a blank selection adds no division
        ' parameter in NajdiArtKolic.
        DodPole(AltIm.NajdiOpcImeMaska("p-divizija"), 18, lblDivizija, lstDivizija)
        lblDivizija.Text &= resTek.GetStrRob("opc-prazno-levo")
        NadoluTek(1)

        DodPole("prazen", 20, lblDetalnoPoLokac, chDetalnoPoLokac)
        chDetalnoPoLokac.Text = resTek.GetStrRob("det-po-lokac")

        ZavrsiGroup(600)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.Width = 640

        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)

        ' The area stays hidden, yet JaviPoraka and CistoJavi keep writing to it.
        TekstPoraki.Visible = False

        'Dodavanje na kontrola za Cekaj Pec poraki
        PorakaCekajPec = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)

        DefKontrola()

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function


    Protected Overrides Sub IzvrsiObrabotka()
        ' The button is re-enabled in Finally, so it comes back even if CistObr throws.
        cmdObrabotka.Enabled = False


        Try
            JaviPoraka("", False)
            CistObr()
        Finally
            cmdObrabotka.Enabled = True
        End Try
    End Sub

#End Region


    Private Sub JaviGreska(ByVal wPor As String, ByVal Dodaj As Boolean)
        MsgBox(wPor)
    End Sub
    Private Sub JaviPoraka(ByVal wPor As String, ByVal Dodaj As Boolean)
        CistoJavi(wPor, Dodaj)
        TekstPoraki.BackColor = SystemColors.ControlLightLight
    End Sub
    ''' <summary>
    ''' With Dodaj False the text is replaced; with True it is appended on a new line. For example,
    ''' "A" followed by "B" with Dodaj True gives "A", newline, "B". An empty message with Dodaj
    ''' False simply clears the box.
    ''' </summary>
    Private Sub CistoJavi(ByVal wPor As String, ByVal Dodaj As Boolean)
        If Not Dodaj Then
            TekstPoraki.Text = ""
        End If
        If TekstPoraki.Text <> "" Then
            TekstPoraki.Text &= vbCrLf
        End If
        TekstPoraki.Text &= wPor
    End Sub

    ''' <summary>
    ''' Editing any of the three key fields clears earlier messages.
    ''' </summary>
    Private Sub txt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumPopis.Validated, txtOrgEdWHM.Validated, txtOrgEd.Validated

        JaviPoraka("", False)

    End Sub

    Private Sub DefKontrola()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Returns True only when the query and copying both finish. On an exception it shows the error
    ''' and returns False, and the array is left as it was before the failed call.
    ''' </summary>
    Private Function NajdiArtKolic(ByRef acStavki() As LPopis) As Boolean
        Dim wCmd As New SqlCommand
        Dim wAdap As SqlDataAdapter
        Dim wIme As String
        Dim wOK As Boolean

        wIme = "sp_Whm_Sost_Selekt"

        wAdap = New SqlDataAdapter

        wOK = False

        Try

            With wCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = wIme

                .Parameters.Add(New SqlParameter("@Sifra_OE_WHM", txtOrgEdWHM.Text.Trim))
                .Parameters.Add(New SqlParameter("@Sifra_OE_mat", txtOrgEd.Text.Trim))
                .Parameters.Add(New SqlParameter("@DatumPopis", txtDatumPopis.Value))
                ' The flag is sent as "D" or "N". The division parameter is omitted entirely when
                ' no division is selected.
                .Parameters.Add(New SqlParameter("@DetalnoPoLokac", IIf(chDetalnoPoLokac.Checked, "D", "N")))
                If lstDivizija.SelektiranaSifra().Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Div", lstDivizija.SelektiranaSifra().Trim))
                End If
            End With

            Dim ds As New DataSet

            wAdap.SelectCommand = wCmd

            wAdap.Fill(ds)

            Dim dt As DataTable, wKolku As Integer
            Dim i As Integer, j As Integer
            dt = ds.Tables(0)
            wKolku = dt.Rows.Count

            ' The array is sized to the row count. Zero rows give ReDim(-1), an empty array of
            ' length 0, which CistObr then reports as an empty list.
            ReDim acStavki(wKolku - 1)

            Dim wRow As DataRow
            For i = 0 To wKolku - 1
                wRow = dt.Rows(i)
                j = i

                With acStavki(j)
                    .Sifra_Art = ObjVoStr(wRow("Sifra_Art"))
                    ' The stock column Sostojba becomes the list quantity for each article.
                    .Kolicina = ObjVoDec(wRow("Sostojba"))
                End With

            Next

            wOK = True

        Catch excepGen As Exception
            MsgBox(excepGen.Message)

        End Try
        Return wOK
    End Function
    Private Sub CistObr()
        Dim cStavki() As LPopis, i As Integer

        Dim NovBrojLista As Integer

        Dim bPopis As New BazaPopis

        Dim mGr As Greski

        With bPopis
            .Datum = txtDatumPopis.Value
            .Sifra_OE = txtOrgEd.Text
            ' The header is checked after the date and unit are set. An IDPopis below 1 means no
            ' header was found, and the run stops before the stock query.
            If .IDPopis < 1 Then
                Kazi(EkranOpst.PrefixNeKod & resTek.GetStrRob("nemapopis"))
                Exit Sub
            End If
            ' The next list number is taken before the stock query, from the database connection
            ' cn.
            NovBrojLista = BazaLPopis.SledenBroj(.IDPopis, cn, False)
        End With

        If NajdiArtKolic(cStavki) Then
            If cStavki Is Nothing Then Exit Sub
            i = cStavki.Length

            If i <= 0 Then
                Kazi("prazna-lista")
                Exit Sub
            End If

            Dim bLstPopis As New BazaLPopis

            With bLstPopis
                ' The list is reset and forced to be new, and it takes the header's unit and date.
                ' If the reserved number is 4, a successful save reports list 4; a failed save
                ' adds no message here.
                .Odnovo()
                .ForsNov = True
                .Sifra_OE = bPopis.Sifra_OE
                .Datum = bPopis.Datum
                .BrojLista = NovBrojLista
                .StavkiLPopis = cStavki
                If .Zacuvaj(mGr) Then
                    Kazi("vnesen-popis", " " & Str(bLstPopis.BrojLista))
                End If
            End With
        End If

    End Sub

End Class
