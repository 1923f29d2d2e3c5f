' Builds and opens material reports for IzvMater: a receiving slip and a picking, packing,
' price-formation or order list, each filled by a stored procedure keyed on organizational unit,
' order type and order number. Each report method sets up a SqlCommand on the shared connection cn
' with the standard timeout. It passes that command to a new IzvPreglMater along with the report
' name, title and subtitle, calls PostTekRep and then Startuvaj, and shows the window only for
' output codes "E" or "G". ZalihaTek passes its arguments on to a longer overload and fills the
' extra parameters with defaults.
Option Strict Off
Option Explicit On 

Imports VB = Microsoft.VisualBasic
Imports WTrgP.TrgFunkcii
Imports WTrgP.BazaPlan
Imports WTrgP.Tdmisc
Imports System.Data.SqlClient
Imports WTrgP.SrvTxt

Partial Public Class IzvMater

    Public Shared Sub ReceivingSlip(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
ByVal TipNaracka As String, ByVal BrNaracka As String, ByVal PoOpseg As Boolean)

        Dim Rtm As New SqlClient.SqlCommand
        Dim Izv As IzvPreglMater
        Dim Naslov, Pod, Dopolnitelno As String
        Const NazivIzv = "crRecSlip"
        Const NazivProc = "sp_StavkiPoNaracSlip"
        Const Orient = "P"

        Naslov = "RECEIVING SLIP No "
        Pod = ""
        Dopolnitelno = ""

        ' The test is on untrimmed text. When a key is empty and PoOpseg is True, the method ends
        ' silently with neither a message nor a report, because the report is built only in the
        ' Else branch.
        If SifOrgEd = "" Or TipNaracka = "" Or BrNaracka = "" Then
            If Not PoOpseg Then
                Call Msg.Por("MoraOrgSifBrDok")
                Exit Sub
            End If
        Else
            With Rtm
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = NazivProc
                .Parameters.Clear()
                ' Convert.ToInt16 fails on non-numeric text and on values above 32767, so an order
                ' type of "40000" raises an exception here. The order number is converted to Int32
                ' and has a wider range.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", Convert.ToInt16(TipNaracka)))
                .Parameters.Add(New SqlParameter("@Broj_Nar", Convert.ToInt32(BrNaracka)))
            End With

            Izv = New IzvPreglMater(NazivIzv, NazivProc, Naslov, Pod, Dopolnitelno)
            Izv.Text = Naslov
            Izv.OutPutNa = EkranPrinter
            Izv.Orientacija = Orient
            Izv.PostTekRep(Rtm)
            Izv.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then Izv.Show()
        End If

    End Sub


    Public Shared Sub PickingList(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
ByVal TipNaracka As String, ByVal BrNaracka As String, ByVal KojPackList As String, _
ByVal AvtoNaracka As DaNe, ByVal SpecTxtRutina As SpecStaviVoTxt)

        Dim Rtm As New SqlClient.SqlCommand
        Dim Izv As IzvPreglMater
        Dim Pod, Dopolnitelno As String
        Dim Greska As Greski
        Dim NazivIzv, NazivProc, Naslov As String
        Dim Orient As String = "P"

        NazivIzv = "crPickList"
        NazivProc = "sp_StavkiPoNaracSoZal"
        Naslov = "PICKING LIST No "
        Pod = ""
        Dopolnitelno = ""

        ' Unlike ReceivingSlip, the values are trimmed here, so a key made only of spaces is
        ' rejected with the "MoraOrgSifBrDok" message.
        If SifOrgEd.Trim = "" Or TipNaracka.Trim = "" Or BrNaracka.Trim = "" Then
            Call Msg.Por("MoraOrgSifBrDok")
            Exit Sub
        End If

        ' KojPackList selects the layout. "C" gives the landscape price-formation report, "P"
        ' gives the packing list, and any other value keeps the picking list.
        If KojPackList = "C" Then
            NazivIzv = "crFormCeni"
            Naslov = "FORMIRANJE NA CENI PO PACKING LIST"
            Orient = "L"
        ElseIf KojPackList = "P" Then
            NazivIzv = "crPackList"
            Naslov = "PACKING LIST No "
        End If

        ' An automatic order overrides the layout and title chosen above, but not the orientation.
        ' For example, AvtoNaracka = Da with KojPackList = "C" prints crNaracAvto in landscape
        ' ("L").
        If AvtoNaracka = DaNe.Da Then
            NazivIzv = "crNaracAvto"
            Naslov = "ORDER LIST No "
        End If

        ' Each subtitle line is added only when its Podigni lookup succeeds, so a failed lookup
        ' just leaves that line out.
        If SifOrgEd <> "" Then
            Dim OE As New BazaOrgEd
            If OE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then Pod = SifOrgEd & " " & OE.ImeOE & vbNewLine
        End If
        If TipNaracka <> "" Then
            Dim Nar As New BazaTipNar
            ' This is appended after the organization line, for example "1 Name", then "3
            ' TypeName", then "br. nara~ka 105" with no trailing newline.
            If Nar.Podigni(TipNaracka, PodigniOpcii.Postoecki, Greska) Then Pod = Pod & TipNaracka & " " & Nar.ImeNar _
             & vbNewLine
        End If
        If BrNaracka <> "" Then Pod = Pod & "br. nara~ka " & BrNaracka

        With Rtm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivProc
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", Convert.ToInt16(TipNaracka)))
            .Parameters.Add(New SqlParameter("@Broj_Nar", Convert.ToInt32(BrNaracka)))
        End With

        Izv = New IzvPreglMater(NazivIzv, NazivProc, Naslov, Pod, Dopolnitelno)
        ' Only PickingList passes a special text routine to the report. ReceivingSlip leaves it
        ' unset.
        Izv.RutinaSpecTxtIzv = SpecTxtRutina
        Izv.Text = Naslov
        Izv.OutPutNa = EkranPrinter
        Izv.Orientacija = Orient
        ' Both methods hand over the parameterized command through PostTekRep before calling
        ' Startuvaj.
        Izv.PostTekRep(Rtm)
        Izv.Startuvaj()
        ' For any other output code the report is started but its form is not shown here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Izv.Show()

    End Sub


    Public Shared Sub ZalihaTek(ByVal EkranPrinter As String _
      , ByVal SifOrgEd As String _
      , ByVal ArtikalOd As String _
      , ByVal ArtikalDo As String _
      , ByVal Grupa As String _
      , ByVal Podgrupa As String _
      , ByVal Lokacija As String _
      , ByVal Komintent As String _
      , ByVal Podreduv As Podreduvanje _
      , ByVal KojaZaliha As KojaZaliha _
      , ByVal Stavki As DaNe _
      , ByVal Danok As DaNe _
      , ByVal Tarifa As String _
      , ByVal Brand As String _
      , ByVal ZbBrand As String _
      , ByVal KFLok As DaNe _
      , ByVal PrikPakuv As DaNe _
      , ByVal PrikTezina As DaNe _
      , ByVal dKojaCena As KojaCena _
      , ByVal Razbij As DaNe _
      , ByVal PrikIskl As DaNe _
      , ByVal PocnuvaSo As DaNe _
      , ByVal KolkuMesta As String _
      , ByVal PrikVredn As DaNe _
      , ByVal Drugo1 As String _
      , ByVal Drugo2 As String _
      , ByVal Drugo3 As String _
      , ByVal Drugo4 As String _
      , ByVal Drugo5 As String _
      , ByVal RekPoEdMera As DaNe _
      , ByVal SiteArt As DaNe _
      , ByVal PrikUL As DaNe _
      , ByVal PrikLok As DaNe _
      , ByVal GrpBy As GrupirajPo _
      , ByVal KolicOd As String _
      , ByVal KolicDo As String _
      , ByVal KDrugo1 As String _
      , ByVal KDrugo2 As String _
      , ByVal KDrugo3 As String _
      , ByVal KDrugo4 As String _
      , ByVal KDrugo5 As String _
      , ByVal PrikAltSifra As DaNe _
      , ByVal RokTraOd As String _
      , ByVal RokTraDo As String _
      , ByVal SifDiv As String _
      , ByVal KDrugo6 As String _
      , ByVal KDrugo7 As String)

        ' The longer overload receives empty strings and Nothing for the extra values it takes
        ' after SifDiv, and Today for both of its date parameters. KDrugo6 and KDrugo7 are passed
        ' as its last two arguments.
        Call ZalihaTek(EkranPrinter, SifOrgEd, ArtikalOd, ArtikalDo, Grupa, Podgrupa _
        , Lokacija, Komintent, Podreduv, KojaZaliha, Stavki, Danok, Tarifa, Brand, ZbBrand _
        , KFLok, PrikPakuv, PrikTezina, dKojaCena, Razbij, PrikIskl, PocnuvaSo, KolkuMesta _
        , PrikVredn, Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, RekPoEdMera, SiteArt, PrikUL _
        , PrikLok, GrpBy, KolicOd, KolicDo, KDrugo1, KDrugo2, KDrugo3, KDrugo4, KDrugo5 _
        , PrikAltSifra, RokTraOd, RokTraDo, SifDiv, "", "", Nothing, "", Today, Today _
        , KDrugo6, KDrugo7)

    End Sub


End Class
