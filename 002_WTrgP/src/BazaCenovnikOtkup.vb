' Holds a price table for one article and start date, together with a DanCena flag that starts as
' "N". Each row of the table pairs two measured values with two prices. The key fields feed every
' stored procedure through ParamZaednicki. Loading runs sp_PodigniCenovnikOtkup and SmestiCeni
' fills the row array, while saving goes through the Dodatno hooks because the base record command
' SP_ZacuvajNisto carries no parameters. A change deletes all rows for the key with
' sp_BrisiCenovnikOtkup and writes them back with sp_ZacuvajCenovnikOtkup. Setting Sifra_Art or
' Vazi_Od while the article is non-empty triggers an immediate self-load.
Option Strict Off
Option Explicit On 


Public Class BazaCenovnikOtkup
Inherits BazaOpstObj


    Public Structure CenStavki
        Dim Maslenost As Decimal
        Dim Proteini As Decimal
        Dim Cena As Decimal
        Dim Cena2 As Decimal
    End Structure

    Public Event DodeliOdObj()
    'Deklaracii na privatni promenlivi
    Private bSifra_Art As String
    Private bVazi_Od As Date, bDanCena As String
    ''' <summary>
    ''' SmestiCeni sets this to Nothing when a load returns no rows, while DrugoReset sets it to an
    ''' empty array. DodatnoNov and VoRed check for Nothing before taking UBound.
    ''' </summary>
    Private bCeni() As CenStavki

    ''' <summary>
    ''' These keep the arguments of the public Podigni overload, while bSifra_Art and bVazi_Od are
    ''' what the commands actually send.
    ''' </summary>
    Private pSifra_Art As String, pVazi_Od As Date


    Public Overrides Function InternoIme() As String

        InternoIme = "CenovnikOtkup"

    End Function
    ''' <summary>
    ''' Clearing the key resets the date to today, not to an empty date.
    ''' </summary>
    Protected Overrides Sub KlucReset()

        bSifra_Art = ""
        bVazi_Od = Date.Today

    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)

        bSifra_Art = Sifra
    End Sub

    ''' <summary>
    ''' Restores DanCena to "N" and empties the row list before notifying DodeliOdObj listeners.
    ''' </summary>
    Public Overrides Sub DrugoReset()

        Dim CenStav(-1) As CenStavki
        bDanCena = "N"
        bCeni = CenStav
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Writes only rows with a positive Cena or Cena2. For example, Cena 0 with Cena2 12.5 is
    ''' saved, but a row with both at 0 is dropped, so after a change and reload it is gone.
    ''' ParamZaednicki runs first for each row and clears the previous row's parameters before
    ''' re-adding the key. A Nothing list has nothing to write and counts as success.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        Dim cmTekov As SqlClient.SqlCommand, lForm As Integer
        Dim bConCeni As Boolean, bConCeni2 As Boolean

        If bCeni Is Nothing Then Return True

        cmTekov = MojCmd
        With cmTekov
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajCenovnikOtkup"
            For lForm = 0 To UBound(bCeni)
                bConCeni = bCeni(lForm).Cena > 0
                bConCeni2 = bCeni(lForm).Cena2 > 0
                If bConCeni OrElse bConCeni2 Then
                    ParamZaednicki(MojCmd)
                    .Parameters.Add(New SqlClient.SqlParameter("@Vrednost1", Konv.ObjVoDec(bCeni(lForm).Maslenost)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Cena2", Konv.ObjVoDec(bCeni(lForm).Cena2)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Vrednost2", Konv.ObjVoDec(bCeni(lForm).Proteini)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Cena", Konv.ObjVoDec(bCeni(lForm).Cena)))
                    .Parameters.Add(New SqlClient.SqlParameter("@DanCena", bDanCena))
                    .ExecuteNonQuery()
                End If
            Next
        End With

        Return True

    End Function

    ''' <summary>
    ''' Deletes the stored rows, then inserts them again. The results of both calls are not used,
    ''' and True is returned.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim bPom As Boolean
        bPom = DodatnoBrisi(MojCmd)
        bPom = DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Removes every row stored for the current article and date.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiCenovnikOtkup"
            ParamZaednicki(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function


    ''' <summary>
    ''' Uses its own command on the given connection; the reader is closed after SmestiCeni so the
    ''' connection can run further commands.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim cmTekov As New SqlClient.SqlCommand, CitajCen As SqlClient.SqlDataReader
        With cmTekov
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniCenovnikOtkup"
            ParamZaednicki(cmTekov)
        End With

        CitajCen = cmTekov.ExecuteReader
        SmestiCeni(CitajCen)
        CitajCen.Close()

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniCenovnikOtkup"
            ParamZaednicki(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Clears the parameters and then adds the two key values. Callers must run this before adding
    ''' row parameters, because running it afterwards would wipe them.
    ''' </summary>
    Private Sub ParamZaednicki(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .Parameters.Add(New SqlClient.SqlParameter("@Vazi_Od", bVazi_Od))
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With

    End Sub

    ''' <summary>
    ''' Checks in order for an undefined state, a missing article, and then any row with a negative
    ''' Cena; the first failure sets the message and returns False. Cena2 is not checked. For
    ''' example, Cena -1 in any row fails with the "m-cena" and "nenegat" texts.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        ' Izvrsuva bazno ogranicuvanje na poleta

        Dim sPorOsn As String
        Dim AktivnoP As String = resTek.GetStrRob("nevneseno")
        Dim ObvezenoP As String = resTek.GetStrRob("pole")
        Dim lCen As Integer

        sPorOsn = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False

        End If
        If bSifra_Art = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("p-gr_orged")
            Return False
        End If
        If sPorOsn <> "" Then
            NasaGreska.Poraka = AktivnoP + ObvezenoP + sPorOsn
            Return False
        End If

        If bCeni IsNot Nothing Then
            For lCen = 0 To UBound(bCeni)
                If bCeni(lCen).Cena < 0 Then
                    NasaGreska.Poraka = resTek.GetStrRob("m-cena") & " " & resTek.GetStrRob("nenegat")
                    Return False
                End If
            Next
        End If

        Return True
    End Function
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Art = "" Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sets the key from the article and date, then loads through the base Podigni with SebePodigni
    ''' False; DrNepotrebno is not read.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Art As String, ByVal Vazi_Od As Date, ByVal DrNepotrebno As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_Art = Sifra_Art
        pVazi_Od = Vazi_Od
        SmestiKluc(pSifra_Art)
        bVazi_Od = pVazi_Od
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function


    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Reads the key columns only when DaliSifra is True, trimming the article. A conversion error
    ''' is shown in a message box and not rethrown.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)


        Try
            If DaliSifra Then
                bSifra_Art = Convert.ToString(sqlRead.Item("Sifra_Art")).Trim
                bVazi_Od = Convert.ToDateTime(sqlRead.Item("Vazi_Od"))


            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Starts with 101 slots and grows by 50 when full. For example, with 130 rows, index 101
    ''' exceeds 100 so the upper bound becomes 150, and the final resize trims it to 129. DanCena is
    ''' overwritten on each row, so the last row's value is kept; with no rows it keeps its previous
    ''' value and the list becomes Nothing.
    ''' </summary>
    Private Sub SmestiCeni(ByVal sqlReadC As System.Data.SqlClient.SqlDataReader)

        Dim vkupno As Integer, Smesti As Integer
        vkupno = 100
        ReDim bCeni(vkupno)
        Smesti = -1

        Do While sqlReadC.Read()
            bDanCena = Convert.ToString(sqlReadC.Item("DanCena"))

            Smesti += 1
            If Smesti > vkupno Then
                vkupno += 50
                ReDim Preserve bCeni(vkupno)
            End If

            bCeni(Smesti).Maslenost = Konv.ObjVoDec(sqlReadC.Item("Vrednost1"))
            bCeni(Smesti).Cena2 = Konv.ObjVoDec(sqlReadC.Item("Cena2"))
            bCeni(Smesti).Proteini = Konv.ObjVoDec(sqlReadC.Item("Vrednost2"))
            bCeni(Smesti).Cena = Konv.ObjVoDec(sqlReadC.Item("Cena"))
        Loop

        If Smesti < 0 Then
            bCeni = Nothing
        Else
            ReDim Preserve bCeni(Smesti)
        End If

    End Sub

    Public Property Sifra_Art() As String

        Get
            Sifra_Art = bSifra_Art
        End Get
        Set(ByVal Value As String)
            ' Unlike Tip_Cena elsewhere, the value is not trimmed, so any non-empty value,
            ' including spaces, counts as a complete key and triggers a self-load.
            bSifra_Art = Value
            If Me.KompletenKluc(True) Then SebePodigni()
        End Set

    End Property

    Public Property Vazi_Od() As Date

        Get
            Vazi_Od = bVazi_Od
        End Get
        Set(ByVal Value As Date)
            ' Changing the date reloads only when an article is set; otherwise the date is just
            ' stored.
            bVazi_Od = Value
            If Me.KompletenKluc(True) Then SebePodigni()
        End Set

    End Property

    Public Property DanCena() As String

        Get
            DanCena = bDanCena
        End Get
        Set(ByVal Value As String)
            ' Both sides are compared after trimming, so a value that differs only in spaces
            ' changes nothing. A real change stores the trimmed value and calls ObrabCepnat(True).
            If Value.Trim <> bDanCena.Trim Then
                bDanCena = Value.Trim
                ObrabCepnat(True)
            End If
        End Set

    End Property

    Public Property StavkiCeni() As CenStavki()

        Get
            StavkiCeni = bCeni
        End Get
        Set(ByVal Value As CenStavki())
            Dim iBrojSt As Integer, iStavka As Integer
            Dim lGorna As Integer
            ' The caller's rows are copied element by element, and since CenStavki is a structure,
            ' the caller's array stays separate. The internal array is reallocated only when the
            ' length differs, and Nothing sets the list to Nothing.
            If Value Is Nothing Then
                bCeni = Nothing
            Else
                iBrojSt = UBound(Value)
                If bCeni Is Nothing OrElse Value.Length <> bCeni.Length Then
                    ReDim bCeni(iBrojSt)
                End If

                lGorna = UBound(Value)
                For iStavka = 0 To lGorna
                    bCeni(iStavka) = Value(iStavka)
                Next
            End If

        End Set

    End Property

End Class
