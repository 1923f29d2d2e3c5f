' Holds the list of StrUslKolRabArt items for one Sifra_Art and keeps that list in step with the
' database through stored procedures. PodigniDodatno fills bStavki from sp_PodigniUslKolRabArt.
' DodatnoNov inserts one row per item whose Od_Kolic is filled, and DodatnoIzm deletes every row
' for the key and then inserts the whole array again. The object's own insert and update commands
' point at SP_ZacuvajNisto with no parameters, so the items carry all the data. KompletenKluc
' always returns True, so setting Sifra_Art reloads immediately. The Stavki setter marks the
' object through ObrabCepnat when items differ.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient

Public Class BazaUslKolRabArt
    Inherits BazaOpstObj
    Public Event SmenetBroj()
    Public Event DodeliOdObj()


    'Stavki od Uslovi_KolRab_Art
    Structure StrUslKolRabArt
        Dim Od_Kolic As String
        Dim Do_Kolic As String
        Dim Rabat As String
        Dim Sifra_Tip As String
        Dim Sifra_Podelba As String
        Dim Tip_Podelba As String
    End Structure

    Private bSifra_Art As String

    Public Overrides Function InternoIme() As String
        Return "Usl_KolRab_Art"     're-definiraj
    End Function
    Protected Overrides Sub KlucReset()
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
    End Sub

    Public Overrides Sub DrugoReset()
        ' resetiraj ja vistinskata data, ja sostojbata i dr atributi od objektot
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Sub ForsCepnat()
        ObrabCepnat(True)   'prasuvanje kontrola dali e ObrabCepnat (na sub forma) e ke ja napravam public (na BO)
    End Sub

#Region "Transakcii"
    ''' <summary>
    ''' Holds an empty array after DrugoReset, the exact number of rows after a load, or Nothing if
    ''' Stavki was assigned Nothing.
    ''' </summary>
    Private bStavki() As StrUslKolRabArt

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiUslKolRabArt"
            ParamKluc(MojCmd)
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        'proverka za '' vo poljinja i za brojki vo vnesot
        Const csNev As String = "nevneseno"
        Const csPole As String = "pole"
        Dim strNevneseno As String
        Dim strPole As String
        Dim strGreski As String     'sostav na niza od 'nevneseno' + 'pole' ... 
        strNevneseno = modPrv.resTek.GetStrRob(csNev)
        strPole = modPrv.resTek.GetStrRob(csPole)

        strGreski = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' ------------------  zadolzitelni polinja -------------------------- 
        If strGreski <> "" Then
            NasaGreska.Poraka = strNevneseno & strPole & strGreski
            Return False
        End If

        Return True     'ako stignal do tuka, znaci nema greska
    End Function

#Region "Rad so StrUslKolRabArt"
    ''' <summary>
    ''' Reads no columns; the items are loaded row by row in PodigniDodatno.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Dim i As Integer = -1
        Try
            If DaliSifra Then
            End If

        Catch EX As Exception
            MsgBox(EX.Message & EX.Source & EX.GetBaseException.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Uses its own command on the given connection and grows the array in steps of 100. For
    ''' example, with 250 rows the array starts at indices 0..100, grows to 0..200 at the 102nd row,
    ''' grows to 0..300 at the 202nd row, and is trimmed to 0..249 at the end. With no rows, xPom
    ''' stays at -1 and the array ends empty.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim MojCmd As System.Data.SqlClient.SqlCommand
        Dim sqlRead As System.Data.SqlClient.SqlDataReader
        Dim xPom As Integer
        Dim xPomMax As Integer
        MojCmd = New SqlCommand()
        xPom = -1
        xPomMax = 100
        ReDim bStavki(xPomMax)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniUslKolRabArt"
            ParamKluc(MojCmd)
        End With
        sqlRead = MojCmd.ExecuteReader()
        Do While sqlRead.Read()
            xPom = xPom + 1

            ' xPom has just moved past the last slot, so the array is enlarged with Preserve
            ' before the row is written.
            If xPom > xPomMax Then
                xPomMax = xPomMax + 100
                ReDim Preserve bStavki(xPomMax)
            End If
            With bStavki(xPom)
                .Od_Kolic = Konv.ObjVoStr(sqlRead("Od_Kolic"))
                .Do_Kolic = Konv.ObjVoStr(sqlRead("Do_Kolic"))
                .Rabat = Konv.ObjVoStr(sqlRead("Rabat"))
                .Sifra_Tip = Konv.ObjVoStr(sqlRead("Sifra_Tip"))
                .Sifra_Podelba = Konv.ObjVoStr(sqlRead("Sifra_Podelba"))
                .Tip_Podelba = Konv.ObjVoStr(sqlRead("Tip_Podelba"))
            End With
        Loop

        ' Cuts the array to the rows actually read, so the unused default slots are dropped.
        ReDim Preserve bStavki(xPom)
        ' The reader is closed before returning so that the same connection can run later
        ' commands.
        sqlRead.Close()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, _
                ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniUslKolRabArt"
            ParamKluc(MojCmd)

        End With
    End Sub
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bStavki)
                If bStavki(i).Od_Kolic <> "" Then
                    .CommandText = "SP_ZacuvajUslKolRabArt"
                    .Parameters.Clear()

                    .Parameters.Add(New SqlParameter("@Od_Kolic", bStavki(i).Od_Kolic))
                    .Parameters.Add(New SqlParameter("@Do_Kolic", bStavki(i).Do_Kolic))
                    .Parameters.Add(New SqlParameter("@Rabat", bStavki(i).Rabat))
                    .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(bStavki(i).Sifra_Tip = "", DBNull.Value, bStavki(i).Sifra_Tip)))
                    .Parameters.Add(New SqlParameter("@Sifra_Podelba", IIf(bSifra_Art = "", DBNull.Value, bSifra_Art)))
                    .Parameters.Add(New SqlParameter("@Tip_Podelba", IIf(bStavki(i).Tip_Podelba = "", DBNull.Value, bStavki(i).Tip_Podelba)))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True '---------- normalen izlez
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        ' The delete has to run before the insert; in the opposite order the delete would remove
        ' the rows that were just written. The Boolean results of both calls are not checked.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True '---------- normalen izlez
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiUslKolRabArt"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True '---------- normalen izlez
    End Function

#End Region

#End Region
#Region "Kluc"
    ''' <summary>
    ''' Clears the list first, so any command that uses it must add its other parameters afterwards.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        'Pravilo: Eden param - eden red vo ovaa rutina
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", bSifra_Art))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
        End With
    End Sub
    ''' <summary>
    ''' Always True, so assigning Sifra_Art, even an empty string, triggers SebePodigni.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' Kluc e kompleten: proveri ja neprazno-ta na site polinja koi 
        ' vo kluc na tabelata gi ima (osven od auto-increment)   
        Return True

    End Function

#Region "OdNadvor"
    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, _
                   ByRef NasaGreska As Greski) As Boolean
        Dim b As Boolean
        b = MyBase.Podigni(False, OpcPostoi, NasaGreska)
        ' DodeliOdObj is raised whether the base load succeeded or not.
        RaiseEvent DodeliOdObj()
        Return b
    End Function
    Public Function SebePodigni() As Boolean
        Dim b As Boolean
        Dim NasaGreska As Greski    'za da go zadovolime potpisot 
        ' The error filled by the base load is dropped; only the Boolean result reaches the
        ' caller.
        b = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return b
    End Function
#End Region

#Region "Svojstva Kluc"
    Property Sifra_Art() As String
        Get
            Sifra_Art = bSifra_Art
        End Get
        Set(ByVal Value As String)
            ' Trim means " A1 " is stored as "A1"; assigning Nothing throws a
            ' NullReferenceException here, before any reload.
            bSifra_Art = Value.Trim
            If KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property

#End Region
#End Region
#Region "Stavki"
    ' Properties za stavki
    Property Stavki() As StrUslKolRabArt()
        Get
            Return bStavki
        End Get
        Set(ByVal Value() As StrUslKolRabArt)
            ' Copies the incoming array first, so later changes to the caller's array do not reach
            ' bStavki.
            Dim pNovaDataNiza() As StrUslKolRabArt
            Dim pNovaDataNizaMax As Integer
            If Value Is Nothing Then '' nema elementi voopsto
                ' Assigning Nothing empties the list without calling ObrabCepnat.
                bStavki = Nothing
            Else
                pNovaDataNizaMax = UBound(Value)
                ReDim pNovaDataNiza(pNovaDataNizaMax)
                Array.Copy(Value, pNovaDataNiza, pNovaDataNizaMax + 1)

                Dim i As Integer

                ' On a length change bStavki is replaced by default items, so every non-default
                ' new item then compares unequal and is marked. A new empty array, however, runs
                ' no loop and marks nothing.
                If bStavki Is Nothing OrElse pNovaDataNiza.Length <> bStavki.Length Then
                    ReDim bStavki(pNovaDataNizaMax)
                End If
                For i = 0 To pNovaDataNizaMax
                    ' ValueType.Equals compares the six string fields. For example, with three
                    ' items of which only index 1 changed, ObrabCepnat is called once.
                    If Not pNovaDataNiza(i).Equals(bStavki(i)) Then
                        bStavki(i) = pNovaDataNiza(i)
                        ObrabCepnat(True)
                    End If

                Next
            End If
        End Set
    End Property
#End Region
End Class
