' Writes and removes the extra rows that belong to a document, and reloads its line items, all
' through stored procedures. The save and delete steps receive the caller's SqlCommand and reuse
' it, clearing its parameters before each call, so they run on that command's connection and,
' where set, its transaction. DodatnoNov and DodatnoNovParal chain the save steps behind
' CistoDodatnoNov, DodatnoIzm and DodatnoIzmParal reuse those chains unchanged, and every delete
' override goes through DodBrs. In this file GGreska and the Boolean results mean success when
' True, so a False at one gated step skips the gated steps after it. Which steps run depends on
' TekParam settings and the document's b-prefixed fields.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Imports WTrgP.Funkcii

Partial Public Class BazaDokr
    Inherits BazaOpstObj

    Private Function ZacuvajNedost(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        If bNemaStavr Is Nothing Then Return True
        If bOdNarId <= 0 Then Return True
        With MojCmd
            For i = 0 To UBound(bNemaStavr)
                .CommandText = "sp_ZacuvajStaNeReal"
                ' The parameter list is rebuilt on every pass because one command object serves
                ' all rows; values from the previous row must not carry over into the next call.
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bDokrId))
                .Parameters.Add(New SqlClient.SqlParameter("@NarId", bOdNarId))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bNemaStavr(i).STSifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic_Nar", bNemaStavr(i).STNarac))
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic_Real", bNemaStavr(i).STIsporac))
                .Parameters.Add(New SqlClient.SqlParameter("@Opis", bNemaStavr(i).STImeMat))
                .Parameters.Add(New SqlClient.SqlParameter("@AktNeakt", bNemaStavr(i).STAktNeakt))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Runs only when bOdZatvNarStav is exactly "D"; any other value, including an empty one, is
    ''' treated as success. Its result is whatever UnvNarVoDokr.FormNarOdStavki returns, and that
    ''' call is handed the command's transaction, the closed order's key and date, the current
    ''' Stavki and DokrID.
    ''' </summary>
    Private Function ZacuvajZatvNarStav(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim GGreska As Boolean = False
        If bOdZatvNarStav <> "D" Then Return True

        GGreska = UnvNarVoDokr.FormNarOdStavki(MojCmd.Transaction, bZatvNarStav.MojNarSamoKluc, bZatvNarStav.DatumNar, Stavki, DokrID)

        Return GGreska
    End Function

    Private Function ZacuvajAmbStavki(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim i As Integer
        If bKatAmbStavki Is Nothing Then Return True
        With MojCmd
            For i = 0 To UBound(bKatAmbStavki)
                .CommandText = "sp_ZacuvajStaAmbal"
                .Parameters.Clear()
                ' A parallel copy stores its packaging under the primary document bPrimaDokrId,
                ' the document itself under bDokrId; BrisiImaseAmb uses the same choice when
                ' deleting.
                If ParalDok Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bPrimaDokrId))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bDokrId))
                End If
                ' An empty package code is stored as SQL NULL rather than as an empty string.
                If bKatAmbStavki(i).STSifra_Amb = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb", bKatAmbStavki(i).STSifra_Amb))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GAmb", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic", bKatAmbStavki(i).STKolic))
                .Parameters.Add(New SqlClient.SqlParameter("@So_GAmb", bKatAmbStavki(i).STSoGamb))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Records, for each line linked to an order, how much of that order this document fulfils.
    ''' Outside the MZT mask the step runs only when AzStaNaracReal is "D"; under MZT it runs
    ''' whenever bStavr exists.
    ''' </summary>
    Private Function ZacuvajStaNaracReal(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        If bStavr Is Nothing Then Return True
        If TekParam.PosebniMaski <> PosebniMaskiMozni.MZT Then
            If TekParam.AzStaNaracReal <> "D" Then Return True
        End If
        ' This method only ever sets bTrebaRealNar to True, and only for a document loaded from
        ' the database outside MZT; it never resets it to False.
        If TekParam.PosebniMaski <> PosebniMaskiMozni.MZT Then
            If SostObj = SostDataObj.DefiniranOdBaza Then bTrebaRealNar = True
        End If
        With MojCmd
            .CommandText = "sp_ZacuvajStaNaracReal"
            For i = 0 To UBound(bStavr)
                ' Lines without an order link are skipped. Otherwise the link text becomes the
                ' integer @NarId: STNarVrska "" is skipped, while "57" is sent as order id 57.
                If bStavr(i).STNarVrska Is Nothing OrElse bStavr(i).STNarVrska = "" Then Continue For
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarId", Konv.ObjVoInt(bStavr(i).STNarVrska)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bStavr(i).STSifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bDokrId))
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic", bStavr(i).STKolic))
                ' The back-order quantity is always 0, the description and mark are empty strings,
                ' and the fulfilment date is the document date bDatum_Dok.
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic_BO", Convert.ToDecimal(0)))
                ' With bTrebaRealNar True every row gets the document's own bRealDok as order
                ' code; otherwise each row keeps the order code stored on its line.
                If bTrebaRealNar Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", bRealDok))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", bStavr(i).STNarSifra_Nar))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Real", bDatum_Dok))
                .Parameters.Add(New SqlClient.SqlParameter("@Opis_Real", ""))
                .Parameters.Add(New SqlClient.SqlParameter("@Ozn_Real", ""))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function
    ''' <summary>
    ''' Writes one split row per element of bDokRasprStavki for this document, with the division,
    ''' cost centre, quantity and BrMarkica values.
    ''' </summary>
    Private Function ZacuvajDokRasprStavki(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        If bDokRasprStavki Is Nothing Then Return True
        With MojCmd
            For i = 0 To UBound(bDokRasprStavki)
                .CommandText = "sp_ZacivajDokRaspr"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bDokrId))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", bDokRasprStavki(i).Sifra_Div))
                ' An empty cost centre or BrMarkica is sent as SQL NULL. IIf evaluates both
                ' branches, which is harmless here because both are plain field reads.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", IIf(bDokRasprStavki(i).Sifra_TrosM = "", DBNull.Value, bDokRasprStavki(i).Sifra_TrosM)))
                .Parameters.Add(New SqlClient.SqlParameter("@Kolicina", bDokRasprStavki(i).Kolicina))
                .Parameters.Add(New SqlClient.SqlParameter("@BrMarkica", IIf(bDokRasprStavki(i).BrMarkica = "", DBNull.Value, bDokRasprStavki(i).BrMarkica)))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function
    ''' <summary>
    ''' Save path for a parallel copy. Missing-quantity rows are written only when ParalDok is
    ''' False. The missing-quantity and packaging results do not change GGreska, so only
    ''' CistoDodatnoNov, the warehouse lines, serial numbers and the final style step can turn it
    ''' False.
    ''' </summary>
    Protected Overrides Function DodatnoNovParal(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim GGreska As Boolean = False
        GGreska = CistoDodatnoNov(MojCmd, ParalDok)
        If GGreska Then
            If Not ParalDok Then
                ZacuvajNedost(MojCmd)
            End If
        End If
        If GGreska Then ZacuvajAmbStavki(MojCmd, ParalDok)

        ' Warehouse lines go to the primary document bPrimaDokrId under recipient bSifra_prim with
        ' direction "V", and only when both bAzMagStavr and MagStPrenPrima are "D".
        If GGreska AndAlso bAzMagStavr = "D" AndAlso TekParam.MagStPrenPrima = "D" Then
            GGreska = BazaMagStavr.UnvZacuvajMagStavr(MojCmd, bPrimaDokrId, bSifra_prim, "V", bMagStavr, LotoviEvid, bZnak)
        End If

        If GGreska AndAlso TekParam.SoRandBrStavr = "D" Then GGreska = ZacuvajBrStavr(MojCmd, ParalDok)

        ' With DaliStil "D", a parallel document whose bSifra_Za is "3" also gets warehouse lines
        ' built from its line items, linking bDokrId to bPrimaDokrId. Because this runs last, it
        ' needs every earlier gated step to have succeeded.
        If TekParam.DaliStil = "D" Then
            If GGreska Then
                If ParalDok AndAlso bSifra_Za = "3" Then 'KM
                    GGreska = BazaMagStavr.UnvZacuvajMagStavrOdStavr(MojCmd, bDokrId, bPrimaDokrId, bSifra_prim, bSifra_dok, bBroj_dok, bSifra_oe)
                End If
            End If
        End If

        Return GGreska
    End Function

    Private Function ZacuvajAkciiProd(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        If bStavAkciiProd Is Nothing Then Return True
        'Ova ne se zacUvuva vo MagStavr, zatoa sto tamu im mora so Dokr.Kolic, a ne vo dokr_raspr, a tuka Kolic po staza e drug
        If bVlIzl <> "I" OrElse bSifra_Za <> "1" Then Return True
        With MojCmd
            For i = 0 To UBound(bStavAkciiProd)
                .CommandText = "sp_ZacuvajAkciiProd"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bDokrId))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Paket", bStavAkciiProd(i).Sifra_Art))
                ' The quantity carries the document's sign: with bZnak = -1, a package quantity of
                ' 3 is stored as -3.
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic", bZnak * bStavAkciiProd(i).Kolic))
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Writes one sp_ZacuvajBrStavrArt call per article and serial number pair in bBrStavr.
    ''' </summary>
    Private Function ZacuvajBrStavr(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim i As Integer
        If bBrStavr Is Nothing Then Return True
        With MojCmd
            For i = 0 To UBound(bBrStavr)
                .CommandText = "sp_ZacuvajBrStavrArt"
                .Parameters.Clear()
                ' As with packaging, a parallel copy attaches its serial numbers to bPrimaDokrId
                ' and the document itself to bDokrId.
                If ParalDok Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bPrimaDokrId))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bDokrId))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bBrStavr(i).Sifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@SeriskiBr", bBrStavr(i).SeriskiBr))
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim GGreska As Boolean = False

        ' This is the fixed save order. The results of the missing-line, packaging and
        ' fulfilment steps are not folded into GGreska. From ZacuvajKPromet onward, each step
        ' runs only if everything before it succeeded.
        GGreska = CistoDodatnoNov(MojCmd, False)
        If GGreska Then
            ZacuvajNedost(MojCmd)
            ZacuvajAmbStavki(MojCmd, False)
            GGreska = ZacuvajZatvNarStav(MojCmd)
            ZacuvajStaNaracReal(MojCmd)
            ' GGreska holds the closed-order result here, and ZacuvajKPromet runs only if it succeeded.
            GGreska = GGreska AndAlso ZacuvajKPromet(MojCmd)

            ' Splits are saved only when Zemjod is "D", the same flag that gates their reload in
            ' PodigniDokRaspr and their removal in DodBrs.
            If GGreska And TekParam.Zemjod = "D" Then GGreska = ZacuvajDokRasprStavki(MojCmd)

            ' For the document itself, warehouse lines use bDokrId, bSifra_oe and the document's
            ' own direction bVlIzl. The parallel path instead uses the primary document and "V".
            If GGreska AndAlso bAzMagStavr = "D" Then
                GGreska = BazaMagStavr.UnvZacuvajMagStavr(MojCmd, bDokrId, bSifra_oe, bVlIzl, bMagStavr, LotoviEvid, bZnak)
            End If
            If GGreska AndAlso TekParam.SoRandBrStavr = "D" Then GGreska = ZacuvajBrStavr(MojCmd, False)
            ' AkciiProdTab is tested as a Boolean, unlike the "D"-text flags used for the other
            ' steps.
            If GGreska AndAlso TekParam.AkciiProdTab Then GGreska = ZacuvajAkciiProd(MojCmd) 'samo za paketi akcii
        End If

        Return GGreska
    End Function

    ''' <summary>
    ''' Removes the dependent rows first and the line items last, through sp_BrisiStavr_Site. Only
    ''' that final call decides the result: it returns True only when the procedure's return value
    ''' is 0. Serial numbers are cleared whenever bImaseSB is set or serial mode is on, so they are
    ''' removed even if bImaseSB is False.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim VratVr As Integer
        Dim GGreska As Boolean = False

        If bImaseSB OrElse TekParam.SoRandBrStavr = "D" Then BrisiImaseSB(MojCmd, ParalDok)
        If bImaseAmb Then BrisiImaseAmb(MojCmd, ParalDok)
        If bImaseAP Then BrisiImaseAkcPak(MojCmd)
        If bImaseDokRaspr AndAlso TekParam.Zemjod = "D" Then BrisiDokRaspr(MojCmd)

        ' Closed-order links are removed only for the document itself, and only when a positive
        ' closed-order id is recorded.
        If bNarIdZatv > 0 AndAlso Not ParalDok Then
            UnvNarVoDokr.BrisiNarZatv(MojCmd.Transaction, bNarIdZatv)
        End If

        ' Fulfilment rows are removed by bDokrId on every delete, with no flag check.
        BrisiStaNaracReal(MojCmd)
        If bAzMagStavr = "D" Then
            BazaMagStavr.UnvBrisiMagStavr(MojCmd, bDokrId) 'vo Paketi se sekogas primarniot moze da ima magstavr
            ' A parallel copy with MagStPrenPrima "D" also loses the primary document's warehouse
            ' lines, which is where DodatnoNovParal writes them.
            If ParalDok AndAlso TekParam.MagStPrenPrima = "D" Then
                BazaMagStavr.UnvBrisiMagStavr(MojCmd, bPrimaDokrId)
            End If
        End If

        Try
            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_BrisiStavr_Site"
                ' The key is built with bOrigSifra_prim rather than bSifra_prim as the recipient.
                ParamKluc(MojCmd, ParalDok, True)
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                ' Only a return value of 0 gives True; any other value, or an exception caught
                ' below, leaves GGreska False.
                VratVr = Convert.ToInt32(.Parameters("@Greska").Value)
                If VratVr = 0 Then GGreska = True Else GGreska = False
            End With
        Catch ex As Exception
        End Try
        Return GGreska
    End Function

    'ENTER:
    'MojCmd : sqlcomand na transakcija
    Protected Function BrisiNereal(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim VratVr As Integer
        Dim GGreska As Boolean = False
        ' When bRealBroj converts to zero or less, nothing is deleted and True is returned.
        ' Otherwise the missing-quantity rows of bDokrId are removed, and success depends on a
        ' return value of 0.
        If Konv.TxtVoInt(bRealBroj) <= 0 Then Return True

        Try
            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_BrisiStaNeReal_PoDokrId"
                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bDokrId))

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                VratVr = Convert.ToInt32(.Parameters("@Greska").Value)
                If VratVr = 0 Then GGreska = True Else GGreska = False
            End With
        Catch ex As Exception
        End Try

        Return GGreska
    End Function

    ''' <summary>
    ''' Deletes every fulfilment row of bDokrId and maps the procedure's return value to a Boolean
    ''' the same way DodBrs does, so an exception also yields False.
    ''' </summary>
    Protected Function BrisiStaNaracReal(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim VratVr As Integer
        Dim GGreska As Boolean = False

        Try
            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_BrisiStaNaracReal_PoDokrId"
                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bDokrId))

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                VratVr = Convert.ToInt32(.Parameters("@Greska").Value)
                If VratVr = 0 Then GGreska = True Else GGreska = False
            End With
        Catch ex As Exception
        End Try

        Return GGreska
    End Function

    ''' <summary>
    ''' Removes the promotional package rows of bDokrId. It takes no ParalDok, so it always targets
    ''' the document itself.
    ''' </summary>
    Protected Function BrisiImaseAkcPak(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim VratVr As Integer
        Dim GGreska As Boolean = False

        Try
            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_BrisiAkciiProd"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", bDokrId))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                VratVr = Convert.ToInt32(.Parameters("@Greska").Value)
                If VratVr = 0 Then GGreska = True Else GGreska = False
            End With
        Catch ex As Exception
        End Try

        Return GGreska
    End Function

    ''' <summary>
    ''' Unlike ZacuvajBrStavr, which writes by document id, this delete identifies the document by
    ''' the key ParamKluc builds with the original recipient.
    ''' </summary>
    Protected Function BrisiImaseSB(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim VratVr As Integer
        Dim GGreska As Boolean = False

        Try
            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_BrisiBrStavr"
                ParamKluc(MojCmd, ParalDok, True)
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                VratVr = Convert.ToInt32(.Parameters("@Greska").Value)
                If VratVr = 0 Then GGreska = True Else GGreska = False
            End With
        Catch ex As Exception
        End Try

        Return GGreska
    End Function

    ''' <summary>
    ''' Chooses the document id exactly as ZacuvajAmbStavki does, so the rows written for a parallel
    ''' copy are the ones removed here.
    ''' </summary>
    Protected Function BrisiImaseAmb(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim VratVr As Integer
        Dim GGreska As Boolean = False

        Try
            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_BrisiStaAmbal"
                If ParalDok Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bPrimaDokrId))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bDokrId))
                End If

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                VratVr = Convert.ToInt32(.Parameters("@Greska").Value)
                If VratVr = 0 Then GGreska = True Else GGreska = False
            End With
        Catch ex As Exception
        End Try

        Return GGreska
    End Function

    ''' <summary>
    ''' Removes the split rows of bDokrId, with the same return-value check as the other deletes.
    ''' </summary>
    Protected Function BrisiDokRaspr(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim VratVr As Integer
        Dim GGreska As Boolean = False

        Try
            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_BrisiDokRaspr"
                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", bDokrId))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                VratVr = Convert.ToInt32(.Parameters("@Greska").Value)
                If VratVr = 0 Then GGreska = True Else GGreska = False
            End With
        Catch ex As Exception
        End Try

        Return GGreska
    End Function

    Protected Overrides Function StaroDodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False)
    End Function

    Protected Overrides Function StaroDodatnoBrisiParal(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Return DodBrs(MojCmd, ParalDok)
    End Function

    ''' <summary>
    ''' Saving a change reruns the full new-document chain and removes nothing by itself.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodatnoNov(MojCmd)
    End Function

    Protected Overrides Function DodatnoIzmParal(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Return DodatnoNovParal(MojCmd, ParalDok)
    End Function

    ''' <summary>
    ''' Besides DodBrs this also clears missing-quantity rows through BrisiNereal, but only the
    ''' DodBrs result is returned.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim GGreska As Boolean = False
        GGreska = DodBrs(MojCmd, False)
        BrisiNereal(MojCmd)
        Return GGreska
    End Function

    Protected Overrides Function DodatnoBrisiParal(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Return DodBrs(MojCmd, ParalDok)
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand, ByVal DaliParal As Boolean, ByVal ZemiOrigPrima As Boolean)
        Dim VistSifra_prim As String

        If ZemiOrigPrima Then
            VistSifra_prim = bOrigSifra_prim
        Else
            VistSifra_prim = bSifra_prim
        End If

        With MojCmd
            If DaliParal Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(VistSifra_prim)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_dok", Convert.ToInt16(bSifra_dok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(bBroj_dok)))
            If DaliParal Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Convert.ToInt16(bSifra_oe)))
            Else
                ' For the document itself, a blank recipient or blank bImaDodatna is sent as SQL
                ' NULL. Convert.ToInt16 throws for non-numeric text or values outside -32768 to
                ' 32767.
                If Trim(VistSifra_prim) = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Convert.ToInt16(VistSifra_prim)))
                End If
            End If
            If DaliParal Then
                .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", "P"))
            Else
                If bImaDodatna.Trim = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", bImaDodatna))
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds the same non-parallel key from the p-prefixed fields. Its empty checks compare with
    ''' "" without trimming.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(pSifra_oe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_dok", Convert.ToInt16(pSifra_dok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(pBroj_dok)))
            If pSifra_prim = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Convert.ToInt16(pSifra_prim)))
            End If
            If pImaDodatna = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", pImaDodatna))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Loads the document's lines through a data reader handed to DodeliStavkiOdReader. Only after
    ''' that succeeds does it load packaging, serial numbers, promotional packages and splits, each
    ''' gated by the same setting its save step uses. A non-positive bDokrId stops at once with a
    ''' message.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        'se koristi samo kaj povikana moza Stavr  grid da se napolni
        Dim MojCmd As New SqlClient.SqlCommand
        Dim objRead As SqlDataReader = Nothing
        Dim GGreska As Boolean

        Try
            If bDokrId <= 0 Then
                MsgBox("Greska -- bDokrId")
                Return
            End If
            ' The command is created here on cnTek and is given no transaction, unlike the save
            ' and delete steps, which reuse the caller's command.
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                ' The procedure is chosen by the DaliPelveLin setting. The key is built from the
                ' current recipient, not the original one.
                If TekParam.DaliPelveLin = "D" Then
                    .CommandText = "sp_StavkiPoDok_Mag"
                Else
                    .CommandText = "SP_StavkiPoDok"
                End If
                .Parameters.Clear()
                ParamKluc(MojCmd, False, False)
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                objRead = .ExecuteReader
                DodeliStavkiOdReader(objRead)
                ' The reader must be closed before @Greska is read, because ADO.NET fills a stored
                ' procedure's return value only after its reader is closed.
                objRead.Close()
                ' Exit Sub here skips the follow-up loads, since GGreska has not yet been set to
                ' True.
                If Convert.ToInt32(.Parameters("@Greska").Value) <> 0 Then
                    MsgBox("Greska - Podigni STAVR")
                    Exit Sub
                End If
            End With

            GGreska = True

        Catch ex As Exception
            ' On an exception the message is shown, the reader is closed if still open, and
            ' GGreska stays False, so none of the follow-up loads run.
            GGreska = False
            MessageBox.Show(ex.GetBaseException().ToString & " " & ex.Message)
            If Not objRead Is Nothing Then
                If Not objRead.IsClosed Then objRead.Close()
            End If
        End Try

        If GGreska AndAlso TekParam.DaliAmbVoArt = "D" Then PodigniAmb(cnTek)
        If GGreska AndAlso TekParam.SoRandBrStavr = "D" Then PodigniBrStavr(cnTek)
        If GGreska AndAlso TekParam.AkciiProdTab Then PodigniAkciiProd(cnTek)
        If GGreska AndAlso TekParam.Zemjod = "D" Then PodigniDokRaspr(cnTek)
    End Sub

End Class
