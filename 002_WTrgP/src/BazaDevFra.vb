' Holds one document header (currency, rate, customer, transport and bank text) together with its
' line items, loads and saves them through stored procedures, and keeps a linked BazaDokr
' (MojDokr) in step. Setting the key properties clears the number and reloads when the key is
' complete; loading the header fills the fields through Smesti, and PodigniDodatno then reads the
' lines and refreshes MojDokr. Setting MatDevFraStavki builds a parallel bStavr array and refills
' MojDokr through PopolniDokr. On save, lines are keyed by bDevFraId and MojDokr is saved or
' deleted on the same command transaction. MojDokr.Znak sets the sign of every amount and quantity
' sent.
Option Explicit On 
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

''' <summary>
''' Overrides the BazaOpstObj hooks for parameters, storing read rows and extra work around save and
''' delete. Every database call here is a stored procedure except the number lookup in SledenBroj,
''' which runs plain SQL.
''' </summary>
Public Class BazaDevFra
    Inherits BazaOpstObj

    ''' <summary>
    ''' The three key parts are kept as text; ParamKluc converts them to numbers, so they must hold
    ''' numeric text whenever a keyed command is built.
    ''' </summary>
    Private bSifra_oe As String
    Private bSifra_dok As String
    Private bBrojDevF As String
    ''' <summary>
    ''' Database ID of the header. SmestiID sets it after an insert and Smesti sets it after a load.
    ''' ParamKlucID sends it to every line-item and delete procedure, so it must be set before lines
    ''' are written or read.
    ''' </summary>
    Private bDevFraId As Int32
    Private bRok As Integer 'BrRok
    Private bStorno As String
    Private bSifra_Nal As String
    Private bBroj_Nal As Int32
    Private bECD As String
    Private bOpis As String
    Private bDatum_Dok As Date
    Private bKurs As Decimal
    Private bKojaVal As String
    Private bKojaSmetka As String
    Private bTekstPosle As String
    Private bTekstPred As String
    Private bIspratnica As String
    Private bSwift As String
    Private bBanka As String
    Private bVozilo As String
    Private bKoleti As Decimal
    Private bPaleti As Decimal
    Private bBruto As Decimal
    Private bNeto As Decimal
    Private bSifra_Kup As String
    Private bKto As String
    Private bIdentif_Br As String
    ''' <summary>
    ''' Kept as entered; the sign from MojDokr.Znak is applied only in ParamOpst.
    ''' </summary>
    Private bDevIznos As Decimal
    Private bUsluzna As String
    Private bIznPrevoz As Decimal
    Private bSifra_Pat As String
    Private bDaliRokKontr As String
    Private bPrenesen As String
    Private bSMST As String
    Private bVleciPlanskaC As String
    Private bAltKolicDali As String
    Private bDobavStavrKoga As String

    ''' <summary>
    ''' True when any line read by DodeliStavkiOdReader has StPOsn above zero; no other method here
    ''' sets it except the resets.
    ''' </summary>
    Private bSoDanok As Boolean = False
    Private bDenLogo As String
    Private bSifra_Div As String
    Private bParitet As String

    ''' <summary>
    ''' Key given to the public Podigni overload. Only ParamKluc_OdParam reads it, so a load by
    ''' these values leaves the b key fields as they were.
    ''' </summary>
    Private pSifra_oe As String
    Private pSifra_dok As String
    Private pBrojDevF As String

    ''' <summary>
    ''' Linked document kept in step with this header. PopolniDokr refills it, the key setters pass
    ''' the key on, and DodatnoNov and DodatnoBrisi save or delete it in the same transaction.
    ''' </summary>
    Private MojDokr As New BazaDokr
    ''' <summary>
    ''' Built only by the MatDevFraStavki setter, one entry per line in the same index order, and
    ''' handed to MojDokr.Stavki.
    ''' </summary>
    Private bStavr() As Stavr
    ''' <summary>
    ''' Lines written by CistoDodatnoNov and filled by DodeliStavkiOdReader or the Kopiraj methods;
    ''' Nothing and a zero-length array both mean no lines.
    ''' </summary>
    Private bMatDevFraStav() As DevFraStavki
    ''' <summary>
    ''' Key of a linked order, public as fields and also through properties; ParamOpst sends each
    ''' part as null when empty.
    ''' </summary>
    Public bRealOe As String
    Public bRealDok As String
    Public bRealBroj As String
    Private bParcZatvNar As String
    Private bSifraObj As String
    Private bImeObj As String

    ''' <summary>
    ''' Both are only passed on to MojDokr (DokrAzMagStavr and DokrMagStavr).
    ''' </summary>
    Private bAzMagStavr As String
    Private bMagStavr() As BazaMagStavr.MagStavrStav

    Private bSifra_kor As String

    Private WithEvents MojNalog As New BazaNalozi

    ''' <summary>
    ''' SmenetBroj is raised by SrediBroj only when a non-empty number was cleared. DodeliOdObj is
    ''' raised after every load through the Podigni overload or SebePodigni, whether the load
    ''' succeeded or not.
    ''' </summary>
    Public Event SmenetBroj()
    Public Event DodeliOdObj()

    Public Overrides Function InternoIme() As String
        Return "DevFra"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_oe = ""
        bSifra_dok = ""
        bBrojDevF = ""
    End Sub

    ''' <summary>
    ''' Stores only the org unit code; the document code and number keep their values.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_oe = Sifra
    End Sub

    ''' <summary>
    ''' Resets the non-key state. Kurs starts at 1 and the date at today, so a fresh object passes
    ''' the VoRed rate check. The two line arrays become zero-length while bMagStavr becomes
    ''' Nothing. The org-unit flags and the p key fields are left as they are.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bRok = 0
        bSifra_Nal = ""
        bBroj_Nal = 0
        bDevFraId = 0
        bECD = ""
        bOpis = ""
        bDatum_Dok = Date.Today
        bKurs = 1
        bKojaVal = ""
        bStorno = ""
        bKto = ""
        bSifra_Kup = ""
        bKojaSmetka = ""

        bTekstPosle = ""
        bTekstPred = ""
        bIspratnica = ""
        bSwift = ""
        bBanka = ""
        bVozilo = ""
        bKoleti = 0

        bPaleti = 0
        bBruto = 0
        bNeto = 0
        bRok = 0
        bIdentif_Br = ""
        bDevIznos = 0
        bIznPrevoz = 0
        bSifra_Pat = ""
        bPrenesen = ""
        bSMST = ""

        bSifra_Div = ""
        bUsluzna = ""

        bSoDanok = False
        bDenLogo = ""
        bParitet = ""

        bRealOe = ""
        bRealDok = ""
        bRealBroj = ""
        bParcZatvNar = ""
        bSifraObj = ""
        bImeObj = ""

        bSifra_kor = ""

        ' ReDim to -1 gives a zero-length array, so UBound returns -1 and the For loops over it
        ' run zero times.
        ReDim bStavr(-1)
        ReDim bMatDevFraStav(-1)

        bMagStavr = Nothing
        bAzMagStavr = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
    End Sub

    ''' <summary>
    ''' When SebePodigni is True the own key (b fields) is sent; otherwise the key stored by the
    ''' public Podigni overload (p fields) is sent.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "SP_PodigniDevFra"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Insert uses the shared parameter set plus the output ID and the InputOutput number
    ''' (ParamOpst with True).
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajDevFra"
            ParamOpst(MojCmd, True)
        End With
    End Sub

    ''' <summary>
    ''' Update sends the same parameters without output ones; the existing key identifies the row.
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniDevFra"
            ParamOpst(MojCmd, False)
        End With
    End Sub

    ''' <summary>
    ''' Delete needs only the database ID, so bDevFraId must already be set.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiDevFra"
            .Parameters.Clear()
            ParamKlucID(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Builds every header parameter. Empty text columns go as DBNull, and the amount takes its
    ''' sign from MojDokr.Znak, with a Znak of 0 treated as 1.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand, ByVal DaliDokrId As Boolean)
        Dim IntBr As Integer = MojDokr.Znak
        If IntBr = 0 Then IntBr = 1
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            ' Storno is always sent as "N"; bStorno is never written back by this method.
            .Parameters.Add(New SqlClient.SqlParameter("@Storno", "N"))
            .Parameters.Add(New SqlClient.SqlParameter("@Ekst_Br", bIdentif_Br))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_dok", bDatum_Dok))
            .Parameters.Add(New SqlClient.SqlParameter("@ECD", bECD))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", bKojaVal))
            .Parameters.Add(New SqlClient.SqlParameter("@Kurs", bKurs))
            ' IIf evaluates both of its arguments; here both are plain values, so that has no
            ' effect.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_kup", IIf(bSifra_Kup = "", DBNull.Value, bSifra_Kup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(bKto = "", DBNull.Value, bKto)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nal", Konv.TxtVoInt16(bSifra_Nal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_nal", IIf(bBroj_Nal = 0, DBNull.Value, bBroj_Nal)))
            ' This is a second number parameter, separate from @Broj_DevF added by ParamKluc, and
            ' it is built with Konv.TxtVoInt.
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Konv.TxtVoInt(bBrojDevF)))

            .Parameters.Add(New SqlClient.SqlParameter("@Swift", bSwift))
            .Parameters.Add(New SqlClient.SqlParameter("@Ispratnica", bIspratnica))
            .Parameters.Add(New SqlClient.SqlParameter("@Banka", bBanka))
            .Parameters.Add(New SqlClient.SqlParameter("@Vozilo", bVozilo))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaSmetka", IIf(bKojaSmetka = "", DBNull.Value, bKojaSmetka)))
            .Parameters.Add(New SqlClient.SqlParameter("@TekstPosle", bTekstPosle))

            .Parameters.Add(New SqlClient.SqlParameter("@Koleti", bKoleti))
            .Parameters.Add(New SqlClient.SqlParameter("@Bruto", bBruto))
            .Parameters.Add(New SqlClient.SqlParameter("@Neto", bNeto))
            .Parameters.Add(New SqlClient.SqlParameter("@Rok_Dosp", bRok))
            ' Example: Znak -1 with bDevIznos 250 or -250 sends -250; Znak 0 becomes 1 and sends
            ' 250.
            .Parameters.Add(New SqlClient.SqlParameter("@DevIznos", IntBr * Math.Abs(bDevIznos)))
            .Parameters.Add(New SqlClient.SqlParameter("@Paleti", bPaleti))

            .Parameters.Add(New SqlClient.SqlParameter("@TekstPred", bTekstPred))
            .Parameters.Add(New SqlClient.SqlParameter("@Usluzna", IIf(bUsluzna = "", DBNull.Value, bUsluzna)))
            .Parameters.Add(New SqlClient.SqlParameter("@DenLogo", IIf(bDenLogo = "", DBNull.Value, bDenLogo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Paritet", IIf(bParitet = "", DBNull.Value, bParitet)))

            .Parameters.Add(New SqlClient.SqlParameter("@Izn_Prevoz", bIznPrevoz))

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(bSifra_Pat = "", DBNull.Value, bSifra_Pat)))

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OeNar", IIf(bRealOe = "", DBNull.Value, bRealOe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", IIf(bRealDok = "", DBNull.Value, bRealDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", IIf(bRealBroj = "", DBNull.Value, bRealBroj)))

            ' Because IIf evaluates both branches, Konv.ObjVoInt runs even when bSifraObj is
            ' empty; its result is then discarded for DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(bSifraObj = "", DBNull.Value, Konv.ObjVoInt(bSifraObj))))

            ' Only the insert asks the procedure for the new ID and lets it return the number;
            ' SmestiID reads both back afterwards.
            If DaliDokrId Then
                .Parameters.Add(New SqlClient.SqlParameter("@DevFraID", SqlDbType.Int))
                .Parameters("@DevFraID").Direction = ParameterDirection.Output
                .Parameters("@Broj_Devf").Direction = ParameterDirection.InputOutput
            End If
        End With
    End Sub

    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean)
        bDevFraId = Convert.ToInt32(NovCmd.Parameters("@DevFraID").Value)
        bBrojDevF = Convert.ToString(NovCmd.Parameters("@Broj_DevF").Value)
    End Sub

    ''' <summary>
    ''' Writes each entry of bMatDevFraStav as one call of sp_ZacuvajDevFraStavk keyed by bDevFraId.
    ''' Quantities are signed with MojDokr.Znak (0 treated as 1). It returns True in every case,
    ''' including when the array is Nothing.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim IntBr As Integer = MojDokr.Znak
        If IntBr = 0 Then IntBr = 1

        If bMatDevFraStav Is Nothing Then Return True

        With MojCmd
            ' The same command is reused for every line, and its parameters are cleared on each
            ' pass. An empty or Nothing array writes no lines.
            For i As Int32 = 0 To UBound(bMatDevFraStav)
                .Parameters.Clear()
                .CommandText = "sp_ZacuvajDevFraStavk"
                ParamKlucID(MojCmd)
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bMatDevFraStav(i).StSifra_Art))
                ' Example: StKolic 12 (or -12) with Znak -1 sends -12; with Znak 1 it sends 12.
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic", IntBr * Math.Abs(bMatDevFraStav(i).StKolic)))
                .Parameters.Add(New SqlClient.SqlParameter("@DevCena", bMatDevFraStav(i).StDevCena))
                .Parameters.Add(New SqlClient.SqlParameter("@Uces", bMatDevFraStav(i).StUces))
                ' The three discounts are kept as fractions in memory and scaled back here: 0.15
                ' is sent as 15, the reverse of the division in DodeliStavkiOdReader.
                .Parameters.Add(New SqlClient.SqlParameter("@UcesOsn", bMatDevFraStav(i).STUcesOsn * 100))
                .Parameters.Add(New SqlClient.SqlParameter("@UcesDod", bMatDevFraStav(i).STUcesDod * 100))
                .Parameters.Add(New SqlClient.SqlParameter("@UcesKol", bMatDevFraStav(i).STUcesKol * 100))
                .Parameters.Add(New SqlClient.SqlParameter("@CenaIznos", bMatDevFraStav(i).StCenaIznos))
                .Parameters.Add(New SqlClient.SqlParameter("@PTar", bMatDevFraStav(i).StPTar))
                .Parameters.Add(New SqlClient.SqlParameter("@POsn", bMatDevFraStav(i).StPOsn))
                .Parameters.Add(New SqlClient.SqlParameter("@DenCena", bMatDevFraStav(i).StDenCena))
                .Parameters.Add(New SqlClient.SqlParameter("@ImeMat", bMatDevFraStav(i).STImeMat))
                ' A blank or whitespace-only value goes as null; otherwise it is sent trimmed.
                If (Trim(bMatDevFraStav(i).STKontrSer) = "") Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KontrSer", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KontrSer", bMatDevFraStav(i).STKontrSer.Trim))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@MagCena", bMatDevFraStav(i).StMagCena))
                .Parameters.Add(New SqlClient.SqlParameter("@Paleti", bMatDevFraStav(i).StPaleti))

                .Parameters.Add(New SqlClient.SqlParameter("@Alt_Kolic", bMatDevFraStav(i).StAltKolic))
                .Parameters.Add(New SqlClient.SqlParameter("@Dobav", bMatDevFraStav(i).StDobav))
                ' These two parameters are left out when blank. The method .Trim is called on the
                ' string, so these fields must not be Nothing; the Kopiraj and reader methods set
                ' them to text for that reason.
                If (bMatDevFraStav(i).SDaliVoIzjava.Trim <> "") Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DaliVoIzjava", bMatDevFraStav(i).SDaliVoIzjava))
                End If
                If (bMatDevFraStav(i).STEdmSto.Trim <> "") Then
                    .Parameters.Add(New SqlClient.SqlParameter("@EdmSto", bMatDevFraStav(i).STEdmSto))
                End If

                ' There is no handler in this method, so an exception leaves the loop and
                ' propagates to the caller with the earlier lines already executed.
                .ExecuteNonQuery()
            Next
        End With

        Return True
    End Function

    ''' <summary>
    ''' Calls VratiPrethSostojba on each object in index order; Nothing means there is nothing to
    ''' restore.
    ''' </summary>
    Private Sub VratiSostZacuvaniObj(ByVal acPametiSostojba() As BazaOpstObj)
        If acPametiSostojba Is Nothing Then Exit Sub
        Dim MojObj As BazaOpstObj
        'se vrakjaat objektite vo
        'prethodnata sostojba koja
        'odgovara na sostojbata vo bazata
        For i As Integer = 0 To UBound(acPametiSostojba)
            MojObj = acPametiSostojba(i)
            MojObj.VratiPrethSostojba()
        Next
    End Sub

    ''' <summary>
    ''' After the lines are written, saves MojDokr on the same transaction unless it is Nedefiniran.
    ''' Each object saved is appended to acPametiSostojba so it can be restored if a later step
    ''' fails. The list starts as Nothing.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim acPametiSostojba() As BazaOpstObj
        If CistoDodatnoNov(MojCmd) Then
            If MojDokr.SostObj <> SostDataObj.Nedefiniran Then
                Dim posNovDokr As New Greski
                posNovDokr.Poraka = ""

                ' Hands this document's number to MojDokr before its save, with PovekeObidi
                ' switched off.
                MojDokr.PostaviBrojDokAkoMoras(bBrojDevF)
                MojDokr.PovekeObidi = False

                ' Uses MojCmd.Transaction, so MojDokr's save commits or rolls back with the header
                ' and lines.
                If Not MojDokr.Zacuvaj(posNovDokr, MojCmd.Transaction) Then
                    ' PrvaGreska keeps only the first error; a later failure never overwrites it.
                    If PrvaGreska.Poraka = "" Then
                        PrvaGreska = posNovDokr
                    End If

                    VratiSostZacuvaniObj(acPametiSostojba)

                    Return False
                End If
                UnvPole.DodajElementBaza(acPametiSostojba, MojDokr)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes every line of this header by bDevFraId. It succeeds only when the procedure's return
    ''' value is 0. A nonzero return value gives False without a message, and only an exception puts
    ''' a message in PrvaGreska.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim BrGreska As Int32
        Dim bRet As Boolean = False


        Try

            With MojCmd


                .CommandText = "sp_BrisiDevFraStavk"
                .Parameters.Clear()
                ParamKlucID(MojCmd)
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue


                .ExecuteNonQuery()


                ' The return value is readable here because ExecuteNonQuery has completed.
                BrGreska = Convert.ToInt32(.Parameters("@greska").Value)
                If (BrGreska = 0) Then
                    bRet = True
                Else
                    bRet = False
                End If
            End With
        Catch ex As Exception
            Dim posBrsGreska As New Greski
            posBrsGreska.Poraka = ex.Message
            If PrvaGreska.Poraka = "" Then
                PrvaGreska = posBrsGreska
            End If
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' An update deletes all stored lines and then writes the current ones and MojDokr again
    ''' through DodatnoNov; if the delete fails, nothing is rewritten.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        If Me.DodBrs(MojCmd) Then
            If Not DodatnoNov(MojCmd) Then Return False
        Else
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Deletion removes the lines first and then MojDokr, the latter only when it was loaded from
    ''' the database.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If DodBrs(MojCmd) Then
        Else
            Return False
        End If
        ' An error from MojDokr.Brisi stays in this local object and is not copied into
        ' PrvaGreska.
        Dim PosGreska As New Greski
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            If Not MojDokr.Brisi(PosGreska, MojCmd.Transaction) Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Convert.ToInt16 and Convert.ToInt32 throw FormatException on empty or non-numeric text, so
    ''' the key must be complete and numeric here; the document code alone goes through
    ''' Konv.TxtVoInt16 instead.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.TxtVoInt16(bSifra_dok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_DevF", Convert.ToInt32(bBrojDevF)))
        End With
    End Sub

    ''' <summary>
    ''' Sends the header ID; it is 0 until a header has been loaded or inserted.
    ''' </summary>
    Private Sub ParamKlucID(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@DevFraID", bDevFraId))
        End With
    End Sub

    ''' <summary>
    ''' Same key parameters as ParamKluc, but built from the p fields with plain Convert calls for
    ''' all three parts.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(pSifra_oe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_dok", Convert.ToInt16(pSifra_dok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Devf", Convert.ToInt32(pBrojDevF)))
        End With
    End Sub

    ''' <summary>
    ''' Loads the lines for bDevFraId and then points MojDokr at the same key to pick up its
    ''' Prenesen and SMST values. Errors are shown in a message box and not returned.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing

        Try

            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                ' In the "D" mode the _Mag procedure is used, and DodeliStavkiOdReader reads
                ' LotBr, ImeBoja and ImeVelic only in that same mode, so the two choices must stay
                ' paired.
                If TekParam.DaliPelveLin = "D" Then
                    .CommandText = "sp_MatStavkiOdDevFra_Mag"
                Else
                    .CommandText = "sp_MatStavkiOdDevFra"
                End If
                .Parameters.Clear()
                ParamKlucID(MojCmd)
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            End With

            sqlRead = MojCmd.ExecuteReader(CommandBehavior.Default)

            DodeliStavkiOdReader(sqlRead)
            ' The reader is closed first because SqlClient fills return-value parameters only once
            ' the reader is closed.
            sqlRead.Close()

            ' On a nonzero return value the lines have already been replaced, but MojDokr,
            ' Prenesen and SMST are not refreshed.
            If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Nema Stavki")
                Exit Sub
            End If

            ' MojDokr is reset and given this key with ForsNov False; Prenesen and SMST are read
            ' after the key is assigned.
            With MojDokr
                .Odnovo()
                .ForsNov = False
                .Sifra_oe = bSifra_oe
                .Sifra_dok = Sifra_dok
                .Broj_dok = bBrojDevF
                bPrenesen = .Prenesen
                bSMST = .SMST
            End With

        Catch e As Exception

            ' The reader is closed if still open; bMatDevFraStav may hold only the rows read
            ' before the failure.
            MessageBox.Show(e.GetBaseException().ToString() & " " & e.Message)

            If Not (sqlRead Is Nothing) AndAlso sqlRead.IsClosed = False Then
                sqlRead.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks that a save may go ahead: the object must be defined, and the required fields must be
    ''' filled with the first missing one reported. A new document must not already exist as
    ''' MojDokr. A message already in NasaGreska on entry also fails the check.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean


        Dim lRet As Boolean = False

        Dim BazenSopstven As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim BazenPole As String = modPrv.resTek.GetStrRob("pole")
        Dim BazenPraeneNesto As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Checks run in a fixed order and stop at the first failure. Example: with Kto and KojaVal
        ' both empty, only the Kto label is reported.
        If bSifra_Kup.Trim = "" Then
            BazenPraeneNesto = modPrv.resTek.GetStrRob("mp-Sifra_kup")
            lRet = True
        ElseIf bKto.Trim = "" Then
            BazenPraeneNesto = modPrv.resTek.GetStrRob("mp-Kto")
            lRet = True
        ElseIf bKojaVal.Trim = "" Then
            BazenPraeneNesto = modPrv.resTek.GetStrRob("m-val")
            lRet = True
        ElseIf bKurs <= 0 Then
            BazenPraeneNesto = modPrv.resTek.GetStrRob("m-kurs")
            lRet = True
        ElseIf bSifra_dok.Trim = "" Then
            BazenPraeneNesto = modPrv.resTek.GetStrRob("m-SifDok")
            lRet = True
        End If

        If BazenPraeneNesto <> "" Then
            ' The message is the two resource texts followed by the label of the missing field.
            NasaGreska.Poraka = BazenSopstven + BazenPole + BazenPraeneNesto
            Return False
        End If

        ' A new object whose MojDokr was found in the database means the key is taken; the message
        ' shows it as oe/dok-number.
        If eSostojba = SostDataObj.DefiniranNov And MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            NasaGreska.Poraka = bSifra_oe & "/" & bSifra_dok & "-" & bBrojDevF & " " & resTek.GetStrRob("postoi")
            Return False
        End If

        If NasaGreska.Poraka <> "" Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds bMatDevFraStav from the reader, one entry per row, and recomputes bSoDanok. Zero
    ''' rows leave a zero-length array and bSoDanok False.
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlClient.SqlDataReader)
        Dim i As Integer = -1

        ReDim bMatDevFraStav(-1)
        bSoDanok = False
        Dim Seg As String
        Dim sifBoja As String
        Dim SifVelic As String
        Dim Lot As String

        Do While sqlRead.Read
            i = i + 1
            ' The array grows by one element per row with ReDim Preserve, so earlier rows are
            ' kept.
            ReDim Preserve bMatDevFraStav(i)

            With bMatDevFraStav(i)
                .StSifra_Art = sqlRead("sifra_art").ToString
                ' The sign is dropped on load; ParamOpst and CistoDodatnoNov put it back from
                ' MojDokr.Znak when saving.
                .StKolic = Math.Abs(Convert.ToDecimal(sqlRead("kolic")))
                .StDevCena = Konv.ObjVoDec(sqlRead("devcena"))
                .StUces = Konv.ObjVoDec(sqlRead("uces"))
                ' Stored percentages become fractions: 15 in the database is 0.15 here, and is
                ' multiplied by 100 again on save.
                .STUcesOsn = Konv.ObjVoDec(sqlRead("ucesosn")) / 100
                .STUcesDod = Konv.ObjVoDec(sqlRead("ucesdod")) / 100
                .STUcesKol = Konv.ObjVoDec(sqlRead("uceskol")) / 100
                .StCenaIznos = sqlRead("cenaiznos").ToString
                .StPOsn = Konv.ObjVoDec(sqlRead("posn"))
                .StPTar = sqlRead("ptar").ToString
                .StDenCena = Konv.ObjVoDec(sqlRead("dencena"))
                .StPaleti = Konv.ObjVoDec(sqlRead("Paleti"))
                .STImeMat = Konv.ObjVoStr(sqlRead("imemat"))
                .StImeArt = sqlRead("imeart").ToString
                .StEdMera = sqlRead("sedmera").ToString
                .STKontrSer = Konv.ObjVoStr(sqlRead("KontrSer"))

                .StMagCena = Konv.ObjVoDec(sqlRead("MagCena"))
                .StTezina = Konv.ObjVoDec(sqlRead("tezina"))
                .StAltKolic = Konv.ObjVoDec(sqlRead("Alt_Kolic"))
                .StDobav = Konv.ObjVoStr(sqlRead("Dobav"))
                .StImeDobav = Konv.ObjVoStr(sqlRead("ImeKup"))

                If .StPOsn > 0 Then bSoDanok = True

                .STSifBoja = ""
                .STimeBoja = ""
                .STSifVelic = ""
                .StImeVelic = ""

                ' Colour and size are filled only in the "D" mode and only for rows with a
                ' non-blank lot. The codes come from BazaMagStavr.OdLot_BojaGol and the names from
                ' the reader; other rows keep the empty values set just above.
                If TekParam.DaliPelveLin = "D" Then
                    Lot = Konv.ObjVoStr(sqlRead("LotBr")).Trim
                    If Lot <> "" Then
                        .STimeBoja = Konv.ObjVoStr(sqlRead("ImeBoja"))
                        .StImeVelic = Konv.ObjVoStr(sqlRead("ImeVelic"))
                        Call BazaMagStavr.OdLot_BojaGol(Lot, sifBoja, SifVelic, Seg)
                        .STSifBoja = sifBoja
                        .STSifVelic = SifVelic
                    End If
                End If


                .SDaliVoIzjava = Konv.ObjVoStr(sqlRead("DaliVoIzjava"))
                .STEdmSto = Konv.ObjVoStr(sqlRead("edmsto"))


            End With
        Loop

    End Sub

    ''' <summary>
    ''' Resets MojDokr and copies the header, the bStavr lines and the linked order into it. Most
    ''' totals are zeroed before NajdiSmestiZbirovi runs, and then the transport amount is added. It
    ''' is called only from the MatDevFraStavki setter.
    ''' </summary>
    Private Sub PopolniDokr()
        Dim MojDok As BazaDokr

        With MojDokr

            'definiranje
            .Odnovo()

            ' ForsNov follows this object's state, so MojDokr is treated as new exactly when the
            ' header is new.
            If Me.SostObj = SostDataObj.DefiniranNov Then
                .ForsNov = True
            Else
                .ForsNov = False
            End If

            .Sifra_oe = bSifra_oe
            .Sifra_dok = bSifra_dok
            .Broj_dok = bBrojDevF

            .Sifra_prim = ""
            .Imadodatna = ""

            .Sifra_Kup = bSifra_Kup
            .Sifra_Obj = bSifraObj
            .Kto = bKto
            .Broj_nal = bBroj_Nal

            .Identif_Br = ""
            .Ispratnica = bIspratnica
            .Opis = bOpis

            .Datum_dok = bDatum_Dok

            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0

            .Rok = bRok
            .Sifra_Pat = bSifra_Pat

            .SerBr = ""
            .Kurs = bKurs
            .KojaVal = bKojaVal

            .DanDokCena = "N"
            .DanMagCena = "N"

            .Toc200 = 0
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            ' Transport is converted at the document rate and rounded to whole units: 120.50 at
            ' rate 61.5 is 7410.75, stored as 7411.
            .PTrosok = Math.Round(bIznPrevoz * bKurs, 0)
            .CenaIznos = ""
            .ProcMarza = 0
            .Kod_Danok = ""

            .Stavki = bStavr
            .TekstPosle = bTekstPosle
            .TekstPred = bTekstPred

            .Sifra_Div = bSifra_Div

            .RealOe = bRealOe
            .RealDok = bRealDok
            .RealBroj = bRealBroj
            .ParcZatvNar = bParcZatvNar

            ' Runs after every field above, including Stavki, has been assigned, so it works on
            ' the current lines and header.
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

            'prevozot ne e vo stavka
            MojDok = MojDokr
            ' The transport amount is added on top of Toc200 after NajdiSmestiZbirovi has run.
            MojDok.Toc200 += MojDok.PTrosok

            .Sifra_Kor = bSifra_kor
        End With
    End Sub

    ''' <summary>
    ''' Copies one header row into the fields; the key is read only when DaliSifra is True. Text is
    ''' mostly trimmed, and null columns read through Konv become empty strings or zero.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            If DaliSifra Then
                bSifra_oe = Convert.ToString(sqlRead("Sifra_oe")).Trim
                bSifra_dok = Convert.ToString(sqlRead("Sifra_dok")).Trim
                bBrojDevF = Convert.ToString(sqlRead("Broj_DevF"))
            End If

            bDevFraId = Convert.ToInt32(sqlRead("DevFraID"))
            bStorno = Convert.ToString(sqlRead("storno"))
            bECD = Convert.ToString(sqlRead("ecd"))
            bOpis = Convert.ToString(sqlRead("Opis"))

            bKurs = Convert.ToDecimal(sqlRead("Kurs"))
            bKojaVal = Convert.ToString(sqlRead("KojaVal"))
            bDatum_Dok = Convert.ToDateTime(sqlRead("datum_dok"))

            ' Null order columns leave bSifra_Nal and bBroj_Nal with whatever they held before.
            If sqlRead("sifra_nal") IsNot DBNull.Value Then
                bSifra_Nal = Convert.ToString(sqlRead("Sifra_nal")).Trim
            End If

            If sqlRead("broj_nal") IsNot DBNull.Value Then
                bBroj_Nal = Convert.ToInt32(sqlRead("broj_nal"))
            End If
            bSifra_Kup = Convert.ToString(sqlRead("Sifra_Kup")).Trim

            bKto = Konv.ObjVoStr(sqlRead("Kto")).Trim
            bIdentif_Br = Konv.ObjVoStr(sqlRead("Identif_Br")).Trim

            bIspratnica = Convert.ToString(sqlRead("Ispratnica")).Trim
            bKojaSmetka = Convert.ToString(sqlRead("KojaSmetka")).Trim
            bTekstPosle = Convert.ToString(sqlRead("TekstPosle"))

            bVozilo = Convert.ToString(sqlRead("Vozilo")).Trim
            bSwift = Convert.ToString(sqlRead("Swift")).Trim
            bBanka = Convert.ToString(sqlRead("Banka")).Trim

            bBruto = Konv.ObjVoDec(sqlRead("Bruto"))
            bNeto = Konv.ObjVoDec(sqlRead("Neto"))
            bKoleti = Konv.ObjVoDec(sqlRead("Koleti"))
            bRok = Konv.ObjVoInt(sqlRead("Rok_Dosp"))

            bDevIznos = Konv.ObjVoDec(sqlRead("DevIznos"))
            bPaleti = Konv.ObjVoDec(sqlRead("Paleti"))
            bTekstPred = Convert.ToString(sqlRead("TekstPred"))

            If sqlRead("Usluzna") IsNot DBNull.Value Then
                bUsluzna = Convert.ToString(sqlRead("Usluzna"))
            Else
                bUsluzna = ""
            End If
            bDenLogo = Konv.ObjVoStr(sqlRead("DenLogo"))
            bParitet = Konv.ObjVoStr(sqlRead("Paritet"))
            bSifra_Pat = Konv.ObjVoStr(sqlRead("Sifra_Pat"))
            bIznPrevoz = Konv.ObjVoDec(sqlRead("Izn_Prevoz"))

            bRealOe = Konv.ObjVoStr(sqlRead("Sifra_OeNar"))
            bRealDok = Konv.ObjVoStr(sqlRead("Sifra_Nar"))
            bRealBroj = Konv.ObjVoStr(sqlRead("Broj_Nar"))

            If sqlRead("sifra_obj") IsNot DBNull.Value Then
                bSifraObj = Convert.ToString(sqlRead("Sifra_Obj"))
            Else
                bSifraObj = ""
            End If
            bImeObj = Konv.ObjVoStr(sqlRead("ImeObj"))


        Catch ex As Exception
            ' On any failure a message is shown; fields from the failing column onward keep their
            ' previous values.
            MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException().ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Example: oe "1", dok "5", number "" gives False with GledajBroj True and True with
    ''' GledajBroj False, which is how SledenBroj checks the key without a number.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean

        If bSifra_oe = "" OrElse bSifra_dok = "" Then Return False

        If GledajBroj = True AndAlso bBrojDevF = "" Then Return False

        Return True
    End Function

#Region "Properties"

    ''' <summary>
    ''' Stores the requested key in the p fields, loads with the False flag and then raises
    ''' DodeliOdObj; the return value is the load result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_dok As String, ByVal Broj_DevF As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_oe = Sifra_oe
        pSifra_dok = Sifra_dok
        pBrojDevF = Broj_DevF
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Finds the key for a database ID with sp_PodigniDevFraSoID, puts it into the b key fields and
    ''' loads the existing document. It returns False after showing messages when any step throws.
    ''' </summary>
    Public Function PodigniSoID(ByVal ID As Int32) As Boolean
        Dim lBrojDevF As String = Nothing
        Dim cmdToCheck As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing
        Dim lSifra_oe As String = Nothing
        Dim lSifra_dok As String = Nothing
        Dim posGreska As New Greski
        Try
            With cmdToCheck
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDevFraSoID"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DevFraID", ID))

                sqlRead = .ExecuteReader()
            End With
            ' When no row matches, the three key fields are set to Nothing before the load is
            ' tried.
            If sqlRead.Read Then
                lSifra_oe = Konv.ObjVoStr(sqlRead("Sifra_Oe"))
                lSifra_dok = Konv.ObjVoStr(sqlRead("Sifra_Dok"))
                lBrojDevF = Konv.ObjVoStr(sqlRead("Broj_DevF"))
            End If
            sqlRead.Close()

            bSifra_oe = lSifra_oe
            bSifra_dok = lSifra_dok
            bBrojDevF = lBrojDevF
            If Not Podigni(True, PodigniOpcii.Postoecki, posGreska) Then Return False


        Catch ex As Exception

            ' The error text is shown first, the reader is closed if possible, and then the
            ' resource message is shown.
            MsgBox(ex.Message)

            Try
                sqlRead.Close()
            Catch
            End Try

            Msg.Por("grpodigfindok")

            Return False


        End Try

        Return True
    End Function

    ''' <summary>
    ''' Loads by the own key, accepting either outcome (PostoiNepostoi), and raises DodeliOdObj
    ''' every time.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim PosGreska As New Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, PosGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Clears the number, raising SmenetBroj only if one was present, then marks the object
    ''' Nedefiniran and calls MojRaise.
    ''' </summary>
    Private Sub SrediBroj()
        If bBrojDevF <> "" Then
            bBrojDevF = ""
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub

    ''' <summary>
    ''' Proposes the next document number for the current oe and document code. It returns "" when
    ''' either of them is empty, and "1" when no stored number is found.
    ''' </summary>
    Public Function SledenBroj(ByVal cnTek As System.Data.SqlClient.SqlConnection) As String
        Dim Br_odg As String = ""
        If KompletenKluc(False) = False Then
            SledenBroj = ""
            Exit Function
        End If

        Dim cmdSled As SqlCommand
        Dim SqlReader As SqlDataReader

        Dim PosGreska As Greski

        ' One specific KojaFirma value reads BrDok directly with SQL; every other value goes
        ' through BazaBrDok.
        If TekParam.KojaFirma.Trim = "JPAU" Then
            cmdSled = New SqlCommand
            With cmdSled
                .Connection = cnTek
                .CommandType = CommandType.Text
                .CommandText = "SELECT Broj_Dok FROM BrDok WHERE Sifra_oe = @Sifra_oe and Sifra_Dok = @Sifra_Dok"
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", bSifra_oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", bSifra_dok))

                SqlReader = .ExecuteReader
            End With

            If SqlReader.Read AndAlso SqlReader(0) IsNot DBNull.Value Then
                Dim tmpNum As Integer
                Dim tmpYest As String
                tmpNum = Convert.ToInt32(SqlReader(0))

                ' Numbers above 1000000 are treated as a five-digit counter followed by two
                ' digits. Example: 1234567 gives counter 12345 plus one and suffix "67", so the
                ' result is "1234667".
                If tmpNum > 1000000 Then
                    tmpYest = Convert.ToString(tmpNum).Substring(0, 5)
                    Br_odg = Convert.ToString(Convert.ToInt32(tmpYest) + 1) & Convert.ToString(tmpNum).Substring(5, 2)

                Else
                    Br_odg = Convert.ToString(tmpNum + 1)
                End If


            End If
            SqlReader.Close()

            ' Also covers a missing or null BrDok row.
            If Br_odg = "" Then Br_odg = "1"
        Else
            ' Loads the stored number with BazaBrDok and adds one; if the load fails the answer is
            ' "1".
            Dim rMojBazaBrDok As New BazaBrDok
            With rMojBazaBrDok
                .Sifra_OE = bSifra_oe
                .Sifra_Dok = bSifra_dok
                If .Podigni(True, PodigniOpcii.PostoiNepostoi, PosGreska) = True Then
                    Br_odg = Convert.ToString(Konv.TxtVoInt(.Broj_Dok) + 1)
                Else
                    Br_odg = "1"
                End If
            End With
        End If
        Return Br_odg
    End Function

    ''' <summary>
    ''' Checks the order number for SifNal and returns an empty string when it is usable, or a
    ''' resource message followed by the formatted order. When BrNalog is 0, the number is first
    ''' taken from BazaBrNal, or 1 if none is found. Both failure returns set bBroj_Nal to 0.
    ''' </summary>
    Private Function VidiNalog(ByVal SifNal As String, ByVal BrNalog As Integer) As String
        Dim rMojBazaBrNal As New BazaBrNal
        Dim PosGreska As Greski
        If BrNalog = 0 Then
            With rMojBazaBrNal
                .Sifra_Nal = SifNal
                If .Podigni(True, PodigniOpcii.Postoecki, PosGreska) = False Then
                    bBroj_Nal = 1
                Else
                    bBroj_Nal = Convert.ToInt32(.Broj_nal)
                End If
                BrNalog = bBroj_Nal
            End With
        End If
        PosGreska.Poraka = ""

        With MojNalog
            .Sifra_Nal = SifNal
            .Broj_Nal = BrNalog

            If .SostObj = SostDataObj.DefiniranOdBaza Then

                ' An order loaded from the database with Sts_kniz "D" is rejected.
                If .Sts_kniz = "D" Then
                    bBroj_Nal = 0
                    Return resTek.GetStrRob("proknal") & " " & UnvFormat.TipnalBrojnal(.Sifra_Nal, .Broj_Nal)
                End If
            Else
                ' An order that MojNalog does not report as loaded from the database is rejected
                ' with a different message.
                bBroj_Nal = 0
                Return resTek.GetStrRob("otvorinal") & " " & UnvFormat.TipnalBrojnal(.Sifra_Nal, .Broj_Nal)
            End If

        End With
        'ako nalogot ne e ispraven sme izlegle so return-i

        Return ""
    End Function

    ''' <summary>
    ''' The value is trimmed and acted on only when it changes. The org-unit flags are loaded, then
    ''' the number is cleared, a reload is tried, and finally the code is passed to MojDokr.
    ''' </summary>
    Public Property Sifra_oe() As String
        Get
            Return bSifra_oe
        End Get

        Set(ByVal value As String)
            Dim Privr As String
            Privr = Trim(value)
            Dim NasaGreska As New Greski

            If Not Privr = bSifra_oe Then
                bSifra_oe = Privr

                Dim PraenaOE As New BazaOrgEd
                ' The four flags change only when the org unit is found; otherwise they keep the
                ' values of the previous unit.
                If PraenaOE.Podigni(bSifra_oe, PodigniOpcii.Postoecki, NasaGreska) Then
                    With PraenaOE
                        bDaliRokKontr = .DaliRokKontr
                        bVleciPlanskaC = .VleciPlanskaC
                        bAltKolicDali = .AltKolicDali
                        bDobavStavrKoga = .DobavStavrKoga
                    End With
                End If

                SrediBroj()

                If KompletenKluc(True) Then
                    'podignuvanje samo ako e kompleten kluc
                    SebePodigni()
                End If
                MojDokr.Sifra_oe = bSifra_oe

            End If
        End Set
    End Property

    ''' <summary>
    ''' Like Sifra_oe, a change clears the number and may reload. bSifra_Nal is taken from MojDokr
    ''' only while it is still empty, so an order code already set is kept.
    ''' </summary>
    Public Property Sifra_dok() As String
        Get
            Return bSifra_dok
        End Get

        Set(ByVal value As String)
            Dim Privr As String
            Privr = Trim(value)

            If Not Privr = bSifra_dok Then
                bSifra_dok = Privr
                SrediBroj()
                If KompletenKluc(True) Then SebePodigni()

                MojDokr.Sifra_dok = bSifra_dok

                If bSifra_dok <> "" Then

                    If bSifra_Nal = "" Then
                        bSifra_Nal = MojDokr.Sifra_nal
                    End If
                End If


            End If
        End Set
    End Property

    ''' <summary>
    ''' No equality check here: every assignment trims the value and reloads when the key is
    ''' complete. Value.Trim throws if Value is Nothing.
    ''' </summary>
    Public Property Broj_DevF() As String
        Get
            Return CType(bBrojDevF, String)
        End Get
        Set(ByVal Value As String)
            bBrojDevF = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public ReadOnly Property DevFraID() As Int32
        Get
            Return bDevFraId
        End Get
    End Property

    ''' <summary>
    ''' The untrimmed value is compared with the stored trimmed one, so "N " against "N" still
    ''' counts as a change and calls ObrabCepnat.
    ''' </summary>
    Public Property Storno() As String
        Get
            Return bStorno
        End Get
        Set(ByVal Value As String)
            If Value <> bStorno Then
                bStorno = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike Storno and Opis, the trimmed value is compared, so whitespace-only differences are
    ''' ignored.
    ''' </summary>
    Public Property ECD() As String
        Get
            Return bECD
        End Get
        Set(ByVal Value As String)
            Dim Privr As String
            Privr = Trim(Value)

            If Not Privr = bECD Then
                bECD = Privr
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            If Value <> bOpis Then
                bOpis = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_nal() As String
        Get
            Sifra_nal = bSifra_Nal
        End Get

        Set(ByVal Value As String)
            If Value <> bSifra_Nal Then
                bSifra_Nal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Broj_nal() As Integer
        Get
            Broj_nal = bBroj_Nal
        End Get

        Set(ByVal Value As Integer)
            If Not Value = bBroj_Nal Then
                bBroj_Nal = Value
                ObrabCepnat(True)
            End If
        End Set

    End Property

    Public Property Datum_dok() As Date
        Get
            Datum_dok = bDatum_Dok
        End Get

        Set(ByVal Value As Date)

            If Not Value = bDatum_Dok Then
                bDatum_Dok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kurs() As Decimal
        Get
            Kurs = bKurs
        End Get

        Set(ByVal Value As Decimal)
            If Value <> bKurs Then
                bKurs = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property KojaVal() As String
        Get
            KojaVal = bKojaVal
        End Get

        Set(ByVal Value As String)
            If Not Value = bKojaVal Then
                bKojaVal = Value
                ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property Koleti() As Decimal
        Get
            Koleti = bKoleti
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bKoleti Then
                bKoleti = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Paleti() As Decimal
        Get
            Paleti = bPaleti
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bPaleti Then
                bPaleti = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Bruto() As Decimal
        Get
            Bruto = bBruto
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bBruto Then
                bBruto = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Neto() As Decimal
        Get
            Neto = bNeto
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bNeto Then
                bNeto = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like the other plain setters, an equal value skips ObrabCepnat and a new one is stored
    ''' untrimmed; VoRed trims it only for its emptiness test.
    ''' </summary>
    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Kup Then
                bSifra_Kup = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kto() As String
        Get
            Return bKto
        End Get
        Set(ByVal Value As String)
            If Value <> bKto Then
                bKto = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Identif_Br() As String
        Get
            Return bIdentif_Br
        End Get
        Set(ByVal Value As String)
            If Value <> bIdentif_Br Then
                bIdentif_Br = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Ispratnica() As String
        Get
            Return bIspratnica
        End Get
        Set(ByVal Value As String)
            If Value <> bIspratnica Then
                bIspratnica = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Rok_Dosp() As Integer
        Get
            Rok_Dosp = bRok
        End Get

        Set(ByVal Value As Integer)
            If Value <> bRok Then
                bRok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property KojaSmetka() As String
        Get
            Return bKojaSmetka
        End Get
        Set(ByVal Value As String)
            If Value <> bKojaSmetka Then
                bKojaSmetka = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TekstPosle() As String
        Get
            Return bTekstPosle
        End Get

        Set(ByVal Value As String)
            If Value <> bTekstPosle Then
                bTekstPosle = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TekstPred() As String
        Get
            Return bTekstPred
        End Get
        Set(ByVal Value As String)
            If Value <> bTekstPred Then
                bTekstPred = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Swift() As String
        Get
            Return bSwift
        End Get
        Set(ByVal Value As String)
            If Value <> bSwift Then
                bSwift = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Banka() As String
        Get
            Return bBanka
        End Get
        Set(ByVal Value As String)
            If Value <> bBanka Then
                bBanka = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Usluzna() As String
        Get
            Return bUsluzna
        End Get
        Set(ByVal Value As String)
            If Value <> bUsluzna Then
                bUsluzna = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Vozilo() As String
        Get
            Return bVozilo
        End Get
        Set(ByVal Value As String)
            If Value <> bVozilo Then
                bVozilo = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The sign entered here is not kept on save; ParamOpst sends the absolute value times
    ''' MojDokr.Znak.
    ''' </summary>
    Public Property DevIznos() As Decimal
        Get
            DevIznos = bDevIznos
        End Get

        Set(ByVal Value As Decimal)
            If Value <> bDevIznos Then
                bDevIznos = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reaches MojDokr only through PopolniDokr, which runs when MatDevFraStavki is set, so a later
    ''' change is not passed to MojDokr.PTrosok until the lines are set again.
    ''' </summary>
    Public Property IznPrevoz() As Decimal
        Get
            IznPrevoz = bIznPrevoz
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bIznPrevoz Then
                bIznPrevoz = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Pat() As String
        Get
            Return bSifra_Pat
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Pat Then
                bSifra_Pat = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DenLogo() As String
        Get
            Return bDenLogo
        End Get
        Set(ByVal Value As String)
            If Value <> bDenLogo Then
                bDenLogo = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Paritet() As String
        Get
            Return bParitet
        End Get
        Set(ByVal Value As String)
            If Value <> bParitet Then
                bParitet = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' These three setters, like ParcZatvNar, store the value without calling ObrabCepnat.
    ''' </summary>
    Public Property RealOe() As String
        Get
            Return bRealOe
        End Get
        Set(ByVal value As String)
            bRealOe = value
        End Set
    End Property

    Public Property RealDok() As String
        Get
            RealDok = bRealDok
        End Get
        Set(ByVal value As String)
            bRealDok = value
        End Set
    End Property

    Public Property RealBroj() As String
        Get
            RealBroj = bRealBroj
        End Get
        Set(ByVal value As String)
            bRealBroj = value
        End Set
    End Property

    Public Property ParcZatvNar() As String
        Get
            Return bParcZatvNar
        End Get
        Set(ByVal Value As String)
            bParcZatvNar = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the given lines, derives bStavr from them and refills MojDokr. Nothing clears the
    ''' lines and returns without touching bStavr or MojDokr.
    ''' </summary>
    Public Property MatDevFraStavki() As DevFraStavki()
        Get
            Return bMatDevFraStav
        End Get

        Set(ByVal value() As DevFraStavki)
            Dim i, MaxInd As Int32

            If value Is Nothing Then
                bMatDevFraStav = Nothing
                Exit Property
            End If

            MaxInd = UBound(value)
            ' The existing array is reused when the length matches, and reallocated otherwise.
            If bMatDevFraStav Is Nothing OrElse value.Length <> bMatDevFraStav.Length Then
                ReDim bMatDevFraStav(MaxInd)
            End If

            For i = 0 To MaxInd
                bMatDevFraStav(i) = value(i)
            Next

            ' bStavr is always rebuilt at the new size, numbered from 1: three lines get STRBr 1,
            ' 2 and 3.
            ReDim bStavr(MaxInd)
            For i = 0 To MaxInd
                bStavr(i).STRBr = i + 1
                bStavr(i).STVlIzl = "I"
                bStavr(i).STSifra_Art = bMatDevFraStav(i).StSifra_Art
                bStavr(i).STKolic = bMatDevFraStav(i).StKolic
                ' The local-currency price feeds both the document price and the purchase price.
                bStavr(i).STDokCena = bMatDevFraStav(i).StDenCena
                bStavr(i).STMagCena = bMatDevFraStav(i).StMagCena
                bStavr(i).STNabCena = bMatDevFraStav(i).StDenCena
                bStavr(i).STPOsn = bMatDevFraStav(i).StPOsn
                bStavr(i).STPOsnPren = bMatDevFraStav(i).StPOsn
                bStavr(i).STPTar = bMatDevFraStav(i).StPTar

                bStavr(i).STUces = bMatDevFraStav(i).StUces
                bStavr(i).STUcesDod = bMatDevFraStav(i).STUcesDod
                bStavr(i).STUcesOsn = bMatDevFraStav(i).STUcesOsn
                bStavr(i).STUcesKol = bMatDevFraStav(i).STUcesKol

                bStavr(i).STDanDokCena = "N"
                bStavr(i).STDanMagCena = "N"
                bStavr(i).STCenaIznos = "N"

                bStavr(i).STKod_Danok = "D"
                bStavr(i).STTros = " "
                bStavr(i).STImeMat = bMatDevFraStav(i).STImeMat
                bStavr(i).STEdMera = ""
                bStavr(i).STDobav = ""

                bStavr(i).STKontrSer = bMatDevFraStav(i).STKontrSer
                bStavr(i).STAlt_Kolic = bMatDevFraStav(i).StAltKolic
                bStavr(i).STDobav = bMatDevFraStav(i).StDobav

            Next

            ' Must come after bStavr is rebuilt, since PopolniDokr hands bStavr to MojDokr.
            PopolniDokr()

        End Set
    End Property

    Public Property BazaDokrVrzana() As BazaDokr
        Get
            BazaDokrVrzana = MojDokr
        End Get
        Set(ByVal Value As BazaDokr)
        End Set
    End Property

    ''' <summary>
    ''' DaliRokKontr, VleciPlanskaC, AltKolicDali and DobavStavrKoga are filled only by the Sifra_oe
    ''' setter from BazaOrgEd.
    ''' </summary>
    Public ReadOnly Property DaliRokKontr() As String
        Get
            DaliRokKontr = bDaliRokKontr
        End Get
    End Property

    Public ReadOnly Property VleciPlanskaC() As String
        Get
            VleciPlanskaC = bVleciPlanskaC
        End Get
    End Property

    Public ReadOnly Property Prenesen() As String
        Get
            Prenesen = bPrenesen
        End Get
    End Property

    Public ReadOnly Property SMST() As String
        Get
            SMST = bSMST
        End Get
    End Property

    Public ReadOnly Property ZaokrStavkaDok() As Integer
        Get
            Return 2
        End Get
    End Property

    Public ReadOnly Property ZaokrSumaDok() As Integer
        Get
            Return 0
        End Get

    End Property

    Public ReadOnly Property ZaokrSumaDokInterna() As Integer
        Get
            Return 2
        End Get
    End Property

    Public ReadOnly Property GranDanok() As Integer
        Get
            Return 15
        End Get
    End Property

    ''' <summary>
    ''' Reflects the last set of lines read from the database, not lines set through
    ''' MatDevFraStavki.
    ''' </summary>
    Public ReadOnly Property SoDanok() As Boolean
        Get
            Return bSoDanok
        End Get
    End Property

    Public ReadOnly Property AltKolicDali() As String
        Get
            AltKolicDali = bAltKolicDali
        End Get
    End Property

    Public Property Sifra_Div() As String
        Get
            Return bSifra_Div
        End Get
        Set(ByVal Value As String)
            ' Compares and stores the trimmed value, but passes the untrimmed Value on to MojDokr.
            If Value.Trim <> bSifra_Div Then
                bSifra_Div = Value.Trim
                MojDokr.Sifra_Div = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Obj() As String
        Get
            Return bSifraObj
        End Get
        Set(ByVal Value As String)
            If Value <> bSifraObj Then
                bSifraObj = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property ImeObj() As String
        Get
            Return bImeObj
        End Get
    End Property

    Public ReadOnly Property DobavStavrKoga() As String
        Get
            Return bDobavStavrKoga
        End Get
    End Property

    ''' <summary>
    ''' Stored here and passed straight to MojDokr with no change check.
    ''' </summary>
    Public Property AzMagStavr() As String
        Get
            Return bAzMagStavr
        End Get
        Set(ByVal Value As String)
            bAzMagStavr = Value
            MojDokr.DokrAzMagStavr = Value
        End Set
    End Property

    ''' <summary>
    ''' Same copy pattern as MatDevFraStavki: the array is reused when the length matches, then
    ''' passed to MojDokr. Nothing is stored without touching MojDokr.
    ''' </summary>
    Public Property MagStavr() As BazaMagStavr.MagStavrStav()
        Get
            Return bMagStavr
        End Get
        Set(ByVal Value As BazaMagStavr.MagStavrStav())
            If Value Is Nothing Then
                bMagStavr = Nothing
                Exit Property
            End If

            Dim luBr As Integer = UBound(Value)
            If bMagStavr Is Nothing OrElse Value.Length <> bMagStavr.Length Then
                ReDim bMagStavr(luBr)
            End If

            For i As Integer = 0 To luBr
                bMagStavr(i) = Value(i)
            Next
            MojDokr.DokrMagStavr = bMagStavr
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Takes every line of a BazaDevNar. Colour and size codes are kept only in the "D" mode, their
    ''' names are always cleared, and EdmSto and DaliVoIzjava are set to "" so the save loop can
    ''' call Trim on them. bStavr and MojDokr are not rebuilt.
    ''' </summary>
    Public Sub KopirajStavkiOdDevNar(ByVal StarNar As BazaDevNar)
        Dim SiteStav() As DevFraStavki
        SiteStav = StarNar.MatDevNarStavki

        If SiteStav Is Nothing Then
            bMatDevFraStav = Nothing
            Exit Sub
        End If

        Dim luBr As Integer = UBound(SiteStav)
        ReDim bMatDevFraStav(luBr)

        For i As Integer = 0 To luBr
            bMatDevFraStav(i) = SiteStav(i)
            If TekParam.DaliPelveLin = "D" Then
                bMatDevFraStav(i).STSifBoja = SiteStav(i).STSifBoja
                bMatDevFraStav(i).STimeBoja = ""
                bMatDevFraStav(i).STSifVelic = SiteStav(i).STSifVelic
                bMatDevFraStav(i).StImeVelic = ""
            Else
                bMatDevFraStav(i).STSifBoja = ""
                bMatDevFraStav(i).STimeBoja = ""
                bMatDevFraStav(i).STSifVelic = ""
                bMatDevFraStav(i).StImeVelic = ""
            End If
            bMatDevFraStav(i).STEdmSto = ""
            bMatDevFraStav(i).SDaliVoIzjava = ""
        Next
    End Sub

    ''' <summary>
    ''' After saving, calls UnvMater.UslugiNabceniStaviNa0 for MojDokr's ID. When a linked order
    ''' exists and ParcZatvNar is "D", it also passes that order to NaracKontraStavPoDokr with "E".
    ''' </summary>
    Public Overrides Sub NaknadniObr(ByVal BeseSostojba As SostDataObj)
        UnvMater.UslugiNabceniStaviNa0(MojDokr.DokrID, Nothing)
        If bRealOe <> "" Then
            If bParcZatvNar = "D" Then
                UnvMater.NaracKontraStavPoDokr(MojDokr, bRealOe, bRealDok, bRealBroj, Nothing, "E")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies only the description and date, writing the fields directly, so ObrabCepnat is not
    ''' called.
    ''' </summary>
    Public Sub KopirajOdNekojDokr(ByVal DrugObj As BazaDokr, ByVal DaliStavki As Boolean, ByVal DaliSoDan As Boolean)
        With DrugObj
            bOpis = .Opis
            bDatum_Dok = .Datum_dok
        End With

        If DaliStavki Then KopirajStavkiOdDokr(DrugObj, DaliSoDan)
    End Sub

    ''' <summary>
    ''' Turns BazaDokr lines into lines of this document. Discounts, warehouse price, supplier and
    ''' pallets are cleared, and the document price is converted at this header's rate.
    ''' </summary>
    Private Sub KopirajStavkiOdDokr(ByVal DrugObj As BazaDokr, ByVal DaliSoDan As Boolean)

        If DrugObj.Stavki Is Nothing Then
            bMatDevFraStav = Nothing
            Exit Sub
        End If
        ReDim bMatDevFraStav(UBound(DrugObj.Stavki))
        For i As Integer = 0 To UBound(DrugObj.Stavki)
            With bMatDevFraStav(i)
                .StSifra_Art = DrugObj.Stavki(i).STSifra_Art
                .StImeArt = DrugObj.Stavki(i).STImeArt
                .StEdMera = DrugObj.Stavki(i).STEdMera
                .STSifBoja = ""
                .STimeBoja = ""
                .STSifVelic = ""
                .StImeVelic = ""
                .StAltKolic = DrugObj.Stavki(i).STAlt_Kolic
                .StPaleti = 0
                .StKolic = DrugObj.Stavki(i).STKolic
                ' Example: document price 100 at rate 61.5 gives 1.6260 (rounded to 4 places);
                ' with a rate of 0 or below the price is copied unchanged.
                If Me.bKurs > 0 Then
                    .StDevCena = System.Math.Round(DrugObj.Stavki(i).STDokCena / Me.bKurs, 4)
                Else
                    .StDevCena = DrugObj.Stavki(i).STDokCena
                End If

                .StUces = 0

                .StMagCena = 0
                .StDobav = ""
                .StImeDobav = ""
                .StPTar = DrugObj.Stavki(i).STPTar
                .StPOsn = Konv.ObjVoDec(DrugObj.Stavki(i).STPOsn)
                .STImeMat = ""

                .StTezina = DrugObj.Stavki(i).STTezina
                .STEdmSto = ""
                .SDaliVoIzjava = ""
            End With
        Next
    End Sub

    ''' <summary>
    ''' Copies the header's ECD, description, date, rate and currency by field, then optionally the
    ''' lines.
    ''' </summary>
    Public Sub KopirajOdDrugaKalk(ByVal DrugObj As BazaDevKalk, ByVal DaliStavki As Boolean)
        With DrugObj
            bECD = .ECD
            bOpis = .Opis
            bDatum_Dok = .Datum_dok
            bKurs = .Kurs
            bKojaVal = .KojaVal
        End With

        If DaliStavki Then KopirajStavkiOdKalk(DrugObj)
    End Sub

    ''' <summary>
    ''' Prices are copied as they are, with no rate conversion, and discounts, warehouse price and
    ''' supplier are cleared.
    ''' </summary>
    Private Sub KopirajStavkiOdKalk(ByVal DrugObj As BazaDevKalk)

        If DrugObj.MatDevStavki Is Nothing Then
            bMatDevFraStav = Nothing
            Exit Sub
        End If
        ReDim bMatDevFraStav(UBound(DrugObj.MatDevStavki))
        For i As Integer = 0 To UBound(DrugObj.MatDevStavki)
            With bMatDevFraStav(i)
                .StSifra_Art = DrugObj.MatDevStavki(i).StSifra_Art
                .StImeArt = DrugObj.MatDevStavki(i).StImeArt
                .StEdMera = DrugObj.MatDevStavki(i).StEdMera
                .STSifBoja = ""
                .STimeBoja = ""
                .STSifVelic = ""
                .StImeVelic = ""
                .StAltKolic = DrugObj.MatDevStavki(i).STAlt_Kolic
                .StPaleti = 0
                .StKolic = DrugObj.MatDevStavki(i).StKolic
                .StDevCena = DrugObj.MatDevStavki(i).StDevCena
                .StUces = 0
                .StMagCena = 0
                .StDobav = ""
                .StImeDobav = ""
                .StPTar = DrugObj.MatDevStavki(i).StPTar
                .StPOsn = Konv.ObjVoDec(DrugObj.MatDevStavki(i).StPOsn)
                .STImeMat = ""
                .StTezina = DrugObj.MatDevStavki(i).StTezina
                .STEdmSto = ""
                .SDaliVoIzjava = ""
            End With
        Next
    End Sub

    Public Sub KopirajOdDrugaFra(ByVal DrugObj As BazaDevFra, ByVal DaliStavki As Boolean)
        With DrugObj
            bECD = .ECD
            bOpis = .Opis
            bDatum_Dok = .Datum_dok
            bKurs = .Kurs
            bKojaVal = .KojaVal
        End With

        If DaliStavki Then KopirajStavkiOdFra(DrugObj)
    End Sub

    ''' <summary>
    ''' Copies the other invoice's lines element by element into a new array of the same size;
    ''' Nothing clears the lines.
    ''' </summary>
    Private Sub KopirajStavkiOdFra(ByVal DrugObj As BazaDevFra)

        If DrugObj.MatDevFraStavki Is Nothing Then
            bMatDevFraStav = Nothing
            Exit Sub
        End If
        ReDim bMatDevFraStav(UBound(DrugObj.MatDevFraStavki))
        For i As Integer = 0 To UBound(DrugObj.MatDevFraStavki)
            bMatDevFraStav(i) = DrugObj.MatDevFraStavki(i)
        Next
    End Sub

    ''' <summary>
    ''' Passed to MojDokr only when PopolniDokr runs.
    ''' </summary>
    Public Property Sifra_Kor() As String
        Get
            Return bSifra_kor
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_kor Then
                bSifra_kor = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
End Class
