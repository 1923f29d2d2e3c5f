' Two data objects built on BazaOpstObj read and write SQL Server rows through stored procedures,
' keeping the current values in b-prefixed fields. BazaKatPodSifra is keyed by an article code and
' holds an array of sub-code rows (colour and size). It loads them through sp_PodigniMatic and
' writes each row through sp_ZacivajKatPodSifra, and a change deletes every row through
' sp_BrisiMatic before inserting again. BazaKatPakuv maps one packaging row keyed by article code
' plus packaging code. In both classes, setting a key property loads the record once the key is
' complete, and each load raises DodeliOdObj so listeners can re-read the values.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class BazaKatPodSifra
    Inherits WTrgP.BazaOpstObj
    ''' <summary>
    ''' Raised after every load, after DrugoReset and from DodatnoRaise, so bound controls refresh
    ''' from StavkiKatPodSifra.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' Key of the object; an empty string makes KompletenKluc return False, and PodigniDodatno
    ''' refuses to load.
    ''' </summary>
    Private bSifra_Art As String
    ''' <summary>
    ''' Item rows for the current article; a load that finds no rows leaves an empty array (upper
    ''' bound -1), while the StavkiKatPodSifra setter can leave it Nothing.
    ''' </summary>
    Private bStaKatPodSifra() As StaKatPodSifra

    ''' <summary>
    ''' The Ime fields are only read back from the database and are never sent when saving, and
    ''' saving takes the key from bSifra_Art rather than from the row's Sifra_Art.
    ''' </summary>
    Structure StaKatPodSifra
        Dim Sifra_Art As String
        Dim Sifra_PodSif_Art As String
        Dim Sifra_Boja As String
        Dim ImeBoja As String
        Dim Sifra_Velic As String
        Dim ImeVelic As String
    End Structure

    Protected Overrides Sub DodatnoRaise()
        'overrided
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Resets to an empty array rather than Nothing, so UBound calls on the items keep working
    ''' after a reset.
    ''' </summary>
    Overrides Sub DrugoReset()
        'overrided
        ReDim bStaKatPodSifra(-1)
        RaiseEvent DodeliOdObj()
    End Sub

    Overrides Function InternoIme() As String
        'overrided
        Return "KatPodSifra"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Art = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Art = Sifra
    End Sub

    ''' <summary>
    ''' Clears the parameters before adding the key, so it must run before any row-specific
    ''' parameters are added, as CistoDodatnoNov does.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", bSifra_Art))
        End With
    End Sub

    ''' <summary>
    ''' Delete, change and insert of the main record all point at sp_ZacuvajNisto with no
    ''' parameters, because the item rows are written by DodatnoNov, DodatnoIzm and DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' SebePodigni makes no difference here: the load is always keyed by bSifra_Art.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_Art))
            .Parameters.Add(New SqlParameter("@Tabela", "KatPodSifra"))
        End With
    End Sub

    ''' <summary>
    ''' Sends one sp_ZacivajKatPodSifra call per row with a non-empty sub-code. For example, rows
    ''' with sub-codes "01" and "" produce one call. An empty array gives zero calls and returns
    ''' True, a Nothing array falls through and returns False, and exceptions from ExecuteNonQuery
    ''' reach the caller.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        If Not bStaKatPodSifra Is Nothing Then
            Dim i As Integer
            With MojCmd

                For i = 0 To UBound(bStaKatPodSifra)
                    If bStaKatPodSifra(i).Sifra_PodSif_Art <> "" Then
                        .Parameters.Clear()
                        .CommandText = "sp_ZacivajKatPodSifra"
                        ParamKluc(MojCmd)
                        .Parameters.Add(New SqlParameter("@Sifra_PodSif_Art", bStaKatPodSifra(i).Sifra_PodSif_Art))
                        ' An empty colour or size code is stored as NULL rather than as an empty
                        ' string.
                        .Parameters.Add(New SqlParameter("@Sifra_Boja", IIf(bStaKatPodSifra(i).Sifra_Boja = "", DBNull.Value, bStaKatPodSifra(i).Sifra_Boja)))
                        .Parameters.Add(New SqlParameter("@Sifra_Velic", IIf(bStaKatPodSifra(i).Sifra_Velic = "", DBNull.Value, bStaKatPodSifra(i).Sifra_Velic)))
                        .ExecuteNonQuery()
                    End If
                Next
            End With
            Return True
        End If
    End Function

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    Protected Function DodBrs(ByVal MojCmd As SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim RetVal As Integer
        DodBrs = False
        With MojCmd
            Try
                .CommandText = "sp_BrisiMatic"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra", bSifra_Art))
                .Parameters.Add(New SqlParameter("@Tabela", "KatPodSifra"))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' A NULL @Greska makes CInt throw, which the Catch turns into a False result.
                RetVal = CInt(.Parameters("@Greska").Value)
                If RetVal = 0 Then
                    DodBrs = True
                Else
                    DodBrs = False
                End If
            Catch myerror As Exception
            End Try
        End With
    End Function


    ''' <summary>
    ''' A change replaces all rows: it deletes first, and only a successful delete leads to the
    ''' insert. Both steps run on the same command, so they share its connection and any transaction
    ''' set on it.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        If DodBrs(MojCmd, False) Then
            DodatnoIzm = DodatnoNov(MojCmd)
        End If
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        DodatnoBrisi = DodBrs(MojCmd, False)
    End Function

    ''' <summary>
    ''' Rejects an object whose state is Nedefiniran, setting the message in NasaGreska; every other
    ''' state passes.
    ''' </summary>
    Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim DaliIma As Boolean
        Dim StrSost As String
        Dim StrNevn As String = modPrv.resTek.GetString("nevneseno")
        Dim StrPole As String = modPrv.resTek.GetString("pole")

        StrSost = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads nothing: the item rows come from DodeliStavkiOdReader during PodigniDodatno.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
        Catch e As Exception
            MsgBox(e.Message + e.Source + e.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the item rows for bSifra_Art and shows errors in a message box instead of rethrowing
    ''' them, so a failed load leaves whatever rows were already read.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim MojCmd As New SqlCommand
        Dim MojRead As SqlDataReader
        Dim ZacuvajBazaDoklZagl As Boolean
        Dim myerror As Exception

        Try
            ' Without an article code there is nothing to load, so it warns and returns before
            ' touching the connection.
            If bSifra_Art = "" Then MsgBox("Greska -- bSifra_Art") : Exit Sub

            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniMatic"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra", bSifra_Art))
                .Parameters.Add(New SqlParameter("@Tabela", "KatPodSifra"))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output
            End With
            MojRead = MojCmd.ExecuteReader(CommandBehavior.Default)

            DodeliStavkiOdReader(MojRead)

            ' The reader has to be closed before @Greska is read, because SqlClient fills output
            ' parameters only after the reader is closed.
            MojRead.Close()

            ' The rows have already been replaced by the time a non-zero @Greska is reported.
            If CInt(MojCmd.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Dodaj ")
                Exit Sub
            End If

        Catch myerror
            ZacuvajBazaDoklZagl = False
            MessageBox.Show(myerror.GetBaseException.ToString + " " + myerror.Message)
            If Not MojRead Is Nothing AndAlso Not MojRead.IsClosed Then
                MojRead.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the array one row at a time with ReDim Preserve. Three rows give j = 2 and an array
    ''' of length 3, and no rows leave j = -1 and an empty array. The Sifra_Art of each row is not
    ''' filled.
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlDataReader)
        Dim j As Integer = -1
        ReDim bStaKatPodSifra(-1)

        Do While sqlRead.Read
            j = j + 1
            ReDim Preserve bStaKatPodSifra(j)
            With bStaKatPodSifra(j)
                .Sifra_PodSif_Art = Konv.ObjVoStr(sqlRead("Sifra_PodSif_Art"))
                .Sifra_Boja = Konv.ObjVoStr(sqlRead("Sifra_Boja"))
                .ImeBoja = Konv.ObjVoStr(sqlRead("ImeBoja"))
                .Sifra_Velic = Konv.ObjVoStr(sqlRead("Sifra_Velic"))
                .ImeVelic = Konv.ObjVoStr(sqlRead("ImeVelic"))
            End With
        Loop

        ReDim Preserve bStaKatPodSifra(j)

    End Sub

    ''' <summary>
    ''' Only the article code is needed for this object, so GledajBroj makes no difference.
    ''' </summary>
    Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Art = "" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Passes False for self-loading, but ParamPodigni ignores that flag, so this still loads by
    ''' the current bSifra_Art. It raises DodeliOdObj afterwards whatever the result.
    ''' </summary>
    Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Used by the Sifra_Art setter: it loads with PostoiNepostoi and discards the error details.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Unlike the BazaKatPakuv setters, this one does not trim and does not compare with the old
    ''' value, so every non-empty assignment triggers a reload, even an unchanged one.
    ''' </summary>
    Property Sifra_Art() As String
        Get
            Return bSifra_Art
        End Get
        Set(ByVal Value As String)
            bSifra_Art = Value


            If Me.KompletenKluc(True) Then
                Call SebePodigni()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the internal array itself, so edits through it change the object
    ''' directly. The setter copies each structure by value, reusing the current array when the
    ''' bounds match, so later edits to the caller's array do not reach the object.
    ''' </summary>
    Property StavkiKatPodSifra() As StaKatPodSifra()
        Get
            Return bStaKatPodSifra
        End Get
        Set(ByVal Value() As StaKatPodSifra)
            Dim i As Integer
            Dim j As Integer
            If Value Is Nothing Then
                bStaKatPodSifra = Nothing
            Else
                j = UBound(Value)
                If bStaKatPodSifra Is Nothing OrElse UBound(Value) <> UBound(bStaKatPodSifra) Then ReDim bStaKatPodSifra(j)
                For i = 0 To j
                    bStaKatPodSifra(i) = Value(i)
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Static helper on the shared connection cn, which must already be open. It returns True only
    ''' when sp_ZacuvajIzmeniDefKatPodSifra runs without error; on failure it shows the message and
    ''' returns False.
    ''' </summary>
    Shared Function ZacuvajDefPodSifra(ByVal wSifArt As String) As Boolean
        Dim MojCmd As New SqlCommand
        ZacuvajDefPodSifra = False
        Try
            With MojCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajIzmeniDefKatPodSifra"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .ExecuteNonQuery()
                ZacuvajDefPodSifra = True
            End With
        Catch myError As Exception
            MsgBox(myError.Message)
        End Try
    End Function


    ''' <summary>
    ''' Empty colour or size values are passed as empty strings here, not as DBNull as
    ''' CistoDodatnoNov does.
    ''' </summary>
    Shared Function ZacuvajPodSifraOdnadvor(ByVal wSifArt As String, ByVal wBoja As String, ByVal wVelicina As String) As Boolean
        Dim MojCmd As New SqlCommand
        ZacuvajPodSifraOdnadvor = False
        Try
            With MojCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajIzmeniKatPodSifra"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@Sifra_Boja", wBoja))
                .Parameters.Add(New SqlParameter("@Sifra_Velic", wVelicina))
                .ExecuteNonQuery()
                ZacuvajPodSifraOdnadvor = True
            End With
        Catch myError As Exception
            MsgBox(myError.Message)
        End Try

    End Function
End Class

''' <summary>
''' Single packaging row of an article, keyed by Sifra_Art plus Sifra_KatPak.
''' </summary>
Public Class BazaKatPakuv
    Inherits WTrgP.BazaOpstObj
    Public Event DodeliOdObj()

    Private bSifra_Art As String
    Private bSifra_KatPak As String
    Private bImeKatPak As String
    Private bSifra_KatPak_Pomalo As String
    Private bSodrzi_Kolic As Decimal
    Private bNom_Pakuv As String
    Private bNom_Pomalo As String
    ''' <summary>
    ''' The p-prefixed key is set only by the public Podigni overload and is used by ParamPodigni
    ''' when the load is not a self-load.
    ''' </summary>
    Private pSifra_Art As String
    Private pSifra_KatPak As String

    Overrides Function InternoIme() As String
        Return "KatPakuv"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Art = ""
        bSifra_KatPak = ""
    End Sub

    ''' <summary>
    ''' Stores only the article code; the packaging code keeps its previous value.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Art = Sifra
    End Sub

    ''' <summary>
    ''' Clears the non-key fields only, and unlike BazaKatPodSifra it raises no DodeliOdObj.
    ''' </summary>
    Overrides Sub DrugoReset()
        bImeKatPak = ""
        bSifra_KatPak_Pomalo = ""
        bSodrzi_Kolic = 0
        bNom_Pakuv = ""
        bNom_Pomalo = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        'overiden
    End Sub

    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Art", bSifra_Art))
            .Parameters.Add(New SqlParameter("@Sifra_KatPak", bSifra_KatPak))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Art", pSifra_Art))
            .Parameters.Add(New SqlParameter("@Sifra_KatPak", pSifra_KatPak))
        End With
    End Sub

    ''' <summary>
    ''' Chooses where the key comes from: the property setters, through SebePodigni, use the current
    ''' b fields, while the public Podigni overload uses the p fields it has just stored.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKatPakuv"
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
            .CommandText = "SP_ZacuvajKatPakuv"
            ParamOpst(MojCmd, True)
        End With
    End Sub
    ''' <summary>
    ''' Shared by insert and update, so both procedures receive the same parameter list. Empty
    ''' optional codes and names become DBNull, while ImeKatPak is sent even when empty.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand, ByVal DaliDokrId As Boolean)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlParameter("@ImeKatPak", bImeKatPak))
            .Parameters.Add(New SqlParameter("@Sodrzi_Kolic", bSodrzi_Kolic))
            ' Reads the value through the Sifra_KatPak_Pomalo property, whose getter returns the
            ' same field.
            .Parameters.Add(New SqlParameter("@Sifra_KatPak_Pomalo", IIf(bSifra_KatPak_Pomalo = "", DBNull.Value, Sifra_KatPak_Pomalo)))
            .Parameters.Add(New SqlParameter("@Nom_Pakuv", IIf(bNom_Pakuv = "", DBNull.Value, bNom_Pakuv)))
            .Parameters.Add(New SqlParameter("@Nom_Pomalo", IIf(bNom_Pomalo = "", DBNull.Value, bNom_Pomalo)))
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKatPakuv"
            ParamOpst(MojCmd, False)
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiKatPakuv"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", bSifra_Art))
            .Parameters.Add(New SqlParameter("@Sifra_KatPak", bSifra_KatPak))
        End With
    End Sub

    ''' <summary>
    ''' Returns False with the message Nedefiniran when eSostojba is undefined; message fragments
    ''' are taken from the GetStrRob resources.
    ''' </summary>
    Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim DaliIma As Boolean
        Dim StrSost As String
        Dim StrNevn As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim StrPole As String = modPrv.resTek.GetStrRob("pole")


        StrSost = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If DaliIma = True OrElse StrSost <> "" Then
            NasaGreska.Poraka = StrNevn + StrPole + StrSost
            VoRed = False
            Exit Function
        End If
        Return True
    End Function
    ''' <summary>
    ''' DaliSifra decides whether the key columns are read as well. Convert.ToString turns a NULL
    ''' column into an empty string, and each value is trimmed. An exception is only shown, which
    ''' can leave the fields partly filled.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_Art = Convert.ToString(sqlRead("Sifra_Art")).Trim
                bSifra_KatPak = Convert.ToString(sqlRead("Sifra_KatPak")).Trim
            End If
            bImeKatPak = Convert.ToString(sqlRead("ImeKatPak")).Trim
            bSifra_KatPak_Pomalo = Convert.ToString(sqlRead("Sifra_KatPak_Pomalo")).Trim
            bSodrzi_Kolic = Konv.ObjVoDec(sqlRead("Sodrzi_Kolic"))
            bNom_Pakuv = Convert.ToString(sqlRead("Nom_Pakuv")).Trim
            bNom_Pomalo = Convert.ToString(sqlRead("Nom_Pomalo")).Trim


        Catch e As Exception
            MsgBox(e.Message + e.Source + e.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' GledajBroj True needs both key parts, and False needs only the article code.
    ''' </summary>
    Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Art = "" Then Return False
        If GledajBroj AndAlso bSifra_KatPak = "" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' The keys go into the p fields rather than the b fields, and ParamPodigni reads them from
    ''' there because the self-load flag is False.
    ''' </summary>
    Overloads Function Podigni(ByVal Sifra_Art As String, ByVal Sifra_KatPak As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_Art = Sifra_Art
        pSifra_KatPak = Sifra_KatPak
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function
    ' proveruva dali za artiklot postoi pakuvanjeto Sifra_KatPak_Pomalo
    Function ProveriDaliImaPakuv() As Boolean
        ' Runs on the shared connection modPrv.cn and returns False after any error. ConOtvorena
        ' becomes True only once the reader exists, so the Catch closes only a reader that was
        ' actually opened.
        Dim Rdr As SqlDataReader
        Dim Cmd As New SqlCommand
        Dim ConOtvorena As Boolean
        Dim DaliPostoi As Boolean
        Dim myerror As Exception
        ProveriDaliImaPakuv = False
        DaliPostoi = False
        ConOtvorena = False

        Try
            With Cmd
                .Connection = modPrv.cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT Sifra_KatPak FROM KatPakuv Where Sifra_Art = @Sifra_Art And Sifra_KatPak = @Sifra_KatPak"
                .Parameters.Add(New SqlParameter("@Sifra_Art", bSifra_Art))
                ' Looks up the smaller packaging code as a Sifra_KatPak of the same article.
                .Parameters.Add(New SqlParameter("@Sifra_KatPak", bSifra_KatPak_Pomalo))
                Rdr = .ExecuteReader
                ConOtvorena = True
            End With

            With Rdr
                If .Read Then
                    DaliPostoi = True
                End If
                .Close()
            End With
        Catch myerror
            MsgBox(myerror.Message)
            If ConOtvorena Then
                Rdr.Close()
            End If
        End Try

        ProveriDaliImaPakuv = DaliPostoi
    End Function
    ''' <summary>
    ''' Both key setters trim the value and ignore an assignment that does not change it. They
    ''' reload only when both parts are present, so setting " A1 " stores "A1" and loads only if
    ''' Sifra_KatPak is already non-empty.
    ''' </summary>
    Property Sifra_Art() As String
        Get
            Return bSifra_Art
        End Get
        Set(ByVal Value As String)
            Dim TmpStr As String = Trim(Value)
            If TmpStr <> bSifra_Art Then
                bSifra_Art = TmpStr
                If Me.KompletenKluc(True) Then
                    Call SebePodigni()
                End If
            End If
        End Set
    End Property

    Property Sifra_KatPak() As String
        Get
            Return bSifra_KatPak
        End Get
        Set(ByVal Value As String)
            Dim TmpStr As String = Trim(Value)
            If TmpStr <> bSifra_KatPak Then
                bSifra_KatPak = TmpStr
                If Me.KompletenKluc(True) Then
                    Call SebePodigni()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The non-key setters trim, skip unchanged values and call the inherited ObrabCepnat(True)
    ''' only on a real change.
    ''' </summary>
    Public Property ImeKatPak() As String
        Get
            Return bImeKatPak
        End Get
        Set(ByVal Value As String)
            Dim TmpStr As String = Trim(Value)
            If TmpStr <> bImeKatPak Then
                bImeKatPak = TmpStr
                Call ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sodrzi_Kolic() As Decimal
        Get
            Return bSodrzi_Kolic
        End Get
        Set(ByVal Value As Decimal)
            ' The decimal is compared as-is, with no trimming or rounding, so any change in the
            ' value counts as an edit.
            If bSodrzi_Kolic <> Value Then
                bSodrzi_Kolic = Value
                Call ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_KatPak_Pomalo() As String
        Get
            Return bSifra_KatPak_Pomalo
        End Get
        Set(ByVal Value As String)
            Dim TmpStr As String = Trim(Value)
            If TmpStr <> bSifra_KatPak_Pomalo Then
                bSifra_KatPak_Pomalo = TmpStr
                Call ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Nom_Pakuv() As String
        Get
            Return bNom_Pakuv
        End Get
        Set(ByVal Value As String)
            Dim TmpStr As String = Trim(Value)
            If TmpStr <> bNom_Pakuv Then
                bNom_Pakuv = TmpStr
                Call ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Nom_Pomalo() As String
        Get
            Return bNom_Pomalo
        End Get
        Set(ByVal Value As String)
            Dim TmpStr As String = Trim(Value)
            If TmpStr <> bNom_Pomalo Then
                bNom_Pomalo = TmpStr
                Call ObrabCepnat(True)
            End If
        End Set
    End Property

End Class
