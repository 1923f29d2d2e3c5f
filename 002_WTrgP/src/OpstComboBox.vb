Public Class OpstComboBox
    Inherits ComboBox

    Private WithEvents MeniDesenKlik As ContextMenu


#Region "Сетирање на вредности"

    Private bDelOdKluc As Boolean = False
    Private bForsEnabled As Boolean = False

    Protected Vnesol As String = ""
    Protected KogaVnesol As DateTime = Now

    ''' <summary>
    ''' True доколку листата се отвора при влез во комбото
    ''' </summary>
    Private bPagackiPriVlez As Boolean

#End Region


    ''' <summary>
    ''' This overload always opens the list on entry.
    ''' </summary>
    Public Sub New(ByVal KojKomboStil As ComboBoxStyle, ByVal DaliSortiran As Boolean)

        ' The menu must exist before NewCombo, because SrediDesnoMeni adds items to it.
        MeniDesenKlik = New ContextMenu
        NewCombo(KojKomboStil, DaliSortiran, True)

    End Sub

    Public Sub New(ByVal KojKomboStil As ComboBoxStyle, ByVal DaliSortiran As Boolean, ByVal PagackiPriVlez As Boolean)

        MeniDesenKlik = New ContextMenu
        NewCombo(KojKomboStil, DaliSortiran, PagackiPriVlez)

    End Sub

    ''' <summary>
    ''' Ги поставува основните својства на комбото
    ''' </summary>
    ''' <param name="KojKomboStil">Стилот на комбото</param>
    ''' <param name="DaliSortiran">Дали листата е сортирана</param>
    ''' <param name="PagackiPriVlez">Дали при влез во комбото ќе се отвори листата</param>
    Private Sub NewCombo(ByVal KojKomboStil As ComboBoxStyle, ByVal DaliSortiran As Boolean, ByVal PagackiPriVlez As Boolean)


        DropDownStyle = KojKomboStil
        Sorted = DaliSortiran
        bPagackiPriVlez = PagackiPriVlez
        SrediDesnoMeni()


    End Sub

    ''' <summary>
    ''' Го поставува десен клик мени
    ''' </summary>
    Private Sub SrediDesnoMeni()

        With MeniDesenKlik.MenuItems
            .Add(New MenuItem(resTek.GetStrRob("m-refresh"), AddressOf Me.OsveziOdTabela))

        End With

        Me.ContextMenu = MeniDesenKlik

    End Sub

    ''' <summary>
    ''' Повторно ги полни податоците од табелата
    ''' </summary>
    Public Sub OsveziOdTabela(ByVal sender As Object, ByVal e As EventArgs)

        ' True forces a reload even when the list is already filled.
        NapolniPodatoci(True, False)

    End Sub



    Private Function ComboBoxVoRed() As Boolean


        Return True

    End Function


    Private Sub OpstComboBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter

        ' NapolnetVeke returns True in this class, so entry passes True as OdEnter unless a
        ' subclass overrides it.
        If NapolnetVeke() Then
            NapraviPriVlez(True, False)
        Else
            NapraviPriVlez(False, False)
        End If

    End Sub

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        ' A click always asks for the list to open, whatever bPagackiPriVlez says.
        NapraviPriVlez(False, True)
        MyBase.OnClick(e)
    End Sub

    ''' <summary>
    ''' Ги полни податоците при влез и по потреба ја отвора листата
    ''' </summary>
    Protected Sub NapraviPriVlez(ByVal UslovnoPolni As Boolean, ByVal BaramDropDown As Boolean)

        ' The typed text and its time are reset on every entry and click.
        Vnesol = ""
        KogaVnesol = Now

        NapolniPodatoci(False, UslovnoPolni)
        If bPagackiPriVlez OrElse BaramDropDown Then
            Me.DroppedDown = True
        End If

    End Sub


    ''' <summary>
    ''' Ги полни податоците во листата
    ''' </summary>
    Protected Overridable Sub NapolniPodatoci(ByVal ForsPolnenje As Boolean, ByVal OdEnter As Boolean)

    End Sub


    ''' <summary>
    ''' Кажува дали комбото е веќе полнето
    ''' </summary>
    ''' <returns>Вистина доколку е полнето</returns>
    ''' <remarks>Оригинално враќа True</remarks>
    Protected Overridable Function NapolnetVeke() As Boolean


        NapolnetVeke = True

    End Function

    ''' <summary>
    ''' Префрлање на грид, се повикува со F12
    ''' </summary>
    Protected Overridable Sub PrefrliSeNaGrid()

    End Sub


#Region "Својства и функции на формата"
    ''' <summary>
    ''' Исклучува проверка на клучеви
    ''' </summary>
    ''' <value>True доколку не сака да го провери пристапниот клуч</value>
    ''' <returns>Вистина доколку клучот не се проверува</returns>
    Public Property DelOdKluc() As Boolean
        Get
            Return bDelOdKluc
        End Get
        Set(ByVal Value As Boolean)
            bDelOdKluc = Value
        End Set
    End Property

    ''' <summary>
    ''' Принудно овозможување
    ''' </summary>
    Public Property ForsEnabled() As Boolean
        Get
            Return bForsEnabled
        End Get
        Set(ByVal Value As Boolean)


            bForsEnabled = Value

        End Set
    End Property


#End Region


    ''' <summary>
    ''' Обработува притиснати копчиња; F12 префрла на грид
    ''' </summary>
    Private Sub OpstComboBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown


        Select Case e.KeyCode
            ' Enter and Escape are left to KeyPress, so they neither reload nor open the list.
            Case Keys.Enter
            Case Keys.Escape
            Case Else

                ' Alt and Ctrl combinations are skipped so shortcuts do not open the list.
                If Not (e.Alt OrElse e.Control) Then


                    Select Case e.KeyCode
                        Case Keys.F12
                            PrefrliSeNaGrid()
                        ' These function keys are ignored; F1 is not listed and opens the list
                        ' like other keys.
                        Case Keys.F2, Keys.F3, Keys.F4, Keys.F5, Keys.F6, Keys.F7, Keys.F8, Keys.F9, Keys.F10, Keys.F11

                        Case Else
                            ' Any other key, arrows included, fills without forcing and opens the
                            ' list.
                            NapolniPodatoci(False, False)
                            Me.DroppedDown = True

                    End Select
                End If

        End Select

    End Sub


    ''' <summary>
    ''' Enter префрла на следната контрола, Escape ја затвора листата
    ''' </summary>
    Private Sub OpstComboBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        Select Case e.KeyChar

            Case ControlChars.Cr
                ' The Tab moves focus to the next control in tab order; Handled keeps the Enter
                ' from reaching the combo.
                SendKeys.Send("" & ControlChars.Tab)
                e.Handled = True
            Case Chr(27)
                If DroppedDown = True Then
                    DroppedDown = False
                End If
                e.Handled = True

        End Select

    End Sub

    Private Sub OpstComboBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

        ' The list is closed so it does not stay open after focus moves away.
        DroppedDown = False

    End Sub


End Class
