' Builds reports on material and livestock documents and writes local XML report-definition files.
' Each IzvMater sub builds a SqlCommand for a stored procedure and a heading text (Uslov), passes
' both to a report form (IzvPreglOpst or IzvPreglMater) through the constructor and PostTekRep,
' then calls Startuvaj, and shows the form only when the output code is "E" or "G". IzvLocalXML
' keeps one open writer in shared fields. ZaglavieXML opens the file and the root element, the row
' writers add elements, and KrajXML closes the root and the file, so calls must come in that order
' and only one file can be open at a time.
Imports System
Imports System.Xml
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports WTrgP.Pecatenje
Imports WTrgP.modPrv

Partial Public Class IzvMater

#Region "Izvestai vo materijalnsko poslovanje"

#Region "PreglNabCenaGotProizTrosok"
    ''' <summary>
    ''' Heading is two lines: article code and name, then ImeCena. Empty Sifra_Oe and Linija are
    ''' sent as DBNull, while Sifra_Art and PrikTekCena are always sent as given. This is the only
    ''' report here that sets Orientacija, to "P".
    ''' </summary>
    Public Shared Sub PreglNabCenaGotProizTrosok(ByVal EkranPrinter As String, ByVal Sifra_Oe As String, ByVal Sifra_Art As String, _
                                                 ByVal PrikTekCena As String, ByVal Linija As String, _
                                                 ByVal ImeArt As String, ByVal ImeCena As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim IzvPreglMat As IzvPreglOpst
        Dim StorProc As String
        Dim NazivTabela As String
        Dim NazivRtf As String
        Dim Uslov As String
        Dim SoUslov As String
        NazivRtf = "CrPresmNabCenTrosok"

        StorProc = "sp_PresmNabCenaGotProizTrosoci"
        NazivTabela = "PREGLED NA PLANSKA CENA"


        Uslov = Sifra_Art & " " & ImeArt & vbCrLf & _
                     ImeCena
        SoUslov = ""

        With cmd
            .Connection = cn
            ' The first two reports use TimeOutGolem, while the date-range reports below use
            ' TimeOutStd.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StorProc
            ' IIf evaluates both arms, so Konv.ObjVoInt also runs on an empty code, though only
            ' DBNull.Value is kept then.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OeRab", IIf(Sifra_Oe = "", DBNull.Value, Konv.ObjVoInt(Sifra_Oe))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Sifra_Art))
            .Parameters.Add(New SqlClient.SqlParameter("@Linija", IIf(Linija = "", DBNull.Value, Konv.ObjVoInt(Linija))))
            .Parameters.Add(New SqlClient.SqlParameter("@PrikTekCena", PrikTekCena))

        End With

        IzvPreglMat = New IzvPreglOpst(NazivRtf, StorProc, NazivTabela, Uslov, SoUslov)

        IzvPreglMat.Text = NazivTabela
        IzvPreglMat.OutPutNa = EkranPrinter
        IzvPreglMat.Orientacija = "P"
        ' The command is attached before Startuvaj, and every report sub in this class keeps that
        ' order.
        IzvPreglMat.PostTekRep(cmd)
        IzvPreglMat.Startuvaj()

        ' For any other EkranPrinter value the form is started but Show is not called.
        If (EkranPrinter = "E") Or (EkranPrinter = "G") Then
            IzvPreglMat.Show()
        End If
    End Sub
#End Region

#Region "IzvDok za sto~arstvo pregled"
    ''' <summary>
    ''' Fetches one document by unit, document code and number, each converted to an integer or sent
    ''' as DBNull when empty. The heading text is left empty, and no orientation is set.
    ''' </summary>
    Public Shared Sub IzvDokStocar(ByVal EkranPrinter As String, ByVal Sifra_Oe As String, _
                                   ByVal Sifra_Dok As String, ByVal Broj_Dok As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim IzvPreglMat As IzvPreglOpst
        Dim StorProc As String
        Dim NazivTabela As String
        Dim NazivRtf As String
        Dim Uslov As String
        Dim SoUslov As String
        NazivRtf = "crDokStocar"
        StorProc = "sp_Zemi_Dok_Od_DokrStocar"
        NazivTabela = "ANALITIKA NA DOK. ZA STO^ARSTVO"

        Uslov = ""

        SoUslov = ""

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StorProc

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(Sifra_Oe = "", DBNull.Value, Konv.ObjVoInt(Sifra_Oe))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", IIf(Sifra_Dok = "", DBNull.Value, Konv.ObjVoInt(Sifra_Dok))))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", IIf(Broj_Dok = "", DBNull.Value, Konv.ObjVoInt(Broj_Dok))))
        End With

        IzvPreglMat = New IzvPreglOpst(NazivRtf, StorProc, NazivTabela, Uslov, SoUslov)

        IzvPreglMat.Text = NazivTabela
        IzvPreglMat.OutPutNa = EkranPrinter
        IzvPreglMat.PostTekRep(cmd)
        IzvPreglMat.Startuvaj()

        If (EkranPrinter = "E") Or (EkranPrinter = "G") Then
            IzvPreglMat.Show()
        End If
    End Sub
#End Region

#Region "Pregled na Anal Dok Stocar"
    ''' <summary>
    ''' Unlike the two reports above, this one uses IzvPreglMater and passes PrikPo to AnalDokStocar
    ''' after the command is attached and before Startuvaj. PrikPo also chooses the stored procedure
    ''' and title, while NazivRtf stays "crAnalKatZIK" in every case.
    ''' </summary>
    Public Shared Sub PreglAnalDokStocar(ByVal EkranPrinter As String, _
                                               ByVal DatumOd As Date, ByVal DatumDo As Date, _
                                                 ByVal SifraOE As String, ByVal ImeOE As String, _
                                                 ByVal SifraDiv As String, ByVal ImeDiv As String, _
                                                 ByVal SifraTrosM As String, ByVal ImeTrosM As String, _
                                                 ByVal SiteDat As Boolean, ByVal VlIzl As String, _
                                                 ByVal PrikPo As String, _
                                                 ByVal SifDok As String, ByVal BrDokOd As String, _
                                                 ByVal BrDokDo As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim IzvPreglMat As IzvPreglMater
        Dim StorProc As String
        Dim NazivTabela As String
        Dim NazivRtf As String
        Dim Uslov As String
        Dim SoUslov As String

        NazivRtf = "crAnalKatZIK"

        StorProc = "sp_Anal_Dok_Stocar"
        NazivTabela = "Analitika na dokumenti za sto~arstvo"

        Uslov = ""
        ' The date line is always written in dd.MM.yyyy form with two spaces after "od", even when
        ' SiteDat drops the dates from the query.
        Uslov = Uslov & "od  " & DatumOd.ToString("dd.MM.yyyy") & _
                     " do " & DatumDo.ToString("dd.MM.yyyy") & vbCrLf
        ' Each optional filter adds a heading line only when its code is non-empty, so with all
        ' three empty the heading is the date line alone.
        If SifraOE <> "" Then Uslov = Uslov & "Orged: " & SifraOE & " " & ImeOE & vbCrLf
        If SifraDiv <> "" Then Uslov = Uslov & "Nos. tro{.: " & SifraDiv & " " & ImeDiv & vbCrLf
        If SifraTrosM <> "" Then Uslov = Uslov & "Tro{. mesto: " & SifraTrosM & " " & ImeTrosM & vbCrLf

        SoUslov = ""

        ' "K" and "O" both switch to sp_Kat_Dok_Stocar and differ only in title. Any other value
        ' keeps sp_Anal_Dok_Stocar and its title.
        If PrikPo = "K" Or PrikPo = "O" Then
            StorProc = "sp_Kat_Dok_Stocar"
            NazivTabela = "PREGLED PO KATEGORII"
            If PrikPo = "O" Then NazivTabela = "PREGLED PO ORG. EDINICI"
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProc
            ' With SiteDat True the date parameters are left out of the command entirely rather
            ' than sent as DBNull.
            If SiteDat = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatumOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatumDo))
            End If
            ' The unit, division, cost-centre, VlIzl and document codes go as strings. Only the
            ' document-number bounds are converted to integers.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(SifraOE = "", DBNull.Value, SifraOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(SifraDiv = "", DBNull.Value, SifraDiv)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", IIf(SifraTrosM = "", DBNull.Value, SifraTrosM)))
            .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", IIf(VlIzl = "", DBNull.Value, VlIzl)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", IIf(SifDok = "", DBNull.Value, SifDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", IIf(BrDokOd = "", DBNull.Value, Konv.ObjVoInt(BrDokOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_DO", IIf(BrDokDo = "", DBNull.Value, Konv.ObjVoInt(BrDokDo))))
        End With

        ' The constructor receives StorProc after the PrikPo switch, so it names the same
        ' procedure the command runs.
        IzvPreglMat = New IzvPreglMater(NazivRtf, StorProc, NazivTabela, Uslov, SoUslov)

        IzvPreglMat.Text = NazivTabela
        IzvPreglMat.OutPutNa = EkranPrinter
        IzvPreglMat.PostTekRep(cmd)
        IzvPreglMat.AnalDokStocar(PrikPo)
        IzvPreglMat.Startuvaj()

        If (EkranPrinter = "E") Or (EkranPrinter = "G") Then
            IzvPreglMat.Show()
        End If

    End Sub
#End Region

#Region "Pregled na prevzemeni/neprevzemeni dokumenti"
    ''' <summary>
    ''' Same flow as PreglAnalDokStocar but without a PrikPo switch or an AnalDokStocar call. Prevz
    ''' goes through as a string or DBNull, and the heading shows only dates and the unit.
    ''' </summary>
    Public Shared Sub PreglPrevzNeprevzDok(ByVal EkranPrinter As String, _
                                           ByVal DatumOd As Date, ByVal DatumDo As Date, _
                                           ByVal SifraOE As String, ByVal ImeOE As String, _
                                           ByVal SiteDat As Boolean, _
                                           ByVal Prevz As String, _
                                           ByVal SifDok As String, ByVal BrDokOd As String, _
                                           ByVal BrDokDo As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim IzvPreglMat As IzvPreglMater
        Dim StorProc As String
        Dim NazivTabela As String
        Dim NazivRtf As String
        Dim Uslov As String
        Dim SoUslov As String

        NazivRtf = "crNemaTakov"

        StorProc = "sp_Prevz_Neprevz_Dok"
        NazivTabela = "Pregled na prevzemeni/neprevzemeni dokumenti"

        Uslov = ""
        ' As above, the date line is written even when SiteDat leaves the dates out of the query.
        Uslov = Uslov & "od  " & DatumOd.ToString("dd.MM.yyyy") & _
                     " do " & DatumDo.ToString("dd.MM.yyyy") & vbCrLf
        If SifraOE <> "" Then Uslov = Uslov & "Orged: " & SifraOE & " " & ImeOE & vbCrLf

        SoUslov = ""

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProc
            ' Dates are sent only when SiteDat is False.
            If SiteDat = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatumOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatumDo))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(SifraOE = "", DBNull.Value, SifraOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Prevz", IIf(Prevz = "", DBNull.Value, Prevz)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", IIf(SifDok = "", DBNull.Value, SifDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", IIf(BrDokOd = "", DBNull.Value, Konv.ObjVoInt(BrDokOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_DO", IIf(BrDokDo = "", DBNull.Value, Konv.ObjVoInt(BrDokDo))))
        End With

        IzvPreglMat = New IzvPreglMater(NazivRtf, StorProc, NazivTabela, Uslov, SoUslov)

        IzvPreglMat.Text = NazivTabela
        IzvPreglMat.OutPutNa = EkranPrinter
        IzvPreglMat.PostTekRep(cmd)
        IzvPreglMat.Startuvaj()

        If (EkranPrinter = "E") Or (EkranPrinter = "G") Then
            IzvPreglMat.Show()
        End If

    End Sub
#End Region
#End Region

End Class

Public Class IzvLocalXML
    ''' <summary>
    ''' The stream exists only to back strw, and closing the StreamWriter in KrajXML closes this
    ''' stream as well.
    ''' </summary>
    Private Shared fstr As System.IO.FileStream
    ''' <summary>
    ''' Shared across calls, so PraznaKolona and KrajXML write to whatever file ZaglavieXML last
    ''' opened. Before any ZaglavieXML call this is Nothing.
    ''' </summary>
    Private Shared strw As System.IO.StreamWriter

    Public Shared Function ZaglavieXML(ByVal sImeFajl As String) As Boolean
        Dim crPateka As String
        ' The path is PatekaExe joined directly to the name, with no separator added here, so a
        ' name "Izv1" becomes PatekaExe & "Izv1.xml".
        crPateka = PatekaExe & sImeFajl & ".xml"

        ' Any earlier file with the same name is removed before the new one is created, so each
        ' run starts from an empty file.
        If System.IO.File.Exists(crPateka) Then
            System.IO.File.Delete(crPateka)
        End If


        fstr = New IO.FileStream(crPateka, IO.FileMode.Create)

        strw = New IO.StreamWriter(fstr)
        With strw
            .WriteLine("<?xml version=""1.0"" standalone=""yes"" ?>")
            .WriteLine("<NewDataSet>")
        End With

    End Function

    ''' <summary>
    ''' Writes a complete file in one call: the header, a report-type element with KojTipIzv "C", a
    ''' CrTabDef element echoing the nine arguments verbatim, the key and name columns, data and
    ''' total columns, a blank column, and the closing tag.
    ''' </summary>
    Public Shared Function VkrstArtKom(ByVal sImeFajl As String, _
                                        ByVal crTabKlucRed As String, _
                                         ByVal crTabKlucRedTip As String, _
                                         ByVal crTabKlucKol As String, _
                                         ByVal crTabKlucTip As String, _
                                         ByVal crTabPodatoci As String, _
                                         ByVal crTabPodatTip As String, _
                                         ByVal crTabOstPod As String, _
                                         ByVal crTabOstPodTip As String, _
                                         ByVal crTabSum As String) As Boolean

        Dim Dlz As Integer
        Dim Loop1 As Integer
        Dim BrPod As Integer
        Dim NizPod() As String

        ZaglavieXML(sImeFajl)

        strw.WriteLine("<Izvestaj KojTipIzv=""C"" />")

        strw.WriteLine("<CrTabDef CrTabKlucRed=""" & crTabKlucRed & """" & _
                            " CrTabKlucRedTip=" & """" & crTabKlucRedTip & """" & _
                            " CrTabKlucKol=" & """" & crTabKlucKol & """" & _
                            " CrTabKlucTip=" & """" & crTabKlucTip & """" & _
                            " CrTabPodatoci=" & """" & crTabPodatoci & """" & _
                            " CrTabPodatTip=" & """" & crTabPodatTip & """" & _
                            " CrTabOstPod=" & """" & crTabOstPod & """" & _
                            " CrTabOstPodTip=" & """" & crTabOstPodTip & """" & _
                            " CrTabSum=" & """" & crTabSum & """" & _
                            " />")

        ' The key column takes its ImeId from crTabKlucRed, is 7 wide, string type, and not
        ' summed. The fixed ImePodel name column follows at width 30.
        strw.WriteLine("<Red ImeId=""" & crTabKlucRed & """" & _
                            " Naslov=" & """" & "[ifra" & """" & _
                              " Formula=" & """" & """" & _
                              " Sirina=" & """" & "7" & """" & _
                              " DaliSuma=" & """" & "N" & """" & _
                              " KojTip=" & """" & "S" & """" & _
                              " Font=" & """" & """" & _
                              " Kod=" & """" & """" & _
                              " />")

        strw.WriteLine("<Red ImeId=""ImePodel"" Naslov=""Ime"" Formula="""" Sirina=""30"" DaliSuma=""N"" KojTip=""S"" Font="""" Kod=""""" & _
                       " />")

        ' crTabPodatoci is a space-separated list of column names. For "Kol Izn", IndexOf gives 3,
        ' Split gives {"Kol","Izn"}, and BrPod is 1, so the loops run 0 to 1. With no space, or
        ' only a leading space where IndexOf is 0, the whole string becomes one column. Two spaces
        ' in a row produce an empty name and so a row with ImeId "".
        Dlz = crTabPodatoci.IndexOf(" ")

        BrPod = 0
        ' Starts as an empty array, and both branches below replace it, so the loops never see it
        ' empty.
        ReDim NizPod(-1)

        If Dlz > 0 Then
            NizPod = Split(crTabPodatoci, " ")
            BrPod = UBound(NizPod)
        Else
            ReDim NizPod(0)
            NizPod(0) = crTabPodatoci
        End If

        ' One numeric, summed, 10-wide column per name, with the name used as both ImeId and
        ' title.
        For Loop1 = 0 To BrPod
            With strw
                .WriteLine("<Red ImeId=""" & NizPod(Loop1) & """" & _
                            " Naslov=" & """" & NizPod(Loop1).ToString & """" & _
                              " Formula=" & """" & """" & _
                              " Sirina=" & """" & "10" & """" & _
                              " DaliSuma=" & """" & "D" & """" & _
                              " KojTip=" & """" & "N" & """" & _
                              " Font=" & """" & """" & _
                              " Kod=" & """" & """" & _
                              " />")
            End With
        Next

        ' A second pass adds the totals after all data columns. For {"Kol","Izn"} it writes
        ' crSum_Kol titled Vk.Kol, then crSum_Izn titled Vk.Izn.
        For Loop1 = 0 To BrPod
            With strw
                .WriteLine("<Red ImeId=""crSum_" & NizPod(Loop1) & """" & _
                            " Naslov=" & """" & "Vk." & NizPod(Loop1).ToString & """" & _
                             " Formula=" & """" & """" & _
                              " Sirina=" & """" & "10" & """" & _
                              " DaliSuma=" & """" & "D" & """" & _
                              " KojTip=" & """" & "N" & """" & _
                              " Font=" & """" & """" & _
                              " Kod=" & """" & """" & _
                              " />")
            End With
        Next


        ' KrajXML closes the writer, so any further row needs a new ZaglavieXML call first.
        PraznaKolona()

        KrajXML()

    End Function

    ''' <summary>
    ''' Flush precedes Close so buffered rows reach the file before the writer and its stream are
    ''' released.
    ''' </summary>
    Public Shared Function KrajXML() As Boolean
        With strw
            .WriteLine("</NewDataSet>")
            .Flush()
            .Close()
        End With
    End Function
    ''' <summary>
    ''' Adds a 4-wide string column with an empty title and an empty DaliSuma. The ImeId is fixed,
    ''' so calling it twice for one file writes two rows named prazen_00.
    ''' </summary>
    Public Shared Function PraznaKolona() As Boolean
        With strw
            .WriteLine("<Red ImeId=""prazen_00"" Naslov=""" & """" & _
                             " Formula=" & """" & """" & _
                              " Sirina=" & """" & "4" & """" & _
                              " DaliSuma=" & """" & """" & _
                              " KojTip=" & """" & "S" & """" & _
                              " Font=" & """" & """" & _
                              " Kod=" & """" & """" & _
                              " />")
        End With
    End Function

End Class
