Public Class BazaGrAnal
    Inherits BazaOpstObj
    Public Event DodeliOdObj()
    Private bKto_GrAn As String
    Private bImeGrAn As String
    Private bImeGrAn2 As String
    Private bSImeGrAn As String
    Private bSImeGrAn2 As String
    Private bKto_Klas As String
    '================================== DRUGI INTERFEJSNI ==========================

    Public Overrides Function InternoIme() As String
        Return "GrAnal"
    End Function

    Protected Overrides Sub KlucReset()
        bKto_GrAn = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bKto_GrAn = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        bImeGrAn = ""
        bImeGrAn2 = ""
        bSImeGrAn = ""
        bSImeGrAn2 = ""
        bKto_Klas = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    '================================= SQL ========================================

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajGrAnal"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniGrAnal"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Kto_GrAn", bKto_GrAn))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeGrAn", bImeGrAn))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeGrAn2", bImeGrAn2))
            .Parameters.Add(New SqlClient.SqlParameter("@SImeGrAn", bSImeGrAn))
            .Parameters.Add(New SqlClient.SqlParameter("@SImeGrAn2", bSImeGrAn2))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bKto_GrAn))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "GRANAL"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim PoraPopolnete As String, PreNaslov As String
        Dim CepPoraka As String
        PreNaslov = resTek.GetStrRob("nevneseno")
        PoraPopolnete = resTek.GetStrRob("pole")
        CepPoraka = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bImeGrAn = "" Then CepPoraka = resTek.GetStrRob("Ime")
        If CepPoraka <> "" Then
            NasaGreska.Poraka = PreNaslov & PoraPopolnete & CepPoraka
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            If DaliSifra Then bKto_GrAn = System.Convert.ToString(sqlRead("Kto_GrAn")).Trim()
            bImeGrAn = System.Convert.ToString(sqlRead("ImeGrAn")).Trim()
            bImeGrAn2 = Konv.ObjVoStr(sqlRead("ImeGrAn2")).Trim()
            bSImeGrAn = Konv.ObjVoStr(sqlRead("SImeGrAn")).Trim()
            bSImeGrAn2 = Konv.ObjVoStr(sqlRead("SImeGrAn2")).Trim()
            bKto_Klas = Konv.ObjVoStr(sqlRead("Kto_GrAn")).Trim()
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException().ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_GrAn As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"

            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_GrAn))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "GrAnal"))
        End With
    End Sub

    '================================ INTERFEJS I PODATOCI =============================

    Public ReadOnly Property Kto_GrAn() As String
        Get
            Return bKto_GrAn
        End Get
    End Property
    Public Property ImeGrAn() As String
        Get
            Return bImeGrAn
        End Get
        Set(ByVal Value As String)
            Dim pIme As String
            pIme = Trim(Value)
            If pIme <> bImeGrAn Then
                bImeGrAn = pIme
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ImeGrAn2() As String
        Get
            Return bImeGrAn2
        End Get
        Set(ByVal Value As String)
            Dim pIme As String
            pIme = Trim(Value)
            If pIme <> bImeGrAn2 Then
                bImeGrAn2 = pIme
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SImeGrAn() As String
        Get
            Return bSImeGrAn
        End Get
        Set(ByVal Value As String)
            Dim pIme As String
            pIme = Trim(Value)
            If pIme <> bSImeGrAn Then
                bSImeGrAn = pIme
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SImeGrAn2() As String
        Get
            Return bSImeGrAn2
        End Get
        Set(ByVal Value As String)
            Dim pIme As String
            pIme = Trim(Value)
            If pIme <> bSImeGrAn2 Then
                bSImeGrAn2 = pIme
                ObrabCepnat(True)
            End If
        End Set
    End Property
    'samo za citanje
    Public ReadOnly Property Kto_Klas() As String
        Get
            Return bKto_Klas
        End Get
    End Property
End Class

Public Class BazaGrad
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    Private bSifra_Grad As Integer
    Private bImeGrad As String
    Private bOddalecenost As Decimal
    Private bBrZiteli As Integer
    '================================== DRUGI INTERFEJSNI ==========================
    Public Overrides Function InternoIme() As String
        Return "Grad"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Grad = 0
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Grad = System.Convert.ToInt32(Sifra)
    End Sub
    'ova e pretpazlivost zosto ne moze da se razluci kade da odi da prakja Sifra kako String ili Int32
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_Grad = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bImeGrad = ""
        bOddalecenost = 0
        bBrZiteli = 0
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    '================================= SQL ========================================

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajGrad"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniGrad"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Grad", bSifra_Grad))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeGrad", bImeGrad))
            .Parameters.Add(New SqlClient.SqlParameter("@Oddalecenost", bOddalecenost))
            .Parameters.Add(New SqlClient.SqlParameter("@BrZiteli", bBrZiteli))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra_Grad))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Grad"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim PoraPopolnete As String, PreNaslov As String
        Dim CepPoraka As String
        PreNaslov = resTek.GetStrRob("nevneseno")
        PoraPopolnete = resTek.GetStrRob("pole")
        CepPoraka = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bImeGrad = "" Then CepPoraka = resTek.GetStrRob("ImeGrad")
        If CepPoraka <> "" Then
            NasaGreska.Poraka = PreNaslov & PoraPopolnete & CepPoraka
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSifra_Grad = System.Convert.ToInt32(sqlRead("Sifra_Grad"))
            bImeGrad = System.Convert.ToString(sqlRead("ImeGrad")).Trim()
            bOddalecenost = Konv.ObjVoDec(sqlRead("Oddalecenost"))
            bBrZiteli = Konv.ObjVoInt(sqlRead("BrZiteli"))
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException().ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_Grad As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"

            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Grad))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Grad"))
        End With
    End Sub

    '================================ INTERFEJS I PODATOCI =============================

    Public ReadOnly Property Sifra_Grad() As Integer
        Get
            Return bSifra_Grad
        End Get
    End Property
    Public Property ImeGrad() As String
        Get
            Return bImeGrad
        End Get
        Set(ByVal Value As String)
            Dim pIme As String
            pIme = Trim(Value)
            If pIme <> bImeGrad Then
                bImeGrad = pIme
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Oddalecenost() As Decimal
        Get
            Return bOddalecenost
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bOddalecenost Then
                bOddalecenost = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property BrZiteli() As Integer
        Get
            Return bBrZiteli
        End Get
        Set(ByVal Value As Integer)
            If Value <> bBrZiteli Then
                bBrZiteli = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

End Class

Public Class BazaGotSurOrg
    Inherits BazaOpstObj
    Public Event SmenetBroj()
    Public Event DodeliOdObj()

    Private bSifOEGot As String
    Private bStavki() As StOeSur
    Private pSifOEGot As String
    Public Structure StOeSur
        Public Sifra_OE As String
        'mislam deka ova ne ni treba, zoso ne sme go promenile
        Public ImeOrg As String
        Public Reden As Integer
    End Structure
    '================================== DRUGI INTERFEJSNI ==========================
    Public Overrides Function InternoIme() As String
        Return "GotovSurovOrg"
    End Function

    Protected Overrides Sub KlucReset()
        bSifOEGot = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifOEGot = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub
    '================================= SQL ========================================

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

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiGotSurOrg"
            ParamKluc(MojCmd)
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim PoraPopolnete As String, PreNaslov As String
        Dim CepPoraka As String
        PreNaslov = resTek.GetStrRob("nevneseno")
        PoraPopolnete = resTek.GetStrRob("pole")
        CepPoraka = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bSifOEGot = "" Then CepPoraka = resTek.GetStrRob("m-oe")
        If CepPoraka <> "" Then
            NasaGreska.Poraka = PreNaslov & PoraPopolnete & CepPoraka
            Return False
        End If
        If bStavki IsNot Nothing Then
            Dim i1 As Integer, i2 As Integer
            For i1 = 0 To UBound(bStavki)
                For i2 = i1 + 1 To UBound(bStavki)
                    If bStavki(i1).Reden = bStavki(i2).Reden Then
                        NasaGreska.Poraka = resTek.GetStrRob("gr-istirbr")
                        Return False
                    End If
                Next
            Next
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim i1 As Integer = -1
        Try
            If DaliSifra Then bSifOEGot = System.Convert.ToString(sqlRead("Sifra_OE_Got"))
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException().ToString)
        End Try
    End Sub
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim DrugiCMd As New SqlClient.SqlCommand
        Dim MojRead As SqlClient.SqlDataReader
        Dim Lufer1 As Integer
        Dim LuferIzn As Integer = -1
        Dim Limit As Integer = 20
        ReDim bStavki(Limit)
        With DrugiCMd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniGotSurOrg"
            ParamKluc(DrugiCMd)
        End With
        MojRead = DrugiCMd.ExecuteReader()
        Do While MojRead.Read
            LuferIzn = LuferIzn + 1
            If LuferIzn > Limit Then
                Limit = Limit + 100
                ReDim Preserve bStavki(Limit)
            End If
            With bStavki(LuferIzn)
                Lufer1 = LuferIzn
                bStavki(Lufer1).Sifra_OE = System.Convert.ToString(MojRead("Sifra_OE_Sur"))
                bStavki(Lufer1).ImeOrg = System.Convert.ToString(MojRead("ImeOrg"))
                bStavki(Lufer1).Reden = System.Convert.ToInt32(MojRead("Reden"))
            End With
        Loop
        MojRead.Close()
        ReDim Preserve bStavki(LuferIzn)
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        'dodatokot se veke e podignat
        With MojCmd
            .CommandText = "sp_PodigniGotSurOrg"
            ParamKluc(MojCmd)
        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim iStavki As Integer
        With MojCmd
            For iStavki = 0 To UBound(bStavki)
                If bStavki(iStavki).Sifra_OE <> "" Then
                    .CommandText = "SP_ZacuvajGotSurOrg"
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Sur", bStavki(iStavki).Sifra_OE))
                    .Parameters.Add(New SqlClient.SqlParameter("@Reden", bStavki(iStavki).Reden))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiGotSurOrg"
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Got", bSifOEGot))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Got", pSifOEGot))
        End With
    End Sub
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifOEGot = "" Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Overloads Function Podigni(ByRef Sifra_OE_Got As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifOEGot = Sifra_OE_Got
        Return Podigni(False, OpcPostoi, NasaGreska)
    End Function
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function
    '================================ INTERFEJS I PODATOCI =============================

    Public Property Sifra_OE_Got() As String
        Get
            Return bSifOEGot
        End Get
        Set(ByVal Value As String)
            bSifOEGot = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public Property Stavki() As StOeSur()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As StOeSur())
            If Value Is Nothing Then
                bStavki = Nothing
                Exit Property
            End If
            Dim i2 As Integer
            Dim LimOd As Integer = UBound(Value)
            Dim pShing(LimOd) As StOeSur
            Array.Copy(Value, pShing, LimOd + 1)
            If bStavki Is Nothing OrElse pShing.Length <> bStavki.Length Then
                ReDim bStavki(LimOd)
            End If
            For i2 = 0 To LimOd
                If Not pShing(i2).Equals(bStavki(i2)) Then
                    bStavki(i2) = pShing(i2)
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

End Class
