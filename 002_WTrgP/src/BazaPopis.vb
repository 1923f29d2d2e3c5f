' Maps one Popis row, keyed by an OE code and a date, onto private fields and onto the stored
' procedures that insert, change, delete and load it, by overriding hooks of BazaOpstObj.
' KlucReset clears the key fields and DrugoReset clears the rest, while Smesti copies a reader row
' back into those same fields. Setting Sifra_OE or Datum reloads the record through SebePodigni
' once KompletenKluc holds. The other setters call ObrabCepnat(True) only when the trimmed value
' really differs. VoRed checks the OE code, the closed flag and the two codes looked up through
' BazaTipDok, and two shared functions read the newest row's OE code and date straight from the
' Popis table.
Imports System.Data
Imports System.Data.SqlClient

Public Class BazaPopis
    Inherits BazaOpstObj

    '--------- Kluc
    Private bIDPopis As Integer
    ''' <summary>
    ''' Held as text, but converted to Int16 for the delete and load parameters, so it must be
    ''' numeric and in that range when those run; an empty value makes KompletenKluc return False.
    ''' </summary>
    Private bSifOE As String
    Private bDatum As Date

    'Ostanati
    Private bOpis As String
    ''' <summary>
    ''' The flag fields hold one-letter codes: DrugoReset starts bCelosen at "D" and bZatv at "N",
    ''' and VoRed rejects any record whose bZatv is "D".
    ''' </summary>
    Private bCelosen As String
    ''' <summary>
    ''' Codes are kept as text; ParamOpst sends an empty one as DBNull and otherwise converts it
    ''' with Konv.TxtVoInt16, and VoRed looks each one up through BazaTipDok.
    ''' </summary>
    Private bSifDokK As String
    Private bSifDokV As String
    Private bBrDokVis As Integer
    Private bBrDokKus As Integer
    Private bZatv As String
    Private bIzmenet As String
    ''' <summary>
    ''' Filled only from the ImeDok column in Smesti, never sent in any parameter, and passed to
    ''' listeners through DodeliOdObj.
    ''' </summary>
    Private bImeTipDok As String 'se zema samo pri vcituvanje, inaku ne se koristi

    ''' <summary>
    ''' ParamOpst sends an empty value as DBNull; Smesti reads it back through Konv.ObjVoStr.
    ''' </summary>
    Private bSifra_Kup As String   'Nema kupuvac 

#Region " Dolu Override "


    Public Overrides Function InternoIme() As String
        Return "Popis"
    End Function

    ''' <summary>
    ''' Leaves ID 0, an empty OE code and today's date, so KompletenKluc stays False until an OE
    ''' code is assigned.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bIDPopis = 0
        bSifOE = ""
        bDatum = Today
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
        bIDPopis = ID
    End Sub

    ''' <summary>
    ''' Restores every non-key field to its default, then raises DodeliOdObj with the now empty
    ''' bImeTipDok.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bOpis = ""
        bCelosen = "D"
        bSifDokK = "991"
        bSifDokV = "992"
        bBrDokVis = 0
        bBrDokKus = 0
        bZatv = "N"
        bIzmenet = ""
        bImeTipDok = ""
        bSifra_Kup = ""
        RaiseEvent DodeliOdObj(bImeTipDok)
    End Sub

    ''' <summary>
    ''' Reports the current bImeTipDok through DodeliOdObj.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj(bImeTipDok)
    End Sub

    ''' <summary>
    ''' Insert and update get identical parameters from ParamOpst and differ only in the procedure
    ''' name.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajPopis"
            ParamOpst(MojCmd)
            'nema nov kluc
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniPopis"
            ParamOpst(MojCmd)
            'nema kluc
        End With
    End Sub

    ''' <summary>
    ''' Clears earlier parameters first, so a reused command carries only this set. For example,
    ''' bSifDokK "991" goes out as Int16 991, while "" goes out as NULL.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToString(bSifOE)))
            .Parameters.Add(New SqlParameter("@Datum", bDatum))
            .Parameters.Add(New SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlParameter("@Celosen", bCelosen))
            .Parameters.Add(New SqlParameter("@Zatvoren", bZatv))
            .Parameters.Add(New SqlParameter("@Izmenet", bIzmenet))
            .Parameters.Add(New SqlParameter("@Sifra_dokK", IIf(bSifDokK = "", DBNull.Value, Konv.TxtVoInt16(bSifDokK))))
            .Parameters.Add(New SqlParameter("@Sifra_dokV", IIf(bSifDokV = "", DBNull.Value, Konv.TxtVoInt16(bSifDokV))))
            ' The k count comes from bBrDokKus and the v count from bBrDokVis; both are sent even
            ' when zero.
            .Parameters.Add(New SqlParameter("@Broj_dok_k", bBrDokKus))
            .Parameters.Add(New SqlParameter("@Broj_dok_v", bBrDokVis))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(bSifra_Kup = "", DBNull.Value, bSifra_Kup)))
        End With
    End Sub

    ''' <summary>
    ''' Deletion identifies the row only by the OE code (as Int16) and the date. Convert.ToInt16
    ''' throws if the OE code is empty or not numeric.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiPopis"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(bSifOE)))
            .Parameters.Add(New SqlParameter("@Datum", bDatum))
        End With
    End Sub

    ''' <summary>
    ''' Stops at the first failing check and returns False with NasaGreska.Poraka set. The order is:
    ''' undefined state, missing OE code, closed record, the K code, then the V code. It returns
    ''' True only when all of them pass.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim MayGreska As String
        ' Message pieces come from resTek by key; a missing field is reported as Nevneseno
        ' followed by Greskapole and the field's own text.
        Dim Nevneseno As String = resTek.GetStrRob("nevneseno")
        Dim Greskapole As String = resTek.GetStrRob("pole")
        Dim strGreska As String = ""
        Dim objTD As BazaTipDok
        Dim poraka As Greski


        MayGreska = ""
        If eSostojba = SostDataObj.Nedefiniran Then 'ne treba ova da se slucuva 
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifOE = "" Then
            strGreska = resTek.GetStrRob("p-OE")
        End If

        MayGreska = strGreska
        If MayGreska <> "" Then
            NasaGreska.Poraka = Nevneseno & Greskapole & strGreska
            Return False
        End If


        ' A closed record is refused before any lookup of the two codes.
        If bZatv = "D" Then
            NasaGreska.Poraka = resTek.GetStrRob("zatvpopis") 'Gledaj im na vistinskata sostojba, a ne na ova
            Return False
        End If

        ' One BazaTipDok instance serves both lookups, and Odnovo is called on it before the
        ' second one.
        objTD = New BazaTipDok


        If bSifDokK <> "" Then
            If objTD.Podigni(bSifDokK, PodigniOpcii.Postoecki, poraka) = False Then
                NasaGreska.Poraka = resTek.GetStrRob("nepostoi") & " " & resTek.GetStrRob("m-TipDok") & " " & bSifDokK
                Return False
            Else
                ' The K code must not be an "I" type with sign "-" or a "V" type with sign "+";
                ' for example, Vl_Izl "V" with Plus_Minus "+" fails with the trebaneg text.
                If objTD.Vl_Izl = "I" And objTD.Plus_Minus = "-" Then
                    NasaGreska.Poraka = bSifDokK & " " & resTek.GetStrRob("trebapoz")
                    Return False
                End If
                If objTD.Vl_Izl = "V" And objTD.Plus_Minus = "+" Then
                    NasaGreska.Poraka = bSifDokK & " " & resTek.GetStrRob("trebaneg")
                    Return False
                End If
            End If

        End If


        'proveri go TD za visinska normata
        If bSifDokV <> "" Then
            objTD.Odnovo()
            If objTD.Podigni(bSifDokV, PodigniOpcii.Postoecki, poraka) = False Then
                NasaGreska.Poraka = resTek.GetStrRob("nepostoi") & " " & resTek.GetStrRob("m-TipDok") & " " & bSifDokV
                Return False
            Else
                ' The V code follows the mirror rule ("I" with "+" or "V" with "-" fails), so for
                ' each Vl_Izl the allowed sign is the opposite of the one the K code needs.
                If objTD.Vl_Izl = "I" And objTD.Plus_Minus = "+" Then
                    NasaGreska.Poraka = bSifDokV & " " & resTek.GetStrRob("trebaneg")
                    Return False
                End If
                If objTD.Vl_Izl = "V" And objTD.Plus_Minus = "-" Then
                    NasaGreska.Poraka = bSifDokV & " " & resTek.GetStrRob("trebapoz")
                    Return False
                End If
            End If
        End If

        Return True


    End Function


#End Region


    ''' <summary>
    ''' The key columns Sifra_OE and Datum are copied only when DaliSifra is True; otherwise the key
    ''' set before the load is kept.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifOE = Convert.ToString(sqlRead.Item("Sifra_OE"))
                bDatum = Convert.ToDateTime(sqlRead.Item("Datum"))
            End If
            bIDPopis = Convert.ToInt32(sqlRead.Item("IDPopis"))
            bOpis = Convert.ToString(sqlRead.Item("Opis"))
            bCelosen = Convert.ToString(sqlRead.Item("Celosen"))
            bZatv = Convert.ToString(sqlRead.Item("Zatvoren"))
            bIzmenet = Convert.ToString(sqlRead.Item("Izmenet"))
            ' A NULL code column becomes an empty string through Convert.ToString, which ParamOpst
            ' later turns back into DBNull.
            bSifDokK = Convert.ToString(sqlRead.Item("Sifra_dokK"))
            bSifDokV = Convert.ToString(sqlRead.Item("Sifra_dokV"))
            ' Convert.ToInt32 throws on a NULL count column, and the Catch below reports that and
            ' rethrows.
            bBrDokKus = Convert.ToInt32(sqlRead.Item("Broj_dok_k"))
            bBrDokVis = Convert.ToInt32(sqlRead.Item("Broj_dok_v"))
            bImeTipDok = Convert.ToString(sqlRead.Item("ImeDok"))
            bSifra_Kup = Konv.ObjVoStr(sqlRead.Item("Sifra_Kup"))


        Catch ex As Exception
            ' On a read error the fields already read keep their new values and the rest keep
            ' their old ones, so the error is passed on and the load does not count as done.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' With SebePodigni True the load uses the object's own key fields; with False it uses pSifOE
    ''' and pDatum, stored by the public Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPopis"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(bSifOE)))
            .Parameters.Add(New SqlParameter("@Datum", bDatum))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(pSifOE)))
            .Parameters.Add(New SqlParameter("@Datum", pDatum))
        End With
    End Sub


    ''' <summary>
    ''' Only a non-empty OE code is required; the date is never checked, because a Date field always
    ''' holds a value.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifOE = "" Then Return False
        Return True
    End Function


#Region " Prebaruvanja "
    ''' <summary>
    ''' The search key is stored by the public Podigni overload and read by ParamKluc_OdParam, so a
    ''' record can be loaded without assigning the key properties, which would trigger SebePodigni.
    ''' </summary>
    Private pSifOE As String
    Private pDatum As Date

    ''' <summary>
    ''' Stores the key for ParamKluc_OdParam, then calls the inherited Podigni with False, whereas
    ''' SebePodigni passes True.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_OE As String, ByVal Datum As Date, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifOE = Sifra_OE
        pDatum = Datum
        Return Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Reloads by the object's own key with PodigniOpcii.PostoiNepostoi; both setters that call it
    ''' discard its Boolean result.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim Greskava As Greski
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, Greskava)
    End Function

#End Region



    ''' <summary>
    ''' Returns the OE code and date of the row with the highest IDPopis below 9999999, and
    ''' SingleRow limits the reader to that first ordered row. With no matching rows it falls back
    ''' to OE code 1 and today.
    ''' </summary>
    Public Shared Function NajdiPoslPopis(ByVal cnTek As SqlConnection) As ZaglPopis
        Dim readPosl As SqlClient.SqlDataReader
        Dim cmdPosl As New SqlCommand
        Dim strPosl As String
        Dim poslPopis As ZaglPopis

        With cmdPosl
            .Connection = cnTek
            strPosl = "SELECT Sifra_Oe, Datum FROM Popis WHERE IDPopis<9999999 ORDER BY IDPopis Desc"
            .CommandText = strPosl
            .CommandType = CommandType.Text
            readPosl = .ExecuteReader(CommandBehavior.SingleRow)
        End With
        If readPosl.Read Then
            poslPopis.Sifra_OE = Convert.ToInt32(readPosl.Item("Sifra_OE"))
            poslPopis.Datum = Convert.ToDateTime(readPosl.Item("Datum"))
        Else
            poslPopis.Sifra_OE = 1
            poslPopis.Datum = Today
        End If
        readPosl.Close()

        Return poslPopis
    End Function

    ''' <summary>
    ''' Performs the same lookup restricted to one OE code passed as a parameter. An empty OrgEd
    ''' skips the query and returns 1 and today, and so does an OE code that has no rows.
    ''' </summary>
    Public Shared Function NajdiPoslPopisZaOrg(ByVal cnTek As SqlConnection, ByVal OrgEd As String) As ZaglPopis
        Dim readPosl As SqlClient.SqlDataReader
        Dim cmdPosl As New SqlCommand
        Dim strPosl As String
        Dim poslPopis As ZaglPopis

        If OrgEd = "" Then
            poslPopis.Sifra_OE = 1
            poslPopis.Datum = Today
            Return poslPopis
        End If

        With cmdPosl
            .Connection = cnTek
            strPosl = "SELECT Sifra_Oe, Datum FROM Popis WHERE IDPopis<9999999 and Sifra_oe=@Sifra_oe ORDER BY IDPopis Desc"
            .CommandText = strPosl
            .CommandType = CommandType.Text
            .Parameters.AddWithValue("@Sifra_oe", OrgEd)
            readPosl = .ExecuteReader(CommandBehavior.SingleRow)
        End With
        If readPosl.Read Then
            poslPopis.Sifra_OE = Convert.ToInt32(readPosl.Item("Sifra_OE"))
            poslPopis.Datum = Convert.ToDateTime(readPosl.Item("Datum"))
        Else
            poslPopis.Sifra_OE = 1
            poslPopis.Datum = Today
        End If
        readPosl.Close()

        Return poslPopis
    End Function


#Region " Properties "

    Public ReadOnly Property IDPopis() As Integer
        Get
            Return bIDPopis
        End Get
    End Property

    ''' <summary>
    ''' Stores the trimmed code and reloads whenever the result is non-empty, even if it is
    ''' unchanged; unlike the non-key setters, it does not call ObrabCepnat.
    ''' </summary>
    Public Property Sifra_OE() As String
        Get
            Return bSifOE
        End Get

        Set(ByVal Value As String)
            bSifOE = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    ''' <summary>
    ''' Each assignment reloads once an OE code is present, so setting Sifra_OE and then Datum
    ''' triggers two loads.
    ''' </summary>
    Public Property Datum() As Date
        Get
            Return bDatum
        End Get

        Set(ByVal Value As Date)
            bDatum = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    ''' <summary>
    ''' Stores trimmed text and calls ObrabCepnat(True) only on a real change, so assigning the same
    ''' text again, even with extra spaces, does nothing.
    ''' </summary>
    Public Property Opis() As String
        Get
            Return bOpis
        End Get

        Set(ByVal Value As String)
            Dim sVre As String
            sVre = Trim(Value)

            If sVre <> bOpis Then
                bOpis = sVre
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Celosen() As String
        Get
            Return bCelosen
        End Get

        Set(ByVal Value As String)
            Dim sVre As String
            sVre = Trim(Value)

            If sVre <> bCelosen Then
                bCelosen = sVre
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Zatvoren() As String
        Get
            Return bZatv
        End Get

        Set(ByVal Value As String)
            Dim sVre As String
            sVre = Trim(Value)
            If sVre <> bZatv Then
                bZatv = sVre
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Izmenet() As String
        Get
            Return bIzmenet
        End Get

        Set(ByVal Value As String)
            Dim sVre As String
            sVre = Trim(Value)
            If sVre <> bIzmenet Then
                bIzmenet = sVre
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_dokK() As String
        Get
            Return bSifDokK
        End Get

        Set(ByVal Value As String)
            Dim sVre As String
            sVre = Trim(Value)
            If sVre <> bSifDokK Then
                bSifDokK = sVre
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_dokV() As String
        Get
            Return bSifDokV
        End Get

        Set(ByVal Value As String)
            Dim sVre As String
            sVre = Trim(Value)
            If sVre <> bSifDokV Then
                bSifDokV = sVre
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Works like the text setters but without trimming: ObrabCepnat(True) runs only when the
    ''' number differs.
    ''' </summary>
    Public Property Broj_dok_k() As Integer
        Get
            Return bBrDokKus
        End Get

        Set(ByVal Value As Integer)
            Dim iVre As Integer
            iVre = Value
            If iVre <> bBrDokKus Then
                bBrDokKus = iVre
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Broj_dok_v() As Integer
        Get
            Return bBrDokVis
        End Get

        Set(ByVal Value As Integer)
            Dim iVre As Integer
            iVre = Value
            If iVre <> bBrDokVis Then
                bBrDokVis = iVre
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get

        Set(ByVal Value As String)
            Dim sVre As String
            sVre = Trim(Value)
            If sVre <> bSifra_Kup Then
                bSifra_Kup = sVre
                ObrabCepnat(True)
            End If
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Raised by DrugoReset and DodatnoRaise, carrying the value of bImeTipDok.
    ''' </summary>
    Public Event DodeliOdObj(ByVal ImeTipDokm As String)

    Public Event SmenetBroj()

End Class
