' Keeps one header record and its item rows in memory and moves them to and from the database
' through stored procedures, with the header fields, the item array and a linked BazaNaracki order
' held together in one object. Loading binds a key, then fills the header fields in Smesti and the
' items in PodigniDodatno. Saving binds the full header list in ParamOpst, reads back the
' generated id and number in SmestiID, then writes each item and saves the linked order on the
' same command and transaction. An update first deletes all item rows by id and then reinserts
' them. The MatDevNarStavki setter converts the items into StaNaracki rows and refills MojNarac.
' Changing the key properties clears the number and can trigger a reload that raises DodeliOdObj.
Imports System.Data.SqlClient

''' <summary>
''' Overrides hooks that the base class calls to bind commands, store ids and read rows; the base
''' class itself does the connection and transaction handling.
''' </summary>
Public Class BazaDevNar
Inherits BazaOpstObj

    ''' <summary>
    ''' Raised only by SrediBroj, and only when a non-empty number was actually cleared.
    ''' </summary>
    Public Event SmenetBroj()
    ''' <summary>
    ''' Raised after every load attempt made through the parameterised Podigni or through
    ''' SebePodigni, whether or not that load found a row.
    ''' </summary>
    Public Event DodeliOdObj()

    ' PRIDRUZNA tabela za bazata
    Private WithEvents MojNalog As New BazaNalozi

    ' Privatni pomošni promenlivi za PROPERTI
    Private bSifra_oe, bSifra_Nar, bBrojDevN As String
    ''' <summary>
    ''' Id that the database generates for the header. SmestiID fills it after an insert and Smesti
    ''' fills it on load. ParamKlucID binds it as the only key for deletes and for all item-row
    ''' commands, so it must be set before any of those commands run.
    ''' </summary>
    Private bDevNarId As Integer
    Private bRok As Integer
    Private bStorno, bSifra_Nal As String
    Private bBroj_Nal As Integer
    Private bECD, bOpis As String
    Private bDatum_Nar As Date
    Private bKurs As Decimal
    Private bKojaVal, bKojaSmetka, bTekstPosle, bTekstPred As String
    Private bIspratnica, bSwift, bBanka, bVozilo As String


    Private bKoleti As Decimal
    Private bPaleti As Decimal
    Private bBruto As Decimal
    Private bNeto As Decimal
    Private bSifra_Kup, bKto, bIdentif_Br As String
    Private bDevIznos As Decimal
    Private bUsluzna As String

    ' Podatoci od TekstualniPrilozi
    Private bVlIzl As String = "I"
    ''' <summary>
    ''' Unlike the other fields, DrugoReset does not clear these four flags, so they survive a
    ''' reset. OdrediParamSporedTipNar overwrites them from the type record whenever Sifra_Nar
    ''' changes.
    ''' </summary>
    Private bDaliDev As String = ""
    Private bDali_OdZal As String = ""
    Private bSifraPat As String = ""
    Private bDefF3 As String = "P"
    Private bParitet As String
    Private bIzn_Prevoz As Decimal
    Private bUsl_Plakanje As String
    Private bSoDanok As Boolean = False


    ' Privatni pomošni promenlivi za parametrite
    Dim pSifra_oe As String
    ''' <summary>
    ''' Key passed to the parameterised Podigni. ParamKluc_OdParam reads only these copies, so the
    ''' load works even while the b-key fields are blank.
    ''' </summary>
    Dim pSifra_Nar As String
    Dim pBrojDevN As String


    ''' <summary>
    ''' Linked order that shares this header's key. PopolniNarac fills it, DodatnoNov saves it in
    ''' the same transaction, and DodatnoBrisi deletes it.
    ''' </summary>
    Private MojNarac As New BazaNaracki

    ''' <summary>
    ''' StaNaracki copy of the items. The MatDevNarStavki setter rebuilds it and PopolniNarac hands
    ''' it to MojNarac.Stavki.
    ''' </summary>
    Private bStaNarac() As StaNaracki

    ' Kolekcija ja drzi samo Baza Nar (Glava).
    ' Za stavki e napraveno ova prasanje
    Private bMatDevFraStav() As DevFraStavki

    ''' <summary>
    ''' Expected date and its switch. The setters copy both into MojNarac, and PopolniNarac copies
    ''' them again after Odnovo.
    ''' </summary>
    Private bDat_OCek As Date
    Private bDat_Ocek_Dali As Boolean

    ''' <summary>
    ''' Returns every non-key field to its empty default: strings to "", numbers to 0, Kurs to 1 and
    ''' the dates to Today. The key strings are cleared separately by KlucReset.
    ''' </summary>
    Public Overrides Sub DrugoReset()

        bRok = 0
        bSifra_Nal = ""
        bBroj_Nal = 0
        bDevNarId = 0
        bECD = ""
        bOpis = ""
        bDatum_Nar = Today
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
        bSifraPat = ""
        bParitet = ""
        bIzn_Prevoz = 0
        bUsl_Plakanje = ""
        bUsluzna = ""

        bSoDanok = False
        bDat_OCek = Today
        bDat_Ocek_Dali = False

        ' za stavki od overload
        ' privremeno stavam obicna dinamicka niza
        ReDim bStaNarac(-1)
        ' Both arrays become zero-length rather than Nothing, so loops such as 0 To UBound run no
        ' iterations (UBound is -1) and CistoDodatnoNov writes no item rows.
        ReDim bMatDevFraStav(-1)

    End Sub
    ''' <summary>
    ''' Fixed internal name for this record type.
    ''' </summary>
    Public Overrides Function InternoIme() As String
        Return "DevFra"
    End Function

    ''' <summary>
    ''' Clears only the three key strings; bDevNarId is cleared in DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()

        bSifra_oe = ""
        bSifra_Nar = ""
        bBrojDevN = ""

    End Sub
    ''' <summary>
    ''' A single key code is accepted, and it goes into bSifra_oe only; Sifra_Nar and the number
    ''' stay as they are.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)

        bSifra_oe = Sifra

    End Sub

    Protected Overrides Sub DodatnoRaise()
    End Sub

    ' ********************************* SMETNI OPERACII ************************************


    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)

        ' The same command object is reused for every step, so its parameters are cleared first.
        ' When SebePodigni is True the current key fields are bound; otherwise the p-copies stored
        ' by the parameterised Podigni are bound.
        With MojCmd
            .CommandText = "SP_PodigniDevNar"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Insert: the full header list plus the output parameters that ParamOpst adds when its flag is
    ''' True.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)

        With MojCmd
            .CommandText = "SP_ZacuvajDevNar"
            ParamOpst(MojCmd, True)
        End With

    End Sub

    ''' <summary>
    ''' Update: the same header list as the insert, but without the output id, so bDevNarId and the
    ''' number stay as they are.
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)

        With MojCmd
            .CommandText = "SP_IzmeniDevNar"
            ParamOpst(MojCmd, False)
        End With

    End Sub
    ''' <summary>
    ''' Delete is keyed by the generated id alone, not by the three-part key.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)

        With MojCmd
            .CommandText = "SP_BrisiDevNar"
            .Parameters.Clear()
            ParamKlucID(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Builds the full header parameter list shared by insert and update. Optional codes that are
    ''' blank are sent as DBNull instead of "", so the database sees no value rather than an empty
    ''' code. Each IIf evaluates both branches, which is harmless here because the branches are
    ''' plain values.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand, ByVal DaliDokrId As Boolean)

        With MojCmd
            .Parameters.Clear()

            ParamKluc(MojCmd)
            ' Storno is always sent as "N", whatever bStorno holds.
            .Parameters.Add(New SqlParameter("@Storno", "N"))
            .Parameters.Add(New SqlParameter("@Identif_Br", bIdentif_Br))
            .Parameters.Add(New SqlParameter("@Datum_Nar", bDatum_Nar))
            .Parameters.Add(New SqlParameter("@ECD", bECD))

            .Parameters.Add(New SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlParameter("@KojaVal", bKojaVal))
            .Parameters.Add(New SqlParameter("@Kurs", bKurs))
            .Parameters.Add(New SqlParameter("@Sifra_kup", IIf(bSifra_Kup = "", System.DBNull.Value, bSifra_Kup)))
            .Parameters.Add(New SqlParameter("@Kto", IIf(bKto = "", System.DBNull.Value, bKto)))
            ' Sifra_nal is always sent as DBNull; the bSifra_Nal value loaded in Smesti is not
            ' written back.
            .Parameters.Add(New SqlParameter("@Sifra_nal", System.DBNull.Value))
            ' A zero Broj_Nal is sent as DBNull, for example 0 becomes NULL and 12 stays 12.
            .Parameters.Add(New SqlParameter("@Broj_nal", IIf(bBroj_Nal = 0, System.DBNull.Value, bBroj_Nal)))


            ' The number is bound twice: here through txtVoInt as @Broj_Nar, and in ParamKluc
            ' through Convert.ToInt32 as @Broj_DevN.
            .Parameters.Add(New SqlParameter("@Broj_Nar", txtVoInt(bBrojDevN)))

            .Parameters.Add(New SqlParameter("@Swift", bSwift))
            .Parameters.Add(New SqlParameter("@Ispratnica", bIspratnica))
            .Parameters.Add(New SqlParameter("@Banka", bBanka))
            .Parameters.Add(New SqlParameter("@Vozilo", bVozilo))

            .Parameters.Add(New SqlParameter("@KojaSmetka", IIf(bKojaSmetka = "", System.DBNull.Value, bKojaSmetka)))
            .Parameters.Add(New SqlParameter("@TekstPosle", bTekstPosle))

            .Parameters.Add(New SqlParameter("@Koleti", bKoleti))
            .Parameters.Add(New SqlParameter("@Bruto", bBruto))
            .Parameters.Add(New SqlParameter("@Neto", bNeto))
            .Parameters.Add(New SqlParameter("@Rok_Dosp", bRok))
            .Parameters.Add(New SqlParameter("@DevIznos", bDevIznos))

            .Parameters.Add(New SqlParameter("@Paleti", bPaleti))
            .Parameters.Add(New SqlParameter("@TekstPred", bTekstPred))
            .Parameters.Add(New SqlParameter("@Usluzna", IIf(bUsluzna = "", System.DBNull.Value, bUsluzna)))


            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(bSifraPat = "", System.DBNull.Value, bSifraPat)))
            .Parameters.Add(New SqlParameter("@Paritet", IIf(bParitet = "", System.DBNull.Value, bParitet)))
            .Parameters.Add(New SqlParameter("@Izn_Prevoz", bIzn_Prevoz))
            .Parameters.Add(New SqlParameter("@Usl_Plakanje", IIf(bUsl_Plakanje = "", System.DBNull.Value, bUsl_Plakanje)))

            'Kako out argument
            If DaliDokrId Then
                ' Only on insert: @DevNarId returns the new id, and @Broj_DevN (already added by
                ' ParamKluc) becomes InputOutput so the procedure can hand back the number it
                ' actually stored. SmestiID reads both values afterwards.
                .Parameters.Add(New SqlParameter("@DevNarId", SqlDbType.Int))
                .Parameters("@DevNarId").Direction = ParameterDirection.Output
                .Parameters("@Broj_DevN").Direction = ParameterDirection.InputOutput
            End If


        End With

    End Sub

    ''' <summary>
    ''' Copies the insert's output id and number into the fields, so the item inserts that follow
    ''' can key on bDevNarId and the UI shows the stored number.
    ''' </summary>
    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlCommand, ByVal ParalDok As Boolean)

        bDevNarId = Convert.ToInt32(NovCmd.Parameters("@DevNarID").Value)
        bBrojDevN = Convert.ToString(NovCmd.Parameters("@Broj_DevN").Value)

    End Sub

    ''' <summary>
    ''' Writes one row per item through sp_ZacuvajDevNarStavk, each keyed by bDevNarId, so the
    ''' header id must already be known. The parameters are cleared on every pass because one
    ''' command is reused. The method returns True whenever no exception escapes; a Nothing array
    ''' writes nothing.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean

        ' Stavki
        If Not bMatDevFraStav Is Nothing Then
            With MojCmd

                Dim ints As Integer
                ' The loop runs 0 To UBound; for a zero-length array (UBound -1) it writes no
                ' rows.
                For ints = 0 To UBound(bMatDevFraStav)
                    .Parameters.Clear()
                    .CommandText = "sp_ZacuvajDevNarStavk"
                    ParamKlucID(MojCmd)

                    .Parameters.Add(New SqlParameter("@Sifra_Art", bMatDevFraStav(ints).StSifra_Art))
                    .Parameters.Add(New SqlParameter("@Kolic", bMatDevFraStav(ints).StKolic))
                    .Parameters.Add(New SqlParameter("@DevCena", bMatDevFraStav(ints).StDevCena))
                    .Parameters.Add(New SqlParameter("@Uces", bMatDevFraStav(ints).StUces))

                    ' 21.06.2005 dodadeni novi rabatni poce se pamtat vo sekoj red i vo evidencijata na devzning
                    .Parameters.Add(New SqlParameter("@UcesOsn", bMatDevFraStav(ints).STUcesOsn * 100))
                    .Parameters.Add(New SqlParameter("@UcesDod", bMatDevFraStav(ints).STUcesDod * 100))
                    .Parameters.Add(New SqlParameter("@UcesKol", bMatDevFraStav(ints).STUcesKol * 100))
                    ' 21.06.2005

                    .Parameters.Add(New SqlParameter("@CenaIznos", bMatDevFraStav(ints).StCenaIznos))
                    .Parameters.Add(New SqlParameter("@PTar", bMatDevFraStav(ints).StPTar))
                    .Parameters.Add(New SqlParameter("@POsn", bMatDevFraStav(ints).StPOsn))
                    .Parameters.Add(New SqlParameter("@DenCena", bMatDevFraStav(ints).StDenCena))
                    .Parameters.Add(New SqlParameter("@ImeMat", bMatDevFraStav(ints).STImeMat))

                    .Parameters.Add(New SqlParameter("@KolicOdZal", bMatDevFraStav(ints).STKolicOdZal))
                    .Parameters.Add(New SqlParameter("@Paleti", bMatDevFraStav(ints).StPaleti))

                    .Parameters.Add(New SqlParameter("@Ozn_Dekl", bMatDevFraStav(ints).StOzn_Dekl))

                    ' Both optional values are sent only when non-blank after Trim; otherwise the
                    ' parameter is left out of the call altogether.
                    If bMatDevFraStav(ints).SDaliVoIzjava.Trim <> "" Then ' Vo Izjava Letac
                        .Parameters.Add(New SqlParameter("@DaliVoIzjava", bMatDevFraStav(ints).SDaliVoIzjava))
                    End If
                    If bMatDevFraStav(ints).STEdmSto.Trim <> "" Then ' Ed. mera za Stopanstvo
                        .Parameters.Add(New SqlParameter("@EdmSto", bMatDevFraStav(ints).STEdmSto))
                    End If


                    ' Colour and size are written only when DaliPelveLin is "D", the same switch
                    ' that decides whether they are read back in DodeliStavkiOdReader.
                    If TekParam.DaliPelveLin = "D" Then ' Se snimaa i bojata
                        .Parameters.Add(New SqlParameter("@Sifra_Boja", IIf(bMatDevFraStav(ints).STSifBoja = "", System.DBNull.Value, bMatDevFraStav(ints).STSifBoja)))
                        .Parameters.Add(New SqlParameter("@Sifra_Velic", IIf(bMatDevFraStav(ints).STSifVelic = "", System.DBNull.Value, bMatDevFraStav(ints).STSifVelic)))
                    End If

                    ' Each item is executed on its own; an exception here leaves the rest of the
                    ' items unwritten and propagates to the caller.
                    .ExecuteNonQuery()

                Next
            End With

        End If

        ' The result does not depend on how many rows were written.
        Return True

    End Function

    ''' <summary>
    ''' Calls VratiPrethSostojba on each object collected during a save, in array order, to undo
    ''' their state. A Nothing array means nothing was collected, so the method returns at once.
    ''' </summary>
    Private Sub VratiSostZacuvaniObj(ByVal acPametiSostojba() As BazaOpstObj)

        If acPametiSostojba Is Nothing Then
            'Nema zacuvani objekti
            Exit Sub
        End If

        Dim i As Integer
        For i = 0 To UBound(acPametiSostojba)
            acPametiSostojba(i).VratiPrethSostojba()
        Next

    End Sub


    ''' <summary>
    ''' Runs after the header is written: it writes the items, then saves the linked order on the
    ''' same transaction. The order is saved only when its state is not Nedefiniran. On failure the
    ''' first error message is kept in PrvaGreska, the collected objects are restored and False is
    ''' returned.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean

        Dim acPametiSostojba() As BazaOpstObj
        Dim NasaGreska As Greski

        ' CistoDodatnoNov is evaluated first, so the items are written even when the linked order
        ' is skipped.
        If CistoDodatnoNov(MojCmd) AndAlso Not MojNarac.SostObj = SostDataObj.Nedefiniran Then

            NasaGreska.Poraka = ""
            ' Passes this header's number to the order before it is saved, so both records carry
            ' the same number.
            MojNarac.PostaviBrNarAkoMoras(bBrojDevN)
            MojNarac.PovekeObidi = False

            If MojNarac.Zacuvaj(NasaGreska, MojCmd.Transaction) = False Then

                ' Keeps the earliest error: a later failure does not overwrite a message already
                ' in PrvaGreska.
                If PrvaGreska.Poraka = "" Then
                    PrvaGreska = NasaGreska
                End If

                VratiSostZacuvaniObj(acPametiSostojba)
                Return False

            Else

                DodajElementBaza(acPametiSostojba, MojNarac)

            End If

        End If

        Return True

    End Function

    Protected Function DodBrs(ByVal MojCmd As SqlCommand) As Boolean

        Dim CoRez As Integer
        DodBrs = False

        Try
            With MojCmd
                .CommandText = "sp_BrisiDevNarStavk"
                .Parameters.Clear()
                ParamKlucID(MojCmd)

                ' ReturnValue direction captures the procedure's RETURN code, not a result set.
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()

                CoRez = Convert.ToInt32(.Parameters("@Greska").Value)

                If CoRez = 0 Then
                    DodBrs = True
                Else
                    DodBrs = False
                End If
            End With
        Catch ex As Exception
            ' The exception is not rethrown, so callers see only the False result.
            MsgBox("DodBrs: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' An update replaces the items instead of editing them in place: all rows are deleted, then
    ''' DodatnoNov reinserts the current array and resaves the linked order. The delete has to come
    ''' first, because rows inserted before it would be removed by it.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean

        ' Brisenje i potoa dodavanje
        If DodBrs(MojCmd) Then
            If DodatnoNov(MojCmd) = False Then
                Return False
            End If
        Else
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Items are deleted before anything else, and a failure there stops the method. The linked
    ''' order is deleted only when it was loaded from the database; a new or undefined order is left
    ''' alone.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean

        If DodBrs(MojCmd) = False Then
            Return False
        End If

        Dim NasaGreska As Greski

        ' The error filled in by Brisi is not passed on; only the False result is.
        If MojNarac.SostObj = SostDataObj.DefiniranOdBaza Then

            If MojNarac.Brisi(NasaGreska, MojCmd.Transaction) = False Then
                Return False
            End If

        End If

        Return True
    End Function

    Private Sub ParamKlucDokr(ByVal MojCmd As SqlCommand)

        With MojCmd


            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", Convert.ToInt16(bSifra_Nar)))
            .Parameters.Add(New SqlParameter("@Broj_Nar", Convert.ToInt32(bBrojDevN)))
            .Parameters.Add(New SqlParameter("@Sifra_Prim", System.DBNull.Value))
            .Parameters.Add(New SqlParameter("@Imadodatna", System.DBNull.Value))


        End With
    End Sub
    ''' <summary>
    ''' Three-part key. The two codes must be numeric text when this runs, because
    ''' Convert.ToInt16/ToInt32 throw on empty or non-numeric strings. Sifra_Nar goes through
    ''' txtVoInt16 instead.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)

        With MojCmd

            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
            ' Sifra_Nar is converted with txtVoInt16, not Convert.ToInt16 as the other two keys
            ' are.
            .Parameters.Add(New SqlParameter("@Sifra_Nar", txtVoInt16(bSifra_Nar)))
            .Parameters.Add(New SqlParameter("@Broj_DevN", Convert.ToInt32(bBrojDevN)))

        End With

    End Sub

    ''' <summary>
    ''' Binds only the generated id. It is used by the header delete and by every item insert,
    ''' delete and load.
    ''' </summary>
    Private Sub ParamKlucID(ByVal MojCmd As SqlCommand)

        With MojCmd

            .Parameters.Add(New SqlParameter("@DevNarId", bDevNarId))

        End With

    End Sub


    ' Generator za Param Kluc vo koj vrednostite se zemaat od promenlivi od moduleot
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)

        ' Same three parameters as ParamKluc, but the values come from the p-copies set by the
        ' parameterised Podigni.
        With MojCmd

            'sifraoe, sifranar, brojdevn
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(pSifra_oe)))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", Convert.ToInt16(pSifra_Nar)))
            .Parameters.Add(New SqlParameter("@Broj_DevN", Convert.ToInt32(pBrojDevN)))


        End With

    End Sub

#Region "Stavki od naracki"

    ' Stavki kako Tabela

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)

        ' Loads the items for bDevNarId on the given connection, then resets MojNarac and gives it
        ' this header's key. Errors are shown in a message box and not rethrown, and the reader is
        ' closed on both paths.
        Dim MojCmd As New SqlCommand
        Dim sqlRead As SqlDataReader
        Dim Uspesno As Boolean

        Try
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_MatStavkiOdDevNar"
                .Parameters.Clear()
                ParamKlucID(MojCmd)

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            End With

            ' The connection must already be open; this command opens nothing itself.
            sqlRead = MojCmd.ExecuteReader()

            DodeliStavkiOdReader(sqlRead)

            ' Reader Zatvoren so ovie komandi
            sqlRead.Close()

            ' SqlClient fills return values only after the reader is closed, so @Greska is read
            ' after Close. A non-zero code shows a message and skips the MojNarac reset below, but
            ' the items already read stay in the array.
            If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) <> 0 Then

                MsgBox("Greska - Nema Stavki")
                Exit Sub

            End If

            ' Treba da se resetira naracoot i broenje
            With MojNarac
                ' MojNarac is cleared and then given the same key as this header, so later saves
                ' and deletes of the order match the header.
                .Odnovo()
                .Sifra_oe = bSifra_oe
                .Sifra_Nar = Sifra_Nar
                .Broj_Nar = bBrojDevN
            End With

        Catch ex As Exception

            Uspesno = False
            ' The reader is closed here as well, so the connection is free for the next command
            ' after a failure.
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

            ' Da bide sigurno zatvoren Reader
            If sqlRead IsNot Nothing Then
                If Not sqlRead.IsClosed Then
                    ' Da go zatvoram Reader-ot
                    sqlRead.Close()
                End If
            End If

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Validates before a save. An undefined record is refused. The required fields are then
    ''' checked in a fixed order (customer, currency, Kurs, Sifra_Nar), and only the first one
    ''' missing is reported as three resource strings joined together. For example, with both
    ''' customer and currency blank, only the customer message is returned.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean

        Dim Vointerna As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim Vopole As String = modPrv.resTek.GetStrRob("pole")
        Dim Posledzapis As String = ""
        VoRed = False

        ' A record in the Nedefiniran state can never pass, whatever its fields hold.
        If eSostojba = SostDataObj.Nedefiniran Then
            ' Ova ne dozvoluva ponataka promena
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' The blank checks use Trim, so a value made only of spaces counts as missing.
        If bSifra_Kup.Trim = "" Then
            Posledzapis = modPrv.resTek.GetStrRob("mp-Sifra_kup")
            VoRed = True
        ElseIf bKojaVal.Trim = "" Then
            Posledzapis = modPrv.resTek.GetStrRob("m-val")
            VoRed = True
        ElseIf bKurs <= 0 Then
            Posledzapis = modPrv.resTek.GetStrRob("m-kurs")
            VoRed = True
        ElseIf bSifra_Nar.Trim = "" Then
            Posledzapis = modPrv.resTek.GetStrRob("m-SifDok")
            VoRed = True
        End If

        If Posledzapis <> "" Then
            NasaGreska.Poraka = Vointerna & Vopole & Posledzapis

            Return False
        End If


        ' Site proverki (Exists, i slicni) odat NAZAD
        If eSostojba = SostDataObj.DefiniranNov And MojNarac.SostObj = SostDataObj.DefiniranOdBaza Then
            ' A new header whose linked order already exists in the database is refused, with a
            ' message of the form oe/type-number followed by the resource text.
            NasaGreska.Poraka = bSifra_oe & "/" & bSifra_Nar & "-" & bBrojDevN & " " & modPrv.resTek.GetStrRob("postoi")
            Return False
        End If


        'Proverki od Aplikaciono nivo
        If NasaGreska.Poraka <> "" Then Return False

        ' The line above also refuses any message the caller left in NasaGreska, because the
        ' parameter is ByRef and was not cleared here.
        Return True

    End Function

    'Stavkata smeta samo na Bruto i Neto ( ne go smeta Iznos)
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlDataReader)

        ' Row counter starts at -1 so the first row lands at index 0. For example, three rows give
        ' indexes 0, 1 and 2 and an array of length 3.
        Dim BrojSt As Integer = -1


        ' zatoa da se ocisti matricata!!!!
        ReDim bMatDevFraStav(-1)
        ' bSoDanok is recomputed from scratch on each read, and a result with no rows leaves it
        ' False with an empty array.
        bSoDanok = False

        ' The array grows by one per row with ReDim Preserve, so earlier rows keep their values.
        Do While sqlRead.Read

            BrojSt = BrojSt + 1
            ReDim Preserve bMatDevFraStav(BrojSt)

            With bMatDevFraStav(BrojSt)

                .StSifra_Art = sqlRead("sifra_art").ToString
                ' Quantities are taken as absolute values, so a stored -4 is read as 4.
                .StKolic = Math.Abs(Convert.ToDecimal(sqlRead("kolic")))

                .StDevCena = ObjVoDec(sqlRead("devcena"))
                .StUces = ObjVoDec(sqlRead("uces"))

                ' 24.06.2004 Ova go dodadov, oti beshe bug vo VB.Net-ot
                ' Zosto deli so 100, ne e jasno
                .STUcesOsn = ObjVoDec(sqlRead("ucesosn")) / 100
                .STUcesDod = ObjVoDec(sqlRead("ucesdod")) / 100
                .STUcesKol = ObjVoDec(sqlRead("uceskol")) / 100

                .StCenaIznos = sqlRead("cenaiznos").ToString
                .StPOsn = ObjVoDec(sqlRead("posn"))
                .StPTar = sqlRead("ptar").ToString
                .StDenCena = ObjVoDec(sqlRead("dencena"))
                .STImeMat = ObjVoStr(sqlRead("imemat"))

                .StImeArt = sqlRead("imeart").ToString
                .StEdMera = sqlRead("sedmera").ToString

                .StTezina = ObjVoDec(sqlRead("tezina"))
                .STKolicOdZal = ObjVoDec(sqlRead("kolicodzal"))
                ' Novo 21.08.2003
                .StPaleti = ObjVoDec(sqlRead("Paleti"))
                .StOzn_Dekl = ObjVoStr(sqlRead("Ozn_Dekl"))

                .SDaliVoIzjava = ObjVoStr(sqlRead("dalivoizjava"))
                .STEdmSto = ObjVoStr(sqlRead("edmsto"))

                ' When the switch is off, both codes are set to blank, and MatDevNarStavki also
                ' copies blanks into the StaNaracki rows.
                If TekParam.DaliPelveLin = "D" Then
                    .STSifBoja = ObjVoStr(sqlRead("Sifra_Boja"))
                    .STSifVelic = ObjVoStr(sqlRead("Sifra_Velic"))
                Else
                    .STSifBoja = ""
                    .STSifVelic = ""
                End If

                ' Dali ne smetam moze ke treba, ne sakam digresija
                .STimeBoja = ""
                .StImeVelic = ""


                ' One item with a positive StPOsn is enough to set SoDanok for the whole header.
                If .StPOsn > 0 Then
                    bSoDanok = True
                End If

            End With

        Loop

    End Sub

    ''' <summary>
    ''' Rebuilds MojNarac from the header fields and the converted item rows. Several fields get
    ''' fixed values (no link object, zero Uces and Kasa, "N" price flags), and the order's
    ''' identifier is "DEV. " followed by the number, for example "DEV. 15".
    ''' </summary>
    Private Sub PopolniNarac()

        With MojNarac
            ' Odnovo clears the order first, so no value from a previous fill survives.
            .Odnovo()

            ' Vo slucaj da saka da go zeme rezervacijata
            If SostObj = SostDataObj.DefiniranNov Then
                ' ForsNov follows this header's state: True only while the header is DefiniranNov.
                .ForsNov = True
            Else
                .ForsNov = False
            End If

            .Sifra_oe = bSifra_oe
            .Sifra_Nar = bSifra_Nar
            .Broj_Nar = bBrojDevN
            .Dat_Ocek = bDat_OCek
            .Dat_Ocek_Dali = bDat_Ocek_Dali
            .Sifra_Kup = bSifra_Kup
            .Sifra_Obj = "" ' Nema vrska Objekt
            ' The identifier follows this header's number, so it is only as current as bBrojDevN
            ' is at the time of the fill.
            .Identif_Br = "DEV. " & bBrojDevN
            .Opis = bOpis
            .Datum_dok = bDatum_Nar
            .Uces = 0
            .Kasa = 0

            .Rok = bRok
            .Sifra_Pat = bSifraPat
            .Kurs = bKurs
            .KojaVal = bKojaVal
            .DanDokCena = "N"
            .DanMagCena = "N"
            .Toc200 = 0
            .CenaIznos = ""
            .Kod_Danok = ""

            .Stavki = bStaNarac
            .TekstPosle = bTekstPosle
            .TekstPred = bTekstPred

            ' 06.04.06
            .Prevoz = Math.Round(bIzn_Prevoz * bKurs, 0)

            ' Prevoz is Izn_Prevoz times Kurs rounded to whole units, for example 12.4 × 61.5 =
            ' 762.6, which rounds to 763. NajdiSmestiZbirovi then computes the totals with both
            ' price flags "N", and only afterwards is Prevoz added to whatever Toc200 holds.
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

            ' 20.04.2011
            .Toc200 += .Prevoz

        End With

    End Sub

    ' SMESTI od FrontEndot, preku REDER CEL
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)

        ' Copies one reader row into the fields. The key is copied only when DaliSifra is True.
        ' Convert.ToString turns DBNull into "" for most text columns, and the Obj* helpers cover
        ' the rest. Any exception is shown in a message box, and the fields after the failing
        ' column keep their earlier values.
        Try

            If DaliSifra Then
                bSifra_oe = Convert.ToString(sqlRead("Sifra_oe")).Trim
                bSifra_Nar = Convert.ToString(sqlRead("Sifra_Nar")).Trim
                bBrojDevN = Convert.ToString(sqlRead("Broj_DevN"))

            End If

            bDevNarId = Convert.ToInt32(sqlRead("DevNarId"))
            bStorno = Convert.ToString(sqlRead("storno"))
            bECD = Convert.ToString(sqlRead("ecd"))
            bOpis = Convert.ToString(sqlRead("Opis"))
            bKurs = Convert.ToDecimal(sqlRead("Kurs"))
            bKojaVal = Convert.ToString(sqlRead("KojaVal"))
            bDatum_Nar = Convert.ToDateTime(sqlRead("datum_Nar"))

            ' When these columns are DBNull the fields are not touched, so values from before the
            ' load remain unless DrugoReset ran first.
            If sqlRead("sifra_nal") IsNot System.DBNull.Value Then
                bSifra_Nal = Convert.ToString(sqlRead("Sifra_nal")).Trim
            End If
            If sqlRead("broj_nal") IsNot System.DBNull.Value Then
                bBroj_Nal = Convert.ToInt32(sqlRead("broj_nal"))
            End If

            ' Codes are trimmed on load, so fixed-width padding from the database does not affect
            ' the blank checks in VoRed or the IIf tests in ParamOpst.
            bSifra_Kup = Convert.ToString(sqlRead("Sifra_Kup")).Trim
            bKto = ObjVoStr(sqlRead("Kto")).Trim
            bIdentif_Br = ObjVoStr(sqlRead("Identif_Br")).Trim

            bIspratnica = Convert.ToString(sqlRead("Ispratnica")).Trim
            bKojaSmetka = Convert.ToString(sqlRead("KojaSmetka")).Trim
            bTekstPosle = Convert.ToString(sqlRead("TekstPosle"))
            bVozilo = Convert.ToString(sqlRead("Vozilo")).Trim
            bSwift = Convert.ToString(sqlRead("Swift")).Trim
            bBanka = Convert.ToString(sqlRead("Banka")).Trim

            bBruto = ObjVoDec(sqlRead("Bruto"))
            bNeto = ObjVoDec(sqlRead("Neto"))
            bKoleti = ObjVoDec(sqlRead("Koleti"))
            bRok = ObjVoInt(sqlRead("Rok_Dosp"))
            bDevIznos = ObjVoDec(sqlRead("DevIznos"))
            bPaleti = ObjVoDec(sqlRead("Paleti")) ' Novo vo 2003
            bTekstPred = Convert.ToString(sqlRead("TekstPred"))

            ' Usluzna is tested for DBNull explicitly, and a missing value becomes "", which
            ' ParamOpst sends back as DBNull.
            If Not sqlRead("Usluzna") Is System.DBNull.Value Then
                bUsluzna = Convert.ToString(sqlRead("Usluzna"))
            Else
                bUsluzna = ""
            End If

            bSifraPat = ObjVoStr(sqlRead("Sifra_Pat"))
            bParitet = ObjVoStr(sqlRead("Paritet"))
            bIzn_Prevoz = ObjVoDec(sqlRead("Izn_Prevoz"))
            bUsl_Plakanje = ObjVoStr(sqlRead("Usl_Plakanje"))

        Catch ex As Exception
            MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub


    ''' <summary>
    ''' A key is complete when both codes are non-empty; the number is also required only when
    ''' GledajBroj is True. For example, with oe "1", type "2" and no number, the result is True for
    ''' False and False for True.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean

        If bSifra_oe = "" OrElse bSifra_Nar = "" Then
            Return False
        End If

        If GledajBroj = True Then
            If bBrojDevN = "" Then
                Return False
            End If
        End If

        Return True

    End Function
    ''' <summary>
    ''' Stores the requested key in the p-copies, blanks the b-key fields directly (no property side
    ''' effects), runs the base load and then raises DodeliOdObj. When the base load calls
    ''' ParamPodigni with SebePodigni False, the p-copies are the values that get bound.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_Nar As String, ByVal Broj_DevN As String, ByVal OpcPostoi As PodigniOpcii, Optional ByRef NasaGreska As Greski = Nothing) As Boolean

        ' These copies are what ParamKluc_OdParam reads; the b-fields are not used for the lookup.
        pSifra_oe = Sifra_oe
        pSifra_Nar = Sifra_Nar
        pBrojDevN = Broj_DevN

        'Pri parametarskiot pravenje na Podigni, objektot ne se brise
        bSifra_oe = ""
        ' Written to the fields, not through the properties, so SrediBroj, OdrediParamSporedTipNar
        ' and the auto-load in the setters do not run here.
        bSifra_Nar = ""
        bBrojDevN = ""

        'Vistinskoto Podigni
        Sifra_oe = pSifra_oe
        ' Inside this method the names Sifra_oe and Sifra_Nar refer to the parameters, which hide
        ' the properties of the same name, so these two lines only assign the parameters.
        Sifra_Nar = pSifra_Nar
        ' The function result is the base Podigni result, and the event below fires whatever that
        ' result is.
        Podigni = Podigni(False, OpcPostoi, NasaGreska)

        'Izlez na EdenEvent od ovoj tip
        RaiseEvent DodeliOdObj()

    End Function

    ' 13.03.2007
    ' Dodadeno SEBEPODIGNI
    Private Function SebePodigni() As Boolean

        ' Reloads using the current key fields, with PostoiNepostoi as the option. The error
        ' detail is discarded and DodeliOdObj is raised whatever the outcome.
        Dim NasaGreska As Greski

        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        ' Izlez na EdenEvent od ovoj tip
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Called when a key code changes. It drops the number, so a number from the old key is never
    ''' kept with the new one, and it marks the record Nedefiniran before MojRaise runs.
    ''' </summary>
    Private Sub SrediBroj()

        ' Promena na broj, sekogas go vrakja negativniot na nedefiniran
        ' Broj vo EdnoReset
        If bBrojDevN <> "" Then

            ' The event fires only when the number actually changes from non-empty to empty.
            bBrojDevN = ""
            RaiseEvent SmenetBroj()
        End If


        ' The state is reset even when the number was already blank.
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()

    End Sub
    ''' <summary>
    ''' Proposes the next number for the current oe/type pair as the column maximum plus one. It
    ''' returns "" when either code is blank, and "1" when no number exists yet. The connection must
    ''' be open, and the reader is closed before returning.
    ''' </summary>
    Public Function SledenBroj(ByVal cnTek As SqlConnection) As String

        'Funkcija za pronaom na sledniot broj za istata OE, tip
        Dim sqlRead As SqlDataReader
        Dim cmdComm As SqlCommand
        SledenBroj = ""
        Dim KojaFirma As String

        ' Only the two codes are needed here; the number itself is what is being computed.
        If Not KompletenKluc(False) Then Return ""

        ' 27.04.2011
        KojaFirma = TekParam.KojaFirma.Trim

        Dim BrojInt As Integer
        Dim BrojString As String

        ' Zemi go poslediniot broj
        cmdComm = New SqlCommand
        With cmdComm

            .Connection = cnTek
            .CommandType = CommandType.Text
            ' MAX over no rows still returns one row holding NULL, so the Read below succeeds and
            ' the DBNull test handles the empty case.
            .CommandText = "SELECT MAX(Broj_DevN) FROM DevNar WHERE Sifra_oe = @Sifra_oe and Sifra_Nar = @Sifra_Nar"
            .Parameters.Add(New SqlParameter("@Sifra_oe", bSifra_oe))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", bSifra_Nar))

            sqlRead = .ExecuteReader()

        End With

        If sqlRead.Read Then

            If Not sqlRead(0) Is System.DBNull.Value Then
                BrojInt = Convert.ToInt32(sqlRead(0))

                ' 23.11.2006
                If KojaFirma = "DORBEVEX" AndAlso BrojInt > 1000000 Then
                    ' Pronajdi ja godinata
                    BrojString = Convert.ToString(BrojInt).Substring(0, 5)
                    ' For the firm value checked above and numbers over 1000000, the first five
                    ' digits are incremented and the next two digits are kept. For example,
                    ' 2300107 → "23001"+1 = "23002", plus "07" = "2300207".
                    SledenBroj = Convert.ToString(Convert.ToInt32(BrojString) + 1) & Convert.ToString(BrojInt).Substring(5, 2)
                Else

                    ' Plain case: the maximum 41 gives "42". When nothing was found, the result
                    ' stays "" and is replaced with "1" just below.
                    SledenBroj = Convert.ToString(BrojInt + 1)

                End If
            End If
        End If

        ' Zatvori go Reader-ot
        sqlRead.Close()

        ' Saka da vrati nesto ako ne najdeme nisto
        If SledenBroj = "" Then SledenBroj = "1"

    End Function

    ''' <summary>
    ''' Decides whether a Sifra_Nal/number pair can be used. When BrNalog is 0, the current number
    ''' is looked up through BazaBrNal, falling back to 1. The pair is then set on MojNalog: a pair
    ''' that is loaded and has Sts_kniz "D", or one that is not loaded from the database, clears
    ''' bBroj_Nal and returns a resource message. "" means the pair can be used.
    ''' </summary>
    Private Function VidiNalog(ByVal SifNal As String, ByVal BrNalog As Integer) As String

        Dim BazaN As New BazaBrNal
        Dim NasaGreska As Greski

        ' The number found here is also stored in bBroj_Nal, so the caller's field changes even
        ' when the later checks pass.
        If BrNalog = 0 Then
            With BazaN

                .Sifra_Nal = SifNal
                If .Podigni(True, PodigniOpcii.Postoecki, NasaGreska) = False Then
                    bBroj_Nal = 1
                Else
                    bBroj_Nal = Convert.ToInt32(.Broj_nal)
                End If
                BrNalog = bBroj_Nal


            End With
        End If

        ' Pretpostavuvajki ne e problem
        NasaGreska.Poraka = ""

        'Pol.Raz.Br
        With MojNalog
            ' The result depends on the state MojNalog reports after its key is set.
            .Sifra_Nal = SifNal
            .Broj_Nal = BrNalog

            ' Only a record loaded from the database can pass, and only when its Sts_kniz is not
            ' "D".
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                If .Sts_kniz = "D" Then ' Ova mora da e knizen nalog
                    'Nisam poobaran
                    bBroj_Nal = 0
                    Return modPrv.resTek.GetStrRob("proknal") & " " & TipnalBrojnal(.Sifra_Nal, .Broj_Nal)
                End If
            Else
                'Nisam poobaran
                bBroj_Nal = 0
                Return modPrv.resTek.GetStrRob("otvorinal") & " " & TipnalBrojnal(.Sifra_Nal, .Broj_Nal)
            End If

        End With

        Return ""

    End Function


    ''' <summary>
    ''' Reads the type record for the current Sifra_Nar and copies four flags from it. When the
    ''' record is not found, the previous flag values are kept, not reset.
    ''' </summary>
    Public Sub OdrediParamSporedTipNar()

        Dim NasaGreska As Greski

        Dim Tip As New BazaTipNar

        With Tip

            If .Podigni(bSifra_Nar, PodigniOpcii.Postoecki, NasaGreska) = True Then
                bVlIzl = .VlIzl
                bDaliDev = .DaliDev
                bDali_OdZal = .Dali_OdZal
                bDefF3 = .def3Kade
            End If

        End With

    End Sub

#Region "Properties"

    ''' <summary>
    ''' Codes are trimmed and applied only when they differ. A change clears the number through
    ''' SrediBroj, then tries an automatic load only if the whole key, number included, is complete,
    ''' and finally mirrors the code into MojNarac.
    ''' </summary>
    Public Property Sifra_oe() As String
        Get
            Return bSifra_oe
        End Get
        Set(ByVal Value As String)
            Dim pSifra As String = Trim(Value)

            If pSifra <> bSifra_oe Then
                bSifra_oe = pSifra

                'AKo ima promena vo sifra, vrati go brojot
                SrediBroj()

                'Ima odredeno svojstvo dokolku treba da vrtom postoecki ili da vrakjam nazad objekt
                If KompletenKluc(True) Then SebePodigni()
                MojNarac.Sifra_oe = bSifra_oe
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same sequence as Sifra_oe, except that the type flags are refreshed from the new code before
    ''' the number is cleared.
    ''' </summary>
    Public Property Sifra_Nar() As String
        Get
            Return bSifra_Nar
        End Get
        Set(ByVal Value As String)
            Dim pSifra As String = Trim(Value)

            If pSifra <> bSifra_Nar Then
                bSifra_Nar = pSifra
                ' Runs before the reload so that VlIzl, DaliDev, Dali_OdZal and DefF3 match the
                ' new type.
                OdrediParamSporedTipNar()
                'AKo ima promena vo sifra, vrati go brojot
                SrediBroj()

                'Ima odredeno svojstvo dokolku treba da vrtom postoecki ili da vrakjam nazad objekt
                If KompletenKluc(True) Then SebePodigni()
                MojNarac.Sifra_Nar = bSifra_Nar
            End If
        End Set
    End Property
    ''' <summary>
    ''' There is no change check here: every assignment trims the value and, when the key is
    ''' complete, triggers a reload, even if the number is the same.
    ''' </summary>
    Public Property Broj_DevN() As String
        Get
            Return bBrojDevN
        End Get
        Set(ByVal Value As String)
            bBrojDevN = Value.Trim
            'Ima odredeno svojstvo dokolku treba da vrtom postoecki ili da vrakjam nazad objekt()
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public Property Storno() As String
        Get
            Return bStorno
        End Get
        Set(ByVal Value As String)
            Dim pStorno As String = Trim(Value)

            If Value <> bStorno Then
                bStorno = Value.Trim

                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like most data setters below, ObrabCepnat(True) is called only when the value differs, so
    ''' assigning the same value leaves the object's state as it was.
    ''' </summary>
    Public Property ECD() As String
        Get
            Return bECD
        End Get
        Set(ByVal Value As String)

            ' The value is trimmed before comparing, so a change that only adds spaces is ignored.
            Dim pECD As String = Trim(Value)
            If pECD <> bECD Then
                bECD = pECD
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            ' The comparison uses the raw value but the field stores the trimmed one, so "x "
            ' against a stored "x" still counts as a change.
            If Value <> bOpis Then
                bOpis = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Nar() As Date
        Get
            Return bDatum_Nar
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Nar Then
                bDatum_Nar = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kurs is a multiplier in PopolniNarac and a divisor in KopirajStavkiOdDomNar, and VoRed
    ''' refuses values of 0 or below.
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

    ''' <summary>
    ''' Stored untrimmed. VoRed trims it when checking for blank, and ParamOpst sends "" as DBNull.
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
            Return bRok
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


    Public Property Sifra_Pat() As String
        Get
            Return bSifraPat
        End Get
        Set(ByVal Value As String)
            If Value <> bSifraPat Then
                bSifraPat = Value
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
    ''' Converted through Kurs into MojNarac.Prevoz and added to Toc200 in PopolniNarac.
    ''' </summary>
    Public Property Izn_Prevoz() As Decimal
        Get
            Return bIzn_Prevoz
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bIzn_Prevoz Then
                bIzn_Prevoz = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Usl_Plakanje() As String
        Get
            Return bUsl_Plakanje
        End Get
        Set(ByVal Value As String)
            If Value <> bUsl_Plakanje Then
                bUsl_Plakanje = Value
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

    ' ****** Pokazatel za MatricaDevNarStavki
    Public Property MatDevNarStavki() As DevFraStavki()
        Get
            ' Returns the stored array itself, so changes a caller makes to its elements reach the
            ' items that CistoDodatnoNov will write.
            Return bMatDevFraStav
        End Get

        Set(ByVal Value As DevFraStavki())

            ' Assigning Nothing clears the items only; bStaNarac and MojNarac keep their previous
            ' contents.
            If Value Is Nothing Then
                bMatDevFraStav = Nothing
                Exit Property
            End If

            ' A zero-length input gives UBound -1, so both loops are skipped and bStaNarac becomes
            ' empty.
            Dim UBoundVal As Integer = UBound(Value)
            ' The array is reallocated only when the length differs; otherwise the existing slots
            ' are overwritten in place.
            If bMatDevFraStav Is Nothing OrElse Value.Length <> bMatDevFraStav.Length Then
                ReDim bMatDevFraStav(UBoundVal)
            End If

            Dim ints As Integer
            For ints = 0 To UBoundVal
                bMatDevFraStav(ints) = Value(ints)
            Next

            ' za ova, imam napraveno Public Shared vo StaNaracki
            ReDim bStaNarac(UBoundVal)

            Dim Temp As Integer
            For ints = 0 To UBoundVal
                Temp = ints
                ' Row numbers start at 1, for example three items get STRBr 1, 2 and 3. Both the
                ' document and stock prices take StDenCena, and STPOsnPren copies STPOsn.
                bStaNarac(Temp).STRBr = ints + 1
                bStaNarac(Temp).STSifra_Art = bMatDevFraStav(ints).StSifra_Art
                bStaNarac(Temp).STKolic = bMatDevFraStav(ints).StKolic
                bStaNarac(Temp).STDokCena = bMatDevFraStav(ints).StDenCena
                bStaNarac(Temp).STMagCena = bMatDevFraStav(ints).StDenCena
                bStaNarac(Temp).STPOsn = bMatDevFraStav(ints).StPOsn
                bStaNarac(Temp).STPOsnPren = bMatDevFraStav(ints).StPOsn

                bStaNarac(Temp).STPTar = bMatDevFraStav(ints).StPTar
                bStaNarac(Temp).STUces = bMatDevFraStav(ints).StUces

                bStaNarac(Temp).STUcesOsn = bMatDevFraStav(ints).STUcesOsn
                bStaNarac(Temp).STUcesDod = bMatDevFraStav(ints).STUcesDod
                bStaNarac(Temp).STUcesKol = bMatDevFraStav(ints).STUcesKol

                ' Fixed flags mark the prices as entered without tax, matching the "N" flags
                ' PopolniNarac passes to NajdiSmestiZbirovi.
                bStaNarac(Temp).STDanDokCena = "N"
                bStaNarac(Temp).STDanMagCena = "N"

                bStaNarac(Temp).STCenaIznos = "N"
                bStaNarac(Temp).STImeMat = bMatDevFraStav(ints).STImeMat
                bStaNarac(Temp).STEdMera = ""

                bStaNarac(Temp).STKontrSer = ""
                bStaNarac(Temp).STKolicOdZal = bMatDevFraStav(ints).STKolicOdZal

                ' Novo vo Ozn.Dekl. za Jubilarni
                bStaNarac(Temp).STOzn_Dekl = bMatDevFraStav(ints).StOzn_Dekl
                bStaNarac(Temp).SVoIzjava = bMatDevFraStav(ints).SDaliVoIzjava

                bStaNarac(Temp).STEdmSto = bMatDevFraStav(ints).STEdmSto

                ' Colour and size are passed on only under the same switch that decides whether
                ' they are read and written.
                If TekParam.DaliPelveLin = "D" Then
                    bStaNarac(Temp).STSifBoja = bMatDevFraStav(ints).STSifBoja
                    bStaNarac(Temp).STSifVelic = bMatDevFraStav(ints).STSifVelic
                Else
                    bStaNarac(Temp).STSifBoja = ""
                    bStaNarac(Temp).STSifVelic = ""
                End If
            Next

            ' Called after the conversion so that MojNarac.Stavki and its totals reflect the items
            ' just assigned.
            PopolniNarac()

        End Set

    End Property
    ''' <summary>
    ''' Fixed rounding digits: 2 for item prices and quantities, 0 for the displayed total, 2 for
    ''' internal totals.
    ''' </summary>
    Public ReadOnly Property ZaokrStavkaDok() As Integer
        Get

            ' Za cenite so ddv i kolicinite vo stavki
            Return 2 ' UcetP

        End Get
    End Property
    Public ReadOnly Property ZaokrSumaDok() As Integer
        Get

            ' Za trateleen prikaz
            Return 0 ' UcetP

        End Get
    End Property
    Public ReadOnly Property ZaokrSumaDokInterna() As Integer
        Get

            ' Za cenite (iznos, ddv i so ddv)
            Return 2 ' UcetP

        End Get
    End Property

    ' Novo
    Public ReadOnly Property GranDanok() As Integer
        Get

            Return 15

        End Get
    End Property

    ''' <summary>
    ''' Set only while items are read from the database and cleared by DrugoReset; assigning
    ''' MatDevNarStavki does not recompute it.
    ''' </summary>
    Public ReadOnly Property SoDanok() As Boolean
        Get

            Return bSoDanok

        End Get
    End Property


    ''' <summary>
    ''' Defaults to "I" and is also overwritten by OdrediParamSporedTipNar.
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
    ''' Read-only copies of the type flags filled by OdrediParamSporedTipNar, empty until a type is
    ''' found.
    ''' </summary>
    Public ReadOnly Property DaliDev() As String
        Get
            ' Izvor od TekstualniPrilozi
            Return bDaliDev
        End Get
    End Property
    Public ReadOnly Property Dali_OdZal() As String
        Get

            ' Izvor od TekstualniPrilozi
            Return bDali_OdZal
        End Get

    End Property

    Public ReadOnly Property DevNarID() As Integer
        Get
            Return bDevNarId
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same linked order instance that this object saves and deletes, not a copy.
    ''' </summary>
    Public ReadOnly Property MojaBazaNarac() As BazaNaracki
        Get
            Return MojNarac
        End Get
    End Property

    ''' <summary>
    ''' Copies the items of another header into this one. When PrevzPovekeDok is "P" or "2" the rows
    ''' are appended after the existing ones; otherwise they replace them. Each copied row takes all
    ''' fields from the source row.
    ''' </summary>
    Public Sub KopirajStavkiOdDevNar(ByVal StarNar As BazaDevNar)

        ' With a Nothing source, replace mode clears the items to Nothing, and append mode leaves
        ' the current items untouched.
        If StarNar.MatDevNarStavki Is Nothing Then

            ' Sterej kontrola nema nikakva vrska ova
            If TekParam.PrevzPovekeDok <> "P" AndAlso TekParam.PrevzPovekeDok <> "2" Then
                ' Set to Nothing, not to an empty array; MatDevNarStavki then returns Nothing.
                bMatDevFraStav = Nothing
            Else
                Exit Sub
            End If

        Else
            Dim iStara As DevFraStavki
            Dim iNovo, iUbound, StaraBrst As Integer

            If TekParam.PrevzPovekeDok <> "P" AndAlso _
               TekParam.PrevzPovekeDok <> "2" Then
                ' Replace mode: the array is sized to the source, and filling starts at slot 0.
                ReDim bMatDevFraStav(UBound(StarNar.MatDevNarStavki))
                iNovo = 0
            Else
                ' Append mode: filling starts after the existing rows, and a Nothing array counts
                ' as zero rows.
                If bMatDevFraStav Is Nothing Then
                    iNovo = 0
                Else
                    iNovo = UBound(bMatDevFraStav) + 1
                End If
                ' For example, 2 existing rows and 3 source rows give iNovo 2 and an upper bound
                ' of 4, so 5 slots.
                ReDim Preserve bMatDevFraStav(iNovo + UBound(StarNar.MatDevNarStavki))
            End If

            Dim ints, CoUgstavka As Integer
            Dim DaliNovPredmet As Boolean

            ' iNovo counts the filled rows; after each increment, slot iNovo-1 receives the source
            ' row.
            For ints = 0 To UBound(StarNar.MatDevNarStavki)

                iStara = StarNar.MatDevNarStavki(ints)

                If TekParam.PrevzPovekeDok = "P" OrElse _
                   TekParam.PrevzPovekeDok = "2" Then

                    ' Ne dozvoluva vo tekovniot revizor, da se sobiraat poteklo ucesje na edna stavka
                    CoUgstavka = -1

                    If CoUgstavka < 0 Then
                        iNovo = iNovo + 1
                        CoUgstavka = iNovo
                        DaliNovPredmet = True
                    Else
                        CoUgstavka = CoUgstavka + 1
                        DaliNovPredmet = False
                    End If
                Else
                    iNovo = iNovo + 1
                    CoUgstavka = iNovo
                    DaliNovPredmet = True
                End If

                ' Slot index for this row. Continuing the example above, the source rows land in
                ' slots 2, 3 and 4.
                StaraBrst = CoUgstavka - 1

                ' Fields are copied one by one into the existing slot, so any field not listed
                ' keeps what that slot already held.
                bMatDevFraStav(StaraBrst).StSifra_Art = iStara.StSifra_Art

                ' A new row takes the source quantity; the other branch adds to the quantity
                ' already in the slot.
                If DaliNovPredmet Then
                    bMatDevFraStav(StaraBrst).StKolic = iStara.StKolic

                Else
                    bMatDevFraStav(StaraBrst).StKolic = bMatDevFraStav(StaraBrst).StKolic + iStara.StKolic
                End If
                bMatDevFraStav(StaraBrst).StDevCena = iStara.StDevCena
                bMatDevFraStav(StaraBrst).StUces = iStara.StUces


                bMatDevFraStav(StaraBrst).StCenaIznos = iStara.StCenaIznos
                bMatDevFraStav(StaraBrst).StPTar = iStara.StPTar
                bMatDevFraStav(StaraBrst).StPOsn = iStara.StPOsn
                bMatDevFraStav(StaraBrst).StDenCena = iStara.StDenCena

                bMatDevFraStav(StaraBrst).STImeMat = iStara.STImeMat
                bMatDevFraStav(StaraBrst).STKontrSer = iStara.STKontrSer

                bMatDevFraStav(StaraBrst).StMagCena = iStara.StMagCena
                bMatDevFraStav(StaraBrst).StPaleti = iStara.StPaleti
                bMatDevFraStav(StaraBrst).STKolicOdZal = iStara.STKolicOdZal

                bMatDevFraStav(StaraBrst).STSifBoja = iStara.STSifBoja
                bMatDevFraStav(StaraBrst).STimeBoja = iStara.STimeBoja
                bMatDevFraStav(StaraBrst).STSifVelic = iStara.STSifVelic
                bMatDevFraStav(StaraBrst).StImeVelic = iStara.StImeVelic
                bMatDevFraStav(StaraBrst).SDaliVoIzjava = iStara.SDaliVoIzjava
                bMatDevFraStav(StaraBrst).STEdmSto = iStara.STEdmSto


                bMatDevFraStav(StaraBrst).StImeArt = iStara.StImeArt
                bMatDevFraStav(StaraBrst).StEdMera = iStara.StEdMera
                bMatDevFraStav(StaraBrst).StTezina = iStara.StTezina

                bMatDevFraStav(StaraBrst).StAltKolic = iStara.StAltKolic
                bMatDevFraStav(StaraBrst).StDobav = iStara.StDobav
                bMatDevFraStav(StaraBrst).StImeDobav = iStara.StImeDobav
                bMatDevFraStav(StaraBrst).StOzn_Dekl = iStara.StOzn_Dekl

            Next

            'Ovde isecam gi prasni redovi 
            iUbound = iNovo - 1
            ' Cuts the array to the filled rows: in the example, iNovo 5 gives upper bound 4, and
            ' a zero-row source in replace mode gives an empty array.
            ReDim Preserve bMatDevFraStav(iUbound)

        End If

    End Sub

    ' dodadeno od 26.3.2002
    Public Sub KopirajStavkiOdDomNar(ByVal StarNar As BazaNaracki)

        ' Copies items from a domestic order and converts the prices. Each price is divided by
        ' Kurs, and when the source prices include tax, the tax is divided out. Weight, pallets
        ' and the declaration fields are reset. The append or replace rules are the same as in
        ' KopirajStavkiOdDevNar.
        If StarNar.Stavki Is Nothing Then
            ' With no source items, replace mode sets the array to Nothing, and append mode keeps
            ' the current rows.
            If TekParam.PrevzPovekeDok <> "P" AndAlso TekParam.PrevzPovekeDok <> "2" Then
                bMatDevFraStav = Nothing
            Else
                ' vo nadolzenoto dokumentiranje, ne se pravi nul matrica
                Exit Sub
            End If
        Else
            Dim iStara As StaNaracki
            Dim iNovo, iUbound, StaraBrst As Integer

            ' 20.10.2005
            ' Vo nadolzenoto dokumentiranje, ne se pravi nul matrica
            If TekParam.PrevzPovekeDok <> "P" _
            AndAlso TekParam.PrevzPovekeDok <> "2" Then
                ' Replace mode: the array is sized to the source, and filling starts at slot 0.
                ReDim bMatDevFraStav(UBound(StarNar.Stavki))
                iNovo = 0
            Else
                'Eve go tamu ova e koristeno
                If bMatDevFraStav Is Nothing Then
                    iNovo = 0
                Else
                    iNovo = UBound(bMatDevFraStav) + 1
                End If
                ' Append mode: room for the source rows is added after the existing ones.
                ReDim Preserve bMatDevFraStav(iNovo + UBound(StarNar.Stavki))
            End If

            Dim ints, CoUgstavka As Integer
            Dim DaliNovPredmet As Boolean

            ' Each source row fills the next slot, iNovo-1, just as in the foreign copy.
            For ints = 0 To UBound(StarNar.Stavki)

                iStara = StarNar.Stavki(ints)

                If TekParam.PrevzPovekeDok = "P" OrElse _
                   TekParam.PrevzPovekeDok = "2" Then

                    ' Ne dozvoluva vo tekovniot revizor, da se sobiraat poteklo ucesje na edna stavka
                    CoUgstavka = -1

                    If CoUgstavka < 0 Then
                        iNovo = iNovo + 1
                        CoUgstavka = iNovo
                        DaliNovPredmet = True
                    Else
                        CoUgstavka = CoUgstavka + 1
                        DaliNovPredmet = False
                    End If
                Else
                    iNovo = iNovo + 1
                    CoUgstavka = iNovo
                    DaliNovPredmet = True
                End If

                ' The slot index comes from the filled-row counter, so appended rows follow the
                ' existing ones in order.
                StaraBrst = CoUgstavka - 1

                bMatDevFraStav(StaraBrst).StSifra_Art = iStara.STSifra_Art

                If DaliNovPredmet Then
                    bMatDevFraStav(StaraBrst).StKolic = iStara.STKolic

                Else
                    bMatDevFraStav(StaraBrst).StKolic = bMatDevFraStav(StaraBrst).StKolic + iStara.STKolic
                End If
                ' Konverzija na deviznata

                ' Od domasno vo deviza
                ' dokCena/kurs = devcena
                bMatDevFraStav(StaraBrst).StImeArt = iStara.STImeArt
                bMatDevFraStav(StaraBrst).StEdMera = iStara.STEdMera


                ' AKO KURSOT NE E POZITIVEN, cenata ostanuva ista
                If bKurs > 0 Then
                    ' For example, a price of 123 with Kurs 61.5 gives 2.000000. With Kurs 0 or
                    ' below, the price is copied unchanged.
                    bMatDevFraStav(StaraBrst).StDevCena = Math.Round(iStara.STDokCena / bKurs, 6)
                Else
                    bMatDevFraStav(StaraBrst).StDevCena = iStara.STDokCena
                End If

                ' With tax-inclusive prices ("D") and StPOsn 18, the value 2 becomes 2/1.18 =
                ' 1.694915 after rounding to 6 places, and StDenCena becomes 123/1.18, left
                ' unrounded.
                If StarNar.DanDokCena = "D" Then
                    ' denCena = dokCena / (1+ddv)

                    bMatDevFraStav(StaraBrst).StDevCena = Math.Round(bMatDevFraStav(StaraBrst).StDevCena / (1 + iStara.STPOsn / 100), 6)
                    ' StDenCena is taken from the domestic price, not from the converted one, and
                    ' so stays in the source's units.
                    bMatDevFraStav(StaraBrst).StDenCena = iStara.STDokCena / (1 + iStara.STPOsn / 100)
                Else
                    bMatDevFraStav(StaraBrst).StDenCena = iStara.STDokCena
                End If

                ' The stock price always equals the tax-free domestic price computed above.
                bMatDevFraStav(StaraBrst).StMagCena = bMatDevFraStav(StaraBrst).StDenCena

                ' Novo 04103 e daliDDV
                bMatDevFraStav(StaraBrst).StPOsn = iStara.STPOsn
                bMatDevFraStav(StaraBrst).StPTar = iStara.STPTar

                bMatDevFraStav(StaraBrst).StUces = iStara.STUces
                bMatDevFraStav(StaraBrst).StCenaIznos = "N"
                bMatDevFraStav(StaraBrst).STImeMat = iStara.STImeMat
                ' VB names are case-insensitive, so this assigns the same member as StEdMera
                ' above, and the unit copied earlier ends up empty.
                bMatDevFraStav(StaraBrst).STEdMera = ""


                ' Novo
                bMatDevFraStav(StaraBrst).STKontrSer = iStara.STKontrSer
                bMatDevFraStav(StaraBrst).STKolicOdZal = iStara.STKolicOdZal


                ' Weight and pallets are zeroed and the colour and size names are blanked, while
                ' the colour and size codes are still copied.
                bMatDevFraStav(StaraBrst).StTezina = 0
                bMatDevFraStav(StaraBrst).StPaleti = 0

                bMatDevFraStav(StaraBrst).STSifBoja = iStara.STSifBoja
                bMatDevFraStav(StaraBrst).STimeBoja = ""

                bMatDevFraStav(StaraBrst).STSifVelic = iStara.STSifVelic
                bMatDevFraStav(StaraBrst).StImeVelic = ""

                bMatDevFraStav(StaraBrst).StOzn_Dekl = "" ' Novo za JUBILARNI
                bMatDevFraStav(StaraBrst).SDaliVoIzjava = "" ' Vo Izjava Letac
                ' A single space trims to "", so CistoDodatnoNov leaves @EdmSto out for these
                ' rows.
                bMatDevFraStav(StaraBrst).STEdmSto = " " ' Ed. mera za Stopanstvo

            Next

            'Ovde isecam gi prasni redovi (ne se zad, tuku posle ispravkite)
            iUbound = iNovo - 1
            ' Cuts the array to the rows actually filled, iNovo in all.
            ReDim Preserve bMatDevFraStav(iUbound)

        End If

    End Sub


    ''' <summary>
    ''' The getter reads MojNarac's value, while the setter compares against bDat_OCek and then
    ''' writes both. The two agree as long as MojNarac is not changed elsewhere.
    ''' </summary>
    Public Property Dat_Ocek() As Date
        Get
            Return MojNarac.Dat_Ocek
        End Get

        Set(ByVal Value As Date)
            ' A change is forwarded to MojNarac straight away, without waiting for PopolniNarac.
            If Value <> bDat_OCek Then
                bDat_OCek = Value
                ObrabCepnat(True)
                MojNarac.Dat_Ocek = bDat_OCek
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same scheme as Dat_Ocek: read from MojNarac, compared against and stored in bDat_Ocek_Dali,
    ''' then forwarded.
    ''' </summary>
    Public Property Dat_Ocek_Dali() As Boolean
        Get
            Return MojNarac.Dat_Ocek_Dali
        End Get

        Set(ByVal Value As Boolean)
            If Value <> bDat_Ocek_Dali Then
                bDat_Ocek_Dali = Value
                ObrabCepnat(True)
                MojNarac.Dat_Ocek_Dali = bDat_Ocek_Dali
            End If
        End Set
    End Property

    ' 12032007 Za nova def.OptionF3
    Public Property DefF3() As String
        Get
            ' Defaults to "P" and is overwritten from the type record's def3Kade. Unlike the other
            ' setters, its setter does not call ObrabCepnat.
            Return bDefF3
        End Get
        Set(ByVal Value As String)
            If Value <> bDefF3 Then
                bDefF3 = Value

            End If
        End Set
    End Property

#End Region

End Class
