''' <summary>
''' Keeps a list of account rows stored under a key of three codes (Sif_GrOrg, Sif_GrDok and the
''' optional Sif_GrOrg_Prima), and moves that list to and from the database through stored
''' procedures. Setting a key property trims the value and, once both required codes are filled,
''' reloads the object through SebePodigni. The Podigni overload instead stores the requested codes
''' in the p fields and passes False, so ParamPodigni uses those stored values rather than the
''' current key. Saving the header runs SP_ZacuvajNisto with an empty parameter list, so the rows
''' are written by the Dodatno methods: an edit deletes every row under the key and then inserts the
''' current rows again. Every key-bound command gets its parameters from ParamKluc, which clears the
''' command first.
''' </summary>
Public Class BazaAvtKont
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    ''' <summary>
    ''' When True, DrugoReset keeps bStavki after the first reset instead of emptying it on every
    ''' reset.
    ''' </summary>
    Private bOstaviVrednosti As Boolean
    ''' <summary>
    ''' Set by the first DrugoReset, so the rows are cleared at least once even when OstaviVrednosti
    ''' is True.
    ''' </summary>
    Private bEdnasResetiran As Boolean
    Private bSifGrOrg As String
    Private bSifGrDok As String
    Private bSifGrOrgPr As String

    ''' <summary>
    ''' Rows loaded by PodigniDodatno or assigned through Stavki. An empty array (upper bound -1)
    ''' means there are no rows, and only rows with a non-empty Kto are saved.
    ''' </summary>
    Private bStavki() As AvtKont

#Region "Vovedi nadvor BaseObj rutini"
    Public Overrides Function InternoIme() As String
        InternoIme = "AvtKont"
    End Function

    Public WriteOnly Property OstaviVrednosti() As Boolean
        Set(ByVal Value As Boolean)
            bOstaviVrednosti = Value
        End Set
    End Property

    ''' <summary>
    ''' With the required codes emptied, KompletenKluc returns False and VoRed reports the missing
    ''' field.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifGrOrg = ""
        bSifGrDok = ""
        bSifGrOrgPr = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
    End Sub


    Public Overrides Sub DrugoReset()

        ' The rows are cleared unless OstaviVrednosti is True and a reset has already happened.
        ' For example, with OstaviVrednosti True the first call empties bStavki and later calls
        ' leave it as it is.
        If bOstaviVrednosti = False OrElse Not bEdnasResetiran Then
            bEdnasResetiran = True
            ReDim bStavki(-1)

        End If
        ' Raised on every reset, whether or not the rows were cleared.
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

#Region "ParamNovIzm"
    ''' <summary>
    ''' The header has nothing of its own to store, so the command gets SP_ZacuvajNisto with no
    ''' parameters, and the rows are written by DodatnoNov and DodatnoIzm.
    ''' </summary>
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

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub

#End Region

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiAvtKont"
            ParamKluc(MojCmd)
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim NevJaz As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim srzPole As String = modPrv.resTek.GetStrRob("pole")
        Dim PoleBukv As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' Only the first missing code is reported. If both are empty, the message names the field
        ' from resource "p-gr_orged".
        If bSifGrOrg = "" Then
            PoleBukv = modPrv.resTek.GetStrRob("p-gr_orged")
        ElseIf bSifGrDok = "" Then
            PoleBukv = modPrv.resTek.GetStrRob("m-grdok")
        End If

        If Not PoleBukv = "" Then
            NasaGreska.Poraka = NevJaz + srzPole + PoleBukv
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim I As Integer = -1

        Try
            ' The key codes are read only when DaliSifra is True. Any read error is shown in a
            ' message box and swallowed, so the key can be left partly filled.
            If DaliSifra Then
                bSifGrOrg = Convert.ToString(sqlRead("Sif_GrOrg"))
                bSifGrDok = Convert.ToString(sqlRead("Sif_GrDok"))
                bSifGrOrgPr = Konv.ObjVoStr(sqlRead("Sif_GrOrg_Prima"))
            End If

        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try


    End Sub


    ''' <summary>
    ''' Reads every row for the object's own key (through ParamKluc, not the values stored by the
    ''' Podigni overload) into bStavki, growing the array in steps of 100.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)


        Dim MojCmd As New SqlClient.SqlCommand
        Dim I As Integer = -1
        Dim Cnt As Integer = 100

        ' Starts with 101 slots, indexes 0 to 100.
        ReDim bStavki(Cnt)

        With MojCmd

            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniAvtKont"

            ParamKluc(MojCmd)

            '1481, без ова одредено да работи како старото
            If TekParam.AvtKontPoRbr = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", "D"))
            End If
        End With

        Dim sqlRead As SqlClient.SqlDataReader = MojCmd.ExecuteReader()

        While sqlRead.Read()
            I = I + 1
            ' Example: with 150 rows, the 102nd row makes I = 101 > 100, so the array grows to
            ' 0..200, and the final ReDim trims it to 0..149.
            If I > Cnt Then
                Cnt = Cnt + 100
                ReDim Preserve bStavki(Cnt)
            End If
            With bStavki(I)
                .SifNal = Konv.ObjVoStr(sqlRead("Sifra_nal"))
                .Kto = Convert.ToString(sqlRead("Kto_Anal"))
                .ImeKto = Convert.ToString(sqlRead("ImeAnal"))
                .DP = Convert.ToString(sqlRead("DP"))
                .Kumul = Convert.ToString(sqlRead("Kumul"))
                .FillRazl = Convert.ToString(sqlRead("FillRazl"))
                .POsn = Konv.ObjVoDec(sqlRead("POsn"))
                .KojIznos = Convert.ToString(sqlRead("KojIznos"))
                .PlusMinus = Konv.ObjVoStr(sqlRead("Plus_Minus"))
                .OrgEd_OdPrima = Konv.ObjVoStr(sqlRead("OrgEd_OdPrima"))
                .Kto_OdDok = Konv.ObjVoStr(sqlRead("Kto_OdDok"))
                .Knizi_VoOE = Konv.ObjVoStr(sqlRead("Knizi_VoOE"))
                .Po_Art_Kto = Konv.ObjVoStr(sqlRead("Po_Art_Kto"))
                .DaliDev = Konv.ObjVoStr(sqlRead("DaliDev"))
                .DaliKupuv = Konv.ObjVoStr(sqlRead("DaliKupuv"))
                .DaliOrg = Konv.ObjVoStr(sqlRead("DaliOrg"))
                .DetalDiv = Konv.ObjVoStr(sqlRead("DetalDiv"))
                .SoTrosok = Konv.ObjVoStr(sqlRead("SoTrosok"))
                .Rbr = Konv.ObjVoInt(sqlRead("Rbr"))
            End With
        End While
        ReDim Preserve bStavki(I)
        sqlRead.Close()
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniAvtKont"

            ' True loads by the object's current key; False uses the pSif values stored by the
            ' Podigni overload.
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim I As Integer

        With MojCmd
            ' Each row calls ParamKluc again, which clears the parameters, so every
            ' ExecuteNonQuery sends only the key plus that row's values. Rows with an empty Kto
            ' are skipped.
            For I = 0 To UBound(bStavki)
                If Not bStavki(I).Kto = "" Then

                    .CommandText = "SP_ZacuvajAvtKont"

                    ParamKluc(MojCmd)

                    ' An empty SifNal is sent as NULL; otherwise the string must parse as an
                    ' Int32, e.g. "12" becomes 12. ImeKto, DaliDev, DaliKupuv, DaliOrg, DetalDiv
                    ' and SoTrosok are loaded but not sent.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", If(bStavki(I).SifNal = "", CObj(DBNull.Value), CObj(Convert.ToInt32(bStavki(I).SifNal)))))
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", bStavki(I).Kto))
                    .Parameters.Add(New SqlClient.SqlParameter("@DP", bStavki(I).DP))
                    .Parameters.Add(New SqlClient.SqlParameter("@Kumul", bStavki(I).Kumul))

                    .Parameters.Add(New SqlClient.SqlParameter("@FillRazl", bStavki(I).FillRazl))

                    .Parameters.Add(New SqlClient.SqlParameter("@POsn", bStavki(I).POsn))
                    .Parameters.Add(New SqlClient.SqlParameter("@KojIznos", bStavki(I).KojIznos))
                    .Parameters.Add(New SqlClient.SqlParameter("@Plus_Minus", bStavki(I).PlusMinus))

                    .Parameters.Add(New SqlClient.SqlParameter("@OrgEd_OdPrima", bStavki(I).OrgEd_OdPrima))
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto_OdDok", bStavki(I).Kto_OdDok))
                    ' An empty Knizi_VoOE is sent as NULL instead of an empty string.
                    .Parameters.Add(New SqlClient.SqlParameter("@Knizi_VoOE", IIf(bStavki(I).Knizi_VoOE = "", DBNull.Value, bStavki(I).Knizi_VoOE)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Po_Art_Kto", bStavki(I).Po_Art_Kto))

                    .Parameters.Add(New SqlClient.SqlParameter("@Rbr", bStavki(I).Rbr))

                    .ExecuteNonQuery()
                End If
            Next I
        End With
        Return True
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        ' Replaces the stored rows: first every row under the key is deleted, then the current
        ' bStavki rows are inserted. The delete uses the same key as the inserts, so reversing the
        ' order would delete the rows just inserted.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)

        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        With MojCmd
            .CommandText = "sp_BrisiAvtKont"
            .Parameters.Clear()

            ParamKluc(MojCmd)

            .ExecuteNonQuery()
        End With
        Return True
    End Function


#End Region

    ''' <summary>
    ''' Clears any existing parameters before adding the key, so one command can be reused across
    ''' calls. An empty receiving code is sent as NULL.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", bSifGrOrg))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrDok", bSifGrDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg_Prima", IIf(bSifGrOrgPr = "", DBNull.Value, bSifGrOrgPr)))
        End With
    End Sub
    ''' <summary>
    ''' Appends the values saved by the Podigni overload without clearing the command's parameters,
    ''' and passes pSifGrOrgPr as given.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", pSifGrOrg))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrDok", pSifGrDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg_Prima", pSifGrOrgPr))
        End With
    End Sub
    ''' <summary>
    ''' Only the two required codes count. Sif_GrOrg_Prima may be empty, and GledajBroj is ignored.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifGrOrg = "" Or bSifGrDok = "" Then
            Return False
        End If
        Return True
    End Function

    Private pSifGrOrg As String, pSifGrDok As String, pSifGrOrgPr As String
    ''' <summary>
    ''' Stores the requested key in the p fields before calling the base Podigni with False, which
    ''' makes ParamPodigni use these values instead of the current key.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sif_GrOrg As String, ByVal Sif_GrDok As String, ByVal Sif_GrOrgPr As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifGrOrg = Sif_GrOrg : pSifGrDok = Sif_GrDok : pSifGrOrgPr = Sif_GrOrgPr
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        ' The error filled in by the base Podigni is discarded; only the Boolean result is
        ' returned.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function

    Public Property Sif_GrOrg() As String
        Get
            Return bSifGrOrg
        End Get
        Set(ByVal Value As String)
            ' Each key setter reloads as soon as both required codes are set. For example, setting
            ' Sif_GrOrg while Sif_GrDok is still empty does not load, setting Sif_GrDok then loads
            ' once, and setting Sif_GrOrg_Prima afterwards loads again with the third code.
            bSifGrOrg = Value.Trim
            If KompletenKluc(True) Then
                Call SebePodigni()
            End If
        End Set
    End Property

    Public Property Sif_GrDok() As String
        Get
            Return bSifGrDok
        End Get
        Set(ByVal Value As String)
            bSifGrDok = Value.Trim
            If KompletenKluc(True) Then
                Call SebePodigni()
            End If
        End Set
    End Property

    Public Property Sif_GrOrg_Prima() As String
        Get
            Return bSifGrOrgPr
        End Get
        Set(ByVal Value As String)
            bSifGrOrgPr = Value.Trim
            If KompletenKluc(True) Then
                Call SebePodigni()
            End If
        End Set
    End Property

    Public Property Stavki() As AvtKont()
        Get
            Return bStavki
        End Get

        Set(ByVal Value As AvtKont())
            ' Nothing is stored as Nothing without marking the object changed.
            If Value Is Nothing Then
                bStavki = Nothing
            Else
                Dim Ubnt As Integer = UBound(Value)
                ' The incoming rows are copied into a new array of the same length before they are
                ' compared.
                Dim ValT(Ubnt) As AvtKont
                Array.Copy(Value, ValT, Ubnt + 1)

                ' A different length resizes bStavki to default elements and marks the object
                ' changed. Every element that then differs by Equals is replaced and marks the
                ' object changed again.
                If bStavki Is Nothing OrElse ValT.Length <> bStavki.Length Then
                    ReDim bStavki(Ubnt)
                    ObrabCepnat(True)
                End If

                Dim I As Integer
                For I = 0 To Ubnt
                    If Not ValT(I).Equals(bStavki(I)) Then
                        bStavki(I) = ValT(I)
                        ObrabCepnat(True)
                    End If
                Next I
            End If
        End Set

    End Property

End Class
