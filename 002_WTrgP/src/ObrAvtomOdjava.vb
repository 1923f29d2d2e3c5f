' Generates automatic check-out orders from serial-number ranges returned by a stored procedure,
' on a form whose base class supplies the screen framework. The user enters two date ranges and
' either one organizational unit or a unit group; IzvrsiObrabotka passes these to
' SP_Podg_OdjavaNaKarticki and walks the returned rows. StaviOdjava takes one run of consecutive
' rows that share unit, customer and object codes and turns each row into an item. SrediStavki
' then fills in each item's name, tariff and price before the order is saved. StaviOdjava advances
' the shared row index through ByRef, and that is what moves the outer loop forward.
Imports System.Data.SqlClient
Public Class ObrAvtomOdjava

  ''' <summary>
  ''' Order type code written to every generated order and echoed in the final summary message.
  ''' </summary>
  Dim FixTipNarAvt As String = "98"

  Public Sub New(ByVal AktMoznost As String)
    MyBase.New("", AktMoznost)
    InitializeComponent()

  End Sub


  Protected Overrides Function ImeObrabotka() As String
    Return "AVTOMATSKA ODJAVA NA KARTICI SO SERISKI BROEVI"
  End Function


  Protected Overrides Function ImaDodOpc() As Boolean
    Return False
  End Function

  Dim GreskaProv As New ErrorProvider
  Dim lblOrgEd As New Label
  Dim lblImeOrgEd As New Label
  Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)
  Dim lblGOrgEd As New Label
  Dim lblGImeOrgEd As New Label
  Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)

  Dim lblDatNovi As New Label
  Dim txtDatNoviOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
  Dim txtDatNoviDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
  Dim lblDatOdj As New Label
  Dim txtDatOdjOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
  Dim txtDatOdjDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)


  Protected Overrides Sub NacrtajEkran()
    GreskaProv.ContainerControl() = Me
    OpstiPodatociForma("meni-promcena", 380, fontTekNum, 9, 880)
    SetirajParamForma(TekProm.TipoviMaski.Sredna)

    NovContainer(pnlLev)
    NovBezGroup()
    NadoluTekMe(0.7)
    DodPoleMe("p-novifakt", 8, lblDatNovi, txtDatNoviOd)
    DodPoleMeDesnoTxt(1, 8, lblDatNovi, txtDatNoviDo)
    DodPoleMe("p-odjfakt", 8, lblDatOdj, txtDatOdjOd)
    DodPoleMeDesnoTxt(1, 8, lblDatOdj, txtDatOdjDo)

    DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
    DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

    ZavrsiNovBezGroup()

    NovContainer(pnlDesen)
    DefContainer()
  End Sub


  Protected Overrides Sub DrugoLoad()
    ActiveControl = txtDatNoviOd
    ' Both start dates default to PrvDatumGod of the current time; the end dates are not set here.
    txtDatNoviOd.Value = PrvDatumGod(Now)
    txtDatOdjOd.Value = PrvDatumGod(Now)
    TekstPoraki.Height = 50
  End Sub

  Protected Overrides Function TocnaVisina() As Integer
    Return 620
  End Function

  Protected Overrides Sub NaknPoPotv()
    ActiveControl = txtDatNoviOd
  End Sub

  Protected Overrides Function DefMeniLevo() As String()
    Dim vStavki(7) As String
    vStavki(0) = ""
    vStavki(1) = "a-izv_prom_ceni"
    vStavki(2) = "a-katart"
    vStavki(3) = "a-pregart"
    vStavki(4) = "a-kartart"
    vStavki(5) = "a-tekzal"
    vStavki(6) = "a-ispfakt"
    vStavki(7) = "a-kalk"
    Return vStavki
  End Function

  ''' <summary>
  ''' Unit and unit group exclude each other: a non-blank entry in one clears the other, so normally
  ''' only one filter reaches the procedure.
  ''' </summary>
  Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
    If txtOrgEd.Text.Trim <> "" Then
      txtGOrgEd.Text = ""
    End If
  End Sub

  Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
    If txtGOrgEd.Text.Trim <> "" Then
      txtOrgEd.Text = ""
    End If
  End Sub

  Protected Overrides Sub IzvrsiObrabotka()
    Dim vKoiOe As String
    Dim vSifraOe As String

    vKoiOe = txtGOrgEd.Text.Trim
    vSifraOe = txtOrgEd.Text.Trim

    ' With neither filter filled, nothing runs and Por shows the message keyed VnOrgEd.
    If vKoiOe = "" AndAlso vSifraOe = "" Then
      Por("VnOrgEd")
      Exit Sub
    End If


    Dim KOdjavaNar As New SqlCommand
    Dim DaGi_Zema_Samite As New SqlDataAdapter
    Dim daDrugaDataTabela As New DataSet

    Dim WTabela As DataTable
    Dim wRedica As Integer
    Dim wTekRed As Integer
    Dim wTekBroj As Integer

    Try
      With KOdjavaNar
        .Connection = cn
        ' Gives the procedure up to 1200 seconds before the command times out.
        .CommandTimeout = 1200
        .CommandType = CommandType.StoredProcedure
        .CommandText = "SP_Podg_OdjavaNaKarticki"
        .Parameters.Clear()
        ' Blank codes are sent as DBNull rather than empty strings, so the procedure receives the
        ' filter as unset.
        If vSifraOe = "" Then
          .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Sifra_Oe", vSifraOe))
        End If
        If vKoiOe = "" Then
          .Parameters.Add(New SqlParameter("@Koi_Oe", DBNull.Value))
        Else
          .Parameters.Add(New SqlParameter("@Koi_Oe", vKoiOe))
        End If
        .Parameters.Add(New SqlParameter("@Datum_Od_Novi", txtDatNoviOd.Value))
        .Parameters.Add(New SqlParameter("@Datum_Do_Novi", txtDatNoviDo.Value))
        .Parameters.Add(New SqlParameter("@Datum_Od_Odjava", txtDatOdjOd.Value))
        .Parameters.Add(New SqlParameter("@Datum_Do_Odjava", txtDatOdjDo.Value))
        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue
        DaGi_Zema_Samite.SelectCommand = KOdjavaNar
        DaGi_Zema_Samite.Fill(daDrugaDataTabela)
      End With

      ' Only the first result set is used.
      WTabela = daDrugaDataTabela.Tables(0)
      wRedica = WTabela.Rows.Count
      wTekRed = 0
      wTekBroj = 0
      ' There is no increment here. Each StaviOdjava call moves wTekRed past the rows it consumed,
      ' and it always takes at least its first row, so the loop cannot stall.
      Do While wTekRed <= wRedica - 1

        ' This counts successful saves only. StaviOdjava returns False when SrediStavki or
        ' Zacuvaj fails.
        If StaviOdjava(WTabela, wTekRed, wRedica) Then
          wTekBroj += 1
        End If

      Loop

      ' Reports the type code and the number of orders saved; groups whose items could not be
      ' completed or whose save failed are not counted.
      MsgBox("Vneseni odjavi tip " & FixTipNarAvt & " " & wTekBroj.ToString)

    Catch ex As Exception
      ' Any exception, whether from the procedure or from saving, stops processing of the
      ' remaining groups.
      MsgBox(ex.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Builds and saves one order from the rows starting at wTek. It stops at the first row whose
  ''' unit, customer or object code differs from the first row's, and leaves wTek on that row for
  ''' the next call. Returns True only when the items were completed and Zacuvaj succeeded.
  ''' </summary>
  Private Function StaviOdjava(ByVal wTabela As DataTable, ByRef wTek As Integer, ByVal wKolku As Integer) As Boolean
    Dim wDaGiZacuvalZapisot As Boolean

    Dim NovaNar As New BazaNaracki
    Dim wGreski As Greski
    Dim wSledBroj As String

    Const wExportMax As Integer = 100
    Const wExportPom As Integer = 50
    Dim wIzlStavki() As StaNaracki
    Dim wBrojac As Integer
    Dim wBrojacMax As Integer
    Dim wVkKolicina As Decimal
    Dim wTekRed As DataRow
    Dim wDaGiZemaVoPorackata As Boolean
    Dim wTekSerBrOd As String
    Dim wTekSerBrDo As String
    Dim wTekSifArt As String

    ' newMinSei marks the group's first row, whose codes become the keys that every later row is
    ' compared against.
    Dim newMinSei As Boolean = True
    wBrojac = -1
    wBrojacMax = wExportMax
    ' The item buffer starts with 100 slots and grows by 50 whenever the counter reaches the
    ' current limit.
    ReDim wIzlStavki(wBrojacMax - 1)

    wDaGiZemaVoPorackata = False
    wDaGiZacuvalZapisot = False
    Dim wSifOe, wSifKup, wSifObj As String
    Do While wTek <= wKolku - 1
      wTekRed = wTabela.Rows(wTek)
      If newMinSei Then
        newMinSei = False
        wSifKup = Konv.ObjVoStr(wTekRed("Sifra_Kup")).Trim
        wSifObj = Konv.ObjVoStr(wTekRed("Sifra_Obj")).Trim
        wSifOe = Konv.ObjVoStr(wTekRed("Sifra_oe")).Trim
      Else
        ' Only consecutive rows are merged, so rows for the same customer that are separated by
        ' another group produce separate orders.
        If wSifOe <> Konv.ObjVoStr(wTekRed("Sifra_Oe")).Trim OrElse
               wSifKup <> Konv.ObjVoStr(wTekRed("Sifra_Kup")).Trim OrElse
               wSifObj <> Konv.ObjVoStr(wTekRed("Sifra_Obj")).Trim Then
          Exit Do
        End If
      End If
      wDaGiZemaVoPorackata = True
      wTekSerBrOd = wTekRed("SeriskiBrOd").ToString
      wTekSerBrDo = wTekRed("SeriskiBrDo").ToString
      wTekSifArt = Konv.ObjVoStr(wTekRed("Sifra_Art")).Trim
      ' Quantity is the inclusive size of the serial range; for example, from 101 to 150 gives 150
      ' - 101 + 1 = 50.
      wVkKolicina = Konv.ObjVoDec(wTekSerBrDo) - Konv.ObjVoDec(wTekSerBrOd) + 1
      If wDaGiZemaVoPorackata Then
        wBrojac += 1
        If wBrojac >= wBrojacMax Then
          wBrojacMax += wExportPom
          ReDim Preserve wIzlStavki(wBrojacMax)
        End If
        With wIzlStavki(wBrojac)
          .STSifra_Art = wTekSifArt
          .STKolic = wVkKolicina
          ' Each serial bound is left-padded with zeros to 10 characters, so 101 and 150 become
          ' OznSerBrStav followed by 0000000101-0000000150.
          .STKontrSer = BazaDokr.OznSerBrStav & UnvStr.LevoPopolni(wTekSerBrOd, 10, "0"c) & "-" & UnvStr.LevoPopolni(wTekSerBrDo, 10, "0"c)
        End With
      End If
      wTek += 1
    Loop

    ' Trims the buffer to exactly wBrojac + 1 items, dropping unused slots.
    ReDim Preserve wIzlStavki(wBrojac)


    With NovaNar
      .Odnovo()
      .ForsNov = True

      .Sifra_oe = wSifOe
      .Sifra_Nar = FixTipNarAvt
      ' SledenBroj is called only after the unit and type code have been set on the order.
      wSledBroj = .SledenBroj()
      .Broj_Nar = wSledBroj
      ' The document date is the end of the new-cards range.
      .Datum_dok = txtDatNoviDo.Value

      .Identif_Br = ""
      .Sifra_Kup = wSifKup
      .Sifra_Obj = wSifObj

      .Uces = 0
      .Rok = 0
      .Sifra_Pat = ""
      .DanDokCena = "D"
      .DanMagCena = "D"
      .CenaIznos = ""

      ' If any item cannot be completed, nothing is saved and the function returns False.
      If SrediStavki(wIzlStavki, .Sifra_oe) Then
        .Stavki = wIzlStavki
        .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
        wDaGiZacuvalZapisot = .Zacuvaj(wGreski)
      End If

    End With
    Return wDaGiZacuvalZapisot

  End Function

  ''' <summary>
  ''' Completes each item in place; the array is a reference type, so the changes reach the caller's
  ''' array. Returns False at the first article or tariff that cannot be loaded, and items processed
  ''' before that point keep their changes.
  ''' </summary>
  Private Shared Function SrediStavki(ByVal Stavki() As StaNaracki, ByVal wSifOe As String) As Boolean
    Dim vPCGolemoE As Decimal
    Dim vSifraTar As String
    Dim wProcOsn As Decimal
    Dim wR As Integer
    Dim wImeArt As String
    Dim wSveCak As Boolean

    Dim TekProizv As String

    wSveCak = True

    With Stavki

      For wR = 0 To UBound(Stavki)

        ' When NajdiCeniITar fails, the name and tariff come from the article record, the base
        ' rate comes from the tariff record, and the price is set to zero.
        If Not NajdiCeniITar(wSifOe, Stavki(wR).STSifra_Art, vPCGolemoE, vSifraTar, wProcOsn, wImeArt, TekProizv, "") Then

          Dim wArt As New BazaArtikl
          Dim gr As Greski
          If Not wArt.Podigni(Stavki(wR).STSifra_Art, PodigniOpcii.Postoecki, gr) Then
            wSveCak = False
            Exit For
          End If

          wImeArt = wArt.ImeArt
          vSifraTar = wArt.Sifra_Tar

          vPCGolemoE = 0

          Dim wTar As New BazaTarifi
          If Not wTar.Podigni(vSifraTar, PodigniOpcii.Postoecki, gr) Then
            wSveCak = False
            Exit For
          End If
          wProcOsn = wTar.ProcOsn

        End If

        Stavki(wR).STImeArt = wImeArt
        ' Line numbers are 1-based and follow array order.
        Stavki(wR).STRBr = wR + 1
        Stavki(wR).STPTar = vSifraTar
        Stavki(wR).STPOsn = wProcOsn
        Stavki(wR).STPOsnPren = Stavki(wR).STPOsn
        Stavki(wR).STDokCena = vPCGolemoE
        Stavki(wR).STMagCena = vPCGolemoE
        Stavki(wR).STUces = 0
        Stavki(wR).STDanDokCena = "D"
        Stavki(wR).STDanMagCena = "D"
        Stavki(wR).STCenaIznos = "N"
        Stavki(wR).STImeMat = ""
        Stavki(wR).STEdMera = ""
        Stavki(wR).STNarIdOdNar = 0
        Stavki(wR).STKutijaBr = ""
        Stavki(wR).STLokacija = ""
        Stavki(wR).STPaketi = 0

      Next


    End With

    Return wSveCak

  End Function

End Class
