' Builds a grid of units or documents for a chosen date, then writes entries through the stored
' procedure sp_ZacuvajKnigaTrg. The show button fills the grid in one of two modes: from
' sp_DajOrgEd for a unit group, or, with chPrikDok ticked, from sp_DajDok for one unit. The user
' types a target unit code into each row. Processing reads each row's documents with
' sp_DajDokumenti, buffers them in ZaKnigaTrg records, and saves one line per document, numbered
' on from BazaKnigaTrg.SledenBroj. Focus events keep the bGridAktiven flag, which MozePreviewNavig
' reads.
Imports System.Data
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Drawing

Public Class ObrVnesTrgKniga
    Inherits ObrOpst

    ''' <summary>
    ''' Passes AktMoznost to the ObrOpst constructor before the designer controls are created.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' True while focus sits in a grid target-code editor (txtSifOe1, txtSifOe2) and false after
    ''' entering a header field. Only MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    Protected Overrides Function ImeObrabotka() As String
        Return "TRGOVSKA KNIGA PO PATNIK"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Lays out the header group and the grid. The grid's column order fixes the indexes of the
    ''' six-element row arrays built in cmdPrik_Click: 0 dok, 1 sifoe1, 2 imeoe1, 3 sifoe2, 4
    ''' imeoe2, 5 dokid.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        Dim fontena As New Font(TekProm.fontTekNum, 10)

        Dim fontenaLb As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-otvkniz", TocnaVisina(), TekProm.fontTekNum, 9, 1280)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'pocetok opis osnovni

        NovContainer(pnlLev)

        NovGroup(grboxOsn)

        DodPole("datum", 8, lblDatum, txtDatum)

        DodPoleOpis("p-gr_orged", 7, lblGrOrgEd, txtGrOrgEd, lblImeGrOdrEd, 10)

        DodPoleDesnoBezLbl(8, cmdPrik, lblGrOrgEd, 10)

        DodPoleOpis("m-oe", 7, lblOe, txtOrgEd, lblImeOe, 10)
        DodPole("m-prikdok", 8, lblPrikDok, chPrikDok)
        cmdPrik.Text = resTek.GetStrRob("p-prik")

        ZavrsiGroup(624)
        ' The grid is placed 110 pixels below the group-code field, so moving that field moves the
        ' grid as well.
        lstStavki = New NasLstEd("kr", 10, txtGrOrgEd.Top + 110, 770, 220, Nothing, True, fontena, fontenaLb)

        With lstStavki
            .PocniCrtanje()
            .DodajKolona("dok", resTek.GetStrRob("m-dok"), txtDok, 80, True, Nothing)
            .DodajKolona("sifoe1", resTek.GetStrRob("m-od-oe"), txtSifOe1, 60, True, Nothing)
            .DodajKolona("imeoe1", resTek.GetStrRob("m-ImeOE"), txtImeOe1, 250, True, Nothing)
            .DodajKolona("sifoe2", resTek.GetStrRob("m-od-na"), txtSifOe2, 60, False, Nothing)
            .DodajKolona("imeoe2", resTek.GetStrRob("m-ImeOE"), txtImeOe2, 250, True, Nothing)

            ' Width 0 keeps the document id out of view but still stores it per row, so
            ' IzvrsiObrabotka can pass it as @DokrID.
            .DodajKolona("dokid", resTek.GetStrRob("m-dok"), txtDokID, 0, True, Nothing)

            'sledniv budis biva prazen
            .DodajRedica()

            .ZavrsiCrtanje()

            .Pocni()

        End With

        ' The cell editor controls are added to the form itself, along with the grid, so the grid
        ' can show them over its cells.
        Me.Controls.AddRange(New Control() {lstStavki, txtDok, txtSifOe1, txtImeOe1, txtSifOe2, txtImeOe2, txtDokID})

        'kraj opis osnovni
        NovContainer(pnlDesen)


        DefContainer()

        ' Runs last, because the handlers need the editor controls created above.
        DodajHandleri()
    End Sub

    ''' <summary>
    ''' Runs after NacrtajEkran. It widens the form to fit the group and moves cmdPrik beside
    ''' txtOrgEd, which overrides the position DodPoleDesnoBezLbl gave it.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.Width = Me.grboxOsn.Width + 170
        Me.grboxOsn.Height = Me.grboxOsn.Height + 15

        ' pogolema poraka
        With TekstPoraki
            .Font = New Font(TekProm.fontTekNum, 9)
            .Height -= 40
        End With

        lstStavki.MozeBrisenjeRed = True
        Me.cmdPrik.Left = Me.txtOrgEd.Left + 120
        Me.cmdPrik.Top = Me.txtOrgEd.Top
        ' Taking the button out of the tab order lets Tab go from the header fields straight into
        ' the grid.
        Me.cmdPrik.TabStop = False
        Me.cmdPrik.BringToFront()

        Me.ActiveControl = txtDatum

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Preview navigation is refused while a grid editor has focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only these five controls change the flag, so entering txtOrgEd or the checkbox leaves it as
    ''' it was.
    ''' </summary>
    Private Sub DodajHandleri()

        AddHandler txtDatum.Enter, AddressOf Pole_Enter
        AddHandler txtGrOrgEd.Enter, AddressOf Pole_Enter
        AddHandler cmdPrik.Enter, AddressOf Pole_Enter
        AddHandler txtSifOe1.Enter, AddressOf Pole_Enter1
        AddHandler txtSifOe2.Enter, AddressOf Pole_Enter1

    End Sub

    ''' <summary>
    ''' For each grid row that has a target code, reads the source documents for the unit and date,
    ''' then saves one line per document under the target unit. Line numbers start after SledenBroj
    ''' and grow by one per saved line. For example, if SledenBroj returns 40 and two rows yield 3
    ''' and 2 documents, the lines get 41 to 45.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim datumEl As Date = txtDatum.Value

        Dim brojDok As String
        Dim cmd As New SqlCommand
        Dim cmdKnz As New SqlCommand

        cmd.Connection = cn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandText = "sp_DajDokumenti"

        cmdKnz.Connection = cn
        cmdKnz.CommandType = CommandType.StoredProcedure
        cmdKnz.CommandText = "sp_ZacuvajKnigaTrg"


        Dim j, br, BrVoKnz, brRedici, i As Integer
        Dim iVrednost As Decimal
        Dim SifraOE As String


        Dim DBbr As New BazaKnigaTrg
        br = DBbr.SledenBroj(cn)

        Dim NulaINT As Integer = 0


        TekstPoraki.Text = ""

        Dim dokbroj As String, oe As String, brojod As String
        Dim dr As SqlDataReader
        Dim SifZaKnjig1 As String
        Dim SifZaKnjig2 As String

        'Delovodni Broj ne go definirame no go zema
        'od programata, od Delovodni Broj


        Dim DNiPoc As Integer
        Dim DNiVoMesec As Integer

        Dim NiData() As ZaKnigaTrg

        Dim s As Exception

        Try

            ' Grid rows are indexed from 1 to BrojNaRedici.
            brRedici = lstStavki.BrojNaRedici
            For i = 1 To brRedici

                SifZaKnjig1 = lstStavki.Pole("sifoe1", i)
                SifZaKnjig2 = lstStavki.Pole("sifoe2", i)
                ' Resets the buffer for each row. j = -1 means no document has been read yet, so a
                ' row with no records saves nothing.
                ReDim NiData(0)

                j = -1

                ' A row whose target code is empty is skipped completely: it is neither read nor
                ' saved.
                If (SifZaKnjig2 <> "") Then
                    With cmd
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_Oe", SifZaKnjig1))
                        .Parameters.Add(New SqlParameter("@Datum", datumEl))

                        ' @DokrID is sent only in document mode. In unit mode the procedure gets
                        ' just the unit and the date, so it can return several documents.
                        If chPrikDok.Checked Then .Parameters.Add(New SqlParameter("@DokrID", lstStavki.Pole("dokid", i)))

                        dr = .ExecuteReader
                    End With

                    With dr

                        While .Read

                            ' The buffer grows by one element per record, which keeps j equal to
                            ' the index of the last record read.
                            j += 1
                            ReDim Preserve NiData(j)


                            oe = Konv.ObjVoStr(dr.Item("Sifra_Oe"))
                            dokbroj = Konv.ObjVoStr(dr.Item("Sifra_Dok"))
                            brojod = Konv.ObjVoStr(dr.Item("Broj_dok"))
                            NiData(j).VlIzl = Konv.ObjVoStr(dr.Item("VlIzl"))
                            SifraOE = Konv.ObjVoStr(dr.Item("Sifra_Za"))
                            ' When VlIzl is "I", only the sales value from DokVred is kept.
                            ' Otherwise NabVred and MagVred fill the purchase and stock values and
                            ' the sales value stays zero. So a record with VlIzl "U", NabVred 100
                            ' and MagVred 120 saves 100, 120 and 0.
                            If NiData(j).VlIzl = "I" Then
                                NiData(j).NabVred = 0.0D
                                NiData(j).ProdVredn = 0.0D
                                NiData(j).VrednProd = Konv.ObjVoDec(dr.Item("DokVred"))
                            Else
                                NiData(j).NabVred = Konv.ObjVoDec(dr.Item("NabVred"))
                                NiData(j).ProdVredn = Konv.ObjVoDec(dr.Item("MagVred"))
                                NiData(j).VrednProd = 0.0D
                            End If

                            ' Every line is booked under the row's target unit, not under the unit
                            ' it was read from.
                            NiData(j).SifraOE = SifZaKnjig2

                            iVrednost = Konv.ObjVoDec(dr.Item("MagVred"))

                            ' The number combines the source unit, the document code and the
                            ' document number.
                            NiData(j).Broj = UnvFormat.OeDokBroj(oe, dokbroj, brojod)
                            NiData(j).Datum_Dok = datumEl
                            NiData(j).Datum_Knz = datumEl ' omasna
                        End While

                    End With

                    ' The reader has to be closed before cmdKnz runs on the same connection,
                    ' because a SqlConnection without multiple active result sets refuses a second
                    ' command while a reader is open.
                    dr.Close()

                    If j > -1 Then

                        For BrVoKnz = 0 To j

                            br += 1

                            With cmdKnz
                                .Parameters.Clear()

                                .Parameters.Add(New SqlParameter("@InterenBr", br))
                                .Parameters.Add(New SqlParameter("@Datum_Dok", NiData(BrVoKnz).Datum_Dok))
                                .Parameters.Add(New SqlParameter("@Datum_Knz", NiData(BrVoKnz).Datum_Knz))
                                .Parameters.Add(New SqlParameter("@Broj", NiData(BrVoKnz).Broj))

                                ' The description is always sent empty, and the two day counts are
                                ' always sent as zero.
                                .Parameters.Add(New SqlParameter("@Opis", ""))


                                .Parameters.Add(New SqlParameter("@ProdVredn", NiData(BrVoKnz).ProdVredn))
                                .Parameters.Add(New SqlParameter("@VkalkDan", NulaINT))
                                .Parameters.Add(New SqlParameter("@ObvrskaDan", NulaINT))

                                .Parameters.Add(New SqlParameter("@VrednProd", NiData(BrVoKnz).VrednProd))
                                .Parameters.Add(New SqlParameter("@Sifra_Oe", SifZaKnjig2))
                                .Parameters.Add(New SqlParameter("@NabVred", NiData(BrVoKnz).NabVred))
                                .ExecuteNonQuery()
                            End With


                        Next
                    End If ' j > -1
                End If ' SifZaKnjig2 Ne e prazno
            Next

            ' The message is appended only after every row finished without an exception.
            TekstPoraki.Text &= "Vneseno vo Trgovska Kniga! "

        Catch s

            ' Closes a reader that the failure may have left open. The empty Catch swallows the
            ' error when dr was never assigned or is already closed. Lines saved by earlier calls
            ' are not undone here.
            Try
                dr.Close()
            Catch

            End Try

            MsgBox(s.Message)
        End Try

        ' The form is cleared on success and on failure alike, so after an error the grid has to
        ' be rebuilt with the show button.
        OdPocetok()

        Me.cmdObrabotka.Enabled = True
        Me.ActiveControl = txtDatum

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.cmdKraj
    End Sub

    ''' <summary>
    ''' Clears the group fields, the editors and the grid. The date, txtOrgEd and the checkbox keep
    ''' their values for the next run.
    ''' </summary>
    Private Sub OdPocetok()
        Me.txtGrOrgEd.Text = ""
        Me.lblImeGrOdrEd.Text = ""

        Me.txtSifOe1.Text = ""
        Me.txtSifOe2.Text = ""

        Me.txtImeOe1.Text = ""
        Me.txtImeOe2.Text = ""


        lstStavki.BrisiLista()
    End Sub
    ''' <summary>
    ''' The grid is cleared before the checks below, so an early exit leaves an empty grid.
    ''' </summary>
    Private Sub cmdPrik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        Const PrikDokChecked As Boolean = True

        Dim oSt() As String

        Dim dr As SqlDataReader

        Dim cmd As New SqlCommand

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        ' Document mode needs a single unit and group mode needs a unit group. The field that the
        ' mode does not use is ignored.
        If chPrikDok.Checked = PrikDokChecked And txtOrgEd.Text = "" Then
            MsgBox("Vnesete org.edinica")
            Exit Sub
        ElseIf chPrikDok.Checked = False And txtGrOrgEd.Text = "" Then
            MsgBox("Vnesete grupa na org.ed.")
            Exit Sub
        End If


        If chPrikDok.Checked = PrikDokChecked Then
            Try
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_DajDok"

                    .Parameters.Clear()
                    ' Because of the check above, the DBNull branch is not reached here in
                    ' practice.
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(txtOrgEd.Text = "", DBNull.Value, txtOrgEd.Text)))

                    .Parameters.Add(New SqlParameter("@Datum_Dok", IIf(txtDatum.Text = "", DBNull.Value, Konv.ObjVoDate(txtDatum.Text))))

                    dr = .ExecuteReader()

                End With

                With dr

                    While .Read
                        ReDim oSt(5)
                        ' Builds the document label "unit-code/number". For example, unit 12, code
                        ' 30 and number 7 give "12-30/7".
                        oSt(0) = Convert.ToString( _
                            Konv.ObjVoStr(dr.Item("Sifra_Oe")) & "-" & _
                            Konv.ObjVoStr(dr.Item("Sifra_Dok")) & "/" & _
                            Konv.ObjVoStr(dr.Item("Broj_Dok")))

                        oSt(1) = Convert.ToString(dr.Item("Sifra_Oe"))
                        oSt(2) = Convert.ToString(dr.Item("ImeOrg"))
                        oSt(3) = ""
                        oSt(4) = ""
                        ' Stored in the hidden dokid column and sent later as @DokrID.
                        oSt(5) = Convert.ToString(dr.Item("DokrID"))

                        lstStavki.DodajRedica(oSt)
                    End While

                End With

                dr.Close()

                ' Drawing ends without taking focus, so focus can then go to the first target-code
                ' editor.
                lstStavki.ZavrsiCrtanjeBezFokus()
                lstStavki.PocniBezFokus()
                Me.ActiveControl = txtSifOe1
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        Else

            Try
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_DajOrgEd"

                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrOrg", IIf(txtGrOrgEd.Text = "", DBNull.Value, txtGrOrgEd.Text)))
                    dr = .ExecuteReader()

                End With

                With dr

                    While .Read
                        ReDim oSt(5)


                        ' In group mode there is one row per unit, with the document and id
                        ' columns left empty, so processing reads all of that unit's documents for
                        ' the date.
                        oSt(0) = ""
                        oSt(1) = Convert.ToString(dr.Item("Sifra_Oe"))
                        oSt(2) = Convert.ToString(dr.Item("ImeOrg"))
                        oSt(3) = ""
                        oSt(4) = ""
                        oSt(5) = ""


                        lstStavki.DodajRedica(oSt)
                    End While

                End With

                dr.Close()

                lstStavki.ZavrsiCrtanjeBezFokus()
                lstStavki.PocniBezFokus()
                Me.ActiveControl = txtSifOe1
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' In document mode the group field and its label are hidden. txtOrgEd stays visible in both
    ''' modes.
    ''' </summary>
    Private Sub chPrikDok_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikDok.CheckStateChanged
        Const PrikDokChecked As Boolean = True

        If chPrikDok.Checked = PrikDokChecked Then
            txtGrOrgEd.Visible = False
            lblGrOrgEd.Visible = False

        Else
            txtGrOrgEd.Visible = True
            lblGrOrgEd.Visible = True

        End If

    End Sub



    ''' <summary>
    ''' Holds one source document between reading it and saving it as a line in IzvrsiObrabotka.
    ''' </summary>
    Private Structure ZaKnigaTrg
        Dim Datum_Dok As Date
        Dim Datum_Knz As Date
        Dim Broj As String
        Dim Opis As String
        Dim ProdVredn As Decimal
        Dim VkalkDan As Decimal
        Dim ObvrskaDan As Decimal
        Dim VrednProd As Decimal
        Dim SifraOE As String
        Dim NabVred As Decimal
        Dim VlIzl As String

    End Structure
End Class
