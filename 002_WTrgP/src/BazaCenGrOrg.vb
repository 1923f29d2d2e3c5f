' Loads, validates and saves one article's purchase price and its selling prices per group of
' organisational units, using stored procedures. Smesti reads the purchase price, and
' PodigniDodatno fills bCeni with one StavkiCeni row per group plus that group's unit codes. Both
' keep snapshots of the loaded values (bStaraNabC, StarIzn), so a save can tell which prices
' changed. On save, ParamNov/ParamIzm give the main command only the purchase price, and
' DodatnoNov writes the group rows, logs changed prices and pushes the prices down to the units.
' DodatnoNov can also repeat that push in a second database under its own transaction. An edit is
' a DodatnoBrisi followed by a DodatnoNov.
Imports System.Data.SqlClient

Public Class BazaCenGrOrg
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised by DrugoReset and DodatnoRaise, so listeners can re-read the properties after a reset
    ''' or a load.
    ''' </summary>
    Public Event DodeliOdObj()
    Private bSifArt As String
    ''' <summary>
    ''' bStaraNabC and bStaraNabCDrBaza hold the purchase prices as loaded by Smesti. DodatnoNov
    ''' compares bNabCena against bStaraNabC to decide whether to log a change. bNabCenaDrBaza is
    ''' only read when bDrBazaSifKup is set.
    ''' </summary>
    Private bTekCena, bNabCena, bNabCenaDrBaza, bStaraNabC, bStaraNabCDrBaza As Decimal
    ''' <summary>
    ''' One element per group. Nothing means no rows; otherwise SmestiCeni sizes the array to
    ''' exactly the rows read.
    ''' </summary>
    Private bCeni() As StavkiCeni
    Private pSifArt As String
    Private bAkcProd As String
    ''' <summary>
    ''' Only the value "N" stops the push to units in the current database; any other value,
    ''' including the empty default, allows it.
    ''' </summary>
    Private bSmeniCeniVoLanveNexOdCenGrOrg As String = ""
    Private bOznGrOrg As String = ""
    ''' <summary>
    ''' Unit codes that DodatnoNov skips when pushing prices in the current database. Codes are
    ''' compared after trimming both sides.
    ''' </summary>
    Private bOrgEdBez902() As String
    ''' <summary>
    ''' A comma-separated list of unit codes; when it is non-empty, the push is repeated in the
    ''' second database. Entries are not trimmed, so in "101, 102" the entry " 102" never equals the
    ''' trimmed code "102".
    ''' </summary>
    Private bUpdLanveNexDrBaza As String = ""
    ''' <summary>
    ''' When non-empty, ParamPodigni loads through sp_PodigniArt_i_Cen1Kup with this code, and
    ''' Smesti also reads NabavnaDrBaza.
    ''' </summary>
    Private bDrBazaSifKup As String = ""
    Private bPrevzOdImeDrugaBaza As String = ""

    Public Overrides Function InternoIme() As String
        Return "CenGrOrg"
    End Function

    Protected Overrides Sub KlucReset()
        bSifArt = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifArt = Sifra
    End Sub

    ''' <summary>
    ''' Clears the loaded data only. The key and the configuration fields set through the write-only
    ''' properties (bSmeni…, bOznGrOrg, bUpdLanveNexDrBaza, bDrBazaSifKup, bPrevzOdImeDrugaBaza)
    ''' survive a reset and apply to the next load or save.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bCeni = Nothing
        bTekCena = 0
        bNabCena = 0
        bNabCenaDrBaza = 0
        bStaraNabC = 0
        bStaraNabCDrBaza = 0
        bAkcProd = ""
        bOrgEdBez902 = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    'zacuvaj cenovnik (trguvanje na drobno, org edinica) i izjednaci gi cenite i vo drugata baza (trguvanje na debelo)
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim SC As New SqlClient.SqlCommand
        Dim SC2 As New SqlClient.SqlCommand
        Dim SqlTr As SqlClient.SqlTransaction
        Dim SqlCn2 As SqlClient.SqlConnection
        Dim i, PostBr, I2, j As Integer
        Dim Sifra, niza() As String
        Dim najdeno As Boolean

        ' With bCeni Nothing, nothing is written here, and the purchase-price change log below is
        ' skipped too, because it sits inside this block.
        If Not bCeni Is Nothing Then
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 60
                For PostBr = 0 To UBound(bCeni)
                    ' A row with an empty group code or a zero price is neither saved, logged nor
                    ' pushed. After the delete in DodatnoIzm, setting a price to 0 therefore
                    ' removes that group's stored row.
                    If bCeni(PostBr).Sifra <> "" And bCeni(PostBr).Iznos > 0 Then
                        .CommandText = "sp_ZacuvajCenGrOrg"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", bCeni(PostBr).Sifra))
                        .Parameters.Add(New SqlClient.SqlParameter("@Cena", bCeni(PostBr).Iznos))
                        .Parameters.Add(New SqlClient.SqlParameter("@Dozv", bCeni(PostBr).Fleg))
                        .Parameters.Add(New SqlClient.SqlParameter("@CenaR", bCeni(PostBr).CenaR))
                        ' A changed price resets @Ispraten to empty, while an unchanged one keeps
                        ' the loaded value. For example, StarIzn 100 and Iznos 120 send "" and
                        ' also write the "P" log record below.
                        If bCeni(PostBr).Iznos <> bCeni(PostBr).StarIzn Then
                            .Parameters.Add(New SqlClient.SqlParameter("@Ispraten", ""))
                        Else
                            .Parameters.Add(New SqlClient.SqlParameter("@Ispraten", bCeni(PostBr).Ispraten))
                        End If
                        .ExecuteNonQuery()

                        If bCeni(PostBr).Iznos <> bCeni(PostBr).StarIzn Then
                            .CommandText = "sp_ZacuvajRazlFix"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlClient.SqlParameter("@Tip", "P"))
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
                            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", bCeni(PostBr).Sifra))
                            .Parameters.Add(New SqlClient.SqlParameter("@Stara_Cena", bCeni(PostBr).StarIzn))
                            .Parameters.Add(New SqlClient.SqlParameter("@Nova_Cena", bCeni(PostBr).Iznos))
                            .Parameters.Add(New SqlClient.SqlParameter("@Datum", Date.Now))
                            .ExecuteNonQuery()
                        End If

                        'update-iranje na cena vo soodvetnite org ed.
                        If bSmeniCeniVoLanveNexOdCenGrOrg <> "N" Then
                            ' UBound needs Sifra_OE to be an array, and PodigniDodatno only
                            ' assigns it when the group itself loads.
                            For I2 = 0 To UBound(bCeni(PostBr).Sifra_OE)
                                Sifra = bCeni(PostBr).Sifra_OE(I2).Trim
                                If Sifra <> "" Then
                                    ' najdeno stays True unless the code appears in bOrgEdBez902.
                                    ' For example, an entry "105 " still excludes the code "105",
                                    ' because both sides are trimmed.
                                    najdeno = True
                                    If Not bOrgEdBez902 Is Nothing Then
                                        For i = 0 To UBound(bOrgEdBez902)
                                            If bOrgEdBez902(i).Trim = Sifra Then
                                                najdeno = False
                                                Exit For
                                            End If
                                        Next i
                                    End If
                                    If najdeno Then
                                        .CommandText = "sp_902"
                                        .Parameters.Clear()
                                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Sifra))
                                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
                                        .Parameters.Add(New SqlClient.SqlParameter("@KrCena", bCeni(PostBr).Iznos))
                                        ' Any DanCeni other than "N", including empty, is sent as
                                        ' "D".
                                        If bCeni(PostBr).DanCeni = "N" Then
                                            .Parameters.Add(New SqlClient.SqlParameter("@DanKrCena", "N"))
                                        Else
                                            .Parameters.Add(New SqlClient.SqlParameter("@DanKrCena", "D"))
                                        End If
                                        ' The unit update is dated with today's date without a
                                        ' time, while the change logs use Date.Now.
                                        .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", DateTime.Today))
                                        .Parameters.Add(New SqlClient.SqlParameter("@Akciska_Prod", bAkcProd))
                                        .ExecuteNonQuery()
                                    End If
                                End If
                            Next I2
                        End If
                    End If
                Next
                ' A purchase-price change is logged once per save with type "N" and a null group.
                ' The price itself is written by the main command that ParamOpst prepares.
                If bNabCena <> bStaraNabC Then
                    .CommandText = "sp_ZacuvajRazlFix"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Tip", "N"))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Stara_Cena", bStaraNabC))
                    .Parameters.Add(New SqlClient.SqlParameter("@Nova_Cena", bNabCena))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum", Date.Now))
                    .ExecuteNonQuery()
                End If
            End With
        End If

        ' The second database gets its own connection and transaction, separate from MojCmd. If it
        ' cannot be opened, the method returns False. If a statement fails there, only that
        ' transaction is rolled back, the message is shown and the method still returns True.
        If bUpdLanveNexDrBaza <> "" Then
            If Not bCeni Is Nothing Then
                Try
                    If MaskDokr.OtvoriDrugaBaza("D", SqlCn2, bPrevzOdImeDrugaBaza) = False Then
                        Return False
                    End If
                    SqlTr = SqlCn2.BeginTransaction
                    ' Unlike the first pass, this pass ignores bOrgEdBez902 and
                    ' bSmeniCeniVoLanveNexOdCenGrOrg. Only units whose codes appear in this list
                    ' are updated, and a code listed twice is sent twice.
                    niza = bUpdLanveNexDrBaza.Split(","c)

                    With SC
                        .Connection = SqlCn2
                        .CommandTimeout = 60
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_902"
                        .Transaction = SqlTr
                    End With

                    For i = 0 To UBound(bCeni)
                        If bCeni(i).Sifra <> "" And bCeni(i).Iznos > 0 Then
                            For j = 0 To UBound(bCeni(i).Sifra_OE)
                                Sifra = bCeni(i).Sifra_OE(j).Trim
                                If Sifra <> "" Then
                                    For PostBr = 0 To UBound(niza)
                                        If niza(PostBr) = Sifra Then
                                            'update-iranje na cena vo soodvetna org ed.
                                            With SC
                                                .Parameters.Clear()
                                                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Sifra))
                                                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
                                                .Parameters.Add(New SqlClient.SqlParameter("@KrCena", bCeni(i).Iznos))
                                                If bCeni(i).DanCeni = "N" Then
                                                    .Parameters.Add(New SqlClient.SqlParameter("@DanKrCena", "N"))
                                                Else
                                                    .Parameters.Add(New SqlClient.SqlParameter("@DanKrCena", "D"))
                                                End If
                                                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", DateTime.Today))
                                                .Parameters.Add(New SqlClient.SqlParameter("@Akciska_Prod", bAkcProd))
                                                .ExecuteNonQuery()
                                            End With
                                        End If
                                    Next PostBr
                                End If
                            Next j
                        End If
                    Next i

                    ' Sets the second database's purchase price to bNabCena, inside the same
                    ' transaction as the unit updates.
                    With SC2
                        .Connection = SqlCn2
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "SP_ZacuvajNabCena"
                        .Transaction = SqlTr
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
                        .Parameters.Add(New SqlClient.SqlParameter("@Nabavna", bNabCena))
                        .ExecuteNonQuery()
                    End With
                    ' Commits only after every unit update and the purchase price have succeeded,
                    ' so the second database takes all of them or none.
                    SqlTr.Commit()
                Catch ex As System.Exception
                    Try
                        ' A failure during rollback is swallowed, so the message box shows the
                        ' original error.
                        SqlTr.Rollback()
                    Catch exRoll As Exception
                    End Try
                    MessageBox.Show(ex.Message)
                Finally
                    If Not SqlCn2 Is Nothing Then
                        SqlCn2.Close()
                    End If
                End Try
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' An edit is a delete plus a re-insert, so the delete scope chosen by bOznGrOrg decides which
    ''' stored group rows are replaced.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            ' With a group marker set, only the groups held in bCeni are deleted, and nothing is
            ' deleted when bCeni is empty. Without a marker, every group price of the article is removed.
            If bOznGrOrg <> "" Then
                If Not bCeni Is Nothing Then
                For i = 0 To UBound(bCeni)
                    ' Rows with an empty group code are skipped; a group dropped from bCeni keeps
                    ' its stored price while a marker is set.
                    If bCeni(i).Sifra <> "" Then
                        .CommandText = "sp_BrisiCenGrOrg1GrOrg"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bSifArt))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", bCeni(i).Sifra))
                        .ExecuteNonQuery()
                    End If
                Next
                End If
            Else
                'brisi gi site ceni po grupi org.ed. za artiklot
                .CommandText = "sp_BrisiCenGrOrg"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bSifArt))
                .ExecuteNonQuery()
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Reads the group rows into bCeni, then fills each row's unit codes. SmestiCeni computes
    ''' margins from bNabCena as it stands at this moment.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim cm As New SqlClient.SqlCommand
        Dim sqlrrab As SqlClient.SqlDataReader
        Dim Gr As Greski
        Dim i As Integer
        Dim ba As BazaGrOrg

        With cm
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lkpCenGrOrg"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
            If bOznGrOrg <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@OznakaGrOrg", bOznGrOrg))
            End If
        End With
        sqlrrab = cm.ExecuteReader
        SmestiCeni(sqlrrab)
        sqlrrab.Close()

        'podigni gi i org edinicite za sekoja grupa
        If Not bCeni Is Nothing Then
            ba = New BazaGrOrg
            For i = 0 To UBound(bCeni)
                ' A single BazaGrOrg is reused for every group. A row whose group does not load
                ' with PodigniOpcii.Postoecki keeps Sifra_OE unassigned.
                If ba.Podigni(bCeni(i).Sifra, PodigniOpcii.Postoecki, Gr) Then
                    bCeni(i).Sifra_OE = ba.OrgEdinici
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' First fetches the article's current price for unit code 100 on cn into bTekCena, then sets
    ''' MojCmd's text and parameters for the main load.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        Dim Cm As SqlClient.SqlCommand
        Dim Cm2 As New SqlClient.SqlCommand
        Dim Izlez, Vlez As Decimal

        'zemi tekovna zaliha
        With Cm2
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lanvenex_kompakt"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bSifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", 100))
            .Parameters.Add(New SqlClient.SqlParameter("@Vlez", SqlDbType.Decimal))
            .Parameters("@Vlez").Direction = ParameterDirection.Output
            .Parameters("@Vlez").Scale = 2
            .Parameters("@Vlez").Value = 0
            .Parameters.Add(New SqlClient.SqlParameter("@Izlez", SqlDbType.Decimal))
            .Parameters("@Izlez").Direction = ParameterDirection.Output
            .Parameters("@Izlez").Scale = 2
            .Parameters("@Izlez").Value = 0
            .Parameters.Add(New SqlClient.SqlParameter("@Cena", SqlDbType.Decimal))
            .Parameters("@Cena").Direction = ParameterDirection.Output
            .Parameters("@Cena").Scale = 2
            .Parameters("@Cena").Value = 0
            .ExecuteNonQuery()
            Izlez = Konv.ObjVoDec(.Parameters("@Izlez").Value)
            Vlez = Konv.ObjVoDec(.Parameters("@Vlez").Value)

            bTekCena = Konv.ObjVoDec(.Parameters("@Cena").Value)
        End With

        Cm = MojCmd
        ' With a customer code, the main load reads through sp_PodigniArt_i_Cen1Kup, and the row
        ' it returns must carry NabavnaDrBaza for Smesti. Otherwise sp_PodigniMatic reads the
        ' article from "KatArt".
        If bDrBazaSifKup <> "" Then
            With Cm
                .CommandText = "sp_PodigniArt_i_Cen1Kup"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bDrBazaSifKup))

            End With
        Else
            With Cm
                .CommandText = "sp_PodigniMatic"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KatArt"))

            End With
        End If
    End Sub

    Private Sub ParamZaednicki(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        ParamOpst(MojCmd)
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        ParamOpst(MojCmd)
    End Sub

    ''' <summary>
    ''' Shared by new and edit saves: the main command stores only the purchase price, and the group
    ''' prices go through DodatnoNov.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNabCena"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@Nabavna", bNabCena))
        End With
    End Sub

    ''' <summary>
    ''' The main delete command is SP_ZacuvajNisto with no parameters; the group price rows are
    ''' removed by DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            ParamZaednicki(MojCmd)
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order (state, key, purchase price, then each group price), and the
    ''' first failure sets the message and returns False. A zero price passes here and is then
    ''' skipped by DodatnoNov.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim TS As String = resTek.GetStrRob("nevneseno")
        Dim RS As String = resTek.GetStrRob("pole")
        Dim Roznica As String
        Roznica = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bSifArt = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("p-gr_orged")
            Return False
        End If
        If Roznica <> "" Then
            NasaGreska.Poraka = TS & RS & Roznica
            Return False
        End If
        If bNabCena < 0 Then
            NasaGreska.Poraka = resTek.GetStrRob("m-nabcena") & " " & resTek.GetStrRob("nenegat")
            Return False
        End If
        If Not bCeni Is Nothing Then
            Dim I2 As Integer
            For I2 = 0 To UBound(bCeni)
                If bCeni(I2).Iznos < 0 Then
                    NasaGreska.Poraka = resTek.GetStrRob("m-cena") & " " & resTek.GetStrRob("nenegat")
                    Return False
                End If
            Next I2
        End If

        Return True
    End Function

    ''' <summary>
    ''' Only the article code counts; GledajBroj does not change the result.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifArt = "" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Stores the code in pSifArt rather than bSifArt, then defers to the inherited Podigni with
    ''' False and the caller's option.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Art As String, ByVal DrNepotrebno As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifArt = Sifra_Art
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Used by the Sifra_Art setter to load with PodigniOpcii.PostoiNepostoi; the error details are
    ''' discarded.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim Gr As Greski
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, Gr)
    End Function

    ''' <summary>
    ''' Copies the purchase price into bStaraNabC, so a later change through Nabavna is logged on
    ''' save. Any read error is shown in a message box and swallowed, leaving the fields read so far
    ''' in place.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifArt = Convert.ToString(sqlRead("Sifra_Art")).Trim
            End If
            bNabCena = Konv.ObjVoDec(sqlRead("Nabavna"))
            bStaraNabC = bNabCena
            If bDrBazaSifKup <> "" Then
                bNabCenaDrBaza = Konv.ObjVoDec(sqlRead("NabavnaDrBaza"))
                bStaraNabCDrBaza = bNabCenaDrBaza
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Private Sub SmestiCeni(ByVal sqlReadbark As SqlClient.SqlDataReader)
        Dim br As Integer = -1

        ' Rows are collected into an array that starts with 51 slots and grows as needed, and then
        ' trimmed to the number read. An empty
        ' result leaves bCeni as Nothing, which the save and validation code test for.
        ReDim bCeni(50)
        While sqlReadbark.Read
            br = br + 1
            If br > UBound(bCeni) Then
                ' The array grows 50 slots past the current index. For example, reaching br = 51
                ' re-dimensions it to an upper bound of 101.
                ReDim Preserve bCeni(br + 50)
            End If

            bCeni(br).Sifra = Convert.ToString(sqlReadbark("Sif_GrOrg"))
            bCeni(br).Ime = Convert.ToString(sqlReadbark("Ime_GrOrg"))
            bCeni(br).Iznos = Convert.ToDecimal(sqlReadbark("Cena"))
            bCeni(br).Fleg = Convert.ToString(sqlReadbark("Dozv"))
            bCeni(br).Ispraten = Konv.ObjVoStr(sqlReadbark("Ispraten"))
            bCeni(br).StarIzn = bCeni(br).Iznos
            bCeni(br).CenaR = Konv.ObjVoDec(sqlReadbark("CenaR"))
            bCeni(br).Zaliha = Konv.ObjVoDec(sqlReadbark("Zaliha"))
            ' The margin is the price over the purchase price, minus 100%. For example, Iznos 120
            ' and bNabCena 100 give 120*100/100-100 = 20.00; a zero purchase price gives 0.
            If bNabCena <> 0 Then
                bCeni(br).Proc_Marza = Math.Round((bCeni(br).Iznos * 100 / bNabCena) - 100, 2)
            Else
                bCeni(br).Proc_Marza = 0D
            End If
            bCeni(br).Zaokr_ZC = Konv.ObjVoStr(sqlReadbark("Zaokr_ZC"))
            bCeni(br).DanCeni = Konv.ObjVoStr(sqlReadbark("DanCeni"))
        End While

        If br < 0 Then
            bCeni = Nothing
        Else
            ReDim Preserve bCeni(br)
        End If
    End Sub

    ''' <summary>
    ''' Setting a different non-empty code loads the article immediately. Setting "" only clears the
    ''' field, with no reset.
    ''' </summary>
    Public Property Sifra_Art() As String
        Get
            Sifra_Art = bSifArt
        End Get
        Set(ByVal Value As String)
            If Value <> bSifArt Then
                bSifArt = Value
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property TekCena() As Decimal
        Get
            TekCena = bTekCena
        End Get
    End Property

    Public Property Nabavna() As Decimal
        Get
            Nabavna = bNabCena
        End Get
        Set(ByVal Value As Decimal)
            ' Only a real change marks the object through ObrabCepnat(True). The Proc_Marza values
            ' already in bCeni are not recomputed.
            If Value <> bNabCena Then
                bNabCena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property NabCenaDrBaza() As Decimal
        Get
            NabCenaDrBaza = bNabCenaDrBaza
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bNabCenaDrBaza Then
                bNabCenaDrBaza = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the internal array itself. Changes made to its elements bypass
    ''' ObrabCepnat.
    ''' </summary>
    Public Property StavkiCeni() As StavkiCeni()
        Get
            StavkiCeni = bCeni
        End Get
        Set(ByVal Values As StavkiCeni())
            If Values Is Nothing Then
                bCeni = Nothing
            Else
                Dim tmp() As StavkiCeni, i As Integer
                Dim top As Integer = UBound(Values)
                ReDim tmp(top)
                Array.Copy(Values, tmp, top + 1)
                ' On a length change, bCeni is recreated with default elements, so each incoming
                ' element that differs from a default is copied and marks the object. Setting
                ' Nothing clears the array without marking.
                If bCeni Is Nothing OrElse tmp.Length <> bCeni.Length Then
                    ReDim bCeni(top)
                End If
                For i = 0 To top
                    ' For equal lengths, only the elements that differ are replaced, with one
                    ' ObrabCepnat call each. For example, three rows with one changed price give a
                    ' single call.
                    If Not tmp(i).Equals(bCeni(i)) Then
                        bCeni(i) = tmp(i)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

    Public Property AkcProd() As String
        Get
            AkcProd = bAkcProd
        End Get
        Set(ByVal Value As String)
            If Value <> bAkcProd Then
                bAkcProd = Value
            End If
        End Set
    End Property

    Public WriteOnly Property SmeniCeniVoLanveNexOdCenGrOrg() As String
        Set(ByVal Value As String)
            bSmeniCeniVoLanveNexOdCenGrOrg = Value
        End Set
    End Property

    Public WriteOnly Property UpdLanveNexDrBaza() As String
        Set(ByVal Value As String)
            bUpdLanveNexDrBaza = Value
        End Set
    End Property

    Public WriteOnly Property DrBazaSifKup() As String
        Set(ByVal Value As String)
            bDrBazaSifKup = Value
        End Set
    End Property
    Public WriteOnly Property PrevzOdImeDrugaBaza() As String
        Set(ByVal Value As String)
            bPrevzOdImeDrugaBaza = Value
        End Set
    End Property

    Public WriteOnly Property OznGrOrg() As String
        Set(ByVal Value As String)
            bOznGrOrg = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores a copy of the passed array, while the getter returns the stored array
    ''' itself.
    ''' </summary>
    Public Property OrgEdBez902() As String()
        Get
            OrgEdBez902 = bOrgEdBez902
        End Get
        Set(ByVal Values As String())
            If Values Is Nothing Then
                bOrgEdBez902 = Nothing
            Else
                Dim top As Integer = UBound(Values)
                ReDim bOrgEdBez902(top)
                Array.Copy(Values, bOrgEdBez902, top + 1)
            End If
        End Set
    End Property

End Class
