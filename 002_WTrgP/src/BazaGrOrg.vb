''' <summary>
''' Holds one GrOrg record together with its list of member unit codes (bSifraOE) and maps both to
''' SQL Server stored procedures and queries. The Param* overrides give the command text and
''' parameters for the GrOrg row, and the Dodatno* overrides write or remove the SGRORG rows, one
''' per non-empty unit code. PodigniDodatno reads those rows back through SmestiOrgEd, and Smesti
''' copies a GrOrg row into the fields. Most property setters trim or upper-case their input and
''' call ObrabCepnat(True) only when the value changes; DanCeni and FinIzvKod call it on every set,
''' and OrgVoPovekeGrpCeni never does. VoRed, ProveriEdinstvena and ProveriSoFinIzvKod check the
''' required fields, and check that none of this group's unit codes already sits in a different
''' group with the same flag or FinIzvKod, reporting through NasaGreska.Poraka.
''' </summary>
Public Class BazaGrOrg
    Inherits BazaOpstObj

    Private bSif_GrOrg As String
    Private bImeGrOrg As String
    ''' <summary>
    ''' The checks compare this flag with "D", and DrugoReset sets it to "N", whereas the other
    ''' flags reset to an empty string.
    ''' </summary>
    Private bEdinstvena As String
    Private bAktivna As String
    Private bGotovPro As String
    Private bZaedPlanCeni As String
    Private bDaliPogon As String
    Private bOznaka As String
    Private bZaokr_ZC As String
    Private bDanCeni As String
    Private bFinIzvKod As Integer
    ''' <summary>
    ''' Member unit codes kept as text. DrugoReset and SmestiOrgEd leave at least one element, with
    ''' a single "" meaning none, and empty entries are skipped when saving and when building
    ''' DajNizaOrgEd.
    ''' </summary>
    Private bSifraOE() As String

    Private pSif_GrOrg As String

    'vo slucaj da mu e dodelena sifra na grupa organizaciona edinica i se nao|a vo povekje grupi na ceni
    Private bOrgVoPovekeGrpCeni As Boolean

    ''' <summary>
    ''' Raised at the end of DrugoReset and from DodatnoRaise.
    ''' </summary>
    Public Event DodeliOdObj()
    Public Overrides Function InternoIme() As String
        Return "GrOrg"
    End Function

    Protected Overrides Sub KlucReset()
        bSif_GrOrg = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' The key is stored trimmed because the overlap checks compare it with trimmed Sif_GrOrg
        ' values read from the database, and untrimmed keys would make a group clash with itself.
        bSif_GrOrg = Sifra.Trim
    End Sub

    ''' <summary>
    ''' Clears every field except the key and bOrgVoPovekeGrpCeni, leaving bSifraOE as one empty
    ''' entry.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeGrOrg = ""
        bEdinstvena = "N"
        bAktivna = ""
        bGotovPro = ""
        bZaedPlanCeni = ""
        bDaliPogon = ""
        bOznaka = ""
        ReDim bSifraOE(0)
        bSifraOE(0) = ""
        bZaokr_ZC = ""
        bDanCeni = ""
        bFinIzvKod = 0
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Reuses the given command and clears its parameters before each call, so sp_ZacuvajSGrOrg
    ''' runs once per non-empty code. For example, codes "5", "", "12" give two executions. Each
    ''' code goes through Convert.ToInt16, so a non-numeric code or one outside -32768..32767 throws
    ''' at that point.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        With MojCmd
            Dim I As Integer

            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajSGrOrg"

            For I = 0 To UBound(bSifraOE)
                If bSifraOE(I) <> "" Then
                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_grorg", bSif_GrOrg))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_oe", System.Convert.ToInt16(bSifraOE(I))))
                    .ExecuteNonQuery()
                End If
            Next

        End With
        Return True

    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' The member set is replaced as a whole: rows for this key are passed to DodatnoBrisi
        ' first and the current codes are inserted afterwards. Reversing the order would remove
        ' the rows just written.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function


    ''' <summary>
    ''' Uses the same generic procedure as ParamBrisi and differs only in the table name, which here
    ''' is SGRORG.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", bSif_GrOrg))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "SGRORG"))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    Protected Overrides Sub PodigniDodatno(ByVal pSif_GrOrg As String, ByVal cnTek As System.Data.SqlClient.SqlConnection)
        ' Builds its own command on the connection it receives instead of reusing a caller's
        ' command.
        Dim MojCmd As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lkpSGrOrg"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", pSif_GrOrg))
        End With

        sqlRead = MojCmd.ExecuteReader()
        Try
            SmestiOrgEd(sqlRead)
        Finally
            sqlRead.Close()
        End Try

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSif_GrOrg As String)
        With MojCmd
            pSif_GrOrg = pSif_GrOrg
            ' Loads the GRORG row by key through the generic sp_PodigniMatic.
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSif_GrOrg))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "GRORG"))
        End With
    End Sub

    ''' <summary>
    ''' Adds the eleven parameters shared by insert and update. ParamNov and ParamIzm clear the
    ''' collection first, so reusing one command does not duplicate them.
    ''' </summary>
    Private Sub ParamZaednicki(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_GrOrg", bSif_GrOrg))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Ime_GrOrg", bImeGrOrg))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Edinstvena", bEdinstvena))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Aktivna", bAktivna))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@GotovPro", bGotovPro))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ZaedPlanCeni", bZaedPlanCeni))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DaliPogon", bDaliPogon))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Oznaka", bOznaka))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Zaokr_ZC", bZaokr_ZC))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DanCeni", bDanCeni))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@FinIzvKod", bFinIzvKod))
        End With

    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajGrOrg"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniGrOrg"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Deletes the GRORG row through the same procedure that DodatnoBrisi uses for SGRORG.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", bSif_GrOrg))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "GRORG"))
        End With
    End Sub

    'Proceduarata e vo funkcija na provera da li vneseno site polinja vo formata
    'Smesteno vo klasata zatoa shto ja proveruva logicnata celovitost na slogot. 
    'Ako ne vrakja FALSE i nasa{a greska so cel ponatamu formata da ja iskoristi
    'ova vo soodvetna smisla pr. da go vrati fokusot na pole etc.
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim nevneseno As String, polev As String
        Dim PorPrazno As String
        Dim MojCmdPro As System.Data.SqlClient.SqlCommand
        Dim Rdr2 As System.Data.SqlClient.SqlDataReader
        Dim I, J As Integer
        Dim MIndOe As System.Data.SqlClient.SqlCommand
        Dim L, N As Integer
        Dim IndOe As System.Data.SqlClient.SqlDataReader

        nevneseno = resTek.GetStrRob("nevneseno")
        polev = resTek.GetStrRob("pole")

        PorPrazno = ""

        ' The checks run in order and stop at the first failure: state, key, name, then the
        ' Edinstvena, GotovPro and ZaedPlanCeni overlap checks.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSif_GrOrg = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("p-gr_orged")
            Return False
        End If


        If bImeGrOrg = "" Then
            PorPrazno = resTek.GetStrRob("Ime")
        End If

        If PorPrazno <> "" Then
            ' The message joins the resource texts for "nevneseno" and "pole" with the name of the
            ' missing field.
            NasaGreska.Poraka = nevneseno & polev & PorPrazno
            Return False
        End If

        If bEdinstvena = "D" Then
            ' Runs in silent mode, so a clash returns False at once unless bOrgVoPovekeGrpCeni is
            ' True.
            If Not ProveriEdinstvena(False, NasaGreska) Then Return False
        End If


        'Bidejki GOTOV PROIZVOD e peh tvrdi takvi ne mozat bidejki se edinstveni
        'vo svoj zapis osven ako konkretniot peh e predvideten za edinstvena cenovna grupa zatoa
        'testten kako ZAEDNICKA PLANSKA CENOVNA GRUPA
        If bGotovPro = "D" Then
            MojCmdPro = New System.Data.SqlClient.SqlCommand
            With MojCmdPro
                .Connection = cn
                .CommandType = CommandType.Text
                ' Reads every unit code held by any group flagged GotovPro = 'D'. Rows of this
                ' same group are skipped by the key comparison, so re-saving an existing group
                ' passes. For example, if this group G2 holds "7", a row (G1, 7) fails with a
                ' message naming 7 and G1.
                .CommandText = "SELECT G.*, S.Sifra_OE FROM GrOrg G INNER JOIN SGrOrg S ON S.Sif_GrOrg = G.Sif_GrOrg " & _
                                    "WHERE G.GotovPro = 'D' "
            End With

            Rdr2 = MojCmdPro.ExecuteReader()

            While Rdr2.Read

                J = Rdr2("Sifra_Oe")
                For I = 0 To UBound(bSifraOE)
                    If Konv.TxtVoInt(bSifraOE(I)) = J Then
                        If Rdr2("Sif_GrOrg").ToString.Trim <> bSif_GrOrg Then
                            NasaGreska.Poraka = bSifraOE(I) & " " & resTek.GetStrRob("postoi") & " " & resTek.GetStrRob("vo") & " " & Rdr2("Sif_GrOrg")
                            ' The reader is closed before returning so the connection can run the
                            ' next command.
                            Rdr2.Close() 'zatvoren citac
                            Return False
                        End If
                    End If
                Next
            End While
            Rdr2.Close() 'zatvoren citac
        End If


        If bZaedPlanCeni = "D" Then
            MIndOe = New System.Data.SqlClient.SqlCommand
            With MIndOe
                .Connection = cn
                .CommandType = CommandType.Text
                ' Same scan as the GotovPro one, but over groups flagged ZaedPlanCeni = 'D'.
                .CommandText = "SELECT G.*, S.Sifra_OE FROM GrOrg G INNER JOIN SGrOrg S ON S.Sif_GrOrg = G.Sif_GrOrg " & _
                                    "WHERE G.ZaedPlanCeni = 'D' "
            End With

            IndOe = MIndOe.ExecuteReader
            While IndOe.Read

                L = IndOe("Sifra_Oe")
                For N = 0 To UBound(bSifraOE)
                    If Konv.TxtVoInt(bSifraOE(N)) = L Then
                        If IndOe("Sif_GrOrg").ToString.Trim <> bSif_GrOrg Then
                            NasaGreska.Poraka = bSifraOE(N) & " " & resTek.GetStrRob("postoi") & " " & resTek.GetStrRob("vo") & " " & IndOe("Sif_GrOrg")
                            IndOe.Close()
                            Return False
                        End If
                    End If
                Next
            End While
            IndOe.Close()
        End If

        Return True

    End Function

    ''' <summary>
    ''' The key is copied only when DaliSifra is True. Edinstvena keeps its previous value when the
    ''' column is NULL, whereas the other columns go through Konv.ObjVoStr or ObjVoInt.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            If DaliSifra Then
                bSif_GrOrg = sqlRead("sif_grorg").ToString.Trim
            End If
            bImeGrOrg = sqlRead("ime_grorg").ToString.Trim


            If Not sqlRead("Edinstvena") Is DBNull.Value Then bEdinstvena = sqlRead("Edinstvena")
            bGotovPro = Konv.ObjVoStr(sqlRead("GotovPro"))
            bAktivna = Konv.ObjVoStr(sqlRead("Aktivna"))
            bZaedPlanCeni = Konv.ObjVoStr(sqlRead("ZaedPlanCeni"))
            bDaliPogon = Konv.ObjVoStr(sqlRead("DaliPogon"))
            bOznaka = Konv.ObjVoStr(sqlRead("Oznaka"))
            bZaokr_ZC = Konv.ObjVoStr(sqlRead("Zaokr_ZC"))
            bDanCeni = Konv.ObjVoStr(sqlRead("DanCeni"))
            bFinIzvKod = Konv.ObjVoInt(sqlRead("FinIzvKod"))
        Catch ex As Exception
            ' A read error is shown in a message box and swallowed. Fields assigned before the
            ' failing column keep their new values, and the rest keep their old ones.
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Fills the member unit codes from the reader of sp_lkpSGrOrg. Room is first made for 301 codes
    ''' (indices 0 to 300) and grown when more rows come, and the array is then cut down to the number of rows read.
    ''' </summary>
    Private Sub SmestiOrgEd(ByVal sqlReadbark As SqlClient.SqlDataReader)
        Dim I As Integer = -1
        ReDim bSifraOE(300)
        Do While sqlReadbark.Read
            I += 1
            If I > UBound(bSifraOE) Then ReDim Preserve bSifraOE(I * 2)
            bSifraOE(I) = sqlReadbark("Sifra_oe")
        Loop
        ' When no rows come back, the single empty entry is restored, the same shape DrugoReset
        ' gives, so loops up to UBound still run once.
        If I < 0 Then
            ReDim bSifraOE(0)
            bSifraOE(0) = ""
        Else
            ReDim Preserve bSifraOE(I)
        End If

    End Sub

    Public Property Sif_GrOrg() As String
        Get
            Return bSif_GrOrg
        End Get
        Set(ByVal Value As String)
            Dim NS As String

            ' The value is trimmed before the comparison, so setting " A1 " over "A1" is no change
            ' and does not call ObrabCepnat.
            NS = Trim(Value)
            If NS <> bSif_GrOrg Then
                bSif_GrOrg = NS
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ImeGrOrg() As String
        Get
            Return bImeGrOrg
        End Get
        Set(ByVal Value As String)
            Dim NS As String

            NS = Trim(Value)
            If NS <> bImeGrOrg Then
                bImeGrOrg = NS
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Edinstvena() As String
        Get
            Return bEdinstvena
        End Get
        Set(ByVal Value As String)
            ' The raw value is compared before upper-casing, so setting "d" over "D" counts as a
            ' change and calls ObrabCepnat while storing the same "D".
            If Value <> bEdinstvena Then
                bEdinstvena = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Aktivna() As String
        Get
            Return bAktivna
        End Get
        Set(ByVal Value As String)
            If Value <> bAktivna Then
                bAktivna = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property GotovPro() As String
        Get
            Return bGotovPro
        End Get
        Set(ByVal Value As String)
            If Value <> bGotovPro Then
                bGotovPro = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ZaedPlanCeni() As String
        Get
            Return bZaedPlanCeni
        End Get
        Set(ByVal Value As String)
            If Value <> bZaedPlanCeni Then
                ' Stored as given, without trimming or upper-casing, so the checks match only an
                ' exact "D".
                bZaedPlanCeni = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property DaliPogon() As String
        Get
            Return bDaliPogon
        End Get
        Set(ByVal Value As String)
            If Value <> bDaliPogon Then
                bDaliPogon = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property OrgEdinici() As String()
        Get
            ' Returns the internal array itself, so a caller writing into it changes bSifraOE
            ' without calling ObrabCepnat.
            Return bSifraOE
        End Get
        Set(ByVal Value As String())
            Dim I, MaksInd As Integer
            Dim PomNiza() As String

            MaksInd = UBound(Value)
            ReDim PomNiza(MaksInd)
            Array.Copy(Value, PomNiza, MaksInd + 1)

            ' A different length re-creates bSifraOE with every entry cleared and marks the object
            ' changed. Entries are trimmed when stored.
            If PomNiza.Length <> bSifraOE.Length Then
                ReDim bSifraOE(MaksInd)
                ObrabCepnat(True)
            End If
            For I = 0 To MaksInd
                ' The untrimmed incoming entry is compared with the stored trimmed one, so an
                ' entry such as " 4" is rewritten and marks a change on every set.
                If PomNiza(I) <> bSifraOE(I) Then
                    bSifraOE(I) = PomNiza(I).Trim
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

    Public ReadOnly Property DajNizaOrgEd() As String
        Get
            Dim I As Integer
            Dim pom As String = ""
            ' Joins the non-empty codes with ", ". For example, {"3", "", "8"} gives "3, 8", and
            ' all-empty gives "".
            For I = 0 To UBound(bSifraOE)
                If bSifraOE(I) <> "" Then
                    If pom <> "" Then
                        pom = pom & ", "
                    End If
                    pom = pom & bSifraOE(I)
                End If
            Next
            Return pom
        End Get
    End Property

    Public Property Oznaka() As String
        Get
            Return bOznaka
        End Get
        Set(ByVal Value As String)
            If Value <> bOznaka Then
                bOznaka = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Zakor_ZC() As String
        Get
            Return bZaokr_ZC
        End Get
        Set(ByVal Value As String)
            If Value <> bZaokr_ZC Then
                bZaokr_ZC = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DanCeni() As String
        Get
            Return bDanCeni
        End Get
        Set(ByVal Value As String)
            ' Assigns and calls ObrabCepnat even when the value is unchanged.
            bDanCeni = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property FinIzvKod() As Integer
        Get
            Return bFinIzvKod
        End Get
        Set(ByVal Value As Integer)
            bFinIzvKod = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property OrgVoPovekeGrpCeni() As Boolean
        Get
            Return bOrgVoPovekeGrpCeni
        End Get
        Set(ByVal Value As Boolean)
            ' Not read from or written to the database, not cleared by DrugoReset, and setting it
            ' does not call ObrabCepnat.
            bOrgVoPovekeGrpCeni = Value
        End Set
    End Property


    Public Shared Function ImeDaj(ByVal wGrOrg As String) As String
        ' Loads a fresh instance by key with PodigniOpcii.Postoecki and returns "" when Podigni
        ' returns False.
        Dim wNasaBazGrOrg As New BazaGrOrg
        Dim wGreska As Greski
        If wNasaBazGrOrg.Podigni(wGrOrg, PodigniOpcii.Postoecki, wGreska) Then
            Return (wNasaBazGrOrg.ImeGrOrg)
        End If
        Return ""
    End Function

    Public Shared Function DajOrgEdZaGrupa(ByVal wGrOrg As String) As String
        ' Works the same way as ImeDaj but returns the comma-joined code list.
        Dim wNasaBazGrOrg As New BazaGrOrg
        Dim wGreska As Greski
        If wNasaBazGrOrg.Podigni(wGrOrg, PodigniOpcii.Postoecki, wGreska) Then
            Return (wNasaBazGrOrg.DajNizaOrgEd)
        End If
        Return ""
    End Function

    Public Function ProveriEdinstvena(ByVal Zboruvaj As Boolean, ByRef NasaGreska As Greski) As Boolean
        Dim I, J As Integer
        Dim Rdr As SqlClient.SqlDataReader
        Dim Cmd As New SqlClient.SqlCommand
        ' Starts True and becomes False only when a clash is reported in talking mode.
        Dim RealizirajGreska As Boolean = True


        With Cmd
            .Connection = cn
            .CommandType = CommandType.Text
            .CommandText = "SELECT G.*, S.Sifra_OE FROM GrOrg G INNER JOIN SGrOrg S ON S.Sif_grOrg = G.Sif_GrOrg " & _
                                "WHERE G.Edinstvena = 'D' "
        End With

        Rdr = Cmd.ExecuteReader()

        ' In talking mode (Zboruvaj True), every clash with another unique group is shown in a
        ' message box and the scan goes on, ending with False. In silent mode the first clash
        ' returns False, unless bOrgVoPovekeGrpCeni is True; in that case the scan continues, the
        ' last message stays in NasaGreska.Poraka, and the result is True.
        While Rdr.Read
            J = Rdr("Sifra_Oe")
            For I = 0 To UBound(bSifraOE)
                If Konv.TxtVoInt(bSifraOE(I)) = J Then
                    If Rdr("Sif_GrOrg").ToString.Trim <> bSif_GrOrg Then
                        NasaGreska.Poraka = bSifraOE(I) & " " & resTek.GetStrRob("postoi") & " " & resTek.GetStrRob("vo") & " " & Rdr("Sif_GrOrg")
                        If Zboruvaj Then
                            MsgBox(NasaGreska.Poraka)
                            RealizirajGreska = False
                        Else
                            If Not bOrgVoPovekeGrpCeni Then
                                Rdr.Close()
                                Return False
                            End If
                        End If
                    End If
                End If
            Next
        End While
        Rdr.Close()
        Return RealizirajGreska
    End Function

    'Proceduarata me vo funkcija da provera dali postoi organizaciona edinica vo razlicna
    'grupa so ist finansiski izvor kod. 
    Public Function ProveriSoFinIzvKod(ByVal Zboruvaj As Boolean, ByRef NasaGreska As Greski) As Boolean
        Dim I, J As Integer
        Dim Rdr As SqlClient.SqlDataReader
        Dim Cmd As New SqlClient.SqlCommand
        Dim RealizirajGreska As Boolean = True

        ' Rows come from sp_DajGrOrgSoFinIzvKod, which is given this group's FinIzvKod and key.
        ' Unlike the other checks, there is no comparison with bSif_GrOrg here, so every returned
        ' row whose code matches one of ours counts as a clash.
        With Cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajGrOrgSoFinIzvKod"
            .Parameters.Add(New SqlClient.SqlParameter("@FinIzvKod", FinIzvKod))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_Grorg", Sif_GrOrg))
        End With

        Rdr = Cmd.ExecuteReader()

        While Rdr.Read
            J = Rdr("Sifra_Oe")
            For I = 0 To UBound(bSifraOE)
                If Konv.TxtVoInt(bSifraOE(I)) = J Then
                    ' The message adds the resource text "so-kod" and this group's FinIzvKod after
                    ' the other group's key.
                    NasaGreska.Poraka = bSifraOE(I) & " " & resTek.GetStrRob("postoi") & " " & resTek.GetStrRob("vo") & " " & Rdr("Sif_GrOrg") & " " & resTek.GetStrRob("so-kod") & " " & bFinIzvKod
                    If Zboruvaj Then
                        MsgBox(NasaGreska.Poraka)
                        RealizirajGreska = False
                    Else
                        Rdr.Close()
                        Return False
                    End If
                    ' Exit While leaves the reader loop at the first clash in talking mode, so at
                    ' most one message box appears and the result is False.
                    Exit While
                End If
            Next
        End While
        Rdr.Close()
        Return RealizirajGreska

    End Function

End Class
