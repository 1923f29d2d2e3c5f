''' <summary>
''' Copies an existing document or order into a new document or order, choosing the source and
''' target tables by the "F" flags. KopirajDok loads the source by its key and takes the next number
''' in the target. It then copies through the business objects' own copy methods and sets totals,
''' project, customer and date. After saving, it offers to open the new record for editing. For
''' order targets it can also copy project positions and order positions through two stored
''' procedures once the save has succeeded.
''' </summary>
Public Class UnvCopyDok
    ''' <summary>
    ''' Returns False with a message box at the first step that fails: source not loaded, target
    ''' number not formed, or save rejected. Otherwise it returns True.
    ''' </summary>
    Public Shared Function KopirajDok( _
        ByVal wSifOe As String _
        , ByVal wSifDok As String _
        , ByVal wBrDok As String _
        , ByVal wFraNar As String _
        , ByVal wSifOeVo As String _
        , ByVal wSifDokVo As String _
        , ByVal wFraNarVo As String _
        , ByVal wProektVo As String _
        , ByVal wSifKupVo As String _
        , ByVal wDatumDokVo As Date _
        , ByVal wPodTipNar As String _
        , ByVal DaliKopiPozic As Boolean _
        , ByVal DaliKopiSta As Boolean _
        ) As Boolean
        'Vrakja true ako uspeana kopija
        'DaliKopiSta not used *****
        Dim Greski As Greski
        Dim NEben As New BazaDokr
        Dim NEbenVo As New BazaNaracki
        Dim ProektStar As String = ""
        ' Any flag other than "F" is treated as an order in NARACKI, both for wFraNar and for
        ' wFraNarVo.
        If wFraNar = "F" Then
            With NEben
                .Sifra_oe = wSifOe
                .Sifra_dok = wSifDok
                .Broj_dok = wBrDok

                ' After the three key properties are set, only the state DefiniranOdBaza counts as
                ' a loaded source. Any other state aborts before any target object is filled.
                If .SostObj <> SostDataObj.DefiniranOdBaza Then
                    MsgBox("Ne mozam da podignam od DOKR: " & UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrDok))
                    Return False
                End If
            End With
        Else    'wFraNar = "N"
            With NEbenVo
                .Sifra_oe = wSifOe
                .Sifra_Nar = wSifDok
                .Broj_Nar = wBrDok

                If .SostObj <> SostDataObj.DefiniranOdBaza Then
                    MsgBox("Ne mozam da podignam od NARACKI: " & UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrDok))
                    Return False
                End If
                ' ProektStar is filled only for an order source. For a document source it stays ""
                ' and is later passed to KopirajProektPoz as the old project.
                ProektStar = Konv.ObjVoStr(NEbenVo.Broj_Proekt)
            End With
        End If

        Dim NNova As New BazaDokr 'Instanca za nov dokument
        Dim NNovaVo As New BazaNaracki 'Instanca za nova naracka
        If wFraNarVo = "F" Then
            With NNova  ' Zapisi stavki vo Dokr

                .Sifra_oe = wSifOeVo
                .Sifra_dok = wSifDokVo
                ' The target number comes from SledenBroj, and the state must then be
                ' DefiniranNov. Nothing is stored until Zacuvaj further down.
                .Broj_dok = .SledenBroj()
                If .SostObj <> SostDataObj.DefiniranNov Then
                    MsgBox("Ne mozam da formiram broj na nov dokument vo DOKR: " _
                        & UnvFormat.OeDokBroj(wSifOeVo, wSifDokVo, .Broj_dok))
                    Return False
                End If
                ' For a document target, the copy method depends on the source kind:
                ' KopirajOdDrugObj copies from a document and KopirajOdDrugNar from an order. The
                ' positional flags are passed as they stand.
                If wFraNar = "F" Then
                    .KopirajOdDrugObj(NEben, True, False, False, False, True, _
                       True, "D", True, False)
                Else
                    .KopirajOdDrugNar(NEbenVo, True, False, False, False, True, _
                                    True, False, False, True, "N", False, False, "", "")
                End If
            End With

        Else  'Vo Naracki
            With NNovaVo
                .Sifra_oe = wSifOeVo
                .Sifra_Nar = wSifDokVo
                .Broj_Nar = .SledenBroj()

                If .SostObj <> SostDataObj.DefiniranNov Then
                    MsgBox("Ne mozam da formiram broj na nov dokument vo NARACKI: " _
                        & UnvFormat.OeDokBroj(wSifOeVo, wSifDokVo, .Broj_Nar))
                    Return False
                End If
                ' For an order target, KopirajOdDokr copies from a document source and
                ' KopirajOdDrugObj from an order source.
                If wFraNar = "F" Then
                    .KopirajOdDokr(NEben, True, False, False, False, True, _
                                      True, True)
                Else
                    .KopirajOdDrugObj(NEbenVo, True, False, False, False, True, _
                                      True, True)
                End If
            End With   'NNovaVo 
        End If
        ' Prenos kon bazata 
        ' ************************************************
        If wFraNarVo = "F" Then
            With NNova
                ' Totals are computed before project, customer and date are set and before
                ' Zacuvaj, so the saved record carries them.
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
                .Broj_Proekt = wProektVo
                .Sifra_Kup = wSifKupVo
                .Datum_dok = wDatumDokVo
                ' The user is asked through Msg.Norrelor only after a successful save. A True
                ' answer calls VikniNadvRutina with "EditDok" and kind "F".
                If .Zacuvaj(Greski) Then
                    If Msg.Norrelor("x-izmena-na-vnesen-dok", _
                        UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok), DaNe.Da, True) = True Then
                        Call IzvPreglProekt.VikniNadvRutina("EditDok", .Sifra_oe, .Sifra_dok, .Broj_dok, "F", _
                            .Broj_Proekt, .Sifra_Kup, "", Today, True)
                    End If
                Else
                    MsgBox("Greska pri vnes na dokument: " & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok))
                    Return False
                End If
            End With
        Else            '(WfraNarVo = "N"
            With NNovaVo
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
                .Broj_Proekt = wProektVo
                .Sifra_Kup = wSifKupVo
                .Datum_dok = wDatumDokVo
                If .Zacuvaj(Greski) Then
                    ' Positions are copied only after Zacuvaj, so NNovaVo.NarID is read from the
                    ' saved order. The results of both copy routines are not checked, and
                    ' KopirajDok returns True either way.
                    If DaliKopiPozic = True Then
                        KopirajProektPoz(ProektStar, wProektVo)
                        KopirajStaPozic(NEbenVo.NarID, wProektVo, NNovaVo.Sifra_oe, NNovaVo.Sifra_Nar, _
                                       NNovaVo.Broj_Nar, NNovaVo.NarID)
                    End If
                    If Msg.Norrelor("x-izmena-na-vnesen-dok", _
                        UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar), DaNe.Da, True) = True Then
                        ' Unlike the document branch, the order branch passes wPodTipNar on to the
                        ' edit routine.
                        Call IzvPreglProekt.VikniNadvRutina("EditDok", .Sifra_oe, .Sifra_Nar, .Broj_Nar, "N", _
                            .Broj_Proekt, .Sifra_Kup, wPodTipNar, Today, True)
                    End If
                Else
                    MsgBox("Greska pri vnes na dokument: " & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar))
                    Return False
                End If
            End With
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns True without touching the database when either project number is not positive by
    ''' Konv.TxtVoInt. Otherwise it runs SP_Kopiraj_ProektPoz and returns False only if that throws,
    ''' after showing the message.
    ''' </summary>
    Private Shared Function KopirajProektPoz( _
        ByVal wProektStar As String _
         , ByVal wProektVo As String _
        ) As Boolean
        ' Cel:  Kopira ProektPoz od star proekt vo ProektPoz na nov proekt 
        If Konv.TxtVoInt(wProektStar) <= 0 OrElse Konv.TxtVoInt(wProektVo) <= 0 Then Return True
        Dim b As Boolean = False
        Dim Cmd As SqlClient.SqlCommand
        Dim ImeSqlComm As String
        Try
            Cmd = New SqlClient.SqlCommand
            ImeSqlComm = "SP_Kopiraj_ProektPoz"
            With Cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = ImeSqlComm
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Proekt_Star", wProektStar))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Proekt_Nov", wProektVo))
                .ExecuteNonQuery()
            End With  'cmd
            b = True
        Catch e As Exception
            MsgBox(e.Message)
        End Try
        Return b
    End Function
    ''' <summary>
    ''' Returns True without work unless the new project number and both order ids are positive.
    ''' Otherwise it passes the new order's key fields with the old and new ids to
    ''' SP_Kopiraj_StaPozic.
    ''' </summary>
    Private Shared Function KopirajStaPozic( _
           ByVal wNarIdStar As Integer _
           , ByVal wProektVo As String _
           , ByVal wSifOe As String _
           , ByVal wSifNar As String _
           , ByVal wBrNar As String _
           , ByVal wNarId_Nov As Integer _
           ) As Boolean
        ' Cel:  Kopira StaNarPozic za nova naracka / od stara StaNarPOzic 
        If Konv.TxtVoInt(wProektVo) <= 0 _
            OrElse wNarIdStar <= 0 OrElse wNarId_Nov <= 0 Then Return True
        Dim b As Boolean = False
        Dim Cmd As SqlClient.SqlCommand
        Dim ImeSqlComm As String
        Try
            Cmd = New SqlClient.SqlCommand
            ImeSqlComm = "SP_Kopiraj_StaPozic"
            With Cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = ImeSqlComm
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Proekt_Nov", wProektVo))  'BrProektVo
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", wSifNar))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", wBrNar))
                .Parameters.Add(New SqlClient.SqlParameter("@NarId_Star", wNarIdStar))    'NarIDstar
                .Parameters.Add(New SqlClient.SqlParameter("@NarId_Nov", wNarId_Nov)) 'NarIDNov 
                .ExecuteNonQuery()
            End With  'cmd

            b = True
        Catch e As Exception
            MsgBox(e.Message)
        End Try
        ' b stays False when the procedure throws, since the assignment to True is skipped.
        Return b
    End Function
End Class
