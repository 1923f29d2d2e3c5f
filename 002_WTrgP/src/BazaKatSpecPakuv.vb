''' <summary>
''' Keeps the packaging specification rows for one article code in an array of StKatSpecPak
''' structures, by overriding hooks of BazaOpstObj. Loading runs sp_PodigniKatSpecPakZaArt and
''' copies each returned row into bStavki. Saving works per row: DodBrs deletes every row for the
''' article, then CistoDodatnoNov inserts each row again. Setting SifraArt to a non-empty code loads
''' that article at once. DrugPodigni reads another article's rows while keeping the current code,
''' so those rows are saved under the current article.
''' </summary>
Public Class BazaKatSpecPakuv
    Inherits BazaOpstObj
    Private bSifArt As String
    Private pSifArt As String
    Private bDatum As Date
    Structure StKatSpecPak
        Dim SifArt As String
        Dim Opis As String
        Dim Tezina As Decimal
        Dim Sifra_TipMat As Int32
        Dim ImeTipMat As String
        Dim VidPak As String
        Dim Datum As Date
    End Structure
    ''' <summary>
    ''' After a load, its upper bound is the row count minus one; an empty array (bound -1) means
    ''' there are no rows.
    ''' </summary>
    Private bStavki() As StKatSpecPak


    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    ''' <summary>
    ''' Holds the current code while DrugPodigni loads another article; while it is non-empty,
    ''' PodigniDodatno keeps bSifArt and bDatum unchanged.
    ''' </summary>
    Private sOrigArt As String

    Public Overrides Function InternoIme() As String
        InternoIme = "KatSpecPakuv"
    End Function
    Protected Overrides Sub KlucReset()
        bSifArt = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifArt = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        bDatum = Date.Today

        sOrigArt = ""
        ' ReDim to -1 gives an empty array, so CistoDodatnoNov's loop runs zero times.
        ReDim bStavki(-1)

        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' The new, change and delete commands all name the same procedure with no parameters; the real
    ''' row writes happen in DodatnoNov, DodatnoIzm and DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            'Podesi tekst
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)

        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            'Podesi tekst
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)

        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            'Podesi tekst
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sPor As String, sPraz As String, sIsto As String

        sPraz = resTek.GetStrRob("nevneseno")
        sIsto = resTek.GetStrRob("pole")
        sPor = ""

        ' Only the object state and an empty article code are checked; the rows themselves are not
        ' validated.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifArt = "" Then
            sPor = resTek.GetStrRob("m-kojcen")
        End If


        If sPor <> "" Then
            ' The message is built from two resource strings followed by the text of the missing
            ' field.
            NasaGreska.Poraka = sPraz & sIsto & sPor
            Return False
        End If

        Return True
    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' The key column is read only when the caller asks for it.
            If DaliSifra Then bSifArt = Konv.ObjVoStr(sqlRead("Sifra_Art")).Trim()
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim cm As New SqlClient.SqlCommand, sqlRead As SqlClient.SqlDataReader
        Dim istc As Integer, vkStc As Integer, inkSt As Integer


        ' istc counts rows from -1, so after the loop it is the last filled index; 21 slots (0 to
        ' 20) are allocated first.
        istc = -1
        vkStc = 20
        ReDim bStavki(vkStc)


        With cm
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKatSpecPakZaArt"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bSifArt))
        End With

        sqlRead = cm.ExecuteReader()
        Try

        ' The command was already built with the current bSifArt, so restoring the stored code
        ' here keeps the loaded rows under the original article.
        If sOrigArt <> "" Then bSifArt = sOrigArt

        While sqlRead.Read
            istc = istc + 1
            ' Example: the 22nd row gives istc 21, which is over 20, so the array grows to bound
            ' 120 and keeps its contents.
            If istc > vkStc Then
                vkStc = vkStc + 100
                ReDim Preserve bStavki(vkStc)
            End If
            inkSt = istc
            ' The header date comes from the first row only, and only on a normal load; a copy
            ' keeps the existing date.
            If istc = 0 And sOrigArt = "" Then bDatum = Konv.ObjVoDate(sqlRead("Datum"))


            ' Each row's own article code is kept; a non-empty value marks the row for saving in
            ' CistoDodatnoNov.
            bStavki(inkSt).SifArt = Convert.ToString(sqlRead("Sifra_art"))
            bStavki(inkSt).Opis = Convert.ToString(sqlRead("Opis_komp"))
            bStavki(inkSt).Tezina = Convert.ToDecimal(sqlRead("Tezina"))
            bStavki(inkSt).VidPak = Konv.ObjVoStr(sqlRead("Vid_Pakuv"))
            bStavki(inkSt).Sifra_TipMat = Konv.ObjVoInt(sqlRead("Sifra_TipMat"))
            bStavki(inkSt).ImeTipMat = Konv.ObjVoStr(sqlRead("ImeTipMat")).Trim()
            bStavki(inkSt).Datum = Konv.ObjVoDate(sqlRead("Datum"))

        End While

        Finally
            sqlRead.Close()
            cm.Dispose()
        End Try
        ' Trims the unused slots; with no rows istc is still -1, so the array ends up empty. This
        ' line is not reached if reading throws.
        ReDim Preserve bStavki(istc)

    End Sub

    ''' <summary>
    ''' A load of the object itself uses bSifArt; any other load uses the code stored in pSifArt by
    ''' Podigni or DrugPodigni.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKatSpecPakZaArt"
            .Parameters.Clear()
            If SebePodigni Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bSifArt))
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
            Return DodatnoNovIzm(MojCmd)
    End Function
    ''' <summary>
    ''' An update deletes first; if the delete reports an error, no rows are inserted.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If DodBrs(MojCmd) Then
            If Not DodatnoNovIzm(MojCmd) Then Return False
        Else
            Return False
        End If
        Return True
    End Function
    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If Not DodBrs(MojCmd) Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Each row is inserted under bSifArt, not under its own SifArt, and with the shared bDatum,
    ''' not its own Datum. Rows with an empty SifArt are skipped. It returns True unless
    ''' ExecuteNonQuery throws.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim istc As Integer
        With MojCmd
            For istc = 0 To UBound(bStavki)
                If bStavki(istc).SifArt <> "" Then
                    .CommandText = "sp_ZacuvajKatSpecPakuv"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bSifArt))
                    .Parameters.Add(New SqlClient.SqlParameter("@Opis_Komp", bStavki(istc).Opis))
                    .Parameters.Add(New SqlClient.SqlParameter("@Tezina", bStavki(istc).Tezina))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipMat", bStavki(istc).Sifra_TipMat))
                    .Parameters.Add(New SqlClient.SqlParameter("@Vid_Pakuv", bStavki(istc).VidPak))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum", bDatum))
                    .ExecuteNonQuery()
                End If

            Next
        End With
        Return True
    End Function

    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim istc As Int32
        Dim Vrak As Boolean = False

        Try

            With MojCmd
                .CommandText = "sp_BrisiKatSpecPakuv"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bSifArt))

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.InputOutput
                .ExecuteNonQuery()


                ' A DBNull in @Greska makes Convert.ToInt32 throw, which the Catch turns into
                ' False.
                istc = Convert.ToInt32(.Parameters("@Greska").Value)
                If istc = 0 Then
                    Vrak = True
                Else
                    Vrak = False
                End If
            End With
        Catch ex As Exception
            MsgBox("DodBrs: " & ex.Message)
        End Try

        Return Vrak
    End Function
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bSifArt))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", pSifArt))
        End With
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' Only the article code makes up the key, so GledajBroj has no effect.
        If bSifArt = "" Then Return False

        Return True
    End Function
    ''' <summary>
    ''' The requested code goes into pSifArt, and ParamPodigni uses it when SebePodigni is False.
    ''' </summary>
    Public Overloads Function Podigni(ByRef Sifra_art As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifArt = Sifra_art
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        ' The error details from this self-load are not passed back to the caller.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function
    Public Function DrugPodigni(ByRef wSifra_Art As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' The current code is saved first so PodigniDodatno can put it back after reading the
        ' other article's rows.
        sOrigArt = bSifArt
        pSifArt = wSifra_Art
        eCepnat = False
        DrugPodigni = Podigni(False, OpcPostoi, NasaGreska)

    End Function
    Public Property SifraArt() As String
        Get
            Return bSifArt
        End Get
        Set(ByVal Value As String)
            ' Because the value is trimmed, a code made only of spaces becomes empty and no load
            ' takes place.
            bSifArt = Value.Trim()
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public Property Datum() As Date
        Get
            Return bDatum
        End Get
        Set(ByVal Value As Date)
            ' ObrabCepnat is called only when the date really changes.
            If Value <> bDatum Then
                bDatum = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property StavkiPak() As StKatSpecPak()
        Get
            ' This returns the internal array itself, so changing an element through the returned
            ' array changes this object's rows.
            Return bStavki
        End Get
        Set(ByVal Value As StKatSpecPak())
            Dim stk As Int32, vkStc As Int32
            If Value Is Nothing Then
                ' Setting Nothing leaves bStavki as Nothing instead of an empty array.
                bStavki = Nothing
                Exit Property
            End If
            vkStc = UBound(Value)
            ' The existing array is reused when the lengths match; the fields are then copied one
            ' by one, so the caller's array is not shared.
            If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then ReDim bStavki(vkStc)
            For stk = 0 To vkStc
                With bStavki(stk)
                    .SifArt = Value(stk).SifArt
                    .Opis = Value(stk).Opis
                    .Tezina = Value(stk).Tezina
                    .Sifra_TipMat = Value(stk).Sifra_TipMat
                    .ImeTipMat = Value(stk).ImeTipMat
                    .VidPak = Value(stk).VidPak
                    .Datum = Value(stk).Datum
                End With
            Next
        End Set
    End Property

End Class
