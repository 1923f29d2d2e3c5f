''' <summary>
''' Keeps one Karakterist record (key, name, short mark, maximum decimals, default value) in private
''' fields and supplies the BazaOpstObj overrides that reset, validate, load and build
''' stored-procedure commands for it. The fields are the shared state: property setters write them
''' and call ObrabCepnat(True) only on a real change, Smesti fills them from a data reader, and
''' ParamOpst copies them into the insert and update commands. DodeliOdObj is raised after
''' DrugoReset and from DodatnoRaise so subscribers can reread the fields. ProveriDaliPostoiKarakt
''' is a shared lookup that needs no instance.
''' </summary>
Public Class BazaKarakt : Inherits BazaOpstObj
#Region "RaiseEvent"
    ' {Vo omazna sostojba kako database object}
    Event DodeliOdObj()
#End Region

    Public Overrides Function InternoIme() As String
        Return "Karakterist"
    End Function
    Protected Overrides Sub KlucReset()

        ' A zero key is the reset value; VoRed does not reject it, so validation here rests on the
        ' name alone.
        bSifra_Karakt = 0
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Karakt = ObjVoInt(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_Karakt = Sifra
    End Sub

    Public Overrides Sub DrugoReset() 'Ostanati polinja
        bImeKarakt = ""
        bSkrOzn = ""
        bMaxDec = 0
        bDefVredn = 0

        ' Raised only after every field is blank, so subscribers read the cleared values and not a
        ' half-reset record.
        RaiseEvent DodeliOdObj() ' Blanknuvanje GUI

    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKarakterist"
            ParamOpst(MojCmd)

        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKarakterist"
            ParamOpst(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        'Dodavanje parametri na command (za ins/upd) - zaedničko
        With MojCmd
            ' Clearing first stops parameters from an earlier call on the same command from piling
            ' up; the key goes in for both insert and update.
            .Parameters.Clear()    'Obvrska
            'Lokalni
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Karakt", bSifra_Karakt))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeKarakt", bImeKarakt))
            .Parameters.Add(New SqlClient.SqlParameter("@SkrOzn", bSkrOzn))
            .Parameters.Add(New SqlClient.SqlParameter("@MaxDec", bMaxDec))
            .Parameters.Add(New SqlClient.SqlParameter("@DefVredn", bDefVredn))

        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand) 'NOVOVO
        With MojCmd
            ' Deletion uses a generic procedure that takes the key and a table name, the same name
            ' InternoIme returns.
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra_Karakt))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Karakterist"))
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim Nevnesen As String, Pole As String, Nedostasuva As String
        Nevnesen = modPrv.resTek.GetStrRob("nevneseno")
        Pole = modPrv.resTek.GetStrRob("pole")
        Nedostasuva = ""
        ' An undefined object fails at once with a fixed message, before any field is checked.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran" : Return False
        End If
        ' Only the name is required; when it is empty the message joins the Nevnesen, Pole and
        ' name-label resource strings.
        If bImeKarakt = "" Then Nedostasuva = modPrv.resTek.GetStrRob("Ime")

        If Nedostasuva <> "" Then
            NasaGreska.Poraka = Nevnesen & Pole & Nedostasuva

            Return False
        End If

        Return True
    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            With sqlRead
                ' The key is overwritten only when DaliSifra is True; otherwise the key already
                ' held is kept and only the other fields are refreshed.
                If DaliSifra Then bSifra_Karakt = Convert.ToInt32(.Item("Sifra_Karakt"))
                bImeKarakt = Convert.ToString(.Item("ImeKarakt")).Trim
                bSkrOzn = ObjVoStr(.Item("SkrOzn")).Trim
                bMaxDec = ObjVoInt(.Item("MaxDec"))
                bDefVredn = ObjVoDec(.Item("DefVredn"))
            End With
        Catch ex As Exception
            ' A failing column read is shown and not rethrown, so fields read before it hold new
            ' values and later ones keep their old values.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The key comes from the pSifra_Karakt argument, not from bSifra_Karakt, so a record can be
    ''' requested before the field holds its key.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_Karakt As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()    'Obvrska
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Karakt))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Karakterist"))
        End With
    End Sub

#Region "Properties"
    Public Shared Function ProveriDaliPostoiKarakt(ByVal wSkrOzn As String) As Boolean
        Dim cmdTmp As New SqlClient.SqlCommand
        Dim drTmp As SqlClient.SqlDataReader
        Dim strPostoi As String
        Try

            With cmdTmp
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ProveriDaliPostoiKarakt"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Ime", wSkrOzn))
            End With
            drTmp = cmdTmp.ExecuteReader
            If drTmp.Read Then
                strPostoi = ObjVoStr(drTmp.Item("Postoi")).Trim
            End If
            drTmp.Close()
            If strPostoi = "POSTOI" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
        End Try
    End Function
    Public ReadOnly Property Sifra_Karakt() As Integer
        Get
            Sifra_Karakt = bSifra_Karakt
        End Get
    End Property
    Public Property ImeKarakt() As String
        Get
            ImeKarakt = bImeKarakt
        End Get
        Set(ByVal Value As String)
            ' Trim treats Nothing as an empty string; since the trimmed value is compared, setting
            ' " Ab " when "Ab" is stored marks no change.
            Dim VTrim As String = Trim(Value)
            If VTrim <> bImeKarakt Then
                bImeKarakt = VTrim
                ObrabCepnat(True)


            End If
        End Set
    End Property

    Public Property SkrOzn() As String
        Get
            SkrOzn = bSkrOzn
        End Get
        Set(ByVal Value As String)
            ' Unlike ImeKarakt, Value.Trim() requires a non-Nothing value.
            Dim VTrim As String = Value.Trim()
            If VTrim <> bSkrOzn Then
                bSkrOzn = VTrim

                ObrabCepnat(True)

            End If
        End Set
    End Property
    Public Property MaxDec() As Integer
        Get
            MaxDec = bMaxDec
        End Get

        Set(ByVal Value As Integer)
            ' Stored as given with no range check; an equal value leaves the change state
            ' untouched.
            If Value <> bMaxDec Then
                bMaxDec = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DefVredn() As Decimal
        Get
            DefVredn = bDefVredn
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bDefVredn Then
                bDefVredn = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region

#Region "Privatni"
    Private bSifra_Karakt As Integer
    Private bImeKarakt As String
    Private bSkrOzn As String
    Private bMaxDec As Integer
    Private bDefVredn As Decimal

#End Region

End Class
