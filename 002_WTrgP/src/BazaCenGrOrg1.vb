' Loads and saves one group's list of article prices. The key is a group code, and the items are
' an array of StavkiCeni. The class plugs into BazaOpstObj by overriding its hooks. The
' ParamNov/ParamIzm/ParamBrisi hooks point the command at SP_ZacuvajNisto with no parameters, so
' the real writes happen in DodatnoNov, DodatnoIzm and DodatnoBrisi on that same command.
' Assigning a non-empty code through Sif_GrOrg loads the items at once: SebePodigni reaches
' PodigniDodatno, which fills bCeni through SmestiCeni. A saved item whose price differs from its
' loaded price also writes a price-difference row.
Option Strict Off
Option Explicit On

Public Class BazaCenGrOrg1
    Inherits BazaOpstObj

    Private bSifGrOrg As String
    Private bCeni() As StavkiCeni
    '  Za procedura Podigniposovido, napravena zatoa sto ne mi trebaat site
    '  stavki od ranite verzii 
    Private pSifGrOrg As String
    ''' <summary>
    ''' Read from TekParam when the object is created. PodigniDodatno sends an empty value as
    ''' DBNull.
    ''' </summary>
    Private bTip_DozvOrgArt As String = TekParam.Tip_DozvOrgArt

    Public Overrides Function InternoIme() As String
        InternoIme = "CenGrOrg"
    End Function

    Protected Overrides Sub KlucReset()
        ' Pasus za Reset na kluc properties, ja sveduva na "nevneseno" vrednost
        bSifGrOrg = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifGrOrg = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        ' Pasus za reset na site ostanati properties, no ne i na kluc (i alijasi)
        bCeni = Nothing
        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Saves each item that has a non-empty Sifra and a positive Iznos through sp_ZacuvajCenGrOrg.
    ''' Items priced at zero pass VoRed but are skipped here, so they are not stored. CenaR is
    ''' always sent as zero and Ispraten as an empty string, whatever was loaded. The function
    ''' always returns True, so failures show up only as exceptions from ExecuteNonQuery.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim xx As Integer
        Dim StaraZero As Decimal = 0D

        If bCeni Is Nothing = False Then
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                For xx = 0 To UBound(bCeni)
                    If bCeni(xx).Sifra <> "" AndAlso bCeni(xx).Iznos > 0 Then
                        .CommandText = "sp_ZacuvajCenGrOrg"
                        ' ParamZaednicki clears the parameters first, so the previous iteration's
                        ' parameters do not pile up on the shared command.
                        ParamZaednicki(MojCmd)
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art", bCeni(xx).Sifra))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Cena", bCeni(xx).Iznos))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Dozv", bCeni(xx).Fleg))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@CenaR", StaraZero))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Ispraten", ""))
                        .ExecuteNonQuery()

                        ' SmestiCeni sets StarIzn equal to Iznos at load time, so a loaded item is
                        ' logged only after its price is edited. Example: an item loaded at 120
                        ' and changed to 150 writes Tip "P" with Stara_Cena 120 and Nova_Cena 150.
                        If bCeni(xx).Iznos <> bCeni(xx).StarIzn Then
                            .CommandText = "sp_ZacuvajRazlFix"
                            ParamZaednicki(MojCmd)
                            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tip", "P"))
                            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art", bCeni(xx).Sifra))
                            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Stara_Cena", bCeni(xx).StarIzn))
                            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Nova_Cena", bCeni(xx).Iznos))
                            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum", Date.Now))
                            .ExecuteNonQuery()
                        End If
                    End If
                Next
            End With
        End If

        DodatnoNov = True
    End Function

    ''' <summary>
    ''' An update deletes every row for the group, then re-inserts the current items. Rows missing
    ''' from bCeni, or priced at zero, therefore disappear from the database. The return values of
    ''' both calls are ignored.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        ' Pasus za brisenje od vneseni stavki, smesteni vo baznata klasa
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Deletes by group code alone, so every price row of the group goes.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiCenGrOrgSoGrOrg"
            ParamZaednicki(MojCmd)


            .ExecuteNonQuery()
        End With

        Return True
    End Function

    ' Procedura za Podigni si voop (ne podigni od objekt), so SifGrOrg posebno zadadena
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        ' Uses a separate command on the caller's connection and fills the items with the
        ' procedure's result set.
        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim sqlRead As System.Data.SqlClient.SqlDataReader

        With MojCmd
            .Connection = cnTek

            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniCenGrOrgSoDozv"
            .Parameters.Clear()

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_GrOrg", bSifGrOrg))
            ' IIf maps an empty parameter value to DBNull.Value and passes any other value
            ' unchanged.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tip_DozvOrgArt",
                                                                   IIf(bTip_DozvOrgArt = "", DBNull.Value, bTip_DozvOrgArt)))
        End With
        sqlRead = MojCmd.ExecuteReader

        SmestiCeni(sqlRead)
        ' The reader is closed only after SmestiCeni has consumed all rows.
        sqlRead.Close()
    End Sub


    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        ' Pasus za podigne (spored klucot, na sojsven nacin da se dopolnuvaat parametrite
        With MojCmd
            .CommandText = "sp_PodigniCenGrOrgSoDozv"
            ParamZaednicki(MojCmd)
        End With
    End Sub

    Private Sub ParamZaednicki(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        ' Pasus za parametri zaednicki pri Nov/Izm/Brisi
        With MojCmd
            .Parameters.Clear()

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_GrOrg", bSifGrOrg))
        End With
    End Sub

    ''' <summary>
    ''' Nothing beyond the key needs storing for the group itself, so this points the command at
    ''' SP_ZacuvajNisto with no parameters. The Dodatno hooks do the writing.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        ' Pasus za parametri pri nov.
        MojCmd.CommandText = "SP_ZacuvajNisto"
        MojCmd.Parameters.Clear()
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        MojCmd.CommandText = "SP_ZacuvajNisto"

        MojCmd.Parameters.Clear()
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        ' Pasus za parametri pri brisenje.
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Fails when the object is undefined, when the group code is empty, or when any item has a
    ''' negative price. A zero price passes.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        ' Pasus za VoRed, ja proveruva ispolnetosta na site atributi koi SE
        '  DEFINITIVNO (zadolzitelno) potrebni za zapis vo baza.
        Dim pts As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim pte As String = modPrv.resTek.GetStrRob("pole")
        Dim kon As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifGrOrg = "" Then
            NasaGreska.Poraka = modPrv.resTek.GetStrRob("neokpole") & " " & modPrv.resTek.GetStrRob("p-gr_orged")
            Return False
        End If

        If kon <> "" Then
            NasaGreska.Poraka = pts & pte & kon
            Return False
        End If


        If bCeni Is Nothing = False Then
            For xx As Integer = 0 To UBound(bCeni)
                If bCeni(xx).Iznos < 0 Then
                    NasaGreska.Poraka = modPrv.resTek.GetStrRob("m-cena") & " " & modPrv.resTek.GetStrRob("nenegat")
                    Return False
                End If

            Next
        End If
        Return True

    End Function

    ''' <summary>
    ''' The key is complete exactly when the group code is non-empty. GledajBroj plays no part.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' Pasus za kompletnost na kluc
        If bSifGrOrg = "" Then
            KompletenKluc = False
            Exit Function
        End If
        KompletenKluc = True

    End Function

    ''' <summary>
    ''' Stores the group code in both fields, then runs the base load with SebePodigni False and the
    ''' caller's option and error object.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sif_GrOrg As String, ByVal DrNepotrebno As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' Podigni, posebno pismeno za ovoj objekt
        pSifGrOrg = Sif_GrOrg
        bSifGrOrg = Sif_GrOrg
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Runs the base load with PostoiNepostoi. The error object is local, so its details are lost
    ''' to the caller.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        ' Pasus za povik na podigni od objekt. Soodvetniot objekt go dava
        '  NasaGreska (zosto moze da ima greski)
        Dim NasaGreska As Greski

        Return Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)

    End Function

    ''' <summary>
    ''' Only the key column is read here; the items come from SmestiCeni. A failure is shown in a
    ''' message box and is not rethrown.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        ' Pasus za smestuvanje vo sopstveni promenlivi kako posledica od podigni

        Try
            If DaliSifra = True Then
                bSifGrOrg = Convert.ToString(sqlRead.Item("Sif_GrOrg")).Trim()
            End If

        Catch oExcept As System.Exception
            ' Samo pokazi poraka
            MsgBox(oExcept.Message & oExcept.Source & oExcept.GetBaseException.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Starts with 101 slots (0 to 100) and adds 50 whenever the row index passes the limit.
    ''' Example: the 102nd row gives brojac 101, which exceeds 100, so the array grows to 0 to 150.
    ''' At the end the array is trimmed to brojac + 1 elements, or set to Nothing if there were no
    ''' rows.
    ''' </summary>
    Private Sub SmestiCeni(ByVal sqlReadbark As System.Data.SqlClient.SqlDataReader)
        Dim brojac As Integer = -1

        Dim demlimit As Integer = 100
        ReDim bCeni(demlimit)
        Do While sqlReadbark.Read()
            brojac = brojac + 1
            If brojac > demlimit Then
                demlimit = demlimit + 50
                ReDim Preserve bCeni(demlimit)
            End If
            With bCeni(brojac)
                .Sifra = Convert.ToString(sqlReadbark.Item("Sifra_Art"))
                .Ime = Convert.ToString(sqlReadbark.Item("ImeArt"))
                .Iznos = Convert.ToDecimal(sqlReadbark.Item("Cena"))
                .Fleg = Convert.ToString(sqlReadbark.Item("Dozv"))
                .Ispraten = Konv.ObjVoStr(sqlReadbark.Item("Ispraten"))
                ' Records the loaded price as the baseline that DodatnoNov compares against to log
                ' changes.
                .StarIzn = .Iznos
                .CenaR = Konv.ObjVoDec(sqlReadbark.Item("CenaR"))
            End With
        Loop
        If brojac < 0 Then bCeni = Nothing Else ReDim Preserve bCeni(brojac)
    End Sub

    Public Property Sif_GrOrg() As String
        ' Pasus za Sifra_Tip
        Get
            ' Pasus za vrakjanje, pri Get
            Sif_GrOrg = bSifGrOrg
        End Get
        Set(ByVal Value As String)

            bSifGrOrg = Value

            ' A non-empty code loads from the database immediately. An empty code leaves the
            ' current items in place.
            If KompletenKluc(True) = True Then SebePodigni()

        End Set
    End Property

    Public Property StavkiCeni() As StavkiCeni()
        Get
            ' Returns the internal array itself, so changes a caller makes to its elements reach
            ' this object.
            StavkiCeni = bCeni
        End Get
        Set(ByVal Value() As StavkiCeni)
            ' Nothing clears the items. Any other array is copied element by element into bCeni,
            ' which is reallocated only when the lengths differ.
            If Value Is Nothing Then
                bCeni = Nothing
            Else
                Dim rstav As Integer = UBound(Value, 1)
                'Gi zema gornite ograniqvanja od nizata sto se vrakja
                Dim pomSt(rstav) As StavkiCeni
                Array.Copy(Value, pomSt, rstav + 1)
                'Gi kopira elementite vo pomosna niza
                If bCeni Is Nothing OrElse pomSt.Length <> bCeni.Length Then _
                    ReDim bCeni(rstav)
                For xx As Integer = 0 To rstav
                    bCeni(xx) = pomSt(xx)
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raised by DrugoReset and DodatnoRaise.
    ''' </summary>
    Public Event DodeliOdObj()
End Class
