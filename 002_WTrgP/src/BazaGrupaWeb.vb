' Holds one web group, a code and a name, for the BazaOpstObj framework. New and edited records go
' through their own stored procedures with both fields. Load and delete use the generic
' sp_PodigniMatic and sp_BrisiMatic with the table name as a parameter. The name setter trims the
' value and calls ObrabCepnat only when it actually changes.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class BazaGrupaWeb
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Dim bSifra_GrWeb As String
    Dim bIme_GrWeb As String


    Public Overrides Function InternoIme() As String

        InternoIme = "Grupi"
    End Function


    Protected Overrides Sub KlucReset()

        bSifra_GrWeb = ""
    End Sub


    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)

        ' Besides Smesti, this is the only place the code is assigned, because Sifra_GrWeb has no
        ' setter.
        bSifra_GrWeb = Sifra
    End Sub


    Public Overrides Sub DrugoReset()

        bIme_GrWeb = ""
        RaiseEvent DodeliOdObj()
    End Sub


    Protected Overrides Sub DodatnoRaise()

        RaiseEvent DodeliOdObj()
    End Sub


    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)

        With MojCmd
            .CommandText = "sp_ZacuvajGrupaWeb"
            ParamOpst(MojCmd)
        End With
    End Sub


    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)

        With MojCmd
            .CommandText = "sp_IzmeniGrupaWeb"
            ParamOpst(MojCmd)
        End With
    End Sub


    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)


        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_GrWeb", bSifra_GrWeb))
            .Parameters.Add(New SqlParameter("@Ime_GrWeb", bIme_GrWeb))
        End With
    End Sub


    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)

        With MojCmd
            ' Generic delete, selected by code plus table name.
            .CommandText = "sp_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_GrWeb))
            .Parameters.Add(New SqlParameter("@Tabela", "GRUPAWEB"))
        End With
    End Sub


    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean

        Dim NedovrOpis As String
        Dim NevnesenoStr As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim PoleStr As String = modPrv.resTek.GetStrRob("pole")

        NedovrOpis = ""
        With NasaGreska

            If eSostojba = SostDataObj.Nedefiniran Then
                .Poraka = "Nedefiniran"
                Return False
            End If

            ' The name is checked before the code, so a record missing both reports only the name.
            If bIme_GrWeb = "" Then NedovrOpis = modPrv.resTek.GetStrRob("m-ime_grweb") Else If bSifra_GrWeb = "" Then NedovrOpis = modPrv.resTek.GetStrRob("m-sif_grweb")

            If NedovrOpis <> "" Then
                .Poraka = NevnesenoStr & PoleStr & NedovrOpis
                Return False
            End If

        End With

        Return True
    End Function


    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            With sqlRead
                If DaliSifra Then
                    bSifra_GrWeb = Convert.ToString(.Item("Sifra_GrWeb")).Trim
                End If
                bIme_GrWeb = Convert.ToString(.Item("Ime_GrWeb")).Trim
            End With
        Catch x As System.Exception
            ' The error is shown and not rethrown, so loading carries on with whatever fields were
            ' set before the failure.
            MsgBox(x.Message & x.Source & x.GetBaseException().ToString())
        End Try

    End Sub


    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_PodgrWeb As String)

        With MojCmd

            ' The requested code is sent unchanged, unlike BazaGrupi, which normalizes it first.
            .CommandText = "sp_PodigniMatic"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_PodgrWeb))
            .Parameters.Add(New SqlParameter("@Tabela", "GrupaWeb"))
        End With
    End Sub


    Public ReadOnly Property Sifra_GrWeb() As String

        Get
            Return bSifra_GrWeb
        End Get
    End Property

    Public Property Ime_GrWeb() As String
        Get

            Ime_GrWeb = bIme_GrWeb
        End Get
        Set(ByVal Value As String)
            Dim mValue As String
            mValue = Trim(Value)
            ' Comparing the trimmed value means an edit that only adds surrounding spaces does not
            ' call ObrabCepnat.
            If mValue <> bIme_GrWeb Then
                bIme_GrWeb = mValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

End Class
