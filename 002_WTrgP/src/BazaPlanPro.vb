' Keeps one production plan header and its item lines in step with the database through stored
' procedures, by filling the hooks of BazaOpstObj. Every procedure call is keyed by the same three
' values: organisation group, order code and plan number. The b fields hold the current record and
' the p fields hold a key passed to Podigni for loading. The header setters reload the record once
' the key is complete. The bStaPlan array is filled by PodigniDodatno and sent line by line by
' CistoDodatnoNov.
Imports System.Data.sqlClient
Public Class BazaPlanPro
    Inherits BazaOpstObj

    Public Overrides Function InternoIme() As String
        Return "PlanPro"   'Za Greski
    End Function

    'Shared
    Private bSifra_GrOrg As String
    ''' <summary>
    ''' Together with bSifra_GrOrg and bBroj_Plan this is the current key that ParamKluc sends;
    ''' ParamKluc converts it with CShort, so it must hold a whole number from -32768 to 32767.
    ''' </summary>
    Private bSifra_nar As String
    Private bBroj_Plan As String
    ''' <summary>
    ''' The p fields are set only by the Podigni overload and are read only by ParamKluc_OdParam, so
    ''' they keep the last requested key even after the b fields change.
    ''' </summary>
    Private pSifra_GrOrg As String    'Parametar
    Private pSifra_nar As String    'parametar
    Private pBroj_Plan As String 'parametar

    'Dodatni podatoci
    'NE e dopolnitelna bazana.
    Private bDatum_Plan As Date
    ''' <summary>
    ''' The two period dates, like bDatum_Plan, are reset to Today by DrugoReset and are never
    ''' Nothing.
    ''' </summary>
    Private bZaDatumOd As Date
    Private bZaDatumDo As Date
    Private bZabelPlan As String
    Private bVarijPlan As String
    Private bStatusPlan As String
    Private bSifra_pat As String

    ''' <summary>
    ''' Empties all three key parts, so KompletenKluc returns False until they are set again.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_GrOrg = "" : bSifra_nar = "" : bBroj_Plan = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)

    End Sub

    ''' <summary>
    ''' Resets every non-key field to today or empty and drops the item lines.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bDatum_Plan = Today
        bZaDatumOd = Today
        bZaDatumDo = Today
        bSifra_pat = ""
        bZabelPlan = ""
        bVarijPlan = ""
        bStatusPlan = ""
        ' With Nothing here, CistoDodatnoNov returns True without calling any procedure.
        bStaPlan = Nothing
    End Sub

    'callbacks za promeni
    Protected Overrides Sub DodatnoRaise()

    End Sub

    ''' <summary>
    ''' The parameters are cleared because the command object is reused; SebePodigni chooses whether
    ''' the key comes from the current b fields or from the p fields stored by the Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As sqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "SP_PodigniPlanPro"
            .Parameters.Clear()

            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Insert and update send the same parameter set through ParamOpst; only the procedure name
    ''' differs.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As sqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajPlanPro"
            ParamOpst(MojCmd, False)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As sqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniPlanPro"
            ParamOpst(MojCmd, True)
        End With
    End Sub

    ''' <summary>
    ''' Deleting the header needs only the three key parameters.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As sqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiPlanPro"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Clears the command, adds the key first, then all seven header values.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As sqlClient.SqlCommand, ByVal DaliIzm As Boolean)
        With MojCmd
            .Parameters.Clear()

            ParamKluc(MojCmd)

            'Opsti
            .Parameters.Add(New sqlClient.SqlParameter("@Datum_Plan", bDatum_Plan))
            .Parameters.Add(New sqlClient.SqlParameter("@Za_Datum_Od", bZaDatumOd))
            .Parameters.Add(New sqlClient.SqlParameter("@Za_Datum_Do", bZaDatumDo))
            ' An empty route code goes to the database as NULL instead of an empty string.
            .Parameters.Add(New sqlClient.SqlParameter("@Sifra_Pat", IIf(bSifra_pat = "", DBNull.Value, bSifra_pat)))
            .Parameters.Add(New sqlClient.SqlParameter("@ZabelPlan", bZabelPlan))
            .Parameters.Add(New sqlClient.SqlParameter("@Varij_Plan", bVarijPlan))
            .Parameters.Add(New sqlClient.SqlParameter("@Status_Plan", bStatusPlan))
        End With
    End Sub

    ''' <summary>
    ''' Sends each item as a separate sp_ZacuvajPlanProSta call on the shared command and stops at
    ''' the first nonzero return value. For example, with three items where the second returns 5,
    ''' the first is already written, the third is never sent, and the result is False. A
    ''' zero-length array gives UBound -1, so the loop is skipped and the result is True.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As sqlClient.SqlCommand) As Boolean
            If bStaPlan Is Nothing Then Return True
            With MojCmd
                Dim i As Integer
                For i = 0 To UBound(bStaPlan)
                    .CommandText = "sp_ZacuvajPlanProSta"
                    .Parameters.Clear()
                    ParamKluc(MojCmd)
                    .Parameters.Add(New sqlClient.SqlParameter("@Sifra_art", bStaPlan(i).STSifra_Art))
                    ' A blank or whitespace-only control serial is stored as NULL.
                    If bStaPlan(i).STKontrSer.Trim = "" Then
                        .Parameters.Add(New sqlClient.SqlParameter("@KontrSer", DBNull.Value))
                    Else
                        .Parameters.Add(New sqlClient.SqlParameter("@KontrSer", bStaPlan(i).STKontrSer))
                    End If
                    ' STRbr is sent as held in the item; items read by DodeliStavkiOdReader are
                    ' numbered 1, 2, 3 in read order.
                    .Parameters.Add(New sqlClient.SqlParameter("@Rbr", bStaPlan(i).STRbr))
                    .Parameters.Add(New sqlClient.SqlParameter("@Kolic", bStaPlan(i).STKolic))
                    .Parameters.Add(New sqlClient.SqlParameter("@Zaliha", bStaPlan(i).STZaliha))
                    .Parameters.Add(New sqlClient.SqlParameter("@GotovSur", bStaPlan(i).STGotovSur))
                    .Parameters.Add(New sqlClient.SqlParameter("@Koefic", bStaPlan(i).STKoefic))
                    .Parameters.Add(New sqlClient.SqlParameter("@Presm_Kolic", bStaPlan(i).STPresm_Kolic))
                    ' The procedure's return value is read back here; zero means success.
                    .Parameters.Add(New sqlClient.SqlParameter("@Greska", System.Data.SqlDbType.Int))
                    .Parameters("@Greska").Direction = Data.ParameterDirection.ReturnValue

                    .ExecuteNonQuery()
                    If CInt(.Parameters("@Greska").Value) <> 0 Then Return False

                Next

            End With
            Return True
    End Function

    ''' <summary>
    ''' DodatnoIzm also ends here, so an update inserts every current item with the same procedure
    ''' as a new plan.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As sqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    'Specificno za planPro
    Protected Function DodBrs(ByVal MojCmd As sqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        ' Deletes all item lines of the plan in one call keyed by the current b fields. It returns
        ' True only when the return value is 0. Any exception is caught silently and leaves Rez
        ' False.
        Dim Gr As Integer
        Dim Rez As Boolean = False

        Try
            With MojCmd
                .CommandText = "sp_BrisiPlanProSta"
                .Parameters.Clear()
                ParamKluc(MojCmd)

                .Parameters.Add(New sqlClient.SqlParameter("@Greska", System.Data.SqlDbType.Int))
                .Parameters("@Greska").Direction = Data.ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                Gr = .Parameters("@Greska").Value
                If Gr = 0 Then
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
    ''' Both delete hooks remove the items through DodBrs.
    ''' </summary>
    Protected Overrides Function StaroDodatnoBrisi(ByVal MojCmd As sqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False)
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As sqlClient.SqlCommand) As Boolean
        Return DodatnoNov(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As sqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False)
    End Function

#Region "Paramenti"


    ''' <summary>
    ''' CShort turns the order code text into a number, so "12" becomes 12. An empty or non-numeric
    ''' value throws InvalidCastException, and a value above 32767 throws OverflowException.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As sqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New sqlClient.SqlParameter("@Sif_GrOrg", bSifra_GrOrg))  'sqlString
            .Parameters.Add(New sqlClient.SqlParameter("@Sifra_nar", CShort(bSifra_nar)))
            .Parameters.Add(New sqlClient.SqlParameter("@Broj_Plan", bBroj_Plan))  'sqlString
        End With


    End Sub

    'Podigni od parametri
    Private Sub ParamKluc_OdParam(ByVal MojCmd As sqlClient.SqlCommand)
        ' Same three parameters as ParamKluc, taken from the values stored by the Podigni
        ' overload.
        With MojCmd
            .Parameters.Add(New sqlClient.SqlParameter("@Sif_GrOrg", pSifra_GrOrg))  'sqlString
            .Parameters.Add(New sqlClient.SqlParameter("@Sifra_nar", CShort(pSifra_nar)))
            .Parameters.Add(New sqlClient.SqlParameter("@Broj_Plan", pBroj_Plan))  'sqlString
        End With
    End Sub
#End Region


    ''' <summary>
    ''' Podigni dodatno gi cita stavkite na planot.
    ''' </summary>
    ''' <remarks>Stavkite ne mozat da se citaat pred da ja nema glavata.</remarks>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As sqlConnection)

        ' Uses its own command on the given connection so the caller's command is left untouched.
        Dim SqlCmdPod As New sqlClient.SqlCommand
        Dim MojRead As sqlDataReader = Nothing
        Dim Uspeh As Boolean
        Try
            With SqlCmdPod
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniPlanProSta"
                .Parameters.Clear()
                ParamKluc(SqlCmdPod)
                .Parameters.Add(New sqlClient.SqlParameter("@Greska", System.Data.SqlDbType.Int))
                .Parameters("@Greska").Direction = Data.ParameterDirection.ReturnValue

            End With
            MojRead = SqlCmdPod.ExecuteReader()
            DodeliStavkiOdReader(MojRead)
            ' The reader is closed before the return value is read, because SqlClient fills a
            ' return parameter only after the reader is closed.
            MojRead.Close()

            ' A nonzero return only shows a message; any items already placed in bStaPlan stay
            ' there.
            If CInt(SqlCmdPod.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Dodaj StaPlanAC")
                Exit Sub
            End If
        Catch ex As Exception
            Uspeh = False
            ' The error is shown, the reader is closed if still open, and the exception is
            ' rethrown to the caller.
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If Not MojRead Is Nothing Then
                If Not MojRead.IsClosed Then
                    MojRead.Close()
                End If
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fails with the message "Nedefiniran" while the object is in the undefined state, which
    ''' SrediBroj sets; otherwise returns True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As sqlClient.SqlConnection) As Boolean
        ' se vrakja prviot taa greska
        Dim NevStr As String = resTek.GetStrRob("nevneseno")
        Dim Pole As String = resTek.GetStrRob("pole")
        Dim Ima As String
        Ima = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If Ima <> "" Then
            NasaGreska.Poraka = NevStr & Pole & Ima
            Return False
        End If
        Return True
    End Function

#Region "Stavki"
    ''' <summary>
    ''' Rebuilds bStaPlan from scratch, growing it by one element per row. STRbr is the row position
    ''' starting at 1, so three rows give indices 0 to 2 and numbers 1 to 3. No rows leave an empty
    ''' array rather than Nothing.
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlDataReader)
        Dim Zbr As Integer
        Zbr = -1

        bStaPlan = New PlanProSta() {}

        Do While sqlRead.Read

            Zbr = Zbr + 1

            ReDim Preserve bStaPlan(Zbr)


            With bStaPlan(Zbr)

                .STRbr = Zbr + 1

            
                .STSifra_Art = sqlRead("Sifra_Art").ToString


                .STKontrSer = Konv.ObjVoStr(sqlRead("KontrSer"))

            
                ' Kolic is converted with CDec directly, so a NULL quantity throws, while the
                ' other numeric columns go through Konv.
                .STKolic = CDec(sqlRead("Kolic"))


                .STKoefic = Konv.ObjVoDec(sqlRead("Koefic"))

            
                .STPresm_Kolic = Konv.ObjVoDec(sqlRead("Presm_Kolic"))

            
                .STZaliha = Konv.ObjVoDec(sqlRead("Zaliha"))


                .STGotovSur = Konv.ObjVoStr(sqlRead("GotovSur"))


                .STImeArt = sqlRead("ImeArt").ToString


                .STSEdmera = sqlRead("SEdMera").ToString

            End With
        Loop
    End Sub


#End Region

    ''' <summary>
    ''' The key fields are overwritten only when DaliSifra is set. If a read fails, the fields
    ''' assigned before the failure keep their new values, a message is shown and the exception is
    ''' passed on.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' CStr on a NULL key column throws, which reaches the Catch below.
                bSifra_GrOrg = CStr(sqlRead("Sif_GrOrg")).Trim
                bSifra_nar = CStr(sqlRead("Sifra_nar")).Trim
                bBroj_Plan = CStr(sqlRead("Broj_Plan")).Trim
            End If

            'Smesti podatoci
            bDatum_Plan = CDate(sqlRead("Datum_Plan"))

            ' Datum_Plan above uses CDate and cannot be NULL, while these columns are converted
            ' through Konv.
            bZaDatumOd = Konv.ObjVoDate(sqlRead("Za_Datum_Od"))
            bZaDatumDo = Konv.ObjVoDate(sqlRead("Za_Datum_Do"))
            bSifra_pat = Konv.ObjVoStr(sqlRead("sifra_pat"))

            bZabelPlan = Konv.ObjVoStr(sqlRead("ZabelPlan"))
            bVarijPlan = Konv.ObjVoStr(sqlRead("Varij_Plan"))
            bStatusPlan = Konv.ObjVoStr(sqlRead("Status_Plan"))
        Catch ex As Exception
            MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' With GledajBroj False only the group and order code are required; with True the plan number
    ''' must also be set, which is the condition the key setters use before reloading.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_GrOrg = "" Then Return False
        If bSifra_nar = "" Then Return False
        If GledajBroj Then
            If bBroj_Plan = "" Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Stores the requested key in the p fields, empties the current key and runs the base load
    ''' with False, then raises DodeliOdObj whatever the result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_GrOrgPlan As String, ByVal Sifra_Nar As String, ByVal Broj_Plan As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim Pom As Boolean

        pSifra_GrOrg = Sifra_GrOrgPlan
        pSifra_nar = Sifra_Nar
        pBroj_Plan = Broj_Plan

        bSifra_GrOrg = ""
        bSifra_nar = ""
        bBroj_Plan = ""
        ' This goes through the Sifra_GrOrg setter, which runs SrediBroj. Because the order code
        ' is still empty, the setter does not reload.
        Sifra_GrOrg = pSifra_GrOrg
        ' Sifra_Nar here is the ByVal parameter, which hides the property of the same name, so
        ' only the local copy changes and bSifra_nar stays empty.
        Sifra_Nar = pSifra_nar
        Pom = Podigni(False, OpcPostoi, NasaGreska)

        RaiseEvent DodeliOdObj()

        Return Pom
    End Function

    ''' <summary>
    ''' Reloads from the current key with PostoiNepostoi, discards the error details and raises
    ''' DodeliOdObj.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim Greska As Greski
        Dim Pom As Boolean

        Pom = Podigni(True, PodigniOpcii.PostoiNepostoi, Greska)
        RaiseEvent DodeliOdObj()

        Return Pom
    End Function

    ''' <summary>
    ''' SmenetBroj fires only when a non-empty plan number is cleared, but the state is always set
    ''' to Nedefiniran and MojRaise is always called.
    ''' </summary>
    Private Sub SrediBroj()
        If bBroj_Plan <> "" Then
            bBroj_Plan = ""
            RaiseEvent SmenetBroj()
        End If

        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub

    Public Function SledenBroj() As String
        If KompletenKluc(False) = False Then Return ""

        Dim Pom As String = ""
        Return Pom
    End Function

    Public Sub OdrediParamSporedTipNar()
        Dim Narac As BazaTipNar
        Dim NasaGreska As Greski
        Narac = New BazaTipNar
        With Narac
            If .Podigni(bSifra_nar, PodigniOpcii.Postoecki, NasaGreska) Then

            End If
        End With

    End Sub

    'Specialno za custom plan pro narackite
    'Sekoe atributot da se sredi posebno
    Public Property Sifra_GrOrg() As String
        Get
            Return bSifra_GrOrg
        End Get
        Set(ByVal value As String)
            ' Trim throws on Nothing, so callers must pass a string.
            value = value.Trim
            bSifra_GrOrg = value

            'Menuvaj nepodigato
            SrediBroj()

            'Podigni ili ostavi prazno
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Sifra_Nar() As String
        Get
            Return bSifra_nar
        End Get
        Set(ByVal value As String)
            value = value.Trim
            bSifra_nar = value

            ' The order type lookup runs before the plan number is cleared.
            OdrediParamSporedTipNar()
            'Menuvaj nepodigato
            SrediBroj()

            'Podigni ili ostavi prazno
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Broj_Plan() As String
        Get
            Return bBroj_Plan
        End Get
        Set(ByVal value As String)
            ' Trimmed and upper-cased, so " ab12 " becomes "AB12". Unlike the other key setters,
            ' this one does not call SrediBroj, so setting it reloads as soon as all three parts
            ' are present.
            value = value.Trim.ToUpper  ' trim pri podesuvanje
            bBroj_Plan = value

            'Podigni ili ostavi prazno
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    'Promeni se mogat da bidat od nadvoresna strana
    Public Property Datum_Plan() As Date
        Get
            Return bDatum_Plan
        End Get
        Set(ByVal value As Date)
            ' Assigning the same date does nothing; only a real change reaches ObrabCepnat.
            If value <> bDatum_Plan Then
                bDatum_Plan = value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Za_Datum_Od() As Date
        Get
            Return bZaDatumOd
        End Get
        Set(ByVal value As Date)
            If value <> bZaDatumOd Then
                bZaDatumOd = value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Za_Datum_Do() As Date
        Get
            Return bZaDatumDo
        End Get
        Set(ByVal value As Date)
            If value <> bZaDatumDo Then
                bZaDatumDo = value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Pat() As String
        Get
            Return bSifra_pat
        End Get
        Set(ByVal value As String)
            ' Trimming before the comparison means "  X " counts as unchanged when "X" is stored.
            value = value.Trim
            If value <> bSifra_pat Then
                bSifra_pat = value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ZabelPlan() As String
        Get
            Return bZabelPlan
        End Get
        Set(ByVal value As String)
            value = value.Trim
            If value <> bZabelPlan Then
                bZabelPlan = value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VarijPlan() As String
        Get
            Return bVarijPlan
        End Get
        Set(ByVal value As String)
            value = value.Trim
            If value <> bVarijPlan Then
                bVarijPlan = value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property StatusPlan() As String
        Get
            Return bStatusPlan
        End Get
        Set(ByVal value As String)
            value = value.Trim
            If value <> bStatusPlan Then
                bStatusPlan = value
                ObrabCepnat(True)
            End If
        End Set
    End Property

#Region "Stavki"
    ''' <summary>
    ''' One plan line; STImeArt and STSEdmera are filled from the reader but are not sent by
    ''' CistoDodatnoNov.
    ''' </summary>
    Public Structure PlanProSta
        Public STRbr As Integer
        Public STSifra_Art As String
        Public STKontrSer As String
        Public STKolic As Decimal
        Public STGotovSur As String
        Public STKoefic As Decimal
        Public STPresm_Kolic As Decimal
        Public STZaliha As Decimal
        Public STImeArt As String
        Public STSEdmera As String
    End Structure

    Private bStaPlan() As PlanProSta
    ''' <summary>
    ''' The getter returns the internal array itself, so edits to its elements change this object.
    ''' The setter copies the structures by value and reallocates only when the length differs.
    ''' Nothing clears the items, and a zero-length array leaves an empty one.
    ''' </summary>
    Public Property Stavki() As PlanProSta()
        Get
            Return bStaPlan
        End Get
        Set(ByVal value As PlanProSta())
            If value Is Nothing Then
                bStaPlan = Nothing
            Else
                Dim n As Integer = value.Length
                If bStaPlan Is Nothing OrElse bStaPlan.Length <> n Then
                    ReDim bStaPlan(n - 1)
                End If
                Array.Copy(value, bStaPlan, n)
            End If
        End Set
    End Property
#End Region


#Region "Events"
    ''' <summary>
    ''' SmenetBroj is raised by SrediBroj; DodeliOdObj follows every load made through the Podigni
    ''' overload or SebePodigni.
    ''' </summary>
    Public Event SmenetBroj()
    Public Event DodeliOdObj()
#End Region

End Class
