' Two shared report entry points each build a stored-procedure SqlCommand on the shared connection
' cn, using the large timeout TekOpc.TimeOutGolem, and hand it to a report window. ProvPriemStav
' first loads the document by unit, type and number and stops with a message if it is not found.
' Otherwise it composes header and supplier text from the document's date, identifier and customer
' before running the report. PreglNarac turns its enum and DaNe arguments into one-letter codes
' and sends empty filters as DBNull, then attaches filter descriptions from IzvPreglOpisi. In both
' methods, PostTekRep receives the command before Startuvaj runs, and the window opens only for
' EkranPrinter "E" or "G".
Option Strict Off
Option Explicit On 

Imports System.Data.SqlClient

Partial Public Class IzvEdnost

    Public Shared Sub ProvPriemStav(ByVal EkranPrinter As String, _
                                    ByVal SifOe As String, ByVal SifDok As String, ByVal BrDok As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim DatumDok As Date
        Dim RepIzvFin As IzvPreglEdnost
        Dim ader As Greski
        Dim KupID As String
        Dim KupIme As String, KupInfo As String
        Dim DokRab As BazaDokr
        Dim q As String, cRep As String

        cRep = "crPriemProvStav"
        q = "sp_SporedbaStaStapotvPoArt"

        Dim Naslov As String = "KONTROLLONI FATUREN PER ARTIKJUT"
        Dim vo As String = "", DobInfo As String = ""
        DokRab = New BazaDokr

        ' Two checks must both pass: Podigni with Postoecki must return True, and the loaded
        ' object must be in state DefiniranOdBaza. Either failure shows the same "doknepos"
        ' message with the key written as SifOe-SifDok\BrDok and leaves before any command or
        ' report is built.
        If DokRab.Podigni(SifOe, SifDok, BrDok, "", "", PodigniOpcii.Postoecki, ader) Then
            DokRab.Sifra_oe = SifOe
            DokRab.Sifra_dok = SifDok
            DokRab.Broj_dok = BrDok
            If DokRab.SostObj = SostDataObj.DefiniranOdBaza Then
                KupID = DokRab.Identif_Br
                ' The customer name is looked up only when the document has a customer code.
                ' Without one, KupInfo is just a space, and the Trim applied to DobInfo later
                ' removes it from the end.
                If DokRab.Sifra_Kup <> "" Then
                    With New BazaKomint
                        If .Podigni(DokRab.Sifra_Kup, PodigniOpcii.Prv) Then
                            KupIme = .ImeKup
                        End If
                    End With
                End If
            Else
                Msg.Por("doknepos", SifOe & "-" & SifDok & "\" & BrDok)
                Exit Sub
            End If
        Else
            Msg.Por("doknepos", SifOe & "-" & SifDok & "\" & BrDok)
            Exit Sub
        End If
        KupInfo = Konv.ObjVoStr(DokRab.Sifra_Kup) & " " & KupIme
        DatumDok = Konv.ObjVoDate(DokRab.Datum_dok)
        ' For example, SifOe "01", SifDok "20" and BrDok "5" give "Nr.Dok: 01-20/5", followed by
        ' the date as dd.MM.yyyy and the identifier on separate CR-LF lines. Note that the header
        ' uses a slash where the error message uses a backslash.
        vo = "Nr.Dok: " & SifOe & "-" & SifDok & "/" & BrDok
        vo = vo & vbCrLf & "Data Dok.: " & DatumDok.ToString("dd.MM.yyyy")
        vo = vo & vbCrLf & "Nr. " & KupID


        DobInfo = "Furnitori:"
        DobInfo = DobInfo & vbCrLf & KupInfo

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = q
            ' The three document keys go to the procedure as the caller's strings, with no
            ' conversion.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", SifOe))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", SifDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", BrDok))
        End With
        RepIzvFin = New IzvPreglEdnost(cRep, q, Naslov, vo.Trim, DobInfo.Trim)
        RepIzvFin.Text = Naslov
        RepIzvFin.OutPutNa = EkranPrinter
        ' The command is attached first, then the document keys are stored on the window, and only
        ' then does Startuvaj run.
        RepIzvFin.PostTekRep(cmd)
        RepIzvFin.gSifraOe = SifOe
        RepIzvFin.gSifraDok = SifDok
        RepIzvFin.gBrojDok = BrDok
        RepIzvFin.Startuvaj()
        ' Only "E" and "G" open the window, modally, so the caller waits until it closes. Any
        ' other value returns right after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then RepIzvFin.ShowDialog()
    End Sub

End Class
Public Class IzvEDI

#Region " Windows Form Designer generated code "

    Private Shared sInfo As String()
    Private Shared Koment As String()
    Public Sub New()
        MyBase.New()
    End Sub


#End Region

    Public Shared Sub PreglNarac(ByVal EkranPrinter As String, _
                                    ByVal SifOrgEd As String, ByVal GOrgEd As String, ByVal DatOd As String, _
                                    ByVal DatDo As String, ByVal Pat As String, _
                                    ByVal Podr As Podreduvanje, _
                                    ByVal Reg As String, ByVal Grad As String, _
                                    ByVal GrDok As String, ByVal KojDatum As DaNe, _
                                    ByVal DodOpisIspor As DaNe, ByVal SamoNerealiz As DaNe, _
                                    ByVal KoiMark As ObrMarkEDINarac.NaracEDIPregled)
        Dim cmd As New SqlClient.SqlCommand
        Dim RepPReg As IzvPreglPopis
        Dim NaslInf As String
        Dim IzvPO As IzvPreglOpisi
        Dim FlagOpisi As String()
        Dim cRep As String
        Dim q As String
        Dim KojDat, _Pod, _Mark, DodIspor, NerealizVal As String
        cRep = "crNemaTakov"
        q = "sp_Pregl_Edi_Narac"
        NaslInf = "PREGLED NA NARA^KI - EDI"

        Dim Naslov As String = ""
        Dim Opisi As String = ""
        ' Each DaNe flag becomes "D" when it is Da and "N" for any other value.
        KojDat = Konv.ObjVoStr(IIf(KojDatum = DaNe.Da, "D", "N"))
        DodIspor = Konv.ObjVoStr(IIf(DodOpisIspor = DaNe.Da, "D", "N"))
        NerealizVal = Konv.ObjVoStr(IIf(SamoNerealiz = DaNe.Da, "D", "N"))

        ' These defaults apply when no branch below matches. Ordering falls back to "G" unless
        ' Podr is PoDatum, PoDatNal or PoPatnik. Marking falls back to "T", the same code that
        ' TekovenSTATUS gets.
        _Pod = "G"
        _Mark = "T"

        If Podr = Podreduvanje.PoDatum Then
            _Pod = "D"
        ElseIf Podr = Podreduvanje.PoDatNal Then
            _Pod = "V"
        ElseIf Podr = Podreduvanje.PoPatnik Then
            _Pod = "P"
        End If

        If KoiMark = ObrMarkEDINarac.NaracEDIPregled.SITE Then
            _Mark = "S"
        ElseIf KoiMark = ObrMarkEDINarac.NaracEDIPregled.Markirani Then
            _Mark = "D"
        ElseIf KoiMark = ObrMarkEDINarac.NaracEDIPregled.Nemarkirani Then
            _Mark = "N"
        ElseIf KoiMark = ObrMarkEDINarac.NaracEDIPregled.TekovenSTATUS Then
            _Mark = "T"
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = q
            ' Every optional filter follows one rule: an empty string is sent as DBNull. A
            ' non-empty unit, salesman, region or city is converted with Konv.ObjVoInt, and dates
            ' with Konv.ObjVoDate. GOrgEd and GrDok pass through as strings.
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOe", GOrgEd))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Konv.ObjVoDate(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Konv.ObjVoDate(DatDo)))
            End If
            If Pat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            ' Region, city and document group apply the same empty-to-DBNull rule, written inline
            ' with IIf.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Reg", (IIf(Reg = "", DBNull.Value, Konv.ObjVoInt(Reg)))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Grad", (IIf(Grad = "", DBNull.Value, Konv.ObjVoInt(Grad)))))
            .Parameters.Add(New SqlClient.SqlParameter("@SifGrDok", (IIf(GrDok = "", DBNull.Value, GrDok))))
            .Parameters.Add(New SqlClient.SqlParameter("@KojDatum", KojDat))
            .Parameters.Add(New SqlClient.SqlParameter("@DodOpisIspor", DodIspor))
            .Parameters.Add(New SqlClient.SqlParameter("@SamoNeRealizirani", NerealizVal))
            .Parameters.Add(New SqlClient.SqlParameter("@Podred", _Pod))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiMark", _Mark))
        End With
        ' The report name, title and description arguments are fixed or empty here. NaslInf serves
        ' both as the heading argument and as the window Text.
        RepPReg = New IzvPreglPopis(cRep, q, NaslInf, Naslov, Opisi)
        RepPReg.ImaFlaOpisi = True
        IzvPO = New IzvPreglOpisi
        ' PopolniOpisi gets only the unit codes, the date range, Pat, Grad and Reg. Every other
        ' position is empty or DaNe.Ne, so the descriptions cover just the filters this report
        ' supports.
        IzvPO.PopolniOpisi(SifOrgEd, GOrgEd, "", DatOd, DatDo, _
            "", "", "", "", "", "", "", "", "", _
            DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
            "", "", "", "", "", "", "", "", _
            DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", Pat, _
            DaNe.Ne, "", "", DaNe.Ne, "", _
            DaNe.Ne, Grad, DaNe.Ne, "", Reg, _
            DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
            DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
            "", "", "", "", "", "", "", "", "", "", "", "", "", _
            DaNe.Ne, "", _
            FlagOpisi, "", "")
        ' FlagOpisi is attached after the PopolniOpisi call, and ImaFlaOpisi was set True before
        ' it.
        RepPReg.FlaOpisi = FlagOpisi
        RepPReg.Text = NaslInf
        RepPReg.OutPutNa = EkranPrinter
        RepPReg.PostTekRep(cmd)
        RepPReg.Startuvaj()
        ' Here the window opens with Show rather than ShowDialog, so the method returns while the
        ' report stays open.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then RepPReg.Show()
    End Sub

End Class
