Public MustInherit Class OpstComboBoxSoSifra
    Inherits OpstComboBox

    ''' <summary>
    ''' A code equal to this single space is matched as given and never padded, so an empty record
    ''' can be looked up by it.
    ''' </summary>
    Protected Const KodPrazenZapis As String = " "

    Private bNasTipSifr As OpstSifrovnik.KakovSifrovnikString

    ''' <summary>
    ''' Го чува селектираниот запис
    ''' </summary>
    Protected SelektiranZapis As OpstSifrovnik = Nothing


    Private bDolzSifra As Integer
    ''' <summary>
    ''' wDolzSifra and NasTip go into every record that the Dodaj overloads with a code and name
    ''' create.
    ''' </summary>
    Public Sub New(ByVal KojKomboStil As ComboBoxStyle, ByVal DaliSortiran As Boolean, ByVal NasTip As OpstSifrovnik.KakovSifrovnikString, ByVal wPagackiPriVlez As Boolean, ByVal wDolzSifra As Integer)

        MyBase.New(KojKomboStil, DaliSortiran, wPagackiPriVlez)

        bNasTipSifr = NasTip
        bDolzSifra = wDolzSifra

    End Sub

    ''' <summary>
    ''' Dodava zapis vo komboto so sifra kako string
    ''' </summary>
    Public Sub Dodaj(ByVal Sifra As String, ByVal Ime As String)

        Me.Items.Add(New OpstSifrovnik(Sifra, Ime, bNasTipSifr, bDolzSifra))

    End Sub

    ''' <summary>
    ''' Dodava zapis vo komboto so sifra kako int
    ''' </summary>
    Public Sub Dodaj(ByVal Sifra As Integer, ByVal Ime As String)

        Me.Items.Add(New OpstSifrovnik(Sifra.ToString, Ime, bNasTipSifr, bDolzSifra))

    End Sub

    ''' <summary>
    ''' Дава можност за додавање на готов запис од класата
    ''' </summary>
    ''' <param name="EdenZapis">Целиот запис</param>
    Public Sub Dodaj(ByVal EdenZapis As OpstSifrovnik)

        ' The record is added as it is, so its own type and length are kept rather than this
        ' combo's.
        Me.Items.Add(EdenZapis)

    End Sub

    ''' <summary>
    ''' Оваа метода го нулира селектираниот запис
    ''' </summary>
    Public Sub ResetirajSelektiranZapis()

        SelektiranZapis = Nothing

    End Sub

    ''' <summary>
    ''' Целосно го расчистува комбото и меѓувредноста од селектираниот запис
    ''' </summary>
    Public Sub BrisiCelaLista()

        ' The selected record is cleared along with the items, so SelektiranaSifra and
        ' SelektiranoIme return "" afterwards.
        SelektiranZapis = Nothing
        Items.Clear()
        Text = ""

    End Sub

    ''' <summary>
    ''' Кажува дали сифрата има водечки нули
    ''' </summary>
    ''' <returns>Вистина ако сифрата има водечки нули</returns>
    ''' <remarks>Наследниците враќаат True доколку сифрата треба да се дополни со водечки нули</remarks>
    Protected Overridable Function VodeckiNuli(ByVal Sifrata As String) As Boolean

        VodeckiNuli = False

    End Function

    ''' <summary>
    ''' Ја враќа должината на сифра за овој сифрарник
    ''' </summary>
    Protected Overridable Function SirinaSifra() As Integer

        SirinaSifra = 1

    End Function

    ''' <summary>
    ''' Го одбира записот кој има точно зададената сифра
    ''' </summary>
    ''' <param name="Sifra">Бараната сифра</param>
    ''' <returns>Дали е одбран запис</returns>
    ''' <remarks>Ако нема таков запис, селекцијата и текстот се бришат</remarks>
    Public Function OdberiZapisTocnaSifra(ByVal Sifra As String) As Boolean

        ' This is an exact match only. On failure the stored record and the text are cleared, but
        ' SelectedItem is not changed.
        If CistoOdberiZapis(Sifra, True, False, False) = False Then
            ResetirajSelektiranZapis()
            Text = ""

            Return False
        Else
            ' The text shows only the name, while OnValidating writes ToString.
            Text = CType(SelectedItem, OpstSifrovnik).Ime

            Return True
        End If

    End Function

    Public Function OdberiZapis(ByVal Sifra As Integer, ByRef DelOdSifra As Boolean) As Boolean

        ' Integer.ToString gives no leading zeros, so any padding depends on VodeckiNuli.
        Return OdberiZapis(Sifra.ToString, DelOdSifra)

    End Function

    Public Function OdberiZapis(ByVal Sifra As String, Optional ByRef DelOdSifra As Boolean = False) As Boolean

        ' Unlike OdberiZapisTocnaSifra, a failed search leaves the selection and text as they
        ' were.
        Return CistoOdberiZapis(Sifra, True, DelOdSifra, True)

    End Function

    Private Function CistoOdberiZapis(ByVal Sifrata As String, ByVal DaliDaSeSelektira As Boolean, ByRef DelOdSifra As Boolean, ByVal DaliProbaPoDelOdSifra As Boolean) As Boolean

        Dim bSifra As String

        If Sifrata = KodPrazenZapis Then
            bSifra = Sifrata
        ElseIf VodeckiNuli(Sifrata) Then
            ' The code is brought to the SirinaSifra width only when the subclass asks for it, so
            ' it can equal the stored codes.
            bSifra = TekProm.SrediSifra(Sifrata, SirinaSifra)
        Else
            bSifra = Sifrata
        End If


        ' All items are searched for an exact code before any prefix search. With items "12" and
        ' "1" in that order, searching "1" selects "1", not "12".
        For Each ZaporedenZapis As OpstSifrovnik In Items
            If ZaporedenZapis.Sifra = bSifra Then
                If DaliDaSeSelektira Then SelectedItem = ZaporedenZapis
                DelOdSifra = False
                Return True
            End If
        Next

        If Not DaliProbaPoDelOdSifra Then
            DelOdSifra = False
            Return False
        End If

        For Each ZaporedenZapis As OpstSifrovnik In Items
            If ZaporedenZapis.Sifra.StartsWith(bSifra) Then
                If DaliDaSeSelektira Then SelectedItem = ZaporedenZapis
                DelOdSifra = True
                Return True
            End If
        Next


        ' DelOdSifra is not written on this path, so the caller's value stays as passed.
        Return False

    End Function

    ''' <summary>
    ''' Го одбира првиот запис чие име почнува со зададеното
    ''' </summary>
    ''' <returns>Дали е најден запис</returns>
    Public Function OdberiZapisPoIme(ByVal Ime As String) As Boolean

        Return CistoOdberiZapisPoIme(Ime, True)

    End Function

    ''' <summary>
    ''' Работи само со селекцијата
    ''' </summary>
    ''' <returns>Повратна вредност за тоа дали е најден запис</returns>
    Private Function CistoOdberiZapisPoIme(ByVal Ime As String, ByVal DaliDaSeSelektira As Boolean) As Boolean

        ' Both sides are upper-cased, so the match ignores case, and the first match in list order
        ' wins.
        Dim Imeee As String = Ime.ToUpper

        For Each ZaporedenZapis As OpstSifrovnik In Items
            If ZaporedenZapis.Ime.ToUpper.StartsWith(Imeee) Then
                If DaliDaSeSelektira Then SelectedItem = ZaporedenZapis
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Одбира запис чие име го содржи зададениот дел од име
    ''' </summary>
    ''' <param name="Ime">Име кое треба да се најде</param>
    ''' <returns>Дали најден запис</returns>
    Public Function OdberiZapisPoDelOdIme(ByVal Ime As String) As Boolean

        Return CistoOdberiZapisPoDelIme(Ime, True)

    End Function

    ''' <summary>
    ''' Работи само со селекција
    ''' </summary>
    ''' <returns>Дали е најден запис</returns>
    Private Function CistoOdberiZapisPoDelIme(ByVal Ime As String, ByVal DaliDaSeSelektira As Boolean) As Boolean

        Dim Imeee As String = Ime.ToUpper

        For Each ZaporedenZapis As OpstSifrovnik In Items
            ' InStr returns 0 when the part is absent and a 1-based position otherwise.
            If InStr(ZaporedenZapis.Ime.ToUpper, Imeee) <> 0 Then
                If DaliDaSeSelektira Then SelectedItem = ZaporedenZapis
                Return True
            End If
        Next

        Return False

    End Function

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        ' With nothing chosen, the first item becomes the stored record, while SelectedItem itself
        ' stays unchanged.
        If SelektiranZapis Is Nothing Then
            If Items.Count = 0 Then
                SelektiranZapis = Nothing
                Text = ""
                Exit Sub
            Else
                SelektiranZapis = CType(Items(0), OpstSifrovnik)
            End If
        End If

        Text = SelektiranZapis.ToString
    End Sub

    ''' <summary>
    ''' Принудно се одбира запис при селекција на индексот
    ''' </summary>
    Private Sub OpstSifComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedIndexChanged

        ' This keeps the stored record in step with the list. An index of -1 gives Nothing here.
        SelektiranZapis = CType(SelectedItem, OpstSifrovnik)

    End Sub

    Public Function SelektiranaSifra() As String

        ' Never returns Nothing, so callers can compare the result directly.
        If SelektiranZapis Is Nothing Then
            Return ""
        Else
            Return SelektiranZapis.Sifra
        End If

    End Function

    Public Function SelektiranoIme() As String

        If SelektiranZapis Is Nothing Then
            Return ""
        Else
            Return SelektiranZapis.Ime
        End If

    End Function

End Class
