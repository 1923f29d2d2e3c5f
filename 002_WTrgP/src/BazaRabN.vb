' Holds one work order in memory and moves it to and from SQL Server through stored procedures. A
' key made of an org unit code and an order number, or the numeric RabNalID, selects the header
' row. Three child lists are loaded and saved with the header: plain lines, colour/size lines and
' worker-hour rows. Setting the key properties reloads the order, while the other setters report
' each real change through ObrabCepnat. Saving an edit deletes the stored child rows and then
' inserts them again from the arrays, and each new line gets its SRNID back so colour/size rows
' can be linked to it by article code. For order types A, B and C, extra steps write or remove
' linked cost, receipt/issue and invoice documents through BazaDokRabNal and read values back from
' them, with TekParam flags choosing which branches run.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient


''' <summary>
''' Work order data object built on BazaOpstObj. It supplies the key handling, command parameters,
''' reader mapping and child-row persistence that the inherited load/save/delete flow calls through
''' its overrides.
''' </summary>
Public Class BazaRabN
    Inherits BazaOpstObj

#Region "Eventi"

        ''' <summary>
        ''' Raised by SrediBroj, and only when a non-empty order number is being cleared, so
        ''' listeners can empty any field that shows the number.
        ''' </summary>
        Public Event SmenetBroj()
        ''' <summary>
        ''' Raised after each load started by this class (the Podigni overload and SebePodigni),
        ''' whether or not the load succeeded.
        ''' </summary>
        Public Event DodeliOdObj()

#End Region

#Region "Private belezitelki"

        ''' <summary>
        ''' First half of the key. It must hold text that Convert.ToInt16 accepts before ParamKluc
        ''' runs. SmestiKluc and the Sifra_OeTros setter change it.
        ''' </summary>
        Private bSifraOeTros As String
        Private bSifraOeProiz As String
        ''' <summary>
        ''' Second half of the key, kept as text. ParamKluc converts it with Convert.ToInt32, and
        ''' after an insert SmestiID overwrites it with the number the procedure returned.
        ''' </summary>
        Private bBrojRabN As String
        Private bSifraOePolu As String
        ''' <summary>
        ''' Surrogate ID of the header. Every child-row procedure and the delete procedure identify
        ''' the order by this value alone, through ParamKlucID.
        ''' </summary>
        Private bRabNalID As Integer
        Private bOpis As String
        Private bZabel As String
        Private bDatum_Otv As Date
        Private bDatum_Zatv As Date
        ''' <summary>
        ''' Flag holding "N" or "D". On save, "N" sends a null close date, and on load a null close
        ''' date sets it back to "N", so the flag and the stored date stay in step.
        ''' </summary>
        Private bDaliZatvoren As String
        Private bDatOcekZatv As Date
        Private bDatPocServ As Date
        Private bDatIzdav As Date
        ''' <summary>
        ''' A value of 0 means no choice, and ParamOpst sends it to the database as null.
        ''' </summary>
        Private bSemaFix As Integer
        Private bSemaSurovGotov As String
        Private bAltBrojRN As String
        Private bDogovor As String
        Private bSifra_Kup As String
        Private bSifra_Prj As String
        Private bDatum_Dog As Date
        Private bDatum_Rok As Date
        Private bSifArtSur As String
        Private bLot As String
        Private bLotOdBrojRabNal As Boolean
        Private bDatum_Poc_Proiz As Date
        Private bDatum_Kr_Proiz As Date
        Private bStat_RabNal As String
        Private bOpis_RabN As String
        Private bKolic_Energ_Aktuel As Decimal
        Private bKolic_Energ_Alt_Aktuel As Decimal
        Private bKolic_Skart_Aktuel As Decimal
        Private bPotros_EdVreme As Decimal
        Private bProc_Skart_Plan As Decimal
        Private bSifra_Rab As String
        Private bSifra_Rab_2 As String
        Private bGarancija As String
        Private bPonudaBr As String
        Private bImeKlient As String
        Private bSifArt As String
        Private bKontrSer As String
        Private bZaNaplata As Decimal
        Private bProcRabat As Decimal
        Private bImaDDV As String
        Private bFixTrosoci As Decimal
        Private bPomKm As Integer
        Private bTipOperacija As String
        Private bAltSerBr1 As String
        Private bAltSerBr2 As String
        Private bTip_RabNal As String
        ''' <summary>
        ''' Key given to the Podigni overload. It is kept apart from the real key fields and read
        ''' only by ParamKluc_OdParam, so a failed lookup does not overwrite the key already held.
        ''' </summary>
        Private pSifra_oe As String
        Private pBrojRabN As String
        ''' <summary>
        ''' Order lines. DrugoReset and the reader loaders leave this as an empty array, not
        ''' Nothing, so UBound returns -1 and the save loops run zero times.
        ''' </summary>
        Private bRabNStavki() As RabNStavki
        ''' <summary>
        ''' Colour/size lines, saved only when TekParam.DaliPelveLin is "D". Each row is linked to
        ''' an order line through SRNID, which is looked up by article code at save time.
        ''' </summary>
        Private bRabNalStavPelveLin() As RabNalStavPelveLin
        ''' <summary>
        ''' Worker-hour rows, read and written only when TekParam.Zemjod is "D".
        ''' </summary>
        Private bRabCasoviStavki() As RabCasoviSt
        ''' <summary>
        ''' Document lines for the cost document. ZemiTrosServis loads them and ZacuvajTros writes
        ''' them back; DrugoReset clears them.
        ''' </summary>
        Private bStavkiStavr() As Stavr
        Private bTekstPosle As String
        ''' <summary>
        ''' Optional upper limit sent to sp_DajSledenBrRabNal. A value of 0 or less is sent as null.
        ''' </summary>
        Private bDoBrojSleden As Integer = 0
        Private bSifra_Kor As String
        Private bRNPole1 As String
        Private bRNPole2 As String
        Private bRNPole3 As String
        Private bRNPole4 As String
        Private bRNPole5 As String
        Private bRNPole6 As String
        Private bRNPole7 As String
        Private bRNPole8 As String
        Private bRNPole9 As String
        Private bRNPole10 As String
        Private bRNStikl1 As String
        Private bRNStikl2 As String
        Private bRNStikl3 As String
        Private bRNStikl4 As String
        Private bRNStikl5 As String
        Private bRNStikl6 As String
        Private bRNStikl7 As String
        Private bRNStikl8 As String
        Private bRNStikl9 As String
        Private bRNStikl10 As String
        ''' <summary>
        ''' Copied from the org unit record when Sifra_OeTros changes. DrugoReset does not clear it.
        ''' </summary>
        Private bAltKolicDali As String
        Private bSifra_PProces As String
        ''' <summary>
        ''' Warehouse org code taken from the BazaOrgEd record of the cost org unit; it is 0 when
        ''' that record does not load.
        ''' </summary>
        Private bSifra_Oe_Whm_Tros As Integer
        Private bSifra_Oe_Whm_Proiz As Integer
        ''' <summary>
        ''' Cost document type found by ZemiTrosServis. When it is greater than zero, ZacuvajTros
        ''' uses it instead of the proiz_tipd_trosok parameter.
        ''' </summary>
        Private wSifraDokTros_OdMaska As Integer = 0
        Private bSifra_Linija As String
        Private bPlanBrivalinLinija As Decimal

#End Region

#Region "Smestuvanje i Obrabotka na kluc"

        ''' <summary>
        ''' Fixed internal name of this object type, returned to the base class.
        ''' </summary>
        Public Overrides Function InternoIme() As String
            Return "RabN"
        End Function

        ''' <summary>
        ''' Clears both parts of the key. The base class decides when this runs.
        ''' </summary>
        Protected Overrides Sub KlucReset()
            bSifraOeTros = ""
            bBrojRabN = ""
        End Sub

        ''' <summary>
        ''' Stores only the org unit part of the key and leaves the order number as it was.
        ''' </summary>
        Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
            bSifraOeTros = Sifra
        End Sub

#End Region

#Region "Smestuvanje, Podigni, Zacuvaj, Izbrisi"

        ''' <summary>
        ''' Puts every non-key field back to its default. Dates become today, except the expected
        ''' close date and the deadline, which become today plus two days (day D gives D+2). The
        ''' close flag becomes "N" and the raw/finished marker becomes "G". The child lists become
        ''' empty arrays.
        ''' </summary>
        Public Overrides Sub DrugoReset()
            bRabNalID = 0
            bOpis = ""
            bDatum_Otv = Today.Date
            bDatum_Zatv = Today.Date
            bDaliZatvoren = "N"
            ' DateAdd with DateInterval.Day moves over month and year ends, so the last day of a
            ' month plus 2 gives the second day of the next month.
            bDatOcekZatv = DateAdd(DateInterval.Day, 2, Today.Date)
            bZabel = ""
            bAltBrojRN = ""
            bDogovor = ""
            bSifra_Kup = ""
            bDatum_Dog = Today.Date
            bDatum_Rok = DateAdd(DateInterval.Day, 2, Today.Date)
            bSifra_Prj = ""
            bDatum_Poc_Proiz = Today.Date
            bDatum_Kr_Proiz = Today.Date
            bDatPocServ = Today.Date
            bDatIzdav = Today.Date
            bStat_RabNal = ""
            bOpis_RabN = ""
            bKolic_Energ_Aktuel = 0
            bKolic_Energ_Alt_Aktuel = 0
            bKolic_Skart_Aktuel = 0
            bPotros_EdVreme = 0
            bProc_Skart_Plan = 0
            bSifra_Rab = ""
            bSifra_Rab_2 = ""
            bGarancija = ""
            bPonudaBr = ""
            bImeKlient = ""
            bSifArt = ""
            bKontrSer = ""
            bZaNaplata = 0
            bProcRabat = 0
            bImaDDV = ""
            bFixTrosoci = 0
            bPomKm = 0
            bTipOperacija = ""
            bAltSerBr1 = ""
            bAltSerBr2 = ""
            bTip_RabNal = ""
            bSifraOeProiz = ""
            bSifraOePolu = ""
            bSemaFix = 0
            bSemaSurovGotov = "G"
            bTekstPosle = ""
            bSifra_Kor = ""
            bRNPole1 = ""
            bRNPole2 = ""
            bRNPole3 = ""
            bRNPole4 = ""
            bRNPole5 = ""
            bRNPole6 = ""
            bRNPole7 = ""
            bRNPole8 = ""
            bRNPole9 = ""
            bRNPole10 = ""
            bRNStikl1 = ""
            bRNStikl2 = ""
            bRNStikl3 = ""
            bRNStikl4 = ""
            bRNStikl5 = ""
            bRNStikl6 = ""
            bRNStikl7 = ""
            bRNStikl8 = ""
            bRNStikl9 = ""
            bRNStikl10 = ""
            bSifArtSur = ""
            bLot = ""
            bLotOdBrojRabNal = False
            bSifra_Oe_Whm_Tros = 0
            bSifra_Oe_Whm_Proiz = 0
            bSifra_PProces = ""
            bSifra_Linija = ""
            bPlanBrivalinLinija = 0
            ' ReDim to -1 gives a zero-length array, so later code that checks Is Nothing and uses
            ' UBound sees an empty list and does nothing.
            ReDim bRabNStavki(-1)
            ReDim bStavkiStavr(-1)
            ReDim bRabNalStavPelveLin(-1)
            ReDim bRabCasoviStavki(-1)
        End Sub

        Protected Overrides Sub DodatnoRaise()

        End Sub

        ''' <summary>
        ''' Sets up the header load. SebePodigni = True takes the key from the object's own fields;
        ''' False takes it from pSifra_oe/pBrojRabN, which the public Podigni overload fills.
        ''' </summary>
        Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
            With MojCmd
                .CommandText = "SP_PodigniRabNal"
                .Parameters.Clear()
                If SebePodigni Then
                    ParamKluc(MojCmd)
                Else
                    ParamKluc_OdParam((MojCmd))
                End If
            End With
        End Sub

        Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
            With MojCmd
                .CommandText = "SP_ZacuvajRabNal"
                ParamOpst(MojCmd, True)
            End With
        End Sub

        Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
            With MojCmd
                .CommandText = "SP_IzmeniRabNal"
                'Par kluc tuka ne se stava
                ParamOpst(MojCmd, False)
            End With
        End Sub

        ''' <summary>
        ''' The delete procedure identifies the header by RabNalID only, so bRabNalID must already
        ''' be loaded.
        ''' </summary>
        Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
            With MojCmd
                .CommandText = "SP_BrisiRabNal"
                .Parameters.Clear()
                ParamKlucID(MojCmd)
            End With
        End Sub

        ''' <summary>
        ''' A new order has no stored child rows yet, so the children are inserted without any
        ''' delete first.
        ''' </summary>
        Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
            Return DodatnoNovIzm(MojCmd)
        End Function

        ''' <summary>
        ''' An edit replaces all child rows: DodBrs removes the stored ones and DodatnoNovIzm
        ''' inserts the current arrays. If the delete step fails, the insert is skipped and False is
        ''' returned.
        ''' </summary>
        Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
            If DodBrs(MojCmd) Then
                If Not DodatnoNovIzm(MojCmd) Then Return False
            Else
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Deletes the order's child rows, and returns True only when sp_BrisiStaRabNal reports
        ''' return value 0 and no exception occurs. The colour/size and hours deletes follow the
        ''' same flags that decide whether those rows are saved, so the delete and insert steps
        ''' cover the same tables.
        ''' </summary>
        Protected Function DodBrs(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
            'Brisenje na sega realiziranite stavki i velic i boja, brisenje na izrabotki
            Dim wGreska As Integer
            Dim wOK As Boolean = False
            Try
                With MojCmd
                    .CommandText = "sp_BrisiStaRabNal"
                    .Parameters.Clear()
                    ParamKlucID(MojCmd)
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    ' A ReturnValue parameter carries the procedure's RETURN code. ExecuteNonQuery
                    ' fills it, so it can be read right after the call.
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()

                    wGreska = Convert.ToInt32(.Parameters("@Greska").Value)
                    If wGreska = 0 Then
                        wOK = True
                    Else
                        wOK = False
                    End If

                    ' The later deletes run even when @Greska was not 0. Their outcome does not
                    ' change wOK.
                    If TekParam.DaliPelveLin = "D" Then
                        .CommandText = "sp_BrisiStaRabNalVelicBoja"
                        .Parameters.Clear()
                        ParamKlucID(MojCmd)
                        .ExecuteNonQuery()
                    End If

                    If TekParam.Zemjod = "D" Then
                        .CommandText = "sp_BrisiRabNalIzrab"
                        .Parameters.Clear()
                        ParamKlucID(MojCmd)
                        .ExecuteNonQuery()
                    End If
                End With
            Catch ex As Exception
                MsgBox("DodBrs: " & ex.Message)
                wOK = False
            End Try
            Return wOk
        End Function

        ''' <summary>
        ''' Single place where inserts for both new and edited orders pass through, so both paths
        ''' write the child rows the same way.
        ''' </summary>
        Protected Function DodatnoNovIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
            Return CistoDodatnoNov(MojCmd)
        End Function

        Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
            If Not DodBrs(MojCmd) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Inserts the child rows in a fixed order: worker hours, then lines, then colour/size
        ''' rows. The lines must come before the colour/size rows because each line's output SRNID
        ''' is needed to link them.
        ''' </summary>
        Private Function CistoDodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
            'Tuka se snima RabCasovi
            Dim I As Integer
            ' Skipped when the hours array is Nothing. An empty array passes the check, and its
            ' loop runs zero times.
            If TekParam.Zemjod = "D" And Not bRabCasoviStavki Is Nothing Then
                With MojCmd
                    For I = 0 To UBound(bRabCasoviStavki)
                        .Parameters.Clear()
                        .CommandText = "sp_ZacuvajRabNalIzrab"
                        ParamKlucID(MojCmd)
                        ' Empty text becomes DBNull; any other value goes through Konv.ObjVoInt.
                        ' The operation, hours and rate fields follow the same rule, with empty or
                        ' zero meaning null.
                        .Parameters.Add(New SqlParameter("@Sifra_Rab", VB.IIf(bRabCasoviStavki(I).Sifra_Rab = "", System.DBNull.Value, Konv.ObjVoInt(bRabCasoviStavki(I).Sifra_Rab))))
                        .Parameters.Add(New SqlParameter("@Datum", bRabCasoviStavki(I).Datum))
                        .Parameters.Add(New SqlParameter("@Operacija", VB.IIf(bRabCasoviStavki(I).Operac = "", System.DBNull.Value, bRabCasoviStavki(I).Operac)))
                        .Parameters.Add(New SqlParameter("@RabCasovi", VB.IIf(bRabCasoviStavki(I).RabCasovi = 0, System.DBNull.Value, bRabCasoviStavki(I).RabCasovi)))
                        .Parameters.Add(New SqlParameter("@CenaCas", VB.IIf(bRabCasoviStavki(I).CenaCas = 0, System.DBNull.Value, bRabCasoviStavki(I).CenaCas)))
                        .ExecuteNonQuery()
                    Next
                End With
            End If

            ' When there are no lines, the method returns before the colour/size rows as well, so
            ' those are not saved either.
            If bRabNStavki Is Nothing Then Return True

            Dim K As Integer

            With MojCmd
                For K = 0 To UBound(bRabNStavki)
                    .Parameters.Clear()
                    .CommandText = "sp_ZacuvajStaRabNal"
                    ParamKlucID(MojCmd)
                    .Parameters.Add(New SqlParameter("@Sifra_Art", bRabNStavki(K).StSifra_Art))
                    .Parameters.Add(New SqlParameter("@Kolic", bRabNStavki(K).StKolic))
                    .Parameters.Add(New SqlParameter("@Cena", bRabNStavki(K).StCena))
                    .Parameters.Add(New SqlParameter("@KontrSer", bRabNStavki(K).StKontrSer))
                    .Parameters.Add(New SqlParameter("@Kolic_Repro", bRabNStavki(K).StKolic_Repro))
                    .Parameters.Add(New SqlParameter("@Proizv_EdVreme", bRabNStavki(K).StProizv_EdVreme))
                    .Parameters.Add(New SqlParameter("@Potros_EdVreme", bRabNStavki(K).StPotros_EdVreme))
                    .Parameters.Add(New SqlParameter("@Sir_Hilz", bRabNStavki(K).StSir_Hilz))
                    .Parameters.Add(New SqlParameter("@Opis_StaRab", bRabNStavki(K).StOpis_StaRab))
                    .Parameters.Add(New SqlParameter("@Proc_Proiz_Od_Repro", bRabNStavki(K).StProc_Proiz_Od_Repro))
                    .Parameters.Add(New SqlParameter("@Proc_Skart_Plan", bRabNStavki(K).StProc_Skart_Plan))
                    .Parameters.Add(New SqlParameter("@Kolic_Energ_Aktuel", bRabNStavki(K).StKolic_Energ_Aktuel))
                    .Parameters.Add(New SqlParameter("@Kolic_Energ_Alt_Aktuel", bRabNStavki(K).StKolic_Energ_Alt_Aktuel))
                    .Parameters.Add(New SqlParameter("@Kolic_Skart_Aktuel", bRabNStavki(K).StKolic_Skart_Aktuel))
                    .Parameters.Add(New SqlParameter("@Ozn_Dekl", bRabNStavki(K).StOzn_Dekl))
                    .Parameters.Add(New SqlParameter("@Alt_Kolic", bRabNStavki(K).StAltKolic))
                    ' Output parameter the procedure fills with the new line's ID. It is stored
                    ' back into the array element so the colour/size step can use it.
                    .Parameters.Add(New SqlParameter("@SRNID", SqlDbType.Int))
                    .Parameters("@SRNID").Direction = ParameterDirection.Output
                    .ExecuteNonQuery()
                    ' The array holds structures, so the write goes through bRabNStavki(K)
                    ' directly to change the element in place.
                    bRabNStavki(K).SRNID = Convert.ToInt32(.Parameters("@SRNID").Value)
                Next
            End With

            If TekParam.DaliPelveLin = "D" Then
                If Not bRabNalStavPelveLin Is Nothing Then
                    Dim S As Integer
                    Dim J As Integer
                    With MojCmd
                        ' For each colour/size row, the first line with the same article code
                        ' gives its SRNID. Example: lines A (SRNID 10) and B (SRNID 11) give a row
                        ' for B the value 11. If no line matches, the row keeps whatever SRNID it
                        ' had before.
                        For J = 0 To UBound(bRabNalStavPelveLin)
                            For S = 0 To UBound(bRabNStavki)
                                If bRabNStavki(S).StSifra_Art = bRabNalStavPelveLin(J).StSifra_Art Then
                                    bRabNalStavPelveLin(J).SRNID = bRabNStavki(S).SRNID
                                    Exit For
                                End If
                            Next
                            .Parameters.Clear()
                            .CommandText = "sp_ZacuvajStaRabNalPelveLin"
                            ParamKlucID(MojCmd)
                            .Parameters.Add(New SqlParameter("@SRNID", bRabNalStavPelveLin(J).SRNID))
                            ' An empty colour code or size code is stored as null.
                            .Parameters.Add(New SqlParameter("@Sifra_Boja", VB.IIf(bRabNalStavPelveLin(J).StSifBoja = "", System.DBNull.Value, bRabNalStavPelveLin(J).StSifBoja)))
                            .Parameters.Add(New SqlParameter("@Sifra_Velic", VB.IIf(bRabNalStavPelveLin(J).StSifVel = "", System.DBNull.Value, bRabNalStavPelveLin(J).StSifVel)))
                            .Parameters.Add(New SqlParameter("@Kolic", bRabNalStavPelveLin(J).StKolic))
                            .ExecuteNonQuery()
                        Next
                    End With
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Builds the parameter set shared by insert and update. Empty optional values become
        ''' DBNull, and some parameters are added only when they have a value, so the procedure must
        ''' accept their absence. DaliDokrId adds the insert-only outputs.
        ''' </summary>
        Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal DaliDokrId As Boolean)
            Dim wPog As Boolean = True

            With MojCmd
                .Parameters.Clear()
                ' ParamKluc has to run before the DaliDokrId block, because that block changes the
                ' direction of the @Broj_RabN parameter added here.
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Datum_Otv", bDatum_Otv))
                ' An open order ("N") sends a null close date whatever bDatum_Zatv holds.
                If bDaliZatvoren = "N" Then
                    .Parameters.Add(New SqlParameter("@Datum_Zatv", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Zatv", bDatum_Zatv))
                End If
                .Parameters.Add(New SqlParameter("@Datum_Dog", bDatum_Dog))
                .Parameters.Add(New SqlParameter("@Datum_Rok", bDatum_Rok))
                .Parameters.Add(New SqlParameter("@Opis", bOpis))
                .Parameters.Add(New SqlParameter("@Alt_BrojRN", bAltBrojRN))
                .Parameters.Add(New SqlParameter("@Dogovor", bDogovor))
                If bSifra_Kup = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
                End If
                .Parameters.Add(New SqlParameter("@Zabel", bZabel))
                If bSifraOeProiz = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OePrim", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_OePrim", bSifraOeProiz))
                End If
                .Parameters.Add(New SqlParameter("@Dat_Ocek_Zatv", bDatOcekZatv))
                ' Always sent as "N".
                .Parameters.Add(New SqlParameter("@Pomosen", "N"))
                If bSemaFix = 0 Then
                    .Parameters.Add(New SqlParameter("@Sema_Fix", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sema_Fix", bSemaFix))
                End If
                If bSemaSurovGotov = "" Then
                    .Parameters.Add(New SqlParameter("@Sema_Surov_Gotov", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sema_Surov_Gotov", bSemaSurovGotov))
                End If
                .Parameters.Add(New SqlParameter("@Datum_Poc_Proiz", bDatum_Poc_Proiz))
                .Parameters.Add(New SqlParameter("@Datum_Kr_Proiz", bDatum_Kr_Proiz))
                If bStat_RabNal = "" Then
                    .Parameters.Add(New SqlParameter("@Stat_RabNal", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Stat_RabNal", bStat_RabNal))
                End If
                If bOpis_RabN = "" Then
                    .Parameters.Add(New SqlParameter("@Opis_RabN", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Opis_RabN", bOpis_RabN))
                End If
                .Parameters.Add(New SqlParameter("@Kolic_Energ_Aktuel", bKolic_Energ_Aktuel))
                .Parameters.Add(New SqlParameter("@Kolic_Energ_Alt_Aktuel", bKolic_Energ_Alt_Aktuel))
                .Parameters.Add(New SqlParameter("@Kolic_Skart_Aktuel", bKolic_Skart_Aktuel))
                .Parameters.Add(New SqlParameter("@Potros_EdVreme", bPotros_EdVreme))
                .Parameters.Add(New SqlParameter("@Proc_Skart_Plan", bProc_Skart_Plan))
                If bSifra_Rab = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Rab", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Rab", bSifra_Rab))
                End If
                If bGarancija = "" Then
                    .Parameters.Add(New SqlParameter("@Garancija", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Garancija", bGarancija))
                End If
                If bPonudaBr = "" Then
                    .Parameters.Add(New SqlParameter("@PonudaBr", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@PonudaBr", bPonudaBr))
                End If
                If bImeKlient = "" Then
                    .Parameters.Add(New SqlParameter("@ImeKlient", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@ImeKlient", bImeKlient))
                End If

                If bTip_RabNal = "" Then
                    .Parameters.Add(New SqlParameter("@Tip_RabNal", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Tip_RabNal", bTip_RabNal))
                End If
                .Parameters.Add(New SqlParameter("@ImaDDV", bImaDDV))
                .Parameters.Add(New SqlParameter("@FixTrosoci", bFixTrosoci))
                .Parameters.Add(New SqlParameter("@Pom_Km", bPomKm))
                ' Sent only when the project code is not blank after trimming.
                If bSifra_Prj.Trim <> "" Then .Parameters.Add(New SqlParameter("@Broj_Proekt", bSifra_Prj))
                If DaliDokrId Then
                    .Parameters.Add(New SqlParameter("@RabNalID", SqlDbType.Int))
                    .Parameters("@RabNalID").Direction = ParameterDirection.Output
                    ' This changes the @Broj_RabN parameter already added by ParamKluc, so the
                    ' number the procedure assigns can be read back by SmestiID.
                    .Parameters("@Broj_RabN").Direction = ParameterDirection.InputOutput
                End If

                .Parameters.Add(New SqlParameter("@Tekstposle", bTekstPosle))
                .Parameters.Add(New SqlParameter("@Sifra_Kor", bSifra_Kor))

                .Parameters.Add(New SqlParameter("@Sifra_Art_Sur", VB.IIf(bSifArtSur = "", System.DBNull.Value, bSifArtSur)))
                .Parameters.Add(New SqlParameter("@Lot", bLot))
                ' wPog is always True here, so this tests whether the flag is set.
                If bLotOdBrojRabNal = wPog Then
                    .Parameters.Add(New SqlParameter("@LotOdBrojRabNal", "D"))
                End If

                If bSifArt <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Proiz", bSifArt))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Proiz", System.DBNull.Value))
                End If

                .Parameters.Add(New SqlParameter("@Datum_Poc_Serv", bDatPocServ))
                .Parameters.Add(New SqlParameter("@Datum_Izdav", bDatIzdav))
                If bSifra_Rab_2 <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Rab_2", bSifra_Rab_2))
                End If
                .Parameters.Add(New SqlParameter("@Tip_Operacija", bTipOperacija))
                .Parameters.Add(New SqlParameter("@AltSerBr1", bAltSerBr1))
                .Parameters.Add(New SqlParameter("@AltSerBr2", bAltSerBr2))
                .Parameters.Add(New SqlParameter("@RNPpole1", bRNPole1))
                .Parameters.Add(New SqlParameter("@RNPpole2", bRNPole2))
                .Parameters.Add(New SqlParameter("@RNPpole3", bRNPole3))
                .Parameters.Add(New SqlParameter("@RNPpole4", bRNPole4))
                .Parameters.Add(New SqlParameter("@RNPpole5", bRNPole5))
                .Parameters.Add(New SqlParameter("@RNPpole6", bRNPole6))
                .Parameters.Add(New SqlParameter("@RNPpole7", bRNPole7))
                .Parameters.Add(New SqlParameter("@RNPpole8", bRNPole8))
                .Parameters.Add(New SqlParameter("@RNPpole9", bRNPole9))
                .Parameters.Add(New SqlParameter("@RNPpole10", bRNPole10))
                .Parameters.Add(New SqlParameter("@RNStikl1", bRNStikl1))
                .Parameters.Add(New SqlParameter("@RNStikl2", bRNStikl2))
                .Parameters.Add(New SqlParameter("@RNStikl3", bRNStikl3))
                .Parameters.Add(New SqlParameter("@RNStikl4", bRNStikl4))
                .Parameters.Add(New SqlParameter("@RNStikl5", bRNStikl5))
                .Parameters.Add(New SqlParameter("@RNStikl6", bRNStikl6))
                .Parameters.Add(New SqlParameter("@RNStikl7", bRNStikl7))
                .Parameters.Add(New SqlParameter("@RNStikl8", bRNStikl8))
                .Parameters.Add(New SqlParameter("@RNStikl9", bRNStikl9))
                .Parameters.Add(New SqlParameter("@RNStikl10", bRNStikl10))

                If bSifraOePolu <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OePolu", bSifraOePolu))
                End If

                If bSifra_PProces <> "" Then
                    ' The text code is turned into an integer through Konv.ObjVoInt before it is
                    ' sent.
                    .Parameters.Add(New SqlParameter("@Sifra_PProces", Konv.ObjVoInt(bSifra_PProces)))
                End If

                If bSifra_Linija <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Linija", bSifra_Linija))
                End If

                ' A value of 0 means no plan, and the parameter is then not sent.
                If bPlanBrivalinLinija <> 0 Then
                    .Parameters.Add(New SqlParameter("@PlanBrivalinLinija", bPlanBrivalinLinija))
                End If

            End With
        End Sub

        ''' <summary>
        ''' Runs after an insert and copies the procedure's output ID and order number into the key
        ''' fields, so later child-row saves can use ParamKlucID.
        ''' </summary>
        Protected Overrides Sub SmestiID(ByVal NovCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean)
            bRabNalID = Convert.ToInt32(NovCmd.Parameters("@RabNalID").Value)
            bBrojRabN = Convert.ToString(NovCmd.Parameters("@Broj_RabN").Value)
        End Sub

        ''' <summary>
        ''' Adds the two key parameters from the object's own fields. Convert.ToInt16/ToInt32 throw
        ''' on empty or non-numeric text, so KompletenKluc must hold first.
        ''' </summary>
        Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
            With MojCmd
                .Parameters.Add(New SqlParameter("@Sifra_oeRab", Convert.ToInt16(bSifraOeTros)))
                .Parameters.Add(New SqlParameter("@Broj_RabN", Convert.ToInt32(bBrojRabN)))
            End With
        End Sub

        ''' <summary>
        ''' Adds the surrogate ID used by every child-row procedure and by the header delete.
        ''' </summary>
        Private Sub ParamKlucID(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
            MojCmd.Parameters.Add(New SqlParameter("@RabNalID", bRabNalID))
        End Sub

        ''' <summary>
        ''' Same parameters as ParamKluc, taken from the pSifra_oe/pBrojRabN values passed to the
        ''' public Podigni overload.
        ''' </summary>
        Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
            With MojCmd
                .Parameters.Add(New SqlParameter("@Sifra_oeRab", Convert.ToInt16(pSifra_oe)))
                .Parameters.Add(New SqlParameter("@Broj_RabN", Convert.ToInt32(pBrojRabN)))
            End With
        End Sub

#End Region

#Region "VoRed"

        ''' <summary>
        ''' Checks the object before it is saved. It returns False when NasaGreska.Poraka holds any
        ''' text, including text already there when the call started, and returns True otherwise.
        ''' </summary>
        Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
            Dim wOK As Boolean = False
            Dim wNevnes As String = modPrv.resTek.GetStrRob("nevneseno")
            Dim wPole As String = modPrv.resTek.GetStrRob("pole")
            Dim wNevSif As String = ""

            ' An undefined object gets its message here, which then makes the check below return
            ' False.
            If eSostojba = SostDataObj.Nedefiniran Then
                NasaGreska.Poraka = "Nedefiniran-RabNal"
            End If

            If Not wNevSif = "" Then
                NasaGreska.Poraka = wNevnes & wPole & wNevSif
            Else
                If NasaGreska.Poraka <> "" Then
                    Return False
                Else
                    Return True
                End If
            End If

        End Function

#End Region

#Region "Podigaj od Sqlread"

        ''' <summary>
        ''' Copies one reader row into the fields. DaliSifra = True also copies the key. Nullable
        ''' columns go through the Konv helpers, while the columns read with Convert are not
        ''' null-checked.
        ''' </summary>
        Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

            Try

                If DaliSifra Then
                    ' The org code is trimmed so the later comparisons in the Sifra_OeTros setter
                    ' match the trimmed text that the setter stores.
                    bSifraOeTros = Convert.ToString(sqlRead("Sifra_oeRab")).Trim
                    bBrojRabN = Convert.ToString(sqlRead("Broj_RabN"))
                End If
                bRabNalID = Convert.ToInt32(sqlRead("RabNalID"))
                bOpis = Convert.ToString(sqlRead("Opis"))
                bZabel = Convert.ToString(sqlRead("Zabel"))
                bSifraOeProiz = Convert.ToString(sqlRead("sifra_oePrim"))
                bAltBrojRN = Convert.ToString(sqlRead("Alt_BrojRN"))
                bDogovor = Convert.ToString(sqlRead("Dogovor"))
                bSifra_Kup = Convert.ToString(sqlRead("sifra_kup"))
                bDatum_Otv = Convert.ToDateTime(sqlRead("datum_otv"))

                ' A null close date marks the order as open: the flag becomes "N" and the date
                ' becomes today, matching how ParamOpst writes an open order.
                Dim wDBNull As Object = sqlRead("datum_zatv")
                If wDBNull Is System.DBNull.Value Then
                    bDatum_Zatv = Today
                    bDaliZatvoren = "N"
                Else
                    bDatum_Zatv = Convert.ToDateTime(sqlRead("datum_zatv"))
                    bDaliZatvoren = "D"
                End If

                bDatum_Dog = Convert.ToDateTime(sqlRead("datum_dog"))
                bDatum_Rok = Convert.ToDateTime(sqlRead("datum_rok"))
                bDatOcekZatv = Konv.ObjVoDate(sqlRead("Dat_Ocek_Zatv"))
                bSemaFix = Konv.ObjVoInt(sqlRead("Sema_Fix"))
                bSemaSurovGotov = Konv.ObjVoStr(sqlRead("Sema_Surov_Gotov"))
                bDatum_Poc_Proiz = Konv.ObjVoDate(sqlRead("Datum_Poc_Proiz"))
                bDatum_Kr_Proiz = Konv.ObjVoDate(sqlRead("Datum_Kr_Proiz"))
                bStat_RabNal = Konv.ObjVoStr(sqlRead("Stat_RabNal"))
                bOpis_RabN = Konv.ObjVoStr(sqlRead("Opis_RabN"))
                bKolic_Energ_Aktuel = Konv.ObjVoDec(sqlRead("Kolic_Energ_Aktuel"))
                bKolic_Energ_Alt_Aktuel = Konv.ObjVoDec(sqlRead("Kolic_Energ_Alt_Aktuel"))
                bKolic_Skart_Aktuel = Konv.ObjVoDec(sqlRead("Kolic_Skart_Aktuel"))
                bPotros_EdVreme = Konv.ObjVoDec(sqlRead("Potros_EdVreme"))
                bProc_Skart_Plan = Konv.ObjVoDec(sqlRead("Proc_Skart_Plan"))
                bSifra_Rab = Konv.ObjVoStr(sqlRead("Sifra_Rab"))
                bGarancija = Konv.ObjVoStr(sqlRead("Garancija"))
                bPonudaBr = Konv.ObjVoStr(sqlRead("PonudaBr"))
                bImeKlient = Konv.ObjVoStr(sqlRead("ImeKlient"))

                bTip_RabNal = Konv.ObjVoStr(sqlRead("Tip_RabNal"))
                bImaDDV = Konv.ObjVoStr(sqlRead("ImaDDV"))
                bFixTrosoci = Konv.ObjVoDec(sqlRead("FixTrosoci"))
                bPomKm = Konv.ObjVoInt(sqlRead("Pom_km"))

                If Not sqlRead("tekstposle") Is System.DBNull.Value Then
                    bTekstPosle = Convert.ToString(sqlRead("tekstposle"))
                Else
                    bTekstPosle = ""
                End If

                bSifra_Prj = Konv.ObjVoStr(sqlRead("Broj_Proekt"))

                If Not sqlRead("Sifra_Kor") Is System.DBNull.Value Then
                    bSifra_Kor = Convert.ToString(sqlRead("Sifra_Kor"))
                Else
                    bSifra_Kor = ""
                End If

                bTipOperacija = Konv.ObjVoStr(sqlRead("Tip_Operacija"))
                bAltSerBr1 = Konv.ObjVoStr(sqlRead("AltSerBr1"))
                bAltSerBr2 = Konv.ObjVoStr(sqlRead("AltSerBr2"))
                bSifArt = Konv.ObjVoStr(sqlRead("Sifra_Proiz"))
                bDatPocServ = Konv.ObjVoDate(sqlRead("Datum_Poc_Serv"))
                bDatIzdav = Konv.ObjVoDate(sqlRead("Datum_Izdav"))
                bSifra_Rab_2 = Konv.ObjVoStr(sqlRead("Sifra_Rab_2"))
                bRNPole1 = Konv.ObjVoStr(sqlRead("RNPpole1"))
                bRNPole2 = Konv.ObjVoStr(sqlRead("RNPpole2"))
                bRNPole3 = Konv.ObjVoStr(sqlRead("RNPpole3"))
                bRNPole4 = Konv.ObjVoStr(sqlRead("RNPpole4"))
                bRNPole5 = Konv.ObjVoStr(sqlRead("RNPpole5"))
                bRNPole6 = Konv.ObjVoStr(sqlRead("RNPpole6"))
                bRNPole7 = Konv.ObjVoStr(sqlRead("RNPpole7"))
                bRNPole8 = Konv.ObjVoStr(sqlRead("RNPpole8"))
                bRNPole9 = Konv.ObjVoStr(sqlRead("RNPpole9"))
                bRNPole10 = Konv.ObjVoStr(sqlRead("RNPpole10"))

                bRNStikl1 = Konv.ObjVoStr(sqlRead("RNStikl1"))
                bRNStikl2 = Konv.ObjVoStr(sqlRead("RNStikl2"))
                bRNStikl3 = Konv.ObjVoStr(sqlRead("RNStikl3"))
                bRNStikl4 = Konv.ObjVoStr(sqlRead("RNStikl4"))
                bRNStikl5 = Konv.ObjVoStr(sqlRead("RNStikl5"))
                bRNStikl6 = Konv.ObjVoStr(sqlRead("RNStikl6"))
                bRNStikl7 = Konv.ObjVoStr(sqlRead("RNStikl7"))
                bRNStikl8 = Konv.ObjVoStr(sqlRead("RNStikl8"))
                bRNStikl9 = Konv.ObjVoStr(sqlRead("RNStikl9"))
                bRNStikl10 = Konv.ObjVoStr(sqlRead("RNStikl10"))

                bSifraOePolu = Konv.ObjVoStr(sqlRead("Sifra_OePolu"))

                bSifra_PProces = Konv.ObjVoStr(sqlRead("Sifra_PProces"))
                bSifra_Linija = Konv.ObjVoStr(sqlRead("Sifra_Linija"))
                bPlanBrivalinLinija = Konv.ObjVoDec(sqlRead("PlanBrivalinLinija"))

                bSifArtSur = Konv.ObjVoStr(sqlRead("Sifra_Art_Sur"))
                bLot = Konv.ObjVoStr(sqlRead("Lot"))

            Catch ex As Exception
                MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString)
            End Try

        End Sub


#End Region

#Region "PodigniDodatno"

        ''' <summary>
        ''' Loads the children after the header, using the same command for each query. First the
        ''' lines, then colour/size rows if DaliPelveLin is "D", then hours if Zemjod is "D". Each
        ''' reader is closed before the next ExecuteReader, because one connection allows only one
        ''' open reader by default.
        ''' </summary>
        Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
            Dim MojCmd As New SqlClient.SqlCommand
            Dim SqlRead As SqlClient.SqlDataReader
            Try
                With MojCmd
                    .Connection = cnTek
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "SP_PodigniStaRabNal"
                    .Parameters.Clear()
                    ParamKlucID(MojCmd)

                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                End With
                SqlRead = MojCmd.ExecuteReader(CommandBehavior.Default)

                DodeliStavkiOdReader(SqlRead)
                SqlRead.Close()

                ' The return value is available only after the reader is closed.
                If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) <> 0 Then
                    ' A non-zero return from the lines procedure shows a message and returns
                    ' before the colour/size rows and hours are loaded.
                    MsgBox("Greska - Stavki")
                    Return
                End If

                    If TekParam.DaliPelveLin = "D" Then
                        'RabNalStavPelveLin
                        With MojCmd
                            .Connection = cnTek
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_PodigniStaRabNalPelveLin"

                            .Parameters.Clear()
                            ParamKlucID(MojCmd)
                        End With
                        SqlRead = MojCmd.ExecuteReader
                        DodeliStavkiOdReaderPelveLin(SqlRead)
                        SqlRead.Close()
                    End If

                    If TekParam.Zemjod = "D" Then
                        With MojCmd
                            .Connection = cnTek
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_PodigniRabNalIzrab"
                            .Parameters.Clear()
                            ParamKlucID(MojCmd)
                        End With
                        SqlRead = MojCmd.ExecuteReader
                        DodeliStavkiOdReaderRabCasovi(SqlRead)
                        SqlRead.Close()
                    End If

            Catch ex As Exception
                Dim wOK As Boolean
                wOK = False
                Windows.Forms.MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
                If Not SqlRead Is Nothing Then
                    If Not SqlRead.IsClosed Then SqlRead.Close()
                End If
                Throw
            End Try

        End Sub

        ''' <summary>
        ''' Rebuilds the lines array from the reader. The array grows by one element per row with
        ''' ReDim Preserve. Zero rows leave an empty array rather than Nothing.
        ''' </summary>
        Private Sub DodeliStavkiOdReader(ByVal sqlRead As System.Data.SqlClient.SqlDataReader)
            Dim I As Integer
            I = -1

            ReDim bRabNStavki(-1)
            While sqlRead.Read
                I = I + 1
                ReDim Preserve bRabNStavki(I)
                With bRabNStavki(I)
                    ' The article name and unit read below are kept for display. CistoDodatnoNov
                    ' does not send them back.
                    .StSifra_Art = sqlRead("sifra_art").ToString
                    .StKolic = Konv.ObjVoDec(sqlRead("kolic"))
                    .StCena = Konv.ObjVoDec(sqlRead("cena"))
                    .StKontrSer = sqlRead("KontrSer").ToString
                    .StKolic_Repro = Konv.ObjVoDec(sqlRead("Kolic_Repro"))
                    .StProizv_EdVreme = Konv.ObjVoDec(sqlRead("Proizv_EdVreme"))
                    .StPotros_EdVreme = Konv.ObjVoDec(sqlRead("Potros_EdVreme"))
                    .StSir_Hilz = Konv.ObjVoDec(sqlRead("Sir_Hilz"))
                    .StOpis_StaRab = sqlRead("Opis_StaRab").ToString
                    .StProc_Proiz_Od_Repro = Konv.ObjVoDec(sqlRead("Proc_Proiz_Od_Repro"))
                    .StProc_Skart_Plan = Konv.ObjVoDec(sqlRead("Proc_Skart_Plan"))
                    .StKolic_Energ_Aktuel = Konv.ObjVoDec(sqlRead("Kolic_Energ_Aktuel"))
                    .StKolic_Energ_Alt_Aktuel = Konv.ObjVoDec(sqlRead("Kolic_Energ_Alt_Aktuel"))
                    .StKolic_Skart_Aktuel = Konv.ObjVoDec(sqlRead("Kolic_Skart_Aktuel"))
                    .StOzn_Dekl = Konv.ObjVoStr(sqlRead("Ozn_Dekl"))
                    .StImeArt = sqlRead("imeart").ToString
                    .StEdMera = sqlRead("edmera").ToString
                    .StAltKolic = Konv.ObjVoDec(sqlRead("Alt_Kolic"))
                End With
            End While
        End Sub

        ''' <summary>
        ''' Same growing-array pattern for colour/size rows. SRNID is not read here; CistoDodatnoNov
        ''' fills it again on save by matching article codes.
        ''' </summary>
        Private Sub DodeliStavkiOdReaderPelveLin(ByVal sqlRead As System.Data.SqlClient.SqlDataReader)
            Dim I As Integer
            I = -1
            ReDim bRabNalStavPelveLin(-1)
            While sqlRead.Read
                I = I + 1
                ReDim Preserve bRabNalStavPelveLin(I)
                With bRabNalStavPelveLin(I)
                    .StSifra_Art = sqlRead("sifra_art").ToString
                    .StSifBoja = Konv.ObjVoStr(sqlRead("Sifra_Boja"))
                    .StImeBoja = Konv.ObjVoStr(sqlRead("SkrImeBoja"))
                    .StSifVel = Konv.ObjVoStr(sqlRead("Sifra_Velic"))
                    .stImeVel = Konv.ObjVoStr(sqlRead("SkrImeVelic"))
                    .StKolic = Konv.ObjVoDec(sqlRead("kolicina"))
                    .StCena = Konv.ObjVoDec(sqlRead("Cena"))
                    .StImeArt = Konv.ObjVoStr(sqlRead("ImeArt"))
                    .StEdMera = Konv.ObjVoStr(sqlRead("EdMera"))
                    .StOpis_StaRab = Konv.ObjVoStr(sqlRead("Opis_StaRab"))
                End With
            End While
        End Sub

        ''' <summary>
        ''' Same growing-array pattern for worker-hour rows.
        ''' </summary>
        Private Sub DodeliStavkiOdReaderRabCasovi(ByVal sqlRead As System.Data.SqlClient.SqlDataReader)
            Dim I As Integer
            I = -1
            ReDim bRabCasoviStavki(-1)
            While sqlRead.Read
                I = I + 1
                ReDim Preserve bRabCasoviStavki(I)
                With bRabCasoviStavki(I)
                    .Sifra_Rab = sqlRead("Sifra_Rab").ToString
                    .ImeRab = Konv.ObjVoStr(sqlRead("ImeRab"))
                    .Datum = Konv.ObjVoDate(sqlRead("Datum"))
                    .Operac = Konv.ObjVoStr(sqlRead("Operacija"))
                    .RabCasovi = Konv.ObjVoDec(sqlRead("RabCasovi"))
                    .CenaCas = Konv.ObjVoDec(sqlRead("CenaCas"))
                End With
            End While
        End Sub

#End Region

#Region "Kluc"

        ''' <summary>
        ''' Reports whether the key can be used. The org code is always needed. GledajBroj = True
        ''' also needs the order number. Example: org "3" with an empty number gives True for
        ''' (False) and False for (True).
        ''' </summary>
        Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
            If bSifraOeTros = "" Then Return False
            ' A nested single-line If: False is returned only when GledajBroj is set and the
            ' number is empty.
            If GledajBroj Then If bBrojRabN = "" Then Return False
            Return True
        End Function

#End Region

#Region "Podigni Posebni"

        ''' <summary>
        ''' Loads the order for a key given by the caller. The key goes into pSifra_oe/pBrojRabN and
        ''' the base Podigni gets False, the flag ParamPodigni uses to pick ParamKluc_OdParam.
        ''' </summary>
        Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Broj_RabN As String, _
                                ByVal OpcPostoi As PodigniOpcii, _
                                ByRef NasaGreska As Greski) As Boolean

            pSifra_oe = Sifra_oe
            pBrojRabN = Broj_RabN
            Dim wRet As Boolean
            wRet = Podigni(False, OpcPostoi, NasaGreska)
            ' Raised whatever the load returned, so listeners refresh even after a failed load.
            RaiseEvent DodeliOdObj()
            Return wRet

        End Function

        ''' <summary>
        ''' Finds the text key for a RabNalID through sp_PodigniRabNalSoID, then sets Sifra_OeTros
        ''' and BrojRabN. Those setters start the actual load. Returns False when no row is found or
        ''' an exception occurs.
        ''' </summary>
        Public Function PodigniSoID(ByVal wRabNalID As Integer, ByVal OpcPostoi As PodigniOpcii, _
                                    ByRef NasaGreska As Greski) As Boolean
            Dim wSifTros As String
            Dim wBrojRabN As String

            Dim sqlRead As SqlClient.SqlDataReader
            Dim wNalPod As New SqlClient.SqlCommand
            Dim wRet As Boolean = False

            Try
                wSifTros = ""
                wBrojRabN = ""

                With wNalPod
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniRabNalSoID"
                    .Parameters.Clear()

                    .Parameters.Add(New SqlParameter("@RabNalID", wRabNalID))
                    sqlRead = .ExecuteReader
                End With

                ' Only the first row is used. When there is no row, both key parts stay empty and
                ' wRet stays False.
                If sqlRead.Read Then
                    wSifTros = Konv.ObjVoStr(sqlRead("Sifra_OeRab"))
                    wBrojRabN = Konv.ObjVoStr(sqlRead("Broj_RabN"))
                    wRet = True
                End If
                sqlRead.Close()

                ' The org code is set before the number because the Sifra_OeTros setter clears the
                ' number (SrediBroj). Only the BrojRabN setter that follows then holds a complete
                ' key and loads the order.
                Sifra_OeTros = wSifTros
                BrojRabN = wBrojRabN
            Catch ex As Exception
                Windows.Forms.MessageBox.Show(ex.Message)
                ' The inner Try covers the case where the reader was never opened or is already
                ' closed, so only the outer error's message is shown.
                Try
                    sqlRead.Close()
                Catch
                End Try
                Return False
            End Try

            Return wRet
        End Function

#End Region

#Region "SebePodigni, SrediBroj"

        ''' <summary>
        ''' Reloads using the object's own key fields (SebePodigni = True) and accepts both an
        ''' existing and a missing record, then raises DodeliOdObj.
        ''' </summary>
        Private Function SebePodigni() As Boolean
            Dim NasaGreska As Greski
            Dim wRet As Boolean

            wRet = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
            RaiseEvent DodeliOdObj()

            Return wRet
        End Function

        ''' <summary>
        ''' Called when the org unit changes: it drops the old order number and marks the object
        ''' undefined before MojRaise runs, so the old number cannot be read together with the new
        ''' org unit.
        ''' </summary>
        Private Sub SrediBroj()
            If bBrojRabN <> "" Then
                bBrojRabN = ""
                RaiseEvent SmenetBroj()
            End If
            eSostojba = SostDataObj.Nedefiniran
            MojRaise()
        End Sub

        'Daj Sleden Broj


        Public Function SledenBroj(ByVal cnTek As System.Data.SqlClient.SqlConnection, ByVal DaliPomosen As String) As String
            ' Returns "" when the org code is missing, because the procedure needs it.
            SledenBroj = ""

            If Not KompletenKluc(False) Then Return ""
            Dim SledCmd As New SqlCommand

            With SledCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajSledenBrRabNal"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OERab", bSifraOeTros))
                .Parameters.Add(New SqlParameter("@DaliPomosen", DaliPomosen))
                ' A limit of 0 or less is sent as null.
                .Parameters.Add(New SqlParameter("@DoBroj", IIf(bDoBrojSleden > 0, bDoBrojSleden, DBNull.Value)))

                .Parameters.Add(New SqlParameter("@Broj_RabN", SqlDbType.Int))
                .Parameters("@Broj_RabN").Direction = ParameterDirection.Output
                ' The output is set to 0 before execution, so a null coming back turns into 0
                ' through Konv.ObjVoInt and the result becomes "1".
                .Parameters("@Broj_RabN").Value = 0
                .ExecuteNonQuery()
            End With

            Dim wBroj As Integer
            wBroj = Konv.ObjVoInt(SledCmd.Parameters("@Broj_RabN").Value)
            ' The procedure returns the last number used, and this adds one. Example: 41 comes
            ' back and "42" is returned. Nothing is reserved, so two callers can get the same
            ' number.
            wBroj = wBroj + 1
            SledenBroj = wBroj.ToString

        End Function

#End Region

#Region "Property Procedures"

        Public Property Sifra_OeTros() As String
            Get
                Sifra_OeTros = bSifraOeTros
            End Get
            Set(ByVal Value As String)

                Dim wStr As String
                Dim rab As Greski

                ' The value is trimmed before the comparison, so " 5" and "5" count as the same
                ' org unit and start no reload.
                wStr = Trim(Value)

                If Not wStr = bSifraOeTros Then
                    bSifraOeTros = wStr
                    Dim oeD As New BazaOrgEd
                    ' The org unit record provides the alt-quantity flag and the warehouse code.
                    ' If it does not load, both keep their earlier values.
                    If oeD.Podigni(bSifraOeTros, PodigniOpcii.Postoecki, rab) Then
                        bAltKolicDali = oeD.AltKolicDali
                        bSifra_Oe_Whm_Tros = oeD.Sifra_Oe_Whm
                    End If
                    SrediBroj()
                    If KompletenKluc(True) Then
                        SebePodigni()
                    End If
                End If

            End Set
        End Property

        Public Property BrojRabN() As String

            Get
                BrojRabN = bBrojRabN
            End Get
            Set(ByVal Value As String)

                ' Unlike the org code setter, this stores and checks the key even when the value
                ' has not changed, so assigning the same number again reloads the order.
                bBrojRabN = Value.Trim
                If KompletenKluc(True) Then
                    SebePodigni()
                End If

            End Set
        End Property

        Public Property Opis() As String
            Get
                Opis = bOpis
            End Get
            Set(ByVal Value As String)

                ' The comparison uses the raw value and the stored copy is trimmed. Example: "abc
                ' " compared with a stored "abc" counts as a change and calls ObrabCepnat.
                If Not Value = bOpis Then
                    bOpis = Value.Trim
                    ObrabCepnat(True)
                End If

            End Set
        End Property

        Public Property Zabel() As String
            Get
                Zabel = bZabel
            End Get
            Set(ByVal Value As String)

                If Not Value = bZabel Then
                    bZabel = Value.Trim
                    ObrabCepnat(True)
                End If

            End Set
        End Property

        Public Property Sifra_OeProiz() As String
            Get
                Sifra_OeProiz = bSifraOeProiz
            End Get
            Set(ByVal Value As String)

                Dim rab As Greski

                If Not Value = bSifraOeProiz Then
                    bSifraOeProiz = Value
                    Dim oeD As New BazaOrgEd
                    ' Loads the production org unit only to read its warehouse code, which is kept
                    ' in bSifra_Oe_Whm_Proiz.
                    If oeD.Podigni(bSifraOeProiz, PodigniOpcii.Postoecki, rab) Then
                        bSifra_Oe_Whm_Proiz = oeD.Sifra_Oe_Whm
                    End If

                    ObrabCepnat(True)
                End If

            End Set
        End Property

        Public Property Sifra_OePolu() As String
            Get
                Sifra_OePolu = bSifraOePolu
            End Get
            Set(ByVal Value As String)

                If Not Value = bSifraOePolu Then
                    bSifraOePolu = Value
                    ObrabCepnat(True)
                End If

            End Set
        End Property

        Public Property Datum_Otv() As Date
            Get
                Datum_Otv = bDatum_Otv
            End Get
            Set(ByVal Value As Date)

                If Not Value = bDatum_Otv Then
                    bDatum_Otv = Value
                    ObrabCepnat(True)
                End If

            End Set
        End Property

        Public Property Datum_Zatv() As Date
            Get
                Datum_Zatv = bDatum_Zatv
            End Get
            Set(ByVal Value As Date)

                If Not Value = bDatum_Zatv Then
                    bDatum_Zatv = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property DaliZatvoren() As String
            Get
                DaliZatvoren = bDaliZatvoren
            End Get
            Set(ByVal Value As String)

                If Not Value = bDaliZatvoren Then
                    bDaliZatvoren = Value
                    ObrabCepnat(True)
                End If

            End Set
        End Property

        Public Property Dat_Ocek_Zatv() As Date
            Get
                Dat_Ocek_Zatv = bDatOcekZatv
            End Get
            Set(ByVal Value As Date)

                If Not Value = bDatOcekZatv Then
                    bDatOcekZatv = Value
                    ObrabCepnat(True)
                End If

            End Set
        End Property

        ' ReadOnly
        Public ReadOnly Property RabNalId() As Integer
            Get
                RabNalId = bRabNalID
            End Get
        End Property

        Public Property RabNStav() As RabNStavki()
            Get
                RabNStav = bRabNStavki
            End Get
            Set(ByVal Value() As RabNStavki)
                ' Nothing clears the list, so the save loop and ParamOpst skip it. Any other array
                ' is copied element by element into the object's own array, so later changes to
                ' the caller's array do not reach the object.
                If Value Is Nothing Then
                    bRabNStavki = Nothing
                Else
                    ' The internal array is rebuilt only when its length differs; otherwise it is
                    ' overwritten in place. The getter returns the internal array itself, so
                    ' changes made through it do go in.
                    If bRabNStavki Is Nothing OrElse value.Length <> bRabNStavki.Length Then
                        ReDim bRabNStavki(value.Length - 1)
                    End If
                    Array.Copy(value, bRabNStavki, value.Length)
                End If
            End Set
        End Property

        Public Property StavkiStavr() As Stavr()
            Get
                StavkiStavr = bStavkiStavr
            End Get
            Set(ByVal Value As Stavr())
                ' Same copy-in rule as RabNStav. ZacuvajTros sends this array as the cost
                ' document's lines.
                If Value Is Nothing Then
                    bStavkiStavr = Nothing
                Else
                    If bStavkiStavr Is Nothing OrElse value.Length <> bStavkiStavr.Length Then
                        ReDim bStavkiStavr(value.Length - 1)
                    End If
                    Array.Copy(value, bStavkiStavr, value.Length)
                End If
            End Set
        End Property

        Public Property RabNStavPelveLin() As RabNalStavPelveLin()
            Get
                RabNStavPelveLin = bRabNalStavPelveLin
            End Get
            Set(ByVal Value() As RabNalStavPelveLin)
                ' Same copy-in rule. SRNID values copied in here are replaced on save wherever an
                ' article code matches a line.
                If Value Is Nothing Then
                    bRabNalStavPelveLin = Nothing
                Else
                    If bRabNalStavPelveLin Is Nothing OrElse value.Length <> bRabNalStavPelveLin.Length Then
                        ReDim bRabNalStavPelveLin(value.Length - 1)
                    End If
                    Array.Copy(value, bRabNalStavPelveLin, value.Length)
                End If
            End Set
        End Property

        Public Property RabCasoviStavki() As RabCasoviSt()
            Get
                Return bRabCasoviStavki
            End Get
            Set(ByVal Value() As RabCasoviSt)
                ' Same copy-in rule. These rows are written only when TekParam.Zemjod is "D".
                If Value Is Nothing Then
                    bRabCasoviStavki = Nothing
                Else
                    If bRabCasoviStavki Is Nothing OrElse value.Length <> bRabCasoviStavki.Length Then
                        ReDim bRabCasoviStavki(value.Length - 1)
                    End If
                    Array.Copy(value, bRabCasoviStavki, value.Length)
                End If
            End Set
        End Property

        Public Property SemaFix() As Integer
            Get
                Return bSemaFix
            End Get
            Set(ByVal Value As Integer)
                ' Like most setters below, this calls ObrabCepnat only when the value really
                ' changes, so assigning the current value does not mark the object as edited.
                If Value <> bSemaFix Then
                    bSemaFix = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property SemaSurovGotov() As String
            Get
                Return bSemaSurovGotov
            End Get
            Set(ByVal Value As String)
                If Value <> bSemaSurovGotov Then
                    bSemaSurovGotov = Value.Trim
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Stat_RabNal() As String
            Get
                Return bStat_RabNal
            End Get
            Set(ByVal Value As String)
                If Value <> bStat_RabNal Then
                    bStat_RabNal = Value.Trim
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Opis_RabN() As String
            Get
                Return bOpis_RabN
            End Get
            Set(ByVal Value As String)
                If Value <> bOpis_RabN Then
                    bOpis_RabN = Value.Trim
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Datum_Poc_Proiz() As Date
            Get
                Return bDatum_Poc_Proiz
            End Get
            Set(ByVal Value As Date)
                If Value <> bDatum_Poc_Proiz Then
                    bDatum_Poc_Proiz = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Datum_Kr_Proiz() As Date
            Get
                Return bDatum_Kr_Proiz
            End Get
            Set(ByVal Value As Date)
                If Value <> bDatum_Kr_Proiz Then
                    bDatum_Kr_Proiz = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Datum_Poc_Serv() As Date
            Get
                Return bDatPocServ
            End Get
            Set(ByVal Value As Date)
                If Value <> bDatPocServ Then
                    bDatPocServ = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Datum_Izdav() As Date
            Get
                Return bDatIzdav
            End Get
            Set(ByVal Value As Date)
                If Value <> bDatIzdav Then
                    bDatIzdav = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Kolic_Energ_Aktuel() As Decimal
            Get
                Return bKolic_Energ_Aktuel
            End Get
            Set(ByVal Value As Decimal)
                If Value <> bKolic_Energ_Aktuel Then
                    bKolic_Energ_Aktuel = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Kolic_Energ_Alt_Aktuel() As Decimal
            Get
                Return bKolic_Energ_Alt_Aktuel
            End Get
            Set(ByVal Value As Decimal)
                If Value <> bKolic_Energ_Alt_Aktuel Then
                    bKolic_Energ_Alt_Aktuel = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Kolic_Skart_Aktuel() As Decimal
            Get
                Return bKolic_Skart_Aktuel
            End Get
            Set(ByVal Value As Decimal)
                If Value <> bKolic_Skart_Aktuel Then
                    bKolic_Skart_Aktuel = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Potros_EdVreme() As Decimal
            Get
                Return bPotros_EdVreme
            End Get
            Set(ByVal Value As Decimal)
                If Value <> bPotros_EdVreme Then
                    bPotros_EdVreme = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Proc_Skart_Plan() As Decimal
            Get
                Return bProc_Skart_Plan
            End Get
            Set(ByVal Value As Decimal)
                If Value <> bProc_Skart_Plan Then
                    bProc_Skart_Plan = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Sifra_Rab() As String
            Get
                Return bSifra_Rab
            End Get
            Set(ByVal Value As String)
                If Value <> bSifra_Rab Then
                    bSifra_Rab = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Sifra_Rab_2() As String
            Get
                Return bSifra_Rab_2
            End Get
            Set(ByVal Value As String)
                If Value <> bSifra_Rab_2 Then
                    bSifra_Rab_2 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Garancija() As String
            Get
                Return bGarancija
            End Get
            Set(ByVal Value As String)
                If Value <> bGarancija Then
                    bGarancija = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property PonudaBr() As String
            Get
                Return bPonudaBr
            End Get
            Set(ByVal Value As String)
                If Value <> bPonudaBr Then
                    bPonudaBr = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property ImeKlient() As String
            Get
                Return bImeKlient
            End Get
            Set(ByVal Value As String)
                If Value <> bImeKlient Then
                    bImeKlient = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property ImaDDV() As String
            Get
                Return bImaDDV
            End Get
            Set(ByVal Value As String)
                ' Stored without a change check or ObrabCepnat. FixDDVProc reads it, and "N" means
                ' a zero tax rate.
                bImaDDV = Value
            End Set
        End Property

        Public Property AltBrojRN() As String
            Get
                Return bAltBrojRN
            End Get
            Set(ByVal Value As String)
                If Value <> bAltBrojRN Then
                    bAltBrojRN = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Dogovor() As String
            Get
                Return bDogovor
            End Get
            Set(ByVal Value As String)
                If Value <> bDogovor Then
                    bDogovor = Value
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

        Public Property Sifra_Prj() As String
            Get
                Return bSifra_Prj
            End Get
            Set(ByVal Value As String)
                If Value <> bSifra_Prj Then
                    bSifra_Prj = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Sifra_Art() As String
            Get
                Return bSifArt
            End Get
            Set(ByVal Value As String)
                If Value <> bSifArt Then
                    bSifArt = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property KontrSer() As String
            Get
                Return bKontrSer
            End Get
            Set(ByVal Value As String)
                If Value <> bKontrSer Then
                    bKontrSer = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Amount to charge. ZacuvajFra uses it as the invoice line's price and ZemiFraServisTipd
        ''' reads it back from the first invoice line.
        ''' </summary>
        Public Property ZaNaplata() As Decimal
            Get
                Return bZaNaplata
            End Get
            Set(ByVal Value As Decimal)
                If Value <> bZaNaplata Then
                    bZaNaplata = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        ''' <summary>
        ''' ZacuvajFra writes it into the invoice line's STUces, and loading reads it back from the
        ''' invoice or, in AutoAuto mode, from the cost document.
        ''' </summary>
        Public Property ProcRabat() As Decimal
            Get
                Return bProcRabat
            End Get
            Set(ByVal Value As Decimal)
                If Value <> bProcRabat Then
                    bProcRabat = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Datum_Dog() As Date
            Get
                Return bDatum_Dog
            End Get
            Set(ByVal Value As Date)
                If Value <> bDatum_Dog Then
                    bDatum_Dog = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Datum_Rok() As Date
            Get
                Return bDatum_Rok
            End Get
            Set(ByVal Value As Date)
                If Value <> bDatum_Rok Then
                    bDatum_Rok = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Tip_RabNal() As String
            Get
                Return bTip_RabNal
            End Get
            Set(ByVal Value As String)
                If Value <> bTip_RabNal Then
                    bTip_RabNal = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property FixTrosoci() As Decimal
            Get
                Return bFixTrosoci
            End Get
            Set(ByVal Value As Decimal)
                If bFixTrosoci <> Value Then
                    bFixTrosoci = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Pom_km() As Integer
            Get
                Return bPomKm
            End Get
            Set(ByVal Value As Integer)
                If bPomKm <> Value Then
                    bPomKm = Value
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

        Public Property TipOperacija() As String
            Get
                Return bTipOperacija
            End Get
            Set(ByVal Value As String)
                If Value <> bTipOperacija Then
                    bTipOperacija = Value
                    ObrabCepnat(True)
                End If
            End Set

        End Property

        Public Property AltSerBr1() As String
            Get
                Return bAltSerBr1
            End Get
            Set(ByVal Value As String)
                If Value <> bAltSerBr1 Then
                    bAltSerBr1 = Value
                    ObrabCepnat(True)
                End If
            End Set

        End Property

        Public Property AltSerBr2() As String
            Get
                Return bAltSerBr2
            End Get
            Set(ByVal Value As String)
                If Value <> bAltSerBr2 Then
                    bAltSerBr2 = Value
                    ObrabCepnat(True)
                End If
            End Set

        End Property

        'RNPole1

        Public Property RNPole1() As String
            Get
                Return bRNPole1
            End Get
            Set(ByVal Value As String)
                If Value <> bRNPole1 Then
                    bRNPole1 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNPole2

        Public Property RNPole2() As String
            Get
                Return bRNPole2
            End Get
            Set(ByVal Value As String)
                If Value <> bRNPole2 Then
                    bRNPole2 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNPole3

        Public Property RNPole3() As String
            Get
                Return bRNPole3
            End Get
            Set(ByVal Value As String)
                If Value <> bRNPole3 Then
                    bRNPole3 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNPole4

        Public Property RNPole4() As String
            Get
                Return bRNPole4
            End Get
            Set(ByVal Value As String)
                If Value <> bRNPole4 Then
                    bRNPole4 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNPole5

        Public Property RNPole5() As String
            Get
                Return bRNPole5
            End Get
            Set(ByVal Value As String)
                If Value <> bRNPole5 Then
                    bRNPole5 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNPole6

        Public Property RNPole6() As String
            Get
                Return bRNPole6
            End Get
            Set(ByVal Value As String)
                If Value <> bRNPole6 Then
                    bRNPole6 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNPole7

        Public Property RNPole7() As String
            Get
                Return bRNPole7
            End Get
            Set(ByVal Value As String)
                If Value <> bRNPole7 Then
                    bRNPole7 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNPole8

        Public Property RNPole8() As String
            Get
                Return bRNPole8
            End Get
            Set(ByVal Value As String)
                If Value <> bRNPole8 Then
                    bRNPole8 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNPole9

        Public Property RNPole9() As String
            Get
                Return bRNPole9
            End Get
            Set(ByVal Value As String)
                If Value <> bRNPole9 Then
                    bRNPole9 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNPole10

        Public Property RNPole10() As String
            Get
                Return bRNPole10
            End Get
            Set(ByVal Value As String)
                If Value <> bRNPole10 Then
                    bRNPole10 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNStikl1

        Public Property RNStikl1() As String
            Get
                Return bRNStikl1
            End Get
            Set(ByVal Value As String)
                If Value <> bRNStikl1 Then
                    bRNStikl1 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNStikl2

        Public Property RNStikl2() As String
            Get
                Return bRNStikl2
            End Get
            Set(ByVal Value As String)
                If Value <> bRNStikl2 Then
                    bRNStikl2 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNStikl3

        Public Property RNStikl3() As String
            Get
                Return bRNStikl3
            End Get
            Set(ByVal Value As String)
                If Value <> bRNStikl3 Then
                    bRNStikl3 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNStikl4

        Public Property RNStikl4() As String
            Get
                Return bRNStikl4
            End Get
            Set(ByVal Value As String)
                If Value <> bRNStikl4 Then
                    bRNStikl4 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNStikl5

        Public Property RNStikl5() As String
            Get
                Return bRNStikl5
            End Get
            Set(ByVal Value As String)
                If Value <> bRNStikl5 Then
                    bRNStikl5 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNStikl6

        Public Property RNStikl6() As String
            Get
                Return bRNStikl6
            End Get
            Set(ByVal Value As String)
                If Value <> bRNStikl6 Then
                    bRNStikl6 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNStikl7

        Public Property RNStikl7() As String
            Get
                Return bRNStikl7
            End Get
            Set(ByVal Value As String)
                If Value <> bRNStikl7 Then
                    bRNStikl7 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNStikl8

        Public Property RNStikl8() As String
            Get
                Return bRNStikl8
            End Get
            Set(ByVal Value As String)
                If Value <> bRNStikl8 Then
                    bRNStikl8 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNStikl9

        Public Property RNStikl9() As String
            Get
                Return bRNStikl9
            End Get
            Set(ByVal Value As String)
                If Value <> bRNStikl9 Then
                    bRNStikl9 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        'RNStikl10

        Public Property RNStikl10() As String
            Get
                Return bRNStikl10
            End Get
            Set(ByVal Value As String)
                If Value <> bRNStikl10 Then
                    bRNStikl10 = Value
                    ObrabCepnat(True)
                End If
            End Set
        End Property


        Public Property Sifra_Art_Sur() As String
            Get
                Return bSifArtSur
            End Get
            Set(ByVal Value As String)
                ' This setter, Lot and LotOdBrojRabNal call ObrabCepnat even when the value is
                ' unchanged.
                bSifArtSur = Value
                ObrabCepnat(True)
            End Set
        End Property

        Public Property Lot() As String
            Get
                Return bLot
            End Get
            Set(ByVal value As String)
                bLot = value
                ObrabCepnat(True)
            End Set
        End Property

        Public Property LotOdBrojRabNal() As Boolean
            Get
                Return bLotOdBrojRabNal
            End Get
            Set(ByVal value As Boolean)
                bLotOdBrojRabNal = value
                ObrabCepnat(True)
            End Set
        End Property

        Public Property AltKolicDali() As String
            Get
                Return bAltKolicDali
            End Get
            Set(ByVal value As String)
                ' Also filled from the org unit record by the Sifra_OeTros setter. Assigning here
                ' does not call ObrabCepnat.
                bAltKolicDali = value
            End Set
        End Property

        Public Property DoBrojSleden() As Integer
            Get
                Return bDoBrojSleden
            End Get
            Set(ByVal value As Integer)
                ' Read only by SledenBroj. A value of 0 or less means no limit.
                bDoBrojSleden = value
            End Set
        End Property

        Public Property Sifra_Kor() As String
            Get
                Return bSifra_Kor
            End Get
            Set(ByVal value As String)
                If value <> bSifra_Kor Then
                    bSifra_Kor = value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Set only from the org unit record when Sifra_OeTros changes.
        ''' </summary>
        Public ReadOnly Property Sifra_Oe_Whm_Tros() As Integer
            Get
                Return bSifra_Oe_Whm_Tros
            End Get
        End Property

        Public ReadOnly Property Sifra_Oe_Whm_Proiz() As Integer
            Get
                Return bSifra_Oe_Whm_Proiz
            End Get
        End Property

        Public Property Sifra_PProces() As String
            Get
                Return bSifra_PProces
            End Get
            Set(ByVal value As String)
                If value <> bSifra_PProces Then
                    bSifra_PProces = value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property Sifra_Linija() As String
            Get
                Return bSifra_Linija
            End Get
            Set(ByVal value As String)
                If value <> bSifra_Linija Then
                    bSifra_Linija = value
                    ObrabCepnat(True)
                End If
            End Set
        End Property

        Public Property PlanBrivalinLinija() As Decimal
            Get
                Return bPlanBrivalinLinija
            End Get
            Set(ByVal value As Decimal)
                ' Stored without ObrabCepnat. ParamOpst sends it only when it is not zero.
                bPlanBrivalinLinija = value
            End Set
        End Property

        Public Property SifraDokTrosok_OdMaska() As Integer
            Get
                Return wSifraDokTros_OdMaska
            End Get
            Set(ByVal value As Integer)
                ' ZemiTrosServis sets this and ZacuvajTros reads it. A value above zero replaces
                ' the configured cost document type.
                wSifraDokTros_OdMaska = value
            End Set
        End Property

#End Region

#Region "Shared"

        ''' <summary>
        ''' Finds an order's ID from its text key. With wPoluPrDali = "D" the lookup goes through
        ''' the primary-org procedure; otherwise a temporary BazaRabN loads the order. wRabNalId
        ''' changes only on success.
        ''' </summary>
        Public Shared Function NajdiRabNalId(ByVal wOe As String, ByVal wRabNal As String, _
                                             ByRef wRabNalId As Integer, ByVal wPoluPrDali As String) As Boolean
            If wPoluPrDali = "D" Then Return NajdiRabNalIdPoPrima(wOe, wRabNal, wRabNalId, wPoluPrDali)

            Dim RabNal As New BazaRabN
            Dim NasaG As Greski

            If RabNal.Podigni(wOe, wRabNal, PodigniOpcii.Postoecki, NasaG) Then
                wRabNalId = RabNal.RabNalId
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Looks up the ID through SP_PodigniRabnalPrim using the primary org code. wRabNalId is
        ''' set to 0 first and stays 0 when there is no row, when the return code is not 0, or when
        ''' an exception occurs.
        ''' </summary>
        Public Shared Function NajdiRabNalIdPoPrima(ByVal wOe As String, ByVal wRabNal As String, _
                                             ByRef wRabNalId As Integer, ByVal wPoluprDali As String) As Boolean

            Dim sqlRead As SqlClient.SqlDataReader
            Dim MojCmd As New SqlCommand
            Dim wPostoi As Boolean = False
            Dim wNaziv As String

            wNaziv = "SP_PodigniRabnalPrim"
            wRabNalId = 0

            Try

                With MojCmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = wNaziv
                    .Connection = cn
                    .Parameters.Clear()
                    ' Konv.TxtVoInt converts the text codes here, unlike the Convert calls in
                    ' ParamKluc.
                    .Parameters.Add(New SqlParameter("@Sifra_OEPrim", Konv.TxtVoInt(wOe)))
                    .Parameters.Add(New SqlParameter("@Broj_RabN", Konv.TxtVoInt(wRabNal)))
                    .Parameters.Add(New SqlParameter("@PoluprDali", wPoluprDali))
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                    sqlRead = .ExecuteReader(CommandBehavior.Default)
                    ' Only the first row's ID is used.
                    If sqlRead.Read Then
                        wRabNalId = Convert.ToInt32(sqlRead("RabNalID"))
                        wPostoi = True
                    End If
                    sqlRead.Close()

                    ' The return value is available only after the reader is closed.
                    If Convert.ToInt32(.Parameters("@Greska").Value) <> 0 Then
                        wPostoi = False
                        wRabNalId = 0
                    End If

                End With

            Catch ex As Exception
                wPostoi = False
                Windows.Forms.MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
                If Not sqlRead Is Nothing Then
                    If Not sqlRead.IsClosed Then sqlRead.Close()
                End If
            End Try

            Return wPostoi

        End Function


#End Region

#Region "DopolniRabNal"

        ''' <summary>
        ''' Extra steps for service order types A, B and C. Without AutoAuto it writes the receipt
        ''' document first. The cost document is always written. A closed order without AutoAuto
        ''' also gets its invoice and issue document. Other types do nothing.
        ''' </summary>
        Public Overrides Sub NaknadniObr(ByVal BeseSostojba As SostDataObj)
            If bTip_RabNal = "A" OrElse bTip_RabNal = "B" OrElse bTip_RabNal = "C" Then
                If Not TekParam.AutoAuto Then ZacuvajProiz(BeseSostojba, True)
                ZacuvajTros(BeseSostojba)
                ' The inner AutoAuto check repeats the outer one, so the invoice is written
                ' exactly when the order is closed and AutoAuto is off.
                If Not TekParam.AutoAuto AndAlso bDaliZatvoren = "D" Then
                    If Not TekParam.AutoAuto Then ZacuvajFra(BeseSostojba)
                    ZacuvajProiz(BeseSostojba, False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes the order's cost document. The type comes from proiz_tipd_trosok, replaced by the
        ''' stored mask value when that is above zero. The org unit comes from proiz_org_trosok,
        ''' replaced by ProizOrgTrosok and then by the order's own org unit. Returns True on every
        ''' path.
        ''' </summary>
        Private Function ZacuvajTros(ByVal BeseSostojba As SostDataObj) As Boolean
            'zeme odi na parametar za org enotata i tipd za troskoven dokument
            Dim wTipd As Integer = TekParam.ZemiInt("proiz_tipd_trosok")
            Dim wOdKom As String = TekParam.ZemiStr("rok_od_kom") 'odi na oeed
            Dim wRokTros As Integer = 0

            If wSifraDokTros_OdMaska > 0 Then
                wTipd = wSifraDokTros_OdMaska
            End If

            ' No cost document type means nothing to write, and this counts as success.
            If wTipd <= 0 Then Return True
            Dim wSifOe As Integer = TekParam.ZemiInt("proiz_org_trosok")
            If ProizOrgTrosok <> "" Then wSifOe = Konv.TxtVoInt(ProizOrgTrosok)
            ' Later overrides win. Example: proiz_org_trosok 4, ProizOrgTrosok "7" and
            ' ServisFraOrgRabNal "D" with the order's org "2" give org 2.
            If TekParam.ServisFraOrgRabNal = "D" Then wSifOe = Konv.TxtVoInt(bSifraOeTros)
            If wSifOe <= 0 Then Return True
            Dim NasaGreska As Greski

            ' When rok_od_kom is "D", the due term comes from the customer record's Rok_Dosp;
            ' otherwise it stays 0.
            If wOdKom = "D" Then
                Dim wKupObj As New BazaKomint
                If wKupObj.Podigni(bSifra_Kup, PodigniOpcii.Postoecki, NasaGreska) Then
                    wRokTros = wKupObj.Rok_Dosp
                End If
            End If

            Dim DokObj As New BazaDokRabNal
            Dim wDanCena As String = "N"
            Dim wDanMagCena As String = "N"


            With DokObj
                .Sifra_oe = wSifOe.ToString
                .Sifra_dok = wTipd.ToString
                .Broj_dok = bBrojRabN
                ' The cost document carries the close date, while ZacuvajProiz uses the open date.
                .Datum_dok = bDatum_Zatv
                .PovekeObidi = False
                .Sifra_Kup = bSifra_Kup
                .TipRabStav = "T"
                .BrojRabN = BrojRabN
                .RabNalId = RabNalId
                .Rok = wRokTros
                If TekParam.AutoAuto Then
                    .SpecFormaPec = "V"
                    .TekstPosle = bTekstPosle
                End If
                ' The lines are taken as stored, usually loaded earlier by ZemiTrosServis.
                ' NajdiSmestiZbirovi is then called with "N" for both price-given flags.
                .Stavki = bStavkiStavr
                If TekParam.Zemjod = "D" Then
                    .Sifra_Mas = bSifArt
                    .SifraMas = bSifArt
                End If
                .NajdiSmestiZbirovi(wDanCena, wDanMagCena, "")
            End With


            Dim NasaGreskaDok As Greski
            Dim wOK As Boolean
            wOK = DokObj.Zacuvaj(NasaGreskaDok)


            ' In AutoAuto mode the saved document's record also gets the order's article code as
            ' its alternate number, through ZacuvajDokrAltBroj.
            If TekParam.AutoAuto Then ZacuvajDokrAltBroj(DokObj.DokrID, bSifArt)

            ' When the document object reports OdmaAz as "D", OtvKniz runs first and then
            ' AzurDokumenti for that single document number. The text box is emptied between the
            ' two calls.
            If DokObj.OdmaAz = "D" Then
                Dim BO1 As OpstTextBox
                Dim wPostoi As Boolean
                BO1 = New OpstTextBox

                ObrOtvKniz.OtvKniz(DokObj.Sifra_oe, DokObj.Sifra_dok, Konv.TxtVoInt(DokObj.Broj_dok), _
                                   Konv.TxtVoInt(DokObj.Broj_dok), "", "", BO1, True, 0)
                BO1.Text = ""
                wPostoi = obrKniz.AzurDokumenti(DokObj.Sifra_oe, DokObj.Sifra_dok, DokObj.Broj_dok, DokObj.Broj_dok, _
                                      DokObj.Datum_dok, DokObj.Datum_dok, "", BO1, Nothing, "", False, False, 0, "", "")
            End If

            Return True
        End Function

        ''' <summary>
        ''' Writes the receipt (wDaliVlez = True) or issue document as a single line with quantity
        ''' 1, dated with the open date. Returns at once when ServisPriemAparat is "N" or the
        ''' configured type for that direction is 0 or less.
        ''' </summary>
        Private Function ZacuvajProiz(ByVal BeseSostojba As SostDataObj, ByVal wDaliVlez As Boolean) As Boolean
            If TekParam.ServisPriemAparat = "N" Then Return True
            'zeme odi na parametar za org enotata i tipd za troskoven dokument
            Dim wTipd As Integer
            If wDaliVlez Then
                wTipd = TekParam.ZemiInt("proiz_tipd_proizv")
            Else
                wTipd = TekParam.ZemiInt("proiz_tipd_izlez")
            End If

            If wTipd <= 0 Then Return True
            Dim wCeni As String
            wCeni = TekParam.ZemiStr("CeniServisProiz")
            Dim DokObj As New BazaDokRabNal

            Dim wDanCena As String = "N"
            Dim wDanMagCena As String = "N"
            With DokObj
                .Sifra_oe = Me.bSifraOeTros
                .Sifra_dok = wTipd.ToString
                .Broj_dok = Me.bBrojRabN
                .Datum_dok = bDatum_Otv
                .PovekeObidi = False
                .Sifra_Kup = bSifra_Kup
                If wDaliVlez Then
                    .TipRabStav = "V"
                Else
                    .TipRabStav = "I"
                End If
                .BrojRabN = BrojRabN
                .RabNalId = RabNalId
                If TekParam.Zemjod = "D" Then
                    .Sifra_Mas = bSifArt
                    .SifraMas = bSifArt
                End If
                Dim wStavki(0) As Stavr
                With wStavki(0)
                    .STRBr = 1

                    ' With Zemjod = "D" the line uses the article from the Art_Servis parameter,
                    ' and the order's article goes to the Sifra_Mas fields; otherwise the line
                    ' uses the order's article.
                    If TekParam.Zemjod = "D" Then
                        .STSifra_Art = TekParam.ZemiStr("Art_Servis")
                    Else
                        .STSifra_Art = bSifArt
                    End If

                    .STKolic = 1
                    .STKontrSer = bKontrSer
                    .STDokCena = 0
                    .STDanDokCena = wDanCena
                    .STMagCena = 0
                    .STDanMagCena = wDanMagCena
                    .STPTar = "1"


                    ' Same rate rule as FixDDVProc, without the ImaDDV check: the configured
                    ' default when it is not zero, otherwise 18.
                    If TekParam.Def_POsn_RabN <> 0 Then
                        .STPOsn = TekParam.Def_POsn_RabN
                        .STPOsnPren = TekParam.Def_POsn_RabN
                    Else
                        .STPOsn = 18
                        .STPOsnPren = 18
                    End If


                    ' With CeniServisProiz = "K", price, tariff and rate come from
                    ' UnvMater.NajdiCeniITar for the order's org unit and article, replacing the
                    ' zero prices set above.
                    If wCeni = "K" Then
                        Dim wCenBezDDV As Decimal
                        Dim wDanCenBezDDV As String
                        Dim wPOsnov As Decimal
                        Dim wSifTar As String

                        UnvMater.NajdiCeniITar(bSifraOeTros, bSifArt, wCenBezDDV, wSifTar, wPOsnov, "", "", wDanCenBezDDV, "", "")
                        .STDokCena = wCenBezDDV
                        .STDanDokCena = wDanCenBezDDV
                        .STMagCena = wCenBezDDV
                        .STDanMagCena = wDanCenBezDDV
                        .STPTar = wSifTar
                        .STPOsn = wPOsnov
                        .STPOsnPren = wPOsnov
                    End If


                    If wDaliVlez Then
                        .STVlIzl = "V"
                    Else
                        .STVlIzl = "I"
                    End If
                    .STUces = 0
                    .STDobav = ""
                    .STCenaIznos = "N"
                    .STKod_Danok = "D"
                    .STTros = ""
                    .STImeMat = ""
                    .STEdMera = ""
                End With
                .Stavki = wStavki
                .NajdiSmestiZbirovi(wDanCena, wDanMagCena, "")
            End With

            Dim NasaGreska As Greski
            Dim wOK As Boolean
            wOK = DokObj.Zacuvaj(NasaGreska)

            Return True
        End Function

        ''' <summary>
        ''' Writes the invoice, or the record document for warranty orders. Both existing documents
        ''' for this order number are deleted first, so a change of type does not leave the old one
        ''' behind. Returns True on every path.
        ''' </summary>
        Private Function ZacuvajFra(ByVal BeseSostojba As SostDataObj) As Boolean

            Dim wTipdFra As Integer = TekParam.ZemiInt("proiz_tipd_fra")
            Dim wTipdZapis As Integer = TekParam.ZemiInt("proiz_tipd_zapisn")
            Dim wOdKom As String = TekParam.ZemiStr("rok_od_kom") 'odi na oeed
            Dim wRokFra As Integer = 0

            ' Returns when neither type is configured. The deletes below run for each type that is
            ' configured, before the type is chosen.
            If wTipdFra <= 0 AndAlso wTipdZapis <= 0 Then Return True
            Dim wArtFra As String = TekParam.ZemiStr("proiz_sifart_fra")
            If wTipdFra > 0 Then IzbrisiFra(wTipdFra)
            If wTipdZapis > 0 Then IzbrisiFra(wTipdZapis)
            Dim wTipd As Integer
            ' Garancija = "D" picks the record type. Example: invoice type 5, record type 0 and a
            ' warranty order give type 0, so after the deletes nothing is written.
            If bGarancija = "D" Then
                wTipd = wTipdZapis
            Else
                wTipd = wTipdFra
            End If

            If wTipd <= 0 Then Return True
            Dim NasaGreska As Greski

            If wOdKom = "D" Then
                Dim wKupObj As New BazaKomint
                If wKupObj.Podigni(bSifra_Kup, PodigniOpcii.Postoecki, NasaGreska) Then
                    wRokFra = wKupObj.Rok_Dosp
                End If
            End If

            Dim DokObj As New BazaDokRabNal
            Dim wReverseCharge As String
            Dim wReverseChargeKupac As String
            ' Both price-given flags are "D", and these same values are passed to
            ' NajdiSmestiZbirovi below.
            wReverseCharge = "D"
            wReverseChargeKupac = "D"

            With DokObj
                .Sifra_oe = Me.bSifraOeTros
                .Sifra_dok = wTipd.ToString
                .Broj_dok = Me.bBrojRabN
                .Datum_dok = bDatum_Zatv
                .PovekeObidi = False
                .Sifra_Kup = bSifra_Kup
                .Rok = wRokFra
                .TipRabStav = "F"
                .BrojRabN = BrojRabN
                .RabNalId = RabNalId
                If TekParam.AutoAuto Then .SpecFormaPec = "V"
                If TekParam.Zemjod = "D" Then
                    .Sifra_Mas = bSifArt
                    .SifraMas = bSifArt
                End If
                Dim wStavki(0) As Stavr
                With wStavki(0)
                    .STRBr = 1
                    .STSifra_Art = wArtFra
                    .STKolic = 1
                    .STKontrSer = ""
                    ' One invoice line with quantity 1, priced at the amount to charge, with
                    ' bProcRabat in STUces and the rate from FixDDVProc.
                    .STDokCena = bZaNaplata
                    .STDanDokCena = wReverseCharge
                    .STMagCena = bZaNaplata
                    .STDanMagCena = wReverseChargeKupac
                    .STPTar = "1"
                    Dim wProcDDV As Decimal
                    wProcDDV = FixDDVProc()
                    .STPOsn = wProcDDV
                    .STPOsnPren = wProcDDV
                    .STVlIzl = "I"
                    .STUces = bProcRabat
                    .STDobav = ""
                    .STCenaIznos = "N"
                    .STKod_Danok = "D"
                    .STTros = ""
                    .STImeMat = ""
                    .STEdMera = ""
                End With
                .Stavki = wStavki
                .NajdiSmestiZbirovi(wReverseCharge, wReverseChargeKupac, "")
            End With

            Dim NasaGreskaDok As Greski
            Dim wOK As Boolean
            wOK = DokObj.Zacuvaj(NasaGreskaDok)

            ' When OdmaAz is "D", AzurDokumenti runs for the new document without a call to
            ' OtvKniz before it, unlike ZacuvajTros.
            If DokObj.OdmaAz = "D" Then
                Dim BO1 As OpstTextBox
                Dim wPostoi As Boolean
                BO1 = New OpstTextBox
                BO1.Text = ""
                wPostoi = obrKniz.AzurDokumenti(DokObj.Sifra_oe, DokObj.Sifra_dok, DokObj.Broj_dok, DokObj.Broj_dok, _
                                      DokObj.Datum_dok, DokObj.Datum_dok, "", BO1, Nothing, "", False, False, 0, "", "")
            End If

            Return True
        End Function

        ''' <summary>
        ''' Deletes the document of the given type that carries this order's org unit and number. It
        ''' exits when SostObj does not report the document as defined from the database, and calls
        ''' OtvKniz before Brisi when OdmaAz is "D".
        ''' </summary>
        Private Sub IzbrisiFra(ByVal wTipdFra As Integer)
            Dim FraObj As New BazaDokRabNal

            With FraObj
                .Sifra_oe = bSifraOeTros
                .Sifra_dok = wTipdFra.ToString
                .Broj_dok = bBrojRabN
                .PovekeObidi = False
                'ne mora da se provera, dokolku ne postoi skokni na dno
                If .SostObj <> SostDataObj.DefiniranOdBaza Then Exit Sub
                'Izbrisi doc

                Dim NasaGreska As Greski

                If .OdmaAz = "D" Then
                    Dim BO1 As OpstTextBox
                    BO1 = New OpstTextBox
                    ObrOtvKniz.OtvKniz(.Sifra_oe, .Sifra_dok, Konv.TxtVoInt(.Broj_dok), _
                                       Konv.TxtVoInt(.Broj_dok), "", "", BO1, True, 0)

                End If

                .Brisi(NasaGreska)
            End With
        End Sub

        ''' <summary>
        ''' Public version of the same delete steps for a cost document type, using the order's own
        ''' org unit.
        ''' </summary>
        Public Sub IzbrisiTros(ByVal wTipdTros As Integer)
            Dim TrosObj As New BazaDokRabNal

            With TrosObj
                .Sifra_oe = bSifraOeTros
                .Sifra_dok = wTipdTros.ToString
                .Broj_dok = bBrojRabN
                .PovekeObidi = False
                'ne mora da se provera, dokolku ne postoi skokni na dno
                If .SostObj <> SostDataObj.DefiniranOdBaza Then Exit Sub
                'Izbrisi doc

                Dim NasaGreska As Greski

                If .OdmaAz = "D" Then
                    Dim BO1 As OpstTextBox
                    BO1 = New OpstTextBox
                    ObrOtvKniz.OtvKniz(.Sifra_oe, .Sifra_dok, Konv.TxtVoInt(.Broj_dok), _
                                       Konv.TxtVoInt(.Broj_dok), "", "", BO1, True, 0)

                End If

                .Brisi(NasaGreska)

            End With
        End Sub

        ''' <summary>
        ''' Load-side mirror of NaknadniObr. For types A, B and C it reads values back from the
        ''' receipt, cost and invoice documents, skipping receipt and invoice in AutoAuto mode.
        ''' </summary>
        Protected Overrides Sub PodigniExtraDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
            If bTip_RabNal = "A" OrElse bTip_RabNal = "B" OrElse bTip_RabNal = "C" Then
                If Not TekParam.AutoAuto Then ZemiPriemServis(cnTek)
                ZemiTrosServis(cnTek)
                If Not TekParam.AutoAuto Then ZemiFraServis(cnTek)
            End If
        End Sub

        ''' <summary>
        ''' Loads the cost document's lines into bStavkiStavr. It uses the same type and org unit
        ''' rules as ZacuvajTros, so the document read here is the one that method writes.
        ''' </summary>
        Private Function ZemiTrosServis(ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
            Dim wSifOe As Integer

            Dim wTipd As Integer = TekParam.ZemiInt("proiz_tipd_trosok")

            If TekParam.Vnesi_Proiz_TipDok_Tros = "D" Then
                Dim wBroj1 As Integer
                wBroj1 = 0
                ' When Vnesi_Proiz_TipDok_Tros is "D", the type already linked to this RabNalID
                ' with role "T" is used and kept in SifraDokTrosok_OdMaska, so a later ZacuvajTros
                ' writes the same type.
                If BazaDokRabNal.ZemiDokRabNalTip(RabNalId, "T", 0, 0, wBroj1, 0) Then wTipd = wBroj1 : SifraDokTrosok_OdMaska = wBroj1
            End If

            If wTipd <= 0 Then Return True
            wSifOe = TekParam.ZemiInt("proiz_org_trosok")
            If ProizOrgTrosok <> "" Then wSifOe = Konv.TxtVoInt(ProizOrgTrosok)
            If TekParam.ServisFraOrgRabNal = "D" Then wSifOe = Konv.TxtVoInt(bSifraOeTros)
            If wSifOe <= 0 Then Return True

            Dim tDeklObj As BazaDokRabNal
            tDeklObj = New BazaDokRabNal

            With tDeklObj
                .Sifra_oe = wSifOe.ToString
                .Sifra_dok = wTipd.ToString
                .Broj_dok = bBrojRabN
                ' The lines are read after the key properties are set on the document object. In
                ' AutoAuto mode the first line's STUces also fills bProcRabat.
                bStavkiStavr = .Stavki
                If TekParam.AutoAuto AndAlso Not .Stavki Is Nothing AndAlso .Stavki.Length > 0 Then _
                  bProcRabat = .Stavki(0).STUces
            End With

            Return True
        End Function

        ''' <summary>
        ''' Reads article and serial back from the first line of the receipt document that
        ''' ZacuvajProiz writes. It skips when receipts are off or no type is configured.
        ''' </summary>
        Private Function ZemiPriemServis(ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
            If TekParam.ServisPriemAparat = "N" Then Return True
            Dim wSifDok As Integer
            Dim tProizObj As BazaDokRabNal

            wSifDok = TekParam.ZemiInt("proiz_tipd_proizv")
            If wSifDok <= 0 Then Return True

            tProizObj = New BazaDokRabNal

            With tProizObj
                .Sifra_oe = bSifraOeTros
                .Sifra_dok = wSifDok.ToString
                .Broj_dok = bBrojRabN
                If .SostObj = SostDataObj.DefiniranOdBaza AndAlso _
                    Not .Stavki Is Nothing AndAlso .Stavki.Length > 0 Then
                    ' With Zemjod = "D" the receipt line holds the Art_Servis article, so the
                    ' order's article is not replaced from it.
                    If Not TekParam.Zemjod = "D" Then bSifArt = .Stavki(0).STSifra_Art
                    bKontrSer = .Stavki(0).STKontrSer
                End If

            End With

            Return True
        End Function

        ''' <summary>
        ''' Tries the invoice type first and then the record type; the first document found with
        ''' lines gives the charged amount and discount.
        ''' </summary>
        Private Function ZemiFraServis(ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean

            Dim wTipdFra As Integer = TekParam.ZemiInt("proiz_tipd_fra")
            Dim wTipdZapis As Integer = TekParam.ZemiInt("proiz_tipd_zapisn")

            If ZemiFraServisTipd(cnTek, wTipdFra) Then Exit Function

            If ZemiFraServisTipd(cnTek, wTipdZapis) Then Exit Function

        End Function

        ''' <summary>
        ''' Returns True only when a document of this type exists for the order and has at least one
        ''' line. Its first line's price and STUces go into bZaNaplata and bProcRabat, matching how
        ''' ZacuvajFra fills them.
        ''' </summary>
        Private Function ZemiFraServisTipd(ByVal cnTek As System.Data.SqlClient.SqlConnection, ByVal wTipdFra As Integer) As Boolean
            If wTipdFra <= 0 Then Return False
            Dim tFraObj As BazaDokRabNal

            tFraObj = New BazaDokRabNal

            With tFraObj
                .Sifra_oe = bSifraOeTros
                .Sifra_dok = wTipdFra.ToString
                .Broj_dok = bBrojRabN
                If .SostObj = SostDataObj.DefiniranOdBaza AndAlso _
                    Not .Stavki Is Nothing AndAlso .Stavki.Length > 0 Then
                    bZaNaplata = .Stavki(0).STDokCena
                    bProcRabat = .Stavki(0).STUces
                    Return True
                End If
            End With
            Return False
        End Function

#End Region

#Region "Zatvori Rn"

        ''' <summary>
        ''' Closes an order directly in the database through sp_Zatvori_RabNal, without loading an
        ''' object. Non-numeric key text throws inside the Try and gives False with a message box.
        ''' </summary>
        Public Shared Function ZatvoriRabNal(ByVal wSifNal As String, ByVal wBrNal As String, ByVal wDatumZatv As Date) As Boolean
            Dim MojCmd As New SqlClient.SqlCommand
            Try
                With MojCmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Zatvori_RabNal"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_oeRab", Convert.ToInt16(wSifNal)))
                    .Parameters.Add(New SqlParameter("@Broj_RabN", Convert.ToInt32(wBrNal)))
                    .Parameters.Add(New SqlParameter("@Datum_Zatv", wDatumZatv))
                    .ExecuteNonQuery()

                End With

                Return True
            Catch Ex As Exception
                MsgBox(Ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Stores an alternate number on a saved document by its ID. ZacuvajTros calls this in
        ''' AutoAuto mode. Errors give a message box and False.
        ''' </summary>
        Public Shared Function ZacuvajDokrAltBroj(ByVal wDokrId As Integer, ByVal wAltBroj As String) As Boolean
            Dim MojCmd As New SqlClient.SqlCommand
            Try
                With MojCmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Zacuvaj_Dokr_AltBroj"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@DokrId", wDokrId))
                    .Parameters.Add(New SqlParameter("@AltBroj", wAltBroj))
                    .ExecuteNonQuery()

                End With

                Return True
            Catch Ex As Exception
                MsgBox(Ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Tax rate for invoice lines: 0 when ImaDDV is "N"; otherwise Def_POsn_RabN when it is not
        ''' zero, else 18. Example: ImaDDV "D" with a default of 0 gives 18.
        ''' </summary>
        Public Function FixDDVProc() As Decimal
            If bImaDDV = "N" Then Return 0
            If TekParam.Def_POsn_RabN <> 0 Then
                Return TekParam.Def_POsn_RabN
            Else
                Return 18
            End If
        End Function

#End Region

        ''' <summary>
        ''' Builds a comma-separated list of documents linked to the order, each formatted by
        ''' UnvFormat.OeDokBroj, with ProvSite passed through to the procedure. Returns True when
        ''' the query completes, even with no rows.
        ''' </summary>
        Public Shared Function VidiProknDok(ByVal wRabNalId As Integer, ByRef wListaDok As String, ByVal ProvSite As String) As Boolean

            Dim sqlRead As SqlClient.SqlDataReader
            Dim MojCmd As New SqlClient.SqlCommand
            Dim wPostoi As Boolean = False
            Try

                With MojCmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "SP_Daj_List_AzDok_RabNal"

                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@RabNalId", wRabNalId))
                    .Parameters.Add(New SqlParameter("@ProvSite", ProvSite))

                End With

                sqlRead = MojCmd.ExecuteReader(CommandBehavior.Default)

                ' The list is emptied only after the reader opens. If the query fails, wListaDok
                ' keeps the text the caller passed in.
                wListaDok = ""

                With sqlRead
                    While .Read
                        ' A separator is added before every entry except the first. Example: three
                        ' rows give "a, b, c".
                        If wListaDok <> "" Then wListaDok = wListaDok & ", "
                        wListaDok = wListaDok & UnvFormat.OeDokBroj(Konv.ObjVoStr(sqlRead("Sifra_Oe")), _
                                        Konv.ObjVoStr(sqlRead("Sifra_Dok")), Konv.ObjVoStr(sqlRead("Broj_Dok")))

                    End While
                End With

                sqlRead.Close()
                wPostoi = True

            Catch ex As Exception
                ' Any error is swallowed here and shows up only as a False result.
                Try
                    sqlRead.Close()
                Catch exinner As Exception
                End Try
            End Try

            Return wPostoi
        End Function

        ''' <summary>
        ''' Fills the header from an order document. The deadline is the order date plus its Rok in
        ''' days; for example, Rok 30 gives the date 30 days after the order date. Lines are copied
        ''' only when DaliStavki is True, and the location is trimmed before filtering.
        ''' </summary>
        Public Sub KopirajOdDrugNar(ByVal DrugObj As BazaNaracki, ByVal DaliStavki As Boolean, ByVal wNacinZatv As String, _
                                    ByVal wLokac As String)
            ''felduvanje na zaglavje i lokac na odreden artikal
            bDogovor = DrugObj.Identif_Br
            bSifra_Kup = DrugObj.Sifra_Kup
            bDatum_Otv = DrugObj.Datum_dok
            bDatum_Rok = DateAdd(DateInterval.Day, DrugObj.Rok, DrugObj.Datum_dok)
            bImeKlient = DrugObj.SifraOper

            If DaliStavki Then
                KopirajStavkiOdNar(DrugObj, wNacinZatv, wLokac.Trim)
            End If

        End Sub

        ''' <summary>
        ''' Copies order lines into the work order lines, keeping only those at the given location,
        ''' or all of them when the location is empty. Each copied line gets article, quantity,
        ''' serial, name, unit and declaration mark, and its other fields keep their defaults.
        ''' </summary>
        Private Sub KopirajStavkiOdNar(ByVal DrugObj As BazaNaracki, ByVal wNacinZatv As String, ByVal wLokac As String)
            ' An order without lines leaves the work order with Nothing, which the save treats as
            ' no lines.
            If DrugObj.Stavki Is Nothing Then
                bRabNStavki = Nothing
                Exit Sub
            End If

            ' The array starts at the full order size and is cut to the number kept once the loop
            ' ends.
            ReDim bRabNStavki(UBound(DrugObj.Stavki))
            Dim U As Integer
            Dim I As Integer
            Dim L As Integer
            Dim Sta As StaNaracki
            U = 0
            For I = 0 To UBound(DrugObj.Stavki)
                'zemi stavka
                Sta = DrugObj.Stavki(I)
                'zemi ja lokacijata
                If wLokac = "" OrElse wLokac = Sta.STLokacija Then
                    ' U counts the kept lines and L = U - 1 is where the next one goes, so kept
                    ' lines stay packed at the front in their original order.
                    U = U + 1
                    L = U - 1
                    bRabNStavki(L).StSifra_Art = Sta.STSifra_Art
                    bRabNStavki(L).StKolic = Sta.STKolic
                    bRabNStavki(L).StKontrSer = Sta.STKontrSer
                    bRabNStavki(L).StImeArt = Sta.STImeArt
                    bRabNStavki(L).StEdMera = Sta.STSEdmera
                    bRabNStavki(L).StOzn_Dekl = Sta.STOzn_Dekl
                End If
            Next
            ' Cuts the array to the kept lines. Example: 5 order lines with 2 at location "A" give
            ' indices 0 to 1. When none match, U - 1 = -1 leaves an empty array.
            ReDim Preserve bRabNStavki(U - 1)

        End Sub

#Region "Strukturi"

        ''' <summary>
        ''' One worker-hour row. CistoDodatnoNov saves empty codes and zero hours or rate as null,
        ''' and ImeRab is only read for display.
        ''' </summary>
        Public Structure RabCasoviSt
            Public Sifra_Rab As String
            Public ImeRab As String
            Public Datum As Date
            Public Operac As String
            Public RabCasovi As Decimal
            Public CenaCas As Decimal
        End Structure

        ''' <summary>
        ''' One work order line. SRNID is the database ID that the insert returns, and it links
        ''' colour/size rows to this line.
        ''' </summary>
        Public Structure RabNStavki
            Public StSifra_Art As String
            Public StKolic As Decimal
            Public StCena As Decimal
            Public StKontrSer As String
            Public StKolic_Repro As Decimal
            Public StProizv_EdVreme As Decimal
            Public StPotros_EdVreme As Decimal
            Public StSir_Hilz As Decimal
            Public StOpis_StaRab As String
            Public StProc_Proiz_Od_Repro As Decimal
            Public StProc_Skart_Plan As Decimal
            Public StKolic_Energ_Aktuel As Decimal
            Public StKolic_Energ_Alt_Aktuel As Decimal
            Public StKolic_Skart_Aktuel As Decimal
            Public StOzn_Dekl As String
            Public StAltKolic As Decimal
            Public SRNID As Integer

            'se cita za opis na stavka
            Public StImeArt As String
            Public StEdMera As String

        End Structure


        ''' <summary>
        ''' One colour/size quantity for a line, matched to its line by StSifra_Art when saved.
        ''' </summary>
        Public Structure RabNalStavPelveLin
            Public StSifra_Art As String
            Public SRNID As Integer
            Public StSifBoja As String
            Public StImeBoja As String
            Public StSifVel As String
            Public stImeVel As String
            Public StKolic As Decimal
            Public StCena As Decimal
            Public StOpis_StaRab As String

            'se cita za listanje
            Public StImeArt As String
            Public StEdMera As String

            ''' <summary>
            ''' DodeliStavkiOdReaderPelveLin does not fill these two fields, and CistoDodatnoNov
            ''' does not send them.
            ''' </summary>
            Public StSifra_Tar As String
            Public StProcOsn As Decimal
        End Structure

#End Region
    End Class
