' Loads, validates and saves the rows of table LPopis that share one IDPopis and list number Broj,
' plus the per-article item array attached to them, through the overridden hooks of BazaOpstObj.
' Setting Datum or Sifra_OE re-resolves IDPopis through a private BazaPopis instance. Once the key
' is complete, those setters and BrojLista reload the object from the database. BrojLista reloads
' only when IDPopis is already positive, so Datum and Sifra_OE need to be set first. Saving an
' edit deletes every item row for the key and reinserts the current array. BazaLotSer holds shared
' helpers that run stored procedures on a command and treat a zero return value as success.
Imports System.Data.SqlClient

Public Class BazaLPopis
    Inherits BazaOpstObj

    Private bIDPopis As Integer
    Private bSifOE As String
    Private bDatum As DateTime
    Private bBrojLista As Integer
    Private bIDLista As Integer
    Private bSifArt As String

    Private bImeArt As String
    Private bKolPopis As Decimal
    ''' <summary>
    ''' Item rows for the current key; DrugoReset leaves it a zero-length array, PodigniDodatno
    ''' fills it from the database, and DodatnoNov writes it back, skipping entries whose Sifra_Art
    ''' is empty.
    ''' </summary>
    Private bStavkiLPopis() As LPopis
    Private bZatv As String
    Private bRokKontrOE As String
    ''' <summary>
    ''' When True, DodatnoNov lets the stored procedure assign the list number on the first row of a
    ''' new record; it can only be set through the write-only OdScanpal property.
    ''' </summary>
    Private bOdScanPal As Boolean

    Public Event SmenetBroj()
    Public Event DodeliOdObj(ByVal ImeArt As String)

    ''' <summary>
    ''' Key pair passed in by the Podigni overload and read only by ParamKluc_OdParam, kept apart
    ''' from bIDPopis and bBrojLista so the current key is not overwritten before the load.
    ''' </summary>
    Private pIDPopis As Integer
    Private pBrojLista As Integer

    ''' <summary>
    ''' Resolves IDPopis from Datum and Sifra_OE and supplies the Zatvoren flag; it is reset with
    ''' Odnovo before every lookup so no stale value carries over.
    ''' </summary>
    Private MojPopis As New BazaPopis

    Private bSifra_Boja As String
    Private bImeBoja As String
    Private bSifra_Velic As String
    Private bImeVel As String

    Public Overrides Function InternoIme() As String
        Return "LPopis"
    End Function

    ''' <summary>
    ''' Resets only the key fields; Datum falls back to today rather than an empty date.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bIDPopis = 0
        bSifOE = ""
        bDatum = Today
        bBrojLista = 0
        bIDLista = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
        bIDPopis = ID
    End Sub

    ''' <summary>
    ''' Clears the non-key data. ReDim to -1 leaves a zero-length array rather than Nothing, so
    ''' UBound loops over it run zero times. The event with an empty name lets listeners clear their
    ''' display.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bKolPopis = 0
        bImeArt = ""
        bZatv = ""
        bRokKontrOE = "N"
        bOdScanPal = False
        ReDim bStavkiLPopis(-1)

        RaiseEvent DodeliOdObj("")
    End Sub

    ''' <summary>
    ''' Re-raises DodeliOdObj with the loaded article name so listeners show the current value.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj(bImeArt)
    End Sub

    Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniPopis1"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniPopis1"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Clears existing parameters first because the same command object is reused across calls.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@IDPopis", bIDPopis))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiLPopis"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@IDPopis", bIDPopis))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj", bBrojLista))
        End With
    End Sub

    ''' <summary>
    ''' Validates before saving and returns False with NasaGreska.Poraka set on failure; Exit
    ''' Function before VoRed is assigned returns the Boolean default, False. For a new record it
    ''' checks whether the (IDPopis, Broj) pair already exists. If so it proposes MAX(Broj)+1, for
    ''' example 8 when the highest Broj is 7, and adopts it only if the user agrees. It then rejects
    ''' a missing key and any record whose resolved BazaPopis has Zatvoren = "D".
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim vRes As Boolean = True
        Dim vPor As String


        Dim vGreska As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim vPole As String = modPrv.resTek.GetStrRob("pole")

        vPor = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            vRes = False
            Exit Function
        ElseIf eSostojba = SostDataObj.DefiniranNov Then
            Dim selCmd As New SqlClient.SqlCommand
            Dim Dr As SqlClient.SqlDataReader
            Dim ctxtBr As Integer

            With selCmd
                .Connection = cnTek
                .CommandType = CommandType.Text
                ' SingleRow is enough because the query only needs to know whether any row exists
                ' for this key.
                .CommandText = "SELECT * FROM LPopis WHERE IDPopis = @IDPopis AND Broj = @Broj"
                .Parameters.Add(New SqlClient.SqlParameter("@IDPopis", bIDPopis))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj", bBrojLista))
                Dr = .ExecuteReader(CommandBehavior.SingleRow)
            End With

            If Dr.Read Then
                Dr.Close()
                ' Reuses the same command and its @IDPopis parameter; the extra @Broj parameter is
                ' still attached but is not referenced in this text.
                selCmd.CommandText = "SELECT MAX(BROJ) FROM LPopis WHERE IDPopis = @IDPopis"
                Dr = selCmd.ExecuteReader
                If Dr.Read Then
                    ctxtBr = CType(Dr(0), Integer) + 1
                Else
                    Dr.Close()
                    Return False
                End If
                Dr.Close()



                ' The proposed number is shown to the user and accepting it overwrites bBrojLista;
                ' refusing aborts validation with False.
                If Msg.Norrelor("mozenovbroj", ctxtBr.ToString, DaNe.Da) = True Then
                    bBrojLista = ctxtBr
                Else
                    Return False
                End If
            End If
            Dr.Close()
        Else
            ' For existing records, IDPopis is checked before BrojLista, so only the first missing
            ' field is reported in the message.
            If bIDPopis = 0 Then
                vPor = modPrv.resTek.GetStrRob("p-OE")
            ElseIf bBrojLista = 0 Then
                vPor = modPrv.resTek.GetStrRob("m-brpopl")
            End If
        End If


        If vPor <> "" Then
            NasaGreska.Poraka = vGreska & vPole & vPor
            vRes = False
            Exit Function
        End If


        ' Re-resolves IDPopis from the current Datum and Sifra_OE so the save targets the record
        ' for that date and unit, even if IDPopis was set directly.
        With MojPopis
            .Odnovo()
            .Datum = bDatum
            .Sifra_OE = bSifOE
            bIDPopis = .IDPopis
            If .Zatvoren = "D" Then
                vRes = False
                NasaGreska.Poraka = modPrv.resTek.GetStrRob("zatvpopis")
                Exit Function
            End If
        End With

        VoRed = vRes
    End Function

    ''' <summary>
    ''' Only the key columns are taken from the reader, and only when DaliSifra is True; any
    ''' exception is shown in a message box instead of propagating.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim vInd As Integer = -1
        Dim ctxtBr As Integer
        Try

            If DaliSifra Then
                bIDPopis = sqlRead("IDPopis")
                bBrojLista = sqlRead("Broj")
            End If

        Catch eg As Exception
            MsgBox(eg.Message & eg.Source & eg.GetBaseException.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Reads all item rows for the key into bStavkiLPopis, growing the array in steps of 100. For
    ''' example, with 150 rows it starts at bound 100, grows to 200 when the 102nd row arrives, and
    ''' is trimmed to bound 149 at the end. With no rows, vInd stays -1 and the final ReDim leaves
    ''' an empty array.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim cmdRead As New SqlCommand
        Dim vInd As Integer = -1

        Dim vDo As Integer = 100
        ReDim bStavkiLPopis(vDo)
        Dim X As Integer

        With cmdRead
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniLPopis"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@IDPopis", bIDPopis))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj", bBrojLista))
        End With
        Dim drRead As SqlClient.SqlDataReader = cmdRead.ExecuteReader

        While drRead.Read
            vInd = vInd + 1
            If vInd > vDo Then
                vDo = vDo + 100
                ReDim Preserve bStavkiLPopis(vDo)
            End If

            X = vInd


            ' Sifra_art, Imeart and Popis are assigned directly, while the other columns go
            ' through Konv converters, presumably to tolerate database nulls.
            bStavkiLPopis(X).Sifra_Art = drRead("Sifra_art")

            bStavkiLPopis(X).ImeArt = drRead("Imeart")

            bStavkiLPopis(X).Kolicina = drRead("Popis")

            bStavkiLPopis(X).Cena = Konv.ObjVoDec(drRead("Cena"))

            bStavkiLPopis(X).EdMera = Konv.ObjVoStr(drRead("EdMera"))
            bStavkiLPopis(X).KontrSer = Konv.ObjVoStr(drRead("KontrSer"))
            bStavkiLPopis(X).RokKontrDali = Konv.ObjVoStr(drRead("RokKontrDali"))

            bStavkiLPopis(X).Sifra_Boja = Konv.ObjVoStr(drRead("Sifra_Boja"))
            bStavkiLPopis(X).ImeBoja = Konv.ObjVoStr(drRead("ImeBoja"))
            bStavkiLPopis(X).Sifra_Velic = Konv.ObjVoStr(drRead("Sifra_Velic"))
            bStavkiLPopis(X).ImeVel = Konv.ObjVoStr(drRead("ImeVelic"))

        End While

        ReDim Preserve bStavkiLPopis(vInd)
        drRead.Close()

    End Sub

    ''' <summary>
    ''' The SebePodigni argument is not used; both self-loads and parameter loads query by the
    ''' current bIDPopis and bBrojLista.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniLPopis"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@IDPopis", bIDPopis))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj", bBrojLista))
        End With
    End Sub

    ''' <summary>
    ''' Inserts one row per item with a non-empty Sifra_Art, rebuilding the parameters each time
    ''' from the current bBrojLista. Blank KontrSer, Sifra_Boja and Sifra_Velic values are sent as
    ''' DBNull. Returns True when the array is Nothing.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim X As Integer
        Dim KontrSer As String

        If bStavkiLPopis Is Nothing Then Return True

        With MojCmd
            For X = 0 To UBound(bStavkiLPopis)
                If bStavkiLPopis(X).Sifra_Art <> "" Then
                    .CommandText = "SP_ZacuvajLPopis"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@IDPopis", bIDPopis))
                    .Parameters.Add(New SqlParameter("@Broj", bBrojLista))
                    .Parameters.Add(New SqlParameter("@Sifra_art", bStavkiLPopis(X).Sifra_Art))
                    .Parameters.Add(New SqlParameter("@Popis", bStavkiLPopis(X).Kolicina))
                    KontrSer = Konv.ObjVoStr(bStavkiLPopis(X).KontrSer).Trim
                    .Parameters.Add(New SqlParameter("@KontrSer", IIf(KontrSer = "", _
                                                DBNull.Value, _
                                                KontrSer)))

                    ' Only for the first item of a new record created with OdScanpal set, the
                    ' procedure receives the extra TipUred, Rbr and NovNacin flags and may change
                    ' @Broj, which becomes InputOutput.
                    If bOdScanPal AndAlso X = 0 AndAlso SostObj = SostDataObj.DefiniranNov Then
                        .Parameters.Add(New SqlParameter("@TipUred", "S"))
                        .Parameters.Add(New SqlParameter("@Rbr", X + 1))
                        .Parameters.Add(New SqlParameter("@NovNacin", "D"))
                        .Parameters("@Broj").Direction = ParameterDirection.InputOutput
                    End If
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Boja", IIf(bStavkiLPopis(X).Sifra_Boja = "", _
                                            DBNull.Value, _
                                            bStavkiLPopis(X).Sifra_Boja)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Velic", IIf(bStavkiLPopis(X).Sifra_Velic = "", _
                                            DBNull.Value, _
                                            bStavkiLPopis(X).Sifra_Velic)))
                    .ExecuteNonQuery()


                    ' Copies the list number the procedure returned back into bBrojLista, so every
                    ' later item in this loop is saved under the same number.
                    If bOdScanPal AndAlso X = 0 AndAlso SostObj = SostDataObj.DefiniranNov Then
                        bBrojLista = .Parameters("@Broj").Value
                    End If

                End If
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' An edit replaces every item row: first all rows for the key are deleted, then the current
    ''' array is reinserted. The results of both calls are ignored and True is always returned.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        'pres ora sp_BrisiLPopis
        DodatnoBrisi(MojCmd)
        '..potoa so sp_ZacuvajLPopis
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Runs sp_BrisiLPopis immediately on the supplied command with the current key pair.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiLPopis"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@IDPopis", bIDPopis))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj", bBrojLista))
            .ExecuteNonQuery()
        End With

        Return True
    End Function

    ''' <summary>
    ''' Appends the key pair without clearing, so the caller must clear the parameters first if
    ''' needed.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@IDPopis", bIDPopis))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj", bBrojLista))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@IDPopis", pIDPopis))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj", pBrojLista))
        End With
    End Sub

    ''' <summary>
    ''' IDPopis must be non-zero; Broj is also required only when GledajBroj is True.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bIDPopis = 0 Then
            Return False
        End If
        If GledajBroj Then
            If bBrojLista = 0 Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Stores the requested key in pIDPopis and pBrojLista and then calls the base Podigni with
    ''' False as its first argument.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wIDPopis As Integer, ByVal wBrLista As Integer, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim vPod As Boolean
        pIDPopis = wIDPopis
        pBrojLista = wBrLista
        vPod = Podigni(False, OpcPostoi, NasaGreska)
        Podigni = vPod
    End Function

    ''' <summary>
    ''' Reloads using the object's own key and option PostoiNepostoi; the error details are not
    ''' returned to the caller.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim vPod As Boolean
        Dim NasaGreska As Greski
        vPod = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        SebePodigni = vPod
    End Function

    ''' <summary>
    ''' Returns the next free list number within one of two ranges. With OdScanpal it looks only at
    ''' Broj between 5001 and 9999, otherwise only below 1000. For example, a highest scanned number
    ''' of 5003 gives 5004. When no row matches in either range the result is 1. An IDPopis below 1
    ''' returns 0 without querying.
    ''' </summary>
    Public Shared Function SledenBroj(ByVal IDPopis As Integer, ByVal cnTek As SqlClient.SqlConnection, ByVal OdScanpal As Boolean) As Integer
        Dim ctxt As String
        Dim selCmd As New SqlClient.SqlCommand
        Dim Dr As SqlClient.SqlDataReader
        Dim vPrviSlob As Integer = 0

        If IDPopis < 1 Then
            Return 0
        End If

        ctxt = "SELECT MAX(BROJ) FROM LPopis WHERE IDPopis = @IDPopis"
        If OdScanpal Then
            ctxt = ctxt & " AND Broj>5000 AND Broj<10000"
        Else
            ctxt = ctxt & " AND Broj<1000"
        End If
        With selCmd
            .Connection = cnTek
            .CommandType = CommandType.Text
            .CommandText = ctxt
            .Parameters.Add(New SqlClient.SqlParameter("@IDPopis", IDPopis))
            Dr = .ExecuteReader
        End With
        If Dr.Read Then
            ' MAX returns NULL when no row matches, so the NULL check leaves vPrviSlob at 0 and
            ' the fallback below turns it into 1.
            If Not Dr(0) Is System.DBNull.Value Then
                vPrviSlob = CType(Dr(0), Integer) + 1
            End If
        End If
        Dr.Close()

        If vPrviSlob = 0 Then
            vPrviSlob = 1
        End If
        SledenBroj = vPrviSlob
    End Function

    Public Property IDPopis() As Integer
        Get
            Return bIDPopis
        End Get
        Set(ByVal Value As Integer)
            bIDPopis = Value
        End Set
    End Property

    Public ReadOnly Property ZatvPopis() As String
        Get
            ZatvPopis = MojPopis.Zatvoren
        End Get
    End Property

    ''' <summary>
    ''' Setting the unit trims the value and clears IDPopis. When TekParam.RokKontr is non-empty, it
    ''' loads the unit to copy DaliRokKontr. It then re-resolves IDPopis through MojPopis with the
    ''' current Datum and reloads itself if the key is complete.
    ''' </summary>
    Public Property Sifra_OE() As String
        Get
            Return bSifOE
        End Get
        Set(ByVal Value As String)
            Dim vPodigni As Boolean
            Dim NasaGreska As Greski

            bSifOE = Value.Trim
            bIDPopis = 0

            If TekParam.RokKontr <> "" Then
                Dim NewOE As New BazaOrgEd

                ' If the unit cannot be loaded, bRokKontrOE keeps its previous value, which
                ' DrugoReset sets to "N".
                vPodigni = NewOE.Podigni(bSifOE, PodigniOpcii.Postoecki, NasaGreska)

                If vPodigni Then
                    bRokKontrOE = NewOE.DaliRokKontr
                End If
            End If

            With MojPopis
                .Odnovo()
                .Datum = bDatum
                .Sifra_OE = bSifOE
                bIDPopis = .IDPopis ' preku .Datum
            End With

            If KompletenKluc(True) Then
                vPodigni = SebePodigni()
            End If

        End Set
    End Property

    Public ReadOnly Property RokKontrOE() As String
        Get
            Return bRokKontrOE
        End Get
    End Property

    ''' <summary>
    ''' Changing the date re-resolves IDPopis for the current Sifra_OE, so a different date can
    ''' select a different record and trigger a reload.
    ''' </summary>
    Public Property Datum() As DateTime
        Get
            Return bDatum
        End Get
        Set(ByVal Value As DateTime)
            Dim vPodigni As Boolean
            bDatum = Value
            With MojPopis
                .Odnovo()
                .Datum = bDatum
                .Sifra_OE = bSifOE
                bIDPopis = .IDPopis
            End With

            If KompletenKluc(True) Then
                vPodigni = SebePodigni()
            End If
        End Set
    End Property

    Public Property BrojLista() As Integer
        Get
            Return bBrojLista
        End Get
        Set(ByVal Value As Integer)
            Dim vPodigni As Boolean
            bBrojLista = Value

            ' Reloads only when IDPopis is already resolved, so setting BrojLista before Datum and
            ' Sifra_OE does not query the database.
            If bIDPopis > 0 AndAlso KompletenKluc(True) Then
                vPodigni = SebePodigni()
            End If
        End Set
    End Property

    Public WriteOnly Property OdScanpal() As Boolean
        Set(ByVal Value As Boolean)
            bOdScanPal = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the internal array itself. The setter copies the incoming array,
    ''' reallocates when the length differs, and calls ObrabCepnat(True) for the resize and for each
    ''' element that differs by Equals. Assigning Nothing stores Nothing without calling it.
    ''' </summary>
    Public Property StavkiLPopis() As LPopis()
        Get
            Return bStavkiLPopis
        End Get
        Set(ByVal Value As LPopis())
            If Value Is Nothing Then
                bStavkiLPopis = Nothing
                Exit Property
            End If

            Dim wUBTab As Integer
            Dim wUBVal As Integer
            Dim vInd As Integer

            wUBVal = UBound(Value)
            Dim wTab(wUBVal) As LPopis
            Array.Copy(Value, wTab, UBound(Value) + 1)

            If bStavkiLPopis Is Nothing OrElse wTab.Length <> bStavkiLPopis.Length Then
                ReDim bStavkiLPopis(wUBVal)
                ObrabCepnat(True)
            End If

            For vInd = 0 To wUBVal
                If Not wTab(vInd).Equals(bStavkiLPopis(vInd)) Then
                    bStavkiLPopis(vInd) = wTab(vInd)
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Returns MAX(Broj)+1 over all numbers for the given IDPopis using the shared connection cn.
    ''' It returns 0 rather than 1 when there are no rows, and also returns 0 when an exception
    ''' occurs; in that case it tries to close the reader and ignores any error from that close.
    ''' </summary>
    Public Overloads Shared Function NajdiPoslLista(ByVal wIdPopis As Integer) As Integer
        Dim dr As SqlClient.SqlDataReader
        Dim cmd As New SqlClient.SqlCommand
        Dim vMaxBroj As Integer = 0

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.Text
                cmd.CommandText = "SELECT MAX(BROJ) FROM LPopis WHERE IDPopis = @IDPopis"
                .Parameters.Add(New SqlClient.SqlParameter("@IDPopis", wIdPopis))
            End With

            dr = cmd.ExecuteReader

            If dr.Read Then
                If Not dr(0) Is System.DBNull.Value Then
                    vMaxBroj = CInt(dr(0)) + 1
                End If
            End If
            dr.Close()


        Catch ex As Exception
            Try
                dr.Close()
            Catch ex1 As Exception
            End Try

        End Try
        Return vMaxBroj
    End Function
End Class

Public Class BazaLotSer
    Structure LotSerStavki
        Dim Sifra_Art As String
        Dim SpecOzn As String
        Dim RbrVoSet As Integer
        Dim KolkuVoSet As Integer
    End Structure

    ''' <summary>
    ''' Saves the items in order and stops at the first failure with False, so the earlier items
    ''' stay written unless the caller's transaction undoes them; Nothing counts as success.
    ''' </summary>
    Public Shared Function ZacuvajStavki(ByVal selCmd As System.Data.SqlClient.SqlCommand, ByVal acStavki() As LotSerStavki) As Boolean
        If acStavki Is Nothing Then Return True

        For vInd As Integer = 0 To acStavki.Length - 1
            If Not Zacuvaj_1_Stavka(selCmd, acStavki(vInd)) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Runs SP_ZacuvajLotSer on the caller's command, so it uses that command's connection and any
    ''' transaction. TugaOzn, Status_Spec and Tip_Set are always sent as "", "" and 0. Only a return
    ''' value of 0 means success; an exception shows a message box and returns False.
    ''' </summary>
    Private Shared Function Zacuvaj_1_Stavka(ByVal selCmd As System.Data.SqlClient.SqlCommand, ByVal Stavka As LotSerStavki) As Boolean
        Dim vResultat As Boolean = False
        Dim Tip_Set As Integer = 0 '=0 vo pitanje
        Dim vGreska As Integer

        Try
            With selCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_ZacuvajLotSer"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@SpecOzn", Stavka.SpecOzn))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Stavka.Sifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@TugaOzn", ""))
                .Parameters.Add(New SqlClient.SqlParameter("@RbrVoSet", Stavka.RbrVoSet))
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_Set", Tip_Set))
                .Parameters.Add(New SqlClient.SqlParameter("@KolkuVoSet", Stavka.KolkuVoSet))
                .Parameters.Add(New SqlClient.SqlParameter("@Status_Spec", ""))

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                vGreska = CType(.Parameters("@Greska").Value, Integer)
                If vGreska = 0 Then
                    vResultat = True
                Else
                    vResultat = False
                End If

            End With
        Catch ex As Exception
            vResultat = False
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
        End Try

        Return vResultat
    End Function

    ''' <summary>
    ''' Reads the highest SpecOzn for an article through an output parameter of up to 30 characters,
    ''' copied only when the procedure returns 0. An empty article code returns True with an empty
    ''' result and no query. Unlike the other helpers, it builds its own command on modPrv.cn.
    ''' </summary>
    Public Shared Function DajMaxSpecOzn(ByVal wSifArt As String, ByRef wMaxSpecOzn As String) As Boolean
        wMaxSpecOzn = ""
        If wSifArt = "" Then Return True

        Dim selCmd As New SqlClient.SqlCommand
        Dim vResultat As Boolean = False
        Dim wBroj As Integer

        Try
            With selCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_DajMaxSpecOzn_LotSer"
                .Connection = modPrv.cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@MaxSpecOzn", SqlDbType.VarChar, 30))
                .Parameters("@MaxSpecOzn").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                wBroj = CType(.Parameters("@Greska").Value, Integer)
                If wBroj = 0 Then
                    vResultat = True
                Else
                    vResultat = False
                End If
                If vResultat = True Then
                    wMaxSpecOzn = Konv.ObjVoStr(selCmd.Parameters("@MaxSpecOzn").Value)
                End If
            End With

        Catch ex As Exception
            vResultat = False
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
        End Try

        Return vResultat
    End Function

    ''' <summary>
    ''' Deletes by document id on the caller's command; a non-zero return value or any exception
    ''' gives False, and exceptions are swallowed without a message.
    ''' </summary>
    Public Shared Function BrisiLotSer_PoDokrId(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal wDokrId As Integer) As Boolean
        Dim vGres As Integer
        Dim Rez As Boolean = False

        Try
            With MojCmd
                .Parameters.Clear()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrisiLotSer_PoDokrId"
                MojCmd.Parameters.Add(New SqlClient.SqlParameter("@DokrID", wDokrId))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                vGres = CType(.Parameters("@Greska").Value, Integer)
                If vGres = 0 Then
                    Rez = True
                Else
                    Rez = False
                End If
            End With
        Catch ex As Exception
        End Try

        Return Rez
    End Function

    ''' <summary>
    ''' Same as BrisiLotSer_PoDokrId but limited to one article code; exceptions are likewise
    ''' swallowed and reported only as False.
    ''' </summary>
    Public Shared Function BrisiLotSer_PoDokrId_Art(ByVal MojCmd As System.Data.SqlClient.SqlCommand, _
                                                    ByVal wDokrId As Integer, ByVal wSifArt As String) As Boolean
        Dim vGres As Integer
        Dim Rez As Boolean = False

        Try
            With MojCmd
                .Parameters.Clear()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrisiLotSer_PoDokrId_Art"
                MojCmd.Parameters.Add(New SqlClient.SqlParameter("@DokrID", wDokrId))
                MojCmd.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                vGres = CType(.Parameters("@Greska").Value, Integer)
                If vGres = 0 Then
                    Rez = True
                Else
                    Rez = False
                End If
            End With
        Catch ex As Exception
        End Try

        Return Rez
    End Function

End Class
