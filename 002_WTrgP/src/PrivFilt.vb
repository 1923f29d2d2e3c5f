' Loads one user's filter rules for one menu through the stored procedure sp_PodigniPrivFilt_Run,
' keeps one rule per name in htElem, then applies them to a form. RazresiPrivil drives this. It
' returns at once unless TekParam.PrivFiltOper is "D". Otherwise ProcitajSmestiPrivFilt reads the
' rows, converts their text to the enums and stores each through DodajElem. CistoRazresiPrivil
' then walks the control tree and hands each matching rule to a text or date box.
' ArtiklPrekuPodelba_Zastiti checks an article record against the fixed-value and list rules
' already held in htElem.
Option Strict Off
Option Explicit On
Public Class PrivFilt
    ''' <summary>
    ''' NeDef is what Transf_TipPrivil returns for unrecognised text; such entries are stored but
    ''' neither the controls nor the article check act on them.
    ''' </summary>
    Public Enum TipoviPrivil
        NeDef = 0
        FiksnaVrednostPole = 1
        ListaVrednostiPole = 2
        ArtiklPrekuPodelbi = 3
        FiksnaKontraVrednostPole = 4
        ListaKontraVrednostiPole = 5
    End Enum
#Region "Kondfickaciono-specifikaciona osnova za privilegirani filtri"
    ''' <summary>
    ''' These values are the keys of htElem and are compared with each control's PrivFiltIme; Nema
    ''' means the control takes no rule, and unrecognised names from the database also become Nema.
    ''' </summary>
    Public Enum IminjaPrivil					 ' novodef 2005-11-02
        Nema = 0
        PodelArt1 = 1
        PodelArt2 = 2
        PodelArt3 = 3
        PodelArt4 = 4
        PodelArt5 = 5
        PodelArt6 = 6
        PodelArt7 = 7
        PodelKup1 = 8
        PodelKup2 = 9
        PodelKup3 = 10
        PodelKup4 = 11
        PodelKup5 = 12
        PodelKup6 = 13
        PodelKup7 = 14
        Kto = 15
        Artikl = 16
        Komint = 17
        Kto_Anal = 18
        Sif_GrPat = 19
        Datum_Od = 20
    End Enum
#End Region
#Region "PrivilSegaStru"
    ''' <summary>
    ''' PrivilSodrz holds one value for the fixed types and a comma-separated list for the list
    ''' types.
    ''' </summary>
    Public Structure PrivilSegaStru
        Dim TipPrivil As TipoviPrivil
        Dim PodTipPrivil As String
        Dim ImePrivil As IminjaPrivil
        Dim PrivilSodrz As String
    End Structure
#End Region

    ''' <summary>
    ''' Keyed by IminjaPrivil, so at most one rule per name.
    ''' </summary>
    Private htElem As New Hashtable
    Public Shadows Sub DodajElem(ByVal wTipPrivil As TipoviPrivil, ByVal wPodTipPrivil As String, ByVal wImePrivil As IminjaPrivil, ByVal wPrivilSodrz As String)
        Dim ISS As PrivilSegaStru
        ISS.TipPrivil = wTipPrivil
        ISS.PodTipPrivil = wPodTipPrivil
        ISS.ImePrivil = wImePrivil
        ISS.PrivilSodrz = wPrivilSodrz

        ' Assigning by key replaces any earlier rule of the same name, so the last row read wins;
        ' rows with unknown names all collapse into the single Nema entry.
        htElem.Item(wImePrivil) = ISS
    End Sub
#Region "RazresiPrivil"
    ''' <summary>
    ''' True only when wVredn is non-empty and equals one comma-separated item exactly, with no
    ''' trimming: "10,20" with "20" gives True, "10, 20" with "20" gives False because the item is "
    ''' 20".
    ''' </summary>
    Public Shared Function DozvVrednost(ByVal wDozvStr As String, ByVal wVredn As String) As Boolean
        If wVredn <> "" Then
            If Array.IndexOf(wDozvStr.Split(CChar(",")), wVredn) >= 0 Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Inverse of DozvVrednost except for empty input, which also returns True: "10,20" with "30"
    ''' gives True, with "10" gives False, with "" gives True.
    ''' </summary>
    Public Shared Function NeDozvVrednost(ByVal wDozvStr As String, ByVal wVredn As String) As Boolean
        If wVredn <> "" Then
            If Array.IndexOf(wDozvStr.Split(CChar(",")), wVredn) >= 0 Then
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' htElem is never cleared, so calling this again on the same instance keeps rules loaded for
    ''' earlier menus unless the new rows replace them.
    ''' </summary>
    Public Shadows Sub RazresiPrivil(ByVal MojContainer As Control, ByVal wKoeMeni As String)
        If TekParam.PrivFiltOper <> "D" Then Return
        ' Its Boolean result is ignored; after a failed read the controls still get whatever rules
        ' were added before the error.
        ProcitajSmestiPrivFilt(ImeNaUserot, wKoeMeni)
        CistoRazresiPrivil(MojContainer)
    End Sub
    Private Sub CistoRazresiPrivil(ByVal MojContainer As Control)
        Dim Kontl As Control
        Dim cSiteIme As String
        ' Dispatch is on the exact runtime type name, so a derived control with a name not listed
        ' is neither recursed into nor filtered.
        For Each Kontl In MojContainer.Controls
            cSiteIme = Kontl.GetType().Name
            If cSiteIme = "GroupBox" _
            OrElse cSiteIme = "Panel" _
            OrElse cSiteIme = "OpstMaskTabPage" _
            OrElse cSiteIme = "OpstEdenTabPage" _
            OrElse cSiteIme = "TabControl" _
            Then
                CistoRazresiPrivil(Kontl)

                ' vnimanie, ostanuvaat OpstKonzTabCtrlPage sto ja nema ovaa funkcija

            ElseIf cSiteIme = "TextBox" _
              OrElse cSiteIme = "NumTextBox" _
              OrElse cSiteIme = "TugaSifra" _
              OrElse cSiteIme = "StrTextBox" _
              OrElse cSiteIme = "Kluc" _
              OrElse cSiteIme = "OpstTextBox" _
              OrElse cSiteIme = "BarTextBox" _
              OrElse cSiteIme = "OpstTextMultBox" _
              Then
                ' Precondition: every type named above must convert to OpstTextBox, otherwise
                ' CType raises InvalidCastException.
                Dim opT As OpstTextBox = CType(Kontl, OpstTextBox)
                Razresi_1_Privil(opT)

            ElseIf cSiteIme = "DatumTextBox" Then
                Dim DtT As DatumTextBox = CType(Kontl, DatumTextBox)
                Razresi_1_PrivilDatum(DtT)
            End If
        Next
    End Sub
    Private Sub Razresi_1_Privil(ByVal cText As OpstTextBox)
        ' Controls without a rule name, or whose name has no loaded rule, are left unchanged.
        If cText.PrivFiltIme = IminjaPrivil.Nema Then Return
        Dim Oso As Object = htElem.Item(cText.PrivFiltIme)
        If Oso Is Nothing Then Return

        Dim PriSon As PrivilSegaStru = CType(Oso, PrivilSegaStru)

        ' Chooses the control method by rule type; a NeDef rule matches no branch and does
        ' nothing.
        If PriSon.TipPrivil = TipoviPrivil.FiksnaVrednostPole Then                  ' privil-1 vredn
            cText.PrivFiltSamoOvaaVr(PriSon.PrivilSodrz)

        ElseIf PriSon.TipPrivil = TipoviPrivil.ListaVrednostiPole Then          ' privil-N vredn
            cText.PrivFiltSamoOdMozniVr(PriSon.PrivilSodrz)

        ElseIf PriSon.TipPrivil = TipoviPrivil.ArtiklPrekuPodelbi Then             'sysdef 2005-11-07
            ' This type ignores PrivilSodrz and only passes the Artikl protection.
            cText.PrivFiltZastiteniPrekuPodelbi(ZastiteniPrekuPodelbi.Artikl)

        ElseIf PriSon.TipPrivil = TipoviPrivil.FiksnaKontraVrednostPole Then                  ' privil-1 vredn
            cText.PrivFiltKontraSamoOvaaVr(PriSon.PrivilSodrz)

        ElseIf PriSon.TipPrivil = TipoviPrivil.ListaKontraVrednostiPole Then          ' privil-N vredn
            cText.PrivFiltKontraSamoOdMozniVr(PriSon.PrivilSodrz)
        End If
    End Sub
    ''' <summary>
    ''' Date boxes act only on the fixed-value type; list, counter and article rules for a date name
    ''' are ignored.
    ''' </summary>
    Private Sub Razresi_1_PrivilDatum(ByVal cText As DatumTextBox)
        If cText.PrivFiltIme = IminjaPrivil.Nema Then Return
        Dim Obj As Object = htElem.Item(cText.PrivFiltIme)
        If Obj Is Nothing Then Return

        Dim PriSon As PrivilSegaStru = CType(Obj, PrivilSegaStru)
        If PriSon.TipPrivil = TipoviPrivil.FiksnaVrednostPole Then                  ' privil-1 vredn
            cText.PrivFiltSamoOvaaVr(PriSon.PrivilSodrz)
        End If

    End Sub
    ''' <summary>
    ''' Res stays False unless every row was read and the reader closed without an exception.
    ''' </summary>
    Private Function ProcitajSmestiPrivFilt(ByVal wKojOper As String, ByVal wPlusKoeMeni As String) As Boolean
        Dim Res As Boolean
        Dim Dr As SqlClient.SqlDataReader, Cmd As New SqlClient.SqlCommand
        Dim maxId As Integer = -1
        Dim wImePrivil As String
        Dim wTipPrivil As String
        Dim wPodTipPrivil As String
        Dim wPrivilSodrz As String

        Try
            With Cmd
                .Connection = cn                                           ' add 2005-08-17
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniPrivFilt_Run"

                .Parameters.Add(New SqlClient.SqlParameter("@NIme_User", wKojOper))  ' _1
                .Parameters.Add(New SqlClient.SqlParameter("@PlusKoeMeni", wPlusKoeMeni))

                Dr = .ExecuteReader()
            End With

            ' Each row's four columns go through Konv.ObjVoStr; the type and name text are matched
            ' without regard to case before storing.
            While Dr.Read    ' istiot SP vo tabv. MaskiFormi stoi i procitaj_1_red
                wTipPrivil = Konv.ObjVoStr(Dr("TipPrivil"))
                wPodTipPrivil = Konv.ObjVoStr(Dr("PodTipPrivil"))
                wImePrivil = Konv.ObjVoStr(Dr("ImePrivil"))
                wPrivilSodrz = Konv.ObjVoStr(Dr("PrivilSodrz"))
                Me.DodajElem(Transf_TipPrivil(wTipPrivil), wPodTipPrivil, Transf_ImePrivil(wImePrivil), wPrivilSodrz)
            End While
            Dr.Close()
            Dr = Nothing

            Res = True
        Catch ex As Exception
            Try
                Dr.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try

        Return Res
    End Function

    ' wKoeMeni=  MojPrv.SifGrupa  MojPrv.SifKlas  MojPrv.SifIzvestaj
    Public Shared Function PrvaVrednostOdLista(ByVal wLista As String) As String
        ' With a comma, returns the untrimmed text before the first one; without, returns the
        ' whole string trimmed: " 5 ,7" gives " 5 ", " 9 " gives "9".
        Dim pz As Integer = wLista.IndexOf(",")
        If pz < 0 Then
            Return wLista.Trim
        Else
            Return wLista.Substring(0, pz)
        End If
    End Function
    Private Function Transf_TipPrivil(ByVal wcTipPrivil As String) As TipoviPrivil
        ' Each candidate is lowered too, so "FIKSNAVREDNOSTPOLE" maps to FiksnaVrednostPole;
        ' anything else, including "", gives NeDef.
        Dim cPriv As String = wcTipPrivil.ToLower()
        ' rec da postoi"ArtiklPrekuPodelbi"
        If cPriv = "FiksnaVrednostPole".ToLower() Then
            Return TipoviPrivil.FiksnaVrednostPole
        ElseIf cPriv = "ListaVrednostiPole".ToLower() Then
            Return TipoviPrivil.ListaVrednostiPole
        ElseIf cPriv = "ArtiklPrekuPodelbi".ToLower() Then
            Return TipoviPrivil.ArtiklPrekuPodelbi
        ElseIf cPriv = "FiksnaKontraVrednostPole".ToLower() Then
            Return TipoviPrivil.FiksnaKontraVrednostPole
        ElseIf cPriv = "ListaKontraVrednostiPole".ToLower() Then
            Return TipoviPrivil.ListaKontraVrednostiPole
        Else
            Return TipoviPrivil.NeDef
        End If
    End Function

    Private Function Transf_ImePrivil(ByVal wcImePrivil As String) As IminjaPrivil
        Dim cPriv As String = wcImePrivil.ToLower()

        ' The prefix test only narrows the search: "podelart8" passes it, matches no branch and
        ' falls through to Nema, as does any other unknown name.
        If cPriv.StartsWith("PodelArt".ToLower()) Then
            If cPriv = "PodelArt1".ToLower() Then
                Return IminjaPrivil.PodelArt1
            ElseIf cPriv = "PodelArt2".ToLower() Then
                Return IminjaPrivil.PodelArt2
            ElseIf cPriv = "PodelArt3".ToLower() Then
                Return IminjaPrivil.PodelArt3
            ElseIf cPriv = "PodelArt4".ToLower() Then
                Return IminjaPrivil.PodelArt4
            ElseIf cPriv = "PodelArt5".ToLower() Then
                Return IminjaPrivil.PodelArt5
            ElseIf cPriv = "PodelArt6".ToLower() Then
                Return IminjaPrivil.PodelArt6
            ElseIf cPriv = "PodelArt7".ToLower() Then
                Return IminjaPrivil.PodelArt7
            End If

        ElseIf cPriv.StartsWith("PodelKup".ToLower()) Then
            If cPriv = "PodelKup1".ToLower() Then
                Return IminjaPrivil.PodelKup1
            ElseIf cPriv = "PodelKup2".ToLower() Then
                Return IminjaPrivil.PodelKup2
            ElseIf cPriv = "PodelKup3".ToLower() Then
                Return IminjaPrivil.PodelKup3
            ElseIf cPriv = "PodelKup4".ToLower() Then
                Return IminjaPrivil.PodelKup4
            ElseIf cPriv = "PodelKup5".ToLower() Then
                Return IminjaPrivil.PodelKup5
            ElseIf cPriv = "PodelKup6".ToLower() Then
                Return IminjaPrivil.PodelKup6
            ElseIf cPriv = "PodelKup7".ToLower() Then
                Return IminjaPrivil.PodelKup7
            End If

        Else
            If cPriv = "kto" Then
                Return IminjaPrivil.Kto
            ElseIf cPriv = "artikl" Then
                Return IminjaPrivil.Artikl
            ElseIf cPriv = "komint" Then
                Return IminjaPrivil.Komint
            ElseIf cPriv = "kto_anal" Then
                Return IminjaPrivil.Kto_Anal
            ElseIf cPriv = "sif_grpat" Then
                Return IminjaPrivil.Sif_GrPat
            ElseIf cPriv = "datum_od" Then
                Return IminjaPrivil.Datum_Od
            End If
        End If
        Return IminjaPrivil.Nema
    End Function
    ''' <summary>
    ''' If the article cannot be loaded the loop is skipped and True is returned. Otherwise every
    ''' fixed-value and list rule must pass, the first failure returns False, and rules of other
    ''' types are skipped.
    ''' </summary>
    Public Shadows Function ArtiklPrekuPodelba_Zastiti(ByVal wSifArt As String) As Boolean
        Dim BaKat As New BazaArtikl
        Dim wGr As Greski
        If BaKat.Podigni(wSifArt, PodigniOpcii.Postoecki, wGr) Then
            Dim cce As Object, cceImePr As Object
            Dim iss As PrivilSegaStru
            For Each cceImePr In htElem.Keys
                cce = htElem.Item(cceImePr)
                If cce Is Nothing Then Continue For
                iss = CType(cce, PrivilSegaStru)

                If iss.TipPrivil = TipoviPrivil.FiksnaVrednostPole Then
                    If Not Artikl_Preku_1_Podelba(wSifArt, BaKat, iss.ImePrivil, iss.PrivilSodrz) Then
                        Return False
                    End If
                ElseIf iss.TipPrivil = TipoviPrivil.ListaVrednostiPole Then
                    If Not Artikl_Preku_1_Podelba_PovekeVr(wSifArt, BaKat, iss.ImePrivil, iss.PrivilSodrz) Then
                        Return False
                    End If
                End If
            Next
        End If
        Return True
    End Function
    ''' <summary>
    ''' Exact, case-sensitive string comparison of one article field per name: rule PodelArt2 "A1"
    ''' passes when Drugo2 is "A1" and fails on "a1". Names other than PodelArt1-7 and Kto, such as
    ''' Komint, impose no condition.
    ''' </summary>
    Private Function Artikl_Preku_1_Podelba(ByVal wSifArt As String, ByVal wBazaKatart As BazaArtikl, ByVal wImePrivil As IminjaPrivil, ByVal wPrivilSodrz As String) As Boolean
        If wImePrivil = IminjaPrivil.PodelArt1 Then
            If wBazaKatart.Drugo1 <> wPrivilSodrz Then Return False
        ElseIf wImePrivil = IminjaPrivil.PodelArt2 Then
            If wBazaKatart.Drugo2 <> wPrivilSodrz Then Return False
        ElseIf wImePrivil = IminjaPrivil.PodelArt3 Then
            If wBazaKatart.Drugo3 <> wPrivilSodrz Then Return False
        ElseIf wImePrivil = IminjaPrivil.PodelArt4 Then
            If wBazaKatart.Drugo4 <> wPrivilSodrz Then Return False
        ElseIf wImePrivil = IminjaPrivil.PodelArt5 Then
            If wBazaKatart.Drugo5 <> wPrivilSodrz Then Return False
        ElseIf wImePrivil = IminjaPrivil.PodelArt6 Then
            If wBazaKatart.Drugo6 <> wPrivilSodrz Then Return False
        ElseIf wImePrivil = IminjaPrivil.PodelArt7 Then
            If wBazaKatart.Drugo7 <> wPrivilSodrz Then Return False
        ElseIf wImePrivil = IminjaPrivil.Kto Then
            If wBazaKatart.Kto <> wPrivilSodrz Then Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Membership test in the untrimmed comma list: rule PodelArt3 "A1,B2" passes when Drugo3 is
    ''' "B2" and fails on "C3" or " B2". Names outside PodelArt1-7 and Kto pass.
    ''' </summary>
    Private Function Artikl_Preku_1_Podelba_PovekeVr(ByVal wSifArt As String, ByVal wBazaKatart As BazaArtikl, ByVal wImePrivil As IminjaPrivil, ByVal wPrivilSodrz As String) As Boolean
        If wImePrivil = IminjaPrivil.PodelArt1 Then
            If Array.IndexOf(wPrivilSodrz.Split(CChar(",")), wBazaKatart.Drugo1) < 0 Then Return False
        ElseIf wImePrivil = IminjaPrivil.PodelArt2 Then
            If Array.IndexOf(wPrivilSodrz.Split(CChar(",")), wBazaKatart.Drugo2) < 0 Then Return False
        ElseIf wImePrivil = IminjaPrivil.PodelArt3 Then
            If Array.IndexOf(wPrivilSodrz.Split(CChar(",")), wBazaKatart.Drugo3) < 0 Then Return False
        ElseIf wImePrivil = IminjaPrivil.PodelArt4 Then
            If Array.IndexOf(wPrivilSodrz.Split(CChar(",")), wBazaKatart.Drugo4) < 0 Then Return False
        ElseIf wImePrivil = IminjaPrivil.PodelArt5 Then
            If Array.IndexOf(wPrivilSodrz.Split(CChar(",")), wBazaKatart.Drugo5) < 0 Then Return False
        ElseIf wImePrivil = IminjaPrivil.PodelArt6 Then
            If Array.IndexOf(wPrivilSodrz.Split(CChar(",")), wBazaKatart.Drugo6) < 0 Then Return False
        ElseIf wImePrivil = IminjaPrivil.PodelArt7 Then
            If Array.IndexOf(wPrivilSodrz.Split(CChar(",")), wBazaKatart.Drugo7) < 0 Then Return False
        ElseIf wImePrivil = IminjaPrivil.Kto Then
            If Array.IndexOf(wPrivilSodrz.Split(CChar(",")), wBazaKatart.Kto) < 0 Then Return False
        End If
        Return True
    End Function
#End Region
    ''' <summary>
    ''' Passed to PrivFiltZastiteniPrekuPodelbi; this class only ever passes Artikl.
    ''' </summary>
    Public Enum ZastiteniPrekuPodelbi
        Nema = 0					' nema zastita - prima bilosto 
        Artikl = 1					' ne prima od sifrarnik Artikli
        Komint = 2					' ne prima od sifrarnik Kom-Int
    End Enum
End Class
