' Keeps one header record, its two BazaDokRabNal documents (MojDokrTros and MojDokrProiz) and its
' per-article characteristic rows in step with the database through stored procedures. Setting
' Sifra_OeTros and BrojRabN forms the key and loads the header, after which PodigniDodatno loads
' both documents and the characteristic rows. After an insert, SmestiID reads the ID and number
' that ParamNov asks the procedure to return and pushes them into both documents. DodatnoNovIzm
' then saves the documents and detail rows inside the caller's transaction. The RabNalGenZapTek
' flag switches every header procedure to its _Zap variant and skips the detail rows, while price
' and warehouse settings come from BazaOrgEd for each of the two OE codes.
Imports System.Data.SqlClient
Public Class BazaZapPrerab
    Inherits BazaOpstObj
    ''' <summary>
    ''' Raised after each load through the public Podigni overload or SebePodigni, whether or not
    ''' the load succeeded.
    ''' </summary>
    Public Event DodeliOdObj()
    Private WithEvents MojNalog As New BazaNalozi
    ''' <summary>
    ''' Default document codes for the two documents. The current codes bSifraDokTros and
    ''' bSifraDokProiz start from them and DrugoReset restores them, so changing a default through
    ''' StaviDefSifraDok* also changes the code used from then on.
    ''' </summary>
    Dim bDefSifraDokTros As String = "191"
    Dim bDefSifraDokProiz As String = "192"
    Dim bSifraDokTros As String = bDefSifraDokTros
    Dim bSifraDokProiz As String = bDefSifraDokProiz
    Dim bSifraOeTros As String
    Dim bSifraOeProiz As String
    Dim bBrojRabN As String
    Dim bRabNalID As Integer
    Dim bRabNalID_Zap As Integer
    Dim bOpis As String
    Dim bDatum_Otv As Date
    Dim bDatum_Zatv As Date
    Dim bTekstPosle As String
    Dim bZabel As String
    Dim bAltBrojRN As String
    Dim bDogovor As String
    Dim bSifra_Kup As String
    Dim bDatum_Dog As Date
    Dim bDatum_Rok As Date
    Dim bSoDanok As Boolean = False
    ''' <summary>
    ''' Key used only by the public Podigni overload: ParamKluc_OdParam sends these values instead
    ''' of the object's own key fields.
    ''' </summary>
    Dim pSifra_oe As String
    Dim pBrojRabN As String
    ''' <summary>
    ''' Both documents are created once with the object; DrugoReset empties them with Odnovo instead
    ''' of creating new ones, so outside holders of MojDokrTrosObj or MojDokrProizObj keep seeing
    ''' the same instances.
    ''' </summary>
    Dim MojDokrTros As New BazaDokRabNal
    Dim MojDokrProiz As New BazaDokRabNal
    Dim bOEDanCenaTros As String
    Dim bOEDanCenaProiz As String
    Dim bOEAltKolicTros As String
    Dim bOEAltKolicProiz As String
    Dim bVleciPlanskaCProiz As String
    Dim bDanCenaTros As String
    Dim bDanCenaProiz As String
    Dim bDanMagCenaTros As String
    Dim bDanMagCenaProiz As String
    Dim bLotoviEvidProiz As String
    Dim bLotoviEvidTros As String
    Dim bVleciKatProsOETros As String
    Dim bWHM_1LokTros As String
    Dim bWHM_1LokProiz As String
    Dim bSifra_Oe_Whm_Tros As Integer
    Dim bSifra_Oe_Whm_Proiz As Integer
    Dim bSamoNabCNaVlezOEProiz As String
    Dim bPomosen As String
    Dim bBrGotovi As Integer
    Dim bSemaFix As Integer
    Dim bSemaSurovGotov As String
    Dim bGrupaDokRab As Integer
    Dim bSifraSmena As String
    Dim bSifra_PFaza As String
    Dim bKolicToplo As Decimal
    Dim bDoBrojSledenzp As Integer = 0
    ''' <summary>
    ''' When True, every header procedure is swapped for its _Zap variant and the output ID goes to
    ''' bRabNalID_Zap. The StaRabNal and characteristic rows are then neither written, deleted nor
    ''' loaded.
    ''' </summary>
    Dim bRabNalGenZapTek As Boolean
    Dim bLot As String

    ''' <summary>
    ''' One characteristic row for an article: the Sifra_Karakt code with its decimal value DVredn
    ''' and text value CVredn. ImeArt and SkrOzn are filled only on load and are not written back by
    ''' DodajStaRabNKarakt.
    ''' </summary>
    Structure sStaRabNKarakt
        Dim Sifra_Art As String
        Dim KontrSer, TokenKontr As String
        Dim ImeArt As String
        Dim Sifra_Karakt As String
        Dim SkrOzn As String
        Dim DVredn As Decimal
        Dim CVredn As String
    End Structure
    ''' <summary>
    ''' Nothing when there are no rows; otherwise SmestiStavkiSK sizes it exactly to the row count.
    ''' DodajStaRabNKarakt skips entries whose Sifra_Art or Sifra_Karakt is empty.
    ''' </summary>
    Public bStaRabNKarakt() As sStaRabNKarakt
    ''' <summary>
    ''' Raised by SrediBroj only when a non-empty number is actually cleared.
    ''' </summary>
    Event SmenetBroj()
    Public Overrides Function InternoIme() As String
        Return "RabNal"
    End Function

    Public Property RabNalGenZapTek() As Boolean
        Get
            Return bRabNalGenZapTek
        End Get
        Set(ByVal Value As Boolean)
            bRabNalGenZapTek = Value
        End Set
    End Property

    Public ReadOnly Property DefSifraDokTros() As String
        Get
            Return bDefSifraDokTros
        End Get
    End Property
    Public ReadOnly Property DefSifraDokProiz() As String
        Get
            Return bDefSifraDokProiz
        End Get
    End Property

    ''' <summary>
    ''' Replaces the default and the current Tros document code at once, so a later DrugoReset keeps
    ''' the new value.
    ''' </summary>
    Public WriteOnly Property StaviDefSifraDokTros() As String
        Set(ByVal Value As String)
            bDefSifraDokTros = Value
            bSifraDokTros = bDefSifraDokTros
        End Set
    End Property

    Public WriteOnly Property StaviDefSifraDokProiz() As String
        Set(ByVal Value As String)
            bDefSifraDokProiz = Value
            bSifraDokProiz = bDefSifraDokProiz
        End Set
    End Property


    ''' <summary>
    ''' Clears only the two key parts; all other fields are reset by DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifraOeTros = ""
        bBrojRabN = ""
    End Sub

    ''' <summary>
    ''' A single-string key sets only the Tros OE code; the number has to be supplied separately
    ''' through BrojRabN.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifraOeTros = Sifra
    End Sub

    ''' <summary>
    ''' Resets everything except the key. Document codes return to their defaults, dates to today,
    ''' bPomosen to N and bSemaSurovGotov to G; both documents are emptied with Odnovo and the
    ''' characteristic rows are dropped.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bSifraDokTros = bDefSifraDokTros
        bSifraDokProiz = bDefSifraDokProiz
        bRabNalID = 0
        bRabNalID_Zap = 0
        bOpis = ""
        bDatum_Otv = Today
        bDatum_Zatv = Today
        bZabel = ""
        bAltBrojRN = ""
        bDogovor = ""
        bSifra_Kup = ""
        bDatum_Dog = Today
        bDatum_Rok = Today
        bSifraOeProiz = ""
        bTekstPosle = ""
        bSoDanok = False
        bPomosen = "N"
        bBrGotovi = 0
        bSemaFix = 0
        bSemaSurovGotov = "G"
        bSifraSmena = ""
        bSifra_PFaza = ""
        bGrupaDokRab = 0
        bKolicToplo = 0
        bLot = ""
        If Not MojDokrTros Is Nothing Then MojDokrTros.Odnovo()
        If Not MojDokrProiz Is Nothing Then MojDokrProiz.Odnovo()
        bStaRabNKarakt = Nothing
    End Sub

    Protected Overrides Sub DodatnoRaise()

    End Sub

    ''' <summary>
    ''' With SebePodigni True the key comes from the object's own fields through ParamKluc;
    ''' otherwise it comes from pSifra_oe and pBrojRabN, set by the public Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            If bRabNalGenZapTek Then
                .CommandText = "SP_PodigniRabNal_Zap"
            Else
                .CommandText = "SP_PodigniRabNal"
            End If
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            If bRabNalGenZapTek Then
                .CommandText = "SP_ZacuvajRabNal_Zap"
            Else
                .CommandText = "SP_ZacuvajRabNal"
            End If
            ParamOpst(MojCmd, True)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            If bRabNalGenZapTek Then
                .CommandText = "SP_IzmeniRabNal_Zap"
            Else
                .CommandText = "SP_IzmeniRabNal"
            End If
            ParamOpst(MojCmd, False)
        End With
    End Sub

    ''' <summary>
    ''' Deletion is keyed by bRabNalID alone, not by the OE code and number.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            If bRabNalGenZapTek Then
                .CommandText = "SP_BrisiRabNal_Zap"
            Else
                .CommandText = "SP_BrisiRabNal"
            End If
            .Parameters.Clear()
            ParamKlucID(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlCommand, ByVal DaliDokrId As Boolean)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlParameter("@Datum_Otv", bDatum_Otv))
            .Parameters.Add(New SqlParameter("@Datum_Zatv", bDatum_Zatv))
            .Parameters.Add(New SqlParameter("@Datum_Dog", bDatum_Dog))
            .Parameters.Add(New SqlParameter("@Datum_Rok", bDatum_Rok))
            .Parameters.Add(New SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlParameter("@Alt_BrojRN", bAltBrojRN))
            .Parameters.Add(New SqlParameter("@Dogovor", bDogovor))
            If bSifra_Kup = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
            End If
            .Parameters.Add(New SqlParameter("@Zabel", bZabel))
            If bSifraOeProiz = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OePrim", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OePrim", bSifraOeProiz))
            End If
            .Parameters.Add(New SqlParameter("@Pomosen", bPomosen))
            .Parameters.Add(New SqlParameter("@BrGotovi", bBrGotovi))
            If bSemaFix = 0 Then
                .Parameters.Add(New SqlParameter("@Sema_Fix", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sema_Fix", bSemaFix))
            End If
            If bSemaSurovGotov = "" Then
                .Parameters.Add(New SqlParameter("@Sema_Surov_Gotov", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sema_Surov_Gotov", bSemaSurovGotov))
            End If
            If bLot.Trim <> "" Then .Parameters.Add(New SqlParameter("@Lot", bLot))
            If DaliDokrId Then
                .Parameters.Add(New SqlParameter("@RabNalID", SqlDbType.Int))
                .Parameters("@RabNalID").Direction = ParameterDirection.Output
                .Parameters("@Broj_RabN").Direction = ParameterDirection.InputOutput
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reads the outputs requested by ParamOpst. In _Zap mode the ID lands in bRabNalID_Zap while
    ''' bRabNalID keeps its earlier value, so both documents still receive bRabNalID with the new
    ''' number, and then bRabNalID_Zap separately.
    ''' </summary>
    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlCommand, ByVal ParalDok As Boolean)
        If bRabNalGenZapTek Then
            bRabNalID_Zap = CInt(NovCmd.Parameters("@RabNalID").Value)
        Else
            bRabNalID = CInt(NovCmd.Parameters("@RabNalID").Value)
        End If
        bBrojRabN = CStr(NovCmd.Parameters("@Broj_RabN").Value)
        SmestiID_VoDokr(MojDokrTros, bRabNalID, bBrojRabN)
        SmestiID_VoDokr(MojDokrProiz, bRabNalID, bBrojRabN)
        SmestiID_Zap_VoDokr(MojDokrTros, bRabNalID_Zap)
        SmestiID_Zap_VoDokr(MojDokrProiz, bRabNalID_Zap)
    End Sub

    ''' <summary>
    ''' Links a document to the header. It sets RabNalId, lets the document take the number only
    ''' when PostaviBrojDokAkoMoras decides it must, and builds the Identif_Br label; for example,
    ''' number 15 gives "Prerab. 15", or "Zap. 15" when Drzava is HR, BH or SR.
    ''' </summary>
    Private Sub SmestiID_VoDokr(ByVal MojDokrOpst As BazaDokRabNal, ByVal wRabNalID As Integer, ByVal wBroj_Dok As String)
        With MojDokrOpst
            .RabNalId = wRabNalID
            .PostaviBrojDokAkoMoras(wBroj_Dok)
            .Identif_Br = OpisPrerab(wBroj_Dok)
        End With
    End Sub
    Private Sub SmestiID_Zap_VoDokr(ByVal MojDokrOpst As BazaDokRabNal, ByVal wRabNalID_Zap As Integer)
        MojDokrOpst.RabNalId_Zap = wRabNalID_Zap
    End Sub

    ''' <summary>
    ''' Restores the in-memory state of the documents already saved in this pass by calling
    ''' VratiPrethSostojba on each. A Nothing array, as when the first save fails, means there is
    ''' nothing to undo.
    ''' </summary>
    Private Sub VratiSostZacuvaniObj(ByVal acPametiSostojba() As BazaOpstObj)
        Dim k As Integer
        If acPametiSostojba Is Nothing Then Exit Sub
        For k = 0 To UBound(acPametiSostojba)
            acPametiSostojba(k).VratiPrethSostojba()
        Next
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    ''' <summary>
    ''' Saves the Tros document and then the Proiz document, both in the caller's transaction. If
    ''' the Proiz save fails, the Tros document's previous state is restored. PrvaGreska keeps only
    ''' the first error message, and only the Tros document receives Kolic_Topli. Detail rows are
    ''' written last and only outside _Zap mode; StaRabNal rows are written only when
    ''' TekParam.FormStavZapPrerab is D.
    ''' </summary>
    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlCommand) As Boolean
        Dim NasaGreska As Greski
        Dim acPametiSostojba() As BazaOpstObj
        NasaGreska.Poraka = ""
        With MojDokrTros
            .PovekeObidi = False
            .AzMagStavr = bLotoviEvidTros
            .SifraSmena = bSifraSmena
            .Sifra_PFaza = bSifra_PFaza
            .GrupaDokRab = bGrupaDokRab
            .Kolic_Topli = bKolicToplo
            If Not .Zacuvaj(NasaGreska, MojCmd.Transaction) Then
                If PrvaGreska.Poraka = "" Then PrvaGreska = NasaGreska
                VratiSostZacuvaniObj(acPametiSostojba)
                Return False
            End If
            ' Recorded only after a successful save, so the rollback list never holds a document
            ' whose save failed.
            UnvPole.DodajElementBaza(acPametiSostojba, MojDokrTros)
        End With

        With MojDokrProiz
            .PovekeObidi = False
            .AzMagStavr = bLotoviEvidProiz
            .SifraSmena = bSifraSmena
            .Sifra_PFaza = bSifra_PFaza
            .GrupaDokRab = bGrupaDokRab
            If Not .Zacuvaj(NasaGreska, MojCmd.Transaction) Then
                If PrvaGreska.Poraka = "" Then PrvaGreska = NasaGreska
                VratiSostZacuvaniObj(acPametiSostojba)
                Return False
            End If
            UnvPole.DodajElementBaza(acPametiSostojba, MojDokrProiz)
        End With
        ' In _Zap mode the function succeeds after the two document saves alone.
        If Not bRabNalGenZapTek Then
            If TekParam.FormStavZapPrerab = "D" Then DodajStaRabNal(MojCmd, MojDokrProiz.Stavki)
            DodajStaRabNKarakt(MojCmd)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Inserts one sp_ZacuvajStaRabNal row per Proiz item under bRabNalID. A Nothing array writes
    ''' nothing, and an empty token is sent as DBNull. The function always returns True, so a
    ''' failing insert shows up only as an exception from ExecuteNonQuery.
    ''' </summary>
    Private Function DodajStaRabNal(ByVal MojCmd As SqlCommand, ByVal wacStavki() As Stavr) As Boolean
        Dim k As Integer
        If wacStavki Is Nothing Then Return True
        With MojCmd
            For k = 0 To UBound(wacStavki)
                .Parameters.Clear()
                .CommandText = "sp_ZacuvajStaRabNal"
                .Parameters.Add(New SqlParameter("@RabNalID", bRabNalID))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wacStavki(k).STSifra_Art))
                .Parameters.Add(New SqlParameter("@Kolic", wacStavki(k).STKolic))
                .Parameters.Add(New SqlParameter("@Cena", wacStavki(k).STDokCena))

                If Konv.ObjVoStr(wacStavki(k).STTokenKontr) = "" Then
                    .Parameters.Add(New SqlParameter("@TokenKontr", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@TokenKontr", Konv.ObjVoStr(wacStavki(k).STTokenKontr)))
                End If
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Writes each characteristic row that has both an article code and a characteristic code. For
    ''' example, an entry with Sifra_Art set but Sifra_Karakt empty is skipped without any database
    ''' call.
    ''' </summary>
    Private Function DodajStaRabNKarakt(ByVal MojCmd As SqlCommand) As Boolean
        Dim k As Integer
        With MojCmd
            If Not bStaRabNKarakt Is Nothing Then
                For k = 0 To UBound(bStaRabNKarakt)
                    If bStaRabNKarakt(k).Sifra_Art <> "" Then
                        If bStaRabNKarakt(k).Sifra_Karakt <> "" Then
                            .CommandText = "sp_ZacuvajStaRabN_Karakt"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@RabNalId", bRabNalID))
                            .Parameters.Add(New SqlParameter("@Sifra_art", bStaRabNKarakt(k).Sifra_Art))
                            .Parameters.Add(New SqlParameter("@Sifra_karakt", bStaRabNKarakt(k).Sifra_Karakt))
                            .Parameters.Add(New SqlParameter("@DVredn_Karakt", bStaRabNKarakt(k).DVredn))
                            .Parameters.Add(New SqlParameter("@CVredn_Karakt", bStaRabNKarakt(k).CVredn))
                            .Parameters.Add(New SqlParameter("@KontrSer", bStaRabNKarakt(k).KontrSer))
                            .Parameters.Add(New SqlParameter("@TokenKontr", bStaRabNKarakt(k).TokenKontr))
                            .ExecuteNonQuery()
                        End If
                    End If
                Next
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Removes the detail rows before an update or delete and skips them in _Zap mode. StaRabNal
    ''' rows are removed only when FormStavZapPrerab is D, matching when DodatnoNovIzm writes them;
    ''' the function returns True in every case.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlCommand) As Boolean
        If Not bRabNalGenZapTek Then
            BrsStaRabNKarakt(MojCmd)
            If TekParam.FormStavZapPrerab = "D" Then BrisiStaRabNal(MojCmd)
        End If
        Return True
    End Function
    Private Function BrisiStaRabNal(ByVal MojCmd As SqlCommand) As Boolean
        Dim Greska As Integer
        Dim EnableMora As Boolean = False
        With MojCmd
            Try
                .CommandText = "sp_BrisiStaRabNal"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@RabNalID", bRabNalID))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                Greska = CInt(.Parameters("@Greska").Value)
                If Greska = 0 Then
                    EnableMora = True
                Else
                    EnableMora = False
                End If
            Catch ex As Exception
                MsgBox("DodBrs: " & ex.Message)
            End Try
        End With
        Return EnableMora
    End Function

    ''' <summary>
    ''' Removes every characteristic row of bRabNalID. There is no Try here, so a database error
    ''' reaches the caller inside its transaction.
    ''' </summary>
    Private Function BrsStaRabNKarakt(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiStaRabN_Karakt"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@RabNalId", bRabNalID))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' An update deletes and reinserts the detail rows, then saves both documents again, all on the
    ''' same command and transaction.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        If DodBrs(MojCmd) Then
            If Not DodatnoNovIzm(MojCmd) Then Return False
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Removes the detail rows first, then each document only if it was loaded from the database,
    ''' so a document that was never saved is not touched. ParamBrisi supplies the header delete
    ''' itself.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        Dim NasaGreska As Greski
        If Not DodBrs(MojCmd) Then Return False
        If MojDokrTros.SostObj = SostDataObj.DefiniranOdBaza Then
            If Not MojDokrTros.Brisi(NasaGreska, MojCmd.Transaction) Then Return False
        End If
        If MojDokrProiz.SostObj = SostDataObj.DefiniranOdBaza Then
            If Not MojDokrProiz.Brisi(NasaGreska, MojCmd.Transaction) Then Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Both key parts must hold numeric text. CShort and CInt throw on an empty or non-numeric
    ''' string, and CShort also throws on an OE code above 32767.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oeRab", CShort(bSifraOeTros)))
            .Parameters.Add(New SqlParameter("@Broj_RabN", CInt(bBrojRabN)))
        End With
    End Sub
    Private Sub ParamKlucID(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@RabNalID", bRabNalID))
        End With
    End Sub
    ''' <summary>
    ''' Applies the same conversions as ParamKluc to the key stored by the public Podigni overload.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oeRab", CShort(pSifra_oe)))
            .Parameters.Add(New SqlParameter("@Broj_RabN", CInt(pBrojRabN)))
        End With
    End Sub

    ''' <summary>
    ''' Loads the Tros document first and the Proiz document second. Both copy shared fields such as
    ''' bTekstPosle, bSifraSmena and bSifra_PFaza, so the Proiz values win when both documents
    ''' exist. Podigni_1_Dokr always returns True, so the second load always runs. Characteristic
    ''' rows load only outside _Zap mode.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim wPoln As Boolean
        wPoln = Podigni_1_Dokr(cnTek, MojDokrTros, bSifraOeTros, bSifraDokTros,
                               bDanCenaTros, bDanMagCenaTros, "T")
        If wPoln Then
            wPoln = Podigni_1_Dokr(cnTek, MojDokrProiz, bSifraOeProiz, bSifraDokProiz,
                                   bDanCenaProiz, bDanMagCenaProiz, "P")
        End If
        If Not bRabNalGenZapTek Then
            wPoln = PodigniStaKarakt()
        End If
    End Sub

    ''' <summary>
    ''' Reads the rows for bRabNalID through the cn connection and closes the reader once
    ''' SmestiStavkiSK has copied them.
    ''' </summary>
    Private Function PodigniStaKarakt() As Boolean
        Dim MojCmd As New SqlCommand
        Dim sqlReadStavki As SqlDataReader
        With MojCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniStaRabNKarakt"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@RabNalId", bRabNalID))
        End With
        sqlReadStavki = MojCmd.ExecuteReader
        SmestiStavkiSK(sqlReadStavki)
        sqlReadStavki.Close()
        Return True
    End Function

    ''' <summary>
    ''' Grows the array in steps of 50 and trims it at the end. Starting at upper bound 50, the 51st
    ''' row (k = 50) raises the bound to 100. With 3 rows k ends at 2 and the array is cut to 3
    ''' entries; with no rows k stays at -1 and the array becomes Nothing.
    ''' </summary>
    Private Sub SmestiStavkiSK(ByVal sqlReadStavki As SqlDataReader)
        Dim k As Integer = -1
        Dim maxBrojRedNalogOpisDet As Integer = 50
        ReDim bStaRabNKarakt(maxBrojRedNalogOpisDet)
        Do While sqlReadStavki.Read
            k = k + 1
            If k = maxBrojRedNalogOpisDet Then
                maxBrojRedNalogOpisDet = maxBrojRedNalogOpisDet + 50
                ReDim Preserve bStaRabNKarakt(maxBrojRedNalogOpisDet)
            End If
            With bStaRabNKarakt(k)
                .Sifra_Art = Konv.ObjVoStr(sqlReadStavki.Item("Sifra_Art"))
                .ImeArt = Konv.ObjVoStr(sqlReadStavki.Item("ImeArt"))
                .Sifra_Karakt = Konv.ObjVoStr(sqlReadStavki.Item("Sifra_Karakt"))
                .SkrOzn = Konv.ObjVoStr(sqlReadStavki.Item("SkrOzn"))
                .DVredn = Konv.ObjVoDec(sqlReadStavki.Item("DVredn_Karakt"))
                .CVredn = Konv.ObjVoStr(sqlReadStavki.Item("CVredn_Karakt"))
                .KontrSer = Konv.ObjVoStr(sqlReadStavki.Item("KontrSer"))
                .TokenKontr = Konv.ObjVoStr(sqlReadStavki.Item("TokenKontr"))
            End With
        Loop
        If k < 0 Then
            bStaRabNKarakt = Nothing
        Else
            ReDim Preserve bStaRabNKarakt(k)
        End If
    End Sub
    
    ''' <summary>
    ''' Empties the document and sets its three key parts with ForsNov False. If the document then
    ''' reports DefiniranOdBaza, its price flags are written back through the ByRef arguments into
    ''' this object's fields and the shared header fields are copied. Kolic_Topli is taken only for
    ''' the T document.
    ''' </summary>
    Private Function Podigni_1_Dokr(ByVal cnTek As SqlConnection, ByVal MojDokrOpst As BazaDokRabNal,
            ByVal wSifOe As String, ByVal wSifDok As String, ByRef wDanCena As String, ByRef wDanMagCena As String, ByVal TP As String) As Boolean
        With MojDokrOpst
            .Odnovo()
            .ForsNov = False
            .Sifra_oe = wSifOe
            .Sifra_dok = wSifDok
            .Broj_dok = bBrojRabN
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                wDanCena = .DanDokCena
                wDanMagCena = .DanMagCena
                bTekstPosle = .TekstPosle
                bSifraSmena = .SifraSmena
                bGrupaDokRab = .GrupaDokRab
                If TP = "T" Then bKolicToplo = .Kolic_Topli
                bSifra_PFaza = .Sifra_PFaza
            End If
        End With
        Return True
    End Function
    ''' <summary>
    ''' Rejects an undefined object. For a new object it also rejects the case where either document
    ''' already exists in the database. The Tros message reads OE/code-number and the Proiz message
    ''' OE/code/number, each followed by the postoi resource text.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim wEntriteOK As Boolean = False
        Dim NaslovPole As String = resTek.GetStrRob("nevneseno")
        Dim NaslovPoraka As String = resTek.GetStrRob("pole")
        Dim VoRedSt As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran-RabNal"
            Return False
        End If
        If VoRedSt <> "" Then
            NasaGreska.Poraka = NaslovPole & NaslovPoraka & VoRedSt
            Return False
        End If
        If eSostojba = SostDataObj.DefiniranNov And MojDokrTros.SostObj = SostDataObj.DefiniranOdBaza Then
            NasaGreska.Poraka = bSifraOeTros & "/" & bSifraDokTros & "-" & bBrojRabN & " " & resTek.GetStrRob("postoi")
            Return False
        End If
        If eSostojba = SostDataObj.DefiniranNov And MojDokrProiz.SostObj = SostDataObj.DefiniranOdBaza Then
            NasaGreska.Poraka = bSifraOeProiz & "/" & bSifraDokProiz & "/" & bBrojRabN & " " & resTek.GetStrRob("postoi")
            Return False
        End If
        If NasaGreska.Poraka <> "" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Prepares a document before its items are assigned. ForsNov follows whether this header is
    ''' new, the OE and document codes come from the T or P set, and most amount and tax fields are
    ''' zeroed. GrupaDokRab is zeroed here, and DodatnoNovIzm sets the real value just before
    ''' saving.
    ''' </summary>
    Private Sub PopolniDokr(ByVal MojDokrOpst As BazaDokRabNal, ByVal TipDokr As String)
        With MojDokrOpst
            If SostObj = SostDataObj.DefiniranNov Then .ForsNov = True Else .ForsNov = False
            If TipDokr = "T" Then
                .Sifra_oe = bSifraOeTros
                .Sifra_dok = bSifraDokTros
            Else
                .Sifra_oe = bSifraOeProiz
                .Sifra_dok = bSifraDokProiz
            End If
            .PostaviBrojDokAkoMoras(bBrojRabN)
            If SostObj = SostDataObj.DefiniranNov Then .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
            .Sifra_prim = ""
            .Imadodatna = ""
            .Sifra_Obj = ""
            .Kto = ""
            .Broj_nal = 0
            .Identif_Br = OpisPrerab(bBrojRabN.ToString)
            .Ispratnica = ""
            .Opis = bOpis
            .Datum_dok = bDatum_Otv
            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = 0
            .Sifra_Pat = ""
            .SerBr = ""
            If TipDokr = "T" Then
                .DanDokCena = bDanCenaTros
                .DanMagCena = bDanMagCenaTros
            Else
                .DanDokCena = bDanCenaProiz
                .DanMagCena = bDanMagCenaProiz
            End If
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
            .TipRabStav = TipDokr
            .GrupaDokRab = 0
            .RabNalId = bRabNalID
            .Sifra_PFaza = bSifra_PFaza
            .RabNalId_Zap = bRabNalID_Zap
        End With
    End Sub
    ''' <summary>
    ''' The label prefix depends only on TekParam.Drzava; the number is appended unchanged.
    ''' </summary>
    Private Function OpisPrerab(ByVal wBroj_Dok As String) As String
        If TekParam.Drzava = "HR" Or TekParam.Drzava = "BH" Or TekParam.Drzava = "SR" Then
            Return "Zap. " & wBroj_Dok
        Else
            Return "Prerab. " & wBroj_Dok
        End If
    End Function

    ''' <summary>
    ''' DaliSifra controls whether the key itself is read from the row, and bRabNalID_Zap is set
    ''' equal to the loaded ID. A read failure is shown in a message box and swallowed, which leaves
    ''' the fields assigned up to the failing column.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifraOeTros = CStr(sqlRead.Item("Sifra_oeRab")).Trim()
                bBrojRabN = CStr(sqlRead.Item("Broj_RabN"))
            End If
            bRabNalID = CInt(sqlRead.Item("RabNalID"))
            bRabNalID_Zap = bRabNalID
            bOpis = CStr(sqlRead.Item("Opis"))
            bZabel = CStr(sqlRead.Item("Zabel"))
            bSifraOeProiz = Konv.ObjVoStr(sqlRead.Item("sifra_oePrim"))
            bAltBrojRN = CStr(sqlRead.Item("Alt_BrojRN"))
            bDogovor = CStr(sqlRead.Item("Dogovor"))
            bSifra_Kup = Konv.ObjVoStr(sqlRead.Item("sifra_kup"))
            bDatum_Otv = Konv.ObjVoDate(sqlRead.Item("datum_otv"))
            bDatum_Zatv = Konv.ObjVoDate(sqlRead.Item("datum_zatv"))
            bDatum_Dog = Konv.ObjVoDate(sqlRead.Item("datum_dog"))
            bDatum_Rok = Konv.ObjVoDate(sqlRead.Item("datum_rok"))
            bBrGotovi = Konv.ObjVoInt(sqlRead.Item("BrGotovi"))
            bLot = TekParam.ZemiStrOdReader("Lot", sqlRead)
        Catch ExceptionObj As Exception
            MsgBox("Smesti: " & ExceptionObj.Message & ExceptionObj.Source & ExceptionObj.GetBaseException.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' With GledajBroj False only the OE code is needed, which is all SledenBroj requires; with
    ''' True the number must be set as well.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifraOeTros = "" Then Return False
        If GledajBroj Then If bBrojRabN = "" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Loads by an outside key without writing bSifraOeTros or bBrojRabN before the call. The base
    ''' load's result is returned, and DodeliOdObj is raised either way.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Broj_RabN As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_oe = Sifra_oe
        pBrojRabN = Broj_RabN
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Loads by the object's own key, accepting both an existing and a missing record
    ''' (PostoiNepostoi), and raises DodeliOdObj afterwards.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Dim wPodigniSebe As Boolean

        wPodigniSebe = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return wPodigniSebe
    End Function
    ''' <summary>
    ''' Clears the number and marks the object undefined, so a changed OE code does not keep the
    ''' number it had under the old code.
    ''' </summary>
    Private Sub SrediBroj()
        If bBrojRabN <> "" Then
            bBrojRabN = ""
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub

    Public Function SledenBroj(ByVal cnTek As SqlConnection, ByVal DaliPomosen As String) As String
        Dim MojCmd As SqlCommand
        Dim Broj As Integer
        SledenBroj = ""
        If Not KompletenKluc(False) Then Exit Function
        MojCmd = New SqlCommand
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            If bRabNalGenZapTek Then
                .CommandText = "sp_DajMaxBrDokZP_Zap"
            Else
                .CommandText = "sp_DajMaxBrDokZP"
            End If

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OETros", bSifraOeTros))
            .Parameters.Add(New SqlParameter("@Pomosen", DaliPomosen))
            .Parameters.Add(New SqlParameter("@DoBroj",
                IIf(bDoBrojSledenzp > 0, bDoBrojSledenzp, DBNull.Value)))

            .Parameters.Add(New SqlParameter("@Broj_Dok", SqlDbType.Int))
            .Parameters("@Broj_Dok").Direction = ParameterDirection.Output
            .Parameters("@Broj_Dok").Value = 0
            .ExecuteNonQuery()
            Broj = Konv.ObjVoInt(.Parameters("@Broj_Dok").Value) + 1
            SledenBroj = Broj.ToString
        End With
        If SledenBroj = "" Then SledenBroj = "1"
    End Function


    ''' <summary>
    ''' Reads the price, quantity, lot and warehouse settings of the Tros OE. If the OE cannot be
    ''' loaded, the previous values stay. A blank WHM_1Lok falls back to WHM_DefLok.
    ''' </summary>
    Private Sub NajdiParamOeTros()
        Dim MojaOE As BazaOrgEd
        Dim NasaGreska As Greski
        MojaOE = New BazaOrgEd
        If MojaOE.Podigni(bSifraOeTros, PodigniOpcii.Postoecki, NasaGreska) Then
            bOEDanCenaTros = MojaOE.CeniSoDanok
            bOEAltKolicTros = MojaOE.AltKolicDali
            bLotoviEvidTros = MojaOE.LotoviEvid
            bVleciKatProsOETros = MojaOE.VleciKatPros
            bWHM_1LokTros = MojaOE.WHM_1Lok
            If bWHM_1LokTros.Trim = "" Then bWHM_1LokTros = MojaOE.WHM_DefLok
            bSifra_Oe_Whm_Tros = MojaOE.Sifra_Oe_Whm
        End If
    End Sub

    ''' <summary>
    ''' Does the same lookup for the Proiz OE, which also records VleciPlanskaC and Nabavni.
    ''' </summary>
    Private Sub NajdiParamOeProiz()
        Dim MojaOE As BazaOrgEd
        Dim NasaGreska As Greski
        MojaOE = New BazaOrgEd
        If MojaOE.Podigni(bSifraOeProiz, PodigniOpcii.Postoecki, NasaGreska) Then
            bOEDanCenaProiz = MojaOE.CeniSoDanok
            bOEAltKolicProiz = MojaOE.AltKolicDali
            bLotoviEvidProiz = MojaOE.LotoviEvid
            bVleciPlanskaCProiz = MojaOE.VleciPlanskaC
            bWHM_1LokProiz = MojaOE.WHM_1Lok
            If bWHM_1LokProiz.Trim = "" Then bWHM_1LokProiz = MojaOE.WHM_DefLok
            bSifra_Oe_Whm_Proiz = MojaOE.Sifra_Oe_Whm

            bSamoNabCNaVlezOEProiz = MojaOE.Nabavni
        End If
    End Sub
    ''' <summary>
    ''' A changed code reloads the OE settings, clears the number, marks the object undefined and
    ''' then passes the code to the Tros document. A non-empty code re-reads the OE settings even
    ''' when it is unchanged.
    ''' </summary>
    Public Property Sifra_OeTros() As String
        Get
            Return bSifraOeTros
        End Get
        Set(ByVal Value As String)
            Dim Predlog As String = Trim(Value)
            If Predlog <> bSifraOeTros Then
                bSifraOeTros = Predlog
                NajdiParamOeTros()
                SrediBroj()
                If KompletenKluc(True) Then SebePodigni()
                MojDokrTros.Sifra_oe = bSifraOeTros
            End If
            If bSifraOeTros <> "" Then
                NajdiParamOeTros()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Trims the value and loads the record as soon as both key parts are present.
    ''' </summary>
    Public Property BrojRabN() As String
        Get
            Return bBrojRabN
        End Get
        Set(ByVal Value As String)
            bBrojRabN = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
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
    ''' Unlike Sifra_OeTros, the value is stored untrimmed and does not clear the number.
    ''' </summary>
    Public Property Sifra_OeProiz() As String
        Get
            Return bSifraOeProiz
        End Get
        Set(ByVal Value As String)
            If Value <> bSifraOeProiz Then
                bSifraOeProiz = Value
                NajdiParamOeProiz()
                ObrabCepnat(True)
            End If
            If bSifraOeProiz <> "" Then
                NajdiParamOeProiz()
            End If
        End Set
    End Property
    Public Property Datum_Otv() As Date
        Get
            Return bDatum_Otv
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Otv Then
                bDatum_Otv = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Datum_Zatv() As Date
        Get
            Return bDatum_Zatv
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Zatv Then
                bDatum_Zatv = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Also overwritten by each document load in Podigni_1_Dokr, and copied into both documents by
    ''' PopolniDokr.
    ''' </summary>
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
    ''' <summary>
    ''' The order matters. PopolniDokr first sets the document's price flags, PostaviVlIzl then
    ''' copies them onto the new items and computes STNabCena, and only after that are the totals
    ''' recomputed.
    ''' </summary>
    Public Property MatTrosStavki() As Stavr()
        Get
            Return MojDokrTros.Stavki
        End Get
        Set(ByVal Value As Stavr())
            PopolniDokr(MojDokrTros, "T")
            With MojDokrTros
                .Stavki = Value
                PostaviVlIzl(MojDokrTros)
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
            End With
        End Set
    End Property
    Public Property MatProizStavki() As Stavr()
        Get
            Return MojDokrProiz.Stavki
        End Get
        Set(ByVal Value As Stavr())
            PopolniDokr(MojDokrProiz, "P")
            With MojDokrProiz
                .Stavki = Value
                PostaviVlIzl(MojDokrProiz)
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
            End With
        End Set
    End Property
    ''' <summary>
    ''' Passed straight to the Proiz document with no recalculation, unlike MatProizStavki.
    ''' </summary>
    Public Property MatProizMagStavr() As BazaMagStavr.MagStavrStav()
        Get
            Return MojDokrProiz.MagStavr
        End Get
        Set(ByVal Value As BazaMagStavr.MagStavrStav())
            MojDokrProiz.MagStavr = Value
        End Set
    End Property
    Public Property MatTrosMagStavr() As BazaMagStavr.MagStavrStav()
        Get
            Return MojDokrTros.MagStavr
        End Get
        Set(ByVal Value As BazaMagStavr.MagStavrStav())
            MojDokrTros.MagStavr = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies the document's VlIzl, DanDokCena and DanMagCena onto every item, then derives each
    ''' item's STNabCena, removing tax when DanDokCena is D.
    ''' </summary>
    Private Sub PostaviVlIzl(ByVal MojDokrOpst As BazaDokr)
        Dim k As Integer
        Dim Stavki() As Stavr
        Dim wVlIzl As String
        Dim wDanDokCena As String
        Dim wDanMagCena As String
        Dim j As Integer
        If MojDokrOpst Is Nothing Then Exit Sub
        With MojDokrOpst
            wVlIzl = .VlIzl
            wDanDokCena = .DanDokCena
            wDanMagCena = .DanMagCena
        End With
        Stavki = MojDokrOpst.Stavki
        For k = 0 To UBound(Stavki)
            j = k
            Stavki(j).STVlIzl = wVlIzl
            Stavki(j).STDanDokCena = wDanDokCena
            Stavki(j).STDanMagCena = wDanMagCena
        Next
        If wDanDokCena = "D" Then
            StaviNabCenaStavki(Stavki, True)
        Else
            StaviNabCenaStavki(Stavki, False)
        End If
    End Sub
    ''' <summary>
    ''' With tax-inclusive prices the tax share is removed; for example, STDokCena 118 with STPOsn
    ''' 18 gives 118 / 1.18 = 100. Otherwise STNabCena equals STDokCena.
    ''' </summary>
    Public Sub StaviNabCenaStavki(ByVal Stavkite() As Stavr, ByVal wDokCenaSoDanok As Boolean)
        Dim MaxRed As Integer
        Dim RedBroj As Integer
        Dim RedBrojA As Integer
        MaxRed = UBound(Stavkite)
        For RedBrojA = 0 To MaxRed
            RedBroj = RedBrojA
            If wDokCenaSoDanok Then
                Stavkite(RedBroj).STNabCena = Stavkite(RedBroj).STDokCena / (1 + Stavkite(RedBroj).STPOsn / 100)
            Else
                Stavkite(RedBroj).STNabCena = Stavkite(RedBroj).STDokCena
            End If
        Next
    End Sub

    Public ReadOnly Property MojDokrTrosObj() As BazaDokr
        Get
            Return MojDokrTros
        End Get
    End Property
    Public ReadOnly Property MojDokrProizObj() As BazaDokr
        Get
            Return MojDokrProiz
        End Get
    End Property
    Public ReadOnly Property VlIzlTros() As String
        Get
            Return MojDokrTros.VlIzl
        End Get
    End Property
    Public ReadOnly Property VlIzlProiz() As String
        Get
            Return MojDokrProiz.VlIzl
        End Get
    End Property
    Public ReadOnly Property Sifra_Dok_Proiz() As String
        Get
            Return MojDokrProiz.Sifra_dok
        End Get
    End Property
    Public ReadOnly Property Broj_Dok_Proiz() As String
        Get
            Return MojDokrProiz.Broj_dok
        End Get
    End Property
    Public ReadOnly Property DokrID_Proiz() As Integer
        Get
            Return MojDokrProiz.DokrID
        End Get
    End Property
    Public ReadOnly Property DokrID_Tros() As Integer
        Get
            Return MojDokrTros.DokrID
        End Get
    End Property
    Public ReadOnly Property Sifra_Dok_Tros() As String
        Get
            Return MojDokrTros.Sifra_dok
        End Get
    End Property
    Public ReadOnly Property ZaokrStavkaDok() As Integer
        Get
            'Zaokruvanje na Dok.Stavka (Lokalno) 
            Return 2
        End Get
    End Property
    Public ReadOnly Property ZaokrSumaDok() As Integer
        Get
            'Zaokruvanje na Suma Lok Val (Lokalno) 
            Return 0
        End Get
    End Property
    Public ReadOnly Property ZaokrSumaDokInterna() As Integer
        Get
            'Zaokruvanje na Suma Mag Val (Evrovo) 
            Return 2
        End Get
    End Property
    Public ReadOnly Property GranDanok() As Integer
        Get
            Return 15
        End Get
    End Property
    Public ReadOnly Property SoDanok() As Boolean
        Get
            Return bSoDanok
        End Get
    End Property
    Public ReadOnly Property OEDanCenaTros() As String
        Get
            Return bOEDanCenaTros
        End Get
    End Property
    Public ReadOnly Property OEDanCenaProiz() As String
        Get
            Return bOEDanCenaProiz
        End Get
    End Property
    Public ReadOnly Property AltKolicDaliTros() As String
        Get
            Return bOEAltKolicTros
        End Get
    End Property
    Public ReadOnly Property AltKolicDaliProiz() As String
        Get
            Return bOEAltKolicProiz
        End Get
    End Property
    Public ReadOnly Property LotoviEvidProiz() As String
        Get
            Return bLotoviEvidProiz
        End Get
    End Property
    Public ReadOnly Property SamoNabCNaVlezOEProiz() As String
        Get
            Return bSamoNabCNaVlezOEProiz
        End Get
    End Property
    Public ReadOnly Property WHM_1LokTros() As String
        Get
            Return bWHM_1LokTros
        End Get
    End Property

    Public ReadOnly Property WHM_1LokProiz() As String
        Get
            Return bWHM_1LokProiz
        End Get
    End Property

    Public ReadOnly Property VleciPlanskaCProiz() As String
        Get
            Return bVleciPlanskaCProiz
        End Get
    End Property
    Public ReadOnly Property LotoviEvidTros() As String
        Get
            Return bLotoviEvidTros
        End Get
    End Property
    Public ReadOnly Property VleciKatProsOETros() As String
        Get
            Return bVleciKatProsOETros
        End Get
    End Property
    ''' <summary>
    ''' Also written back by Podigni_1_Dokr when the Tros document loads, and copied into the
    ''' document by PopolniDokr.
    ''' </summary>
    Public Property DanCenaTros() As String
        Get
            Return bDanCenaTros
        End Get
        Set(ByVal Value As String)
            bDanCenaTros = Value
        End Set
    End Property
    Public Property DanCenaProiz() As String
        Get
            Return bDanCenaProiz
        End Get
        Set(ByVal Value As String)
            bDanCenaProiz = Value
        End Set
    End Property
    Public Property DanMagCenaTros() As String
        Get
            Return bDanMagCenaTros
        End Get
        Set(ByVal Value As String)
            bDanMagCenaTros = Value
        End Set
    End Property
    Public Property DanMagCenaProiz() As String
        Get
            Return bDanMagCenaProiz
        End Get
        Set(ByVal Value As String)
            bDanMagCenaProiz = Value
        End Set
    End Property
    Public Property Pomosen() As String
        Get
            Return bPomosen
        End Get
        Set(ByVal Value As String)
            bPomosen = Value
        End Set
    End Property
    Public Property BrGotovi() As Integer
        Get
            Return bBrGotovi
        End Get
        Set(ByVal Value As Integer)
            bBrGotovi = Value
        End Set
    End Property
    Public Property Alt_BrojRN() As String
        Get
            Return bAltBrojRN
        End Get
        Set(ByVal Value As String)
            bAltBrojRN = Value
        End Set
    End Property
    Public Property Sifra_Smena() As String
        Get
            Return bSifraSmena
        End Get
        Set(ByVal Value As String)
            bSifraSmena = Value
        End Set
    End Property
    ''' <summary>
    ''' Given to both documents just before saving in DodatnoNovIzm, overriding the 0 set by
    ''' PopolniDokr.
    ''' </summary>
    Public Property GrupaDokRab() As Integer
        Get
            Return bGrupaDokRab
        End Get
        Set(ByVal Value As Integer)
            bGrupaDokRab = Value
        End Set
    End Property
    ''' <summary>
    ''' Only the Tros document carries this value, both when saving and when loading.
    ''' </summary>
    Public Property KolicTopli() As Decimal
        Get
            Return bKolicToplo
        End Get
        Set(ByVal Value As Decimal)
            bKolicToplo = Value
        End Set
    End Property

    Public ReadOnly Property SifraDokTros() As String
        Get
            Return bSifraDokTros
        End Get
    End Property
    'Podatok za broj do koj sto ne levali naredno Sledenzp
    Public Property DoBrojSledenZP() As Integer
        Get
            Return bDoBrojSledenzp
        End Get
        Set(ByVal Value As Integer)
            ' 0 leaves SledenBroj unbounded; a positive value is sent as @DoBroj.
            bDoBrojSledenzp = Value
        End Set
    End Property
    Public Property RabNalId() As Integer
        Get
            Return bRabNalID
        End Get
        Set(ByVal Value As Integer)
            If Value <> bRabNalID Then
                bRabNalID = Value
            End If
        End Set
    End Property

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

    ''' <summary>
    ''' Pushes the current ID and number into both documents without a save, the same linking step
    ''' SmestiID performs after an insert.
    ''' </summary>
    Public Sub SmestiId_Fors()
        'Za potrebite od RabNal na KalkT22  i Bazastavki.SkontirajKalk
        SmestiID_VoDokr(MojDokrTros, bRabNalID, bBrojRabN)
        SmestiID_VoDokr(MojDokrProiz, bRabNalID, bBrojRabN)
    End Sub
    ''' <summary>
    ''' Prefers the Tros document's ID when that document was loaded from the database, then the
    ''' Proiz document's, and returns 0 when neither was.
    ''' </summary>
    Public Function RabNalIdOdDokrTros() As Integer
        If MojDokrTros Is Nothing AndAlso MojDokrProiz Is Nothing Then Return 0
        If MojDokrTros.SostObj = SostDataObj.DefiniranOdBaza Then
            Return MojDokrTros.RabNalId
        End If
        If MojDokrProiz.SostObj = SostDataObj.DefiniranOdBaza Then
            Return MojDokrProiz.RabNalId
        End If
        Return 0
    End Function
    Public Property PoluprDaliTros() As String
        'Za potrebite od RabNal na KalkT22  i Bazastavki.SkontirajKalk
        Get
            If MojDokrTros Is Nothing Then Return ""
            Return MojDokrTros.PoluprDali
        End Get
        Set(ByVal Value As String)
            If Not MojDokrTros Is Nothing Then
                MojDokrTros.PoluprDali = Value
            End If
        End Set
    End Property
    Public Property PoluprDaliProiz() As String
        'Za potrebite od RabNal na KalkT22  i Bazastavki.SkontirajKalk
        Get
            If MojDokrProiz Is Nothing Then Return ""
            Return MojDokrProiz.PoluprDali
        End Get
        Set(ByVal Value As String)
            If Not MojDokrProiz Is Nothing Then
                MojDokrProiz.PoluprDali = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter always returns a trimmed value, and ParamOpst sends the lot only when it is
    ''' non-blank.
    ''' </summary>
    Public Property Lot() As String
        Get
            Return Konv.ObjVoStr(bLot).Trim
        End Get
        Set(ByVal Value As String)
            bLot = Value
        End Set
    End Property
    Public Property Sifra_PFaza() As String
        Get
            Return bSifra_PFaza
        End Get
        Set(ByVal Value As String)
            bSifra_PFaza = Value
        End Set
    End Property
End Class
