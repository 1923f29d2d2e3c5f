' Holds one fixed-text record (code, name and text) for the base class BazaOpstObj, supplying the
' steps the base calls: key reset and storage, stored-procedure setup for save, update, delete and
' load, reading a row back, and validation. PodTip picks the table and procedures: "D" uses
' FixTekst, and any other value uses FixTekstN. InternoIme and every Param method read PodTip when
' they are called, so it must be set before any command is built. The name and text setters trim
' their input and call the base ObrabCepnat(True) only when the trimmed value differs.
Option Strict On
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Public Class BazaFixTekst : Inherits BazaOpstObj

    ' Polinja od objekti, za koi ovoj ke gi polni
    Public Event DodeliOdObj()

    Private bSifraFixTekst As Int32
    Private bImeFixTekst As String
    Private bFixTekst As String
    ''' <summary>
    ''' Defaults to "D". Any other value selects the FixTekstN table and procedures, but VoRed
    ''' checks the code range only for "G" and "D".
    ''' </summary>
    Private bPodTip As String = "D"
    'Konstruktori
    Public Sub New()
        MyBase.New()
    End Sub

    'za sekoja varijanta se vika posebno
    Protected Overrides Sub KlucReset()
        bSifraFixTekst = 0
    End Sub

    Public Overrides Function InternoIme() As String
        If bPodTip = "D" Then
            Return "FixTekst"
        Else
            Return "FixTekstN"
        End If
    End Function

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifraFixTekst = Konv.TxtVoInt(Sifra)
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Int32)
        bSifraFixTekst = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bImeFixTekst = ""
        bFixTekst = ""

        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()

    End Sub

    ''' <summary>
    ''' Insert and update send the same three parameters and differ only in procedure name, so both
    ''' delegate to ParamOpst after setting CommandText.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            If bPodTip = "D" Then
                .CommandText = "SP_ZacuvajFixTekst"
            Else
                .CommandText = "SP_ZacuvajFixTekstN"
            End If
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            If bPodTip = "D" Then
                .CommandText = "SP_IzmeniFixTekst"
            Else
                .CommandText = "SP_IzmeniFixTekstN"
            End If
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Clears the collection first so a reused command carries only these three parameters.
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_FixTekst", bSifraFixTekst))
            .Parameters.Add(New SqlParameter("@Ime_FixTekst", bImeFixTekst))
            .Parameters.Add(New SqlParameter("@Fix_Tekst", bFixTekst))
        End With
    End Sub

    ''' <summary>
    ''' Delete goes through the shared SP_BrisiMatic, which gets the key plus the table name chosen
    ''' by PodTip.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifraFixTekst))
            If bPodTip = "D" Then
                .Parameters.Add(New SqlParameter("@Tabela", "FixTekst"))
            Else
                .Parameters.Add(New SqlParameter("@Tabela", "FixTekstN"))
            End If
        End With

    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure, putting its text in NasaGreska.Poraka:
    ''' the Nedefiniran state, then an empty name, then the code range for the subtype.
    ''' </summary>
    Public Overloads Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        ' vrakja True ako nema greska, False ako ima greska
        Dim vrat As Boolean
        Dim NemaPorakaZaVnes As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim BaraNesto As String = modPrv.resTek.GetStrRob("pole")
        Dim PorakaZaVnes As String
        PorakaZaVnes = ""
        '3 nedefiniran slucaj TREBA da go imame
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            vrat = False
            Return vrat

        End If
        'vnesena vrednost: Ne smee = 0
        'Sifra_FixTekst int   Unchecked
        'Ime_FixTekst varchar(20)    Unchecked
        'Fix_Tekst text  Checked

        If bImeFixTekst = "" Then
            ' The message is not written here. It is assembled at the end from three resource
            ' strings concatenated.
            PorakaZaVnes = modPrv.resTek.GetStrRob("m-opis")
        Else
            ' "G" codes must be at least 100 and "D" codes at most 99. For example, a "D" record
            ' with code 150 fails, and a "G" record with code 50 fails.
            If bPodTip = "G" Then
                If bSifraFixTekst < 100 Then
                    ' Sifrata ne smee da e pomala od 100
                    NasaGreska.Poraka = "Sifrata ne smee da e pomala od 100"
                    vrat = False
                    Return vrat

                End If
            ElseIf bPodTip = "D" Then
                If bSifraFixTekst >= 100 Then
                    ' Sifrata ne smee da e pogolema od 99
                    NasaGreska.Poraka = "Sifrata ne smee da e pogolema od 99"
                    vrat = False
                    Return vrat

                End If

            End If


        End If
        If Not PorakaZaVnes = "" Then
            NasaGreska.Poraka = NemaPorakaZaVnes + BaraNesto + PorakaZaVnes
            vrat = False
            Return vrat
        End If
        vrat = True

        Return vrat

    End Function

    ''' <summary>
    ''' When DaliSifra is False the current key is kept and only the name and text are loaded. Both
    ''' are trimmed, as the setters do.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifraFixTekst = System.Convert.ToInt32(sqlRead.Item("Sifra_FixTekst"))
            End If


            bImeFixTekst = System.Convert.ToString(sqlRead.Item("Ime_FixTekst")).Trim
            bFixTekst = System.Convert.ToString(sqlRead.Item("Fix_Tekst")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException().ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Both overloads differ only in the key's type. Each clears parameters and loads through the
    ''' shared sp_PodigniMatic, with the table chosen by PodTip.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_FixTekst As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_FixTekst))
            If bPodTip = "D" Then
                .Parameters.Add(New SqlParameter("@Tabela", "FixTekst"))
            Else
                .Parameters.Add(New SqlParameter("@Tabela", "FixTekstN"))

            End If

        End With
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_FixTekst As Int32)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_FixTekst))
            If bPodTip = "D" Then
                .Parameters.Add(New SqlParameter("@Tabela", "FixTekst"))
            Else
                .Parameters.Add(New SqlParameter("@Tabela", "FixTekstN"))

            End If

        End With
    End Sub

#Region "Properties CloseinFixTekstoyja"
    ''' <summary>
    ''' Read-only; the key changes only through SmestiKluc, KlucReset or Smesti.
    ''' </summary>
    Public ReadOnly Property Sifra_FixTekst() As Int32
        Get
            Return Me.bSifraFixTekst
        End Get
    End Property
    Public Property ImeFixTekst() As String
        Get
            Return bImeFixTekst
        End Get
        Set(ByVal Value As String)
            Dim localImeFixTekst As String = Value.Trim
            ' Compares after trimming, so a value that differs only by surrounding spaces does not
            ' call ObrabCepnat.
            If localImeFixTekst <> bImeFixTekst Then
                bImeFixTekst = localImeFixTekst
                MyBase.ObrabCepnat(True)
            End If

        End Set
    End Property

    Public Property FixTekst() As String
        Get
            Return bFixTekst
        End Get
        Set(ByVal Value As String)
            Dim localFixTekst As String
            localFixTekst = Value.Trim
            If localFixTekst <> bFixTekst Then
                bFixTekst = localFixTekst
                MyBase.ObrabCepnat(True)
            End If

        End Set
    End Property
    Public Property PodTip() As String
        Get
            Return bPodTip
        End Get
        Set(ByVal Value As String)
            ' Stored without any check and without calling ObrabCepnat, so changing it alone does
            ' not go through that path.
            bPodTip = Value
        End Set
    End Property
#End Region

End Class
