' Holds one record keyed by a type code and a start date, with an end date, Sifra_OE, two more
' text fields and an array of article lines, and maps it to stored procedures. Setting either key
' part reloads the record once the type code is non-empty, while the other setters flag a change
' through ObrabCepnat. Loading fills header fields in Smesti and the lines in PodigniDodatno. The
' header save commands carry no parameters, while DodatnoNov writes one call per article line and
' DodatnoIzm deletes the key's lines before writing them again.
Option Strict Off
Option Explicit On

Public Class BazaPerCenCeni
    Inherits BazaOpstObj

    Event SmenetBroj()
    Event DodeliOdObj()

    '======== INTERNI PROMENLIVI =============

    Private bSifra_TipC As String

    Private bSifOE As String 'Potrebno zatoa sto ne postojat Clan Datarow za
    'objekti od tip Combo.SelectedValue

    Private bDatum_Od As Date
    Private bDatum_Do As Date
    Private bSifra_OE As String
    Private bZaokr_ZC As String
    Private bDanCeni As String

    ''' <summary>
    ''' Article lines, sized to exactly the number of lines (upper bound -1 when empty), because
    ''' DodatnoNov and the StavkiPerCenCeni setter loop up to UBound.
    ''' </summary>
    Private bStavkiArt() As StavkiCeni

    'Za Podigni
    Private pSifra_TipC As String
    ''' <summary>
    ''' Key given to the public Podigni overload; ParamKluc_OdParam sends these instead of the
    ''' current key, so a record can be looked up without overwriting bSifra_TipC and bDatum_Od.
    ''' </summary>
    Private pDatum_Od As Date


    Private bCenaGrupaPredl As String = ""
    Private OsnOrgEdC As Integer


    Public Sub New()

        ' Read once per instance and passed as @Osn_OrgEd on every line load.
        OsnOrgEdC = TekParam.ZemiInt("tx_org_osn_prodc")

    End Sub


    Public Overrides Function InternoIme() As String

        InternoIme = "PerCenCeni"

    End Function


    Protected Overrides Sub KlucReset()

        ' An empty type code makes KompletenKluc return False, so a reset object never counts as
        ' having a full key.
        bSifra_TipC = ""
        bDatum_Od = Today

    End Sub


    Protected Overrides Sub SmestiKluc(ByVal ID As String)

        bSifra_TipC = ID

    End Sub

    Public Overrides Sub DrugoReset()

        ' End date defaults to today, matching the start date from KlucReset, so a fresh record
        ' passes the date check in VoRed because equal dates are allowed.
        bDatum_Do = Today
        bSifra_OE = ""
        bZaokr_ZC = ""
        bDanCeni = ""
        ReDim bStavkiArt(-1)
        RaiseEvent DodeliOdObj()

    End Sub


    Protected Overrides Sub DodatnoRaise()

        RaiseEvent DodeliOdObj()

    End Sub

    ''' <summary>
    ''' Flags a change without altering any field, through the same ObrabCepnat(True) call the
    ''' setters use.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub


    '======== PARAMETRI =========


    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            ' New and changed records both point at SP_ZacuvajNisto with an empty parameter list;
            ' the article rows are written in DodatnoNov.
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

            ' Deletion is keyed by type code and start date alone, the same two parameters
            ' DodatnoBrisi sends.
            .CommandText = "sp_BrisiPerCenCeni"
            .Parameters.Clear()

            ParamKluc(MojCmd)

        End With

    End Sub

    '======== VOGLAV EKRAN =======

    'Return False-OTKAZI, True-nastavi
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, _
                                    ByVal cnTek As SqlClient.SqlConnection) As Boolean

        ' A missing type code yields the message built from the 'nevneseno', 'pole' and
        ' 'm-tippercen' resource strings, joined in that order.
        Dim NevnesenoC As String = resTek.GetStrRob("nevneseno")
        Dim ImamePoleC As String = resTek.GetStrRob("pole")
        Dim ImaGreska As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then

            NasaGreska.Poraka = "Nedefiniran"
            Return False

        End If

        If bSifra_TipC = "" Then

            ImaGreska = resTek.GetStrRob("m-tippercen")

        End If

        If ImaGreska <> "" Then

            NasaGreska.Poraka = NevnesenoC + ImamePoleC + ImaGreska
            Return False

        End If

        ' Equal dates pass; a start date one day after the end date fails, and the message shows
        ' the end date, ' < ', then the start date.
        If bDatum_Od > bDatum_Do Then

            NasaGreska.Poraka = bDatum_Do.ToString + " < " + bDatum_Od.ToString + " ?!"
            Return False

        End If


        Return True

    End Function


    '=== OPREME KONTROLI

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, _
                                   ByVal DaliSifra As Boolean)

        Dim prevC As Integer = -1

        Try

            'Kluc
            If DaliSifra Then

                ' Key columns are read only when DaliSifra is True; otherwise the key already held
                ' is kept.
                bSifra_TipC = Convert.ToString(sqlRead.Item("Sifra_TipC"))
                bDatum_Od = Konv.ObjVoDate(sqlRead.Item("Datum_Od"))

            End If

            'Metaparametar
            If sqlRead.Item("Datum_Do") Is System.DBNull.Value Then

                ' A null end date becomes today, so an open-ended record reads as ending today.
                bDatum_Do = Today

            Else

                bDatum_Do = Convert.ToDateTime(sqlRead.Item("Datum_Do"))

            End If


            bSifra_OE = Konv.ObjVoStr(sqlRead.Item("Sifra_OE"))
            bZaokr_ZC = Konv.ObjVoStr(sqlRead.Item("Zaokr_ZC"))
            bDanCeni = Konv.ObjVoStr(sqlRead.Item("DanCeni"))


        Catch Exc As Exception

            ' Errors are shown in a message box instead of reaching the caller; fields assigned
            ' before the error keep their new values.
            MsgBox(Exc.Message + Exc.Source + Exc.GetBaseException.ToString)

        End Try

    End Sub


    '==== OPREME STAVKI

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)

        Dim MojCmd As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader
        Dim prevC As Integer = -1
        Dim prevB As Integer = 100
        ' Starts with 101 slots and grows by 100 whenever the next index passes the bound, then
        ' trims to the row count: 250 rows grow the bound to 200, then 300, and trim to 249; no
        ' rows trim to -1, an empty array.
        ReDim bStavkiArt(prevB)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniPerCenCeni"
            .Parameters.Clear()

            ParamKluc(MojCmd)

            ' These two parameters follow the key, so the procedure receives four parameters in
            ' all.
            .Parameters.Add(New SqlClient.SqlParameter("@Osn_OrgEd", OsnOrgEdC))
            .Parameters.Add(New SqlClient.SqlParameter("@CeniOdCenGrOrg", bCenaGrupaPredl))

        End With

        sqlRead = MojCmd.ExecuteReader

        Try


        While sqlRead.Read

            prevC = prevC + 1

            If prevC > prevB Then

                prevB = prevB + 100
                ReDim Preserve bStavkiArt(prevB)

            End If

            With sqlRead

                Dim prevCX As Integer = prevC

                bStavkiArt(prevCX).Sifra = Convert.ToString(.Item("Sifra_art"))
                bStavkiArt(prevCX).Ime = Convert.ToString(.Item("Imeart"))
                ' Cena is converted directly, while the other amounts go through Konv.ObjVoDec.
                bStavkiArt(prevCX).Iznos = Convert.ToDecimal(.Item("Cena"))
                bStavkiArt(prevCX).StarIzn = Konv.ObjVoDec(.Item("StCena"))
                bStavkiArt(prevCX).CenaR = Konv.ObjVoDec(.Item("Nabavna"))
                bStavkiArt(prevCX).POsn = Konv.ObjVoDec(.Item("ProcOsn"))
                bStavkiArt(prevCX).NovaNabCena = Konv.ObjVoDec(.Item("NabCena"))



            End With

        End While

        ReDim Preserve bStavkiArt(prevC)

        Finally

            ' The reader is closed before the command is disposed, even when a row fails to
            ' convert, so the connection can run later commands.
            sqlRead.Close()
            MojCmd.Dispose()

        End Try

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand,
                                         ByVal SebePodigni As Boolean)


        With MojCmd

            ' The header load uses sp_PodigniPerCenCeni1; a True flag sends the current key, and
            ' False sends the key stored by the public Podigni overload.
            .CommandText = "sp_PodigniPerCenCeni1"
            .Parameters.Clear()

            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If

        End With

    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim iC As Integer

        With MojCmd

            ' The one command is reused for each line with a non-empty code, with its parameters
            ' cleared each time; lines with an empty code are skipped, and with an empty array
            ' UBound is -1, so the loop never runs.
            For iC = 0 To UBound(bStavkiArt)

                If bStavkiArt(iC).Sifra <> "" Then

                    .CommandText = "SP_ZacuvajPerCenCeni"
                    .Parameters.Clear()

                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", bDatum_Do))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bStavkiArt(iC).Sifra))
                    .Parameters.Add(New SqlClient.SqlParameter("@Cena", bStavkiArt(iC).Iznos))
                    ' An empty Sifra_OE is sent as database null.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(bSifra_OE = "", System.DBNull.Value, bSifra_OE)))
                    .Parameters.Add(New SqlClient.SqlParameter("@NabCena", bStavkiArt(iC).NovaNabCena))

                    .ExecuteNonQuery()

                End If


            Next

        End With

        Return True


    End Function


    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        ' Deleting first and then inserting the current array keeps only the current lines; the
        ' reverse order would delete the lines just written.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)

        Return True

    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        With MojCmd

            .CommandText = "sp_BrisiPerCenCeni"
            .Parameters.Clear()
            ParamKluc(MojCmd)

            .ExecuteNonQuery()

        End With


        Return True

    End Function


    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            ' Callers clear the parameter list before this adds the two key parameters.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipC", bSifra_TipC))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", bDatum_Od))

        End With

    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipC", pSifra_TipC))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", pDatum_Od))

        End With

    End Sub

    '========== PROPERTIES ===========


    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean

        ' Only the type code is checked, and GledajBroj is not used.
        If bSifra_TipC = "" Then Return False

        Return True

    End Function


    Public Overloads Function Podigni(ByVal Sifra_TipC As String, _
                            ByVal Datum_Od As Date, _
                            ByVal OpcPostoi As PodigniOpcii, _
                            ByRef NasaGreska As Greski) As Boolean

        ' The requested key goes into the p fields and False is passed to the base Podigni; in
        ' ParamPodigni a False flag selects ParamKluc_OdParam.
        pSifra_TipC = Sifra_TipC
        pDatum_Od = Datum_Od

        Return Podigni(False, OpcPostoi, NasaGreska)


    End Function


    Private Function SebePodigni() As Boolean

        Dim tmpG As Greski

        ' Reloads by the object's own key with PostoiNepostoi; the error result is discarded.
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, tmpG)

    End Function

    '====== KLUC ======

    Public Property Sifra_TipC() As String
        Get
            Return bSifra_TipC
        End Get
        Set(ByVal Value As String)

            bSifra_TipC = Value

            ' A reload runs as soon as the type code is non-empty, so setting Sifra_TipC and then
            ' Datum_Od loads twice.
            If KompletenKluc(True) Then
                SebePodigni()
            End If

        End Set
    End Property

    Public Property Datum_Od() As Date
        Get
            Return bDatum_Od
        End Get
        Set(ByVal Value As Date)

            bDatum_Od = Value

            If KompletenKluc(True) Then
                SebePodigni()
            End If


        End Set
    End Property

    '====== PROMENLIVI ======


    Public Property Datum_Do() As Date
        Get
            Return bDatum_Do
        End Get
        Set(ByVal Value As Date)

            ' Assigning the same date returns early, so no change is flagged.
            If bDatum_Do = Value Then Return

            bDatum_Do = Value

            ObrabCepnat(True)

        End Set
    End Property

    Public Property Sifra_OE() As String
        Get
            Return bSifra_OE
        End Get
        Set(ByVal Value As String)

            ' Compared and stored trimmed, so setting ' 12 ' when the value is '12' counts as no
            ' change.
            If bSifra_OE = Value.Trim Then Return

            bSifra_OE = Value.Trim

            ObrabCepnat(True)

        End Set
    End Property


    'Samo ponudata ja smesti vo svoite interni podatoci, pa kazi mi sto promeni
    Public Property StavkiPerCenCeni() As StavkiCeni()
        Get
            Return bStavkiArt
        End Get
        Set(ByVal Value As StavkiCeni())

            Dim iC, prevB As Integer
            Dim bbStavkiArt() As StavkiCeni

            'Nedostasuvaat elementi vo listata (ne negirani, ne brisani)?
            If Value Is Nothing Then

                ' Nothing empties the lines without flagging a change.
                ReDim bStavkiArt(-1)
                Return
            End If


            'napravi nov prostor, ne koristi
            'ByValue-ot za da ne go menuva originalot

            prevB = UBound(Value)

            ReDim bbStavkiArt(prevB)
            Array.Copy(Value, bbStavkiArt, prevB + 1)

            'Dimenzijata mora da e ista pred davanje upotreba vo
            '     za ciklusot podole

            If bStavkiArt Is Nothing OrElse bbStavkiArt.Length <> bStavkiArt.Length Then

                ' On a length change the array is recreated with default elements, so each
                ' incoming line that differs from a default element is copied in and flags a
                ' change.
                ReDim bStavkiArt(prevB)

            End If

            'Sitevo prepraveno ostava, pa kazi mu ja na kontrolniot Datarow
            For iC = 0 To prevB

                If Not bbStavkiArt(iC).Equals(bStavkiArt(iC)) Then

                    bStavkiArt(iC) = bbStavkiArt(iC)
                    ' ObrabCepnat runs once per differing line, so three changed lines call it
                    ' three times.
                    ObrabCepnat(True)

                End If

            Next

        End Set
    End Property

    Public WriteOnly Property CenaGrupaPredl() As String
        Set(ByVal Value As String)
            ' Takes effect on the next line load, where it is sent as @CeniOdCenGrOrg.
            bCenaGrupaPredl = Value
        End Set
    End Property


    Public Property Zaokr_ZC() As String
        Get
            Return bZaokr_ZC
        End Get
        Set(ByVal Value As String)

            ' An unchanged value returns before ObrabCepnat runs.
            If Value = bZaokr_ZC Then Return

            bZaokr_ZC = Value

            ObrabCepnat(True)

        End Set
    End Property

    Public Property DanCeni() As String
        Get
            Return bDanCeni
        End Get
        Set(ByVal Value As String)

            ' Unlike the other setters, this one flags a change even when the value is the same.
            bDanCeni = Value

            ObrabCepnat(True)

        End Set
    End Property


End Class
