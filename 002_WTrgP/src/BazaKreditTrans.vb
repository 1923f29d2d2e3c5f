' Maps one credit transaction onto BazaOpstObj: debit (Dolzi), credit (Pobaruva), exchange rate
' and due date. Its key has three parts: unit code, credit number and sequence number. It also
' holds an array of link items (KreditVrskaZatv), loaded and saved through
' BazaTenokKreditVrskaZatv. Setting the unit code or the credit number clears the sequence number
' and makes the object undefined. Setting the sequence number loads the record once all three key
' parts are filled. Insert writes the links after the row, and update deletes and rewrites them.
' Shared helpers create and save a new transaction numbered by sp_NajdiNarednaKreditTrans.
Imports System.Data.SqlClient
Imports WTrgP.Konv

Public Class BazaKreditTrans
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    Public Overrides Function InternoIme() As String
        Return ("KreditTransakc")
    End Function

    ' *** Sekoj objekt treba da go ima
    Protected Overrides Sub KlucReset()
        ' Clears all three key parts. SmestiKluc, with its single integer, sets only the credit
        ' number.
        bBroj_kredit = 0
		bSifOE = ""
		bRbr_KreditTrans = 0
	End Sub

    ' *** Sekoj objekt treba da go ima
    Protected Overrides Sub SmestiKluc(ByVal ID1 As Integer)
        bBroj_kredit = ID1
    End Sub

    Public Overrides Sub DrugoReset()
        ' The due date defaults to today. The link array is made empty rather than Nothing, and
        ' DodatnoNov treats both as having no links.
        bDatum_Dosp = Today
        bDolzi = 0
        bPobaruva = 0
        bKurs = 0
        bacVrskiZatv = New BazaTenokKreditVrskaZatv.KreditVrskaZatv() {}

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Lets callers mark the object changed by hand. The Kurs and StavkiVrska setters do not call
    ''' ObrabCepnat themselves.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        MojCmd.CommandText = "sp_ZacuvajKreditTransakc"
        ParamOpst(MojCmd)
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        MojCmd.CommandText = "sp_IzmeniKreditTransakc"
        ParamOpst(MojCmd)
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' The three key parameters come first, then the values. Insert and update share this
            ' same list.
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlParameter("@Dolzi", bDolzi))
            .Parameters.Add(New SqlParameter("@Pobaruva", bPobaruva))
            .Parameters.Add(New SqlParameter("@Kurs", bKurs))
            .Parameters.Add(New SqlParameter("@Datum_Dosp", bDatum_Dosp))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Deletion needs only the three key parameters.
            .CommandText = "sp_BrisiKreditTransakc_Rbr"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Porack As String
        Dim PorackaMala As String = resTek.GetStrRob("nevneseno")
        Dim Raporka As String = resTek.GetStrRob("pole")
        Porack = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' A transaction is valid when at least one amount is non-zero, and either sign is allowed.
        ' For example, Dolzi -50 with Pobaruva 0 passes.
        If bDolzi = 0 AndAlso bPobaruva = 0 Then
            Porack = resTek.GetStrRob("m-iznos")
        End If

        If Porack <> "" Then
            NasaGreska.Poraka = PorackaMala & Raporka & Porack
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' The key parts are read only when DaliSifra is set. The unit code is stored as
                ' text even though the link routines take it as an integer.
                bSifOE = Convert.ToString(sqlRead("Sifra_oe"))
                bBroj_kredit = Convert.ToInt32(sqlRead("Broj_kredit"))
                bRbr_KreditTrans = ObjVoInt(sqlRead("Rbr_KreditTrans"))
            End If
            bDatum_Dosp = ObjVoDate(sqlRead("Datum_Dosp"))
            bDolzi = ObjVoDec(sqlRead("Dolzi"))
            bPobaruva = ObjVoDec(sqlRead("Pobaruva"))
            bKurs = ObjVoDec(sqlRead("Kurs"))
        Catch ex As Exception
            ' The error is shown but not rethrown, so fields read before the failure keep their
            ' new values and the caller continues.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)

        With MojCmd
            .CommandText = "sp_PodigniKreditTransakc_Rbr"
            .Parameters.Clear()
            ' True uses the object's own key. False uses the pSifOe, pBroj_Kredit and
            ' pRbr_KreditTrans values stored by the public Podigni overload.
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", bSifOE))
            .Parameters.Add(New SqlParameter("@Broj_kredit", bBroj_kredit))
            .Parameters.Add(New SqlParameter("@Rbr_KreditTrans", bRbr_KreditTrans))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", pSifOe))
            .Parameters.Add(New SqlParameter("@Broj_kredit", pBroj_Kredit))
            .Parameters.Add(New SqlParameter("@Rbr_KreditTrans", pRbr_KreditTrans))
        End With
    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim Porack As String
        ' Loads the links belonging to this transaction's key into bacVrskiZatv. The unit code is
        ' converted with TxtVoInt because the link routines take an integer.
        BazaTenokKreditVrskaZatv.PodigniKreditVrskaZatv(cnTek, TxtVoInt(bSifOE), bBroj_kredit, bRbr_KreditTrans, Porack, bacVrskiZatv)
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        ' Nothing or an empty array means there are no links, so True is returned and the save
        ' goes on.
        If bacVrskiZatv Is Nothing OrElse bacVrskiZatv.Length <= 0 Then
            Return True
        End If

        Dim Porack As String
        Dim rVal As Boolean = True
        ' Each link is saved with this transaction's key plus the linked transaction's key, amount
        ' and closing date, all on the same command. The loop stops at the first failure and
        ' returns False.
        For i As Integer = 0 To bacVrskiZatv.Length - 1
            Dim wSifOe As Integer = bacVrskiZatv(i).Sifra_Oe
            Dim wBrojKredit As Integer = bacVrskiZatv(i).Broj_Kredit
            Dim j As Integer = bacVrskiZatv(i).Rbr_KreditTrans
            Dim Iznos As Decimal = bacVrskiZatv(i).Iznos
            Dim Datum_Zatv As Date = bacVrskiZatv(i).Datum_Zatv
            rVal = BazaTenokKreditVrskaZatv.ZacuvajKreditVrskaZatv(MojCmd, TxtVoInt(bSifOE), bBroj_kredit, bRbr_KreditTrans, wSifOe, wBrojKredit, j, Iznos, Datum_Zatv, Porack)
            If Not rVal Then Exit For
        Next
        Return rVal
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        Dim rVal As Boolean
        ' An update replaces all links: the old ones are deleted and the current array is
        ' inserted. The insert is skipped if the delete fails.
        rVal = DodatnoBrisi(MojCmd)
        If rVal Then rVal = DodatnoNov(MojCmd)
        Return rVal
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        Dim Porack As String
        Dim rVal As Boolean
        rVal = BazaTenokKreditVrskaZatv.BrisiKreditVrskaZatv(MojCmd, TxtVoInt(bSifOE), bBroj_kredit, bRbr_KreditTrans, Porack)
        Return rVal
    End Function

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' The unit code must be non-empty and the credit number non-zero. The sequence number
        ' counts only when GledajBroj is set. For example, code "5", credit 10, sequence 0 gives
        ' True for False and False for True.
        If bSifOE = "" OrElse bBroj_kredit = 0 Then Return False
        If GledajBroj AndAlso bRbr_KreditTrans = 0 Then
            Return False
        End If
        Return True
    End Function

    Private pBroj_Kredit As Integer
    Private pSifOe As String
    Private pRbr_KreditTrans As Integer

    ''' <summary>
    ''' The requested key goes into the p-fields, not the object's own key. Loading with False makes
    ''' ParamPodigni send those values.
    ''' </summary>
    Public Overloads Function Podigni(wBroj_kredit As Integer, wSifOe As String, wRbr_KreditTrans As Integer, OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pBroj_Kredit = wBroj_kredit
        pSifOe = wSifOe
        pRbr_KreditTrans = wRbr_KreditTrans
        Return Podigni(False, OpcPostoi, NasaGreska)
    End Function

    Private Function SebePodigni() As Boolean
        Dim i As Boolean
        ' Loads using PostoiNepostoi and no error object. DodeliOdObj is raised whatever the
        ' result.
        i = Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
        RaiseEvent DodeliOdObj()
        Return i
    End Function

    Public Shared Function SledenBroj(ByVal wSifOe As String, ByVal wBrojKredit As Integer, ByVal wcnTek As SqlConnection) As Integer
        ' Returns 0 when the unit code or credit number is missing, and also when the procedure
        ' call fails, since newRb keeps 0 after the message.
        If wSifOe = "" OrElse wBrojKredit = 0 Then
            Return 0
        End If

        Dim MojCmd As New SqlCommand
        Dim newRb As Integer = 0
        Try
            With MojCmd
                .Connection = wcnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiNarednaKreditTrans"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Broj_Kredit", wBrojKredit))
                .Parameters.Add(New SqlParameter("@Rbr", SqlDbType.Int))
                .Parameters("@Rbr").Value = System.DBNull.Value
                .Parameters("@Rbr").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' The output holds the highest sequence number so far, and the next one is that
                ' plus one. For example, an output of 7 gives 8.
                newRb = Konv.ObjVoInt(.Parameters("@Rbr").Value) + 1
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return newRb
    End Function

    ''' <summary>
    ''' A sequence number belongs to one credit, so changing the unit code or credit number clears
    ''' it. SmenetBroj is raised only if the number was non-zero. The state always becomes
    ''' Nedefiniran, followed by MojRaise.
    ''' </summary>
    Private Sub SrediBroj()
        If bRbr_KreditTrans <> 0 Then
            bRbr_KreditTrans = 0
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub

    Public Property Broj_kredit() As Integer
        Get
            Return bBroj_kredit
        End Get
        Set(ByVal Value As Integer)
            bBroj_kredit = Value
            SrediBroj()
            ' Set Sifra_OE and Broj_kredit before Rbr_KreditTrans, because each of these two
            ' setters clears the sequence number through SrediBroj.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public Property Sifra_OE() As String
        Get
            Return bSifOE
        End Get
        Set(ByVal Value As String)

            bSifOE = Value.Trim()
            SrediBroj()
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public Property Rbr_KreditTrans() As Integer
        Get
            Return bRbr_KreditTrans
        End Get
        Set(ByVal Value As Integer)
            ' No SrediBroj here. The record is loaded as soon as all three key parts are filled.
            bRbr_KreditTrans = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Datum_Dosp() As Date
        Get
            Return bDatum_Dosp
        End Get
        Set(ByVal Value As Date)
            ' Datum_Dosp, Pobaruva and Dolzi mark the object changed only when the value really
            ' differs.
            If Value = bDatum_Dosp Then Return
            bDatum_Dosp = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Pobaruva() As Decimal
        Get
            Return bPobaruva
        End Get
        Set(ByVal Value As Decimal)
            If Value = bPobaruva Then Return
            bPobaruva = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Dolzi() As Decimal
        Get
            Return bDolzi
        End Get
        Set(ByVal Value As Decimal)
            If Value = bDolzi Then Return
            bDolzi = Value
            ObrabCepnat(True)
        End Set
    End Property


    Public Property Kurs() As Decimal
        Get
            Return bKurs
        End Get
        Set(ByVal Value As Decimal)
            If Value = bKurs Then Return
            ' No ObrabCepnat here, so changing only the rate does not mark the object changed.
            ' ForsCepnat can do that.
            bKurs = Value
        End Set
    End Property

    Private bSifOE As String
    Private bBroj_kredit As Integer
    Private bRbr_KreditTrans As Integer
    Private bDolzi As Decimal
    Private bPobaruva As Decimal
    Private bKurs As Decimal
    Private bDatum_Dosp As Date
    Private bacVrskiZatv() As BazaTenokKreditVrskaZatv.KreditVrskaZatv

    Public Property StavkiVrska() As BazaTenokKreditVrskaZatv.KreditVrskaZatv()
        Get
            Return bacVrskiZatv
        End Get
        Set(ByVal Value() As BazaTenokKreditVrskaZatv.KreditVrskaZatv)
            If Value Is Nothing Then
                bacVrskiZatv = Nothing
                Return
            End If

            ' Copies the elements into the object's own array and reallocates it only when the
            ' length differs. Nothing clears the links.
            Dim MaxStavka As Integer = UBound(Value)
            If bacVrskiZatv Is Nothing OrElse Value.Length <> bacVrskiZatv.Length Then
                ReDim bacVrskiZatv(MaxStavka)
            End If
            For i As Integer = 0 To MaxStavka
                bacVrskiZatv(i) = Value(i)
            Next
        End Set
    End Property

#Region "Prasanja na poseb objekt"
    'Downloadirana uplata za kredit. Korisno se pri snimanje na downloadirana uplata
    Public Shared Function CistaUplataZaStavka(ByVal wMojKredit As BazaKredit, ByVal wIznosRata As Decimal, ByVal wDatumRata As Date, ByVal wRbrTrans As Integer, ByVal wDatumUplata As Date) As Boolean
        ' Records a downloaded instalment payment on an existing credit. It creates a new
        ' transaction with the next sequence number and the amount in Pobaruva. It adds one link
        ' that closes transaction wRbrTrans with the same amount and the payment date.
        Dim wTransakc As New BazaKreditTrans
        With wTransakc
            .ForsNov = True
            .Sifra_OE = wMojKredit.Sifra_OE
            .Broj_kredit = wMojKredit.Broj_kredit
            ' Placed after Sifra_OE and Broj_kredit because those setters clear the sequence
            ' number. The number comes from the modPrv.cn connection.
            .Rbr_KreditTrans = SledenBroj(.Sifra_OE, .Broj_kredit, modPrv.cn)
            .Dolzi = 0
            .Pobaruva = wIznosRata
            .Datum_Dosp = wDatumUplata
            .Kurs = wMojKredit.Kurs
            Dim MojeStavki(0) As BazaTenokKreditVrskaZatv.KreditVrskaZatv
            MojeStavki(0).Sifra_Oe = TxtVoInt(wMojKredit.Sifra_OE)
            MojeStavki(0).Broj_Kredit = wMojKredit.Broj_kredit
            MojeStavki(0).Rbr_KreditTrans = wRbrTrans
            MojeStavki(0).Iznos = wIznosRata
            MojeStavki(0).Datum_Zatv = wDatumUplata
            .StavkiVrska = MojeStavki
            Dim wGreska As Greski
            Dim rVal As Boolean
            ' Any error details from Zacuvaj stay in wGreska. Only the Boolean result reaches the
            ' caller.
            rVal = .Zacuvaj(wGreska)
            Return rVal
        End With
    End Function
    Public Shared Function CistoZadolzenieMoze_i_Negativno(ByVal wSifraOe As String, ByVal wBrojKredit As String, ByVal wIznosZadolzenie As Decimal, ByVal wDatumZadolzenie As Date, ByVal wKurs As Decimal) As Boolean
        ' Saves a new charge with the amount in Dolzi and no links. A negative amount is accepted
        ' because VoRed rejects only two zero amounts. The credit number arrives as text and goes
        ' through TxtVoInt.
        Dim wTransakc As New BazaKreditTrans
        With wTransakc
            .ForsNov = True
            .Sifra_OE = wSifraOe
            .Broj_kredit = TxtVoInt(wBrojKredit)
            .Rbr_KreditTrans = SledenBroj(.Sifra_OE, .Broj_kredit, modPrv.cn)
            .Dolzi = wIznosZadolzenie
            .Pobaruva = 0
            .Datum_Dosp = wDatumZadolzenie
            .Kurs = wKurs
            .StavkiVrska = Nothing
            Dim wGreska As Greski
            Dim rVal As Boolean
            rVal = .Zacuvaj(wGreska)
            Return rVal
        End With
    End Function
    Public Shared Function CistaUplataMoze_i_Negativna(ByVal wSifraOe As String, ByVal wBrojKredit As String, ByVal wIznosUplata As Decimal, ByVal wDatumUplata As Date, ByVal wKurs As Decimal) As Boolean
        ' The payment counterpart of the charge helper. The amount goes into Pobaruva with Dolzi
        ' 0, and a negative amount passes VoRed too.
        Dim wTransakc As New BazaKreditTrans
        With wTransakc
            .ForsNov = True
            .Sifra_OE = wSifraOe
            .Broj_kredit = TxtVoInt(wBrojKredit)
            .Rbr_KreditTrans = SledenBroj(.Sifra_OE, .Broj_kredit, modPrv.cn)
            .Dolzi = 0
            .Pobaruva = wIznosUplata
            .Datum_Dosp = wDatumUplata
            .Kurs = wKurs
            .StavkiVrska = Nothing 'bez vrska
            Dim wGreska As Greski
            Dim rVal As Boolean
            rVal = .Zacuvaj(wGreska)
            Return rVal
        End With
    End Function
#End Region

End Class
