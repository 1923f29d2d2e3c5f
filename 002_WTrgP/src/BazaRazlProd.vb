' Holds one RazlProd document, keyed by Sifra_oe and a document number, with header fields and an
' array of RazlProdStavki lines that are stored one row per line. The BazaOpstObj Param overrides
' only set a placeholder procedure; the real writes happen in DodatnoNov, DodatnoIzm and
' DodatnoBrisi. Loading reads the lines and the header together in PodigniDodatno, taking the
' header from the first row. Setting Sifra_oe or Broj_dok reloads the document once both keys are
' present, and SledenBroj proposes the next free number.
Option Strict On
Option Explicit On 
Imports System.Data.SqlClient

Public Class BazaRazlProd
    Inherits BazaOpstObj

#Region " Npr podignataVo{Class}"
#Region " Eventi "
    Public Event DodeliOdObj()
    Public Event SmenetBroj()

#End Region

#Region "Strukturi"
    ''' <summary>
    ''' One document line. Loading fills exactly one of StVlez and StIzlez and zeroes the other;
    ''' saving sends StVlez when it is nonzero and StIzlez otherwise.
    ''' </summary>
    Public Structure RazlProdStavki
        Public StSifra_Art As String
        Public StVlez As Decimal
        Public StIzlez As Decimal
        Public StPTar As String
        Public StPOsn As Decimal
        Public StKolic As Decimal
        Public StStaraCena As Decimal
        Public StNovaCena As Decimal
        Public StImeArt As String
        Public StEdMera As String
    End Structure

#End Region

#Region "Belezenja"
    Private bSifra_oe As String
    Private bBroj_dok As String
    Private bSifra_Nal As String
    Private bBroj_Nal As Integer
    Private bDatum_Dok As Date
    ''' <summary>
    ''' Keys given to the public Podigni overload. ParamKluc_OdParam uses these, while ParamKluc
    ''' uses bSifra_oe and bBroj_dok.
    ''' </summary>
    Private pSifra_oe As String
    Private pBroj_dok As String
    Private bVrednSoDanok As String
    Private bRazlProdStavki() As RazlProdStavki

#End Region


    Public Overrides Function InternoIme() As String
        Return "RazlProd"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_oe = ""
        bBroj_dok = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_oe = Sifra
    End Sub

#Region "Specificni"

#Region "DrugoReset"
    Public Overrides Sub DrugoReset()
        bVrednSoDanok = "D"
        bSifra_Nal = ""
        bBroj_Nal = 0
        bDatum_Dok = Today
        ' Leaves an empty array rather than Nothing, so UBound returns -1 and the save loop runs
        ' zero times.
        ReDim bRazlProdStavki(-1)
    End Sub
#End Region

#Region " DodatnoRaise "
    Protected Overrides Sub DodatnoRaise()
    End Sub
#End Region

#Region " ParamPodigni "
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "SP_PodigniRazlProd"
            .Parameters.Clear()
            ' True uses the object's own key fields. False uses pSifra_oe and pBroj_dok, which
            ' only the public Podigni overload sets.
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
#End Region

#Region " ParamNov "
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd, True)
        End With
    End Sub
#End Region

#Region " ParamIzm "
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd, False)
        End With
    End Sub
#End Region

#Region " ParamBrisi "
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub
#End Region

#Region " ParamOpst "
    ''' <summary>
    ''' Both header paths end here with an empty parameter list, whatever DaliDokrId is.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand, ByVal DaliDokrId As Boolean)
        MojCmd.Parameters.Clear()
    End Sub
#End Region

#Region "DodatnoNov/Izm/Brs"

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    ''' <summary>
    ''' An edit replaces the lines: every stored line for the key is deleted first, then each
    ''' current line is inserted, so a line removed from the array also leaves the database. If the
    ''' delete fails, nothing is inserted.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        If DodBrs(MojCmd) Then
            If Not DodatnoNovIzm(MojCmd) Then Return False
        Else
            Return False
        End If
        Return True
    End Function

    Protected Function DodBrs(ByVal MojCmd As SqlCommand) As Boolean
        Dim MyGreska As Integer
        Dim ret As Boolean = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiRazlProd"
                .Parameters.Clear()
                ' Deletes by bSifra_oe and bBroj_dok, so the key fields must hold the document
                ' being replaced or removed.
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' Any nonzero @Greska is a failure. An exception also returns False, because ret
                ' starts as False and is only set inside the Try.
                MyGreska = Convert.ToInt32(.Parameters("@Greska").Value)
                If MyGreska = 0 Then
                    ret = True
                Else
                    ret = False
                End If
            End With
        Catch ex As Exception
            MsgBox("DodBrs: " & ex.Message)
        End Try
        Return ret
    End Function

    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        If Not DodBrs(MojCmd) Then Return False
        Return True
    End Function

#End Region

#Region "Cisto Dodatno Del"
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            Dim j As Integer

            ' Makes one sp_ZacuvajRazlProd call per line, in array order, clearing the parameters
            ' and re-adding the key on each pass. The result is True whenever no call throws.
            For j = 0 To UBound(bRazlProdStavki)
                .Parameters.Clear()
                .CommandText = "sp_ZacuvajRazlProd"
                ParamKluc(MojCmd)
                ' The direction follows StVlez. For example, StVlez 0 and StIzlez 5 send "I" with
                ' 5, while StVlez 12.5 sends "V" with 12.5 and StIzlez is not sent.
                If bRazlProdStavki(j).StVlez <> 0 Then
                    .Parameters.Add(New SqlParameter("@VlIzl", "V"))
                    .Parameters.Add(New SqlParameter("@Iznos_Razl", bRazlProdStavki(j).StVlez))
                Else
                    .Parameters.Add(New SqlParameter("@VlIzl", "I"))
                    .Parameters.Add(New SqlParameter("@Iznos_Razl", bRazlProdStavki(j).StIzlez))
                End If
                ' An empty Sifra_nal sends NULL for both Sifra_nal and Broj_nal, so a leftover
                ' Broj_nal is not stored without its Sifra_nal.
                If bSifra_Nal = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_nal", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Broj_nal", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_nal", bSifra_Nal))
                    .Parameters.Add(New SqlParameter("@Broj_nal", bBroj_Nal))
                End If
                .Parameters.Add(New SqlParameter("@Datum_Dok", bDatum_Dok))
                .Parameters.Add(New SqlParameter("@Sifra_Art", bRazlProdStavki(j).StSifra_Art))
                .Parameters.Add(New SqlParameter("@PTar", bRazlProdStavki(j).StPTar))
                .Parameters.Add(New SqlParameter("@POsn", bRazlProdStavki(j).StPOsn))
                .Parameters.Add(New SqlParameter("@Kolic", bRazlProdStavki(j).StKolic))
                .Parameters.Add(New SqlParameter("@StaraCena", bRazlProdStavki(j).StStaraCena))
                .Parameters.Add(New SqlParameter("@NovaCena", bRazlProdStavki(j).StNovaCena))
                .Parameters.Add(New SqlParameter("@DanVredn", VrednSoDanok))

                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

#End Region

#Region "Param Kluc Osven Stavki"
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Convert.ToInt16 throws on empty, non-numeric or out-of-range text, so Sifra_oe must
            ' hold a small whole number before this runs.
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
            .Parameters.Add(New SqlParameter("@Broj_RazlProd", Konv.TxtVoInt(bBroj_dok)))

        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(pSifra_oe)))
            ' Unlike ParamKluc, the number goes through Convert.ToInt32, which throws on empty
            ' text, so this path needs both keys filled.
            .Parameters.Add(New SqlParameter("@Broj_RazlProd", Convert.ToInt32(pBroj_dok)))
        End With
    End Sub
#End Region

#Region " Odgovor - PodigniDodatno "
    ''' <summary>
    ''' Runs with the object's own key fields, which Smesti copies from pSifra_oe and pBroj_dok when
    ''' it is called with DaliSifra True.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim MojCmd As SqlCommand = New SqlCommand()
        Dim MyReader As SqlDataReader
        Try
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure

                .CommandText = "SP_PodigniRazlProd"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output
            End With
            MyReader = MojCmd.ExecuteReader(CommandBehavior.Default)
            ' @Greska arrives only once the reader is closed, so the lines are read first.
            DodeliStavkiOdReader(MyReader)
            MyReader.Close()

            ' A nonzero @Greska shows a message, but the lines already read stay in
            ' bRazlProdStavki.
            If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Stavki")
                Return
            End If
        Catch e As Exception
            Dim ret As Boolean = False
            MessageBox.Show(e.GetBaseException().ToString() + " " + e.Message)
            ' Closes a reader left open by a failure so the connection can run the next command.
            If Not MyReader Is Nothing Then
                If MyReader.IsClosed = False Then
                    MyReader.Close()
                End If
            End If
        End Try
    End Sub
#End Region

#End Region

#Region " VoRed "
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim DaliVoRed As Boolean = False
        Dim NeVneseno As String
        Dim jojPole As String
        Dim Sostav As String

        NeVneseno = resTek.GetStrRob("nevneseno")
        jojPole = resTek.GetStrRob("pole")

        Sostav = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' With Sostav empty, the result turns on the Nedefiniran state and on whether
        ' NasaGreska.Poraka already carries a message on entry.
        If Sostav <> "" Then
            NasaGreska.Poraka = NeVneseno & jojPole & Sostav
            Return False
        ElseIf NasaGreska.Poraka <> "" Then
            Return False
        End If
        Return True
    End Function
#End Region

#Region "DodeliStavki"

    Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlDataReader)
        Dim i As Integer = -1
        ' Starts from an empty array and grows it one slot per row, so a query with no rows leaves
        ' zero lines and the header fields untouched.
        ReDim bRazlProdStavki(-1)

        Dim VlezIzlez As String
        While sqlRead.Read()
            i += 1
            ReDim Preserve bRazlProdStavki(i)
            With bRazlProdStavki(i)
                .StSifra_Art = sqlRead("sifra_art").ToString()
                .StPTar = sqlRead("ptar").ToString()
                .StPOsn = Konv.ObjVoDec(sqlRead("posn"))
                .StKolic = Konv.ObjVoDec(sqlRead("Kolic"))
                .StStaraCena = Konv.ObjVoDec(sqlRead("StaraCena"))
                .StNovaCena = Konv.ObjVoDec(sqlRead("NovaCena"))
                VlezIzlez = Konv.ObjVoStr(sqlRead("VlIzl"))
                ' Any VlIzl other than "V" counts as an outflow. For example, "V" with iznos_razl
                ' 12.5 gives StVlez 12.5 and StIzlez 0, and any other value gives the reverse.
                If VlezIzlez = "V" Then
                    .StVlez = Konv.ObjVoDec(sqlRead("iznos_razl"))
                    .StIzlez = 0
                Else
                    .StVlez = 0
                    .StIzlez = Konv.ObjVoDec(sqlRead("iznos_razl"))
                End If
                .StImeArt = sqlRead("imeart").ToString()
                .StEdMera = sqlRead("sedmera").ToString()
            End With
            ' Header fields are taken from the first row only; later rows' values for them are
            ' ignored.
            If i = 0 Then
                bDatum_Dok = Konv.ObjVoDate(sqlRead("datum_dok"))
                bSifra_Nal = Konv.ObjVoStr(sqlRead("sifrA_nal"))
                bBroj_Nal = Konv.ObjVoInt(sqlRead("broj_nal"))
                bVrednSoDanok = Konv.ObjVoStr(sqlRead("DanVredn"))
            End If

        End While
    End Sub
#End Region

#Region " Smesti "

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        ' A load by the public overload takes its key, so the lines and a later save use it.
        If DaliSifra Then
            bSifra_oe = pSifra_oe
            bBroj_dok = pBroj_dok
        End If
    End Sub
#End Region

#Region "KompletenKluc/Podigni"
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' GledajBroj False checks only the unit, as SledenBroj needs before a number exists; True
        ' also requires Broj_dok.
        If bSifra_oe = "" Then Return False
        If GledajBroj AndAlso bBroj_dok = "" Then Return False
        Return True
    End Function


    Public Overloads Function Podigni(ByVal wSifra_oe As String, ByVal wBroj_Dok As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_oe = wSifra_oe
        pBroj_dok = wBroj_Dok
        Dim RetVal As Boolean = Podigni(False, OpcPostoi, NasaGreska)
        ' Raised after the load whether it succeeded or not, so listeners refresh in both cases.
        RaiseEvent DodeliOdObj()
        Return RetVal
    End Function
    Private Function SebePodigni() As Boolean
        ' Local error holder: a reload triggered by a key setter does not hand its message back to
        ' the caller.
        Dim intGreska As Greski

        Dim RetVal As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, intGreska)
        RaiseEvent DodeliOdObj()
        Return RetVal
    End Function
#End Region

#Region " SrediRedosled "
    Private Sub SrediBroj()
        ' SmenetBroj fires only when a number was actually cleared. The state is then set to
        ' Nedefiniran in any case, so VoRed rejects a save while that state lasts.
        If bBroj_dok <> "" Then
            bBroj_dok = ""
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub
#End Region

#Region "SledenBroj"
    Public Function SledenBroj(ByVal cnTek As SqlConnection) As String
        Dim temp As String = ""
        Dim MojCmd As SqlCommand
        Dim MojReader As SqlDataReader

        If Not KompletenKluc(False) Then Return ""
        MojCmd = New SqlCommand
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.Text
            ' The next number is the highest stored one for this unit plus one; for example, a
            ' maximum of 41 gives "42". No rows or a NULL maximum gives "1".
            .CommandText = "SELECT MAX(Broj_RazlProd) FROM RazlProd WHERE Sifra_oe = @Sifra_oe"
            .Parameters.Add(New SqlParameter("@Sifra_oe", bSifra_oe))
            MojReader = .ExecuteReader()
        End With
        If MojReader.Read() Then
            If Not (MojReader(0) Is DBNull.Value) Then
                temp = Convert.ToString(Convert.ToInt32(MojReader(0)) + 1)
            End If
        End If
        ' Closed before returning so the connection is free for the next command.
        MojReader.Close()
        If temp = "" Then temp = "1"
        Return temp
    End Function
#End Region


#Region "Properties"
    Public Property Sifra_oe() As String
        Get
            Return bSifra_oe
        End Get
        Set(ByVal Value As String)
            Dim newVal As String
            newVal = Trim(Value)
            bSifra_oe = newVal
            ' SrediBroj empties bBroj_dok, so the load below runs only if bBroj_dok is filled
            ' again during SrediBroj, for example by a SmenetBroj handler.
            SrediBroj()
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Broj_dok() As String
        Get

            Return bBroj_dok
        End Get
        Set(ByVal Value As String)
            Dim newVal As String
            Dim temp As Integer

            newVal = Trim(Value)
            temp = Konv.TxtVoInt(newVal)
            ' A value that converts to 0 is stored as empty, so KompletenKluc(True) fails and no
            ' load runs. Otherwise the converted number's own text is stored in place of the typed
            ' form.
            If temp = 0 Then
                newVal = ""
            Else
                newVal = temp.ToString()
            End If
            bBroj_dok = newVal
            If KompletenKluc(True) Then
                SebePodigni()
            End If

        End Set
    End Property

    Public Property Sifra_nal() As String
        Get

            Return bSifra_Nal
        End Get
        Set(ByVal Value As String)
            Dim newVal As String

            newVal = Value

            ' Only a real change reaches ObrabCepnat; the same pattern holds for the header
            ' setters below.
            If newVal <> bSifra_Nal Then
                bSifra_Nal = newVal
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VrednSoDanok() As String
        Get
            Return bVrednSoDanok
        End Get
        Set(ByVal Value As String)
            Dim newVal As String
            newVal = Value
            If newVal <> bVrednSoDanok Then
                bVrednSoDanok = newVal
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Broj_nal() As Integer
        Get

            Return bBroj_Nal
        End Get
        Set(ByVal Value As Integer)
            Dim newVal As Integer

            newVal = Value

            If newVal <> bBroj_Nal Then
                bBroj_Nal = newVal
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_dok() As Date
        Get

            Return bDatum_Dok
        End Get
        Set(ByVal Value As Date)
            Dim newVal As Date

            newVal = Value

            If newVal <> bDatum_Dok Then
                bDatum_Dok = newVal
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property FinRazlikiStav() As RazlProdStavki()
        Get
            ' Hands out the internal array itself, so a caller's changes to its elements reach the
            ' object without going through ObrabCepnat.
            Return bRazlProdStavki
        End Get
        Set(ByVal Value() As RazlProdStavki)
            ' Nothing is stored as Nothing, not as the empty array that DrugoReset uses.
            If Value Is Nothing Then
                bRazlProdStavki = Nothing
                Exit Property
            End If
            Dim newVal() As RazlProdStavki
            Dim High As Integer
            Dim i As Integer
            newVal = Value
            High = UBound(newVal)
            ' Reallocates only when the length differs; otherwise the existing array is
            ' overwritten element by element. Each Structure is copied by value, so later changes
            ' to the caller's array do not reach this one.
            If bRazlProdStavki Is Nothing OrElse newVal.Length <> bRazlProdStavki.Length Then
                ReDim bRazlProdStavki(High)
            End If
            For i = 0 To High
                bRazlProdStavki(i) = newVal(i)
            Next
        End Set
    End Property


#End Region


#End Region
End Class
