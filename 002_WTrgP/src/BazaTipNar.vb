' Holds one row of the TipNarac table in private fields keyed by the integer Sifra_Nar, and plugs
' it into WTrgP.BazaOpstObj by overriding its key, reset, parameter and loading hooks. Smesti
' copies a SqlDataReader row into the fields. The property setters change fields and call
' ObrabCepnat(True). VoRed checks the name and the two code fields before saving. ParamNov and
' ParamIzm name the insert or update procedure and share ParamOpst for the values, while
' ParamBrisi and ParamPodigni pass only the key and the table name to generic procedures.
' DrugoReset and DodatnoRaise both raise DodeliOdObj so listeners can re-read the properties.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Public Class BazaTipNar
    Inherits WTrgP.BazaOpstObj

    Private bSifra_Nar As Integer
    Private bImeNar As String
    Private bNaslov As String
    ''' <summary>
    ''' VoRed accepts only "+" or "-"; DrugoReset starts it at "+".
    ''' </summary>
    Private bPlusMinus As String
    ''' <summary>
    ''' VoRed accepts only "V" or "I"; DrugoReset starts it at "I".
    ''' </summary>
    Private bVlIzl As String
    ''' <summary>
    ''' Group code kept as text; ParamOpst sends a blank or whitespace-only value as DBNull.
    ''' </summary>
    Private bGrNar As String
    Private bNacinZatv As String
    Private bObrazec As String
    Private bVleziCena As String
    Private bVleziCenaM As String
    Private bNorrelorFix As String
    Private bDaliDev As String
    Private bDaliVredn As String
    Private bDaliAltKolic As String
    Private bDaliBO As String
    Private bDozvNeg As String
    Private bDaliOdZal As String
    Private bOdiVoSifDok As String
    Private bOdiVoSifOE As String
    Private bOznObrazec As String
    ''' <summary>
    ''' Sent as NULL only when exactly "", because ParamOpst does not trim it.
    ''' </summary>
    Private bSifNar_Otkaz As String
    Private bDaliKolic As String
    Private bDali_CRR As String
    Private bKontr_Boi As String
    Private bFraTipdSamo As String
    Private bDokCenaDev As String
    Private bVleziRabati As String
    Private bPodTipNar As String
    Private bKojaCena As String
    ''' <summary>
    ''' Sent as NULL only when exactly "", the same as bSifNar_Otkaz.
    ''' </summary>
    Private bProvLimit As String
    Private bdef3Kade As String
    Private bDefTekstDolu As String

    ''' <summary>
    ''' Raised at the end of DrugoReset and from DodatnoRaise, after the fields already hold their
    ''' new values.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' Clears only the key; the other fields are reset by DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Nar = 0
    End Sub

    Public Overrides Function InternoIme() As String
        InternoIme = "TipNarac"
    End Function

    ''' <summary>
    ''' Convert.ToInt32 allows surrounding spaces, so " 7 " gives 7, but it throws FormatException
    ''' on "" or "12a".
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Nar = Convert.ToInt32(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_Nar = Sifra
    End Sub

    ''' <summary>
    ''' The defaults let VlIzl and PlusMinus pass VoRed at once, but ImeNar stays "", so VoRed
    ''' rejects a fresh record until a name is set.
    ''' </summary>
    Public Overrides Sub DrugoReset()

        bImeNar = ""
        bNaslov = ""
        bVlIzl = "I"
        bPlusMinus = "+"
        bGrNar = ""
        bNacinZatv = ""
        bObrazec = ""

        bVleziCena = ""
        bVleziCenaM = ""
        bNorrelorFix = ""
        bDaliDev = ""
        bDaliVredn = ""
        bDaliAltKolic = ""
        bDaliBO = ""
        bDozvNeg = ""
        bDaliOdZal = ""
        bOdiVoSifDok = ""
        bOdiVoSifOE = ""
        bOznObrazec = ""
        bSifNar_Otkaz = ""
        bDali_CRR = ""
        bDokCenaDev = ""
        bKontr_Boi = ""
        bFraTipdSamo = ""
        bDaliKolic = ""
        bVleziRabati = ""
        bPodTipNar = ""
        bKojaCena = ""
        bProvLimit = ""
        bdef3Kade = ""
        bDefTekstDolu = ""

        ' Raised after every field is reset, so handlers never see a mix of old and new values.
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()

    End Sub

    ''' <summary>
    ''' The CommandText is set before ParamOpst runs, and ParamOpst replaces the whole parameter
    ''' list.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajTipNarac"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniTipNarac"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Builds the shared parameter list for insert and update. NorrelorFix, DozvNeg, OdiVo_Sifra_Dok,
    ''' OdiVo_Sifra_OE, FraTipdSamo and KojaCena are only ever loaded and are never sent from here.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Removes any parameters left from an earlier use of the same command object.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", bSifra_Nar))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeNar", bImeNar))
            .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", bVlIzl))
            .Parameters.Add(New SqlClient.SqlParameter("@Naslov", bNaslov))
            .Parameters.Add(New SqlClient.SqlParameter("@Plus_Minus", bPlusMinus))
            .Parameters.Add(New SqlClient.SqlParameter("@NacinZatv", bNacinZatv))
            .Parameters.Add(New SqlClient.SqlParameter("@Obrazec", bObrazec))
            ' The test trims, but a non-blank value is sent as stored; the setter and Smesti have
            ' usually trimmed it already.
            If bGrNar.Trim = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrNar", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrNar", bGrNar))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliDev", bDaliDev))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliVredn", bDaliVredn))
            .Parameters.Add(New SqlClient.SqlParameter("@Dali_BO", bDaliBO))
            .Parameters.Add(New SqlClient.SqlParameter("@Oznaka_Obrazec", bOznObrazec))
            ' IIf returns Object, so DBNull.Value and the string can share one parameter; a value
            ' of " " is not "" and is sent as a space.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar_Otkaz", IIf(bSifNar_Otkaz = "", DBNull.Value, bSifNar_Otkaz)))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliKolic", bDaliKolic))

            .Parameters.Add(New SqlClient.SqlParameter("@VleziRabati", bVleziRabati))
            .Parameters.Add(New SqlClient.SqlParameter("@VleziCena", bVleziCena))
            .Parameters.Add(New SqlClient.SqlParameter("@VleziCenam", bVleziCenaM))
            .Parameters.Add(New SqlClient.SqlParameter("@Prov_Limit", IIf(bProvLimit = "", DBNull.Value, bProvLimit)))
            ' Leaving the parameter out means the command has no @def3Kade at all, which is
            ' different from sending an empty string.
            If bdef3Kade.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@def3Kade", bdef3Kade))
            ' Always sent, even when empty, unlike @def3Kade above.
            .Parameters.Add(New SqlClient.SqlParameter("@DefTekstDolu", bDefTekstDolu))
        End With
    End Sub

    ''' <summary>
    ''' Deletes through a generic procedure that takes the key and the table name "TipNarac".
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra_Nar))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TipNarac"))
        End With
    End Sub

    ''' <summary>
    ''' Returns False with the message in NasaGreska.Poraka, or True when the record may be saved.
    ''' The checks run in order and only the first failure is reported.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim sPoraka As String = resTek.GetStrRob("nevneseno")
        Dim sPole As String = resTek.GetStrRob("pole")
        Dim sVrednost As String = ""

        ' An object in the Nedefiniran state fails at once with a fixed text and no resource
        ' lookup.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' For example, with ImeNar = "" and VlIzl = "X", only the m-ImeDok text is reported. The
        ' bad VlIzl is reported only on a later call, after a name is set.
        If bImeNar = "" Then
            sVrednost = resTek.GetStrRob("m-ImeDok")
        ElseIf bVlIzl <> "V" AndAlso bVlIzl <> "I" Then
            sVrednost = resTek.GetStrRob("m-VlIz")
        ElseIf bPlusMinus <> "+" AndAlso bPlusMinus <> "-" Then
            sVrednost = resTek.GetStrRob("m-Pl_Min")
        End If

        ' The message is the "nevneseno" text, then the "pole" text, then the text naming the
        ' field.
        If sVrednost <> "" Then
            NasaGreska.Poraka = sPoraka + sPole + sVrednost
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' DaliSifra = False loads every column except the key, so the current Sifra_Nar is kept. Some
    ''' columns are trimmed while the flag columns are stored exactly as read.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal SqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
        With SqlRead
            ' Convert.ToInt32 throws if the column holds DBNull, so a row loaded with DaliSifra =
            ' True must have a key.
            If DaliSifra Then bSifra_Nar = Convert.ToInt32(.Item("Sifra_Nar"))
            bImeNar = (Convert.ToString(.Item("ImeNar"))).Trim
            bPlusMinus = (Convert.ToString(.Item("Plus_Minus"))).Trim
            bNaslov = (Convert.ToString(.Item("Naslov"))).Trim
            bVlIzl = (Convert.ToString(.Item("VlIzl"))).Trim
            ' Convert.ToString turns DBNull into "", and ParamOpst turns "" back into DBNull, so a
            ' NULL group survives a load and save.
            bGrNar = (Convert.ToString(.Item("Sifra_GrNar"))).Trim
            bNacinZatv = CStr(Konv.ObjVoStr(.Item("NacinZatv"))).Trim
            bObrazec = CStr(Konv.ObjVoStr(.Item("Obrazec"))).Trim

            bVleziCena = CStr(Konv.ObjVoStr(.Item("VleziCena"))).Trim
            bVleziCenaM = CStr(Konv.ObjVoStr(.Item("VleziCenaM"))).Trim
            bNorrelorFix = CStr(Konv.ObjVoStr(.Item("NorrelorFix"))).Trim
            bDaliDev = CStr(Konv.ObjVoStr(.Item("DaliDev")))
            bDaliVredn = CStr(Konv.ObjVoStr(.Item("DaliVredn")))
            bDaliAltKolic = CStr(Konv.ObjVoStr(.Item("DaliAltKolic")))
            bDaliBO = CStr(Konv.ObjVoStr(.Item("Dali_BO")))
            bDozvNeg = CStr(Konv.ObjVoStr(.Item("Dozv_Neg")))
            bDaliOdZal = CStr(Konv.ObjVoStr(.Item("Dali_OdZal")))
            bOdiVoSifDok = CStr(Konv.ObjVoStr(.Item("OdiVo_Sifra_Dok")))
            bOdiVoSifOE = CStr(Konv.ObjVoStr(.Item("OdiVo_Sifra_OE")))
            bOznObrazec = CStr(Konv.ObjVoStr(.Item("Oznaka_Obrazec")))
            bSifNar_Otkaz = CStr(Konv.ObjVoStr(.Item("Sifra_Nar_Otkaz")))
            bDali_CRR = CStr(Konv.ObjVoStr(.Item("Dali_CRR")))
            bDokCenaDev = CStr(Konv.ObjVoStr(.Item("DokCena_Dev")))
            bKontr_Boi = CStr(Konv.ObjVoStr(.Item("Kontr_Boi")))
            bFraTipdSamo = CStr(Konv.ObjVoStr(.Item("Fra_Tipd_Samo"))).Trim
            bDaliKolic = CStr(Konv.ObjVoStr(.Item("DaliKolic")))
            bVleziRabati = CStr(Konv.ObjVoStr(.Item("VleziRabati"))).Trim
            bPodTipNar = CStr(Konv.ObjVoStr(.Item("PodTipNar"))).Trim
            bKojaCena = CStr(Konv.ObjVoStr(.Item("KojaCena"))).Trim
            bProvLimit = CStr(Konv.ObjVoStr(.Item("Prov_Limit")))
            bdef3Kade = CStr(Konv.ObjVoStr(.Item("def3Kade")))
            bDefTekstDolu = CStr(Konv.ObjVoStr(.Item("DefTekstDolu")))
        End With
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Overload for a key given as text; it clears earlier parameters, unlike ParamBrisi.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_tar As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_tar))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TipNarac"))
        End With
    End Sub
    ''' <summary>
    ''' Same load command for an integer key.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_tar As Integer)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_tar))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TipNarac"))
        End With
    End Sub

    ''' <summary>
    ''' No setter; the key changes only through SmestiKluc, KlucReset or Smesti.
    ''' </summary>
    Public ReadOnly Property Sifra_Nar() As Integer
        Get
            Sifra_Nar = bSifra_Nar
        End Get
    End Property
    ''' <summary>
    ''' The setters that trim use the same pattern: the trimmed value is stored and
    ''' ObrabCepnat(True) is called only when it differs. For example, setting " Faktura " when
    ''' "Faktura" is stored changes nothing. Value.Trim throws when Value is Nothing.
    ''' </summary>
    Public Property ImeNar() As String
        Get
            ImeNar = bImeNar
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bImeNar Then
                bImeNar = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Naslov() As String
        Get
            Naslov = bNaslov
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bNaslov Then
                bNaslov = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter stores any text; "+" or "-" is enforced only by VoRed.
    ''' </summary>
    Public Property PlusMinus() As String
        Get
            PlusMinus = bPlusMinus
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bPlusMinus Then
                bPlusMinus = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter stores any text; "V" or "I" is enforced only by VoRed.
    ''' </summary>
    Public Property VlIzl() As String
        Get
            VlIzl = bVlIzl
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bVlIzl Then
                bVlIzl = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Setting this to whitespace stores "", which ParamOpst sends as DBNull.
    ''' </summary>
    Public Property Sifra_GrNar() As String
        Get
            Sifra_GrNar = bGrNar
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bGrNar Then
                bGrNar = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property NacinZatv() As String
        Get
            NacinZatv = bNacinZatv
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bNacinZatv Then
                bNacinZatv = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Obrazec() As String
        Get
            Obrazec = bObrazec
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bObrazec Then
                bObrazec = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' No setter: filled only by Smesti and cleared by DrugoReset.
    ''' </summary>
    Public ReadOnly Property NorrelorFix() As String
        Get
            NorrelorFix = bNorrelorFix
        End Get
    End Property
    ''' <summary>
    ''' No setter: filled only by Smesti and cleared by DrugoReset.
    ''' </summary>
    Public ReadOnly Property DozvNeg() As String
        Get
            DozvNeg = bDozvNeg

        End Get

    End Property
    Public Property DaliDev() As String
        Get
            DaliDev = bDaliDev
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bDaliDev Then
                bDaliDev = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DaliVredn() As String
        Get
            DaliVredn = bDaliVredn
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bDaliVredn Then
                bDaliVredn = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DaliAltKolic() As String
        Get
            DaliAltKolic = bDaliAltKolic
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bDaliAltKolic Then
                bDaliAltKolic = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DaliBO() As String
        Get
            DaliBO = bDaliBO
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bDaliBO Then
                bDaliBO = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Dali_OdZal() As String
        Get
            Dali_OdZal = bDaliOdZal
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bDaliOdZal Then
                bDaliOdZal = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Not trimmed, so "A " and "A" count as different values and the change is marked.
    ''' </summary>
    Public Property Oznaka_Obrazec() As String
        Get
            Oznaka_Obrazec = bOznObrazec
        End Get
        Set(ByVal Value As String)
            If Value <> bOznObrazec Then
                bOznObrazec = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Not trimmed, so " " is stored and later sent as a space instead of NULL.
    ''' </summary>
    Public Property SifNar_Otkaz() As String
        Get
            SifNar_Otkaz = bSifNar_Otkaz
        End Get
        Set(ByVal Value As String)
            If Value <> bSifNar_Otkaz Then
                bSifNar_Otkaz = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property OdiVo_Sifra_Dok() As String
        Get
            OdiVo_Sifra_Dok = bOdiVoSifDok
        End Get
    End Property

    Public ReadOnly Property OdiVo_Sifra_OE() As String
        Get
            OdiVo_Sifra_OE = bOdiVoSifOE
        End Get
    End Property
    ''' <summary>
    ''' Compared and stored without trimming.
    ''' </summary>
    Public Property Dali_CRR() As String
        Get
            Dali_CRR = bDali_CRR
        End Get
        Set(ByVal Value As String)
            If Value <> bDali_CRR Then
                bDali_CRR = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Compared and stored without trimming.
    ''' </summary>
    Public Property Kontr_Boi() As String
        Get
            Kontr_Boi = bKontr_Boi
        End Get
        Set(ByVal Value As String)
            If Value <> bKontr_Boi Then
                bKontr_Boi = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' No setter: Smesti fills it from the Fra_Tipd_Samo column.
    ''' </summary>
    Public ReadOnly Property FraTipdSamo() As String
        Get
            FraTipdSamo = bFraTipdSamo
        End Get

    End Property
    ''' <summary>
    ''' Compared and stored without trimming.
    ''' </summary>
    Public Property DokCenaDev() As String
        Get
            DokCenaDev = bDokCenaDev
        End Get
        Set(ByVal Value As String)
            If Value <> bDokCenaDev Then
                bDokCenaDev = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DaliKolic() As String
        Get
            DaliKolic = bDaliKolic
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bDaliKolic Then
                bDaliKolic = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property VleziRabati() As String
        Get
            VleziRabati = bVleziRabati
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bVleziRabati Then
                bVleziRabati = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property VleziCena() As String
        Get
            VleziCena = bVleziCena
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bVleziCena Then
                bVleziCena = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property VleziMCena() As String
        Get
            VleziMCena = bVleziCenaM
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bVleziCenaM Then
                bVleziCenaM = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PodTipNar() As String
        Get
            PodTipNar = bPodTipNar
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String

            Vrednost = Value.Trim
            If Vrednost <> bPodTipNar Then
                bPodTipNar = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' No setter: Smesti fills it from the KojaCena column.
    ''' </summary>
    Public ReadOnly Property KojaCena() As String
        Get
            KojaCena = bKojaCena
        End Get
    End Property
    ''' <summary>
    ''' No comparison, so even setting the same value marks the object as changed.
    ''' </summary>
    Public Property ProvLimit() As String
        Get
            ProvLimit = bProvLimit
        End Get
        Set(ByVal Value As String)

            bProvLimit = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property def3Kade() As String
        Get
            def3Kade = bdef3Kade
        End Get
        Set(ByVal Value As String)

            bdef3Kade = Value
            ObrabCepnat(True)
        End Set
    End Property

    ''' <summary>
    ''' No comparison and no trim, so any assignment marks the object as changed.
    ''' </summary>
    Public Property DefTekstDolu() As String
        Get
            DefTekstDolu = bDefTekstDolu
        End Get
        Set(ByVal Value As String)

            bDefTekstDolu = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Returns the name of a type looked up by its key, or "" when the key is blank or the load
    ''' fails. For example, DajIme("  ") returns "" without touching the database.
    ''' </summary>
    Public Shared Function DajIme(ByVal SifNar As String) As String
        Dim NovaTN As BazaTipNar
        Dim Greska As Greski
        If SifNar.Trim = "" Then Return ""
        NovaTN = New BazaTipNar
        ' Each call builds a new BazaTipNar and loads it with PodigniOpcii.Postoecki, so repeated
        ' calls query again every time.
        If NovaTN.Podigni(SifNar, PodigniOpcii.Postoecki, Greska) = True Then Return NovaTN.ImeNar
        Return ""
    End Function

End Class
