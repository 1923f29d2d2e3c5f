' Edits a list of mapping rows in a grid with six columns: three code columns, each followed by
' its name column. Rows come from the shared MojAvtKontArtMap object. Its DodeliOdObj event, and
' OdPocetok after Odnovo, copy the object's Stavki into a private array and refill the grid,
' ending with a blank row. On acceptance, ProveriStavki rejects duplicate KontAvtKont/KontArt
' pairs, rebuilds Stavki from the non-blank rows and assigns it back to the object. Focus events
' on the three code boxes set bGridAktiven, which MozePreviewNavig reads.
Option Strict On 
Option Explicit On 

Public Class MaskAvtKontArtMap
    ''' <summary>
    ''' True while one of the three code edit boxes has focus and False once it is left;
    ''' MozePreviewNavig refuses preview navigation while it is True.
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    ''' <summary>
    ''' The form's own copy of the rows; it is filled from the object in
    ''' MojAvtKontArtMap_DodeliOdObj and rebuilt from the grid in ProveriStavki.
    ''' </summary>
    Private Stavki() As BazaAvtKontArtMap.StrArtKontMap
    Private WithEvents MojAvtKontArtMap As WTrgP.BazaAvtKontArtMap
    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaAvtKontArtMap, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)


        InitializeComponent()

        MojAvtKontArtMap = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()

        Dim Gus10px As New Font(TekProm.fontTekNum, 10), Str10px As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovBezGroup()
        lstSostav = New NasLstEd("sostav", 30, 120, 550, 370, Nothing, True, Gus10px, Str10px)
        With lstSostav
            .PocniCrtanje()

            .DodajKolona("KontAvtKont", resTek.GetStrRob("p-kontavtkont"), txtKontAvtKont, 70, False, Nothing)
            .DodajKolona("ImeKontAvtKont", resTek.GetStrRob("Ime"), txtImeKontAvtKont, 150, True, Nothing)

            .DodajKolona("KontArt", resTek.GetStrRob("p-kontart"), txtKontArt, 70, False, Nothing)
            .DodajKolona("ImeKontArt", resTek.GetStrRob("Ime"), txtImeKontArt, 150, True, Nothing)

            .DodajKolona("KontKniz", resTek.GetStrRob("p-kontkniz"), txtKontKniz, 70, False, Nothing)
            .DodajKolona("ImeKontKnizi", resTek.GetStrRob("Ime"), txtImeKontKnizi, 150, True, Nothing)

            .DodajRedica()

            .ZavrsiCrtanje()

            ' The grid calls OdiVoNovRed when the cursor moves to another row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            ' The focus handlers are attached after drawing and before Pocni starts the grid.
            DodajHandleri()

            .MozeBrisenjeRed = True

            .Pocni()
        End With
        ' The edit text boxes bound to the columns are added to the form together with the grid.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstSostav, txtKontAvtKont, txtImeKontAvtKont, txtKontArt, txtImeKontArt, txtKontKniz, txtImeKontKnizi})

    End Sub

	Private Sub DodajHandleri()
		' Za nastani koj dozvoluvaat bez disciplina
		' pustanje na komandi vo meniata.
        AddHandler Me.txtKontAvtKont.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtKontKniz.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtKontArt.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtKontAvtKont.Leave, AddressOf Pole_Enter
        AddHandler Me.txtKontKniz.Leave, AddressOf Pole_Enter
        AddHandler Me.txtKontArt.Leave, AddressOf Pole_Enter
	End Sub

	Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = False
	End Sub

	Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = True
	End Sub

    ''' <summary>
    ''' Ignores the row number and always allows the move, after calling ForsCepnat on the shared
    ''' object.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojAvtKontArtMap.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtKontAvtKont


		' Bidejki Objektot MojaMapa se dozvoluva da se edituva 
		' od maskata, Sebe novo se povikuva operatorot
		' za da go povika chitanjeto i dodeluvanjeto zosto prazniot
		' obj nema da se dodeli.
        MojAvtKontArtMap.SebePodigni()


    End Sub

    Protected Overrides Sub OdPocetok()

        ' Odnovo resets the object, then the grid is refilled directly from the object's current
        ' Stavki.
        MojAvtKontArtMap.Odnovo()
        MojAvtKontArtMap_DodeliOdObj()

    End Sub

    Private Sub MojAvtKontArtMap_DodeliOdObj() Handles MojAvtKontArtMap.DodeliOdObj
        Dim i As Integer, JaPostav As Integer
        With MojAvtKontArtMap
            ' JaPostav is the upper bound; for an empty object array it is -1, so the copy below
            ' is empty, the loop does not run and the grid holds only the blank row.
            JaPostav = ubound(.Stavki)

            ReDim Stavki(JaPostav)

            ' Copies elements 0 to JaPostav into the newly sized array.
            Array.Copy(.Stavki, Stavki, JaPostav + 1)
        End With
        Dim DodRed() As String

        lstSostav.PocniCrtanje()
        lstSostav.BrisiLista()
        For i = 0 To JaPostav
            DodRed = New String() {Stavki(i).KtoAvtKont, Stavki(i).ImeKtoAvtKont, Stavki(i).KtoArt, Stavki(i).ImeKtoArt, Stavki(i).KtoKniz, Stavki(i).ImeKtoKniz}
            lstSostav.DodajRedica(DodRed)
        Next
        ' A blank row is appended after the data for entering a new mapping.
        lstSostav.DodajRedica()
        lstSostav.ZavrsiCrtanjeBezFokus()
        lstSostav.PocniBezFokus()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean

        Return ProveriStavki()

    End Function

    Private Function ProveriStavki() As Boolean
        Dim PoslRed As Integer

		' Ova pocnuva proverka dali ima isti KontAvtKont vo roba ili nabavka
		' po okrecuvanje na redot. Zosto moze da ja ima istata vo obata
		' (vo greska) ama komplet rec samo eden put moze da ima.

        PoslRed = lstSostav.BrojNaRedici
        Dim red1 As Integer, red2 As Integer, stvKtoAvtKont As String, ktoavtkont As String, kontroba As String, ktoart As String
        ' Every row is compared with each later row; a pair counts as a duplicate only when both
        ' KontAvtKont and KontArt match after trimming. For example, if rows 2 and 5 both hold 100
        ' and 200, the message shows "r. 2, 5", and nothing is passed to the object.
        For red1 = 1 To PoslRed
            stvKtoAvtKont = CStr(lstSostav.Pole("KontAvtKont", red1)).Trim
			kontroba = CStr(lstSostav.Pole("KontArt", red1)).Trim
            If stvKtoAvtKont <> "" Then

                For red2 = red1 + 1 To PoslRed
                    ktoavtkont = CStr(lstSostav.Pole("KontAvtKont", red2)).Trim
                    ktoart = CStr(lstSostav.Pole("KontArt", red2)).Trim

                    If stvKtoAvtKont = ktoavtkont AndAlso kontroba = ktoart Then
                        Msg.Por("IstiRedovi", "r. " & red1.ToString & ", " & red2.ToString)
                        Return False
                    End If
                Next
            End If
        Next

        ' Starts empty, so a grid with no rows hands the object an empty array.
        ReDim Stavki(-1)

        If PoslRed > 0 Then
            Dim i As Integer
            Dim StIdx As Integer = -1, StIdxFor As Integer
			' Sized for every grid row and trimmed after the loop.
			ReDim Stavki(PoslRed)
            For i = 1 To PoslRed

                ' Rows with a blank KontAvtKont, including the trailing blank row, are dropped
                ' together with their other fields.
                If CStr(lstSostav.Pole("KontAvtKont", i)).Trim <> "" Then

                    StIdx += 1 ' okreni nov red vo Stavki.
                    StIdxFor = StIdx ' zasto ne sum sikuren da ima menuvanje na StIdx vo FOR

                    Stavki(StIdxFor).KtoAvtKont = CStr(lstSostav.Pole("KontAvtKont", i)).Trim
                    Stavki(StIdxFor).ImeKtoAvtKont = CStr(lstSostav.Pole("ImeKontAvtKont", i)).Trim
                    Stavki(StIdxFor).KtoArt = CStr(lstSostav.Pole("KontArt", i)).Trim
                    Stavki(StIdxFor).ImeKtoArt = CStr(lstSostav.Pole("ImeKontArt", i)).Trim
                    Stavki(StIdxFor).KtoKniz = CStr(lstSostav.Pole("KontKniz", i)).Trim
                    Stavki(StIdxFor).ImeKtoKniz = CStr(lstSostav.Pole("ImeKontKnizi", i)).Trim
                End If
            Next
            ' StIdx ends at the last filled index. For example, 4 rows with row 3 blank give StIdx
            ' 2, so three elements remain. If every row is blank, StIdx is -1 and the array
            ' becomes empty.
            ReDim Preserve Stavki(StIdx) 'Namestuvanje na stvarniot broj na redici
        End If

        With MojAvtKontArtMap

            .Stavki = Stavki

        End With

        Return True

    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while a code edit box is focused.
        If bGridAktiven Then Return False

        Return True

    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-avtkont", "a-ktoan"}
    End Function


    Private Sub txtKontAvtKont_ImamVrednost() Handles txtKontAvtKont.ImamPrivrVrednost

    End Sub

    Private Sub PrikDodPolinja()


    End Sub


End Class
