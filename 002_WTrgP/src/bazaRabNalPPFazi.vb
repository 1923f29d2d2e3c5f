''' <summary>
''' Holds one phase row of a work order and maps it to stored procedures for insert, update, delete
''' and load. The row is keyed by unit code, order ID, process code and phase code. The base class
''' drives these operations through the overridden Param hooks; ParamNov and ParamIzm share
''' ParamOpst, which starts from the four key parameters of ParamKluc. Loading reads its key from
''' the b-fields when SebePodigni is True, or from the p-fields filled by the string-keyed Podigni.
''' Assigning any of the five key properties triggers a load once all five are nonzero, and Smesti
''' copies a result row back into the fields.
''' </summary>
Public Class BazaRabNalPPFazi
    Inherits WTrgP.BazaOpstObj

#Region "VnatresenaKlasa"

#Region "BPodatoci"

    ''' <summary>
    ''' Key fields: ParamKluc sends these four for save, delete and self-load, and neither KlucReset
    ''' nor DrugoReset clears them.
    ''' </summary>
    Private bSifra_Oe As Integer
    Private bRabNalID As Integer

    Private bSifra_PProces As Integer
    Private bSifra_PFaza As Integer
    ''' <summary>
    ''' Counted by KompletenKluc, but no procedure parameter carries it.
    ''' </summary>
    Private bBrRabNal As Integer

    ''' <summary>
    ''' A second key set, written only by the string overload of Podigni and read only by
    ''' ParamKluc_OdParam, so a lookup by arguments does not depend on the b-key.
    ''' </summary>
    Private pSifra_Oe As Integer
    Private pRabNalID As Integer
    Public bRbrFaza As Integer

    Private pSifra_PProces As Integer
    Private pSifra_PFaza As Integer
    Public bDatum_Dok As DateTime
    Public bStornirana As String
    Public bSifra_Art As String
    Public bKolic As Decimal
    Public bAlt_Kolic As Decimal

    Public bCenaNeto As Decimal
    Public bLotBr As String

    Public bVodecki As String
    Public bOpisRNPPfaza As String
    ''' <summary>
    ''' Decides whether the next DrugoReset clears bLotBr; DrugoReset sets it back to True, so a
    ''' False value spares the lot number for one reset only.
    ''' </summary>
    Public DaliResetRabNal As Boolean

#End Region

#Region "BInterno"

    Public Overrides Function InternoIme() As String

        Return "RabNalPPFazi"

    End Function
    ''' <summary>
    ''' Empty, so a reset leaves the four key fields and bBrRabNal as they are.
    ''' </summary>
    Protected Overrides Sub KlucReset()

    End Sub
    ''' <summary>
    ''' Empty: the four key fields are not taken from a single integer; they are filled by Smesti
    ''' when DaliSifra is True.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)

    End Sub
    ''' <summary>
    ''' Puts the non-key fields back to defaults (zero amounts, empty strings, today's date), then
    ''' raises DodeliOdObj.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        Dim vb As Boolean = True

        bRbrFaza = 0
        bDatum_Dok = Today.Date
        bStornirana = String.Empty
        bSifra_Art = String.Empty
        bKolic = 0D
        bAlt_Kolic = 0D
        bCenaNeto = 0D
        ' Example: a caller sets DaliResetRabNal to False, so a lot number already read survives
        ' this reset; the flag is then re-armed, so the following reset clears the lot number
        ' again.
        If DaliResetRabNal = vb Then
            bLotBr = String.Empty
        End If

        bVodecki = String.Empty
        bOpisRNPPfaza = String.Empty
        DaliResetRabNal = True
        RaiseEvent DodeliOdObj()

    End Sub
    Protected Overrides Sub DodatnoRaise()

        RaiseEvent DodeliOdObj()

    End Sub
    Public Sub ForsCepnat()

        ObrabCepnat(True)

    End Sub
    ''' <summary>
    ''' Insert and update differ only in procedure name; both send the same 14 parameters built by
    ''' ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "sp_ZacuvajRabNalPPFazi"

            .Parameters.Clear()

            ParamOpst(MojCmd)

        End With

    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "sp_IzmeniRabNalPPFazi"


            .Parameters.Clear()

            ParamOpst(MojCmd)

        End With

    End Sub
    Protected Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd

            .Parameters.Clear()

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@RabNalID", bRabNalID))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_PProces", bSifra_PProces))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_PFaza", bSifra_PFaza))

        End With

    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd

            ' ParamKluc clears again and adds the four key parameters, so the ten data parameters
            ' below are appended after them.
            .Parameters.Clear()

            ParamKluc(MojCmd)

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@RbrFaza", bRbrFaza))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Dok", bDatum_Dok))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Stornirana", bStornirana))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kolic", bKolic))

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Alt_Kolic", bAlt_Kolic))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@CenaNeto", bCenaNeto))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@LotBr", bLotBr))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Vodecki", bVodecki))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@OpisRNPPfaza", bOpisRNPPfaza))

        End With

    End Sub
    ''' <summary>
    ''' Delete sends only the four b-key parameters.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "sp_BrisiRabNalPPFazi"
            ParamKluc(MojCmd)

        End With

    End Sub
    ''' <summary>
    ''' No checks are made here, so every save passes validation.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean


        Return True

    End Function
    ''' <summary>
    ''' The four key columns are read only when DaliSifra is True; the other fields always.
    ''' Exceptions are shown and swallowed.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Dim wBroj As Integer = -1

        Try

            With sqlRead
                If DaliSifra Then
                    bSifra_Oe = Konv.ObjVoInt(.Item("Sifra_Oe"))
                    bRabNalID = Konv.ObjVoInt(.Item("RabNalID"))
                    bSifra_PProces = Konv.ObjVoInt(.Item("Sifra_PProces"))
                    bSifra_PFaza = Konv.ObjVoInt(.Item("Sifra_PFaza"))
                End If
                bRbrFaza = Konv.ObjVoInt(.Item("RbrFaza"))
                bDatum_Dok = Konv.ObjVoDate(.Item("Datum_Dok"))
                bStornirana = Konv.ObjVoStr(.Item("Stornirana"))
                bSifra_Art = Konv.ObjVoStr(.Item("Sifra_Art"))
                bKolic = Konv.ObjVoDec(.Item("Kolic"))
                bAlt_Kolic = Konv.ObjVoDec(.Item("Alt_Kolic"))
                bCenaNeto = Konv.ObjVoDec(.Item("CenaNeto"))
                ' Overwritten from the row whatever the value of DaliResetRabNal.
                bLotBr = Konv.ObjVoStr(.Item("LotBr"))
                bVodecki = Konv.ObjVoStr(.Item("Vodecki"))
                bOpisRNPPfaza = Konv.ObjVoStr(.Item("OpisRNPPfaza"))

            End With

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)


    End Sub
    ''' <summary>
    ''' Loads by the current key held in the b-fields, or by the p-fields that the keyed Podigni
    ''' set.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)

        With MojCmd

            .CommandText = "sp_PodigniRabNalPPFazi"

            .Parameters.Clear()
            ' The collection is cleared first because ParamKluc_OdParam only appends.
            If SebePodigni Then ParamKluc(MojCmd) Else ParamKluc_OdParam(MojCmd)

        End With

    End Sub
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        Return True

    End Function
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        Return True

    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        Return True

    End Function
    Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@RabNalID", pRabNalID))

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Oe", pSifra_Oe))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_PProces", pSifra_PProces))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_PFaza", pSifra_PFaza))

        End With

    End Sub

#End Region

#End Region

#Region "DefEventovi"

    ''' <summary>
    ''' Raised at the end of every DrugoReset and from DodatnoRaise.
    ''' </summary>
    Public Event DodeliOdObj()
    Public Event SmenetBroj()

#End Region

#Region "BProperty"
    ''' <summary>
    ''' GledajBroj is not consulted; all five key parts, bBrRabNal included, must be nonzero.
    ''' Example: with Sifra_Oe=1, RabNalID=5, BrRabNal=7 and Sifra_PProces=2 the result stays False
    ''' until Sifra_PFaza gets a nonzero value.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean

        If bSifra_Oe <> 0 AndAlso bRabNalID <> 0 AndAlso bBrRabNal <> 0 AndAlso bSifra_PProces <> 0 AndAlso bSifra_PFaza <> 0 Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Each string is converted with Konv.ObjVoInt into the p-fields, and the load runs with
    ''' SebePodigni False, so ParamPodigni uses the p-key; bBrRabNal plays no part in this lookup.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wSifra_Oe As String, ByVal wRabNalID As String _
             , ByVal wSifra_PProces As String, ByVal wSifra_PFaza As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean

        pSifra_Oe = Konv.ObjVoInt(wSifra_Oe)
        pRabNalID = Konv.ObjVoInt(wRabNalID)
        pSifra_PProces = Konv.ObjVoInt(wSifra_PProces)
        pSifra_PFaza = Konv.ObjVoInt(wSifra_PFaza)
        Dim x As Boolean

        x = Podigni(False, OpcPostoi, NasaGreska)
        Return x

    End Function

    ''' <summary>
    ''' Loads by the current b-key with PostoiNepostoi; any error reported through Greska does not
    ''' reach the caller, who only sees the Boolean.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim Greska As Greski
        Dim x As Boolean
        x = Podigni(True, PodigniOpcii.PostoiNepostoi, Greska)
        Return x
    End Function

    Public Property Sifra_Oe() As Integer
        Get

            Return bSifra_Oe

        End Get
        Set(ByVal Value As Integer)
            ' Each key setter stores the value and calls SebePodigni whenever the key is complete
            ' afterwards, so assigning a value equal to the current one still reloads.
            bSifra_Oe = Value
            If Me.KompletenKluc(True) Then
                Me.SebePodigni()
            End If
        End Set

    End Property

    Public Property RabNalID() As Integer
        Get
            Return bRabNalID
        End Get

        Set(ByVal Value As Integer)
            bRabNalID = Value
            If Me.KompletenKluc(True) Then
                Me.SebePodigni()
            End If
        End Set

    End Property
    Public Property BrRabNal() As Integer
        Get

            Return bBrRabNal

        End Get
        Set(ByVal Value As Integer)

            bBrRabNal = Value
            If Me.KompletenKluc(True) Then
                Me.SebePodigni()
            End If

        End Set
    End Property
    Public Property Sifra_PProces() As Integer
        Get
            Return bSifra_PProces
        End Get
        Set(ByVal Value As Integer)
            bSifra_PProces = Value
            If Me.KompletenKluc(True) Then
                Me.SebePodigni()
            End If
        End Set
    End Property


    Public Property Sifra_PFaza() As Integer
        Get

            Return bSifra_PFaza

        End Get
        Set(ByVal Value As Integer)
            bSifra_PFaza = Value
            If Me.KompletenKluc(True) Then
                Me.SebePodigni()
            End If
        End Set
    End Property
#End Region

End Class
