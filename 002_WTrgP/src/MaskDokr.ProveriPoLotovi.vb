' Pre-confirmation checks for a document form: stock sufficiency, zero or negative prices,
' already-posted documents, packaging and distribution dialogs, plus a leveling print. The
' instance checks walk MojDokr's items, report through Msg or MessageBox, and return False to
' stop. The shared ProveriPoLotovi sums item quantities per article and reads lot-based quantities
' from a stored procedure. When no lot rows exist it can generate default lot lines; otherwise the
' two sets must match exactly.
Imports System.Data.SqlClient

Imports WTrgP.UtilsIzvestai

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports WTrgP.BazaMagStavr
Imports WTrgP.DataSetMalDokr

Partial Public Class MaskDokr
Inherits MaskOpst

''' <summary>
''' Returns False at the first material item whose quantity exceeds the stock UnvMater.NajdiZal
''' reports for MojDokr's unit. Service lines ("U") and blank article codes are skipped. The
''' 0.000001 tolerance absorbs Double rounding: quantity 5.0000005 against stock 5 passes, because
''' 5.0000005 is not above 5.000001.
''' </summary>
Private Function ProvNegZal() As Boolean
Dim I As Integer
Dim WSif As String = ""
Dim WZaliha As Decimal = 0
Try
  If MojDokr.Stavki Is Nothing Then Return True
  For I = 0 To UBound(MojDokr.Stavki)
    WSif = MojDokr.Stavki(I).STSifra_Art.Trim
    If WSif = "" Then Continue For
    If MojDokr.Stavki(I).STSMatUsl = "U" Then Continue For
    WZaliha = UnvMater.NajdiZal(MojDokr.Sifra_oe, WSif)
    If Convert.ToDouble(MojDokr.Stavki(I).STKolic) > Convert.ToDouble(WZaliha) + 0.000001 Then
      Beep()
      Msg.Kazi("nedovolna-zaliha", " Art. " & WSif & " " & MojDokr.Stavki(I).STImeArt)
      Return False
    End If
  Next
Catch ex As Exception
  ' Any exception counts as a failed check, so confirmation cannot continue.
  MessageBox.Show(ex.Message)
  Return False
End Try
Return True
End Function

''' <summary>
''' When MozeC0Izlez is "Z", the first item priced at zero or below blocks outright. Otherwise the
''' user is asked per item, and a refusal stops the check. Unlike ProvNegZal, service lines are not
''' skipped here.
''' </summary>
Private Function ProvC0Izl() As Boolean
Dim I As Integer
Dim WSif As String = ""
Try
  If MojDokr.Stavki Is Nothing Then Return True
  For I = 0 To UBound(MojDokr.Stavki)
    WSif = MojDokr.Stavki(I).STSifra_Art.Trim
    If WSif = "" Then Continue For
    If MojDokr.Stavki(I).STDokCena <= 0 Then
      If MozeC0Izlez = "Z" Then
        Msg.Kazi("nema-cena", " Art. " & WSif & " " & MojDokr.Stavki(I).STImeArt)
        Return False
      Else
        If Not Msg.Norrelor("nema-cena",
                        " Art. " & WSif & " " & MojDokr.Stavki(I).STImeArt,
                        DaNe.Ne, True) Then Return False
      End If
    End If
  Next
Catch ex As Exception
  MessageBox.Show(ex.Message)
  Return False
End Try
Return True
End Function

''' <summary>
''' Same logic as ProvC0Izl, but governed by MozeC0Vlez instead of MozeC0Izlez.
''' </summary>
Private Function ProvC0Vl() As Boolean
Dim I As Integer
Dim WSif As String = ""
Try
  If MojDokr.Stavki Is Nothing Then Return True
  For I = 0 To UBound(MojDokr.Stavki)
    WSif = MojDokr.Stavki(I).STSifra_Art.Trim
    If WSif = "" Then Continue For
    If MojDokr.Stavki(I).STDokCena <= 0 Then
      If MozeC0Vlez = "Z" Then
        Msg.Kazi("nema-cena", " Art. " & WSif & " " & MojDokr.Stavki(I).STImeArt)
        Return False
      Else
        If Not Msg.Norrelor("nema-cena",
                        " Art. " & WSif & " " & MojDokr.Stavki(I).STImeArt,
                        DaNe.Ne, True) Then Return False
      End If
    End If
  Next
Catch ex As Exception
  MessageBox.Show(ex.Message)
  Return False
End Try
Return True
End Function

''' <summary>
''' Returns True without checking when wOrgEdMoraLotovi is blank or the document's unit is not in
''' wacOrgEdMoraLotovi.
''' </summary>
Public Shared Function ProveriPoLotovi(wOrgEdMoraLotovi As String,
                                       wacOrgEdMoraLotovi As String(),
                                       wMojDokr As BazaDokr,
                                       wacTipDGenMagStavr() As String) As Boolean
If wOrgEdMoraLotovi.Trim = "" Then Return True
If Array.IndexOf(wacOrgEdMoraLotovi, wMojDokr.Sifra_oe) < 0 Then Return True
Dim I, J As Integer
' acSvalTab grows in blocks of 50 slots while rows are read, then is trimmed to the used count.
Dim I_svalTab As Integer = 50
Dim dr As SqlDataReader
Dim Sqlc As New SqlCommand
Dim acSvalTab(I_svalTab) As Stavr
Dim iSvalTab As Integer = -1
Dim bNajden As Boolean
Dim WSif_Art As String
' Starts with no elements (upper bound -1), so the search loop below does nothing for the first
' article.
Dim acSitStvTab(-1) As Stavr
Dim iSitStvTab As Integer = -1
Dim WKol As Decimal
Dim WDatum As String
Dim WLokac As String
Try

  If Not (wMojDokr.Stavki Is Nothing) Then
    For I = 0 To UBound(wMojDokr.Stavki)
      If wMojDokr.Stavki(I).STSifra_Art.Trim = "" Then Continue For
      If wMojDokr.Stavki(I).STSMatUsl = "U" Then Continue For
      bNajden = False
      ' When the article is not found, an entry is appended and J is pointed at it, so the
      ' addition below always lands in the right slot. Items A 2, B 1, A 3 give A 5, B 1.
      For J = 0 To UBound(acSitStvTab)
        If acSitStvTab(J).STSifra_Art.Trim = wMojDokr.Stavki(I).STSifra_Art.Trim Then
          bNajden = True
          Exit For
        End If
      Next
      If bNajden = False Then
        iSitStvTab = iSitStvTab + 1
        ReDim Preserve acSitStvTab(iSitStvTab)
        acSitStvTab(iSitStvTab).STSifra_Art = wMojDokr.Stavki(I).STSifra_Art
        acSitStvTab(iSitStvTab).STKolic = 0
        J = iSitStvTab
      End If
      acSitStvTab(J).STKolic = acSitStvTab(J).STKolic + wMojDokr.Stavki(I).STKolic
    Next
  End If

  ' Each row of sp_DajZbStavOdMagStavr for this DokrID gives an article and a quantity. Kolic is
  ' taken as an absolute value, so its sign does not matter in the comparison.
  With Sqlc
    .Connection = cn
    .CommandType = CommandType.StoredProcedure
    .CommandText = "sp_DajZbStavOdMagStavr"
    .Parameters.Clear()
    .Parameters.Add(New SqlParameter("@DokrID", wMojDokr.DokrID))
    dr = .ExecuteReader
  End With
  With dr
    Do While .Read
      WKol = Math.Abs(Convert.ToDecimal(.Item("Kolic")))
      WSif_Art = Convert.ToString(.Item("Sifra_Art"))
      iSvalTab = iSvalTab + 1
      If iSvalTab > I_svalTab Then
        I_svalTab += 50
        ReDim Preserve acSvalTab(I_svalTab)
      End If
      With acSvalTab(iSvalTab)
        .STSifra_Art = WSif_Art
        .STKolic = WKol
      End With
    Loop
    .Close()
  End With
  'Prekini podolu
  ReDim Preserve acSvalTab(iSvalTab)

  ' With no lot rows and a non-empty wacTipDGenMagStavr, lot lines are generated instead of
  ' reporting a mismatch. Otherwise the comparison below runs, and it fails on the first summed
  ' article.
  If iSvalTab = -1 Then
    If Not (wacTipDGenMagStavr Is Nothing) Then
      If 0 <= UBound(wacTipDGenMagStavr) Then
        WLokac = ""
        ' The default lot date is the two-digit year followed by "0101".
        WDatum = wMojDokr.Datum_dok.Year.ToString.Substring(2, 2) & "0101"
        If TekParam.WHMNov10 = True Then
          ' With WHMNov10, the full year, month and day of the document date are used. A location
          ' is then required, taken from WHM_1Lok first and then WHM_DefLok; without one the check
          ' fails.
          WDatum = wMojDokr.Datum_dok.Year.ToString.Substring(2, 2) &
                   wMojDokr.Datum_dok.Month.ToString.PadLeft(2, "0"c) &
                   wMojDokr.Datum_dok.Day.ToString.PadLeft(2, "0"c)
          If wMojDokr.WHM_1Lok <> "" Then
            WLokac = wMojDokr.WHM_1Lok.Trim
          ElseIf wMojDokr.WHM_DefLok <> "" Then
            WLokac = wMojDokr.WHM_DefLok.Trim
          End If
          If WLokac = "" Then
            Msg.Por("nedef-deflok")
            Return False
          End If
        End If
        '******* Potoa gi dvete tabeli ia rasporedeni direktno ovde *******

        Dim acSituaStvTab(UBound(acSitStvTab)) As Stavr
        Dim bacMagStavrStavki(UBound(acSitStvTab)) As MagStavrStav
        Array.Copy(acSitStvTab, acSituaStvTab, UBound(acSitStvTab) + 1)

        For I = 0 To UBound(acSituaStvTab)
          If TekParam.WHMNov10 = True Then
            ' Each summed article becomes one warehouse line numbered from 1. Its lot is "V" plus
            ' WDatum, and WDatum also serves as RokRed.
            bacMagStavrStavki(I).STRbr = I + 1
            bacMagStavrStavki(I).Sifra_Art = acSitStvTab(I).STSifra_Art
            bacMagStavrStavki(I).STVlIzl = wMojDokr.VlIzl
            bacMagStavrStavki(I).Kolic = acSitStvTab(I).STKolic
            bacMagStavrStavki(I).Paketi = 0
            bacMagStavrStavki(I).SpecOzn = ""
            bacMagStavrStavki(I).LotBr = "V" & WDatum
            bacMagStavrStavki(I).Lokacija = WLokac
            bacMagStavrStavki(I).SifraKatPak = ""
            bacMagStavrStavki(I).SifraKatStatus = "1"
            bacMagStavrStavki(I).RokRed = WDatum
            bacMagStavrStavki(I).WHMSys = "D"
            bacMagStavrStavki(I).LokacPrima = ""
            bacMagStavrStavki(I).Sifra_Oe_WHM = Konv.TxtVoInt(wMojDokr.Sifra_oe)
          Else
            ' On the older path only the lot tag is stored, in STTros of the copied table, for
            ' UnvPostaviLotovi to use.
            acSituaStvTab(I).STTros = "V" & WDatum
          End If
        Next
        ' The generated lines are attached to the document, and DokrAzMagStavr is set to "D".
        If TekParam.WHMNov10 = True Then
          wMojDokr.DokrMagStavr = bacMagStavrStavki
        Else
          wMojDokr.DokrMagStavr = BazaMagStavr.UnvPostaviLotovi(wMojDokr.VlIzl, wMojDokr.Datum_dok, acSituaStvTab, True, "")
        End If
        'END RasporediLotovi
        wMojDokr.DokrAzMagStavr = "D"
        Return True
      End If
    End If
  End If
  ' Two-way match: each summed article must appear in the lot data with an equal quantity, and
  ' each lot article must appear among the items. Codes are compared untrimmed here, unlike the
  ' summation above.
  For I = 0 To UBound(acSitStvTab)
    bNajden = False
    For J = 0 To UBound(acSvalTab)
      If acSitStvTab(I).STSifra_Art = acSvalTab(J).STSifra_Art Then
        bNajden = True
        If acSitStvTab(I).STKolic <> acSvalTab(J).STKolic Then
          MessageBox.Show("Artiklot " & acSitStvTab(I).STSifra_Art &
                         " ima kolicina " & acSitStvTab(I).STKolic.ToString &
                         ", a po vo dok.po lotovi ima kol." &
                         acSvalTab(J).STKolic.ToString)
          Return False
        End If
      End If
    Next
    If bNajden = False Then
      MessageBox.Show("Artiklot " & acSitStvTab(I).STSifra_Art &
                      " voopsto ne e vnesen vo dok. po lotovi")
      Return False
    End If
  Next
  For J = 0 To UBound(acSvalTab)
    bNajden = False
    For I = 0 To UBound(acSitStvTab)
      If acSvalTab(J).STSifra_Art = acSitStvTab(I).STSifra_Art Then
        bNajden = True
      End If
    Next
    If bNajden = False Then
      MessageBox.Show("Artiklot " & acSvalTab(J).STSifra_Art &
                      " voopsto ne e vnesen vo materijalniov dok.")
      Return False
    End If
  Next
Catch ex As Exception
  MessageBox.Show(ex.Message)
  Return False
End Try
Return True
End Function

''' <summary>
''' Blocks confirmation when ProvAzDokr is not "N", the document came from the database, and
''' KnizenLiEDok reports True for it. The same applies, when Sifra_Za is "3", to its PrimaDokrID
''' document.
''' </summary>
Private Function ProveriMozeLiPotvrdaZaradiProknizenDok() As Boolean
If ProvAzDokr <> "N" AndAlso
  MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
  If (UnvMater.KnizenLiEDok(MojDokr.DokrID) = True) OrElse
    ((MojDokr.Sifra_Za = "3") AndAlso
     (UnvMater.KnizenLiEDok(MojDokr.PrimaDokrID) = True)) Then
    Msg.Kazi("prokn-dok")
    Return False
  End If
End If
Return True
End Function

''' <summary>
''' Preselects the dialog option. With no packaging lines, a negative Znak gives VnesiNanovo and any
''' other gives CelosnoZameneta; with existing lines, IspravkaVneseno. The user's chosen action then
''' drives MatStavki, and PotvrdiVneseno changes nothing.
''' </summary>
Private Function NorrelorSrediAmb() As Boolean
Dim WPO As NorrelorOpcAmb
Dim WOI As NorrelorOpcAmb.OpciiPotvrdaAmbalaza
If (MatStavki.bacAmbStavki Is Nothing) OrElse
   (UBound(MatStavki.bacAmbStavki) < 0) Then
  If MojDokr.Znak < 0 Then
    WOI = NorrelorOpcAmb.OpciiPotvrdaAmbalaza.VnesiNanovo
  Else
    WOI = NorrelorOpcAmb.OpciiPotvrdaAmbalaza.CelosnoZameneta
  End If
Else
  WOI = NorrelorOpcAmb.OpciiPotvrdaAmbalaza.IspravkaVneseno
End If
WPO = New NorrelorOpcAmb("a-qwe", WOI)
WPO.ShowDialog()
' Reset on every call before the chosen MatStavki action receives it.
SepakPecatiDivo = False
Try
With WPO

  If Not .Izbra Then
    Return False
  End If

  Select Case .AkcijaPotv
    Case NorrelorOpcAmb.OpciiPotvrdaAmbalaza.CelosnoZameneta
      MatStavki.CelosnoZamenetaAmb()
    Case NorrelorOpcAmb.OpciiPotvrdaAmbalaza.NemaAmbalaza
      MatStavki.AmbOdPocetok()
    Case NorrelorOpcAmb.OpciiPotvrdaAmbalaza.VnesiNanovo
      If Not MatStavki.VnesiNanovo(SepakPecatiDivo) Then
        ActiveControl = MatStavki.txtSifraArt
        Return False
      End If

    Case NorrelorOpcAmb.OpciiPotvrdaAmbalaza.IspravkaVneseno
      If Not MatStavki.IspravkaVneseno(SepakPecatiDivo) Then
        ActiveControl = MatStavki.txtSifraArt
        Return False
      End If
    Case NorrelorOpcAmb.OpciiPotvrdaAmbalaza.PotvrdiVneseno
  End Select

End With
Finally
  ' Disposes the dialog on every exit, including the early returns.
  WPO.Dispose()
End Try

Return True
End Function

''' <summary>
''' On failure, focus goes back to the article code field so the user can correct the distribution.
''' </summary>
Private Function NorrelorSrediDokRaspr() As Boolean
If MatStavki.VnesiDokRaspr() = False Then
  ActiveControl = MatStavki.txtSifraArt
  NorrelorSrediDokRaspr = False
Else
  NorrelorSrediDokRaspr = True
End If
End Function

''' <summary>
''' Asks how many copies, starting at 1. If the user confirms, KalkNivelacija runs once per copy
''' with "P" and the document's unit, type and number.
''' </summary>
Private Sub PecCistaNivel()
Dim bOdg As Boolean
Dim I2Nivel As Integer = 1
Dim brNalogiNiv As Integer
bOdg = Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", I2Nivel)
If bOdg Then
  For brNalogiNiv = 1 To I2Nivel
    With MojDokr
      IzvEdnost.KalkNivelacija("P", .Sifra_oe, .Sifra_dok, .Broj_dok)
    End With
  Next
End If
End Sub

End Class
