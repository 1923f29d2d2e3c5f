' Holds one order header, keyed by Sifra_Nal and Broj_Nal, together with its stored items
' (BazaGStav) and an editable flat row list (GStavUI). Loading reads the header through the base
' class. PodigniDodatno then creates one item per GStId. DajStavki expands each item into one row,
' or into one row per link, and sorts the rows. Assigning StavkiUI runs PopolniMojGStav, which
' writes rows marked "P" back into the items, adjusts their running totals and creates or updates
' links (GStavVrski) and BazaFinDok documents, with a document type picked from the debit/credit
' side. MojGStav and MojGStavUI are shared by all of these steps. The code must be set before the
' number, because setting Sifra_Nal clears Broj_Nal.
Option Strict On
Imports System.Data.SqlClient

Public Class BazaGKNal
    Inherits BazaOpstObj


#Region " Staticki "
    ''' <summary>
    ''' Eight shared document-type codes, read from TekParam when the class is first used.
    ''' OdrediTipDok and OdrediTipDokSporedStrana return one of them, and AzFinDok compares against
    ''' them to choose which serial counter to advance.
    ''' </summary>
    Public Shared TDFakKup As String = TekParam.TipFkup
    Public Shared TDFakDob As String = TekParam.TipFdob
    Public Shared TDUplKup As String = TekParam.TipUkup
    Public Shared TDUplDob As String = TekParam.TipUdob

    ''' <summary>
    ''' Foreign-currency counterparts of the four codes above, chosen when the item's DaliDev is
    ''' "D".
    ''' </summary>
    Public Shared TDDevFakKup As String = TekParam.TipDevFkup
    Public Shared TDDevFakDob As String = TekParam.TipDevFdob
    Public Shared TDDevUplKup As String = TekParam.TipDevUkup
    Public Shared TDDevUplDob As String = TekParam.TipDevUdob

#End Region

#Region " Interno "
    Public Overrides Function InternoIme() As String
        Return "GKNal"
    End Function
    ''' <summary>
    ''' Clears only the two key fields; DrugoReset clears everything else.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Nal = ""
        bBrNal = ""
    End Sub
    ''' <summary>
    ''' The flag defaults "D", "N", "N" match the fallback in ZemiParamOdTipNal, so a header whose
    ''' type cannot be loaded behaves like a freshly reset one.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bStsKniz = ""
        bDatNal = Today
        bBrojRek = 0
        bMoraSubAn = "D"
        bNorrelorDanok = "N"
        bNorrelorDanokDev = "N"

        ' Counters start at -1 so the first increment in AzFinDok yields 0. The first new document
        ' of a type then gets SledenBroj() + 0, the second SledenBroj() + 1, and so on.
        SlBrFakKup = -1
        SlBrFakDob = -1
        SlBrUplKup = -1
        SlBrUplDob = -1
        SlBrDevFakKup = -1
        SlBrDevFakDob = -1
        SlBrDevUplKup = -1
        SlBrDevUplDob = -1

        ' Drops both item arrays so a later load or UI assignment starts from nothing.
        BrisiPodObjekti()
    End Sub
    Public Sub BrisiPodObjekti()
        MojGStav = Nothing
        MojGStavUI = Nothing
    End Sub
    Protected Overrides Sub DodatnoRaise()

    End Sub
    ''' <summary>
    ''' SebePodigni True takes the key from the b-fields, which the property setters fill. False
    ''' takes it from pSifra_Nal/pBrNal, which the public Podigni overload fills. Both convert
    ''' Sifra_Nal with Convert.ToInt16, so non-numeric or out-of-range text throws.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "SP_PodigniNalozi"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Inserts and updates both go to a procedure with no parameters, so none of the header's own
    ''' fields are sent from here.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"   ' nema sp NalGK
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"   ' nema sp NalGK
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Deletion also uses the parameterless procedure and sends no key.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            '    NE MORE DA SE IZMENI. Ako treba nesto da se izmeni , da se brise stariot zapis i da napravi nov
        End With

    End Sub
    ''' <summary>
    ''' Convert.ToInt16 throws on text that is not a whole number, so KompletenKluc should pass
    ''' before this runs.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt16(bSifra_Nal)))
            .Parameters.Add(New SqlParameter("@Broj_Nal", bBrNal))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt16(pSifra_Nal)))
            .Parameters.Add(New SqlParameter("@Broj_Nal", pBrNal))
        End With
    End Sub
    ''' <summary>
    ''' Only sets the text and parameters and then executes right away. The caller must already have
    ''' set Connection and CommandType on MojCmd.
    ''' </summary>
    Private Sub IscistiVrzani(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .CommandText = "sp_Brisi_VrzaniGst_0"
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
    End Sub
    ''' <summary>
    ''' Collects the GStId values first and closes the reader, and only then creates the items, so
    ''' no second command runs while the reader is open. Errors are shown in a message box and not
    ''' rethrown.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim MojCmd As New SqlCommand
        Dim SqlRead1 As SqlDataReader
        Dim NovLen As Integer
        Dim Kolku As Integer
        Dim kIn As Integer
        Dim StId() As Integer
        Dim TekGStav As BazaGStav

        ' Kolku is the index of the last stored id, so after the loop the row count is Kolku + 1.
        Kolku = -1

        Try
            MojGStav = Nothing
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniSiteGStavOdGkNal"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                SqlRead1 = .ExecuteReader()
                ' ReDim StId(40) gives 41 slots (0 to 40). The 42nd row makes Kolku 41 > 40, so
                ' the upper bound grows to 80.
                NovLen = 40
                ReDim StId(NovLen)
                With SqlRead1
                    Do While .Read()
                        Kolku += 1
                        If Kolku > NovLen Then
                            NovLen += 40
                            ReDim Preserve StId(NovLen)
                        End If
                        StId(Kolku) = Convert.ToInt32(.Item("GStId"))
                    Loop
                    .Close()
                End With
            End With

            ' Trims the buffer to the exact count. For example, 3 rows leave Kolku = 2, which
            ' becomes ReDim Preserve StId(2).
            NovLen = Kolku
            ' With no rows this exits before DajStavki. DajStavki calls UBound(MojGStav), which
            ' would throw on Nothing.
            If NovLen < 0 Then
                StId = Nothing
                Exit Sub
            End If
            ReDim Preserve StId(NovLen)
            For kIn = 0 To NovLen

                ' DodajNovGstav appends, so MojGStav keeps the reader's row order, and StId(kIn)
                ' lands at index kIn.
                TekGStav = DodajNovGstav()
                TekGStav.GStID = StId(kIn)

            Next
            DajStavki()
        Catch rEx As Exception
            Dim result As Boolean = False
            MessageBox.Show(rEx.GetBaseException.ToString & " " & rEx.Message)
            ' SqlRead1 is still Nothing if ExecuteReader itself failed, so the close is guarded.
            If Not SqlRead1 Is Nothing AndAlso Not SqlRead1.IsClosed Then SqlRead1.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Copies the three per-type flags from BazaTipNal loaded by bSifra_Nal. If that load fails, it
    ''' falls back to the same defaults DrugoReset uses.
    ''' </summary>
    Private Sub ZemiParamOdTipNal()
        Dim MojaTipNalBaza As New BazaTipNal
        Dim NasaGreska As Greski

        If MojaTipNalBaza.Podigni(bSifra_Nal, PodigniOpcii.Postoecki, NasaGreska) Then
            bMoraSubAn = MojaTipNalBaza.MoraSubAn
            bNorrelorDanok = MojaTipNalBaza.NorrelorDanok
            bNorrelorDanokDev = MojaTipNalBaza.NorrelorDanokDev
        Else
            bMoraSubAn = "D"
            bNorrelorDanok = "N"
            bNorrelorDanokDev = "N"
        End If
    End Sub
    ''' <summary>
    ''' Items with a blank Kto_Anal are skipped. An item with OdKade "S", or with no links, gives
    ''' one row built from its own amounts. Any other item gives one row per StavkiAvt entry.
    ''' Example: items A ("S"), B (3 links) and C (blank account) give 4 rows.
    ''' </summary>
    Private Sub DajStavki()
        MojGStavUI = Nothing
        Dim NovLen As Integer
        Dim t As Integer
        Dim tv As Integer
        Dim kbv As Integer
        Dim Maks As Integer
        Dim StGstUpd() As GStavUI
        Dim IstoGst() As clGStavUI
        Dim Kol As Integer
        Dim TekOdKade As String

        ' Requires MojGStav to be non-empty; PodigniDodatno only calls this after adding at least
        ' one item.
        Maks = UBound(MojGStav)
        NovLen = Maks
        ' Initial capacity is the item count. It grows by 40 when links push the row count past
        ' it.
        ReDim StGstUpd(NovLen)
        Kol = -1
        For t = 0 To Maks
            If Not MojGStav(t).Kto_Anal.Trim = "" Then
                If MojGStav(t).StavkiAvt Is Nothing Then
                    kbv = -1
                Else
                    kbv = UBound(MojGStav(t).StavkiAvt)
                End If
                TekOdKade = MojGStav(t).OdKade
                If TekOdKade = "S" OrElse kbv < 0 Then
                    Kol += 1
                    If Kol > NovLen Then
                        NovLen += 40
                        ReDim Preserve StGstUpd(NovLen)
                    End If
                    DodajStavUI(StGstUpd(Kol), MojGStav(t), True, -1)
                Else
                    For tv = 0 To kbv
                        Kol += 1
                        If Kol > NovLen Then
                            NovLen += 40
                            ReDim Preserve StGstUpd(NovLen)
                        End If
                        DodajStavUI(StGstUpd(Kol), MojGStav(t), False, tv)
                    Next
                End If
            End If
        Next

        ' With no rows MojGStavUI stays Nothing. ReDim IstoGst(-1) then makes a zero-length array,
        ' so the sort and the copy loop do nothing.
        If Kol < 0 Then
            StGstUpd = Nothing
            MojGStavUI = Nothing
        Else
            ReDim Preserve StGstUpd(Kol)
            ReDim MojGStavUI(Kol)
        End If

        ' Each row is wrapped in clGStavUI so that Array.Sort can use the clGStavUI.PodrPoRbr1
        ' comparer.
        ReDim IstoGst(Kol)
        For t = 0 To Kol
            IstoGst(t) = New clGStavUI
            IstoGst(t).Stavki = StGstUpd(t)
        Next

        System.Array.Sort(IstoGst, clGStavUI.PodrPoRbr1)

        For t = 0 To Kol
            MojGStavUI(t) = IstoGst(t).Stavki
            ' sRbrNalog was left-padded to width 5 in DodajStavUI. Only the sort sees the padded
            ' form; the rows handed out are trimmed again.
            MojGStavUI(t).sRbrNalog = Trim(MojGStavUI(t).sRbrNalog)
        Next
    End Sub
    ''' <summary>
    ''' Sloboden True takes the date, amounts and descriptions from the item itself. False takes
    ''' them from the item's link at TekIndexGstav. The account, OE, grouping keys and status fields
    ''' always come from the item.
    ''' </summary>
    Private Sub DodajStavUI(ByRef GStavUI As GStavUI, ByVal TekGStav As BazaGStav, ByVal Sloboden As Boolean, ByVal TekIndexGstav As Integer)
        GStavUI.sGStID = TekGStav.GStID
        GStavUI.sSifra_OE = TekGStav.Sifra_OE
        GStavUI.sImeOE = ""
        GStavUI.sFDrugo1 = TekGStav.FDrugo1
        GStavUI.sFDrugo2 = TekGStav.FDrugo2
        GStavUI.sFDrugo3 = TekGStav.FDrugo3
        GStavUI.sKto_Anal = TekGStav.Kto_Anal
        GStavUI.sImeKto = ""
        GStavUI.sImeKup = ""
        GStavUI.sSifra_Pat = ""
        If Sloboden Then
            GStavUI.sDatum_Dok = TekGStav.Datum_Dok
            GStavUI.sDolzi = TekGStav.Dolzi
            GStavUI.sPobaruva = TekGStav.Pobaruva
            GStavUI.sDev_Dolzi = TekGStav.Dev_Dolzi
            GStavUI.sDev_Pobaruva = TekGStav.Dev_Pobaruva
            GStavUI.sBazna_Dolzi = TekGStav.Bazna_Dolzi
            GStavUI.sBazna_Pobaruva = TekGStav.Bazna_Pobaruva
            GStavUI.sSifra_Kup = ""
            GStavUI.sBrojDok = ""
            GStavUI.sRok = 0
            GStavUI.sRbrNalog = TekGStav.RbrNalog.ToString.Trim.PadLeft(5)  ' da ima ligovi 
            GStavUI.sAnID = 0
            GStavUI.sOpis = TekGStav.Opis
            GStavUI.sOpis2 = TekGStav.Opis2
            GStavUI.sKurs = TekGStav.Kurs
            GStavUI.sKojaVal = TekGStav.KojaVal
            GStavUI.sSifra_Div = TekGStav.Sifra_Div
        Else
            Dim tekVrska As GStavVrski
            tekVrska = TekGStav.StavkiAvt(TekIndexGstav)
            GStavUI.sDatum_Dok = tekVrska.sDatumDok
            GStavUI.sDolzi = tekVrska.sDolzi
            GStavUI.sPobaruva = tekVrska.sPobaruva
            GStavUI.sDev_Dolzi = tekVrska.sDev_Dolzi
            GStavUI.sDev_Pobaruva = tekVrska.sDev_Pobaruva
            GStavUI.sBazna_Dolzi = tekVrska.sBazna_Dolzi
            GStavUI.sBazna_Pobaruva = tekVrska.sBazna_Pobaruva
            GStavUI.sSifra_Kup = tekVrska.sSifra_Kup
            GStavUI.sImeKup = tekVrska.sImeKup
            GStavUI.sBrojDok = tekVrska.sBrojDok
            GStavUI.sRok = tekVrska.sRok
            GStavUI.sRbrNalog = tekVrska.sRbrNalog.ToString.Trim.PadLeft(5)   ' da ima ligovi
            GStavUI.GFinZatv = tekVrska.GFinZatv
            GStavUI.sAnID = tekVrska.sAnID
            GStavUI.sSifra_Pat = tekVrska.sSifra_Pat
            GStavUI.sDanok1 = tekVrska.sDanok1
            GStavUI.sDanok2 = tekVrska.sDanok2
            GStavUI.sOpis = tekVrska.sOpis
            GStavUI.sOpis2 = ""
            GStavUI.sKurs = tekVrska.sKurs
            GStavUI.sKojaVal = tekVrska.sKojaVal
            GStavUI.sSifra_Div = tekVrska.sSifra_Div
            GStavUI.sDanokNeOdb = tekVrska.sDanokNeOdb
        End If
        GStavUI.sStr_Kto = TekGStav.Str_Kto
        GStavUI.sSts_Kniz = TekGStav.Sts_Kniz
        GStavUI.sKolkuVrski = TekGStav.KolkuVrski
        GStavUI.sOdKade = TekGStav.OdKade
        ' The sSt* fields keep the amounts as loaded. When the row is later edited,
        ' NamaliStariSostVoGstav subtracts them from the item's totals before the edited amounts
        ' are added back.
        GStavUI.sStDolzi = GStavUI.sDolzi
        GStavUI.sStPobaruva = GStavUI.sPobaruva
        GStavUI.sStDev_Dolzi = GStavUI.sDev_Dolzi
        GStavUI.sStDev_Pobaruva = GStavUI.sDev_Pobaruva
        GStavUI.sStBazna_Dolzi = GStavUI.sBazna_Dolzi
        GStavUI.sStBazna_Pobaruva = GStavUI.sBazna_Pobaruva
        ' A row marks itself automatic only when its item came with OdKade "A"; PopolniMojGStav
        ' never writes such rows back.
        If TekGStav.OdKade = "A" Then
            GStavUI.sAvtKont = "A"
        Else
            GStavUI.sAvtKont = ""
        End If
        ' Rows start unmarked. PopolniMojGStav processes only rows whose sImaProm has been set to
        ' "P", so untouched rows leave the items alone.
        GStavUI.sImaProm = ""   ' pri otvoranje na nalog presmetaj dali zatvorena
        GStavUI.sFDrugo4 = TekGStav.FDrugo4
        GStavUI.sFDrugo5 = TekGStav.FDrugo5

        GStavUI.sFGrOrg = TekGStav.FGrOrg
        GStavUI.sFDr1Kluc = TekGStav.FDr1Kluc
        GStavUI.sFDr2Kluc = TekGStav.FDr2Kluc
        GStavUI.sFDr3Kluc = TekGStav.FDr3Kluc
        GStavUI.sFDr4Kluc = TekGStav.FDr4Kluc
        GStavUI.sFDr5Kluc = TekGStav.FDr5Kluc
        GStavUI.sFGrKluc = TekGStav.FGrKluc

    End Sub

    ''' <summary>
    ''' Returns False when the object is in the Nedefiniran state, or when NasaGreska already
    ''' carries a message from earlier checks; otherwise returns True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim NevnesenaVred As String
        Dim PoraNevnes As String
        Dim PoraNePole As String

        NevnesenaVred = resTek.GetStrRob("nevneseno")
        PoraNePole = resTek.GetStrRob("pole")
        PoraNevnes = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' ako ima neki nevneseno pole 
        If PoraNevnes <> "" Then
            NasaGreska.Poraka = NevnesenaVred & PoraNePole & PoraNevnes
            Return False
        End If

        'ako ima nekoja druga greska
        If NasaGreska.Poraka <> "" Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Key fields are read only when DaliSifra is set. Sifra_Nal is trimmed, but Broj_Nal keeps the
    ''' stored text as it is. A failing conversion shows a message, and the fields assigned before
    ''' it keep their new values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_Nal = Convert.ToString(sqlRead.Item("Sifra_Nal")).Trim
                bBrNal = Convert.ToString(sqlRead.Item("Broj_Nal"))
            End If
            bBrojRek = Konv.ObjVoInt(sqlRead.Item("Broj_Rek"))
            bStsKniz = Konv.ObjVoStr(sqlRead.Item("Sts_Kniz"))
            bDatNal = Convert.ToDateTime(sqlRead.Item("datum_nal"))

        Catch ex As Exception
            MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' GledajBroj False needs only the code (SledenBroj uses that). True also needs a non-empty
    ''' number (the property setters use that).
    ''' </summary>
    Public Overloads Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Nal = "" Then Return False
        If GledajBroj AndAlso bBrNal = "" Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Stores the requested key in the p-fields so that ParamPodigni, called with SebePodigni
    ''' False, binds them instead of the object's current key. DodeliOdObj is raised whether or not
    ''' the load succeeded.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Nal As String, ByVal Broj_Nal As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_Nal = Sifra_Nal
        pBrNal = Broj_Nal

        Dim reb As Boolean = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return reb
    End Function
    ''' <summary>
    ''' Loads by the object's own key with PostoiNepostoi. The error details are discarded; only the
    ''' Boolean result and the DodeliOdObj event reach the caller.
    ''' </summary>
    Private Shadows Function SebePodigni() As Boolean
        Dim MojaGreska As Greski

        Dim reb As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, MojaGreska)
        RaiseEvent DodeliOdObj()
        Return reb
    End Function
    ''' <summary>
    ''' Runs on every code change. A number that was set is blanked and SmenetBroj is raised. The
    ''' state always drops to Nedefiniran, so VoRed fails until a full key loads again.
    ''' </summary>
    Private Sub SrediBroj()
        If bBrNal <> "" Then
            bBrNal = ""
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub
    ''' <summary>
    ''' Returns the stored last number for the current code plus one, for example "17" becomes "18".
    ''' Returns "1" when nothing is stored, and "" when no code is set.
    ''' </summary>
    Public Function SledenBroj(ByVal cnTek As SqlConnection) As String
        Dim reb As String

        If Not KompletenKluc(False) Then Return ""
        Dim NasaGreska As Greski

        ' MojBrNal is one long-lived instance, reloaded on each call by setting its code.
        With MojBrNal
            .Sifra_Nal = bSifra_Nal
            If .Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska) Then
                reb = Convert.ToString(Konv.TxtVoInt(.Broj_nal) + 1)
            Else
                reb = "1"
            End If
        End With
        Return reb
    End Function
    Public Event DodeliOdObj()
#End Region

#Region " Vo Baza "
    ''' <summary>
    ''' Raised by SrediBroj only when a non-empty number is cleared.
    ''' </summary>
    Public Event SmenetBroj()
    Private bSifra_Nal As String
    Private bBrNal As String
    Private bStsKniz As String   ' Zaklucen
    Private bDatNal As Date
    Private bBrojRek As Integer

    Private bMoraSubAn As String
    Private bNorrelorDanok As String
    Private bNorrelorDanokDev As String

#End Region

#Region " Podatocna struktura "
    Private pSifra_Nal As String ' Ovde momentalno ne se raboti od subV3. Sluzi samo pri podiganje
    Private pBrNal As String

    ''' <summary>
    ''' Reused by every SledenBroj call instead of creating a new lookup each time.
    ''' </summary>
    Private MojBrNal As New BazaBrNal  ' da funciklira ako rakuvame od greda
#End Region

#Region " Properties "
    ''' <summary>
    ''' The value must not be Nothing, because it is trimmed. SrediBroj blanks the number first, so
    ''' the load and the type flags come from a later Broj_Nal assignment.
    ''' </summary>
    Public Property Sifra_Nal() As String
        Get
            Return bSifra_Nal
        End Get
        Set(ByVal Value As String)
            bSifra_Nal = Value.Trim
            SrediBroj()
            If KompletenKluc(True) Then
                SebePodigni()
                ZemiParamOdTipNal()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Not trimmed and not compared with the old value. Every assignment with a complete key
    ''' reloads the header and then refreshes the type flags.
    ''' </summary>
    Public Property Broj_Nal() As String
        Get
            Return bBrNal
        End Get
        Set(ByVal Value As String)
            bBrNal = Value
            If KompletenKluc(True) Then
                SebePodigni()
                ZemiParamOdTipNal()
            End If
        End Set
    End Property
    ''' <summary>
    ''' ObrabCepnat(True) runs only when the date actually changes, so assigning the same date again
    ''' has no side effect.
    ''' </summary>
    Public Property Datum_Nal() As Date
        Get
            Return bDatNal
        End Get
        Set(ByVal Value As Date)
            Dim mVr As Date = Value
            If mVr <> bDatNal Then
                bDatNal = mVr
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same change check as Datum_Nal: ObrabCepnat(True) runs only on a real change.
    ''' </summary>
    Public Property Sts_kniz() As String
        Get
            Return bStsKniz
        End Get
        Set(ByVal Value As String)
            If Value <> bStsKniz Then
                bStsKniz = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Filled only by ZemiParamOdTipNal and reset by DrugoReset; callers cannot set it.
    ''' </summary>
    Public ReadOnly Property MoraSubAn() As String
        Get
            Return bMoraSubAn
        End Get
    End Property
    Public ReadOnly Property NorrelorDanok() As String
        Get
            Return bNorrelorDanok
        End Get
    End Property
    Public ReadOnly Property NorrelorDanokDev() As String
        Get
            Return bNorrelorDanokDev
        End Get
    End Property
    ''' <summary>
    ''' Set only when a header row is read in Smesti.
    ''' </summary>
    Public ReadOnly Property Broj_rek() As Integer
        Get
            Return bBrojRek
        End Get
    End Property
#End Region

#Region " Podobjekti "

    ''' <summary>
    ''' One BazaGStav per item. Filled by PodigniDodatno and extended by PopolniMojGStav through
    ''' DodajNovGstav. Its indexes are what NamaliStariSostVoGstav, AzurirajVoGStav and the link
    ''' helpers receive.
    ''' </summary>
    Private MojGStav() As BazaGStav
    ''' <summary>
    ''' Per-type count of new documents numbered so far, added on top of SledenBroj(). For example,
    ''' if SledenBroj() returns 100 for two new customer invoices, they are numbered 100 and 101.
    ''' </summary>
    Private SlBrFakKup As Integer
    Private SlBrFakDob As Integer
    Private SlBrUplKup As Integer
    Private SlBrUplDob As Integer
    Private SlBrDevFakKup As Integer
    Private SlBrDevFakDob As Integer
    Private SlBrDevUplKup As Integer
    Private SlBrDevUplDob As Integer

    ''' <summary>
    ''' Copies the element references into the object's own array and reallocates only when the
    ''' length differs. Nothing clears the items.
    ''' </summary>
    Public Property GStav() As BazaGStav()
        Get
            Return MojGStav
        End Get
        Set(ByVal Value As BazaGStav())
            If Value Is Nothing Then
                MojGStav = Nothing
                Exit Property
            End If
            Dim Maks As Integer

            Maks = UBound(Value)
            If MojGStav Is Nothing OrElse Value.Length <> MojGStav.Length Then
                ReDim MojGStav(Maks)
            End If
            Dim i As Integer
            For i = 0 To Maks
                MojGStav(i) = Value(i)
            Next
        End Set
    End Property
    ''' <summary>
    ''' Appends the new item at the end, so right after this call UBound(MojGStav) is its index.
    ''' PopolniMojGStav relies on that when it adds the first link.
    ''' </summary>
    Public Function DodajNovGstav() As BazaGStav
        Dim reb As New BazaGStav
        Dim Maks As Integer
        If MojGStav Is Nothing Then
            Maks = 0
            ReDim MojGStav(Maks)
        Else
            Maks = UBound(MojGStav) + 1
            ReDim Preserve MojGStav(Maks)
        End If
        MojGStav(Maks) = reb
        Return reb
    End Function

    ''' <summary>
    ''' Flat editable rows produced by DajStavki; replaced through StavkiUI.
    ''' </summary>
    Private MojGStavUI() As GStavUI

    ''' <summary>
    ''' Assigning this property pushes the edits into the items, because the setter always ends with
    ''' PopolniMojGStav. Assigning Nothing clears both arrays.
    ''' </summary>
    Public Property StavkiUI() As GStavUI()
        Get
            Return MojGStavUI
        End Get
        Set(ByVal Value As GStavUI())
            If Value Is Nothing Then
                MojGStavUI = Nothing
                PopolniMojGStav()
                Exit Property
            End If
            Dim Maks As Integer
            Maks = UBound(Value)
            If MojGStavUI Is Nothing OrElse Value.Length <> MojGStavUI.Length Then ReDim MojGStavUI(Maks)
            Dim i As Integer
            For i = 0 To Maks
                MojGStavUI(i) = Value(i)
            Next
            PopolniMojGStav()
        End Set
    End Property
    ''' <summary>
    ''' Rows that are automatic, not marked "P", or new and empty are skipped. An existing row first
    ''' has its old amounts subtracted from its item and, for partner items, a link that no longer
    ''' fits is marked for deletion. A row without a partner code then overwrites an "S" item, or a
    ''' new one. A row with a partner code is attached as a link to the first item with the same
    ''' account, OE and currency, or to a new "V" item.
    ''' </summary>
    Private Sub PopolniMojGStav()
        Dim Maks As Integer
        Dim TekInd As Integer
        Dim TekGStavUI As GStavUI
        Dim TekAnal As String
        Dim tIzn As Decimal
        Dim vIzn As Decimal
        Dim DiPrazen As Boolean
        Dim MaksB As Integer

        ' An empty or missing row list also discards every item, so assigning an empty UI empties
        ' the order.
        If MojGStavUI Is Nothing Then
            MojGStav = Nothing
            Exit Sub
        End If
        Maks = UBound(MojGStavUI)
        If Maks < 0 Then
            MojGStav = Nothing
            Exit Sub
        End If

        For TekInd = 0 To Maks
            TekGStavUI = MojGStavUI(TekInd)
            TekAnal = TekGStavUI.sKto_Anal.Trim
            tIzn = TekGStavUI.sDolzi
            vIzn = TekGStavUI.sPobaruva

            ' A row counts as empty when the account is blank, or when both debit and credit are
            ' zero. For example, account "1200" with 0 and 0 is empty.
            If TekAnal = "" Then
                DiPrazen = True
            ElseIf tIzn = 0 AndAlso vIzn = 0 Then
                DiPrazen = True
            Else
                DiPrazen = False
            End If

            Dim DaliNoviPrazni As Boolean
            ' GStID below 1 means the row has no stored item yet.
            If TekGStavUI.sGStID < 1 Then
                DaliNoviPrazni = True
            Else
                DaliNoviPrazni = False
            End If

            If TekGStavUI.sOdKade = "A" Then Continue For ' Avtomatsko kontiranje
            If TekGStavUI.sImaProm <> "P" Then Continue For  ' ako ne e promeneta 

            If DaliNoviPrazni AndAlso DiPrazen Then Continue For

            Dim NaoganjeVoBaza As Boolean
            Dim KojMaksIndex As Integer
            Dim SoKtoAnal As Boolean
            Dim IndBasti As Integer

            If Not DaliNoviPrazni Then
                NaoganjeVoBaza = False
                ' Existing rows look up their item by GStID. SoKtoAnal records whether the lookup
                ' found one, and IndBasti keeps that index.
                KojMaksIndex = UBound(MojGStav)
                SoKtoAnal = False
                For IndBasti = 0 To KojMaksIndex
                    If MojGStav(IndBasti).GStID = TekGStavUI.sGStID Then
                        SoKtoAnal = True
                        Exit For
                    End If
                Next

                If SoKtoAnal Then

                    ' The old snapshot is subtracted before anything is added back, so an item's
                    ' totals end up changed only by the difference.
                    NamaliStariSostVoGstav(IndBasti, TekInd)

                    ' ima staro vo bazata

                    ' mozhebi iskatenost i vrski od bazata  e ovde opfateno, ne ih dodavame disletic ovde, tuku popolneto idni
                    If MojGStav(IndBasti).DaliKup = "D" Or MojGStav(IndBasti).DaliKup = "K" Then
                        Dim IndBastiAvt As Integer


                        ' prvo proveri dali ostanal neisceten iskatnik ( me ostavil prazen vo istoimena kupovina vo ine na dome)
                        If TekGStavUI.sSifra_Kup = "" Then DaliNoviPrazni = True


                        If (MojGStav(IndBasti).StavkiAvt Is Nothing) = False Then
                            MaksB = UBound(MojGStav(IndBasti).StavkiAvt)
                            For IndBastiAvt = 0 To MaksB
                                ' Links are matched to the row by sRbrNalog.
                                If MojGStav(IndBasti).StavkiAvt(IndBastiAvt).sRbrNalog = TekGStavUI.sRbrNalog Then
                                    ' The link is kept when the row is non-empty, still has a
                                    ' partner, keeps the same account and OE, and every side that
                                    ' had an amount still has one. Example: an old link with debit
                                    ' 300 edited to debit 0, credit 300 fails this test and is
                                    ' marked for deletion.
                                    If Not DiPrazen AndAlso TekGStavUI.sSifra_Kup <> "" AndAlso _
                                       MojGStav(IndBasti).Kto_Anal = TekGStavUI.sKto_Anal AndAlso _
                                       MojGStav(IndBasti).Sifra_OE = TekGStavUI.sSifra_OE AndAlso _
                                       (MojGStav(IndBasti).StavkiAvt(IndBastiAvt).sDolzi = 0 OrElse TekGStavUI.sDolzi <> 0) AndAlso _
                                       (MojGStav(IndBasti).StavkiAvt(IndBastiAvt).sPobaruva = 0 OrElse TekGStavUI.sPobaruva <> 0) Then
                                        Exit For
                                    End If
                                    MojGStav(IndBasti).StavkiAvt(IndBastiAvt).sSostojba = SostStavka.Brisi
                                    If Not DiPrazen Then
                                        ' Because the link was dropped but the row still carries
                                        ' amounts, the later step adds a new link instead of
                                        ' trying to edit the deleted one.
                                        NaoganjeVoBaza = True  ' so ova ja detektirame promenata, dali bla brojka 
                                        '  sepak e smeneto ili samo zame bilo chek i ponovo od kraj !
                                    End If
                                    Exit For
                                End If
                            Next
                        ElseIf TekGStavUI.sSifra_Kup <> "" Then
                        End If
                    End If

                End If

            End If   ' If Not DaliNoviPrazni Then

            ' Rows without a partner code write straight into an item. New ones get an appended
            ' item, and existing ones reuse the item found above.
            If TekGStavUI.sSifra_Kup = "" Then     ' Ne ogleduva vrzani dosieja
                If DaliNoviPrazni Then
                    Dim VoBast As BazaGStav   ' specijalen BazaGStav so GstID = 0 namenk da go zacuva osnovniot string
                    VoBast = DodajNovGstav()
                    NapolniGStav(VoBast, TekGStavUI, "S", DaliNoviPrazni)
                Else
                    NapolniGStav(MojGStav(IndBasti), TekGStavUI, "S", DaliNoviPrazni)
                End If
            Else        'iskatnik e not prazen
                ' dali može da se prati vo tekuciot niz od bazata
                ' treta opcija deka se napravi ista vrska od postoecki kumulativ - so istoKtoAnal
                ' treba da ima kluc dobar 'Sto godina
                Dim KumulativDisp As Boolean
                KumulativDisp = False
                ' The search also sees items appended earlier in this same pass, so two new rows
                ' with the same account, OE and currency share one item.
                If Not MojGStav Is Nothing Then
                    Maks = UBound(MojGStav)
                    For IndBasti = 0 To Maks
                        If MojGStav(IndBasti).Kto_Anal.Trim = TekAnal And _
                              MojGStav(IndBasti).Sifra_OE = TekGStavUI.sSifra_OE And _
                              MojGStav(IndBasti).KojaVal = TekGStavUI.sKojaVal Then  ' na sekoj slucaj i dodadeniot veke
                            KumulativDisp = True
                            Exit For
                        End If
                    Next
                End If


                ' With no matching item, a new "V" item is appended and its first link is added at
                ' UBound(MojGStav), which is that new item.
                If Not KumulativDisp Then
                    Dim VoBast As BazaGStav   ' specijalen BazaGStav so GstID = 0 namenk da go zacuva osnovniot string
                    VoBast = DodajNovGstav()
                    NapolniGStav(VoBast, TekGStavUI, "V", True)
                    DodajNovaVrska(UBound(MojGStav), TekInd)
                Else
                    ' The row's amounts are added to the matching item. A link dropped above is
                    ' always replaced by a new one; otherwise the link with the same sRbrNalog is
                    ' updated, or a new one is added if none matches.
                    AzurirajVoGStav(IndBasti, TekInd)
                    If NaoganjeVoBaza Then
                        DodajNovaVrska(IndBasti, TekInd)
                    ElseIf Not IzmeniVrska(IndBasti, TekInd) Then
                        DodajNovaVrska(IndBasti, TekInd)
                    End If
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Matches on trimmed sRbrNalog and updates the link and the BaziFinDok entry at the same index
    ''' t. StavkiAvt and BaziFinDok are therefore kept index-aligned, with DodajNovaVrska appending
    ''' one to each.
    ''' </summary>
    Private Function IzmeniVrska(ByVal KojaBaza As Integer, ByVal KojUISt As Integer) As Boolean
        If MojGStav(KojaBaza).StavkiAvt Is Nothing Then Return False
        Dim Maks As Integer
        Dim t As Integer

        Maks = UBound(MojGStav(KojaBaza).StavkiAvt)
        For t = 0 To Maks
            If MojGStav(KojaBaza).StavkiAvt(t).sRbrNalog.Trim = MojGStavUI(KojUISt).sRbrNalog.Trim Then
                AzVrska(KojaBaza, t, KojUISt, False, False)
                AzFinDok(KojaBaza, t, KojUISt, False)
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Undoes a row's loaded contribution. Example: an item with debit 1000 from links of 600 and
    ''' 400 has the 400 row edited to 450. It drops to 600 here, goes back up to 1050 in
    ''' AzurirajVoGStav, and KolkuVrski goes 2, 1, 2.
    ''' </summary>
    Private Sub NamaliStariSostVoGstav(ByVal KojaBaza As Integer, ByVal KojUISt As Integer)
        With MojGStav(KojaBaza)
            .Dolzi -= MojGStavUI(KojUISt).sStDolzi
            .Pobaruva -= MojGStavUI(KojUISt).sStPobaruva
            .Dev_Dolzi -= MojGStavUI(KojUISt).sStDev_Dolzi
            .Dev_Pobaruva -= MojGStavUI(KojUISt).sStDev_Pobaruva
            .Bazna_Dolzi -= MojGStavUI(KojUISt).sStBazna_Dolzi
            .Bazna_Pobaruva -= MojGStavUI(KojUISt).sStBazna_Pobaruva
            .KolkuVrski -= 1
            .PostaviCepnatKogaVekeMoras(True)
        End With
    End Sub
    ''' <summary>
    ''' Counterpart of NamaliStariSostVoGstav: it adds the edited amounts and counts one more link.
    ''' </summary>
    Private Sub AzurirajVoGStav(ByVal KojaBaza As Integer, ByVal KojUISt As Integer)
        With MojGStav(KojaBaza)
            .Dolzi += MojGStavUI(KojUISt).sDolzi
            .Pobaruva += MojGStavUI(KojUISt).sPobaruva
            .Dev_Dolzi += MojGStavUI(KojUISt).sDev_Dolzi
            .Dev_Pobaruva += MojGStavUI(KojUISt).sDev_Pobaruva
            .Bazna_Dolzi += MojGStavUI(KojUISt).sBazna_Dolzi
            .Bazna_Pobaruva += MojGStavUI(KojUISt).sBazna_Pobaruva
            .KolkuVrski += 1
            .PostaviCepnatKogaVekeMoras(True)
        End With
    End Sub

    ''' <summary>
    ''' Appends one link and one document to the item and fills both at their new last index, so the
    ''' two arrays stay the same length.
    ''' </summary>
    Private Sub DodajNovaVrska(ByVal KojaBaza As Integer, ByVal KojUISt As Integer)
        Dim tVrska As GStavVrski
        Dim jDot As Integer


        tVrska = MojGStav(KojaBaza).DodajNovaVrska  ' osnoven objekt za pravenje vrska
        jDot = UBound(MojGStav(KojaBaza).StavkiAvt)
        AzVrska(KojaBaza, jDot, KojUISt, True, False)

        Dim tFinDokBaza As BazaFinDok
        tFinDokBaza = MojGStav(KojaBaza).DodajNovFinDok()
        jDot = UBound(MojGStav(KojaBaza).BaziFinDok)
        AzFinDok(KojaBaza, jDot, KojUISt, True)
    End Sub
    ''' <summary>
    ''' Brisi wins over wNov; a link that is neither is marked PostoeckiPromenet. Only amounts, the
    ''' partner code and sRbrNalog are copied; dates and descriptions stay as they were.
    ''' </summary>
    Private Sub AzVrska(ByVal KojaBaza As Integer, ByVal KojaVrska As Integer, ByVal KojUISt As Integer, ByVal wNov As Boolean, ByVal Brisi As Boolean)
        Dim tVrski() As GStavVrski
        Dim jDot As Integer

        tVrski = MojGStav(KojaBaza).StavkiAvt
        jDot = KojaVrska
        With tVrski(jDot)

            .sDolzi = MojGStavUI(KojUISt).sDolzi
            .sPobaruva = MojGStavUI(KojUISt).sPobaruva
            .sDev_Dolzi = MojGStavUI(KojUISt).sDev_Dolzi
            .sDev_Pobaruva = MojGStavUI(KojUISt).sDev_Pobaruva
            .sBazna_Dolzi = MojGStavUI(KojUISt).sBazna_Dolzi
            .sBazna_Pobaruva = MojGStavUI(KojUISt).sBazna_Pobaruva
            .sSifra_Kup = MojGStavUI(KojUISt).sSifra_Kup
            .sRbrNalog = MojGStavUI(KojUISt).sRbrNalog
            If Brisi Then
                .sSostojba = SostStavka.Brisi
            ElseIf wNov Then
                'mora da se napravi i vo FinDok osven ovde
                .sSostojba = SostStavka.Nov
            Else
                .sSostojba = SostStavka.PostoeckiPromenet
            End If
        End With

    End Sub
    ''' <summary>
    ''' The type and number are assigned only to new documents. The header link and the row fields
    ''' are overwritten every time, so editing a row renumbers nothing but refreshes its contents.
    ''' </summary>
    Private Sub AzFinDok(ByVal KojaBaza As Integer, ByVal KojaVrska As Integer, ByVal KojUISt As Integer, ByVal Nov As Boolean)
        ' vnimavaj: Dolzi i pobaruva : vo ova e spored edinechnite vrednosti !
        Dim tBazFinDok As BazaFinDok
        Dim DaliNov As Boolean
        Dim TekTipDok As String
        Dim TekOrgEd As String

        ' The type depends on the item's DaliDev/DaliKup and on which side of the row carries an
        ' amount.
        TekTipDok = OdrediTipDok(KojaBaza, KojUISt)
        TekOrgEd = MojGStavUI(KojUISt).sSifra_OE.Trim
        DaliNov = Nov
        tBazFinDok = MojGStav(KojaBaza).BaziFinDok(KojaVrska)
        Dim SerBr As Integer
        With tBazFinDok
            If DaliNov Then
                If TekTipDok = TDFakKup Then
                    SlBrFakKup += 1
                    SerBr = SlBrFakKup
                ElseIf TekTipDok = TDFakDob Then
                    SlBrFakDob += 1
                    SerBr = SlBrFakDob
                ElseIf TekTipDok = TDUplKup Then
                    SlBrUplKup += 1
                    SerBr = SlBrUplKup
                ElseIf TekTipDok = TDUplDob Then
                    SlBrUplDob += 1
                    SerBr = SlBrUplDob
                ElseIf TekTipDok = TDDevFakKup Then
                    SlBrDevFakKup += 1
                    SerBr = SlBrDevFakKup
                ElseIf TekTipDok = TDDevFakDob Then
                    SlBrDevFakDob += 1
                    SerBr = SlBrDevFakDob
                ElseIf TekTipDok = TDDevUplKup Then
                    SlBrDevUplKup += 1
                    SerBr = SlBrDevUplKup
                ElseIf TekTipDok = TDDevUplDob Then
                    SlBrDevUplDob += 1
                    SerBr = SlBrDevUplDob
                End If
                .ForsNov = True
                .Sifra_OE = TekOrgEd
                .Sifra_Dok = TekTipDok
                ' Example: SledenBroj() returns "50" and this is the third new supplier invoice,
                ' so SlBrFakDob is 2 and the number becomes "52".
                .Broj_dok = Convert.ToString(Konv.TxtVoInt(.SledenBroj()) + SerBr)
            End If

            .ProveriGLK = False    '  ova se odnesuva samo za delete i cancel, nov ova e za nekonistentnoste ! 
            .Sifra_Nal = bSifra_Nal
            ' The number is stored here as an integer through Konv.TxtVoInt, while NapolniGStav
            ' passes BazaGStav the raw string.
            .Broj_Nal = Konv.TxtVoInt(bBrNal)
            .Datum_Dok = MojGStavUI(KojUISt).sDatum_Dok

            .Kto = MojGStavUI(KojUISt).sKto_Anal
            ' Example: debit 0 and credit 250 give Iznos 250. The side itself is carried by the
            ' document type, not by a sign.
            .Iznos = MojGStavUI(KojUISt).sDolzi + MojGStavUI(KojUISt).sPobaruva        ' vo edinechna valuta 
            .KojaVal = MojGStavUI(KojUISt).sKojaVal
            .Kurs = MojGStavUI(KojUISt).sKurs

            .Sifra_Kup = MojGStavUI(KojUISt).sSifra_Kup
            .Rok = MojGStavUI(KojUISt).sRok
            .Brojdok = MojGStavUI(KojUISt).sBrojDok
            .Opis = MojGStavUI(KojUISt).sOpis
            .Odnadvor = "F"
            .StavkiZatv = MojGStavUI(KojUISt).GFinZatv
        End With

    End Sub
    ''' <summary>
    ''' If DaliKup is "K", a non-zero debit gives an invoice and otherwise a payment. Any other
    ''' DaliKup value, "D" included, gives an invoice for a non-zero credit and otherwise a payment.
    ''' Example: DaliDev "N", DaliKup "K", debit 0, credit 120 gives TDUplKup.
    ''' </summary>
    Private Function OdrediTipDok(ByVal KojaBaza As Integer, ByVal KojUISt As Integer) As String
        Dim reb As String
        If MojGStav(KojaBaza).DaliDev = "D" Then
            If MojGStav(KojaBaza).DaliKup = "K" Then
                If MojGStavUI(KojUISt).sDolzi <> 0 Then
                    ' Devizna kupovina 
                    reb = TDDevFakKup
                Else
                    ' Devizna uplata kupovina 
                    reb = TDDevUplKup
                End If
            Else
                If MojGStavUI(KojUISt).sPobaruva <> 0 Then
                    ' Devizna prodazba (+tipprendaj)
                    reb = TDDevFakDob
                Else
                    ' Devizna uplata prodazba 
                    reb = TDDevUplDob
                End If
            End If
        Else
            If MojGStav(KojaBaza).DaliKup = "K" Then  ' kupovina 
                If MojGStavUI(KojUISt).sDolzi <> 0 Then  ' faktura kupovina 
                    reb = TDFakKup
                Else                                                    ' uplata
                    reb = TDUplKup
                End If
            Else
                If MojGStavUI(KojUISt).sPobaruva <> 0 Then
                    reb = TDFakDob
                Else
                    reb = TDUplDob
                End If
            End If
        End If
        Return reb.Trim
    End Function
    ''' <summary>
    ''' The same decision table as OdrediTipDok, taking the flags and amounts directly for callers
    ''' that have no item index.
    ''' </summary>
    Public Shared Function OdrediTipDokSporedStrana(ByVal wDaliDev As String, ByVal wDaliKup As String, ByVal wDolzi As Decimal, ByVal wPobaruva As Decimal) As String
        Dim reb As String
        If wDaliDev = "D" Then
            If wDaliKup = "K" Then
                If wDolzi <> 0 Then
                    ' Devizna kupovina 
                    reb = TDDevFakKup
                Else
                    ' Devizna uplata kupovina 
                    reb = TDDevUplKup
                End If
            Else
                If wPobaruva <> 0 Then
                    ' Devizna prodazba (+tipprendaj)
                    reb = TDDevFakDob
                Else
                    ' Devizna uplata prodazba 
                    reb = TDDevUplDob
                End If
            End If
        Else
            If wDaliKup = "K" Then  ' kupovina 
                If wDolzi <> 0 Then  ' faktura kupovina 
                    reb = TDFakKup
                Else                                                    ' uplata
                    reb = TDUplKup
                End If
            Else
                If wPobaruva <> 0 Then
                    reb = TDFakDob
                Else
                    reb = TDUplDob
                End If
            End If
        End If
        Return reb.Trim
    End Function
    ''' <summary>
    ''' Nov clears the id, link count and stored state so the item is saved as new. After that, "S"
    ''' forces KolkuVrski to 0 and "V" adds one, so a new "V" item ends with KolkuVrski = 1.
    ''' </summary>
    Private Sub NapolniGStav(ByVal TekGStav As BazaGStav, ByRef TekGStavUI As GStavUI, ByVal OdKade As String, ByVal Nov As Boolean)
        With TekGStav
            If Nov Then
                ' brisi stekovano
                .ForsNov = True
                .GStID = 0
                .PostSostNovAkoMoras = SostDataObj.DefiniranNov
                .KolkuVrski = 0
            End If


            .Sifra_Nal = bSifra_Nal
            .Broj_Nal = bBrNal
            .Datum_Nal = bDatNal

            .Datum_Dok = TekGStavUI.sDatum_Dok
            .Sifra_OE = TekGStavUI.sSifra_OE
            .FDrugo1 = TekGStavUI.sFDrugo1
            .FDrugo2 = TekGStavUI.sFDrugo2
            .FDrugo3 = TekGStavUI.sFDrugo3
            .Kto_Anal = TekGStavUI.sKto_Anal
            .Dolzi = TekGStavUI.sDolzi
            .Pobaruva = TekGStavUI.sPobaruva
            .Dev_Dolzi = TekGStavUI.sDev_Dolzi
            .Dev_Pobaruva = TekGStavUI.sDev_Pobaruva
            .Bazna_Dolzi = TekGStavUI.sBazna_Dolzi
            .Bazna_Pobaruva = TekGStavUI.sBazna_Pobaruva
            .KojaVal = TekGStavUI.sKojaVal
            .Kurs = TekGStavUI.sKurs
            .Str_Kto = TekGStavUI.sStr_Kto
            .OdKade = OdKade  ' S-iot e vistinska sloboden GstID = 0 .. inaku sekogas V , i vo Vrska baza ima DS !
            ' Every item written from the UI is set back to Sts_Kniz "N", whatever its status was
            ' when loaded.
            .Sts_Kniz = "N"
            .RbrNalog = TekGStavUI.sRbrNalog
            If OdKade = "S" Then  ' otsto iznenada resi da gistas i sloboden ste da go vratis !
                .KolkuVrski = 0
            Else
                .KolkuVrski += 1
            End If
            .Opis = TekGStavUI.sOpis
            .FDrugo4 = TekGStavUI.sFDrugo4
            .FDrugo5 = TekGStavUI.sFDrugo5

            .FGrOrg = TekGStavUI.sFGrOrg
            .FDr1Kluc = TekGStavUI.sFDr1Kluc
            .FDr2Kluc = TekGStavUI.sFDr2Kluc
            .FDr3Kluc = TekGStavUI.sFDr3Kluc
            .FDr4Kluc = TekGStavUI.sFDr4Kluc
            .FDr5Kluc = TekGStavUI.sFDr5Kluc
            .FGrKluc = TekGStavUI.sFGrKluc

        End With
    End Sub
#End Region
End Class
