' Helpers for the posting generator that turns a material document into general-ledger lines,
' split by division and article account. NajdiDivPoArtPoKto reads per-tax-rate rows from a stored
' procedure and sums them per division and article account. NajdiIznosPoArt then picks one amount
' from such a total, chosen by the suffix of the automatic-posting rule's KojIznos, and applies
' the sign and rounding. DajTocnoKontoSporedArtikal works out the account to post to, and
' VnesiVoGlk decides whether a line is posted at all and adjusts its description and account.
' Database work goes through the shared connection cn, and cash-entry IDs gathered by
' NajdiIznosOdKasStav come back through a ByRef comma-separated string.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.UI.WebControls

Partial Public Class obrKniz
    Inherits ObrOpst

#Region "Generator na knizenje"

#Region "Procedura za naof?anje vreednost na del od knizenje od eden dokument"
    ''' <summary>
    ''' Fills two arrays from one stored-procedure call. wVredPOsnDiv gets one element per reader
    ''' row, and wVredDiv gets one element per distinct Sifra_Div and KtoOdArt pair, holding that
    ''' pair's rows summed. On any exception it shows the message and returns False, and the arrays
    ''' keep whatever was built up to that point.
    ''' </summary>
    Private Shared Function NajdiDivPoArtPoKto _
            (ByVal TekMatDok As MatDokumenti, _
             ByVal wImaDanok As String, _
             ByVal OdZbiren As Boolean, _
             ByRef wVredPOsnDiv() As VredOdDok, _
             ByRef wVredDiv() As VredOdDok) As Boolean

        Dim dr As SqlDataReader
        Dim cmd As New SqlCommand

        Dim Ind1 As Integer

        ' Ind3 and Ind4 hold the last used index of each output array, so -1 means empty.
        Dim Ind3 As Integer = -1
        Dim Ind4 As Integer = -1

        Dim IstoOE As Boolean = False

        Try

            ' ReDim to -1 gives zero-length arrays, so with no rows the caller gets empty arrays
            ' rather than Nothing, and the For loop over wVredDiv below does not run.
            ReDim wVredPOsnDiv(Ind3)
            ReDim wVredDiv(Ind4)

            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure

                ' OdZbiren selects the procedure for a summary document (parameter @DokrZbID) or
                ' for a single document (@DokrID); both receive the same DokrID value.
                If OdZbiren = True Then
                    .CommandText = "sp_IznPoTarPoDokZbPoDivOdArtPoKto"
                    .Parameters.Clear()

                    .Parameters.Add(New SqlParameter("@DokrZbID", TekMatDok.DokrID))
                Else
                    .CommandText = "sp_IznPoTarPoDokPoDivOdArtPoKto"
                    .Parameters.Clear()

                    .Parameters.Add(New SqlParameter("@DokrID", TekMatDok.DokrID))
                End If

                ' wImaDanok is sent to the procedure and is also tested below to decide whether
                ' DokDDV_Malo is read.
                .Parameters.Add(New SqlParameter("@ImaDanok", wImaDanok))

                dr = .ExecuteReader()
            End With

            With dr
                Do While .Read
                    'LINK: generator na knizenje so kt. se formiraat stavkite 
                    'na osnova na vnaesen dokument

                    Ind3 = Ind3 + 1
                    ' Each row gets a new element, so the "+" accumulations below start from the
                    ' new element's defaults and in effect copy this row's values.
                    ReDim Preserve wVredPOsnDiv(Ind3)

                    wVredPOsnDiv(Ind3).POsn = ObjVoDec(!POsn)
                    wVredPOsnDiv(Ind3).KtoOdArt = ObjVoStr(!Kto_Anal).Trim
                    wVredPOsnDiv(Ind3).Sifra_Div = ObjVoStr(!Sifra_Div)

                    wVredPOsnDiv(Ind3).Dok_NetoBezDDV = wVredPOsnDiv(Ind3).Dok_NetoBezDDV + ObjVoDec(!Dok_NetoBezDDV)
                    wVredPOsnDiv(Ind3).Dok_DDV = wVredPOsnDiv(Ind3).Dok_DDV + ObjVoDec(!Dok_DDV)

                    wVredPOsnDiv(Ind3).Mag_Nab = wVredPOsnDiv(Ind3).Mag_Nab + ObjVoDec(!Mag_Nab)
                    wVredPOsnDiv(Ind3).Mag_DDV = wVredPOsnDiv(Ind3).Mag_DDV + ObjVoDec(!Mag_DDV)
                    wVredPOsnDiv(Ind3).Mag_Neto = wVredPOsnDiv(Ind3).Mag_Neto + ObjVoDec(!Mag_Neto)
                    wVredPOsnDiv(Ind3).Mag_SoDDV = wVredPOsnDiv(Ind3).Mag_SoDDV + ObjVoDec(!Mag_SoDDV)

                    wVredPOsnDiv(Ind3).Dok_Rabat = wVredPOsnDiv(Ind3).Dok_Rabat + ObjVoDec(!Dok_Rabat)
                    wVredPOsnDiv(Ind3).DokNeto_PredRabat = wVredPOsnDiv(Ind3).DokNeto_PredRabat + ObjVoDec(!DokNeto_PredRabat)

                    ' The two differences depend on direction. For sVlIzl "V" with Mag_Neto 120,
                    ' Dok_NetoBezDDV 100 and Mag_Nab 90, Mag_NetoRazl is 20 and Mag_NetoRazlNab is
                    ' 30. For any other direction, the same figures give 30 and 10.
                    If TekMatDok.sVlIzl = "V" Then
                        wVredPOsnDiv(Ind3).Mag_NetoRazl = wVredPOsnDiv(Ind3).Mag_Neto - wVredPOsnDiv(Ind3).Dok_NetoBezDDV
                        wVredPOsnDiv(Ind3).Mag_NetoRazlNab = wVredPOsnDiv(Ind3).Mag_Neto - wVredPOsnDiv(Ind3).Mag_Nab
                    Else
                        wVredPOsnDiv(Ind3).Mag_NetoRazl = wVredPOsnDiv(Ind3).Mag_Neto - wVredPOsnDiv(Ind3).Mag_Nab
                        wVredPOsnDiv(Ind3).Mag_NetoRazlNab = wVredPOsnDiv(Ind3).Dok_NetoBezDDV - wVredPOsnDiv(Ind3).Mag_Nab

                        ' DokDDV_Malo is read only for non-"V" documents with wImaDanok "N"; in
                        ' every other case it stays at its default and adds nothing to the
                        ' division total.
                        If wImaDanok = "N" Then
                            wVredPOsnDiv(Ind3).DokDDV_Malo = wVredPOsnDiv(Ind3).DokDDV_Malo + ObjVoDec(!DokDDV_Malo)
                        End If
                    End If

                    ' These two are set for every row whatever the direction; for non-"V"
                    ' documents Mag_Minus_Nab equals Mag_NetoRazl.
                    wVredPOsnDiv(Ind3).Mag_RazlDokMag = wVredPOsnDiv(Ind3).Dok_NetoBezDDV - wVredPOsnDiv(Ind3).Mag_Neto
                    wVredPOsnDiv(Ind3).Mag_Minus_Nab = wVredPOsnDiv(Ind3).Mag_Neto - wVredPOsnDiv(Ind3).Mag_Nab

                    'LINK: generator za vrednosti na del na knizenje
                    'od nekoj dokument

                    IstoOE = False

                    ' Linear search for an existing total with the same division code and trimmed
                    ' account; on the first row Ind4 is -1, so nothing is searched.
                    For Ind1 = 0 To Ind4
                        If wVredDiv(Ind1).Sifra_Div = wVredPOsnDiv(Ind3).Sifra_Div _
                        AndAlso wVredDiv(Ind1).KtoOdArt.Trim = wVredPOsnDiv(Ind3).KtoOdArt.Trim Then
                            IstoOE = True
                            Exit For
                        End If
                    Next

                    ' With no match, a new total is appended and Ind1 is pointed at it. With a
                    ' match, Exit For has already left Ind1 on the matching index, so the sums
                    ' below always go to the right element.
                    If IstoOE = False Then

                        Ind4 = Ind4 + 1

                        ReDim Preserve wVredDiv(Ind4)

                        wVredDiv(Ind4).Sifra_Div = wVredPOsnDiv(Ind3).Sifra_Div
                        wVredDiv(Ind4).KtoOdArt = wVredPOsnDiv(Ind3).KtoOdArt

                        Ind1 = Ind4

                    End If

                    ' Example: two rows with the same division and account at different tax rates,
                    ' with Dok_NetoBezDDV 100 and 50, give one wVredDiv element holding 150. POsn
                    ' is not carried into wVredDiv.
                    wVredDiv(Ind1).Dok_NetoBezDDV = wVredDiv(Ind1).Dok_NetoBezDDV + wVredPOsnDiv(Ind3).Dok_NetoBezDDV
                    wVredDiv(Ind1).Dok_DDV = wVredDiv(Ind1).Dok_DDV + wVredPOsnDiv(Ind3).Dok_DDV

                    wVredDiv(Ind1).Mag_Nab = wVredDiv(Ind1).Mag_Nab + wVredPOsnDiv(Ind3).Mag_Nab
                    wVredDiv(Ind1).Mag_DDV = wVredDiv(Ind1).Mag_DDV + wVredPOsnDiv(Ind3).Mag_DDV
                    wVredDiv(Ind1).Mag_Neto = wVredDiv(Ind1).Mag_Neto + wVredPOsnDiv(Ind3).Mag_Neto
                    wVredDiv(Ind1).Mag_SoDDV = wVredDiv(Ind1).Mag_SoDDV + wVredPOsnDiv(Ind3).Mag_SoDDV

                    wVredDiv(Ind1).Dok_Rabat = wVredDiv(Ind1).Dok_Rabat + wVredPOsnDiv(Ind3).Dok_Rabat
                    wVredDiv(Ind1).DokNeto_PredRabat = wVredDiv(Ind1).DokNeto_PredRabat + wVredPOsnDiv(Ind3).DokNeto_PredRabat

                    wVredDiv(Ind1).Mag_NetoRazl = wVredDiv(Ind1).Mag_NetoRazl + wVredPOsnDiv(Ind3).Mag_NetoRazl
                    wVredDiv(Ind1).Mag_NetoRazlNab = wVredDiv(Ind1).Mag_NetoRazlNab + wVredPOsnDiv(Ind3).Mag_NetoRazlNab

                    wVredDiv(Ind1).DokDDV_Malo = wVredDiv(Ind1).DokDDV_Malo + wVredPOsnDiv(Ind3).DokDDV_Malo
                    wVredDiv(Ind1).Mag_RazlDokMag = wVredDiv(Ind1).Mag_RazlDokMag + wVredPOsnDiv(Ind3).Mag_RazlDokMag
                    wVredDiv(Ind1).Mag_Minus_Nab = wVredDiv(Ind1).Mag_Minus_Nab + wVredPOsnDiv(Ind3).Mag_Minus_Nab
                Loop
            End With

            dr.Close()

        Catch ex As Exception
            ' The nested Try lets the cleanup go ahead even when dr was never assigned, because
            ' the failure of Close is swallowed.
            MessageBox.Show(ex.Message)

            Try
                dr.Close()
            Catch ex1 As Exception

            End Try
            NajdiDivPoArtPoKto = False
            Exit Function
        End Try

        NajdiDivPoArtPoKto = True
    End Function

#End Region


#Region "Procedura za vnesuvanje vo GLK"
    ''' <summary>
    ''' Returns False with no changes only when both Izn and IznDev are zero, which means no line
    ''' for this amount. Otherwise it may rewrite the ByRef Opis and NaKonto and returns True.
    ''' </summary>
    Private Shared Function VnesiVoGlk _
        (ByVal Izn As Decimal, _
         ByVal IznDev As Decimal, _
         ByVal MAvtKont As AvtKontOE, _
         ByVal wTekMatDok As MatDokumenti, _
         ByVal wTekNalog As Knizi, _
         ByVal ZapisiVrski As String, _
         ByRef Opis As String, _
         ByRef NaKonto As String) As Boolean

        If Izn = 0 Then
            If IznDev = 0 Then
                VnesiVoGlk = False
                Exit Function
            End If
        End If

        ' For non-cumulative rules, accounts starting with 663 take the document's sIdenBr as
        ' description. On foreign-currency orders (Dev "D" with a currency set) for "I" documents,
        ' accounts starting with 75 take sOpis, and the description is then cut to 40 characters.
        If MAvtKont.Kumul <> "D" Then

            If MAvtKont.Kto_Anal.StartsWith("663") = True Then
                Opis = wTekMatDok.sIdenBr
            End If

            If wTekNalog.Dev = "D" And wTekMatDok.KojaVal <> "" Then
                If wTekNalog.VlIzl = "I" Then
                    If MAvtKont.Kto_Anal.StartsWith("75") = True Then
                        Opis = wTekMatDok.sOpis
                    End If
                End If

                ' Mid is 1-based, so this keeps the first 40 characters.
                If Opis.Length > 40 Then Opis = Mid(Opis, 1, 40)
            End If

        End If

        ' Kto_OdDok "D" takes the document's account, and "K" takes KontoOdKup only when it is
        ' non-empty. Any other value leaves NaKonto as the caller passed it.
        If MAvtKont.Kto_OdDok = "D" Then
            NaKonto = wTekMatDok.sKonto
        ElseIf MAvtKont.Kto_OdDok = "K" Then
            If wTekMatDok.KontoOdKup <> "" Then
                NaKonto = wTekMatDok.KontoOdKup

            End If
        End If

        ' This runs after the description step above, so when ZapisiVrski is "N" and DaliKupuv is
        ' neither "D" nor "K", the formatted OE/document-type/number replaces any description set
        ' earlier.
        If ZapisiVrski = "N" Then
            MAvtKont.Kumul = "N"
            If MAvtKont.DaliKupuv <> "D" And MAvtKont.DaliKupuv <> "K" Then
                Opis = (UnvFormat.OeDokBroj(wTekMatDok.sOEDok, wTekNalog.iTipDok.ToString, wTekMatDok.sBrDok))
            End If
        End If

        VnesiVoGlk = True
    End Function
#End Region

#Region "Procedura za utvrduvanje dali ima vneseno knizenje po konto od artikal"
    ''' <summary>
    ''' Returns True on the first rule whose document type matches the order, whose OE matches the
    ''' document and whose Po_Art_Kto is "D"; with no such rule it returns False.
    ''' </summary>
    Private Shared Function DaliImaKnizPoKontaOdArt _
        (ByVal TekMatDok As MatDokumenti, _
         ByRef TekNalog As Knizi, _
         ByVal MAvtKont() As AvtKontOE) As Boolean

        Dim Ind As Integer

        DaliImaKnizPoKontaOdArt = False

        For Ind = 0 To UBound(MAvtKont)
            If MAvtKont(Ind).Sifra_Dok = TekNalog.iTipDok.ToString _
            And MAvtKont(Ind).Sifra_OE = TekMatDok.sOEDok _
            AndAlso MAvtKont(Ind).Po_Art_Kto = "D" Then

                DaliImaKnizPoKontaOdArt = True
                Exit For
            End If
        Next

    End Function

#End Region


#Region "Procedura za iznaogjanje sporedba na konto od mapiranje artikal konto, vo tabela BazaAvtKontArtMap"
    ''' <summary>
    ''' Resolves NaKonto in order. First it uses the KtoKniz of a map entry whose trimmed KtoAvtKont
    ''' and KtoArt equal the rule and article accounts. Failing that, when MozeBezMap is not "D", it
    ''' appends the analytic account's Sufiks_Avt to the rule account, so "2200" with suffix "01"
    ''' gives "220001". When MozeBezMap is "D", it uses the article account, or else the rule
    ''' account.
    ''' </summary>
    Private Shared Function DajTocnoKontoSporedArtikal _
    (ByVal bAvtKontArtMap() As BazaAvtKontArtMap.StrArtKontMap, _
    ByRef NaKonto As String, _
    ByVal KontoOdAvtKont As String, _
    ByVal KontoOdArt As String, _
    ByVal wTekDok As MatDokumenti, _
    ByVal wSifDok As String, _
    ByVal MozeBezMap As String) As Boolean
        Dim IsIst As Boolean = False
        Dim Ind As Integer

        ' With no map loaded, the function leaves at once with its default False and NaKonto
        ' untouched, so the MozeBezMap fallback is not reached either.
        If bAvtKontArtMap Is Nothing Then
            Exit Function
        End If

        KontoOdArt = ObjVoStr(KontoOdArt)

        For Ind = 0 To UBound(bAvtKontArtMap)
            If bAvtKontArtMap(Ind).KtoAvtKont.Trim = KontoOdAvtKont.Trim _
            AndAlso bAvtKontArtMap(Ind).KtoArt.Trim = KontoOdArt.Trim Then
                NaKonto = bAvtKontArtMap(Ind).KtoKniz

                IsIst = True

                Exit For
            End If
        Next

        If IsIst = False Then
            If MozeBezMap <> "D" Then

                Dim wAnal As New BazaAnal
                Dim wGreska As Greski

                ' If the analytic account cannot be loaded, the function returns False.
                If wAnal.Podigni(KontoOdAvtKont, PodigniOpcii.Postoecki, wGreska) = True Then

                    ' An empty suffix shows the "morasufixkto" message with the account and
                    ' formatted document number, and returns False with NaKonto unchanged.
                    If wAnal.Sufiks_Avt = "" Then
                        Msg.Por("morasufixkto", KontoOdAvtKont + " dok." + UnvFormat.OeDokBroj(wTekDok.sOEDok, wSifDok, wTekDok.sBrDok))

                        DajTocnoKontoSporedArtikal = False

                        Exit Function
                    End If

                    NaKonto = KontoOdAvtKont + wAnal.Sufiks_Avt
                Else
                    DajTocnoKontoSporedArtikal = False
                    Exit Function
                End If

            Else
                ' A blank or whitespace-only article account falls back to the rule's own account.
                If KontoOdArt.Trim <> "" Then
                    NaKonto = KontoOdArt
                Else
                    NaKonto = KontoOdAvtKont
                End If
            End If
        End If

        DajTocnoKontoSporedArtikal = True
    End Function
#End Region

#Region "Procedura za naogjanje iznos od artikal"
    'LINK: Procedura za naogjanje iznos od artikal
    Private Shared Sub NajdiIznosPoArt _
            (ByRef qIzn As Decimal, _
             ByRef sCmdAzurKas As String, _
             ByRef qIznDev As Decimal, _
             ByRef qTekKojaVal As String, _
             ByVal MAvtKont As AvtKontOE, _
             ByVal qVredOdDok As VredOdDok, _
             ByVal SiteVredDok() As VredOdDok, _
             ByVal wTekTekMatDok As MatDokumenti, _
             ByVal wTekTekNalog As Knizi, _
             ByVal Zaokr As String)

        Dim Ind As Integer

        ' The amount is chosen by the first matching suffix of KojIznos. If no suffix matches,
        ' qIzn keeps the value the caller passed ByRef, and the sign and rounding below still
        ' apply.
        If MAvtKont.KojIznos.EndsWith("dok-netobezddv") = True Then
            qIzn = qVredOdDok.Dok_NetoBezDDV

        ElseIf MAvtKont.KojIznos.EndsWith("dok-zadolz") = True Then
            qIzn = qVredOdDok.Dok_NetoBezDDV + qVredOdDok.Dok_DDV

        ElseIf MAvtKont.KojIznos.EndsWith("dok-ddv") = True Then
            qIzn = qVredOdDok.Dok_DDV

        ElseIf MAvtKont.KojIznos.EndsWith("doksoddvodtar") = True Then
            ' DokDDV_Malo is non-zero only when NajdiDivPoArtPoKto read it, that is for non-"V"
            ' documents with ImaDanok "N".
            qIzn = qVredOdDok.Dok_NetoBezDDV + qVredOdDok.DokDDV_Malo

        ElseIf MAvtKont.KojIznos.EndsWith("dokddv-malo") = True Then
            qIzn = qVredOdDok.DokDDV_Malo

        ElseIf MAvtKont.KojIznos.EndsWith("dok-netopredrabat") = True Then
            qIzn = qVredOdDok.DokNeto_PredRabat

        ElseIf MAvtKont.KojIznos.EndsWith("dok-netorabat") = True Then
            qIzn = qVredOdDok.Dok_Rabat

        ElseIf MAvtKont.KojIznos.EndsWith("mag-netorazl") = True Then
            qIzn = qVredOdDok.Mag_NetoRazl

        ElseIf MAvtKont.KojIznos.EndsWith("mag-netorazlnab") = True Then
            qIzn = qVredOdDok.Mag_NetoRazlNab

        ElseIf MAvtKont.KojIznos.EndsWith("mag-neto") = True Then
            qIzn = qVredOdDok.Mag_Neto

        ElseIf MAvtKont.KojIznos.EndsWith("mag-soddv") = True Then
            qIzn = qVredOdDok.Mag_SoDDV

        ElseIf MAvtKont.KojIznos.EndsWith("mag-ddv") = True Then
            qIzn = qVredOdDok.Mag_DDV

        ElseIf MAvtKont.KojIznos.EndsWith("fin-iznos") = True _
               Or MAvtKont.KojIznos.EndsWith("odob-cnadzor") = True Then

            'fin-iznos mora sekogas da e pozitiven, zatoa ne go zema toc200, tuku go zema dToc200
            qIzn = Math.Round(wTekTekMatDok.dToc200, 2)

            ' Currency amount and currency code are set only for foreign-currency orders on "I"
            ' documents with rules marked DaliDev "D"; otherwise qIznDev and qTekKojaVal keep the
            ' caller's values.
            If wTekTekNalog.Dev = "D" And wTekTekMatDok.sVlIzl = "I" AndAlso MAvtKont.DaliDev = "D" Then
                qIznDev = wTekTekMatDok.DevIznos

                qTekKojaVal = wTekTekMatDok.KojaVal
            End If

        ElseIf MAvtKont.KojIznos.EndsWith("mag-nab") = True Then
            qIzn = qVredOdDok.Mag_Nab

        ElseIf MAvtKont.KojIznos.EndsWith("fin-devkalk") = True _
        Or MAvtKont.KojIznos.EndsWith("car-ddv") = True _
        Or MAvtKont.KojIznos.EndsWith("dom-ddv") = True Then
            ' These three kinds take the same figure as mag-nab.
            qIzn = qVredOdDok.Mag_Nab

        ElseIf MAvtKont.KojIznos.EndsWith("osn-ddv") = True Then
            ' The base is worked back from VAT as Dok_DDV / (POsn / 100), so Dok_DDV 18 at POsn 18
            ' gives 100.00. With rule rate 0, the loop overwrites rather than sums, so the last
            ' positive-rate element wins, and the result is 0 if there is none.
            If MAvtKont.POsn = 0 Then
                qIzn = 0

                For Ind = 0 To UBound(SiteVredDok)
                    If SiteVredDok(Ind).POsn > 0 Then
                        qIzn = Math.Round(SiteVredDok(Ind).Dok_DDV / (SiteVredDok(Ind).POsn / 100), 2)
                    End If
                Next
            Else
                ' With a non-zero rule rate, a non-positive POsn on qVredOdDok leaves qIzn as it
                ' came in.
                If qVredOdDok.POsn > 0 Then
                    qIzn = Math.Round(qVredOdDok.Dok_DDV / (qVredOdDok.POsn / 100), 2)
                End If
            End If

        ElseIf MAvtKont.KojIznos.EndsWith("dok-mag") = True Then
            qIzn = qVredOdDok.Mag_RazlDokMag

        ElseIf MAvtKont.KojIznos.EndsWith("mag-minus-nab") = True Then
            qIzn = qVredOdDok.Mag_Minus_Nab

        ElseIf MAvtKont.KojIznos.EndsWith("kasa") = True Then
            ' Cash amount is (Toc200-Danok1-Danok2)*Kasa/(100-Kasa), and only rows with Kasa below
            ' 100 are selected, which keeps the divisor above zero. A base of 950 with Kasa 5
            ' gives 950*5/95 = 50.
            Dim ComDavadeni As New SqlCommand( _
                                "SELECT (Toc200-Danok1-Danok2)*Kasa/(100-kasa) " & _
                                "from Dokr WHERE Sifra_OE=@Sifra_OE" _
                                 + " AND Sifra_Dok=@Sifra_Dok" _
                                 + " AND Broj_Dok=@Broj_Dok AND Kasa<100", cn)
            ComDavadeni.Parameters.Add(New SqlParameter("@Sifra_OE", wTekTekMatDok.sOEDok))
            ComDavadeni.Parameters.Add(New SqlParameter("@Sifra_Dok", wTekTekNalog.iTipDok.ToString))
            ComDavadeni.Parameters.Add(New SqlParameter("@Broj_Dok", wTekTekMatDok.sBrDok))

            qIzn = Math.Round(ObjVoDec(ComDavadeni.ExecuteScalar), 2)

        ElseIf MAvtKont.KojIznos.EndsWith("blagajna") = True Then
            ' sCmdAzurKas is passed on ByRef and comes back with the IDs of the cash entries used,
            ' comma-separated.
            qIzn = NajdiIznosOdKasStav(MAvtKont.Kto_Anal, MAvtKont.DP, wTekTekNalog.iSifNal.ToString, wTekTekMatDok.Datum_Dok, wTekTekMatDok.sOEDok, sCmdAzurKas)

        ElseIf MAvtKont.KojIznos.EndsWith("akciza") = True Then
            Dim cmdAzAk As New SqlCommand
            With cmdAzAk
                .Connection = cn
                .CommandType = CommandType.StoredProcedure

                .CommandText = "sp_IznAkcizaZaKniz"

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_OE", wTekTekMatDok.sOEDok))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wTekTekNalog.iTipDok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wTekTekMatDok.sBrDok))
                ' @DaliNadom is sent only when TekParam.Zemjod is "D"; otherwise the parameter is
                ' left out of the call.
                If TekParam.Zemjod = "D" Then
                    .Parameters.Add(New SqlParameter("@DaliNadom", "D"))
                End If
                .Parameters.Add(New SqlParameter("@IznAkciza", SqlDbType.Decimal, 2))
                .Parameters("@IznAkciza").Direction = ParameterDirection.Output
                .Parameters("@IznAkciza").Scale = 2
                .Parameters("@IznAkciza").Value = 0

                .ExecuteNonQuery()

            End With

            ' The output parameter holds the procedure's result only after ExecuteNonQuery has
            ' run.
            qIzn = ObjVoDec(cmdAzAk.Parameters("@IznAkciza").Value)
        End If

        ' The sign is applied after the amount is chosen, for every kind including fin-iznos.
        If MAvtKont.PlusMinus = "-" Then
            qIzn = qIzn * (-1)
        End If

        ' fin-iznos is already rounded to 2 decimals and skips this step; every other kind,
        ' odob-cnadzor included, goes through ZaokrStavKniz.
        If MAvtKont.KojIznos.EndsWith("fin-iznos") = False Then
            qIzn = ZaokrStavKniz(qIzn, Zaokr)
        End If
    End Sub

#End Region

#Region "Procedura za zaokruvanje na stavkite od Kniz"
    ''' <summary>
    ''' Zaokr "5" uses Zaokr5, and "0" rounds to whole units through UnvZaokr. Any other value
    ''' returns the number unchanged.
    ''' </summary>
    Private Shared Function ZaokrStavKniz(ByVal wNum As Decimal, ByVal Zaokr As String) As Decimal
        If Zaokr = "5" Then
            wNum = Zaokr5(wNum)
        End If

        If Zaokr = "0" Then
            wNum = UnvZaokr.Zaokr(wNum, 0)
        End If

        Return wNum
    End Function
#End Region

#Region "Procedura za naogjanje na iznos od kasovni stavki"
    Private Shared Function NajdiIznosOdKasStav _
        (ByVal wKonto As String, _
         ByVal wDP As String, _
         ByVal wSifNal As String, _
         ByVal wDatNal As Date, _
         ByVal wSifOE As String, _
         ByRef wKasID As String) As Decimal
        Dim dr As SqlDataReader

        Dim TekCmd As New SqlCommand
        Dim wIznos As Decimal = 0

        Try

            With TekCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure

                .CommandText = "sp_DajIznosOdKasStav"

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Nal", wSifNal))
                .Parameters.Add(New SqlParameter("@Datum_Nal", wDatNal))
                .Parameters.Add(New SqlParameter("@Kto_Anal", wKonto))
                .Parameters.Add(New SqlParameter("@DP", wDP))
                .Parameters.Add(New SqlParameter("@Sifra_OE", wSifOE))

                .Parameters.Add(New SqlParameter("@Iznos", SqlDbType.Decimal))
                .Parameters("@Iznos").Direction = ParameterDirection.Output
                .Parameters("@Iznos").Scale = 2
                .Parameters("@Iznos").Value = ""

                dr = .ExecuteReader()
            End With

            With dr
                Do While .Read
                    If wKasID <> "" Then
                        wKasID = wKasID + ","
                    End If

                    wKasID = wKasID + Convert.ToString(dr!KStaID)

                Loop
                ' The reader must be closed before the output parameter is read, because ADO.NET
                ' fills output parameters only after the reader is closed.
                .Close()
            End With

            ' Reached only when no exception occurred; on failure wIznos stays 0.
            wIznos = ObjVoDec(TekCmd.Parameters("@Iznos").Value)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        NajdiIznosOdKasStav = wIznos

    End Function
#End Region

#End Region


End Class
