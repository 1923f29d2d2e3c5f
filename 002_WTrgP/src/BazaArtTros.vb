' Holds the cost lines (analytic account, its name, price) of one article for one validity date,
' keyed by Sifra_Art and Vazi_Od. Once Sifra_Art is non-empty, setting either key property reloads
' the lines through the base Podigni. The shown overrides ParamPodigni and PodigniDodatno run
' sp_PodigniArtTros with that key and fill bStavki. The header save commands do nothing. Lines are
' inserted one by one with sp_ZacuvajArtTros, and an edit first deletes them with sp_BrisiArtTros,
' inserting only if that delete returned 0.
Option Strict On
Public Class BazaArtTros
    Inherits BazaOpstObj
    Public Event DodeliOdObj()

    ''' <summary>
    ''' A line is saved only when Kto_Anal is non-empty and Cena is nonzero. ImeAnal is read on load
    ''' and never sent.
    ''' </summary>
    Public Structure StaArtTros
        Public Kto_Anal As String
        Public ImeAnal As String
        Public Cena As Decimal
    End Structure

#Region " Int(erno)Ime  -  Kluc_reset -   Kluc_smesti "
    Public Overrides Function InternoIme() As String
        Return "ArtTros"

    End Function
    ''' <summary>
    ''' Writes the fields directly rather than through the properties, so no reload is triggered.
    ''' KompletenKluc stays False until an article code is set.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Art = ""
        bVazi_Od = Today
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        'skrpten radi inherit-ot

    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        'skrpten radi inherit-ot
    End Sub
#End Region

#Region "DrugoReset - DodatnoRaise"
    ''' <summary>
    ''' Empties the lines but keeps the article and date key.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bStavki = New StaArtTros() {}

        RaiseEvent DodeliOdObj()

    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
#End Region

#Region "Param Bris - Izm - Nov"
    ''' <summary>
    ''' All three header commands run sp_ZacuvajNisto with no parameters. The real delete and insert
    ''' happen in DodBrs and CistoDodatnoNov.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With

    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub
    ''' <summary>
    ''' Clears the parameter list and adds the key. Callers then append their own parameters after
    ''' it.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Vazi_Od", bVazi_Od))
        End With

    End Sub
#End Region

#Region "Dodatno Nov-Izm-Brisi"
    ''' <summary>
    ''' For example, lines (A, 0) and (B, 12.5) lead to a single insert for B. When bStavki is
    ''' Nothing, the function reaches its end without a Return and so yields False.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        If Not bStavki Is Nothing Then
            With MojCmd
                Dim I As Integer
                For I = 0 To UBound(bStavki)
                    If bStavki(I).Kto_Anal <> "" AndAlso bStavki(I).Cena <> 0 Then
                        .Parameters.Clear()
                        .CommandText = "sp_ZacuvajArtTros"
                        ParamOpst(MojCmd)
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kto_Anal", bStavki(I).Kto_Anal))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Cena", bStavki(I).Cena))
                        .ExecuteNonQuery()
                    End If
                Next
            End With
            Return True
        End If
    End Function
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function
    ''' <summary>
    ''' Deletes all lines stored under the current key and reports True only when the procedure's
    ''' return value is 0. Any exception is swallowed and gives False.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim Pom As Integer, Ok As Boolean = False

        Try
            With MojCmd
                .CommandText = "sp_BrisiArtTros"

                ParamOpst(MojCmd)

                ' The ReturnValue direction captures the procedure's RETURN status rather than a
                ' result column.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", System.Data.SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = System.Data.ParameterDirection.ReturnValue
                .ExecuteNonQuery()

                Pom = Convert.ToInt32(.Parameters.Item("@Greska").Value)
                If Pom = 0 Then
                    Ok = True
                Else : Ok = False
                End If
            End With


        Catch ex As Exception
            'NE NEMA POTREBA OD ТИТА PORAКИ
        End Try

        Return Ok

    End Function

    ''' <summary>
    ''' AndAlso makes the insert run only after a successful delete. A failed delete leaves the
    ''' stored lines untouched and skips the insert.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return (DodBrs(MojCmd, False) AndAlso DodatnoNov(MojCmd))
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        Return DodBrs(MojCmd, False)
    End Function
#End Region

#Region "VoRed"
    ''' <summary>
    ''' Poraka is never filled here, so the result is False only when eSostojba is Nedefiniran.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim nev As String = resTek.GetStrRob("nevneseno"), pol As String = resTek.GetStrRob("pole")
        Dim Poraka As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If Poraka <> "" Then
            NasaGreska.Poraka = nev & pol & Poraka
            Return False
        End If
        Return True
    End Function
#End Region

#Region "Smesti"
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException().ToString)
        End Try
    End Sub
#End Region

#Region "Param,Smesti,Dodatno Podigni"
    ''' <summary>
    ''' Loads with the key parameters from ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniArtTros"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim DR As System.Data.SqlClient.SqlDataReader
        Try
            ' Without an article code, it shows a message and returns, leaving the current lines
            ' as they are.
            If bSifra_Art = "" Then MsgBox("Greska -- Sifra_Art") : Exit Sub


            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniArtTros"

                ParamOpst(MojCmd)

                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", System.Data.SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = System.Data.ParameterDirection.ReturnValue
            End With


            ' All rows are read before the reader is closed. The @Greska return value from
            ' SqlClient is only populated after the reader is closed.
            DR = MojCmd.ExecuteReader(CommandBehavior.Default)

            DodeliStavkiOdReader(DR)
            DR.Close()

            ' A nonzero status only shows a message. The lines already read stay in bStavki.
            If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Dodaj ")
                Exit Sub
            End If
        Catch ex As Exception
            Dim OK As Boolean
            OK = False
            System.Windows.Forms.MessageBox.Show(ex.GetBaseException().ToString() + " " + ex.Message)

            ' DR is still Nothing if the failure happened before ExecuteReader returned.
            If Not DR Is Nothing Then

                If DR.IsClosed = False Then DR.Close()
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the list from scratch and grows it by one element per row. With no rows, MaxI stays
    ''' -1 and the list ends up empty.
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As System.Data.SqlClient.SqlDataReader)

        Dim MaxI As Integer = -1
        bStavki = New StaArtTros() {}
        While (sqlRead.Read)
            MaxI += 1

            ReDim Preserve bStavki(MaxI)
            With bStavki(MaxI)
                .Kto_Anal = Konv.ObjVoStr(sqlRead("Kto_Anal"))
                .ImeAnal = Konv.ObjVoStr(sqlRead("ImeAnal"))
                .Cena = Konv.ObjVoDec(sqlRead("Cena"))
            End With
        End While

        ReDim Preserve bStavki(MaxI)
    End Sub
#End Region

#Region "KompletenKluc"
    ''' <summary>
    ''' Only the article code is checked, because Vazi_Od as a Date always holds some value.
    ''' </summary>
    Public Overloads Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Art = "" Then Return False
        Return True
    End Function
#End Region

#Region "Podigni - Prod - Sekogas - Siva"
    ''' <summary>
    ''' Loads through the base class with False, then raises DodeliOdObj regardless of the returned
    ''' result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)

        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Used by the key setters. Error details from the base load are dropped.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim nasaGreska2 As Greski
        Dim Pom As Boolean = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, nasaGreska2)
        RaiseEvent DodeliOdObj()
        Return Pom
    End Function


#End Region

#Region "Polinja i private-i"
    Private bSifra_Art As String
    Public Property Sifra_Art() As String
        Get
            Return bSifra_Art
        End Get
        Set(ByVal Value As String)
            bSifra_Art = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property


    Private bVazi_Od As Date
    Public Property Vazi_Od() As Date
        Get
            Return bVazi_Od
        End Get
        Set(ByVal Value As Date)
            bVazi_Od = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Private bStavki() As StaArtTros
    ''' <summary>
    ''' The setter copies the elements into the internal array and reuses it when the upper bound
    ''' matches. Unlike the map import, it does no per-line change handling. Setting Nothing leaves
    ''' nothing to insert on the next save.
    ''' </summary>
    Public Property StavkiArtTros() As StaArtTros()
        Get
            Return bStavki
        End Get
        Set(ByVal Stavk() As StaArtTros)
            Dim I As Integer
            If Stavk Is Nothing Then
                bStavki = Nothing
                Exit Property
            Else
                If bStavki Is Nothing OrElse UBound(Stavk) <> UBound(bStavki) Then
                    ReDim bStavki(UBound(Stavk))
                End If
                For I = 0 To UBound(Stavk)
                    bStavki(I) = Stavk(I)
                Next
            End If
        End Set
    End Property
#End Region


End Class
