''' <summary>
''' Holds the barcode and package rows of one article as a BazaOpstObj subclass, keyed by
''' bSifra_Art. Assigning a non-blank Sifra_Art loads the object at once, and PodigniDodatno reads
''' the rows from sp_PreglABarKOd into bStavki. On save, a new record inserts every row with
''' SP_ZacuvajABarPak. A change first deletes all of the article's rows with sp_BrisiABarPak and
''' then inserts the current ones, and a delete only runs that removal. The main record commands all
''' call SP_ZacuvajNisto with no parameters, so the rows carry all the data.
''' </summary>
Public Class BazaABarPak
    Inherits BazaOpstObj
#Region " Objektot "
    ''' <summary>
    ''' DodeliOdObj is raised when DrugoReset empties the rows and in DodatnoRaise, so listeners can
    ''' redisplay StavkiCen.
    ''' </summary>
    Public Event SmenetBroj()
    Public Event DodeliOdObj()

    Private bSifra_Art As String
    Private pKojCen As String

    Public Structure BarKodovi
        Public BarKOd As String
        Public Cena As Decimal
        Public SifPak As String
        Public ImePak As String
        Public Opis As String
        Public ZaKolic As Decimal
        Public NetoTez As Decimal
        Public BrutoTez As Decimal
    End Structure
    ''' <summary>
    ''' Rows are kept in the order sp_PreglABarKOd returns them; after a load the array is exactly
    ''' as long as the row count.
    ''' </summary>
    Private bStavki() As BarKodovi
#End Region

#Region " Interno"
    Public Overrides Function InternoIme() As String
        Return "BazaABarPak"
    End Function
#End Region


#Region "Fun : KlucReset, SmestiKluc, DrugoReset"
    Protected Overrides Sub KlucReset()
        bSifra_Art = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Art = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        ' ReDim to -1 gives a zero-length array, so loops up to UBound(bStavki) run no times.
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub
#End Region

#Region "Fun : Broevi Parametri : ParamNov, ParamIzm, ParamBrisi, ParamOpst, ParamKluc  "
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Clears the parameters and adds none, so SP_ZacuvajNisto is called without arguments.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        MojCmd.Parameters.Clear()
    End Sub
#End Region

#Region "Fun: VoRed, MozeDaBrisi, Smesti"
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim NeVnes As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim ImaPole As String = modPrv.resTek.GetStrRob("pole")
        Dim Pole As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' A blank article code is reported by naming the "m-kojcen" resource text as the missing
        ' field, after the "nevneseno" and "pole" texts.
        If bSifra_Art = "" Then Pole = modPrv.resTek.GetStrRob("m-kojcen")

        If Pole <> "" Then
            NasaGreska.Poraka = NeVnes + ImaPole + Pole
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
        Catch Kontra As System.Exception
            MsgBox(Kontra.Message + Kontra.Source + Kontra.GetBaseException.ToString)
        End Try
    End Sub
#End Region

#Region " Dodatno Podigni"
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand
        Dim UBnd As Integer = -1
        ' Starts with room for 21 rows and grows by 100 at a time; UBnd is the last filled index.
        Dim UIBnd As Integer = 20
        ReDim bStavki(UIBnd)
        Dim MojRead As SqlClient.SqlDataReader

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglABarKOd"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
        End With

        MojRead = MojCmd.ExecuteReader

        Do While MojRead.Read

            UBnd += 1

            ' On the 22nd row UBnd reaches 21, which exceeds 20, and the capacity becomes 121.
            If UBnd > UIBnd Then
                UIBnd += 100
                ReDim Preserve bStavki(UIBnd)
            End If
            With bStavki(UBnd)
                .BarKOd = Konv.ObjVoStr(MojRead!Nom)
                .SifPak = Konv.ObjVoStr(MojRead!Sifra_KatPak)
                .ImePak = Konv.ObjVoStr(MojRead!ImeKatPak)
                .Cena = Konv.ObjVoDec(MojRead!CenaPak)
                .Opis = Konv.ObjVoStr(MojRead!OpisPak)
                .ZaKolic = Konv.ObjVoDec(MojRead!ZaKolic)

                .NetoTez = Konv.ObjVoDec(TekParam.ZemiStrOdReader("NetoTez", MojRead))
                .BrutoTez = Konv.ObjVoDec(TekParam.ZemiStrOdReader("BrutoTez", MojRead))
            End With
        Loop

        MojRead.Close()
        ' Trims the spare slots; with no rows UBnd is still -1 and the array ends empty.
        ReDim Preserve bStavki(UBnd)
    End Sub
#End Region

#Region "Funk : Dodatno Priparemni Zapisi - ParamPodigni, DodatnoNov, DodatnoIzm, DodatnoBrisi, CistoDodatIN, DodBrs "
    ''' <summary>
    ''' The article code is the only parameter, whichever way the load was started.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PreglABarKOd"
            .Parameters.Clear()
            If SebePodigni Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            End If
        End With
    End Sub
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function
    ''' <summary>
    ''' A change replaces rows wholesale: all of the article's rows are deleted, then every row in
    ''' bStavki is inserted; a failed delete stops before any insert.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        If DodBrs(MojCmd) Then
            If Not DodatnoNovIzm(MojCmd) Then
                Return False
            End If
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
    ''' Each row reuses the same command with fresh parameters, and ImePak is read on load but not
    ''' sent. Errors are not caught here, and True is returned once every row has run.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bStavki)
                .CommandText = "SP_ZacuvajABarPak"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@Nom", bStavki(i).BarKOd))
                .Parameters.Add(New SqlClient.SqlParameter("@CenaPak", bStavki(i).Cena))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KatPak", bStavki(i).SifPak))
                .Parameters.Add(New SqlClient.SqlParameter("@OpisPak", bStavki(i).Opis))
                .Parameters.Add(New SqlClient.SqlParameter("@ZaKolic", bStavki(i).ZaKolic))
                .Parameters.Add(New SqlClient.SqlParameter("@NetoTez", bStavki(i).NetoTez))
                .Parameters.Add(New SqlClient.SqlParameter("@BrutoTez", bStavki(i).BrutoTez))
                .ExecuteNonQuery()
            Next
        End With

        Return True
    End Function

    ''' <summary>
    ''' Returns True only when sp_BrisiABarPak returns 0; any other value, or an exception whose
    ''' message is shown, gives False.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim wGreska As Integer
        Dim DaliUspesno As Boolean = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiABarPak"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                wGreska = Convert.ToInt32(.Parameters("@Greska").Value)

                If wGreska = 0 Then
                    DaliUspesno = True
                Else
                    DaliUspesno = False
                End If
            End With
        Catch Kontra As System.Exception
            MsgBox("DodBrs: " + Kontra.Message)
        End Try

        Return DaliUspesno
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
        End With
    End Sub
#End Region

#Region "Funk : Kompletenza Procedura - KompletenKluc"
    ''' <summary>
    ''' Only the article code decides whether the key is complete.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Art = "" Then Return False
        Return True
    End Function
#End Region

#Region "Funk : Podigni"
    ''' <summary>
    ''' Keeps wKojCen in pKojCen and loads with the first argument False, unlike SebePodigni, which
    ''' passes True with PostoiNepostoi.
    ''' </summary>
    Public Overloads Function Podigni(ByRef wKojCen As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pKojCen = wKojCen
        Dim Uspeshno As Boolean = Podigni(False, OpcPostoi, NasaGreska)

        Return Uspeshno
    End Function
#End Region

#Region "Fun: SebePodigni"
    Private Function SebePodigni() As Boolean
        Dim Nesto As Greski
        ' The error details are discarded and only the success flag is returned; the Sifra_Art
        ' setter ignores even that.
        Dim Uspeshno As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, Nesto)
        Return Uspeshno
    End Function
#End Region

#Region "Properties Sifri"
    Public Property Sifra_Art() As String
        Get
            Return bSifra_Art
        End Get
        Set(ByVal Value As String)
            ' Trimmed before the check, so a blank or all-space code sets the key without loading,
            ' and any other value starts a load at once.
            bSifra_Art = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the internal array itself, so a caller that assigns to its elements
    ''' changes this object's rows.
    ''' </summary>
    Public Property StavkiCen() As BarKodovi()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As BarKodovi())
            Dim LU As Integer
            Dim ui As Integer

            If Value Is Nothing Then
                bStavki = Nothing
            Else
                LU = UBound(Value)
                ' The existing array is reused when the length matches; elements are structures,
                ' so each assignment copies the row's values.
                If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then
                    ReDim bStavki(LU)
                End If

                For ui = 0 To LU
                    bStavki(ui) = Value(ui)
                Next
            End If
        End Set
    End Property
    Public ReadOnly Property NajGolemoPak() As BarKodovi
        Get
            ' With no rows the result is a BarKodovi with every field at its default.
            If bStavki Is Nothing OrElse bStavki.Length = 0 Then
                Return Nothing
            End If

            Dim ui As Integer
            Dim iNajGolem As Integer
            Dim MaxZaKolic As Decimal = 0
            For ui = 0 To UBound(bStavki)
                ' Strict > keeps the first of equal maxima: ZaKolic 1, 6, 6 returns index 1. If no
                ' ZaKolic is above 0, the first row is returned.
                If bStavki(ui).ZaKolic > MaxZaKolic Then
                    iNajGolem = ui
                    MaxZaKolic = bStavki(ui).ZaKolic
                End If
            Next ui
            Return bStavki(iNajGolem)
        End Get
    End Property

    ''' <summary>
    ''' Matches ZaKolic exactly; the first matching row is copied into wBarKdZap, which is left
    ''' untouched when none matches.
    ''' </summary>
    Public Function DajBarKodZaKolic(ByVal ZaKolic As Decimal, ByRef wBarKdZap As BarKodovi) As Boolean
        If bStavki Is Nothing Then Return False
        Dim ui As Integer

        For ui = 0 To UBound(bStavki)
            If bStavki(ui).ZaKolic = ZaKolic Then
                wBarKdZap = bStavki(ui)
                Return True
            End If
        Next ui

        Return False
    End Function
#End Region

End Class
