' Keeps a record keyed by an integer ID (IDPopis) together with an array of LPopis item lines, and
' plugs into the BazaOpstObj load and save cycle through overrides. Loading runs a header
' procedure by ID, Smesti takes the ID from that row, and PodigniDodatno then fills the item array
' from sp_PodigniRPopis. Saving writes the header through SP_IzmeniPopis2 for both new and edited
' records. The item step then inserts every line, or on edit first deletes all lines for the ID
' and inserts them again. VoRed refuses to save when the ID is 0 or when MojPopis reports Zatvoren
' = "D".
Option Explicit On 
Option Strict On

Imports System.Data.SqlClient


Public Class BazaRPopis
    Inherits BazaOpstObj

#Region "Svojstva i atributi"

    'EVENTI 

    'RAISE EVENT
    Public Event SmenetBroj() '#FF010, nastan pri promena na podatokot
    ''' <summary>
    ''' Carries bImeArt after a load through DodatnoRaise, and an empty string after a reset.
    ''' </summary>
    Public Event DodeliOdObj(ByVal ImeArt As String) '#FF011, Nastan pri dodela i nov objekt

    'Klucni polinja
    Private bIDPopis As Integer

    Private bSifArt As String
    Private bImeArt As String
    Private bKolPopis As Decimal

    Private bDatZal As Date

    'Sekundarni polinja
    Private bStavkiRPopis() As LPopis
    Private bZatv As String


    ''' <summary>
    ''' Holds the ID given to the public Podigni overload; ParamPodigni sends it instead of bIDPopis
    ''' when the base load is called with False.
    ''' </summary>
    Private pIDPopis As Integer
    Private pBrojLista As Integer

    'FF001, dim-anje na drugi baza
    Dim MojPopis As New BazaPopis
    Dim MojLPopis As New BazaLPopis


#End Region

#Region "Konstruktori"

    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Zatvori"

#Region "Kluc i Poraki"

    Public Overrides Function InternoIme() As String
        'Ova e za oporaka na porakite pri nastanuvanje greska
        Return "LPopis"
    End Function

    ''' <summary>
    ''' An ID of 0 makes KompletenKluc return False and makes VoRed reject the record.
    ''' </summary>
    Protected Overrides Sub KlucReset()

        bIDPopis = 0

    End Sub

    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
        bIDPopis = ID
    End Sub

#End Region

#Region "Metodi overide-ani"

    Public Overrides Sub DrugoReset()

        bKolPopis = Decimal.Zero
        bImeArt = ""
        bZatv = ""

        bDatZal = Date.Today

        ' ReDim to -1 gives an empty array rather than Nothing, so UBound returns -1 and the loop
        ' in DodatnoNov runs zero times.
        ReDim bStavkiRPopis(-1)

        'Dodela nastan
        RaiseEvent DodeliOdObj("")

    End Sub

    Protected Overrides Sub DodatnoRaise()
        'Dodela nastan
        RaiseEvent DodeliOdObj(bImeArt)
    End Sub

#Region "Podigni Zatvori"   '******************************************************************

    ''' <summary>
    ''' New and edited records use the same procedure and parameters, so the header save sends only
    ''' the ID and bDatZal.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniPopis2"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniPopis2"
            ParamOpst(MojCmd)
        End With
    End Sub


    ''' <summary>
    ''' Clears parameters left on the command from an earlier use before adding the header values.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@IDPopis", bIDPopis))
            .Parameters.Add(New SqlParameter("@DatZal", bDatZal))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiRPopis"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@IDPopis", bIDPopis))
        End With
    End Sub


#End Region


    ''' <summary>
    ''' The missing ID is checked before the closed flag; its message joins three resource strings,
    ''' for example "nevneseno" + "pole" + "p-OE".
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean

        'Ako ne e kompletiran zavrsi ja gi pechati porakite koi gi treba
        Dim SeuUstvari As String 'Ova zavisi od toa dali ja gleda ova bazata SIFRA ili navistina si bara brojce.
        Dim StrNev As String = resTek.GetStrRob("nevneseno")
        Dim StrPole As String = resTek.GetStrRob("pole")
        SeuUstvari = "" 'Prevzemi deka ne nema


        If bIDPopis = 0 Then SeuUstvari = resTek.GetStrRob("p-OE")


        If Not SeuUstvari = "" Then
            NasaGreska.Poraka = StrNev & StrPole & SeuUstvari
            Return False
        End If

        If MojPopis.Zatvoren = "D" Then
            NasaGreska.Poraka = resTek.GetStrRob("zatvpopis")
            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' Only the ID is taken from the header row, and only when DaliSifra is true; a read or
    ''' conversion error is shown in a message box and swallowed, leaving bIDPopis unchanged.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)

        Dim PromZbir As Integer = -1

        Try

            If DaliSifra Then
                bIDPopis = CInt(sqlRead.Item("IDPopis"))
            End If

        Catch ex As System.Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        'Tuka sodrzi se opisano dodatnito sto treba bazata si go napravi
        'Posebno vo kodot za nejzina vrska so nejzinite podstavki.
        Dim MyCmd As New SqlCommand 'Dim na lokalen cmd ob
        Dim Brojac As Integer
        Dim LimA As Integer

        ' Brojac is the index of the last filled slot, and the array starts with 101 slots (0 to
        ' 100). With 150 rows, row 102 makes Brojac 101 > 100, so LimA grows to 200; the final
        ' ReDim Preserve to 149 leaves exactly 150 items. With no rows Brojac stays -1 and the
        ' array ends empty.
        Brojac = -1
        LimA = 100
        ReDim bStavkiRPopis(LimA)

        With MyCmd

            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniRPopis"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@IDPopis", bIDPopis))

        End With

        Dim DrPom As SqlDataReader
        DrPom = MyCmd.ExecuteReader

        Do While DrPom.Read
            'Brojot treba da odi so eden pobrzo zatoa sto on zapocnuva so -1
            Brojac += 1
            'Pomosna promenliva za smestuvanje
            Dim BrNaRed As Integer

            'Ova e na pocetokot od sekoj cask, ako brojkata na redovi poveke ovde niz
            'postoevkiot broj zarad SPEED.
            If Brojac > LimA Then
                LimA += 100
                ReDim Preserve bStavkiRPopis(LimA)
            End If

            BrNaRed = Brojac

            'Punenje na stavkata kluc so potokot od SQL Serverot.
            bStavkiRPopis(BrNaRed).Sifra_Art = CStr(DrPom.Item("Sifra_art"))
            bStavkiRPopis(BrNaRed).ImeArt = CStr(DrPom.Item("Imeart"))
            bStavkiRPopis(BrNaRed).Kolicina = CDec(DrPom.Item("Popis"))
            bStavkiRPopis(BrNaRed).KolZaliha = CDec(DrPom.Item("KnigSost"))
            bStavkiRPopis(BrNaRed).Cena = CDec(DrPom.Item("Cena"))
            bStavkiRPopis(BrNaRed).DanCena = CStr(DrPom.Item("DanCena"))
            bStavkiRPopis(BrNaRed).Posn = CDec(DrPom.Item("POsn"))
            bStavkiRPopis(BrNaRed).Sifra_Tar = CStr(DrPom.Item("Sifra_Tar"))
            bStavkiRPopis(BrNaRed).KontrSer = ObjVoStr(DrPom.Item("KontrSer"))
            bStavkiRPopis(BrNaRed).Sifra_Boja = ObjVoStr(DrPom.Item("Sifra_Boja"))
            bStavkiRPopis(BrNaRed).Sifra_Velic = ObjVoStr(DrPom.Item("Sifra_Velic"))

        Loop

        'Gi zema vistinskito nagolemava nadminuva vo paket od 100
        ReDim Preserve bStavkiRPopis(Brojac)

        'Zatvoranje na citacot.
        DrPom.Close()

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPopisID"
            .Parameters.Clear()
            ' True loads by the current bIDPopis (SebePodigni); False loads by pIDPopis set in the
            ' public Podigni overload.
            If SebePodigni Then ParamKluc(MojCmd) Else ParamKluc_OdParam(MojCmd)
        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dim PromZbir As Integer
        ' Nothing means there are no item lines to write, and the method reports success.
        If bStavkiRPopis Is Nothing Then Return True
        With MojCmd

            For PromZbir = 0 To UBound(bStavkiRPopis)

                ' Lines with an empty Sifra_Art are skipped, so blank slots are not stored.
                If Not bStavkiRPopis(PromZbir).Sifra_Art = "" Then
                    .CommandText = "SP_ZacuvajRPopis"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@IDPopis", bIDPopis))
                    .Parameters.Add(New SqlParameter("@Sifra_art", bStavkiRPopis(PromZbir).Sifra_Art))
                    .Parameters.Add(New SqlParameter("@Popis", bStavkiRPopis(PromZbir).Kolicina))
                    .Parameters.Add(New SqlParameter("@KnigSost", bStavkiRPopis(PromZbir).KolZaliha))
                    .Parameters.Add(New SqlParameter("@Cena", bStavkiRPopis(PromZbir).Cena))
                    .Parameters.Add(New SqlParameter("@DanCena", bStavkiRPopis(PromZbir).DanCena))
                    .Parameters.Add(New SqlParameter("@Posn", bStavkiRPopis(PromZbir).Posn))
                    .Parameters.Add(New SqlParameter("@Sifra_Tar", bStavkiRPopis(PromZbir).Sifra_Tar))
                    ' Empty strings in these three optional fields are sent as DBNull; the value
                    ' is typed as Object so the name and value constructor of SqlParameter is
                    ' chosen.
                    .Parameters.Add(New SqlParameter("@KontrSer", _
                                    CObj(IIf(bStavkiRPopis(PromZbir).KontrSer = "", DBNull.Value, bStavkiRPopis(PromZbir).KontrSer))))
                    .Parameters.Add(New SqlParameter("@Sifra_Boja", _
                                    CObj(IIf(bStavkiRPopis(PromZbir).Sifra_Boja = "", DBNull.Value, bStavkiRPopis(PromZbir).Sifra_Boja))))
                    .Parameters.Add(New SqlParameter("@Sifra_Velic", _
                                    CObj(IIf(bStavkiRPopis(PromZbir).Sifra_Velic = "", DBNull.Value, bStavkiRPopis(PromZbir).Sifra_Velic))))

                    .ExecuteNonQuery()
                End If

            Next
        End With

        DodatnoNov = True

    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean

        ' An edit replaces the lines wholesale: it deletes every line for the ID, then inserts
        ' each current line. The results of both calls are ignored and True is returned.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        DodatnoIzm = True

    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean

        With MojCmd
            .CommandText = "sp_BrisiRPopis"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@IDPopis", bIDPopis))
            .ExecuteNonQuery()
        End With

        DodatnoBrisi = True

    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)

        With MojCmd

            .Parameters.Add(New SqlParameter("@IDPopis", bIDPopis))

        End With

    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)

        With MojCmd

            'Parametrite od parametrite-vistina
            .Parameters.Add(New SqlParameter("@IDPopis", pIDPopis))

        End With

    End Sub

#End Region

    'FF005
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean

        ' Returns True only for a nonzero ID with GledajBroj False; any call with GledajBroj True
        ' returns False.
        If bIDPopis = 0 Then Return False

        If GledajBroj Then Return False

        Return True

    End Function

    'FF006
    Public Overloads Function Podigni(ByVal IDPopis As Integer, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' The ID goes to pIDPopis rather than bIDPopis, because the base load with False makes
        ' ParamPodigni read it from there.
        pIDPopis = IDPopis

        Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)
    End Function

    Private Function SebePodigni() As Boolean

        Dim Greska As Greski

        ' Passing True makes ParamPodigni use bIDPopis; the error details left in Greska are
        ' discarded.
        SebePodigni = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, Greska)

    End Function

#End Region

    Public Function SledenBroj() As String

        If KompletenKluc(False) = False Then Return ""

    End Function

#Region "Svojstva"

    'Kluc
    Public Property IDPopis() As Integer
        Get
            Return bIDPopis
        End Get
        Set(ByVal vIDPopis As Integer)
            bIDPopis = vIDPopis
        End Set
    End Property


    Public ReadOnly Property ZatvPopis() As String
        Get
            ' Reports MojPopis's flag, not the bZatv field of this object.
            Return MojPopis.Zatvoren
        End Get
    End Property

    Public WriteOnly Property DatumZaliha() As Date
        Set(ByVal vDatZal As Date)
            bDatZal = vDatZal
        End Set
    End Property

#End Region

#Region "Prisap vo vnatre"

    Public Property StavkiLPopis() As LPopis()
        Get
            Return bStavkiRPopis
        End Get
        Set(ByVal Value As LPopis())

            Dim PromZbir As Integer
            Dim KrajPom As Integer
            Dim KopijaStavki() As LPopis

            'VOID
            If Value Is Nothing Then
                bStavkiRPopis = Nothing
                Exit Property
            End If

            'Prvo go napravi kopijata od vistinitata i izvornata stavka
            KrajPom = UBound(Value)
            ReDim KopijaStavki(KrajPom)
            ' Works from a copy of the caller's array, sized to UBound + 1 elements.
            Array.Copy(Value, KopijaStavki, KrajPom + 1)

            'Ako se razlikuvaat brojki na nastavki, nanovo go pravi nizot
            If bStavkiRPopis Is Nothing OrElse KopijaStavki.Length <> bStavkiRPopis.Length Then
                ReDim bStavkiRPopis(KrajPom)
                ObrabCepnat(True)
            End If

            'POSLE ja zacuvuva vo objektot
            For PromZbir = 0 To KrajPom

                'FF002
                'Dokolku ima promena, napravi ja promena.
                If Not KopijaStavki(PromZbir).Equals(bStavkiRPopis(PromZbir)) Then

                    bStavkiRPopis(PromZbir) = KopijaStavki(PromZbir)

                    ' ObrabCepnat(True) is called once for each element that differs, on top of
                    ' the call made for a length change.
                    ObrabCepnat(True)

                End If


            Next


        End Set
    End Property

#End Region

End Class
