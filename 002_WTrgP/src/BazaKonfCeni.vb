''' <summary>
''' Holds one price-configuration record whose key is made of three codes: Sifra_Dok, Sifra_Oe and
''' Sifra_Prim. Its Overrides give BazaOpstObj the stored-procedure names and SqlCommand parameters
''' for insert, update, delete and load, and Smesti maps a reader row back into the b-fields.
''' Setting any key property reloads the record as soon as KompletenKluc is satisfied. Setting a
''' data property to a different value calls ObrabCepnat(True). The public Podigni overload loads by
''' a key held in the separate p-fields, leaving the current key fields untouched while the command
''' is built.
''' </summary>
Public Class BazaKonfCeni
    Inherits BazaOpstObj

    ''' <summary>
    ''' DodeliOdObj is raised after every load through either Podigni path and from DodatnoRaise, so
    ''' listeners can re-read the properties.
    ''' </summary>
    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    Public Overrides Function InternoIme() As String
        Return "KonfCeni"
    End Function

    '- - - - - - -  Vrednosti od sql - - - - - - - - - -  -  -  - -  -  -  -  -  - '
    Private bSifra_Dok As String
    Private bSifra_Oe As String
    Private bSifra_Prim As String

    Private bDaliMoze As String
    Private bKojaCena As String
    Private bKojaCenaM As String
    Private bVleziCena As String
    Private bVleziCenaM As String

    ''' <summary>
    ''' Key passed to the public Podigni overload, read by ParamKluc_OdParam instead of the b-key
    ''' when loading by parameter.
    ''' </summary>
    Private pSifra_Dok As String
    Private pSifra_Oe As String
    Private pSifra_Prim As String

    '-  Procedure so opsta namena  -  -  -  -  -  -  -  -  -  -  -  -  -  -  -  - '
    'Funkcija koja vrakja na kluc poleto prazen string
    Protected Overrides Sub KlucReset()
        bSifra_Dok = ""
        bSifra_Oe = ""
        bSifra_Prim = ""
    End Sub

    'Funkcija koja vrakja na site drugi poleta prazen string
    Public Overrides Sub DrugoReset()
        ' DaliMoze resets to "D" rather than "", so a reset record saved without setting it sends
        ' "D".
        bDaliMoze = "D"
        bKojaCena = ""
        bKojaCenaM = ""
        bVleziCena = ""
        bVleziCenaM = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    '-  -  -  Procedura za setiranje na Param.  -  -  -  -  -  -  -  -  -  -  -  - '
    'Parametri pri dodavanje 
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Insert and update build identical parameter lists through ParamOpst and differ only
            ' in the procedure name.
            .CommandText = "SP_ZacuvajKonfCeni"
            ParamOpst(MojCmd)
        End With
    End Sub

    'Parametri pri aziranje 
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKonfCeni"
            ParamOpst(MojCmd)
        End With
    End Sub

    'Parametri pri brisenje 
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiKonfCeni"
            ' Clearing first keeps parameters from an earlier use of the same command from piling
            ' up; delete sends only the three key parameters.
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    'Parametri zaednicki za dodavanje i azuriranje 
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ' Key parameters go in first, followed by the data fields.
            ParamKluc(MojCmd)

            .Parameters.Add(New SqlClient.SqlParameter("@DaliMoze", bDaliMoze))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", bKojaCena))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaCenaM", bKojaCenaM))
            .Parameters.Add(New SqlClient.SqlParameter("@VleziCena", bVleziCena))


            ' VleziCenaM is bound to @VleziCena1, matching the vlezicena1 column Smesti reads it
            ' back from.
            .Parameters.Add(New SqlClient.SqlParameter("@VleziCena1", bVleziCenaM))
        End With
    End Sub

    'Parametri za kluc poleto
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Each key text passes through Konv.TxtVoInt16, so the database receives the codes as
            ' Int16 values.
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_dok", Konv.TxtVoInt16(bSifra_Dok)))
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", Konv.TxtVoInt16(bSifra_Oe)))
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_prim", Konv.TxtVoInt16(bSifra_Prim)))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand) 'Parametri za kluc poleto od parametrite
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_dok", Konv.TxtVoInt16(pSifra_Dok)))
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", Konv.TxtVoInt16(pSifra_Oe)))
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_prim", Konv.TxtVoInt16(pSifra_Prim)))
        End With
    End Sub

    '-  Za azuriranje i dodavanje  -  -  -  -  -  -  -  -  -  -  -  -  -  -  -  - '
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim poraka_nevneseno As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim poraka_pole As String = modPrv.resTek.GetStrRob("pole")
        Dim Odg As String = ""

        ' An object in the Nedefiniran state is rejected with that literal message in NasaGreska.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If


        If Odg <> "" Then
            NasaGreska.Poraka = poraka_nevneseno & poraka_pole & Odg
            Return False
        End If

        Return True
    End Function

    '-  -  Procedura za setiranje na vrednosti od baza = = = = = = = = = = = = = -  '
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' With DaliSifra True the key columns are copied too; with False the current key stays
            ' and only the data columns refresh.
            If DaliSifra = True Then
                bSifra_Dok = Convert.ToString(sqlRead("sifra_dok"))
                ' A stored 0 becomes "", so for example sifra_oe = 0 reads back as an empty
                ' Sifra_Oe and counts as unset in KompletenKluc.
                If bSifra_Dok.Trim = "0" Then
                    bSifra_Dok = ""
                End If

                bSifra_Oe = Convert.ToString(sqlRead("sifra_oe"))
                If bSifra_Oe.Trim = "0" Then
                    bSifra_Oe = ""
                End If

                bSifra_Prim = Convert.ToString(sqlRead("sifra_prim"))
                If bSifra_Prim.Trim = "0" Then
                    bSifra_Prim = ""
                End If
            End If

            bDaliMoze = Konv.ObjVoStr(sqlRead("dalimoze"))
            bKojaCena = Konv.ObjVoStr(sqlRead("kojacena"))
            bKojaCenaM = Konv.ObjVoStr(sqlRead("kojacenam"))
            bVleziCena = Konv.ObjVoStr(sqlRead("vlezicena"))
            bVleziCenaM = Konv.ObjVoStr(sqlRead("vlezicena1"))

        Catch myException As Exception
            ' The error is shown in a message box and not rethrown, so fields assigned before the
            ' failure keep their new values.
            MsgBox(myException.Message + myException.Source + myException.GetBaseException().ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKonfCeni"
            .Parameters.Clear()
            ' True builds the load from the current b-key; False uses the p-fields filled by the
            ' public Podigni overload.
            If SebePodigni = True Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' Returns False only when all three parts are empty; for example Sifra_Dok = "5" with the
        ' other two "" already returns True.
        If bSifra_Dok = "" AndAlso bSifra_Oe = "" AndAlso bSifra_Prim = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Overloads Function Podigni(ByVal Sifra_Dok As String, ByVal Sifra_Oe As String, ByVal Sifra_Prim As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' The key is parked in the p-fields, and the inherited Podigni is called with False so
        ' ParamPodigni reads them; the event fires whatever the result.
        pSifra_Dok = Sifra_Dok
        pSifra_Oe = Sifra_Oe
        pSifra_Prim = Sifra_Prim
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        ' Reloads with the object's own key and the PostoiNepostoi option, then raises
        ' DodeliOdObj.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

#Region " Properties "
    Public Property Sifra_Dok() As String
        Get
            Return bSifra_Dok
        End Get
        Set(ByVal Value As String)
            ' Value is trimmed. Because any non-empty part completes the key, setting the three
            ' codes one after another can trigger a load after each assignment.
            bSifra_Dok = Value.Trim
            If Me.KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Sifra_Oe() As String
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Value As String)
            bSifra_Oe = Value.Trim
            If Me.KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Sifra_Prim() As String
        Get
            Return bSifra_Prim
        End Get
        Set(ByVal Value As String)
            bSifra_Prim = Value.Trim
            If Me.KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property DaliMoze() As String
        Get
            Return bDaliMoze
        End Get
        Set(ByVal Value As String)
            ' Assigning an equal value does nothing; only a real change calls ObrabCepnat(True).
            If Value <> bDaliMoze Then
                bDaliMoze = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property KojaCena() As String
        Get
            Return bKojaCena
        End Get
        Set(ByVal Value As String)
            If Value <> bKojaCena Then
                bKojaCena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property KojaCenaM() As String
        Get
            Return bKojaCenaM
        End Get
        Set(ByVal Value As String)
            If Value <> bKojaCenaM Then
                bKojaCenaM = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VleziCena() As String
        Get
            Return bVleziCena
        End Get
        Set(ByVal Value As String)
            If Value <> bVleziCena Then
                bVleziCena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VleziCenaM() As String
        Get
            Return bVleziCenaM
        End Get
        Set(ByVal Value As String)
            If Value <> bVleziCenaM Then
                bVleziCenaM = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region

End Class
