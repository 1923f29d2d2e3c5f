''' <summary>
''' Keeps one KartDepoz record keyed by Broj_Depoz, with Sifra_Kup, Sifra_Kor, a date and two
''' amounts, and supplies the BazaOpstObj overrides for reset, validation, loading and command
''' building. Assigning a positive Broj_Depoz reloads the record at once through SebePodigni, while
''' the public Podigni passes the wanted number through pBroj_Depoz instead. The other setters call
''' ObrabCepnat(True) only on a real change. Both load paths raise DodeliOdObj afterwards so
''' subscribers can reread the fields.
''' </summary>
Public Class BazaKartDepoz : Inherits BazaOpstObj

#Region "RaiseEvent"
    ' {Vo omazna sostojba kako database object}
    Event SmenetBroj() 'EVENT za hendlanje za privremen reset na broj 
    Event DodeliOdObj()
#End Region


    Public Overrides Function InternoIme() As String
        Return "KartDepoz"
    End Function
    Protected Overrides Sub KlucReset()
        bBroj_Depoz = 0
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bBroj_Depoz = ObjVoInt(Sifra)
    End Sub
    Public Overrides Sub DrugoReset() 'Ostanati polinja
        bSifra_Kup = ""
        bSifra_Kor = ""
        ' The date resets to today's date with no time part rather than to an empty date.
        bDatum = Today 'Ova treba da e defaultniot datum
        bPrimen_Izn = 0
        bVraten_Izn = 0

    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajKartDepoz"
            ParamOpst(MojCmd)

        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKartDepoz"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        'Dodavanje parametri na command (za ins/upd) - zaedničko
        With MojCmd
            .Parameters.Clear()    'Obvrska

            ' The key is part of both the insert and the update parameters, so the number must be
            ' set before saving.
            ParamKluc(MojCmd)
            ' An empty customer code reaches the database as NULL, while Sifra_Kor is sent as it
            ' stands, empty or not.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(bSifra_Kup = "", DBNull.Value, bSifra_Kup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kor", bSifra_Kor))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", bDatum))
            .Parameters.Add(New SqlClient.SqlParameter("@Primen_Izn", bPrimen_Izn))
            .Parameters.Add(New SqlClient.SqlParameter("@Vraten_Izn", bVraten_Izn))

        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiKartDepoz"
            ' Delete needs only the key parameter.
            ParamKluc(MojCmd)
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim Nevnesen As String, Pole As String, Nedostasuva As String
        Nevnesen = modPrv.resTek.GetStrRob("nevneseno")
        Pole = modPrv.resTek.GetStrRob("pole")

        Nedostasuva = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran" : Return False
        End If

        ' A zero number fails validation; a negative number passes here even though KompletenKluc
        ' treats it as incomplete.
        If bBroj_Depoz = 0 Then Nedostasuva = "Br. depoz."

        If Nedostasuva <> "" Then
            NasaGreska.Poraka = Nevnesen & Pole & Nedostasuva
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            With sqlRead
                ' The number is replaced only when DaliSifra is True.
                If DaliSifra Then bBroj_Depoz = ObjVoInt(.Item("Broj_Depoz"))
                bSifra_Kup = ObjVoStr(.Item("Sifra_Kup")).Trim
                bSifra_Kor = ObjVoStr(.Item("Sifra_Kor")).Trim
                bDatum = ObjVoDate(.Item("Datum"))
                bPrimen_Izn = ObjVoDec(.Item("Primen_Izn"))
                bVraten_Izn = ObjVoDec(.Item("Vraten_Izn"))

            End With
        Catch ex As Exception
            ' Errors are shown and not rethrown, so a partly read row leaves the later fields
            ' unchanged.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKartDepoz"
            .Parameters.Clear()    'Obvrska
            ' True sends the current key; False sends pBroj_Depoz, the number stored by the public
            ' Podigni.
            If SebePodigni Then ParamKluc(MojCmd) Else ParamKluc_OdParam(MojCmd)
        End With
    End Sub
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Depoz", bBroj_Depoz))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Depoz", pBroj_Depoz))
        End With
    End Sub
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Dim Ist As Boolean
        ' GledajBroj is ignored; any number above zero counts as complete, e.g. 5 is complete
        ' while 0 or -3 are not.
        If bBroj_Depoz > 0 Then Ist = True Else Ist = False
        KompletenKluc = Ist
    End Function

    Public Shadows Function Podigni(ByVal Broj_Depoz As Integer, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' Stored before the base call so that ParamKluc_OdParam can send this number as the key
        ' parameter.
        pBroj_Depoz = Broj_Depoz
        Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)
        ' Raised whether the load succeeded or not.
        RaiseEvent DodeliOdObj()

    End Function

    Private Function SebePodigni() As Boolean
        Dim MoeGreska As Greski
        ' The error detail in MoeGreska is discarded; only the Boolean result is returned.
        SebePodigni = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, MoeGreska)
        RaiseEvent DodeliOdObj()
    End Function

#Region "Vrateni proretceni dodadeni 5.7.07"
    Public Property Broj_Depoz() As Integer
        Get
            Broj_Depoz = bBroj_Depoz
        End Get
        Set(ByVal Value As Integer)
            ' Assigned with no change check and without ObrabCepnat, and any positive value
            ' triggers SebePodigni, e.g. setting 12 requests record 12 even when 12 is already
            ' held.
            bBroj_Depoz = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Sifra_Kup() As String
        Get
            Sifra_Kup = bSifra_Kup
        End Get
        Set(ByVal Value As String)
            ' No trimming here, while Smesti trims loaded codes, so assigning " K1" over a loaded
            ' "K1" counts as a change.
            If Value <> bSifra_Kup Then
                bSifra_Kup = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Kor() As String
        Get
            Sifra_Kor = bSifra_Kor
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Kor Then
                bSifra_Kor = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum() As Date
        Get
            Datum = bDatum
        End Get
        Set(ByVal Value As Date)
            ' The comparison includes the time of day, so the same date with another time marks a
            ' change.
            If Value <> bDatum Then
                bDatum = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Primen_Izn() As Decimal
        Get
            Primen_Izn = bPrimen_Izn
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bPrimen_Izn Then
                bPrimen_Izn = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Vraten_Izn() As Decimal
        Get
            Vraten_Izn = bVraten_Izn
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bVraten_Izn Then
                bVraten_Izn = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region

#Region "Privatni"
    Private bBroj_Depoz As Integer
    Private pBroj_Depoz As Integer
    Private bSifra_Kup As String
    Private bSifra_Kor As String
    Private bDatum As DateTime
    Private bPrimen_Izn As Decimal
    Private bVraten_Izn As Decimal

#End Region

End Class
