' Loads, checks, saves and deletes one header row of table DevKons, keyed by Sifra_oe, Sifra_dok
' and Broj_Kons, together with its line items and a companion BazaDokr document, through stored
' procedures run by the base class BazaOpstObj. The header row arrives through Smesti. The lines
' arrive through PodigniDodatno, which also points MojDokr at the same key. Saving sends the
' header through ParamNov or ParamIzm, takes back the new ID and number in SmestiID, then writes
' each line and saves MojDokr on the same transaction; an update first deletes all lines and
' writes them again. The type code set through Sifra_dok decides bZnak and bVlIzl, which sign the
' stored quantities and turn on input-document handling, and setting MatKonsDokStavki rebuilds
' MojDokr's rows and totals.
Option Strict On
Option Explicit On 
Imports System.Data.SqlClient
''' <summary>
''' Supplies the DevKons procedures, parameters and extra load, save and delete steps to the
''' sequence inherited from BazaOpstObj through its overrides.
''' </summary>
Public Class BazaKonsDok
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised by SrediBroj only when a non-empty document number is cleared.
    ''' </summary>
    Event SmenetBroj()
    ''' <summary>
    ''' Raised after every load attempt through the Podigni overload or SebePodigni, whether or not
    ''' a row was found.
    ''' </summary>
    Event DodeliOdObj()

#Region "Lokalni definicii"
    ''' <summary>
    ''' Order record used by VidiNalog, which sets its key and then reads SostObj and Sts_kniz.
    ''' </summary>
    Private WithEvents MojNalog As New BazaNalozi
    Private bSifra_oe As String
    Private bSifra_dok As String
    Private bBroj_dok As String
    ''' <summary>
    ''' Database ID of the header row; through ParamKlucID it keys line inserts, line deletes, line
    ''' loads and the header delete.
    ''' </summary>
    Private bDevKonsID As Integer
    Private bRok As Integer
    Private bSifra_Nal As String
    Private bBroj_Nal As Integer
    Private bECD As String
    Private bOpis As String
    Private bDatum_Dok As Date
    Private bKurs As Decimal
    Private bKojaVal As String
    Private bKojaSmetka As String
    Private bTekstPosle As String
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

    Private bDevIznos As Decimal
    Private bCarOzn As String
    Private bEvCarBroj As String
    Private bDatum_Mag As Date
    Private bParitet As String
    Private bRezimUvoz As String
    Private bPoteklo As String
    Private bZBroj As String
    Private bSBroj As String
    Private bSifra_Dok_Vlez As String
    Private bBroj_Dok_Vlez As String
    Private bEcd_Vlez As String

    ''' <summary>
    ''' Copied from BazaOrgEd when Sifra_oe changes; it is exposed read-only and DrugoReset does not
    ''' clear it.
    ''' </summary>
    Private bDaliRokKontr As String

    ''' <summary>
    ''' Taken from the document type in OdrediParamSporedTipdok. The value "I" makes PodigniDodatno
    ''' look up the input document's ECD, and the value is copied into every Stavr row.
    ''' </summary>
    Private bVlIzl As String
    ''' <summary>
    ''' Set to +1 or -1 from the type's Plus_Minus. ParamOpst sends Storno "D" when it is negative,
    ''' and CistoDodatnoNov multiplies each line's quantity, packages, gross and net by it.
    ''' DrugoReset leaves it unchanged, and it stays 0 until a type is loaded or Znak is set.
    ''' </summary>
    Private bZnak As Integer
    Private bImeTipDok As String

    ''' <summary>
    ''' Key passed to the Podigni overload and sent by ParamKluc_OdParam instead of the b-key
    ''' fields.
    ''' </summary>
    Private pSifra_oe As String
    Private pSifra_dok As String
    Private pBroj_dok As String

    ''' <summary>
    ''' Companion document that is saved, deleted and totalled along with this one; its key follows
    ''' Sifra_oe, Sifra_dok and Broj_dok.
    ''' </summary>
    Private MojDokr As New BazaDokr
    ''' <summary>
    ''' Line rows in the BazaDokr layout, rebuilt from bMatKonsDokStav by the MatKonsDokStavki
    ''' setter and handed to MojDokr.Stavki.
    ''' </summary>
    Private bStavr() As Stavr

    ''' <summary>
    ''' Line items as loaded or as set by callers; after a reset this is an empty array with upper
    ''' bound -1, not Nothing.
    ''' </summary>
    Private bMatKonsDokStav() As DevKonsStavki
    ''' <summary>
    ''' Holds DevIznos as read by Smesti, so it stays at the loaded amount while DevIznos is edited.
    ''' </summary>
    Private bBeseDevIznos As Decimal
#End Region

#Region "OsnovnoC"
    Public Overrides Function InternoIme() As String
        Return "KonsDok"
    End Function

    ''' <summary>
    ''' Clears the key fields and the type name; bSifra_Nal, bVlIzl and bZnak keep their values.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_oe = ""
        bSifra_dok = ""
        bBroj_dok = ""
        bImeTipDok = ""
    End Sub

    ''' <summary>
    ''' Only the org unit code is taken from the single-code key; the type and the number stay as
    ''' they were.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_oe = Sifra
    End Sub

    ''' <summary>
    ''' Resets the non-key header to defaults: both dates become today, Kurs becomes 1, numbers
    ''' become zero and texts become empty. The type-derived fields bSifra_Nal, bVlIzl and bZnak,
    ''' and also bDaliRokKontr, are not touched.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bRok = 0
        bBroj_Nal = 0
        bDevKonsID = 0
        bECD = ""
        bOpis = ""
        bDatum_Dok = Date.Today
        bKurs = 1
        bKojaVal = ""
        bKto = ""
        bSifra_Kup = ""
        bKojaSmetka = ""
        bTekstPosle = ""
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
        bCarOzn = ""
        bEvCarBroj = ""
        bDatum_Mag = Date.Today
        bParitet = ""
        bRezimUvoz = ""
        bPoteklo = ""
        bZBroj = ""
        bSBroj = ""
        bBeseDevIznos = 0
        bSifra_Dok_Vlez = ""
        bBroj_Dok_Vlez = ""
        bEcd_Vlez = ""
        ' An empty array rather than Nothing, so UBound in CistoDodatnoNov gives -1 and the insert
        ' loop runs zero times.
        ReDim bMatKonsDokStav(-1)
        ' The companion is reset too, so it does not keep the key or lines of the previous
        ' document.
        If Not MojDokr Is Nothing Then
            MojDokr.Odnovo()
        End If
    End Sub

    ''' <summary>
    ''' There is nothing extra to notify for this document.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
    End Sub

    ''' <summary>
    ''' When SebePodigni is True the row is loaded by the object's own key; when it is False, by
    ''' pSifra_oe, pSifra_dok and pBroj_dok, which the Podigni overload sets.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "SP_PodigniDevKons"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    ''' <summary>
    ''' An insert passes True, so ParamOpst adds the output ID and turns the number into an in/out
    ''' parameter for SmestiID to read.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajDevKons"
            ParamOpst(MojCmd, True)
        End With
    End Sub

    ''' <summary>
    ''' An update sends the same parameters without the ID and number outputs; the key identifies
    ''' the row.
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniDevKons"
            ParamOpst(MojCmd, False)
        End With
    End Sub

    ''' <summary>
    ''' A delete uses only DevKonsID, so bDevKonsID must hold the loaded row's ID.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiDevKons"
            .Parameters.Clear()
            ParamKlucID(MojCmd)
        End With
    End Sub


    ''' <summary>
    ''' Builds the full header parameter list after the three key parameters. An empty customer,
    ''' account or KojaSmetka is sent as NULL, and so is a zero Broj_nal; other texts go as stored,
    ''' including empty strings. Storno is "D" only when bZnak is negative, so a bZnak of 0 sends
    ''' "N".
    ''' </summary>
    Private Sub ParamOpst(Byval MojCmd As System.Data.SqlClient.SqlCommand, Byval DaliDokrId As Boolean)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            If bZnak < 0 Then
                .Parameters.Add(New SqlParameter("@Storno", "D"))
            Else
                .Parameters.Add(New SqlParameter("@Storno", "N"))
            End If
            .Parameters.Add(New SqlParameter("@Identif_Br", bIdentif_Br))
            .Parameters.Add(New SqlParameter("@Datum_dok", bDatum_Dok))
            .Parameters.Add(New SqlParameter("@ECD", bECD))
            .Parameters.Add(New SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlParameter("@KojaVal", bKojaVal))
            .Parameters.Add(New SqlParameter("@Kurs", bKurs))
            .Parameters.Add(New SqlParameter("@Sifra_kup", IIf(bSifra_Kup = "", DBNull.Value, bSifra_Kup)))
            .Parameters.Add(New SqlParameter("@Kto", IIf(bKto = "", DBNull.Value, bKto)))
            ' Sifra_Nal comes from the document type, so it is filled only after
            ' OdrediParamSporedTipdok or Smesti has run.
            .Parameters.Add(New SqlParameter("@Sifra_nal", Konv.TxtVoInt16(bSifra_Nal)))
            .Parameters.Add(New SqlParameter("@Broj_nal", IIf(bBroj_Nal = 0, DBNull.Value, bBroj_Nal)))
            .Parameters.Add(New SqlParameter("@Swift", bSwift))
            .Parameters.Add(New SqlParameter("@Ispratnica", bIspratnica))
            .Parameters.Add(New SqlParameter("@Banka", bBanka))
            .Parameters.Add(New SqlParameter("@Vozilo", bVozilo))
            .Parameters.Add(New SqlParameter("@KojaSmetka", IIf(bKojaSmetka = "", DBNull.Value, bKojaSmetka)))
            .Parameters.Add(New SqlParameter("@TekstPosle", bTekstPosle))
            .Parameters.Add(New SqlParameter("@Koleti", bKoleti))
            .Parameters.Add(New SqlParameter("@Bruto", bBruto))
            .Parameters.Add(New SqlParameter("@Neto", bNeto))
            .Parameters.Add(New SqlParameter("@Rok_Dosp", bRok))
            .Parameters.Add(New SqlParameter("@DevIznos", bDevIznos))
            .Parameters.Add(New SqlParameter("@Paleti", bPaleti))
            .Parameters.Add(New SqlParameter("@CarOzn", bCarOzn))
            .Parameters.Add(New SqlParameter("@EvCarBroj", bEvCarBroj))
            .Parameters.Add(New SqlParameter("@Datum_Mag", bDatum_Mag))
            .Parameters.Add(New SqlParameter("@Paritet", bParitet))
            .Parameters.Add(New SqlParameter("@RezimUvoz", bRezimUvoz))
            .Parameters.Add(New SqlParameter("@Poteklo", bPoteklo))
            .Parameters.Add(New SqlParameter("@VlIzl", bVlIzl))
            .Parameters.Add(New SqlParameter("@ZBroj", bZBroj))
            .Parameters.Add(New SqlParameter("@SBroj", bSBroj))
            ' Only for inserts: the procedure returns the new row ID and may replace the number
            ' sent in @Broj_Kons, which ParamKluc added above.
            If DaliDokrId Then
                .Parameters.Add(New SqlParameter("@DevkonsID", SqlDbType.Int))
                .Parameters("@DevkonsID").Direction = ParameterDirection.Output
                .Parameters("@Broj_Kons").Direction = ParameterDirection.InputOutput
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reads the ID and number returned by the insert procedure and passes the number to MojDokr,
    ''' so the companion carries the same number when it is saved.
    ''' </summary>
    Protected Overrides Sub SmestiID(ByVal NovCmd As System.Data.SqlClient.SqlCommand, ByVal ParalDok As Boolean)
        bDevKonsID = Convert.ToInt32(NovCmd.Parameters("@DevKonsID").Value)
        bBroj_dok = Convert.ToString(NovCmd.Parameters("@Broj_Kons").Value)
        MojDokr.PostaviBrojDokAkoMoras(bBroj_dok)
    End Sub

    ''' <summary>
    ''' Inserts each line with its own call of sp_ZacuvajDevStavKons, on the caller's command and
    ''' transaction. Quantity, packages, gross and net are multiplied by bZnak, so with bZnak -1 a
    ''' line of 5 units is stored as -5; DodeliStavkiOdReader takes the absolute quantity back on
    ''' load. Prices and percentages are sent unsigned. A failing call throws out of the loop;
    ''' otherwise the result is True.
    ''' </summary>
    Private Function CistoDodatnoNov(Byval MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bMatKonsDokStav)
                ' The parameters and command text are reset on each pass because the same command
                ' is reused for every line.
                .Parameters.Clear()
                .CommandText = "sp_ZacuvajDevStavKons"
                ' Links the line to its header through bDevKonsID, which must already hold the
                ' saved header's ID.
                ParamKlucID(MojCmd)
                .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", bSifra_dok))
                .Parameters.Add(New SqlParameter("@Broj_Kons", bBroj_dok))
                .Parameters.Add(New SqlParameter("@VlIzl", bVlIzl))
                .Parameters.Add(New SqlParameter("@Datum_Mag", bDatum_Mag))
                .Parameters.Add(New SqlParameter("@Sifra_Art", bMatKonsDokStav(i).StSifra_Art))
                .Parameters.Add(New SqlParameter("@Kolic", CDec(bZnak) * bMatKonsDokStav(i).StKolic))
                .Parameters.Add(New SqlParameter("@DevCena", bMatKonsDokStav(i).StDevCena))
                .Parameters.Add(New SqlParameter("@CenaIznos", bMatKonsDokStav(i).StCenaIznos))
                .Parameters.Add(New SqlParameter("@PTar", bMatKonsDokStav(i).StPTar))
                .Parameters.Add(New SqlParameter("@POsn", bMatKonsDokStav(i).StPOsn))
                .Parameters.Add(New SqlParameter("@DenCena", bMatKonsDokStav(i).StDenCena))
                ' Line-level RezimUvoz and Poteklo are always sent as NULL; only the header
                ' carries them.
                .Parameters.Add(New SqlParameter("@RezimUvoz", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Poteklo", DBNull.Value))
                ' A line without an input document sends NULL for both that document's type and
                ' its number.
                If bMatKonsDokStav(i).StSifDokVlez = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Dok_Vlez", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Broj_Kons_Vlez", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Dok_Vlez", bMatKonsDokStav(i).StSifDokVlez))
                    .Parameters.Add(New SqlParameter("@Broj_Kons_Vlez", bMatKonsDokStav(i).StBrojKonsVlez))
                End If
                .Parameters.Add(New SqlParameter("@Koleti", CDec(bZnak) * bMatKonsDokStav(i).StPakuv))
                .Parameters.Add(New SqlParameter("@Bruto", CDec(bZnak) * bMatKonsDokStav(i).StBruto))
                .Parameters.Add(New SqlParameter("@Neto", CDec(bZnak) * bMatKonsDokStav(i).StNeto))
                .Parameters.Add(New SqlParameter("@Cena_Pak", bMatKonsDokStav(i).StCenaPak))
                .Parameters.Add(New SqlParameter("@Uces", bMatKonsDokStav(i).StUces))
                ' The header's warehouse date is sent as the input date of every line.
                .Parameters.Add(New SqlParameter("@Datum_Vlez", bDatum_Mag))
                ' A blank or whitespace-only KontrSer is stored as NULL; any other value is stored
                ' trimmed.
                If bMatKonsDokStav(i).StKontrSer.Trim = "" Then
                    .Parameters.Add(New SqlParameter("@KontrSer", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KontrSer", bMatKonsDokStav(i).StKontrSer.Trim))
                End If
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Restores the in-memory state of each object in the array through VratiPrethSostojba; a
    ''' Nothing array is skipped.
    ''' </summary>
    Private Sub VratiSostZacuvaniObj(ByVal acPametiSostojba() As BazaOpstObj)
        Dim i As Integer
        If Not acPametiSostojba Is Nothing Then
            For i = 0 To acPametiSostojba.GetLength(0) - 1
                acPametiSostojba(i).VratiPrethSostojba()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Inserts and updates share DodatnoNovIzm; an update only adds the deletion in front of it.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    ''' <summary>
    ''' Replaces all lines. It deletes the stored lines by DevKonsID, and only if that succeeds does
    ''' it write the current set and save MojDokr again. Either failure gives False.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If DodBrs(MojCmd) Then
            If Not DodatnoNovIzm(MojCmd) Then
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes all lines of the header through sp_BrisiDevStavKons and reads the procedure's return
    ''' value; only 0 gives True. An exception is shown in a message box and also gives False, so
    ''' callers see a failure result instead of the exception.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim temp As Integer
        Dim StatusBrisi As Boolean = False

        Try
            'Brisi Stavki
            With MojCmd
                .CommandText = "sp_BrisiDevStavKons"
                .Parameters.Clear()
                ParamKlucID(MojCmd)
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                ' A ReturnValue parameter receives the procedure's RETURN code, not a result
                ' column.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                temp = Convert.ToInt32(.Parameters("@Greska").Value)

                If temp = 0 Then
                    StatusBrisi = True
                Else
                    StatusBrisi = False
                End If
            End With
        Catch exp As Exception
            MsgBox("DodBrs: " & exp.Message)
        End Try
        Return StatusBrisi
    End Function

    ''' <summary>
    ''' After writing the lines, saves the companion MojDokr in the same transaction with
    ''' PovekeObidi off. On failure, the companion's error becomes PrvaGreska only when no earlier
    ''' error was stored, so the first error of the save is kept, and the method returns False.
    ''' </summary>
    Protected Function DodatnoNovIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If CistoDodatnoNov(MojCmd) Then
            MojDokr.PovekeObidi = False
            Dim StaraGreska As Greski
            Dim acPametiSostojba() As BazaOpstObj
            ' The message starts empty, so only a failing Zacuvaj fills it.
            StaraGreska.Poraka = ""
            If Not MojDokr.Zacuvaj(StaraGreska, MojCmd.Transaction) Then
                If PrvaGreska.Poraka = "" Then
                    PrvaGreska = StaraGreska
                End If
                VratiSostZacuvaniObj(acPametiSostojba)
                Return False
            End If
            ' Records the saved companion in acPametiSostojba through UnvPole.DodajElementBaza.
            UnvPole.DodajElementBaza(acPametiSostojba, MojDokr)
        End If
        Return True
    End Function


    ''' <summary>
    ''' Deletes the lines first, then deletes the companion only when it was loaded from the
    ''' database; a companion that was never saved has nothing to delete. The header row itself is
    ''' removed through ParamBrisi.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim NasaGreska As Greski

        If Not DodBrs(MojCmd) Then
            Return False
        End If

        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            If Not MojDokr.Brisi(NasaGreska, MojCmd.Transaction) Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds key parameters in the BazaDokr layout: integer codes, with NULL for Sifra_Prim and
    ''' Imadodatna. Convert.ToInt16 and Convert.ToInt32 throw on empty or non-numeric text, so the
    ''' key must be complete.
    ''' </summary>
    Private Sub ParamKlucDokr(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
            .Parameters.Add(New SqlParameter("@Sifra_dok", Convert.ToInt16(bSifra_dok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(bBroj_dok)))
            .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Imadodatna", DBNull.Value))
        End With
    End Sub

    ''' <summary>
    ''' Key of the DevKons row. Sifra_oe goes through Convert.ToInt16, which throws on empty text,
    ''' while the type and the number go through Konv conversions.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt16(bSifra_dok)))
            .Parameters.Add(New SqlParameter("@Broj_Kons", Konv.TxtVoInt(bBroj_dok)))
        End With
    End Sub

    ''' <summary>
    ''' DevKonsID alone identifies the header for the line procedures and for the delete procedure.
    ''' </summary>
    Private Sub ParamKlucID(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@DevKonsID", bDevKonsID))
        End With
    End Sub

    ''' <summary>
    ''' Same layout as ParamKluc but built from the p-fields; Convert.ToInt32 on pBroj_dok throws if
    ''' the number is empty.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(pSifra_oe)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt16(pSifra_dok)))
            .Parameters.Add(New SqlParameter("@Broj_Kons", Convert.ToInt32(pBroj_dok)))
        End With
    End Sub

    ''' <summary>
    ''' Loads the lines of the header identified by bDevKonsID, then sets MojDokr's key and, for
    ''' input documents, the ECD of the referenced input document. Errors are shown in a message box
    ''' and not rethrown, so whatever was loaded before the error stays.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim MojCmd As New SqlCommand
        Dim DrDok As SqlDataReader
        Dim Uspesno As Boolean

        Try
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_MatStavkiOdDevKons"

                .Parameters.Clear()

                ParamKlucID(MojCmd)

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With

            DrDok = MojCmd.ExecuteReader(CommandBehavior.Default)

            DodeliStavkiOdReader(DrDok)
            DrDok.Close()

            ' Read only after DrDok.Close, because SqlClient fills return and output parameters
            ' once the reader is closed. A nonzero code shows a message and skips the MojDokr
            ' setup and the ECD lookup, while the lines already read stay in bMatKonsDokStav.
            If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Nema Stavki")
                Exit Sub
            End If

            ' Points MojDokr at this document's Sifra_oe, Sifra_dok and number.
            Podigni_1_Dokr(cnTek)

            ' For "I" documents, the input document named by the first line is looked up in the
            ' same org unit to get its ECD.
            If bVlIzl = "I" Then
                bEcd_Vlez = Najdi_Ecd_Od_OeDokBroj(bSifra_oe, bSifra_Dok_Vlez, bBroj_Dok_Vlez)
            End If


        Catch exp As Exception
            Uspesno = False
            MessageBox.Show(exp.GetBaseException.ToString + " " + exp.Message)
            ' The reader may still be open if the exception came while reading; closing it frees
            ' the connection for later commands.
            If DrDok IsNot Nothing Then
                If Not DrDok.IsClosed Then
                    DrDok.Close()
                End If
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Resets MojDokr and gives it this document's key, with ForsNov off and both price flags set
    ''' to "N". It returns True in every case.
    ''' </summary>
    Private Function Podigni_1_Dokr(ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        With MojDokr
            .Odnovo()
            .ForsNov = False
            .Sifra_oe = bSifra_oe
            .Sifra_dok = bSifra_dok
            .Broj_dok = bBroj_dok
            .DanDokCena = "N"
            .DanMagCena = "N"
        End With
        Return True
    End Function
#End Region

    ''' <summary>
    ''' Checks the document before saving. The checks run in order and stop at the first failure: a
    ''' defined state, then customer, account, currency, a rate above zero and the document type.
    ''' The message is the "nevneseno" and "pole" texts followed by the field's own text. A new
    ''' document is also refused when MojDokr exists in the database, and an error already in
    ''' NasaGreska on entry also gives False.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim Greshka As Boolean = False
        Dim msgNev As String
        Dim GrPorPole, NeoznacenoGreška As String

        msgNev = resTek.GetStrRob("nevneseno")
        GrPorPole = resTek.GetStrRob("pole")
        NeoznacenoGreška = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        ElseIf bSifra_Kup.Trim = "" Then
            NeoznacenoGreška = resTek.GetStrRob("mp-Sifra_kup")
            Greshka = True
        ElseIf bKto.Trim = "" Then
            NeoznacenoGreška = resTek.GetStrRob("mp-Kto")
            Greshka = True
        ElseIf bKojaVal.Trim = "" Then
            NeoznacenoGreška = resTek.GetStrRob("m-val")
            Greshka = True
        ElseIf bKurs <= 0 Then
            NeoznacenoGreška = resTek.GetStrRob("m-kurs")
            Greshka = True
        ElseIf bSifra_dok.Trim = "" Then
            NeoznacenoGreška = resTek.GetStrRob("m-SifDok")
            Greshka = True
        End If

        If (NeoznacenoGreška <> "") Then
            NasaGreska.Poraka = msgNev + GrPorPole + NeoznacenoGreška
            Return False
        End If

        ' And evaluates both sides. For example, a new header 1/5-12 whose MojDokr came from the
        ' database gives the message "1/5-12 " followed by the "postoi" text.
        If eSostojba = SostDataObj.DefiniranNov And MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            NasaGreska.Poraka = bSifra_oe + "/" + bSifra_dok + "-" + bBroj_dok + " " + resTek.GetStrRob("postoi")
            Return False
        ElseIf NasaGreska.Poraka <> "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Rebuilds bMatKonsDokStav from the reader, growing the array by one per row with ReDim
    ''' Preserve. The quantity is taken as an absolute value because it is stored signed; the other
    ''' columns go through Konv helpers or ToString. With no rows the array stays empty and the
    ''' three input-document header fields stay "".
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlDataReader)
        Dim i As Integer = -1

        ' Clearing first keeps a reload from mixing old lines with new ones.
        ReDim bMatKonsDokStav(-1)

        bEcd_Vlez = ""
        bSifra_Dok_Vlez = ""
        bBroj_Dok_Vlez = ""

        While sqlRead.Read
            i = i + 1
            ReDim Preserve bMatKonsDokStav(i)
            With bMatKonsDokStav(i)
                .StSifra_Art = sqlRead("sifra_art").ToString
                .StKolic = Math.Abs(Convert.ToDecimal(sqlRead("kolic")))
                .StDevCena = Konv.ObjVoDec(sqlRead("devcena"))
                .StCenaIznos = sqlRead("cenaiznos").ToString
                .StPTar = sqlRead("ptar").ToString
                .StPOsn = Konv.ObjVoDec(sqlRead("posn"))
                .StDenCena = Konv.ObjVoDec(sqlRead("dencena"))
                .StUces = Konv.ObjVoDec(sqlRead("uces"))
                .StCenaPak = Konv.ObjVoDec(sqlRead("cena_pak"))
                .StPakuv = Konv.ObjVoDec(sqlRead("koleti"))
                .StNeto = Konv.ObjVoDec(sqlRead("neto"))
                .StBruto = Konv.ObjVoDec(sqlRead("bruto"))
                .StSifDokVlez = Konv.ObjVoStr(sqlRead("sifra_dok_vlez"))
                .StBrojKonsVlez = Konv.ObjVoStr(sqlRead("broj_kons_vlez"))
                .StImeArt = sqlRead("imeart").ToString
                .StEdMera = sqlRead("sedmera").ToString
                .StKontrSer = Konv.ObjVoStr(sqlRead("KontrSer"))
                ' The header's input document is taken from the first line only; later lines may
                ' carry other values.
                If i = 0 Then
                    bSifra_Dok_Vlez = .StSifDokVlez
                    bBroj_Dok_Vlez = .StBrojKonsVlez
                End If
            End With
        End While
    End Sub


    ''' <summary>
    ''' Copies the header into MojDokr and zeroes its price, tax and margin fields, with empty texts
    ''' for the values this document does not use.
    ''' </summary>
    Private Sub PopolniDokr()
        With MojDokr
            'VERY IMPORTANT 
            'If check add - insert new , else update
            If SostObj = SostDataObj.DefiniranNov Then
                .ForsNov = True
            Else
                .ForsNov = False
            End If

            .Sifra_oe = bSifra_oe
            .Sifra_dok = bSifra_dok
            ' The number is passed through PostaviBrojDokAkoMoras. For a new document, MojDokr's
            ' state is forced to DefiniranNov so that it is saved as new.
            .PostaviBrojDokAkoMoras(bBroj_dok)
            If SostObj = SostDataObj.DefiniranNov Then
                .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
            End If
            .Sifra_prim = ""
            .Imadodatna = ""
            .Sifra_Kup = bSifra_Kup
            .Sifra_Obj = ""
            .Kto = bKto
            .Broj_nal = bBroj_Nal
            .Identif_Br = bIdentif_Br
            .Ispratnica = bIspratnica
            .Opis = bOpis
            .Datum_dok = bDatum_Dok
            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = bRok
            .Sifra_Pat = ""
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
            .PTrosok = 0
            .CenaIznos = ""
            .ProcMarza = 0
            .Kod_Danok = ""
            .TekstPosle = bTekstPosle
            .TekstPred = ""
        End With
    End Sub

    ''' <summary>
    ''' Copies a header row into the fields; the key columns are taken only when DaliSifra is True.
    ''' Sifra_nal and broj_nal are read only when they are not NULL, so a NULL leaves the previous
    ''' values. Any exception, such as a missing column, shows a message and stops the copy partway,
    ''' leaving the later fields unchanged.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            'Vo reden red so sqlRead
            If DaliSifra = True Then
                bSifra_oe = Convert.ToString(sqlRead("Sifra_oe")).Trim
                bSifra_dok = Convert.ToString(sqlRead("Sifra_dok")).Trim
                bBroj_dok = Convert.ToString(sqlRead("Broj_kons")).Trim
            End If
            bDevKonsID = Convert.ToInt32(sqlRead("DevKonsID"))
            bECD = Convert.ToString(sqlRead("ecd"))
            bOpis = Convert.ToString(sqlRead("Opis"))
            bKurs = Convert.ToDecimal(sqlRead("Kurs"))
            bKojaVal = Convert.ToString(sqlRead("KojaVal"))
            bDatum_Dok = Convert.ToDateTime(sqlRead("datum_dok"))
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
            bTekstPosle = Convert.ToString(sqlRead("TekstPosle")).Trim
            bVozilo = Convert.ToString(sqlRead("Vozilo")).Trim
            bSwift = Convert.ToString(sqlRead("Swift")).Trim
            bBanka = Convert.ToString(sqlRead("Banka")).Trim

            bBruto = Konv.ObjVoDec(sqlRead("Bruto"))
            bNeto = Konv.ObjVoDec(sqlRead("Neto"))
            bKoleti = Konv.ObjVoDec(sqlRead("Koleti"))
            bRok = Konv.ObjVoInt(sqlRead("Rok_Dosp"))

            bDevIznos = Konv.ObjVoDec(sqlRead("DevIznos"))
            ' The loaded amount is kept in bBeseDevIznos next to DevIznos.
            bBeseDevIznos = bDevIznos
            bPaleti = Konv.ObjVoDec(sqlRead("Paleti"))
            bCarOzn = Konv.ObjVoStr(sqlRead("CarOzn")).Trim
            bEvCarBroj = Konv.ObjVoStr(sqlRead("EvCarBroj")).Trim
            bDatum_Mag = Convert.ToDateTime(sqlRead("Datum_Mag"))
            bParitet = Konv.ObjVoStr(sqlRead("Paritet")).Trim
            bRezimUvoz = Konv.ObjVoStr(sqlRead("RezimUvoz")).Trim
            bPoteklo = Konv.ObjVoStr(sqlRead("Poteklo")).Trim
            bZBroj = Konv.ObjVoStr(sqlRead("ZBroj")).Trim
            bSBroj = Konv.ObjVoStr(sqlRead("SBroj")).Trim
        Catch exp As Exception
            MsgBox("Smesti: " & exp.Message & exp.Source & exp.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The org unit and type codes must not be empty. The number is required only when GledajBroj
    ''' is True, which lets SledenBroj run before a number exists.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_oe = "" OrElse bSifra_dok = "" Then
            Return False
        End If
        If GledajBroj Then
            If bBroj_dok = "" Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads by an explicit key without first changing the current b-key. The key is stored in the
    ''' p-fields, and the base load with False makes ParamPodigni use ParamKluc_OdParam. DodeliOdObj
    ''' is raised afterwards whatever the result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wSifra_oe As String, ByVal wSifra_Dok As String, ByVal wBroj_KonsDok As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_oe = wSifra_oe
        pSifra_dok = wSifra_Dok
        pBroj_dok = wBroj_KonsDok
        Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Reloads by the object's own key with PostoiNepostoi; the error details are dropped and only
    ''' the Boolean result is returned.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Called when the type or org unit changes. The number is cleared, raising SmenetBroj only if
    ''' it was set, the state becomes Nedefiniran, and MojRaise notifies listeners.
    ''' </summary>
    Private Sub SrediBroj()
        If bBroj_dok <> "" Then
            bBroj_dok = ""
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub

    ''' <summary>
    ''' Proposes the next number as the highest Broj_Kons for the current org unit and type plus
    ''' one; for example, 41 gives "42". With no rows MAX is NULL and "1" is returned, and with an
    ''' incomplete key the result is "".
    ''' </summary>
    Public Function SledenBroj(ByVal cnTek As System.Data.SqlClient.SqlConnection) As String
        Dim DrDok As SqlDataReader
        Dim MyCmd As SqlCommand
        Dim Rez As String = ""
        If Not KompletenKluc(False) Then Return ""
        MyCmd = New SqlCommand
        With MyCmd
            .Connection = cnTek
            .CommandType = CommandType.Text
            ' A parameterised text query reads the table directly rather than through a stored
            ' procedure.
            .CommandText = "SELECT MAX(Broj_Kons) FROM DevKons WHERE Sifra_oe = @Sifra_oe and Sifra_Dok = @Sifra_Dok"
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt16(bSifra_dok)))
            DrDok = .ExecuteReader()
        End With
        If DrDok.Read() Then
            If DrDok.Item(0) IsNot DBNull.Value Then
                Rez = Convert.ToString(Convert.ToInt32(DrDok.Item(0)) + 1)
            End If
        End If
        DrDok.Close()
        If Rez = "" Then Rez = "1"
        Return Rez
    End Function

    ''' <summary>
    ''' Checks an order before use. With BrNalog 0 it takes the current number from BazaBrNal for
    ''' SifNal, or 1 when that record is missing. It then sets MojNalog's key; if the order exists
    ''' with Sts_kniz "D", or does not exist at all, bBroj_Nal is cleared and a message with the
    ''' formatted order is returned. An empty string means the order can be used.
    ''' </summary>
    Private Function VidiNalog(ByVal SifNal As String, ByVal BrNalog As Integer) As String
        Dim NasaGreska As Greski
        Dim MojBrNal As New BazaBrNal

        If BrNalog = 0 Then
            With MojBrNal
                .Sifra_Nal = SifNal
                If Not .Podigni(True, PodigniOpcii.Postoecki, NasaGreska) Then
                    bBroj_Nal = 1
                Else
                    bBroj_Nal = Convert.ToInt32(.Broj_nal)
                End If
            End With
            BrNalog = bBroj_Nal
        End If

        NasaGreska.Poraka = ""
        With MojNalog
            .Sifra_Nal = SifNal
            .Broj_Nal = BrNalog
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                If .Sts_kniz = "D" Then
                    bBroj_Nal = 0
                    Return resTek.GetStrRob("proknal") + " " + UnvFormat.TipnalBrojnal(.Sifra_Nal, .Broj_Nal)
                End If
            Else
                bBroj_Nal = 0
                Return resTek.GetStrRob("otvorinal") + " " + UnvFormat.TipnalBrojnal(.Sifra_Nal, .Broj_Nal)
            End If
        End With
        Return ""
    End Function

    ''' <summary>
    ''' Loads the document type for bSifra_dok and takes from it Sifra_Nal, direction, sign and
    ''' name. If the type is not found nothing changes, so the previous type's values stay.
    ''' </summary>
    Public Sub OdrediParamSporedTipdok()
        Dim NasaGreska As Greski
        Dim MojTipDok As New BazaTipDok
        If MojTipDok.Podigni(bSifra_dok, PodigniOpcii.Postoecki, NasaGreska) Then
            bSifra_Nal = Convert.ToString(MojTipDok.Sifra_Nal)

            bVlIzl = MojTipDok.Vl_Izl
            ' Za Prifat ili popis tretiraj kako vlezen dokument
            If bVlIzl = "P" Then
                bVlIzl = "I"
            End If
            If MojTipDok.Plus_Minus = "+" Then
                bZnak = 1
            Else
                bZnak = -1
            End If
            bImeTipDok = MojTipDok.ImeDok
        End If
    End Sub

    ''' <summary>
    ''' Trims the value and acts only on a real change. It loads the org unit for DaliRokKontr,
    ''' which stays as it was if the unit is not found, clears the number through SrediBroj, and
    ''' reloads only when the key is complete.
    ''' </summary>
    Public Property Sifra_oe() As String
        Get
            Return bSifra_oe
        End Get
        Set(ByVal Value As String)
            Dim nova As String
            nova = Trim(Value)
            If nova <> bSifra_oe Then
                Dim NasaGreska As Greski
                Dim MojOrgEd As New BazaOrgEd
                bSifra_oe = nova
                If MojOrgEd.Podigni(bSifra_oe, PodigniOpcii.Postoecki, NasaGreska) Then
                    With MojOrgEd
                        bDaliRokKontr = .DaliRokKontr
                    End With
                End If
                SrediBroj()
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' A type change updates the type-derived fields before SrediBroj, so both the cleared number
    ''' and any reload see the new direction and sign.
    ''' </summary>
    Public Property Sifra_dok() As String
        Get
            Return bSifra_dok
        End Get
        Set(ByVal Value As String)
            Dim nova As String
            nova = Trim(Value)
            If nova <> bSifra_dok Then
                bSifra_dok = nova
                OdrediParamSporedTipdok()
                SrediBroj()
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Normalises the number through Konv.TxtVoInt. A value that converts to 0 becomes empty, and
    ''' any other becomes the integer's own text, so two texts that convert to the same integer give
    ''' the same key and no reload. A changed, complete key reloads the document.
    ''' </summary>
    Public Property Broj_dok() As String
        Get
            Return bBroj_dok
        End Get
        Set(ByVal Value As String)
            Dim Nov As String
            Dim br As Integer
            Nov = Trim(Value)
            br = Konv.TxtVoInt(Nov)
            If br = 0 Then
                Nov = ""
            Else
                Nov = br.ToString
            End If
            If Nov <> bBroj_dok Then
                bBroj_dok = Nov
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed like the key fields. As with the other plain properties, only a real change reaches
    ''' ObrabCepnat(True).
    ''' </summary>
    Public Property ECD() As String
        Get
            Return bECD
        End Get
        Set(ByVal Value As String)
            Dim nov As String
            nov = Trim(Value)
            If nov <> bECD Then
                bECD = nov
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

    ''' <summary>
    ''' Overrides the value taken from the document type until Sifra_dok changes again or a row is
    ''' loaded.
    ''' </summary>
    Public Property Sifra_nal() As String
        Get
            Return bSifra_Nal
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
            Return bBroj_Nal
        End Get
        Set(ByVal Value As Integer)
            If Value <> bBroj_Nal Then
                bBroj_Nal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_dok() As Date
        Get
            Return bDatum_Dok
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Dok Then
                bDatum_Dok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' VoRed requires a value above zero; the rate is sent as stored.
    ''' </summary>
    Public Property Kurs() As Decimal
        Get
            Return bKurs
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
            Return bKojaVal
        End Get
        Set(ByVal Value As String)
            If Value <> bKojaVal Then
                bKojaVal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Koleti() As Decimal
        Get
            Return bKoleti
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
            Return bPaleti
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
            Return bBruto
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
            Return bNeto
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bNeto Then
                bNeto = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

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
            Return bRok
        End Get
        Set(ByVal Nov As Integer)
            If Nov <> bRok Then
                bRok = Nov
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

    Public Property CarOzn() As String
        Get
            Return bCarOzn
        End Get
        Set(ByVal Value As String)
            If Value <> bCarOzn Then
                bCarOzn = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Besides the header, this date is sent as Datum_Mag and Datum_Vlez of every line by
    ''' CistoDodatnoNov.
    ''' </summary>
    Public Property Datum_Mag() As Date
        Get
            Return bDatum_Mag
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Mag Then
                bDatum_Mag = Value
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

    Public Property RezimUvoz() As String
        Get
            Return bRezimUvoz
        End Get
        Set(ByVal Value As String)
            If Value <> bRezimUvoz Then
                bRezimUvoz = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Poteklo() As String
        Get
            Return bPoteklo
        End Get
        Set(ByVal Value As String)
            If Value <> bPoteklo Then
                bPoteklo = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ZBroj() As String
        Get
            Return bZBroj
        End Get
        Set(ByVal Value As String)
            If Value <> bZBroj Then
                bZBroj = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SBroj() As String
        Get
            Return bSBroj
        End Get
        Set(ByVal Value As String)
            If Value <> bSBroj Then
                bSBroj = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property EvCarBroj() As String
        Get
            Return bEvCarBroj
        End Get
        Set(ByVal Value As String)
            If Value <> bEvCarBroj Then
                bEvCarBroj = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DevIznos() As Decimal
        Get
            Return bDevIznos
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bDevIznos Then
                bDevIznos = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing the sign changes both the Storno flag and the sign of the stored line quantities on
    ''' the next save.
    ''' </summary>
    Public Property Znak() As Integer
        Get
            Return bZnak
        End Get
        Set(ByVal Value As Integer)
            If Value <> bZnak Then
                bZnak = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only "I" is acted on here: it triggers the input-document ECD lookup after loading. The
    ''' value is also copied into each Stavr row.
    ''' </summary>
    Public Property VlIzl() As String
        Get
            Return bVlIzl
        End Get
        Set(ByVal Value As String)
            If Value <> bVlIzl Then
                bVlIzl = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Header copy of the first line's input document type; each line keeps its own value in
    ''' StSifDokVlez.
    ''' </summary>
    Public Property Sifra_Dok_Vlez() As String
        Get
            Return bSifra_Dok_Vlez
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Dok_Vlez Then
                bSifra_Dok_Vlez = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Broj_Dok_Vlez() As String
        Get
            Return bBroj_Dok_Vlez
        End Get
        Set(ByVal Value As String)
            If Value <> bBroj_Dok_Vlez Then
                bBroj_Dok_Vlez = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Filled by PodigniDodatno for input documents; ParamOpst does not send it.
    ''' </summary>
    Public Property ECD_Vlez() As String
        Get
            Return bEcd_Vlez
        End Get
        Set(ByVal Value As String)
            If Value <> bEcd_Vlez Then
                bEcd_Vlez = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting the lines also rebuilds MojDokr. Each line becomes a Stavr row numbered from 1, with
    ''' both document and warehouse price equal to DenCena, and MojDokr then recalculates its
    ''' totals; Nothing clears both lists. The getter returns the array itself, so changes made
    ''' through it reach this object without passing through the setter.
    ''' </summary>
    Public Property MatKonsDokStavki() As DevKonsStavki()
        Get
            Return bMatKonsDokStav
        End Get
        Set(ByVal Value As DevKonsStavki())
            Dim i, maxi As Integer
            Dim MojDokrCentr As BazaDokr
            'Bitno - Go puni MojDokr.Stavki i Raise Mtar Zbir

            If Value Is Nothing Then
                bMatKonsDokStav = Nothing
                PopolniDokr()
                With MojDokr
                    .Stavki = Nothing
                    .NajdiSmestiZbirovi(MojDokr.DanDokCena, MojDokr.DanMagCena, "")
                End With
            Else
                maxi = UBound(Value)
                ' The array is reallocated only when the length differs; the elements are then
                ' assigned one by one from Value.
                If bMatKonsDokStav Is Nothing OrElse Value.GetLength(0) <> bMatKonsDokStav.GetLength(0) Then
                    ReDim bMatKonsDokStav(maxi)
                End If
                For i = 0 To maxi
                    bMatKonsDokStav(i) = Value(i)
                Next

                ' bVlIzl is read here, so the document type must be set before the lines.
                ReDim bStavr(maxi)
                For i = 0 To maxi
                    bStavr(i).STRBr = i + 1
                    bStavr(i).STVlIzl = bVlIzl
                    bStavr(i).STSifra_Art = bMatKonsDokStav(i).StSifra_Art
                    bStavr(i).STKolic = bMatKonsDokStav(i).StKolic
                    bStavr(i).STDokCena = bMatKonsDokStav(i).StDenCena
                    bStavr(i).STMagCena = bMatKonsDokStav(i).StDenCena
                    ' The purchase price is DenCena less the Uces percent; for example, DenCena
                    ' 200 with Uces 10 gives 200 × 0.9 = 180.
                    bStavr(i).STNabCena = bMatKonsDokStav(i).StDenCena * (1 - (bMatKonsDokStav(i).StUces / 100))
                    bStavr(i).STPOsn = bMatKonsDokStav(i).StPOsn
                    bStavr(i).STPOsnPren = bMatKonsDokStav(i).StPOsn
                    bStavr(i).STPTar = bMatKonsDokStav(i).StPTar
                    bStavr(i).STUces = bMatKonsDokStav(i).StUces
                    bStavr(i).STDanDokCena = "N"
                    bStavr(i).STDanMagCena = "N"
                    bStavr(i).STCenaIznos = "N"
                    bStavr(i).STKod_Danok = "D"
                    bStavr(i).STKontrSer = bMatKonsDokStav(i).StKontrSer
                    bStavr(i).STTros = " "
                    bStavr(i).STImeMat = " "
                    bStavr(i).STEdMera = ""
                    bStavr(i).STDobav = ""
                Next

                PopolniDokr()
                ' MojDokrCentr refers to the same object as MojDokr.
                MojDokrCentr = MojDokr
                With MojDokrCentr
                    .Stavki = bStavr
                    .NajdiSmestiZbirovi(MojDokr.DanDokCena, MojDokr.DanMagCena, "")
                End With
            End If
        End Set
    End Property

    Public ReadOnly Property DaliRokKontr() As String
        Get
            Return bDaliRokKontr
        End Get
    End Property

    ''' <summary>
    ''' Fixed values, the same for every instance and every document.
    ''' </summary>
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

    Public ReadOnly Property ImeTipDok() As String
        Get
            Return bImeTipDok
        End Get
    End Property

    ''' <summary>
    ''' Set by Smesti to the loaded DevIznos and zeroed by DrugoReset.
    ''' </summary>
    Public Property BeseDevIznos() As Decimal
        Get
            Return bBeseDevIznos
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bBeseDevIznos Then
                bBeseDevIznos = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shared helper that loads a separate BazaKonsDok by explicit key with Postoecki and returns
    ''' its ECD, or "" when no row is found; the calling object is not changed.
    ''' </summary>
    Shared Function Najdi_Ecd_Od_OeDokBroj(ByVal Sifra_Oe_Vlez As String, ByVal Sifra_Dok_Vlez As String, _
        ByVal Broj_Dok_Vlez As String) As String
        Dim NasaGreska As Greski
        Dim MojKonsDok As BazaKonsDok
        Najdi_Ecd_Od_OeDokBroj = ""
        MojKonsDok = New BazaKonsDok
        If MojKonsDok.Podigni(Sifra_Oe_Vlez, Sifra_Dok_Vlez, Broj_Dok_Vlez, PodigniOpcii.Postoecki, NasaGreska) Then
            Najdi_Ecd_Od_OeDokBroj = MojKonsDok.ECD
        End If
    End Function

End Class
