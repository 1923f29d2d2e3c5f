' Maps one VERNTRAENJE row onto the hooks of BazaOpstObj, using an Integer key and a trimmed name.
' Inserts and updates go to table-specific stored procedures whose parameters come from ParamOpst.
' Deletes and loads use the shared SP_BrisiMatic and sp_PodigniMatic procedures, passing the key
' and the table name. Smesti fills the fields from a reader. VoRed rejects an undefined object or
' an empty name. The Ime_Vernost setter calls ObrabCepnat(True) only when the trimmed value really
' changes.
Option Strict Off
Option Explicit On

Public Class BazaVernTraenje
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bIme_Vernost As String

    ''' <summary>
    ''' The key is an Integer, so KlucReset sets it to 0 and SmestiKluc passes the string key
    ''' through ObjVoInt. VoRed never checks it.
    ''' </summary>
    Private bSifra_Vernost As Integer

    Public Overrides Function InternoIme() As String
        InternoIme = "VernTraenje"
    End Function

    Protected Overrides Sub KlucReset()
        Me.bSifra_Vernost = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        Me.bSifra_Vernost = ObjVoInt(Sifra)
    End Sub

    Public Overrides Sub DrugoReset()

        Me.bIme_Vernost = ""

    End Sub

    Protected Overrides Sub DodatnoRaise()
        ' DodeliOdObj is raised only here in this class, so DrugoReset clears the name without
        ' notifying handlers.
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajVernTraenje"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniVernTraenje"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first lets the same SqlCommand serve both insert and update without keeping
            ' parameters from an earlier use.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Vernost", Me.bSifra_Vernost))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_Vernost", Me.bIme_Vernost))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Me.bSifra_Vernost))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "VERNTRAENJE"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim pIsPrazno As Boolean
        Dim pNasoOpis As String
        Dim pGNevneseno, pGPole As String

        pGNevneseno = resTek.GetStrRob("nevneseno")
        pGPole = resTek.GetStrRob("pole")

        pIsPrazno = False
        pNasoOpis = ""

        ' An object still in the Nedefiniran state fails before any field check, with a fixed
        ' message instead of resource text.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If


        If Me.bIme_Vernost = "" Then
            pNasoOpis = resTek.GetStrRob("m-imevernost")
            pIsPrazno = True
        End If

        'Korekcii

        If pNasoOpis <> "" OrElse pIsPrazno Then
            ' pIsPrazno is set together with pNasoOpis, so an empty name fails even if the text
            ' looked up for m-imevernost is empty. The message joins the nevneseno, pole and field
            ' texts with no separator.
            NasaGreska.Poraka = pGNevneseno & pGPole & pNasoOpis
            Return False
        End If

        Return True

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                Me.bSifra_Vernost = ObjVoInt(sqlRead.Item("Sifra_Vernost"))
            End If

            ' Convert.ToString turns a DBNull column into an empty string, so a null name loads as
            ' "" and then fails VoRed.
            Me.bIme_Vernost = Convert.ToString(sqlRead.Item("Ime_Vernost")).Trim

        Catch ex As Exception
            ' A failed read is shown in a message box and swallowed, so the caller is not told.
            ' Fields assigned before the failure keep their new values.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_Vernost As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            ' The key comes from the argument rather than bSifra_Vernost, so a load works before
            ' the field holds anything.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Vernost))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "VERNTRAENJE"))
        End With

    End Sub

    Public ReadOnly Property Sifra_Vernost() As Integer
        Get
            Sifra_Vernost = Me.bSifra_Vernost

        End Get

    End Property

    Public Property Ime_Vernost() As String
        Get
            Ime_Vernost = Me.bIme_Vernost

        End Get
        Set(ByVal Value As String)
            Dim pom As String
            pom = Trim(Value)

            ' The comparison is made after trimming. With "Abc" stored, assigning "  Abc " changes
            ' nothing and skips ObrabCepnat. Trim on Nothing yields an empty string, which clears
            ' the name.
            If pom <> Me.bIme_Vernost Then
                Me.bIme_Vernost = pom

                Call ObrabCepnat(True)

            End If
        End Set
    End Property

End Class
