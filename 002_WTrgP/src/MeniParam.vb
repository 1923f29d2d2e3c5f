' Loads menu configuration from SQL Server into the shared definitions in MeniDef.
' ZemiOdKonfMeniUser picks the source: a per-user menu through ZemiPrivMeni, a forced baseline, or
' the SP_Podigni_KonfMeniUser procedure keyed by user group or PC marker. Both readers group
' consecutive rows by PodMeni into arrays whose element 0 is the menu name, and they send "KMeni"
' groups to the square menus and the rest to the MDI menu. ZemiOdKonfig resets the definitions and
' applies add and remove rows from KonfMeni, and ResiSpecMag can first rebuild a submenu from
' SkrDok. Database errors are caught, and the reader is closed where possible.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient

Public Class MeniParam
    Public Shared SpecMenijaPoKor As Boolean = False
    ''' <summary>
    ''' Set when a "KMeni" group is loaded, and also when no group configuration exists at all.
    ''' </summary>
    Public Shared ImaBaremEdnoKvadrMeni As Boolean = False

    ''' <summary>
    ''' These two baseline menus are loaded before any configured entries are added.
    ''' </summary>
    Private Shared Sub SekogasPrisutnoMeniPostavi()
        'sekogas se nalagaat ovie 2 meni kvadrati
        MeniDef.PostaviPraznoMeniKvadr()
        MeniDef.PostaviPrvoMeniMdi()
    End Sub

    Public Shared Sub ZemiOdKonfMeniUser()
        Dim wSifra_Meni As String = ""
        Dim wGrupa_Kor As String = ""

        '1. Ispitaj dali ima Specifikacija za Meni na nivo na Sifra_Meni
        If PrivKor.Meni_Ima Then
            '2. Priv Dali ima sif meni
            If PrivKor.DajMeniSistem(wSifra_Meni) Then
                ' The per-user menu replaces everything; ZemiPrivMeni loads its own baseline.
                ZemiPrivMeni(wSifra_Meni)
                Exit Sub
            ElseIf PrivKor.Fors_Meni = "A" Then
                SekogasPrisutnoMeniPostavi()
                Exit Sub
            End If
        End If

        ' Setting MeniOznPC to "grupa-" plus the group makes MeniNacrtaj, NacrtajToolBar and
        ' ZemiOdKonfig take their marker branches later.
        If Zemi.MeniOznPC = "" Then
            wGrupa_Kor = Korisnik.OdrGrupaKorisnici()
            If ImaKonfMeniUserPoGrupaKor(wGrupa_Kor) Then
                Zemi.MeniOznPC = "grupa-" + wGrupa_Kor
            Else
                ' The sub exits before the baseline menus are loaded.
                ImaBaremEdnoKvadrMeni = True
                Exit Sub 'nema nikakov site-meni
            End If
        End If

        SekogasPrisutnoMeniPostavi()

        Dim cmd As New SqlCommand()
        Dim drFill As SqlDataReader
        Dim acMeniDod() As String
        Dim i As Integer
        Dim wProdList As String
        Dim wMeniRed As String
        Dim PrethMeniIme As String
        Dim wIKvad As Integer
        Dim ImaPMset As Boolean
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Podigni_KonfMeniUser"
                .Connection = cn
                .Parameters.Clear()
                ' The group parameter is used only when this call worked out the group; otherwise
                ' the existing PC marker is sent.
                If wGrupa_Kor <> "" Then
                    .Parameters.Add(New SqlParameter("@Grupa_Kor", wGrupa_Kor))
                Else
                    .Parameters.Add(New SqlParameter("@OznPC", Zemi.MeniOznPC))
                End If
                drFill = .ExecuteReader()
            End With

            With drFill
                ' The inner loop appends Moznost values while PodMeni stays the same. When PodMeni
                ' changes it exits without reading, so that row starts the next group. For
                ' example, rows (A,x), (A,y), (B,z) give {"A","x","y"} and then {"B","z"}.
                ImaPMset = True
                If Not .Read() Then ImaPMset = False
                Do While ImaPMset
                    i = -1
                    ' ReDim with an upper bound of -1 gives an empty array, which is then grown
                    ' one element at a time.
                    ReDim acMeniDod(i)
                    PrethMeniIme = drFill("PodMeni").ToString
                    Do While ImaPMset
                        wMeniRed = drFill("PodMeni").ToString
                        wProdList = drFill("Moznost").ToString
                        If wMeniRed <> PrethMeniIme Then Exit Do
                        If i < 0 Then
                            i += 1
                            ReDim Preserve acMeniDod(i)
                            acMeniDod(i) = wMeniRed
                        End If
                        i += 1
                        ReDim Preserve acMeniDod(i)
                        acMeniDod(i) = wProdList
                        If Not .Read() Then ImaPMset = False
                    Loop
                    ' The character at index 5 is the 1-based square number and the name follows
                    ' it. For example, "KMeni2Abc" gives the title "Abc" at square index 1. Length
                    ' greater than 6 guarantees there is a name after the digit.
                    If PrethMeniIme.StartsWith("KMeni") AndAlso PrethMeniIme.Length > 6 Then
                        acMeniDod(0) = PrethMeniIme.Substring(6)
                        wIKvad = Konv.TxtVoInt(PrethMeniIme.Substring(5, 1))
                        MeniDef.DodajEdnoMeniKvadr(acMeniDod, wIKvad - 1)
                        ImaBaremEdnoKvadrMeni = True
                    Else
                        MeniDef.DodajEdnoMeniMdi(acMeniDod, False)
                    End If
                Loop

                .Close()
            End With
        Catch exSQL As Exception
            'poraka
            Try
                drFill.Close()
            Catch exsql1 As Exception

            End Try
            MsgBox(exSQL.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads a stored per-user menu and records every permitted code in htMoznostiMap, which
    ''' NacrtajToolBar later uses to filter buttons.
    ''' </summary>
    Public Shared Sub ZemiPrivMeni(ByVal wSifra_Meni As String)
        Dim drFill As SqlDataReader
        Dim acMeniDodSos() As String 'ako ima dodatni koi pobaraat svoi dodatni sliki
        MeniDef.PostaviPraznoMeniKvadr()
        MeniDef.PostaviPrvoMeniMdi()

        Dim cmd As New SqlCommand()
        MeniDef.htMoznostiMap.Clear()
        Dim wProdList As String
        Dim PrethMeniIme As String
        Dim wMeniRed As String
        Dim ImaPMset As Boolean
        Dim acMeniDod() As String
        Dim i As Integer
        Dim wOsnMen As String 'ako ima prod+
        Dim wIKvad As Integer
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "FX_DajUserMeni"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Meni", wSifra_Meni))
                drFill = .ExecuteReader()
            End With

            With drFill
                ImaPMset = True
                If Not .Read() Then ImaPMset = False
                Do While ImaPMset
                    i = -1
                    ReDim acMeniDod(i)
                    PrethMeniIme = drFill("PodMeni").ToString
                    Do While ImaPMset
                        wMeniRed = drFill("PodMeni").ToString
                        wProdList = drFill("Moznost").ToString
                        If wMeniRed <> PrethMeniIme Then Exit Do
                        If i < 0 Then
                            i += 1
                            ReDim Preserve acMeniDod(i)
                            acMeniDod(i) = wMeniRed
                        End If
                        i += 1
                        ReDim Preserve acMeniDod(i)
                        acMeniDod(i) = wProdList

                        ' A code with a "+" after its first character names a submenu. The entries
                        ' of that submenu in the additional table are marked as permitted too, one
                        ' level deep only.
                        If wProdList.IndexOf("+"c) > 0 Then
                            wOsnMen = wProdList.Substring(0, wProdList.Length - 1)
                            If MeniDef.LocirajMeni(wOsnMen, acMeniDodSos, MeniDef.MdiMeniDodatniDefinicija) Then
                                DodajPodmeniHT(acMeniDodSos)
                            End If
                        End If
                        ' The value 1 only marks presence, so repeated codes simply overwrite it.
                        MeniDef.htMoznostiMap.Item(wProdList) = 1

                        If Not .Read() Then ImaPMset = False
                    Loop
                    If PrethMeniIme.StartsWith("KMeni") AndAlso PrethMeniIme.Length > 6 Then
                        acMeniDod(0) = PrethMeniIme.Substring(6)
                        wIKvad = Konv.TxtVoInt(PrethMeniIme.Substring(5, 1))
                        MeniDef.DodajEdnoMeniKvadr(acMeniDod, wIKvad - 1)
                        ImaBaremEdnoKvadrMeni = True
                    Else
                        MeniDef.DodajEdnoMeniMdi(acMeniDod, False)
                    End If
                Loop

                .Close()
            End With
        Catch exSQL As Exception
            'poraka
            Try
                drFill.Close()
            Catch exsql1 As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Marks every element, including element 0, the submenu name. Any exception, such as one from
    ''' a Nothing array, is ignored.
    ''' </summary>
    Private Shared Sub DodajPodmeniHT(ByVal acMeniDod() As String)
        Dim index As Integer
        Dim SosUB As Integer
        Try
            SosUB = acMeniDod.Length
            For index = 0 To SosUB - 1
                MeniDef.htMoznostiMap.Item(acMeniDod(index)) = 1
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' True only if the procedure returns at least one row for the group; no rows or any error
    ''' gives False.
    ''' </summary>
    Public Shared Function ImaKonfMeniUserPoGrupaKor(ByVal wGrupa As String) As Boolean
        Dim drFill As SqlDataReader
        Dim cmd As New SqlCommand()
        Dim ok As Boolean = False
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Podigni_KonfMeniUser"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Grupa_Kor", wGrupa))
                drFill = .ExecuteReader()
            End With

            With drFill
                If .Read() Then
                    ok = True
                End If
                .Close()
            End With
        Catch exSQL As Exception
            'poraka
            Try
                drFill.Close()
            Catch exsql1 As Exception

            End Try
        End Try
        Return ok
    End Function

    Public Shared Sub ZemiOdKonfig()
        'Procedura za zemanje na opciite od konfig tabela od SQL

        Dim drFill As SqlDataReader
        Dim cmd As New SqlCommand()

        ' Definitions are reset first, even when the method then exits because of the marker.
        MeniDef.InicDefMenija()

        ' With a PC or group marker set, the KonfMeni table and the SkrDok rebuild are skipped.
        If Zemi.MeniOznPC <> "" Then Exit Sub

        ' "N" turns off the rebuild from SkrDok.
        If SpecMeniMag <> "N" Then ResiSpecMag(SpecMeniMag)
        Dim wAktDane As String
        Dim wLinijaPred As String
        Dim wMoznost As String
        Dim wPodMeni As String
        Dim wPredMoznost As String
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT * FROM KonfMeni"
                drFill = .ExecuteReader
            End With
            With drFill

                While .Read()

                    wPodMeni = drFill("podmeni").ToString.Trim
                    wMoznost = drFill("moznost").ToString.Trim
                    wAktDane = drFill("aktdane").ToString.Trim
                    wLinijaPred = Konv.ObjVoStr(drFill("linijapred"))
                    wPredMoznost = Konv.ObjVoStr(drFill("predmoznost"))
                    ' Each row adds or removes one option in a submenu; PodMeni, Moznost and
                    ' AktDane are trimmed first.
                    MeniDef.DodajOdzemiMoznost(wPodMeni, wMoznost, wAktDane, wLinijaPred, wPredMoznost)

                End While

                .Close()
            End With

        Catch ex As Exception
            Try
                drFill.Close()
            Catch ex1 As Exception

            End Try
        End Try
    End Sub

    Private Shared Sub ResiSpecMag(ByVal wSkrGrupa As String)

        Dim drFill As SqlDataReader
        Dim cmd As New SqlCommand()

        MeniDef.ZameniKvadr(0, 2)
        MeniDef.BrisiPodMeniKvadr(0, "Meni_dd_Nasl")
        ' The setting decides whether the MDI copy of the submenu is created empty or removed.
        If TekParam.ZemiStr("dodaj_mag_meni") = "D" Then
            MeniDef.DodajPraznoPodMeniMdi("a-meni_dd_nasl")
        Else
            MeniDef.BrisiPodMeniMdi(5, "a-meni_dd_nasl")
        End If

        Dim wAktDane As String
        Dim wLinijaPred As String
        Dim wMoznost As String
        Dim wPodMeni As String
        Dim wPredMoznost As String
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT * FROM SkrDok where skrgrupa = @skrgrupa order by rbrmeni"
                .Parameters.Add(New SqlParameter("@skrgrupa", If(wSkrGrupa, "")))
                drFill = .ExecuteReader()
            End With
            With drFill

                ' Rows come in rbrmeni order. Each skroznaka goes into both the square submenu and
                ' the MDI submenu with fixed flags "D", "N" and an empty preceding option.
                While .Read()

                    wMoznost = drFill("skroznaka").ToString.Trim
                    wAktDane = "D"
                    wLinijaPred = "N"
                    wPredMoznost = ""
                    wPodMeni = "Meni_dd_Nasl"
                    MeniDef.DodajOdzemiMoznost(wPodMeni, wMoznost, wAktDane, wLinijaPred, wPredMoznost)
                    wPodMeni = "a-meni_dd_nasl"
                    MeniDef.DodajOdzemiMoznost(wPodMeni, wMoznost, wAktDane, wLinijaPred, wPredMoznost)

                End While

                .Close()
            End With

        Catch ex As Exception
            Try
                drFill.Close()
            Catch ex1 As Exception

            End Try
        End Try
    End Sub
End Class
