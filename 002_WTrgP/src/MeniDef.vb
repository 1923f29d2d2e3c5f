Option Strict Off
Option Explicit On

Public Class MeniDef
	
	''' <summary>
	''' Toolbar action codes. This array is parallel to ToolSliki and must always have the same
	''' length.
	''' </summary>
	Private Shared ToolMeni() As String
	''' <summary>
	''' Icon keys. ToolSliki(i) belongs to ToolMeni(i); some keys differ from the action code at the
	''' same index.
	''' </summary>
	Private Shared ToolSliki() As String
	
	Private Shared ToolMeniAuto() As String
	Private Shared ToolSlikiAuto() As String
	
	''' <summary>
	''' Startup menu. InicDefMenija leaves it in place; PostaviPrvoMeniMdi copies it into
	''' MeniMdi(0).
	''' </summary>
	Private Shared MeniMdiPocetno() As String
	Private Shared MeniMdiPocetnoPrivKor() As String
	Private Shared MeniMdi1() As String
	Private Shared MeniMdi2() As String
	Private Shared MeniMdi3() As String
	Private Shared MeniMdi4() As String
	Private Shared MeniMdi5() As String
	Private Shared MeniMdi6() As String
	Private Shared MeniMdi7() As String
	Private Shared MeniMdi8() As String
	Private Shared MeniMdi9() As String
	Private Shared MeniMdi10() As String
	Private Shared MeniMdi11() As String
    Private Shared MeniMdiX() As String
    Private Shared MeniMdiX2() As String
    Private Shared MeniMdiProd() As String
    '--------------------------- 31.03.2008
	'Dodatni menija
	Private Shared MeniDod1() As String '&Нивелација   ->  = MeniMdi3
	Private Shared MeniDod2() As String '&Дефиниции
	Private Shared MeniDod3() As String
	Private Shared MeniDod4() As String '&Попис
	Private Shared MeniDod5() As String '&Преглед попис
	Private Shared MeniDod6() As String '&Отв.ст.сред.
	Private Shared MeniDod7() As String '&Компензации
    Private Shared MeniDod8() As String '&Печ.док.
    Private Shared MeniDod9() As String
    Private Shared MeniDod10() As String '&Каса, Банка
    Private Shared MeniDod11() As String
    Private Shared MeniDod12() As String
    Private Shared MeniDod13() As String '&Продажни места
    Private Shared MeniDod14() As String '&Подел. арт.
    Private Shared MeniDod15() As String '&Ценопок. на комин.
    Private Shared MeniDod16() As String '&Базен амбалажа
    Private Shared MeniDod17() As String '&Клиенти
    Private Shared MeniDod18() As String '&ФИ-табеларно
    Private Shared MeniDod19() As String '&Нар.во пос. опш.
    Private Shared MeniDod20() As String '&Менаџ.по гр.орг.
    Private Shared MeniDod21() As String
    Private Shared MeniDod22() As String
    Private Shared MeniDod23() As String
    Private Shared MeniDod24() As String
    Private Shared MeniDod25() As String
    Private Shared MeniDod26() As String
    Private Shared MeniDod27() As String '&Подел. ком. и парт.
    Private Shared MeniDod28() As String
    Private Shared MeniDod29() As String
    Private Shared MeniDod30() As String '&Евиденција амбал.
    Private Shared MeniDod31() As String '&Нарачки
    Private Shared MeniDod32() As String
    Private Shared MeniDod33() As String '&Извештаи за пр.па
    Private Shared MeniDod34() As String '&Кафана
    Private Shared MeniDod35() As String '&Залихи до Трговец
    Private Shared MeniDod36() As String
    Private Shared MeniDod37() As String
    Private Shared MeniDod38() As String
    Private Shared MeniDod39() As String
    Private Shared MeniDod40() As String
    Private Shared MeniDod41() As String '&Конс. материјали
    Private Shared MeniDod42() As String '&Фин.одбивања
    Private Shared MeniDod43() As String '&Факт. коментар
    Private Shared MeniDod44() As String '&Менаџмент извеш.
    Private Shared MeniDod45() As String '&Магацин извешт.
    Private Shared MeniDod46() As String '&Трг. книга
    Private Shared MeniDod47() As String '&Планирање на це-
    Private Shared MeniDod48() As String '&Зборни фактури
    Private Shared MeniDod49() As String '&Услови на комин.
    Private Shared MeniDod50() As String '&SalesToTrade
    Private Shared MeniDod51() As String
    Private Shared MeniDod52() As String
    Private Shared MeniDod53() As String
    Private Shared MeniDod54() As String
    Private Shared MeniDod55() As String
    Private Shared MeniDod56() As String
    Private Shared MeniDod57() As String
    Private Shared MeniDod58() As String
    Private Shared MeniDod59() As String
    Private Shared MeniDod60() As String
    Private Shared MeniDod61() As String
    Private Shared MeniDod62() As String
    Private Shared MeniDod63() As String
    Private Shared MeniDod64() As String
    Private Shared MeniDod65() As String
    Private Shared MeniDod66() As String
    Private Shared MeniDod67() As String
    Private Shared MeniDod68() As String
    Private Shared MeniDod69() As String
    Private Shared MeniDod70() As String
    Private Shared MeniDod71() As String
    Private Shared MeniDod72() As String
    Private Shared MeniDod73() As String
    Private Shared MeniDod74() As String
    Private Shared MeniDod75() As String
    Private Shared MeniDod76() As String
    Private Shared MeniDod77() As String
    Private Shared MeniDod78() As String
    Private Shared MeniDod79() As String
    Private Shared MeniDod80() As String
    Private Shared MeniDod81() As String
    Private Shared MeniDod82() As String
    Private Shared MeniDod83() As String
    Private Shared MeniDod84() As String
    Private Shared MeniDod85() As String
    Private Shared MeniDod86() As String '&Услови на месни
    Private Shared MeniDod87() As String
    Private Shared MeniDod88() As String
    Private Shared MeniDod89() As String
    Private Shared MeniDod90() As String
    Private Shared MeniDod91() As String
    Private Shared MeniDod92() As String
    Private Shared MeniDod93() As String
    Private Shared MeniDod94() As String
    Private Shared MeniDod95() As String
    Private Shared MeniDod96() As String
    'Ново Мени V.2.0
	Private Shared MeniMdi()() As String
    '----- V2.0 24.01.2011
	Private Shared MeniMdiDodatni()() As String
	''' <summary>
	''' Menu set for the SamoX profile. DodajOdzemiMoznost never changes it.
	''' </summary>
	Private Shared MeniMdiSamoX()() As String
    ''' <summary>
    ''' Menu set for the sales team. It is changed only when Zemi.MeniProdDali is "D".
    ''' </summary>
    Private Shared MeniMdiSamoProd()() As String

    Private Shared KMeni1() As String 'Документ
    Private Shared KMeni2() As String 'Артикли
    Private Shared KMeni3() As String
    Private Shared KMeni4() As String
    Private Shared KMeni5() As String
    Private Shared KMeni6() As String
    Private Shared KMeni7() As String
    Private Shared KMeni8() As String
    Private Shared KMeni9() As String
	
	''' <summary>
	''' Nine tile slots by convention. The Inic methods and PostaviPraznoMeniKvadr all build exactly
	''' nine.
	''' </summary>
	Private Shared MeniKvadr()() As String 'Ново Мени V.2.0
	Private Shared MeniPrazen() As String  'кога корисникот нема мени
	''' <summary>
	''' Tiles for the SamoX profile. Slots 0 and 1 hold MeniMdiX and MeniMdiX2; the rest hold
	''' MeniPrazen.
	''' </summary>
	Private Shared MeniKvadrSamoX()() As String 'Ново Мени V.2.0
	''' <summary>
	''' Sales-team tiles. Slot 0 holds MeniMdiProd, the same array as MeniMdiSamoProd(0).
	''' </summary>
	Private Shared MeniKvadrSamoProd()() As String 'Ново Мени Продажба V.2.21
	
	''' <summary>
	''' Maps action code to icon file name. It is Nothing until InicPrazniMenija or InicDefMenija
	''' creates it.
	''' </summary>
	Private Shared SlikiMap As System.Collections.Hashtable
    Public Shared htMoznostiMap As New System.Collections.Hashtable
    ''' <summary>
    ''' True once InicSlikiMap has filled the current map. Reset whenever a new map is created.
    ''' </summary>
    Private Shared SlikiteSeInicirani As Boolean = False

    ''' <summary>
    ''' ToolMeni and ToolSliki are parallel. Both have 25 entries, and ToolSliki(i) is the icon key
    ''' for ToolMeni(i). An icon key need not equal its action code. Add or remove entries in both
    ''' arrays at the same index. "prazno" sits at index 0 in both, and "separ" entries are
    ''' separator slots.
    ''' </summary>
    Private Shared Sub DefToolBar()
        ReDim ToolMeni(24)
        ToolMeni(0) = "prazno"
        ToolMeni(1) = "a-matdok"
        ToolMeni(2) = "a-findok"
        ToolMeni(3) = "separ"
        ToolMeni(4) = "a-kalk"
        ToolMeni(5) = "a-ispfakt"
        ToolMeni(6) = "separ"
        ToolMeni(7) = "a-katart"
        ToolMeni(8) = "a-kartart"
        ToolMeni(9) = "a-tekzal"
        ToolMeni(10) = "a-analmatdok"
        ToolMeni(11) = "a-AMD-brz"
        ToolMeni(12) = "separ"
        ToolMeni(13) = "a-komint"
        ToolMeni(14) = "a-kartkup"
        ToolMeni(15) = "a-kartdob"
        ToolMeni(16) = "a-analfindok"
        ToolMeni(17) = "a-specifkup"
        ToolMeni(18) = "a-specifdob"
        ToolMeni(19) = "a-pregl_nalozi"
        ToolMeni(20) = "a-kasa"
        ToolMeni(21) = "a-otv-rabnal"
        ToolMeni(22) = "a-pregl_narac"
        ToolMeni(23) = "a-lpopis"
        ToolMeni(24) = "a-devfri"

        ReDim ToolSliki(24)
        ToolSliki(0) = "prazno"
        ToolSliki(1) = "a-matdok"
        ToolSliki(2) = "a-findok"
        ToolSliki(3) = "separ"
        ToolSliki(4) = "a-kalk"
        ToolSliki(5) = "a-ispfakt"
        ToolSliki(6) = "separ"
        ToolSliki(7) = "a-kartart"
        ToolSliki(8) = "a-art"
        ToolSliki(9) = "a-tekzal"
        ToolSliki(10) = "a-analmatdok"
        ToolSliki(11) = "68"
        ToolSliki(12) = "separ"
        ToolSliki(13) = "people"
        ToolSliki(14) = "a-kartkup"
        ToolSliki(15) = "a-kartdob"
        ToolSliki(16) = "a-analfindok"
        ToolSliki(17) = "a-specifkup"
        ToolSliki(18) = "a-specifdob"
        ToolSliki(19) = "89"
        ToolSliki(20) = "a-kasa"
        ToolSliki(21) = "a-otv_rabnal"
        ToolSliki(22) = "a-sledi"
        ToolSliki(23) = "a-vnes_popL"
        ToolSliki(24) = "4"
    End Sub

    ''' <summary>
    ''' The same parallel layout as DefToolBar, with a different tail. ReduciranToolBar never
    ''' filters this pair.
    ''' </summary>
    Private Shared Sub DefToolBarAuto()
        ReDim ToolMeniAuto(24)
        ToolMeniAuto(0) = "prazno"
        ToolMeniAuto(1) = "a-matdok"
        ToolMeniAuto(2) = "a-findok"
        ToolMeniAuto(3) = "separ"
        ToolMeniAuto(4) = "a-kalk"
        ToolMeniAuto(5) = "a-ispfakt"
        ToolMeniAuto(6) = "separ"
        ToolMeniAuto(7) = "a-katart"
        ToolMeniAuto(8) = "a-kartart"
        ToolMeniAuto(9) = "a-tekzal"
        ToolMeniAuto(10) = "a-analmatdok"
        ToolMeniAuto(11) = "a-AMD-brz"
        ToolMeniAuto(12) = "separ"
        ToolMeniAuto(13) = "a-komint"
        ToolMeniAuto(14) = "a-kartkup"
        ToolMeniAuto(15) = "a-kartdob"
        ToolMeniAuto(16) = "a-analfindok"
        ToolMeniAuto(17) = "a-specifkup"
        ToolMeniAuto(18) = "a-specifdob"
        ToolMeniAuto(19) = "a-pregl_nalozi"
        ToolMeniAuto(20) = "a-kasa"
        ToolMeniAuto(21) = "a-autoauto"
        ToolMeniAuto(22) = "a-servis_auto-delovi"
        ToolMeniAuto(23) = "a-servis_auto-fakt"
        ToolMeniAuto(24) = "a-servis_auto-zatv"

        ReDim ToolSlikiAuto(24)
        ToolSlikiAuto(0) = "prazno"
        ToolSlikiAuto(1) = "a-matdok"
        ToolSlikiAuto(2) = "a-findok"
        ToolSlikiAuto(3) = "separ"
        ToolSlikiAuto(4) = "a-kalk"
        ToolSlikiAuto(5) = "a-ispfakt"
        ToolSlikiAuto(6) = "separ"
        ToolSlikiAuto(7) = "a-kartart"
        ToolSlikiAuto(8) = "a-art"
        ToolSlikiAuto(9) = "a-tekzal"
        ToolSlikiAuto(10) = "a-analmatdok"
        ToolSlikiAuto(11) = "68"
        ToolSlikiAuto(12) = "separ"
        ToolSlikiAuto(13) = "people"
        ToolSlikiAuto(14) = "a-kartkup"
        ToolSlikiAuto(15) = "a-kartdob"
        ToolSlikiAuto(16) = "a-analfindok"
        ToolSlikiAuto(17) = "a-specifkup"
        ToolSlikiAuto(18) = "a-specifdob"
        ToolSlikiAuto(19) = "89"
        ToolSlikiAuto(20) = "a-kasa"
        ToolSlikiAuto(21) = "a-autoauto"
        ToolSlikiAuto(22) = "a-servis_auto-delovi"
        ToolSlikiAuto(23) = "a-servis_auto-fakt"
        ToolSlikiAuto(24) = "a-servis_auto-zatv"
    End Sub

    ''' <summary>
    ''' Leaves one "prazno" entry in each array so callers never get an empty or Nothing toolbar.
    ''' </summary>
    Private Shared Sub PrazenToolBar()
        ReDim ToolMeni(0)
        ToolMeni(0) = "prazno"
        ReDim ToolSliki(0)
        ToolSliki(0) = "prazno"
    End Sub

	''' <summary>
	''' Sets the state used when no user menu is loaded. Every collection is filled, so the getters
	''' never return Nothing. MeniMdi gets only MeniMdi1. The submenu, SamoX and SamoProd
	''' collections get one MeniPrazen each. ToolMeniAuto and ToolSlikiAuto are left as they were,
	''' which is Nothing if InicDefMenija never ran.
	''' </summary>
	Public Shared Sub InicPrazniMenija()
		
		'мени за почеток - празно
		PrazenToolBar() 'обезбедување на празна листа
		
        Dim MeniMdiPrazen(0) As String
        MeniMdiPrazen(0) = "a-meni-prazen"
		' All placeholder slots below share this one array object.
		MeniPrazen = MeniMdiPrazen
        'default mdi
		DefMeniMdi1()
		' MeniMdi gets a single menu, so DodajEdnoMeniMdi with wIndexNula True has a slot 0 to
		' replace.
		ReDim MeniMdi(0)
		MeniMdi(0) = MeniMdi1
        'dodatni
        ReDim MeniMdiDodatni(0)
		MeniMdiDodatni(0) = MeniPrazen
        'samo X
        ReDim MeniMdiSamoX(0)
		MeniMdiSamoX(0) = MeniPrazen
        'samo prodazba
        ReDim MeniMdiSamoProd(0)
		MeniMdiSamoProd(0) = MeniPrazen
		
		
        'промени мени MDI
        'kvart
        ReDim MeniKvadr(8) 'each one is a vector with submeni
		MeniKvadr(0) = MeniPrazen
		MeniKvadr(1) = MeniPrazen
		MeniKvadr(2) = MeniPrazen
		MeniKvadr(3) = MeniPrazen
		MeniKvadr(4) = MeniPrazen
		MeniKvadr(5) = MeniPrazen
		MeniKvadr(6) = MeniPrazen
		MeniKvadr(7) = MeniPrazen
		MeniKvadr(8) = MeniPrazen
		
        'Kvadr MeniKvadrSamoX
        ReDim MeniKvadrSamoX(8)
        MeniKvadrSamoX(0) = MeniPrazen
        MeniKvadrSamoX(1) = MeniPrazen
        MeniKvadrSamoX(2) = MeniPrazen
        MeniKvadrSamoX(3) = MeniPrazen
        MeniKvadrSamoX(4) = MeniPrazen
        MeniKvadrSamoX(5) = MeniPrazen
        MeniKvadrSamoX(6) = MeniPrazen
        MeniKvadrSamoX(7) = MeniPrazen
        MeniKvadrSamoX(8) = MeniPrazen

        'Kvadr MeniKvadrProd
        ReDim MeniKvadrSamoProd(8)
        MeniKvadrSamoProd(0) = MeniPrazen
        MeniKvadrSamoProd(1) = MeniPrazen
        MeniKvadrSamoProd(2) = MeniPrazen
        MeniKvadrSamoProd(3) = MeniPrazen
        MeniKvadrSamoProd(4) = MeniPrazen
        MeniKvadrSamoProd(5) = MeniPrazen
        MeniKvadrSamoProd(6) = MeniPrazen
        MeniKvadrSamoProd(7) = MeniPrazen
        MeniKvadrSamoProd(8) = MeniPrazen


        'Инит на мапата за слики
        SlikiMap = New System.Collections.Hashtable
		SlikiteSeInicirani = False
		
	End Sub
	
	''' <summary>
	''' MeniMdi1, MeniMdiPocetno and MeniMdiPocetnoPrivKor all use header "a-meni1". A
	''' DodajOdzemiMoznost call on "a-meni1" changes whichever of them sits in MeniMdi at that
	''' moment. This must run before PostaviPrvoMeniMdi, which reads the two startup variants.
	''' </summary>
	Private Shared Sub DefMeniMdi1()
		
		ReDim MeniMdi1(28)
        MeniMdi1(0) = "a-meni1" '&Почетно (2.1)
        MeniMdi1(1) = "a-kraj" '&Крај (2.1)
        MeniMdi1(2) = "a-edit_xml" '&Содржина на датотека
        MeniMdi1(3) = "-"
		MeniMdi1(4) = "a-password" '&Менувај лозинка
		MeniMdi1(5) = "a-privil" '&Приватни права
		MeniMdi1(6) = "a-privorgtip" '&Дозволена организација
		MeniMdi1(7) = "a-priv-koncept" '&Privilegii konceptni
		MeniMdi1(8) = "a-privfilt_oper" '&Privilegii po filteri
        MeniMdi1(9) = "a-kor_po_grupi" '&Privilegii po filteri
        MeniMdi1(10) = "a-dozvorgart" '&Дозволена орг.арт.
        MeniMdi1(11) = "-"
		MeniMdi1(12) = "a-konfceni" '&Конфигурација
        MeniMdi1(13) = "a-prom_logo" '&Промена на лого
		MeniMdi1(14) = "a-konfdat" '&Настани на датотеки
		MeniMdi1(15) = "-"
		MeniMdi1(16) = "a-log" '&Лог на системски настани
		MeniMdi1(17) = "-"
		MeniMdi1(18) = "a-postav-brnal" '&Поставувања
		MeniMdi1(19) = "a-sledenbrdok" '&Следно бр. на документи
        MeniMdi1(20) = "a-konfigizm" '&Config file
        MeniMdi1(21) = "a-site1sif" '&Sifrarnici
        MeniMdi1(22) = "a-truncatelog" '&Прочисти логови
        MeniMdi1(23) = "a-backupbaza" '&Backup база
        MeniMdi1(24) = "-"
		MeniMdi1(25) = "a-tekopc" '&Тековен компјутер
        MeniMdi1(26) = "a-akt-levo" '&Активни на лево
        MeniMdi1(27) = "-"
        MeniMdi1(28) = "a-logoff-on" '&Login / LogOut
		
		'mdi za pocetno
		ReDim MeniMdiPocetno(10)
        MeniMdiPocetno(0) = "a-meni1" '&Почетно (2.1)
        MeniMdiPocetno(1) = "a-kraj" '&Крај (2.1)
		MeniMdiPocetno(2) = "-"
		MeniMdiPocetno(3) = "a-password" '&Менувај лозинка
        MeniMdiPocetno(4) = "-"
        MeniMdiPocetno(5) = "a-tekopc" '&Тековен компјутер
        MeniMdiPocetno(6) = "a-site1sif" '&Sifrarnici
        MeniMdiPocetno(7) = "-"
        MeniMdiPocetno(8) = "a-truncatelog" '&Прочисти логови
        MeniMdiPocetno(9) = "-"
		MeniMdiPocetno(10) = "a-logoff-on" '&Login / LogOut
		

		
		'mdi za pocetno PrivKor
		ReDim MeniMdiPocetnoPrivKor(5)
        MeniMdiPocetnoPrivKor(0) = "a-meni1" '&Почетно (2.1)
        MeniMdiPocetnoPrivKor(1) = "a-kraj" '&Крај (2.1)
		MeniMdiPocetnoPrivKor(2) = "-"
		MeniMdiPocetnoPrivKor(3) = "a-password" '&Менувај лозинка
        MeniMdiPocetnoPrivKor(4) = "-"
        '--------- Only for PrivKor --------
        MeniMdiPocetnoPrivKor(5) = "a-about" '&Информации
		
		
	End Sub
	
	''' <summary>
	''' Builds the full menu set. Each menu array holds its header code in element 0, then its
	''' items. "-" marks a separator. A code ending in "+" refers to a submenu: the part before "+"
	''' must equal element 0 of one array in MeniMdiDodatni. For example, "a-pecdok+" refers to
	''' MeniDod8. Recreates SlikiMap and clears its flag at the end, so InicSlikiMap has to run
	''' again after this.
	''' </summary>
	Public Shared Sub InicDefMenija()
		
		    DefToolBar()
			DefToolBarAuto()
			
			DefMeniMdi1()
			
			ReDim MeniMdi2(19)
            MeniMdi2(0) = "a-meni2" '&Артикли
            MeniMdi2(1) = "a-katart" '&Артикли
            MeniMdi2(2) = "a-komint" '&Комитенти
            MeniMdi2(3) = "a-kobjekt" '&Објекти
            MeniMdi2(4) = "a-patnik" '&Патници
            MeniMdi2(5) = "a-tarifi" '&Даночни тарифи
            MeniMdi2(6) = "a-grupi" '&Групи
            MeniMdi2(7) = "a-podgr" '&Подгрупи
            MeniMdi2(8) = "a-kathier" '&Хиерархија
            MeniMdi2(9) = "-"
            MeniMdi2(10) = "a-orged" '&Организациони делови
            MeniMdi2(11) = "a-tipdok" '&Типови документи
            MeniMdi2(12) = "a-tipnal" '&Типови налози
            MeniMdi2(13) = "a-ktoan" '&Конта
            MeniMdi2(14) = "a-podel_art+" '&Подела на артикли
            MeniMdi2(15) = "a-podel_komint+" '&Подела комитенти
            MeniMdi2(16) = "-"
            MeniMdi2(17) = "a-drugimat+" '&Други мат.ознаки
            MeniMdi2(18) = "-"
            ' "a-meni3+" resolves to MeniDod1, which is the MeniMdi3 array itself.
            MeniMdi2(19) = "a-meni3+" '&Нивелација
			
			ReDim MeniMdi3(17)
            MeniMdi3(0) = "a-meni3" '&Нивелација (2.4)
            MeniMdi3(1) = "a-pregart" '&Артикли (2.4)
            MeniMdi3(2) = "a-pregkomint" '&Комитенти (2.4)
            MeniMdi3(3) = "a-pregobj" '&Објекти (2.4)
            MeniMdi3(4) = "a-pregpatnik" '&Патници (2.4)
            MeniMdi3(5) = "a-pregtar" '&Даночни тарифи (2.4)
            MeniMdi3(6) = "a-preggr" '&Групи (2.4)
            MeniMdi3(7) = "a-pregpgr" '&Подгрупи (2.4)
            MeniMdi3(8) = "a-pregkathier" '&Хиерархија (2.4)
            MeniMdi3(9) = "-"
            MeniMdi3(10) = "a-pregorg" '&Организациони делови (2.4)
            MeniMdi3(11) = "a-pregtipdok" '&Типови документи (2.4)
            MeniMdi3(12) = "a-pregtipnal" '&Типови налози (2.4)
            MeniMdi3(13) = "a-pregkto" '&Конта (2.4)
            MeniMdi3(14) = "a-pregl_podart+" '&Подела на артикли (2.4)
            MeniMdi3(15) = "a-pregl_podkom+" '&Подела на комитенти (2.4)
            MeniMdi3(16) = "-"
            MeniMdi3(17) = "a-pdrugimat+" '&Други мат.ознаки (2.4)
			
	        ReDim MeniMdi4(25)
        	MeniMdi4(0) = "a-meni4" '&Материјални документи (1.1)
	        MeniMdi4(1) = "a-matdok" '&Документи (2.5)
	        MeniMdi4(2) = "a-findok" '&Финансиски документи (2.3)
          	MeniMdi4(3) = "a-profak" '&Профактури (2.18)
          	MeniMdi4(4) = "-"
          	MeniMdi4(5) = "a-devkalk" '&Дев.ден.-калкулации (2.20)
          	MeniMdi4(6) = "a-devfri" '&Дев.ден.-фактури (2.20)
            MeniMdi4(7) = "a-devnar" '&Дев.ден.-најави (2.20)
            MeniMdi4(8) = "-"
      	    MeniMdi4(9) = "a-zprerab" '&Записник за пренос (2.6)
          	MeniMdi4(10) = "-"
          	MeniMdi4(11) = "a-storno" '&Сторно од бруто прод.(2.6)
          	MeniMdi4(12) = "a-pecdok+" '&Печатање докуметни (2.7)
	        MeniMdi4(13) = "-"
            MeniMdi4(14) = "a-nalogotv" '&Налози за отпис
	        MeniMdi4(15) = "-"
	        MeniMdi4(16) = "a-obrpopisi+" 'Попис (2.9)
            MeniMdi4(17) = "-"
            MeniMdi4(18) = "a-knigatrg" '&Трг.книга(саморазвој) (1.7)
            MeniMdi4(19) = "-"
            MeniMdi4(20) = "a-kompenzacii+" '&Компензации (2.11)
            MeniMdi4(21) = "-"
            MeniMdi4(22) = "a-fin_razl+" 'Фин.разлики (2.12)
            MeniMdi4(23) = "-"
            MeniMdi4(24) = "a-blagajna+" 'Каса (Благајна) (2.19)
	        MeniMdi4(25) = "-"
			
	        ReDim MeniMdi5(24)
			MeniMdi5(0) = "a-meni5" ' Анализи (1.2)
	        MeniMdi5(1) = "a-kartart" '&Картица на артиклот (3.1)
	        MeniMdi5(2) = "a-tekzal" '&Тековен залихи (3.1)
	        MeniMdi5(3) = "a-ZalMMO_Treb+" '&Потреб. за зал-МОО (3.29)
	        MeniMdi5(4) = "a-zal_ponar" '&Залихи при нарачка (3.22)
	        MeniMdi5(5) = "a-promart" '&Промет по артикли 1.3
	        MeniMdi5(6) = "a-analmatdok" '&Анал.мат.документи (1.6)
	        MeniMdi5(7) = "a-AMD-brz" '&Анал. Брз Извештај (3.15)
	        MeniMdi5(8) = "a-listarabat" 'Листа на ост. рабати за приоритетни
            MeniMdi5(9) = "a-anal_naracki" '&Анал.Нарачки (2.15)
            MeniMdi5(10) = "a-anal_rabnal" '&Анал.Рабни Налози (2.16)
            MeniMdi5(11) = "a-anal_devkalk" '&Анал.Дев.Калкулации(2.20)
            MeniMdi5(12) = "a-anal_devfakt" '&Анал.Дев.Фактури(2.20)
	        MeniMdi5(13) = "a-sostart" ' % состав на артикл (3.3)
	        MeniMdi5(14) = "a-izv_prom_ceni" ' & Промена на цени - извест (8.02)
            MeniMdi5(15) = "a-promtar" '&Промени на даночни тарифи
            MeniMdi5(16) = "a-odjava" ' престани да се подржува (2.04.2004)
	        MeniMdi5(17) = "a-cenovnik" '&Ценовник на артикли (8.06)
	        MeniMdi5(18) = "a-det_preg_matdok" '&Детален преглед мат. док. (1.6.04.3)
	        MeniMdi5(19) = "a-trg_kniga_gl+" '&Трг. книга
            MeniMdi5(20) = "a-aktivnosti" '&Активности (2.33)
            MeniMdi5(21) = "a-ORC_podok" 'Подобрување на оперативност на ЦПП
            MeniMdi5(22) = "a-prom_fix_ceni"
            MeniMdi5(23) = "a-sumpregl_podok" 'Посебни дозволувања
            MeniMdi5(24) = "a-AMD_vreme" '&Анализа на матичен документ по време
			
	        ReDim MeniMdi6(18)
        	MeniMdi6(0) = "a-meni6" '&Финансиско пословање (2.2)
	        MeniMdi6(1) = "a-kartkup" '&Карт.за комитент (3.10)
	        MeniMdi6(2) = "a-kartdob"  'Издавач 08.2022
        	MeniMdi6(3) = "a-kart_orged" 'Кредитен и Дебитен рејтинг 07.2022
        	MeniMdi6(4) = "a-specifkup" '&Спец.за комитент (3.10)
	        MeniMdi6(5) = "a-specifdob" 'Обврски кон Издавачи 08.2022
	        MeniMdi6(6) = "a-speckom_zanaplata" '&Специф за наплата (3.10)
	        MeniMdi6(7) = "a-napl" '&Наплата (3.10)
	        MeniMdi6(8) = "a-speckta" '&Специф. по смет. на трговец (3.26)
	        MeniMdi6(9) = "a-analfindok" '&Аналитика на фин. документи (1.18)
	        MeniMdi6(10) = "a-sp_otvstav+" 'Спец.отв.ставки (1.19)
	        MeniMdi6(11) = "a-nepl_fakt" ' Неплатени документи (1.19.5.2)
            MeniMdi6(12) = "a-knfakt" 'Комерц. и Фин. Фактури
            MeniMdi6(13) = "a-dfi"
            MeniMdi6(14) = "a-ocek_realiz" 'Сумарна очекувана реализација
            MeniMdi6(15) = "a-komp_anfin_gk" 'Аналитика на фин. документи
            MeniMdi6(16) = "a-spor_matfin" 'Споредба помеѓу матични и финанс. документи
            MeniMdi6(17) = "a-krsvaznost" 'Пресметка на КРС врзаност
            MeniMdi6(18) = "a-anal_komp" 'Анализа на Компензации
			
	        ReDim MeniMdi7(7)
        	MeniMdi7(0) = "a-meni7" '&Подесувања (2.5)
	        MeniMdi7(1) = "a-pregmatnal" '&Преглед на Матични Документи (2.5)
	        MeniMdi7(2) = "a-nalog" '&Налози за финансиски документи(2.6)
	        MeniMdi7(3) = "a-specmatnal" '&Специфични за Довод Нал. (2.5)
	        MeniMdi7(4) = "a-specnal" '&Специфични за Рабни Налози (2.6)
            MeniMdi7(5) = "a-neazur_dok" '&Неажурирани документи
            MeniMdi7(6) = "a-prombrnal" 'Промени на бр. на матични документи (2.28)
            MeniMdi7(7) = "a-smenibrnal" 'Сменување на номер на финанс. документ
			
            ReDim MeniMdi8(15)
            MeniMdi8(0) = "a-meni8" '&Други работи (2.6)
            MeniMdi8(1) = "a-azurdok" '&Ажурирање документи (2.6)
            MeniMdi8(2) = "a-promcen" '&Промена на цени
            MeniMdi8(3) = "a-promcenaproc" '&Промена на цени - проценти
            MeniMdi8(4) = "a-promcenagrid" '&Промена на цени - работи
            MeniMdi8(5) = "a-otvkniz" 'Отворање на книжење (2.6)
            MeniMdi8(6) = "a-promkniz" 'Промена на книжење (2.6)
            MeniMdi8(7) = "a-raskn" 'Раскнижување (2.28)
            MeniMdi8(8) = "a-export" '&Експорт (2.8)
            MeniMdi8(9) = "-"
            MeniMdi8(10) = "a-cenpokomint+" '&Ценопочви на комитент (2.33)
            MeniMdi8(11) = "-"
            MeniMdi8(12) = "a-finzatv" 'Фин.рабни налози
            MeniMdi8(13) = "a-finotv" 'Фин.отв.рабни налози
            MeniMdi8(14) = "a-zatvnal" 'Фискална каса
            MeniMdi8(15) = "a-kursnirazl" 'Курсни разлики 14.08.2006
			
	        ReDim MeniMdi9(9)
	        MeniMdi9(0) = "a-meni9" '&Сервисни проц. (2.14)
            MeniMdi9(1) = "a-pec_etik+" '&Печатење на етикети
            MeniMdi9(2) = "a-virman" 'Виман налог (2.21)
            MeniMdi9(3) = "-"
            MeniMdi9(4) = "a-konscanpal" 'Консолидација од сканирани налози - патници
            MeniMdi9(5) = "a-nar-odscanpal" 'Нарачки од сканирани налози - патници
            MeniMdi9(6) = "-"
            MeniMdi9(7) = "a-matkonobj" 'Консолидација на мат. документи за истиот објект
            MeniMdi9(8) = "a-barajdok" 'Барање на документи
            MeniMdi9(9) = "a-art_promlok" 'Промена на локација и ажурирање на артикли
			
	        ReDim MeniMdi10(2)
        	MeniMdi10(0) = "a-meni10" '&Помош и Контакт (2.9)
        	MeniMdi10(1) = "a-pomos" '&Помош во работењето (2.9)
        	MeniMdi10(2) = "a-about" '&Информации (2.9)
			
	        ReDim MeniMdi11(25)
        	MeniMdi11(0) = "a-meni11" '&Продажба
        	MeniMdi11(1) = "a-toplistavred" '&Топ листа на довер.купувачи
        	MeniMdi11(2) = "a-toplistakup" '&Топ листа на купувачи
        	MeniMdi11(3) = "a-toprealiz" '&Реализација на купувач
        	MeniMdi11(4) = "a-vkrs_pokom" '&Вкрстени продажби (4.18)
        	MeniMdi11(5) = "a-prodart_komint" '&Купувачи на артикл
        	MeniMdi11(6) = "a-vkrs_poart" '&Вкрстени продажби по артикли (4.18)
        	MeniMdi11(7) = "a-toplistaopt" '&Топ листа на артикли
            MeniMdi11(8) = "a-toplistaorg" '&Топ листа на организациони делови
            MeniMdi11(9) = "a-prod_pokup_pomes" '&Продажба по купувачи/период (4.16)
        	MeniMdi11(10) = "a-prodsovrat" '&Продажб.и Враќањ(4.1)
        	MeniMdi11(11) = "-"
        	MeniMdi11(12) = "a-razlceni" '&Разл.цени за ист артикл (4.4)
        	MeniMdi11(13) = "a-nulaprod" '&Нулев. прод. (4.11)
        	MeniMdi11(14) = "a-prod_po_dob" '&Продажба по добавувач (4.13)
            MeniMdi11(15) = "-"
            MeniMdi11(16) = "a-brand_pomes" '&Бренд - мајка (4.21)
            MeniMdi11(17) = "a-top_pod2" '&Топ листа на трговци (4.21)
            MeniMdi11(18) = "a-prod_obj_pomes" '&Продажба по објекти (4.22)
            MeniMdi11(19) = "a-prodnapl_komint" 'Продажба по комитенти (4.22)
        	MeniMdi11(20) = "a-prod_ponabC" 'Продажба по набавна цена на артикл (4.21)
            MeniMdi11(21) = "-" 'separator
            MeniMdi11(22) = "a-analfindok_naplata" '&Анал.фин.док - наплата 2016
            MeniMdi11(23) = "-" '2016
            MeniMdi11(24) = "a-kumul_prod" '&Кумулирана Продажба
            MeniMdi11(25) = "a-marza_devkalk" '&Маржа по девизна калкулација
		   
            ReDim MeniMdiX(8)
            MeniMdiX(0) = "a-menix" 'Продагба
            MeniMdiX(1) = "a-nar_pat" '&Нарачки на патници
            MeniMdiX(2) = "a-anal_naracki" '&Анал. Нарачки (2.15)
            MeniMdiX(3) = "a-naracka_scan" '&Сканирање на нарачка (2.15)
            MeniMdiX(4) = "a-prevz-od-baza" 'Префрлање на подаци од Access во SQL
            MeniMdiX(5) = "a-pregl_napl" 'Преглед на наплата - побарувања
            MeniMdiX(6) = "a-kartkup" 'Преглед на наплата - побарувања
            MeniMdiX(7) = "a-specifkup" 'Преглед на наплата - побарувања
            MeniMdiX(8) = "a-tekzal" '&Тековни залихи
	       
            ReDim MeniMdiX2(9)
            MeniMdiX2(0) = "a-meni-mat" '&Попис
            MeniMdiX2(1) = "a-katart" '&Артикли
            MeniMdiX2(2) = "a-komint" '&Комитенти
            MeniMdiX2(3) = "a-pregart" '&Артикли
            MeniMdiX2(4) = "a-pregkomint" '&Комитенти
            MeniMdiX2(5) = "a-orged" '&Орг.делови
            MeniMdiX2(6) = "a-tipdok" '&Типови док.
            MeniMdiX2(7) = "a-tipnal" '&Типови нал.
            MeniMdiX2(8) = "a-ktoan" '&Смет.план
            MeniMdiX2(9) = "a-nalogotv" '&Нал.за отпис
			
            ReDim MeniMdiProd(10)
            MeniMdiProd(0) = "a-menip" '&Продажба
            MeniMdiProd(1) = "a-raskn" 'Раскнижување
            MeniMdiProd(2) = "a-matkonobj" '&Рабни нал-консол.
            MeniMdiProd(3) = "a-export" '&Експорт
            MeniMdiProd(4) = "a-promcen" '&Промена на цени
            MeniMdiProd(5) = "a-izv_prom_ceni" '&Изв.пром.на цени
            MeniMdiProd(6) = "a-sostart" '&Состав на а-л
            MeniMdiProd(7) = "a-tekzal" '&Тековни залихи
            MeniMdiProd(8) = "a-kartart" '&Картица
            MeniMdiProd(9) = "a-analmatdok" '&Анализи
            MeniMdiProd(10) = "a-konscanpal" '&Префрлање во Рабен
            ' Zemi.MeniProdMatDok is read only here. A later change takes effect only when
            ' InicDefMenija runs again.
            If Zemi.MeniProdMatDok = "D" Then
                UnvPole.DodajElementBaza(MeniMdiProd, "a-matdok") '&Док
            End If
			
            'submeni
            MeniDod1 = MeniMdi3
            ReDim MeniDod2(20)
            MeniDod2(0) = "a-pdrugimat" '&Други математички ознаки (2.30?)
            MeniDod2(1) = "a-pregregion" '&Региони (2.4)
            MeniDod2(2) = "a-pr_gr_orged" '&Групи на Орг.Делови (2.4)
            MeniDod2(3) = "a-pregmark" '&Марки (2.4)
            MeniDod2(4) = "a-pr_sostav" '&Состав на артикл (2.4)
            MeniDod2(5) = "a-matpreg_trg_kniga" 'Трг.книга
            MeniDod2(6) = "a-preg_krslista" 'Курс листа
            MeniDod2(7) = "a-preg_cbroevi" '&Складови (2.4)
            MeniDod2(8) = "a-preg_grad" '&Градови
            MeniDod2(9) = "a-preg_klas" '&Класи (2.4)
            MeniDod2(10) = "a-preg_granal" '&Гранки (2.4)
            MeniDod2(11) = "a-preg_sint" '&Синтетички конта (2.4)
            MeniDod2(12) = "a-pr_nivo" 'Готови - Суровини
            MeniDod2(13) = "a-preg_grnar" '&Групации на нарачки (2.4)
            MeniDod2(14) = "a-preg_tipnar" 'Типови нарачки
            MeniDod2(15) = "a-pregl_tippercen" 'Типови проценти
            MeniDod2(16) = "a-pr_ambal" 'Ambalaza
            MeniDod2(17) = "a-preg_komart" 'Komint-Art
            MeniDod2(18) = "a-preg_katlisti" '&Категории на листи
            MeniDod2(19) = "a-pregcrrkodovi" 'Црни кодови
            MeniDod2(20) = "a-pr_gr_kup" 'Групи комитенти
	        
            ReDim MeniDod3(27)
            MeniDod3(0) = "a-drugimat" '&Други матем.ознаки (2.4)
            MeniDod3(1) = "a-gregion" '&Региони (2.4)
            MeniDod3(2) = "a-divizii" '&Групи на Орг.Делови (2.4)
            MeniDod3(3) = "a-grorg" '&Групи на Орг.Делови (2.4)
            MeniDod3(4) = "a-mark" '&Марки (2.4)
            MeniDod3(5) = "a-sostav" '&Состав на артикл (2.4)
            MeniDod3(6) = "a-kurs_lista" '&Trg.Kniga - PP (2.4)
            MeniDod3(7) = "a-cbroevi" '&Складови (2.4)
            MeniDod3(8) = "a-grad" '&Градови (2.4)
            MeniDod3(9) = "a-tip_narac" 'Типови нарачки
            MeniDod3(10) = "a-nivo" 'Готови - Суровини
            MeniDod3(11) = "a-klas" '&Класи (2.4)
            MeniDod3(12) = "a-granal" '&Гранки (2.4)
            MeniDod3(13) = "a-sint" '&Синтетички конта (2.4)
            MeniDod3(14) = "a-grnar" '&Групации на нарачки (2.4)
            MeniDod3(15) = "a-banki" '&Групации на нарачки (2.4)
            MeniDod3(16) = "a-kbanki" '&Групации на нарачки (2.4)
            MeniDod3(17) = "a-fixtekst-n" 'Слогови на фискални текстови
            MeniDod3(18) = "a-fixtekst" 'Фискални текстови
            MeniDod3(19) = "a-ambal" 'Ambalaza
            MeniDod3(20) = "a-komart_altsif" 'Ambalaza
            MeniDod3(21) = "a-prevoznik" 'Prevoznici
            MeniDod3(22) = "a-katlisti" '&Категории на листи
            MeniDod3(23) = "a-grupaweb" 'Web shop
            MeniDod3(24) = "a-podgrweb" 'Web shop
            MeniDod3(25) = "a-pdrugimat+" 'Drugi matem.oznaki
            MeniDod3(26) = "a-crrkodovi" 'Црни кодови
            MeniDod3(27) = "a-spremac" 'Пресметка и спремање R-1
            ReDim MeniDod4(21)
            MeniDod4(0) = "a-obrpopisi" '&Попис - преглед (2.9)
            MeniDod4(1) = "a-blan_pop_lista" '&Нови листи
            MeniDod4(2) = "a-popis" '&Попис - внес (2.9)
            MeniDod4(3) = "a-lpopis" '&Листи на попис (2.12)
            MeniDod4(4) = "a-rpopis" '&Рачно внесување
            MeniDod4(5) = "-" '&Зам. на податоци на листа
            MeniDod4(6) = "a-zpopis" '&Зам. на податоци на листа
            MeniDod4(7) = "-" '&Рачно внесување
            MeniDod4(8) = "a-opopis" '&Рачно внесување
            MeniDod4(9) = "-" 'Загуба на зал. при попис
            MeniDod4(10) = "a-genpop" 'Генерирање на стави-попис (3.1)
            MeniDod4(11) = "-" 'Загуба на зал. при попис
            MeniDod4(12) = "a-od-scanpal" 'Оперативен дел - патници
            MeniDod4(13) = "-"
            MeniDod4(14) = "a-preg_popisi" '&Преглед на документи (3.23)
            MeniDod4(15) = "a-lista_popis" '&Преглед на документи (3.23)
            MeniDod4(16) = "a-art_popis" 'Артикли - попис
            MeniDod4(17) = "a-kusok_visok_popis" '2016
            MeniDod4(18) = "a-zaliha_popis" '3.26)
            MeniDod4(19) = "a-manjak_poceni" ' (3.26)
            MeniDod4(20) = "a-art_vo_popis" 'Артикли во попис
            MeniDod4(21) = "a-spor_popisi" 'Споредба на попис
            ReDim MeniDod5(8)
            MeniDod5(0) = "a-preg_popisi_se" '3.23 Преглед на попис - секвенција
            MeniDod5(1) = "a-preg_popisi"
            MeniDod5(2) = "a-lista_popis" '&Преглед на документи (3.23)
            MeniDod5(3) = "a-art_popis" 'Артикли - попис
            MeniDod5(4) = "a-kusok_visok_popis" '2016
            MeniDod5(5) = "a-zaliha_popis" '3.26)
            MeniDod5(6) = "a-manjak_poceni" ' (3.26)
            MeniDod5(7) = "a-art_vo_popis" 'Артикли во попис
            MeniDod5(8) = "a-spor_popisi" 'Споредба на попис
            ReDim MeniDod6(2)
            MeniDod6(0) = "a-sp_otvstav" '&Отв.ст.сред. (3.18)
            MeniDod6(1) = "a-kup" 'с
            MeniDod6(2) = "a-dob" 'д
            ReDim MeniDod7(3)
            MeniDod7(0) = "a-kompenzacii" '&Компензации (2.11)
            MeniDod7(1) = "a-komp_sost" '&Состав на комп. ст. (2.11)
            MeniDod7(2) = "a-komp_pec" '&Печатење на комп. (2.11)
            MeniDod7(3) = "a-komp_anal" '&Анал. на Компензации
            ReDim MeniDod8(12)
            MeniDod8(0) = "a-pecdok" '&Материјали (2.7)
            MeniDod8(1) = "a-ispfakt" '&Фактури (2.7)
            MeniDod8(2) = "a-kalk" '&Калкулации (2.7)
            MeniDod8(3) = "a-pr_dev_kalk" '&Девизни калк.(2.20)
            MeniDod8(4) = "a-pec_dev_fra" '&Девизни фракт.(2.20)
            MeniDod8(5) = "a-pec_devprofakt" '&Девизна Профактура (9.24)
            MeniDod8(6) = "a-naracka_scan" '&Сканирање на нарачка
            MeniDod8(7) = "a-podg_narac" '&Подготовка на нарачка
            MeniDod8(8) = "a-pec_rabnal" '&Печ.на раб.налози (2.21)
            MeniDod8(9) = "a-odob_zadol" 'Одобровање на задолж.
            MeniDod8(10) = "a-pec_odobzadol_poart" 'Одобровање на задолж. - Артикли
            MeniDod8(11) = "a-pec_konsdok" '&Печ.конс.мат.док (2.22)
            MeniDod8(12) = "a-pec_klist" 'Јавувања конкурс
            ReDim MeniDod9(9)
            MeniDod9(0) = "a-fin_razl" '&Нови Фин.Разлики (2.12.2004)
            MeniDod9(1) = "a-vnes_finrazl" '&Рачен внес нова Фин.разлика
            MeniDod9(2) = "a-upr_kart" '&Картица на артиклот за НЕ (2.12.2004)
            MeniDod9(3) = "a-upr-grupa" '&Групи на фин.разлики (2.12.2004)
            MeniDod9(4) = "a-pregl_finrazl" '&Преглед на Нови Фин.Разлики (2.12.2004)
            MeniDod9(5) = "a-anal_finrazl" '&Анал. на матични документи за нова фин. разлика (2.12.2004)
            MeniDod9(6) = "-" 'separator
            MeniDod9(7) = "a-pocnabceni"
            MeniDod9(8) = "a-pregpoc_nabC"
            MeniDod9(9) = "a-obr-kniz-razl-fin"
            ReDim MeniDod10(13)
            MeniDod10(0) = "a-blagajna" '&Каса, Банка (2.19)
            MeniDod10(1) = "a-kasa" '&Каса (1.13)
            MeniDod10(2) = "a-blag_izv" '&Изводи (2.19)
            MeniDod10(3) = "a-anal_kasovi" '&Анал. Каса (2.19)
            MeniDod10(4) = "a-zb_kaspregl" '&Зб. Преглед (2.19)
            MeniDod10(5) = "a-kasa_primi" '&Вкупно примено (2.19)
            MeniDod10(6) = "-"
            MeniDod10(7) = "a-nalogotv" '&Налози за отпис
            MeniDod10(8) = "a-zatvnal" '&Фискални рабни налози.
            MeniDod10(9) = "a-rabfisc" 'Извешт фискални рабни налози
            MeniDod10(10) = "-"
            MeniDod10(11) = "a-devkasa" '&Евиденција на дев. каса (7.2003)
            MeniDod10(12) = "a-knzblag" 'Книжење на БГ нал
            MeniDod10(13) = "a-prov_knz_nal_blag" 'Проверка на документ поврзан со благ. нал
            ReDim MeniDod11(6)
            MeniDod11(0) = "a-plan" '&Планирање (2.21)
            MeniDod11(1) = "a-plan-az" '&Внес план за Артикл (2.21)
            MeniDod11(2) = "a-plan-az-god" '&Внес план за Артикл (2.21)
            MeniDod11(3) = "a-plan_real_period" '&Планови-Реализ. (5.07.06)
            MeniDod11(4) = "a-plan_pomes" '&Планови-по месец (5.07.06)
            MeniDod11(5) = "a-pr_planovi" '&Планови - проучување (5.07.06)
            MeniDod11(6) = "a-planrabat" 'Рабат на планирана реализација
            ReDim MeniDod12(19)
            MeniDod12(0) = "a-proiz" 'Производствен процес
            MeniDod12(1) = "a-otv-rabnal" 'Отварање на раб. налози
            MeniDod12(2) = "a-treb-proiz" 'Планирање на количини
            MeniDod12(3) = "a-priem-proiz" 'Прием на производство
            MeniDod12(4) = "a-anal_rabnal" 'Анализа на раб.налози
            MeniDod12(5) = "a-pec_rabnal" 'Печ.на раб.налози (2.21)
            MeniDod12(6) = "-"
            MeniDod12(7) = "a-sostav" 'Состав на готов производ
            MeniDod12(8) = "a-pr_sostav" 'Промена на суровини
            MeniDod12(9) = "a-semi_fix" 'Семи фиксирани трошоци
            MeniDod12(10) = "a-smeni" 'Евиденција на смени
            MeniDod12(11) = "-"
            MeniDod12(12) = "a-pvopo_rabnal" 'ПВ ОПОРЕЗИВ ПРОМЕТ
            MeniDod12(13) = "a-pregl_fixtros" 'Фиксни трошоци
            MeniDod12(14) = "a-potr_norm" 'Планирана потрошувачка
            MeniDod12(15) = "a-potr_sur" 'Прегл на потр. суровини
            MeniDod12(16) = "a-proizv_votek" 'Произв. во текот.залихи
            MeniDod12(17) = "a-pregl_sema_fixtros" 'Сумарно пред. трошоци
            MeniDod12(18) = "a-kalo_razl" '&Калкулации за разлики за пренос
            MeniDod12(19) = "a-ceni_otst" 'Цени од производство во ЦО
            ReDim MeniDod13(7)
            MeniDod13(0) = "a-prodmestgrp" '&Група на продажни места (3.19)
            MeniDod13(1) = "a-tipprodmesto" 'Нов Тип на продажно место
            MeniDod13(2) = "a-golprodmesto" '&Големина на продажно место (3.27)
            MeniDod13(3) = "a-prodmest" '&Продажни места (3.09)
            MeniDod13(4) = "a-vnes_prodmest" '&Внес на полог
            MeniDod13(5) = "a-kart_prodmest" '&Картици на пол.
            MeniDod13(6) = "a-pecdok_prodmest" '&Документи на пол.(2.3)
            MeniDod13(7) = "a-preg_prodmest" '&Преглед продажни места (2.4)
            ReDim MeniDod14(12)
            MeniDod14(0) = "a-podel_art" '&Подела на артикли (3.4)
            MeniDod14(1) = "a-podel_art1" 'слој 1
            MeniDod14(2) = "a-podel_art2" 'слој 2
            MeniDod14(3) = "a-podel_art3" 'слој 3
            MeniDod14(4) = "a-podel_art4" 'слој 4
            MeniDod14(5) = "a-podel_art5" 'слој 4
            MeniDod14(6) = "a-podel_art6" 'слој 4
            MeniDod14(7) = "a-podel_art7" 'слој 4
            MeniDod14(8) = "-"
            MeniDod14(9) = "a-drgpodel" 'Сегментации на мет. ознаки
            MeniDod14(10) = "a-drgpodel1" 'Сегментации на мет. ознаки
            MeniDod14(11) = "a-karakt" 'Карактеристики
            MeniDod14(12) = "a-formuladef" 'Дефицниција на формули
            ReDim MeniDod15(3)
            MeniDod15(0) = "a-cenpokomint" '&Ценопочви на комитент (2.33)
            MeniDod15(1) = "a-vnes_cenpokomint" '&Внес ценопочва на комитент (2.33)
            MeniDod15(2) = "a-preg_cenpokomint" '&Преглед ценопочви на комитент (2.33)
            MeniDod15(3) = "a-spec_cenpokomint" 'Специф. на истечени с/п за ком. (2.40)
            ReDim MeniDod16(3)
            MeniDod16(0) = "a-ambalaza" 'Евиденција на амб.
            MeniDod16(1) = "a-sost_ambalaza" 'Состав на амб.
            MeniDod16(2) = "a-kart_ambalaza" 'Карт-а амб.
            MeniDod16(3) = "a-spec_sostamb" 'Spec na amb.
			
            ReDim MeniDod17(26)
            MeniDod17(0) = "a-korisnici" 'Преглед на клиенти
            MeniDod17(1) = "a-vnes_kor" '&Внес на нов клиент
            MeniDod17(2) = "a-tipkartkor" 'Тип на картици
            MeniDod17(3) = "-"
            MeniDod17(4) = "a-nivocenikartkor" ' Нива на цени и картици
            MeniDod17(5) = "a-cenkartkor" 'Цена за картици
            MeniDod17(6) = "-"
            MeniDod17(7) = "a-pregl_kor" '&Преглед
            MeniDod17(8) = "-"
            MeniDod17(9) = "a-dnizv_kor" '&Дневни извештаи
            MeniDod17(10) = "a-spec_kor" '&Специфични
            MeniDod17(11) = "a-kart_kor" '&Картици
            MeniDod17(12) = "a-speckomint_kor" 'Опсези купени к/п
            MeniDod17(13) = "-"
            MeniDod17(14) = "a-kartprom" 'Промотивни
            MeniDod17(15) = "a-kartupl" ' Уплати преку картици
            MeniDod17(16) = "a-kartupl_kom" ' Уплати по сметка
            MeniDod17(17) = "a-promkomintska_grupno" 'Групна смена на комитентски група
            MeniDod17(18) = "a-grpuplkor" 'Нова трансакција - сметка
            MeniDod17(19) = "a-prom_kartkor" 'трансакција - сметка
            MeniDod17(20) = "-"
            MeniDod17(21) = "a-vnes_fakt_za_kom" 'Внес на фактури за к/п
            MeniDod17(22) = "-"
            MeniDod17(23) = "a-kart_preglfakt" 'Преглед на купени фактури
            MeniDod17(24) = "a-kart_preglkomint" 'Преглед на к/п од фактури
            MeniDod17(25) = "-"
            MeniDod17(26) = "a-top_poart_kartkor"
            ReDim MeniDod18(4)
            MeniDod18(0) = "a-fittab" 'Финансиска табела
            MeniDod18(1) = "a-fitab" 'редови
            MeniDod18(2) = "a-pregl_fitab" 'редови
            MeniDod18(3) = "a-pregl_per_fitab" 'редови
            MeniDod18(4) = "a-pregl_def_fitab" 'редови
            ReDim MeniDod19(10)
            MeniDod19(0) = "a-nar_pvoisp" 'Примени нарачки
            MeniDod19(1) = "a-nar-skr" 'Скратен изглед на нарачка
            MeniDod19(2) = "a-planper" 'Планирање по период
            MeniDod19(3) = "a-narac_komerc" 'Планирање по период
            MeniDod19(4) = "-"
            MeniDod19(5) = "a-plan_pvo" '&Плановите наречани по1 прим.(4.19pomes)
            MeniDod19(6) = "a-plan_isp" '&Извршени плановите наречаен по1 прим.(4.19pomes)
            MeniDod19(7) = "a-pec_nednarac" 'Непечатените нарачки
            MeniDod19(8) = "-"
            MeniDod19(9) = "a-pregl_nednar" 'Преглед
            MeniDod19(10) = "a-spor_pvo_narac" 'Споредбен извештај наречаен по1 прим.-извршување(4.19pomes)
            ReDim MeniDod20(17)
            MeniDod20(0) = "a-mcengrorg" '&Менаџ.по гр.орг. (4.12)
            MeniDod20(1) = "a-CenGrOrg" '&Ценовник на групи на орг.делови (8.06)
            MeniDod20(2) = "a-ceni_po_grorged" 'Цени по групи на орг.делови
            MeniDod20(3) = "a-sporedba" 'Нова цена од документ за друг комитент
            MeniDod20(4) = "-"
            MeniDod20(5) = "a-tippercen" 'Типови проценти
            MeniDod20(6) = "a-percenceni" 'Проценто-тарифни цени за сите артикли
            MeniDod20(7) = "a-percenceniredov" 'Фиксни проценто-тарифни цени
            MeniDod20(8) = "a-percen-grorg" 'Фин.процент и Цены по гр.орг.дел.
            MeniDod20(9) = "-"
            MeniDod20(10) = "a-pregl_tippercen" 'Преглед типови проценти
            MeniDod20(11) = "a-pregl_percen" 'Преглед на проценто-тарифни цени за сите артикли
            MeniDod20(12) = "a-spec_percen" 'Специфично таб.за даден проц.
            MeniDod20(13) = "a-zal-po-percen" 'Таб.приказ - %прод-зал
            MeniDod20(14) = "-"
            MeniDod20(15) = "a-grpmarza" 'Групна промена на маржа
            MeniDod20(16) = "a-grppromcenasemamarza" 'Зголемување/намалување на маржата за нова набавна цена
            MeniDod20(17) = "a-pregl_nesprovpromC" 'Зголемување/намалување на маржата за нова набавна цена
            ReDim MeniDod21(2)
            MeniDod21(0) = "a-prodceni" '-------------------------------------------------------
            MeniDod21(1) = "a-promfixcart" 'Промена на фиксни цени
            MeniDod21(2) = "a-prommagcena" 'Промена цени во Магацин
			
            ReDim MeniDod22(6)
            MeniDod22(0) = "a-kamati" 'Камати
            MeniDod22(1) = "a-kstapki" 'Камат.стапки
            MeniDod22(2) = "a-klistad" '&Камат.листи АД/ФНО (2.12.2004)
            MeniDod22(3) = "a-klpokart" '&Камат.листи по картици (2.12.2004)
            MeniDod22(4) = "a-pecklisti" '&Печ.на кам.листи (2.12.2004)
            MeniDod22(5) = "a-anal_kamlisti" '&Анализа на камат.листи (2.12.2004)
            MeniDod22(6) = "a-kstapki1"
            ReDim MeniDod23(4)
            MeniDod23(0) = "a-razlprod" 'Разлики во продажба
            MeniDod23(1) = "a-vnes_razlprod" 'Разлики во продажба
            MeniDod23(2) = "a-vnes_razlprod_fin" 'Разлики во продажба
            MeniDod23(3) = "a-pregl_razlprod" 'Преглед на разлики во продажба
            MeniDod23(4) = "a-anal_razlprod" 'Анал. разлики во продажба
            ReDim MeniDod24(5)
            MeniDod24(0) = "a-pec_etik" 'Печатење на етикети
            MeniDod24(1) = "a-pec_labeli" 'Printanje na labeli
            MeniDod24(2) = "a-pec_lab_prdok" 'Printanje na labeli
            MeniDod24(3) = "a-pec_lab_tekzal" 'Printanje na labeli
            MeniDod24(4) = "a-pec_lab_ponar" 'Printanje na labeli
            MeniDod24(5) = "a-etik_komint" 'Печатење на етикети комитент
            ReDim MeniDod25(3)
            MeniDod25(0) = "a-dnevnik" 'Дневник на настани
            MeniDod25(1) = "a-vnes_dnev" 'Внес в дневник
            MeniDod25(2) = "a-preg_dnev" 'Преглед на дневници
            MeniDod25(3) = "a-kartkup" 'Картица на нас.к/п
            ReDim MeniDod26(3)
            MeniDod26(0) = "a-tros_naplata" 'Трошоци за наплата на побарувања
            MeniDod26(1) = "a-trospatn" 'Трошоци-ексктерни патници
            MeniDod26(2) = "a-izv_zanaplata" 'Трошоци-надворешни лица за наплата на побар
            MeniDod26(3) = "a-preg_doktros" 'Преглед на доказ за трошок
            ReDim MeniDod27(12)
            MeniDod27(0) = "a-podel_komint" '&Подела на комитенти (3.5)
            MeniDod27(1) = "a-gtipkup" '&Типови (3.30)
            MeniDod27(2) = "-"
            MeniDod27(3) = "a-kdr1" '&Дирекција 1 (3)
            MeniDod27(4) = "a-kdr2" '&Дирекција 2 (3)
            MeniDod27(5) = "a-kdr3" '&Дирекција 3 (3)
            MeniDod27(6) = "a-podel4" 'слој 4
            MeniDod27(7) = "a-podel5" 'слој 4
            MeniDod27(8) = "a-podel6" 'слој 4
            MeniDod27(9) = "a-podel7" 'слој 4
            MeniDod27(10) = "-"
            MeniDod27(11) = "a-vidprodobj" '&Вид на објект (3.30)
            MeniDod27(12) = "a-kanalprod" 'Канал на продажба
            ReDim MeniDod28(10)
            MeniDod28(0) = "a-pregl_podart" '&Подела на артикли (2.25)
            MeniDod28(1) = "a-pod_art1" 'слој 1
            MeniDod28(2) = "a-pod_art2" 'слој 2
            MeniDod28(3) = "a-pod_art3" 'слој 3
            MeniDod28(4) = "a-pod_art4" 'слој 4
            MeniDod28(5) = "a-pod_art5" 'слој 4
            MeniDod28(6) = "a-pod_art6" 'слој 4
            MeniDod28(7) = "a-pod_art7" 'слој 4
            MeniDod28(8) = "-"
            MeniDod28(9) = "a-pdrgpodel" 'Сегментации на мет. ознаки
            MeniDod28(10) = "a-drg_podel1" 'Сегментации на мет. ознаки
            ReDim MeniDod29(14)
            MeniDod29(0) = "a-pregl_podkom" '&Подела на комитенти (2.25)
            MeniDod29(1) = "a-pregtipkup" '&Типови (2.25)
            MeniDod29(2) = "-"
            MeniDod29(3) = "a-pod_kom1" 'слој 1
            MeniDod29(4) = "a-pod_kom2" 'слој 2
            MeniDod29(5) = "a-pod_kom3" 'слој 3
            MeniDod29(6) = "a-pod_kom4" 'слој 4
            MeniDod29(7) = "a-pod_kom5" 'слој 5
            MeniDod29(8) = "a-pod_kom6" 'слој 6
            MeniDod29(9) = "a-pod_kom7" 'слој 7
            MeniDod29(10) = "-"
            MeniDod29(11) = "a-pregvidprod" '&Вид на објект (2.25)
            MeniDod29(12) = "a-pregkanalprod" 'Канал на продажба
            MeniDod29(13) = "-"
            MeniDod29(14) = "a-pr_gr_kup" 'Група на клиенти
            ReDim MeniDod30(12)
            MeniDod30(0) = "a-pregledi_amb" 'Преглед на ок,абав во корист и амб. од купувач
            MeniDod30(1) = "a-ambalkartkom_PP" 'Преглед на ок,абав во корист и амб. од купувач
            MeniDod30(2) = "a-zbpr_ambkup" 'Обн преглед на ост.емб.од купувач
            MeniDod30(3) = "a-sost_ambkup" 'Обн преглед на ост.емб.од купувач
            MeniDod30(4) = "a-kart_ambkup" 'Обн преглед на ост.емб.од купувач
            MeniDod30(5) = "-"
            MeniDod30(6) = "a-zbpr_amboe" 'Обн преглед на ост.емб.од т.за определ.съд
            MeniDod30(7) = "a-sost_amboe" 'Обн преглед на ост.емб.од т.за определ.съд
            MeniDod30(8) = "a-kart_amboe" 'Обн преглед на ост.емб.од т.за определ.съд
            MeniDod30(9) = "-"
            MeniDod30(10) = "a-anal_amb" 'Анализа по ок.,абаз. во корист и амб. од купувач
            MeniDod30(11) = "-"
            MeniDod30(12) = "a-popis_amb" 'Анализа по ок.,абаз. во корист и амб. од купувач
            ReDim MeniDod31(4)
            MeniDod31(0) = "a-sled_narac" 'Следење на нарачки
            MeniDod31(1) = "a-anal_narac" 'Анализа на нар. во работа
            MeniDod31(2) = "a-sost_narac" 'Состав на нарачка
            MeniDod31(3) = "a-potv_narac" 'Анализа на нар. во работа
            MeniDod31(4) = "a-pregl_narac" 'Планирање по период, секундарна
            ReDim MeniDod32(2)
            MeniDod32(0) = "a-cekovi" 'Евиденција на чекови
            MeniDod32(1) = "a-vnes_cekovi" 'внес на чековите
            MeniDod32(2) = "a-spec_cekovi" 'Специф. на чекови
            ReDim MeniDod33(8)
            MeniDod33(0) = "a-izvestai_pp" 'оптимизирани извештаи
            MeniDod33(1) = "a-dnizvdistr_PP" 'дневен извештај по дистрибутер
            MeniDod33(2) = "a-izvprom_PP" 'дневен извештај Промотори и топ артикли(4.21)
            MeniDod33(3) = "a-prod_per_art" 'Продажба по период и артикли (5.12.2004)
            MeniDod33(4) = "a-prod_sofmag" '(4.20pomes)
            MeniDod33(5) = "-"
            MeniDod33(6) = "a-prod_period" 'Продажба по период (5.12.2004)
            MeniDod33(7) = "a-spis_fakt" 'Спис. на фактури во корист од трговци (4.21)
            MeniDod33(8) = "a-stasani_fakt" 'Станата опрема фактури во корист од трговци (4.21)
            ReDim MeniDod34(15)
            MeniDod34(0) = "a-kafana" 'Табеларен приказ по оперативен ден
            MeniDod34(1) = "a-cengrorg1" 'Групна промена на цени по гр.орг.делови
            MeniDod34(2) = "a-gotovsurovorg" 'Готови или суров. по гр.орг.дел.
            MeniDod34(3) = "a-sostav" 'Состав на гресок во кафана
            MeniDod34(4) = "a-gsostav" 'Состав на готови јадела суровини
            MeniDod34(5) = "a-raskn-norm" 'Раскнижување на рабни налози со Норматив
            MeniDod34(6) = "a-raskn-norm-prom" 'Раскњижување на промет со норматив
            MeniDod34(7) = "a-raskn-promet" '&Раскн.на промет(4.16)
            MeniDod34(8) = "-"
            MeniDod34(9) = "a-ceni_po_grorged" 'Цени по групи на артукли и групи на организациони единици
            MeniDod34(10) = "a-pr_sostav" 'Состав на готови јадења
            MeniDod34(11) = "a-art_beznorm" 'Морања на суровини
            MeniDod34(12) = "a-pregl_norm_gorged" 'Преглед на норматив артикли по град - објекти - артикли
            MeniDod34(13) = "a-nerask_stavki" ' Нераскновани ставки на Рабни налози со Норматив
            MeniDod34(14) = "-"
            MeniDod34(15) = "a-kontr_art_kaf" 'Контролин на Шифри на готови јадења
            ReDim MeniDod35(7)
            MeniDod35(0) = "a-ZalMMO_Treb" '&Трошоци по рамковни договори (3.29)
            MeniDod35(1) = "a-optzal_oe" '&Трошоци по рамковни договори (3.29)
            MeniDod35(2) = "a-optzal_oe_oe" '&Трошоци по рамковни договори (3.29)
            MeniDod35(3) = "-"
            MeniDod35(4) = "a-zal_mmo" '&Залихи-МОО (3.29)
            MeniDod35(5) = "a-mmo-1" '&Залихи-МОО (3.29)
            MeniDod35(6) = "-"
            MeniDod35(7) = "a-pregoptzal_oe" 'Искажување ОПТ на земјоделците
            ReDim MeniDod36(2)
            MeniDod36(0) = "a-nalozi_stranstvo" 'Трошоци за патувања
            MeniDod36(1) = "a-1450" 'Трошоци за патувања
            MeniDod36(2) = "a-anal_1450" 'Трошоци за патувања
            ReDim MeniDod37(14)
            MeniDod37(0) = "a-uprav-ispor" ' Сложенка за испорака
            MeniDod37(1) = "a-obrspremnar" '&Нарачка за испорака
            MeniDod37(2) = "a-preglnar" '&Преглед на нарачки за испорака
            MeniDod37(3) = "a-obrotspremnar" '&Одбиена нарачка за испорака
            MeniDod37(4) = "-"
            MeniDod37(5) = "a-obrzatvfri" '&Заклучени фактури за испорака
            MeniDod37(6) = "a-preglfri" '&Преглед на фактури за испорака
            MeniDod37(7) = "a-obrotvfri" '&Одбиени фактури за испорака
            MeniDod37(8) = "-"
            MeniDod37(9) = "a-blok-komint" '&Блокаде на комитенти
            MeniDod37(10) = "a-blok-kom-avt" '&Блокаде на комитенти-автомат.
            MeniDod37(11) = "a-anal_blokkom"
            MeniDod37(12) = "-"
            MeniDod37(13) = "a-transnal" '&Фискални рабни налози.
            MeniDod37(14) = "a-pregl_transpnal" '&Фискални рабни налози.
            ReDim MeniDod38(5)
            MeniDod38(0) = "a-vidvozila" 'Начини на превоз
            MeniDod38(1) = "a-vnes_vidvozila" 'Внес на начини на превоз
            MeniDod38(2) = "a-cen_vidvozila" 'Надоместок за начини на превоз
            MeniDod38(3) = "-"
            MeniDod38(4) = "a-preg_vidvozila" 'Уплати на превоз
            MeniDod38(5) = "a-pregC_vidvozila" 'Преглед на надоместок за превоз
            ReDim MeniDod39(5)
            MeniDod39(0) = "a-cen_artper" 'Основни услови-промотивни складови
            MeniDod39(1) = "a-uslkomper2cart" 'Циклуси
            MeniDod39(2) = "-"
            MeniDod39(3) = "a-pregl_cenartper" 'преглед на цени
            MeniDod39(4) = "a-cenartper_ist" 'Истечени цени
            MeniDod39(5) = "a-cen_so_zal" 'Основни услови-промотивни складови
            ReDim MeniDod40(4)
            MeniDod40(0) = "a-cen_komper" 'Услови-бонификации
            MeniDod40(1) = "a-uslkomperkupkomb" 'Циклуси
            MeniDod40(2) = "-"
            MeniDod40(3) = "a-pregl_cenartper" 'преглед на цени
            MeniDod40(4) = "a-cenartper_ist" 'Истечени цени
            ReDim MeniDod41(2)
            MeniDod41(0) = "a-izv_kons" '&Конс. зал. (3.17)
            MeniDod41(1) = "a-sost_kons" '&Состав на конс. мат. (3.15)
            MeniDod41(2) = "a-kart_kons" '&Картица на конс. мат. (3.15)
            ReDim MeniDod42(5)
            MeniDod42(0) = "a-fin_odb" '&Фин. одб. (2.26), и (1.13.b)
            MeniDod42(1) = "a-vnes_finodb" '&Рачен внес на фин.одб. (2.26)
            MeniDod42(2) = "a-poed-vnes_finodb" '&Рачен внес на фин.одб. (2.26)
            MeniDod42(3) = "-"
            MeniDod42(4) = "a-pec_finodb" 'Прег.одобр. фин.одб.(2.26)
            MeniDod42(5) = "a-anal_finodb" '&Анал.фин.одоб. (2.26)
            ReDim MeniDod43(4)
            MeniDod43(0) = "a-cen_dobkomper" 'Основни услови-промотивни складови
            MeniDod43(1) = "a-uslkomperkupdob" 'Циклуси
            MeniDod43(2) = "-"
            MeniDod43(3) = "a-pregl_cenartper" 'преглед на цени
            MeniDod43(4) = "a-cenartper_ist" 'Истечени цени
            ReDim MeniDod44(4)
            MeniDod44(0) = "a-manag_rep" '&Менаџ.извешт. (4.13)
            MeniDod44(1) = "a-man_SalesToTrade" 'SalesToTrade
            MeniDod44(2) = "a-man_TopCustRep" 'Топ купувачи- регио/трговец/комитент
            MeniDod44(3) = "a-man_CallSheet" 'Посета на трговци
            MeniDod44(4) = "a-prod_obj_brojn" '&Продажба по бројни објекти (5.02.2007)
            ReDim MeniDod45(12)
            MeniDod45(0) = "a-ev_kontrbr" 'Контролни бр. (3.21)
            MeniDod45(1) = "a-magstavr" 'Стаорв. (3.21)
            MeniDod45(2) = "-"
            MeniDod45(3) = "a-pec_klist" 'Јавувања конкурс
            MeniDod45(4) = "a-kartart_kontrbr" ' (7.2003)
            MeniDod45(5) = "a-kart_nalot" 'Картица на артикл - налот (04.2007)
            MeniDod45(6) = "a-zalart_kontrbr" ' (7.2003)
            MeniDod45(7) = "a-mag_sporedba" 'Споредба помеѓу мат. и финанс.док. (06.2006)
            MeniDod45(8) = "a-spor_zal_lot_mat" 'Споредба на зал. по лот номер помеѓу матични док.
            MeniDod45(9) = "-"
            MeniDod45(10) = "a-pecetik_kontrlist" '&Етикети на аналитики (3.33)
            MeniDod45(11) = "-"
            MeniDod45(12) = "a-popis-whm" 'WMS попис
            ReDim MeniDod46(3)
            MeniDod46(0) = "a-trg_kniga_gl"
            MeniDod46(1) = "a-trg_kniga" '&Трг.книга
            MeniDod46(2) = "a-trg_kniga_disk" '&Трг.книга
            MeniDod46(3) = "a-anal_knigatrg" '&Трг.книга
            ReDim MeniDod47(4)
            MeniDod47(0) = "a-rabceniplan" 'Планирање на цена
            MeniDod47(1) = "a-ceniplanski" 'Планирање на цена
            MeniDod47(2) = "a-pregceniplan" 'Планирање на цена
            MeniDod47(3) = "a-anal_plancen" 'Планирање на цена
            MeniDod47(4) = "a-sporplanceni" 'Споредба на планирана цена со реализирана
            ReDim MeniDod48(9) 'Зборни фактури
            MeniDod48(0) = "a-zb-fakt" 'Подготовка на зборни фактури
            MeniDod48(1) = "a-zb-mark-prev" 'Подготовка на зборни фактури
            MeniDod48(2) = "a-zb-prev-form" 'Превземање на податоци за зборни фактури
            MeniDod48(3) = "a-pregl-zbdok" 'Преглед на зборни фактури
            MeniDod48(4) = "a-pregl-obicdokr" 'Преглед на зборни фактури
            MeniDod48(5) = "-" 'Преглед на зборни фактури
            MeniDod48(6) = "a-KontrZbDok" 'Преглед на зборни фактури
            MeniDod48(7) = "a-zatv-den-isp" ' Затвор.дневник на испорака
            MeniDod48(8) = "-"
            MeniDod48(9) = "a-otvzbfra" ' Затвор.дневник на испорака
            ReDim MeniDod49(16) 'Дефиниција на условите за креирање на комисиони
            MeniDod49(0) = "a-uprav-komerc-usl" 'Зборни фактури
            MeniDod49(1) = "a-komercusltip" 'Подготовка на зборни фактури
            MeniDod49(2) = "a-komercuslkup" 'Превземање на податоци за зборни фактури
            MeniDod49(3) = "-"
            MeniDod49(4) = "a-opst_usl_kom" 'Подготовка на зборни фактури
            MeniDod49(5) = "a-preg_kol_rab" 'Преглед на зборни фактури
            MeniDod49(6) = "-"
            MeniDod49(7) = "a-katasortlista" 'Листа на асортиманот за секоја трговска веригаТипови на акции,Купувачи,Категории
            MeniDod49(8) = "-"
            MeniDod49(9) = "a-vnes_akciipromo" '2014
            MeniDod49(10) = "a-pregl_akcii" '2014
            MeniDod49(11) = "a-zbpoart_akcii"
            MeniDod49(12) = "a-preglprod_akcii"
            MeniDod49(13) = "a-detpregl_akcii"
            MeniDod49(14) = "a-kontr_akcii" '2014
            MeniDod49(15) = "-"
            MeniDod49(16) = "a-presmakcrabat" 'Пресметка и преглед и влез на рабати од 5-ти на 1500 устави
            ReDim MeniDod50(16) 'Признаени ставки од комерцијална сметка
            MeniDod50(0) = "a-izv-Nestle"
            MeniDod50(1) = "a-SalesToTrade" 'Трговци - за приказ во Cognos
            MeniDod50(2) = "a-sttc" 'Трговци - за приказ во Cognos
            MeniDod50(3) = "a-mes_kanali" 'Сет на трошоци
            MeniDod50(4) = "a-mes_trade" 'Трговци - месец Трговци од ТопКупувач
            MeniDod50(5) = "a-mes_area" 'Area - (доход, средства, планинг, акции)
            MeniDod50(6) = "a-mes_izv_nes" 'Мсечни извештаи (месечен)
            MeniDod50(7) = "a-sol"
            MeniDod50(8) = "a-outof"
            MeniDod50(9) = "a-CRR_KPI"
            MeniDod50(10) = "a-sttkupbrend" ' залихи - анализа СТТ клиентите зависат од брендовите
            MeniDod50(11) = "a-stt_pokomerc"
            MeniDod50(12) = "-"
            MeniDod50(13) = "a-ekvivart" '&Екв.арт.  (3.35)
            MeniDod50(14) = "-"
            MeniDod50(15) = "a-crr-rpt" '&Екв.арт. 2020
            MeniDod50(16) = "a-cfr-rpt" '&Екв.арт. 2020
            ReDim MeniDod51(3) 'Месења за ПДВ фактури
            MeniDod51(0) = "a-uprav-ispor-ispor" 'Зборни фактури
            MeniDod51(1) = "a-zb-mark-prev" 'Подготовка на зборни фактури
            MeniDod51(2) = "a-pregl-obicdokr" 'Преглед на зборни фактури
            MeniDod51(3) = "a-zatv-den-isp" ' Затвор.дневник на испорака
            ReDim MeniDod52(8) 'Кочан рабни налози на готови јадења
            MeniDod52(0) = "a-fabr-gradsko" 'Индекс на кошула
            MeniDod52(1) = "a-recepturi"
            MeniDod52(2) = "a-plan-pro-tre" 'Формирање на кошула
            MeniDod52(3) = "-"
            MeniDod52(4) = "a-rand_GR" 'Формирање на реални количини на суровини
            MeniDod52(5) = "a-rand_plan_GR" 'Формирање на количини на суровини
            MeniDod52(6) = "-"
            MeniDod52(7) = "a-pec_treb_GR" 'Размер.картици
            MeniDod52(8) = "a-preg_sost_GR" 'Размер.картици
            ReDim MeniDod53(6) 'Стоковно месо
            MeniDod53(0) = "a-mesobr" 'Влез на суровини во месо-обработувачка
            MeniDod53(1) = "a-vlezporand"
            MeniDod53(2) = "a-rand-meso" 'Формирање на кошула
            MeniDod53(3) = "a-kontr-meso" 'Формирање на кошула
            MeniDod53(4) = "a-kartart_altkol" 'Формирање на кошула
            MeniDod53(5) = "-"
            MeniDod53(6) = "a-nar-skrM"
            ReDim MeniDod54(3) 'Слободна продажба поБоиГол
            MeniDod54(0) = "a-evid_poboigol" 'Влез на суровини во месо-обработувачка
            MeniDod54(1) = "a-prod_poboigol" 'Евидентирање на пресметка на фактури за фактурирање на одделни позиции од сл.објекти.
            MeniDod54(2) = "a-kontr_pregl_prom" 'Формирање на кошула
            MeniDod54(3) = "a-podg_narac_prodzal" 'Формирање на кошула
            ReDim MeniDod55(7) 'Сервис на лабаорторија
            MeniDod55(0) = "a-servis" 'Влез на нарачки на услуга
            MeniDod55(1) = "a-servis_rn_priem" 'Приемен список
            MeniDod55(2) = "a-servis_rn_zatv" '&Увоз все уште
            MeniDod55(3) = "a-servis_rn_pecat" 'Печатење на сервисната нарачка
            MeniDod55(4) = "-"
            MeniDod55(5) = "a-servis_rn_pregl" 'Преглед на сервисна нарачка
            MeniDod55(6) = "a-servis_rn_kartica" 'Преглед на сервисна нарачка
            MeniDod55(7) = "a-potr-servis" 'Потрошен сервис за клиенти-Трговци
            ReDim MeniDod56(2) 'Нарачки
            MeniDod56(0) = "a-uprav-narac" 'Формирање на основниот дел од нарачка
            MeniDod56(1) = "a-obr-narac-kup" 'Формирање на основниот дел од нарачка
            MeniDod56(2) = "a-pnar_odloz_ispor" 'Формирање на основниот дел од нарачка
            ReDim MeniDod57(4) 'Малопродажба
            MeniDod57(0) = "a-malopr" 'Продажба во малопродажна мрежа
            MeniDod57(1) = "a-prod" 'Моментална Продажба во малопродажна мрежа
            MeniDod57(2) = "a-nacplak" 'Нач. на плаќање во дефинициите
            MeniDod57(3) = "-" 'Нач. на плаќање во дефинициите
            MeniDod57(4) = "a-dnizv_maloprod" 'Нач. на плаќање во дефинициите
            ReDim MeniDod58(9)
            MeniDod58(0) = "a-evserbr" 'Серивски броеви
            MeniDod58(1) = "a-pecetik_serbr" 'Печатење на етикета/баркод
            MeniDod58(2) = "a-pec_paklista" 'Печатење на пакинг лист
            MeniDod58(3) = "-"
            MeniDod58(4) = "a-magstavr" 'Ставки - сервис број
            MeniDod58(5) = "-"
            MeniDod58(6) = "a-mag_sporedba" 'Споредба помеѓу маг. и фин. документи
            MeniDod58(7) = "a-spor_magmat_zal" 'Споредба на магацинска и финансиска залиха
            MeniDod58(8) = "-"
            MeniDod58(9) = "a-mag_kartart" 'Картица на серивски број
            ReDim MeniDod59(21)
            MeniDod59(0) = "a-whm" 'Складиште
            MeniDod59(1) = "a-magstavr" 'Ставки - сервис број
            MeniDod59(2) = "a-magpromstatus" 'Промена на статус (3.26)
            MeniDod59(3) = "a-magpromlokac" 'Промена на статус (3.26)
            MeniDod59(4) = "a-brisenje-dok" 'Потрошен сервис за клиенти-Трговци
            MeniDod59(5) = "-"
            MeniDod59(6) = "a-mag_priemizlez" 'Ажурирање на маг. документ (2.4)
            MeniDod59(7) = "a-mag_promlokstatus" 'Ажурирање на маг. документ (2.4)
            MeniDod59(8) = "-"
            MeniDod59(9) = "a-mag_sost" 'Состав на маг. документ (2.4)
            MeniDod59(10) = "a-mag_kartart" 'Картица на серивски број
            MeniDod59(11) = "a-wms-kritzal" ' Критичен минимален број на артикли во одредена локаци/складишен простор
            MeniDod59(12) = "-"
            MeniDod59(13) = "a-spec_WMSdok" 'Специфика на документ (2.4)
            MeniDod59(14) = "a-anal_WMSdok" 'Анализа на документ (2.4)
            MeniDod59(15) = "a-anal_scan_lista" 'Анализа на листи (2.4)
            MeniDod59(16) = "-"
            MeniDod59(17) = "a-mag_sporedba" 'Споредба помеѓу маг. и фин. документи
            MeniDod59(18) = "-"
            MeniDod59(19) = "a-popis-whm" 'WMS попис
            MeniDod59(20) = "a-pecetik_slob" 'Печатење на етикета/баркод
            MeniDod59(21) = "a-etik-rok-lot"
            ReDim MeniDod60(10)
            MeniDod60(0) = "a-mlek" 'Влез на суровини во млекара
            MeniDod60(1) = "a-otkupmleko" 'Откуп на суровини во млекара
            MeniDod60(2) = "a-merenjazaart" 'Мерења за исплата на сувопол. и масл.
            MeniDod60(3) = "a-pregl-merenja_za_art" 'Преглед на Мерења за исплата на сувопол. и масл.
            MeniDod60(4) = "a-obrzbpri" 'Обработка на мерења за исплата - пресметки
            MeniDod60(5) = "a-pregmlek" 'Преглед на сувопол. и масл. суровини
            MeniDod60(6) = "a-pec_presm_otkup" 'Печат на пресметки за откупените производи
            MeniDod60(7) = "a-isplatni_listi" 'Исплатни листи на земјоделец
            MeniDod60(8) = "a-cenovnikotkup" 'Ценовник-откуп
            MeniDod60(9) = "a-preglcenovnikotkup" 'Преглед на ценовник-откуп
            MeniDod60(10) = "a-otkbeleska" 'Белешка за откуп
            ReDim MeniDod61(7)
            MeniDod61(0) = "a-zv_izvrealiz" '&Извештаи за реализација на ЗВ
            MeniDod61(1) = "a-prodZV_ekst_int" '&Продажба на ЗВ на екстерни и интерни купувачи
            MeniDod61(2) = "a-intreal_mes"
            MeniDod61(3) = "a-zv_perfinizv"
            MeniDod61(4) = "a-zv_zalpomes"
            MeniDod61(5) = "a-zv_proizpomes"
            MeniDod61(6) = "a-zv_opstitros"
            MeniDod61(7) = "a-zv_realizacija"
            ReDim MeniDod62(19) 'Складиште
            MeniDod62(0) = "a-whmmagdef" 'Дефинирање и пошетоен приказ на складови WHM
            MeniDod62(1) = "a-sekkonf" 'Конфигурирање на складишен простор
            MeniDod62(2) = "-"
            MeniDod62(3) = "a-lokkonf" 'Конфигурирање на локации на складишен простор
            MeniDod62(4) = "a-gener_lokacii"
            MeniDod62(5) = "-"
            MeniDod62(6) = "a-prsekmag" 'Преглед на конфигурирен складиште - каталог на секции
            MeniDod62(7) = "a-prlokacmag" 'Преглед на конфигурирен складиште - каталог на локации
            MeniDod62(8) = "-"
            MeniDod62(9) = "a-pec_lok_whm" 'Толера
            MeniDod62(10) = "a-whmlokacgrupi" 'Толера
            MeniDod62(11) = "-"
            MeniDod62(12) = "a-katstatus" 'Каталог на статуси на маг. документ 3.26
            MeniDod62(13) = "a-tippakuv" 'Типови пакување 3.27
            MeniDod62(14) = "-"
            MeniDod62(15) = "a-barpak" 'Формирање и преглед на баркодови-артикл-пакување 3.29
            MeniDod62(16) = "a-pregl-abarpak" 'Преглед на баркодови-артикл-пакување 5.04.2004
            MeniDod62(17) = "-"
            MeniDod62(18) = "a-operatori"
            MeniDod62(19) = "a-whm_priv_oper"
            ' A submenu with only its header. DajSiteMoznosti finds no actions in it.
            ReDim MeniDod63(0) 'Складиште - Магацински товар 
            MeniDod63(0) = "a-whmmagtek" 'Дефинирање и пошетоен приказ на складови WHM
            ReDim MeniDod64(17)
            MeniDod64(0) = "a-kreditiev" '3.28
            MeniDod64(1) = "a-kredit" '&Евиденција на кредитни нарачки (3.28)
            MeniDod64(2) = "a-upl_pokredit" '&Уплата по ставка на кредит
            MeniDod64(3) = "-" '&Евиденција на кредитни нарачки (3.28)
            MeniDod64(4) = "a-pecdok_kredit" '&Евиденција на кредитни нарачки (3.28)
            MeniDod64(5) = "a-pregledkredit" '&Преглед на кредитни нарачки (3.28)
            MeniDod64(6) = "a-kartkredit" '&Картица на кредит (3.28)
            MeniDod64(7) = "a-specifkredit" '&Специфика на кредит (3.28)
            MeniDod64(8) = "a-kreditskaladatum" 'Состав на датуми за последна отплата
            MeniDod64(9) = "-" 'Состав на датуми за последна отплата
            MeniDod64(10) = "a-zatv-kredit" 'Состав на датуми за последна отплата
            MeniDod64(11) = "a-opomenakredit" 'Опомени
            MeniDod64(12) = "-" 'Опомени
            MeniDod64(13) = "a-vnes_kor" 'Клиенти
            MeniDod64(14) = "a-pregl_kor" '&Преглед
            MeniDod64(15) = "-" 'преглед на клиенти
            MeniDod64(16) = "a-kreditstatus" 'Клиенти
            MeniDod64(17) = "a-kredittipopomena" '&Преглед
            ReDim MeniDod65(10)
            MeniDod65(0) = "a-uslpokomint" 'ценови услови
            MeniDod65(1) = "a-vnes_cenpokomint" '&Внес ценопочва на комитент (2.33)
            MeniDod65(2) = "a-preg_cenpokomint" '&Преглед ценопочви на комитент (2.33)
            MeniDod65(3) = "a-spec_cenpokomint" '&Преглед ценопочви на комитент (2.33)
            MeniDod65(4) = "-"
            MeniDod65(5) = "a-cenpodgr_inv" 'споредбени цени
            MeniDod65(6) = "a-cenpodgr" 'споредбени цени
            MeniDod65(7) = "-"
            MeniDod65(8) = "a-cen_popodg" 'Приказ на ценовник
            MeniDod65(9) = "-"
            MeniDod65(10) = "a-cen-izveden" 'споредбени цели изведени за одредена година
            ReDim MeniDod66(5)
            MeniDod66(0) = "a-kartkor_jalvarex"
            MeniDod66(1) = "a-vnes_kor_jalvarex" 'Потребен внес на клиент
            MeniDod66(2) = "a-preglkor_jalvarex" 'Преглед на трошок по клиент
            MeniDod66(3) = "a-spec_prod_po_kor_jalvarex"
            MeniDod66(4) = "a-prom_kartkor_jalvarex"
            MeniDod66(5) = "a-mail_jalvarex"
            ReDim MeniDod67(6) 'ценови услови - дегрес
            MeniDod67(0) = "a-cenpokomintdog"
            MeniDod67(1) = "a-vnes_cenpokomint_dog"
            MeniDod67(2) = "-"
            MeniDod67(3) = "a-preg_cenpokomint_dog"
            MeniDod67(4) = "a-spec_cenpokomint_dog"
            MeniDod67(5) = "-"
            MeniDod67(6) = "a-pec_cenpokomint_dog"
            ReDim MeniDod68(5) 'дополнителни услови - трошоци
            MeniDod68(0) = "a-trosok"
            MeniDod68(1) = "a-trosokmesto"
            MeniDod68(2) = "a-trosokvid"
            MeniDod68(3) = "a-trosok4tip"
            MeniDod68(4) = "-"
            MeniDod68(5) = "a-konfazurtros"
            '69
            ReDim MeniDod69(2)
            MeniDod69(0) = "a-kartkor_sos"
            MeniDod69(1) = "a-spec_prod_po_kor_sos"
            MeniDod69(2) = "a-excel-kartkor"
            '70
            ReDim MeniDod70(8)
            MeniDod70(0) = "a-ruti"
            MeniDod70(1) = "a-rutiplan"
            MeniDod70(2) = "a-rutizadatum"
            MeniDod70(3) = "a-rabkalendar"
            MeniDod70(4) = "a-preglruti"
            MeniDod70(5) = "a-preglrutiplan"
            MeniDod70(6) = "-"
            MeniDod70(7) = "a-detalruti"
            MeniDod70(8) = "a-periodruti"
            ReDim MeniDod71(7) 'цени за групна промоција на артикл
            MeniDod71(0) = "a-uslkom_grp_art"
            MeniDod71(1) = "a-cenkompodgr"
            MeniDod71(2) = "a-cenkompodgr-site"
            MeniDod71(3) = "a-cen-komint-pregled"
            MeniDod71(4) = "-"
            MeniDod71(5) = "a-vnes_cenpokomint" '&Внес ценопочва на комитент (2.33)
            MeniDod71(6) = "a-preg_cenpokomint" '&Преглед ценопочви на комитент (2.33)
            MeniDod71(7) = "a-spec_cenpokomint" '&Преглед ценопочви на комитент (2.33)
            ReDim MeniDod72(7) '75
            MeniDod72(0) = "a-evvoz" 'Евиденција на возила
            MeniDod72(1) = "a-analvoz" 'Анализа на возила
            MeniDod72(2) = "a-kart-voz" 'Картон на возило
            MeniDod72(3) = "a-prod-vozila" '&Продажба за потреби на рпду (3.21)
            MeniDod72(4) = "-" '&Продажба за потреби на рпду (3.21)
            MeniDod72(5) = "a-vozila" ' (1.13.b)
            MeniDod72(6) = "a-preglvozila" ' (1.13.b)
            MeniDod72(7) = "a-preg-po-brpotv" '3.29
            ReDim MeniDod73(3)
            MeniDod73(0) = "a-pec_labeli2" '75
            MeniDod73(1) = "a-pec_lab_razl2" 'Printanje na labeli
            MeniDod73(2) = "a-pec_lab_prdok2" 'Printanje na labeli
            MeniDod73(3) = "a-pec_lab_tekzal2" 'Printanje na labeli
            ReDim MeniDod74(3)
            MeniDod74(0) = "a-komlimit" 'Кредитен лимит на комитент
            MeniDod74(1) = "a-komlimitdiv" 'Кредитен лимит на комитент
            MeniDod74(2) = "a-preglkomlimitdiv" 'Кредитен лимит на комитент
            MeniDod74(3) = "a-preglkomlimitdivarh" 'Кредитен лимит на комитент
            ReDim MeniDod75(7)
            MeniDod75(0) = "a-sledproekti"
            MeniDod75(1) = "a-preglproekti"
            MeniDod75(2) = "a-proekt"
            MeniDod75(3) = "a-real-proekt"
            MeniDod75(4) = "-"
            MeniDod75(5) = "a-pec-situacija"
            MeniDod75(6) = "a-pregl-dog-realiz"
            MeniDod75(7) = "a-spec-dog-realiz"
            ReDim MeniDod76(6)
            MeniDod76(0) = "a-spec-mat-amb"
            MeniDod76(1) = "a-vid-mat-pak"
            MeniDod76(2) = "a-def-mat-pak"
            MeniDod76(3) = "-"
            MeniDod76(4) = "a-proizv_spec_pak"
            MeniDod76(5) = "a-mes_evid_pak"
            MeniDod76(6) = "a-god_evid_pak"
            ReDim MeniDod77(4)
            MeniDod77(0) = "a-raspr-komintpat"
            MeniDod77(1) = "a-komintpat"
            MeniDod77(2) = "-"
            MeniDod77(3) = "a-pregl-komintpat"
            MeniDod77(4) = "a-komint-bez-komintpat"
            ReDim MeniDod78(4)
            MeniDod78(0) = "a-merchandise"
            MeniDod78(1) = "a-mcpozicii"
            MeniDod78(2) = "a-mclisti"
            MeniDod78(3) = "a-mcpregtrans"
            MeniDod78(4) = "a-mcsostdat"
            ReDim MeniDod79(7)
            MeniDod79(0) = "a-period_cenovnici"
            MeniDod79(1) = "a-tippercen"
            MeniDod79(2) = "a-percenceni"
            MeniDod79(3) = "a-percenceniredov"
            MeniDod79(4) = "-"
            MeniDod79(5) = "a-pregl_tippercen"
            MeniDod79(6) = "a-pregl_percen"
            MeniDod79(7) = "a-spec_percen"
            ReDim MeniDod80(25) 'Сметски малопродажти
            MeniDod80(0) = "a-sm-artpom" ' Артикли
            MeniDod80(1) = "a-asortiman" ' Артикли 1 - Асортиман
            MeniDod80(2) = "a-oblast" ' Артикли 2 - Област
            MeniDod80(3) = "a-podoblast" ' Артикли 3 - Подобласт
            MeniDod80(4) = "a-grupi" ' Артикли 4 - Група
            MeniDod80(5) = "a-podgr" ' Артикли 5 - Подгрупа
            MeniDod80(6) = "-"
            MeniDod80(7) = "a-drgpodel" 'Сегментации на мет. ознаки
            MeniDod80(8) = "a-drgpodel1" 'Сегментации на мет. ознаки
            MeniDod80(9) = "a-tipartzal" ' Тип на артикл
            MeniDod80(10) = "-"
            MeniDod80(11) = "a-layoutunit" ' Платформи
            MeniDod80(12) = "a-layout" ' Платформи
            MeniDod80(13) = "a-layoutelem" ' Елементи платформа
            MeniDod80(14) = "-"
            MeniDod80(15) = "a-edmeri" ' ЕДМ
            MeniDod80(16) = "a-tarifi" ' Данок
            MeniDod80(17) = "a-cbroevi" ' Магацини
            MeniDod80(18) = "-"
            MeniDod80(19) = "a-podel_art1" ' Дополнителни обележувачи - слој 1
            MeniDod80(20) = "a-podel_art2" ' Дополнителни обележувачи - слој 2
            MeniDod80(21) = "a-podel_art3" ' Дополнителни обележувачи - слој 3
            MeniDod80(22) = "a-podel_art4" ' Дополнителни обележувачи - слој 4
            MeniDod80(23) = "a-podel_art5" ' Дополнителни обележувачи - слој 5
            MeniDod80(24) = "a-podel_art6" ' Дополнителни обележувачи - слој 6
            MeniDod80(25) = "a-podel_art7" ' Дополнителни обележувачи - слој 7
            ReDim MeniDod81(14) 'Сметски малопродажти
            MeniDod81(0) = "a-sm-kompom" ' Комитенти
            MeniDod81(1) = "a-gregion" ' Комитенти 1 - Регион
            MeniDod81(2) = "a-grad" ' Комитенти 2 - Град
            MeniDod81(3) = "-"
            MeniDod81(4) = "a-presm_grupi" ' Групи на комитенти (пресметка)
            MeniDod81(5) = "-"
            MeniDod81(6) = "a-gtipkup" ' Комитенти - вид 1
            MeniDod81(7) = "-"
            MeniDod81(8) = "a-kdr1" ' Комитенти - дирекција Р1
            MeniDod81(9) = "a-kdr2" ' Комитенти - дирекција Р2
            MeniDod81(10) = "a-kdr3" ' Комитенти - дирекција Р3
            MeniDod81(11) = "a-podel4" ' Дополнителни обележувачи - слој 4
            MeniDod81(12) = "a-podel5" ' Дополнителни обележувачи - слој 5
            MeniDod81(13) = "a-podel6" ' Дополнителни обележувачи - слој 6
            MeniDod81(14) = "a-podel7" ' Дополнителни обележувачи - слој 7
            ReDim MeniDod82(3) 'Сметски малопродажти
            MeniDod82(0) = "a-sm-orgpom" ' Организациони делови
            MeniDod82(1) = "a-lokorg" 'Локација на продажба
            MeniDod82(2) = "-"
            MeniDod82(3) = "a-grorg" ' Канали на продажба
            ReDim MeniDod83(8) 'Сметски малопродажти
            MeniDod83(0) = "a-sm-drgpom" ' Други помошни табели и обележувачи
            MeniDod83(1) = "a-tipnal" ' Типови налози
            MeniDod83(2) = "a-tipdok" ' Типови документи
            MeniDod83(3) = "-"
            MeniDod83(4) = "a-tip_narac" ' Типови нарачки (3.84)
            MeniDod83(5) = "-"
            MeniDod83(6) = "a-klas" ' Класи
            MeniDod83(7) = "a-sint" ' Сметковен план - конта
            MeniDod83(8) = "a-ktoan" ' Аналитички конта
            ReDim MeniDod84(3) 'Сметски малопродажти
            MeniDod84(0) = "a-gr_anal_konta" 'Групи на аналитички конта за подесување и поставки на сметка
            MeniDod84(1) = "a-grupikonta" ' Групи на сметки
            MeniDod84(2) = "a-plan-budzet_granal" 'Планирање на буџет на ========== > за БЕК
            MeniDod84(3) = "a-pregl_budzet_granal" ' Преглед на буџет

            ReDim MeniDod85(5) 'Сметски малопродажти
            MeniDod85(0) = "a-nabcena_plan" ' Планирање на цена
            MeniDod85(1) = "a-nabcena_gotproiz" ' Исплата за готов производ
            MeniDod85(2) = "a-plan_grupa_proiz" ' Планирање на групата на производство месечно/годишно
            MeniDod85(3) = "a-pregl_nab_ceni" ' Преглед на набавни цени
            MeniDod85(4) = "a-mes_izv_real" ' Интегрирана реализација
            MeniDod85(5) = "a-spor_plan_ost" ' Споредба на С-во на почеток - планирано и реално
            ReDim MeniDod86(8) 'Месени услови
            MeniDod86(0) = "a-sm-upmal" ' Артикли
            MeniDod86(1) = "a-sm-cenartprod" ' Артикли
            MeniDod86(2) = "a-sm-cenartnab" ' Артикли
            MeniDod86(3) = "a-sm-cendob" ' Артикли
            MeniDod86(4) = "-"
            MeniDod86(5) = "a-obrnabdog" ' Дефинирање податоци за добавувачот
            MeniDod86(6) = "-"
            MeniDod86(7) = "a-presm_grupi" ' Групи на Комитенти (пресметка)
            MeniDod86(8) = "a-pregl_presm_grupi" ' Печатење на табели

            ReDim MeniDod87(8) 'Производни процеси
            MeniDod87(0) = "a-evid-proiz" ' Евиденција на производство
            MeniDod87(1) = "a-sifr-linii" ' Позиции на линија
            MeniDod87(2) = "a-sifr-mas" ' Шифри на машини
            MeniDod87(3) = "a-opermas" ' Операции на машина
            MeniDod87(4) = "a-pricini-zastoj" ' Причини за застој
            MeniDod87(5) = "a-vnes-def-normi" ' Стандарди
            MeniDod87(6) = "a-zastoi" ' Застој
            MeniDod87(7) = "a-izvzastoi" ' Преглед на застоен време
            MeniDod87(8) = "a-analiza-zastoi" ' Анализа на застоен време по трошоци и кумулативно
            ReDim MeniDod88(3) 'одобрувања на задолжувања
            MeniDod88(0) = "a-odob_zadol" 'Одобровање на задолж.
            MeniDod88(1) = "a-stadokrodobr" 'Одобровање на задолж.
            MeniDod88(2) = "a-anal-odobr-art" 'Одобровање на задолж.
            MeniDod88(3) = "a-pec_odobzadol_poart" 'Одобровање на задолж. - Артикли

            ReDim MeniDod89(24) 'производство
            MeniDod89(0) = "a-proizf" 'Производствен процес
            MeniDod89(1) = "a-otv-rabnal" 'Отварање на раб. налози
            MeniDod89(2) = "a-treb-proiz" 'Планирање на количини
            MeniDod89(3) = "a-priem-proiz" 'Прием на производство
            MeniDod89(4) = "a-anal_rabnal" 'Анализа на раб.налози
            MeniDod89(5) = "a-pec_rabnal" 'Печ.на раб.налози (2.21)
            MeniDod89(6) = "-"
            MeniDod89(7) = "a-sostav" 'Состав на готов производ
            MeniDod89(8) = "a-pr_sostav" 'Промена на суровини
            MeniDod89(9) = "a-semi_fix" 'Семи фиксирани трошоци
            MeniDod89(10) = "a-smeni" 'Евиденција на смени
            MeniDod89(11) = "-"
            MeniDod89(12) = "a-pvopo_rabnal" 'ПВ ОПОРЕЗИВ ПРОМЕТ
            MeniDod89(13) = "a-pregl_fixtros" 'Фиксни трошоци
            MeniDod89(14) = "a-potr_norm" 'Планирана потрошувачка
            MeniDod89(15) = "a-potr_sur" 'Прегл на потр. суровини
            MeniDod89(16) = "a-proizv_votek" 'Произв. во текот.залихи
            MeniDod89(17) = "a-pregl_sema_fixtros" 'Сумарно пред. трошоци
            MeniDod89(18) = "a-kalo_razl" '&Калкулации за разлики за пренос
            MeniDod89(19) = "a-ceni_otst" 'Цени од производство во ЦО
            MeniDod89(20) = "-"
            MeniDod89(21) = "a-proizfazi"
            MeniDod89(22) = "a-proizproces"
            MeniDod89(23) = "a-proizprocesfazi"
            MeniDod89(24) = "a-rabnal-pp-fazi"

            ReDim MeniDod90(3) 'озеленување
            MeniDod90(0) = "a-plan-gener"
            MeniDod90(1) = "a-planprodproiz"
            MeniDod90(2) = "a-pregl-plan-real"
            MeniDod90(3) = "a-izv-plan-real"

            ReDim MeniDod91(20) 'извештаи за земјоделец ИЗВЕШТАИ ЗА ПРОДУКТИВНОСТ ( Мајка на млекара)
            MeniDod91(0) = "a-pog-knig"
            MeniDod91(1) = "a-normpresmtros"
            MeniDod91(2) = "a-pog-plan-tros"
            MeniDod91(3) = "a-plan_tros_mest"
            MeniDod91(4) = "a-pergled_plan_tros_mest"
            MeniDod91(5) = "-"
            MeniDod91(6) = "a-plan-rab-po-oper"
            MeniDod91(7) = "a-preg-plan-realplan"
            MeniDod91(8) = "-"
            MeniDod91(9) = "a-obr-prenplanvoreal"
            MeniDod91(10) = "a-rab-oper-real2"
            MeniDod91(11) = "a-preg-realplan"
            MeniDod91(12) = "-"
            MeniDod91(13) = "a-sintet-vrst-tros"
            MeniDod91(14) = "a-planostv-zik"
            MeniDod91(15) = "-"
            MeniDod91(16) = "a-proizproces"
            MeniDod91(17) = "a-proizprocesfazi"
            MeniDod91(18) = "-"
            MeniDod91(19) = "a-izv-parc-srab"
            MeniDod91(20) = "a-izv-rab-srab"

            ReDim MeniDod92(5) 'Електронски и индустриски производи- 59
            MeniDod92(0) = "a-elek-labeli"
            MeniDod92(1) = "a-vnes-labeli"
            MeniDod92(2) = "-"
            MeniDod92(3) = "a-zal-elek-labeli"
            MeniDod92(4) = "a-razl-elek-labeli"
            MeniDod92(5) = "-"

            ReDim MeniDod93(11) 'пресметка на трошоци и карактер на производство од машина  63
            MeniDod93(0) = "a-pog-knig-mat"
            MeniDod93(1) = "a-vid-mas"
            MeniDod93(2) = "a-sifr-mas"
            MeniDod93(3) = "a-rabotnik"
            MeniDod93(4) = "-"
            MeniDod93(5) = "a-maskgrdiviz"
            MeniDod93(6) = "a-divizii"
            MeniDod93(7) = "a-trosokmesto"
            MeniDod93(8) = "-"
            MeniDod93(9) = "a-operac-gr"
            MeniDod93(10) = "a-operac"
            MeniDod93(11) = "a-podoperac"

            ReDim MeniDod94(8) 'Пресметка на набавна цена по производна - Готови и суровински ставки (62)
            MeniDod94(0) = "a-mpresm-nabcen"
            MeniDod94(1) = "a-sifr-linii"
            MeniDod94(2) = "a-trosokvid"
            MeniDod94(3) = "a-vnes-cen-tros-mest"
            MeniDod94(4) = "a-def-tros-vid"
            MeniDod94(5) = "-"
            MeniDod94(6) = "a-presm-nabcen-gp"
            MeniDod94(7) = "a-pregnabcen-gp"
            MeniDod94(8) = "a-pregplancena-gp"

            ReDim MeniDod95(6) 'Сервис-службав озделенување
            MeniDod95(0) = "a-servis-zemjod"
            MeniDod95(1) = "a-servis_rn_priem_zik"
            MeniDod95(2) = "a-servis_rn_zatv"
            MeniDod95(3) = "a-servis_rn_pecat"
            MeniDod95(4) = "-"
            MeniDod95(5) = "a-pregl-rabn-serv-zik"
            MeniDod95(6) = "a-potr-servis"

            ReDim MeniDod96(6) 'ОДБИВАЊА на животни 3.6770
            MeniDod96(0) = "a-stocarstvo"
            MeniDod96(1) = "a-rasa"
            MeniDod96(2) = "a-diviziiopcija"
            MeniDod96(3) = "a-vnes-dokr-stocar"
            MeniDod96(4) = "-"
            MeniDod96(5) = "a-anal-dok-stocar"
            MeniDod96(6) = "a-prevz-neprevz-dok"

            'Поставување
            ReDim MeniMdi(10)
            MeniMdi(0) = MeniMdi1
            MeniMdi(1) = MeniMdi2
            MeniMdi(2) = MeniMdi3
            MeniMdi(3) = MeniMdi4
            MeniMdi(4) = MeniMdi5
            MeniMdi(5) = MeniMdi6
            MeniMdi(6) = MeniMdi7
            MeniMdi(7) = MeniMdi8
            MeniMdi(8) = MeniMdi11
            MeniMdi(9) = MeniMdi9
            MeniMdi(10) = MeniMdi10
            
            'Поставување на дodатни Мени
            ReDim MeniMdiDodatni(95)
            MeniMdiDodatni(0) = MeniDod1
            MeniMdiDodatni(1) = MeniDod2
            MeniMdiDodatni(2) = MeniDod3
            MeniMdiDodatni(3) = MeniDod4
            MeniMdiDodatni(4) = MeniDod5
            MeniMdiDodatni(5) = MeniDod6
            MeniMdiDodatni(6) = MeniDod7
            MeniMdiDodatni(7) = MeniDod8
            MeniMdiDodatni(8) = MeniDod9
            MeniMdiDodatni(9) = MeniDod10
            MeniMdiDodatni(10) = MeniDod11
            MeniMdiDodatni(11) = MeniDod12
            MeniMdiDodatni(12) = MeniDod13
            MeniMdiDodatni(13) = MeniDod14
            MeniMdiDodatni(14) = MeniDod15
            MeniMdiDodatni(15) = MeniDod16
            MeniMdiDodatni(16) = MeniDod17
            MeniMdiDodatni(17) = MeniDod18
            MeniMdiDodatni(18) = MeniDod19
            MeniMdiDodatni(19) = MeniDod20
            MeniMdiDodatni(20) = MeniDod21
            MeniMdiDodatni(21) = MeniDod22
            MeniMdiDodatni(22) = MeniDod23
            MeniMdiDodatni(23) = MeniDod24
            MeniMdiDodatni(24) = MeniDod25
            MeniMdiDodatni(25) = MeniDod26
            MeniMdiDodatni(26) = MeniDod27
            MeniMdiDodatni(27) = MeniDod28
            MeniMdiDodatni(28) = MeniDod29
            MeniMdiDodatni(29) = MeniDod30
            MeniMdiDodatni(30) = MeniDod31
            MeniMdiDodatni(31) = MeniDod32
            MeniMdiDodatni(32) = MeniDod33
            MeniMdiDodatni(33) = MeniDod34
            MeniMdiDodatni(34) = MeniDod35
            MeniMdiDodatni(35) = MeniDod36
            MeniMdiDodatni(36) = MeniDod37
            MeniMdiDodatni(37) = MeniDod38
            MeniMdiDodatni(38) = MeniDod39
            MeniMdiDodatni(39) = MeniDod40
            MeniMdiDodatni(40) = MeniDod41
            MeniMdiDodatni(41) = MeniDod42
            MeniMdiDodatni(42) = MeniDod43
            MeniMdiDodatni(43) = MeniDod44
            MeniMdiDodatni(44) = MeniDod45
            MeniMdiDodatni(45) = MeniDod46
            MeniMdiDodatni(46) = MeniDod47
            MeniMdiDodatni(47) = MeniDod48
            MeniMdiDodatni(48) = MeniDod49
            MeniMdiDodatni(49) = MeniDod50
            MeniMdiDodatni(50) = MeniDod51
            MeniMdiDodatni(51) = MeniDod52
            MeniMdiDodatni(52) = MeniDod53
            MeniMdiDodatni(53) = MeniDod54
            MeniMdiDodatni(54) = MeniDod55
            MeniMdiDodatni(55) = MeniDod56
            MeniMdiDodatni(56) = MeniDod57
            MeniMdiDodatni(57) = MeniDod58
            MeniMdiDodatni(58) = MeniDod59
            MeniMdiDodatni(59) = MeniDod60
            MeniMdiDodatni(60) = MeniDod61
            MeniMdiDodatni(61) = MeniDod62
            MeniMdiDodatni(62) = MeniDod63
            MeniMdiDodatni(63) = MeniDod64
            MeniMdiDodatni(64) = MeniDod65
            MeniMdiDodatni(65) = MeniDod66
            MeniMdiDodatni(66) = MeniDod67
            MeniMdiDodatni(67) = MeniDod68
            MeniMdiDodatni(68) = MeniDod69
            MeniMdiDodatni(69) = MeniDod70
            MeniMdiDodatni(70) = MeniDod71
            MeniMdiDodatni(71) = MeniDod72
            MeniMdiDodatni(72) = MeniDod73
            MeniMdiDodatni(73) = MeniDod74
            MeniMdiDodatni(74) = MeniDod75
            MeniMdiDodatni(75) = MeniDod76
            MeniMdiDodatni(76) = MeniDod77
            MeniMdiDodatni(77) = MeniDod78
            MeniMdiDodatni(78) = MeniDod79
            MeniMdiDodatni(79) = MeniDod80
            MeniMdiDodatni(80) = MeniDod81
            MeniMdiDodatni(81) = MeniDod82
            MeniMdiDodatni(82) = MeniDod83
            MeniMdiDodatni(83) = MeniDod84
            MeniMdiDodatni(84) = MeniDod85
            MeniMdiDodatni(85) = MeniDod86
            MeniMdiDodatni(86) = MeniDod87
            MeniMdiDodatni(87) = MeniDod88
            MeniMdiDodatni(88) = MeniDod89
            MeniMdiDodatni(89) = MeniDod90
            MeniMdiDodatni(90) = MeniDod91
            MeniMdiDodatni(91) = MeniDod92
            MeniMdiDodatni(92) = MeniDod93
            MeniMdiDodatni(93) = MeniDod94
            MeniMdiDodatni(94) = MeniDod95
            MeniMdiDodatni(95) = MeniDod96

            'Samo za Объедини
            ReDim MeniMdiSamoX(3)
            MeniMdiSamoX(0) = MeniMdi1
            MeniMdiSamoX(1) = MeniMdiX
            MeniMdiSamoX(2) = MeniMdiX2
            MeniMdiSamoX(3) = MeniMdi10
            'Samo za Продажна екипа
            ReDim MeniMdiSamoProd(1)
            MeniMdiSamoProd(0) = MeniMdiProd
            MeniMdiSamoProd(1) = MeniMdi10

            'Kvadrati
            ReDim KMeni1(9)
            KMeni1(0) = "Meni1Nasl"
            KMeni1(1) = "a-matdok"
            KMeni1(2) = "a-findok"
            KMeni1(3) = "a-azurdok"
            KMeni1(4) = "aa-pregnal"
            KMeni1(5) = "aa-pecdok"
            KMeni1(6) = "a-promcen"
            KMeni1(7) = "a-izv_prom_ceni"
            KMeni1(8) = "a-nalogotv"
            KMeni1(9) = "a-profak"

            ReDim KMeni2(9)
            KMeni2(0) = "Meni2Nasl"
            KMeni2(1) = "a-kartart"
            KMeni2(2) = "a-tekzal"
		
            KMeni2(3) = "a-analmatdok"
            KMeni2(4) = "a-sostart"
            KMeni2(5) = "a-promart"
            KMeni2(6) = "a-promtar"
            KMeni2(7) = "aa-komerc"
            KMeni2(8) = "a-odjava"
            KMeni2(9) = "a-det_preg_matdok"

            ReDim KMeni3(9)
            KMeni3(0) = "Meni3Nasl"
            KMeni3(1) = "a-kartkup"
            KMeni3(2) = "a-kartdob"
            KMeni3(3) = "a-specifkup"
		
            KMeni3(4) = "a-specifdob"
            KMeni3(5) = "a-napl"
            KMeni3(6) = "a-speckta"
            KMeni3(7) = "a-analfindok"
            KMeni3(8) = "a-kup"
            KMeni3(9) = "a-nepl_fakt"

            ReDim KMeni4(7)
            KMeni4(0) = "Meni4Nasl"
            KMeni4(1) = "a-katart"
            KMeni4(2) = "a-komint"
            KMeni4(3) = "aa-matic"
            KMeni4(4) = "aa-pregmatic"
            KMeni4(5) = "a-raskn"
            KMeni4(6) = "a-export"
            KMeni4(7) = "a-nar-odscanpal"

            ReDim KMeni5(6)
            KMeni5(0) = "Meni5Nasl"
            KMeni5(1) = "a-pregmatnal"
            KMeni5(2) = "a-nalog"
            KMeni5(3) = "a-knfakt"

            KMeni5(4) = "a-specmatnal"
            KMeni5(5) = "a-specnal"
            KMeni5(6) = "a-neazur_dok"

            ReDim KMeni6(8)
            KMeni6(0) = "Meni6Nasl"
            KMeni6(1) = "a-ispfakt"
            KMeni6(2) = "a-kalk"
            KMeni6(3) = "a-pr_dev_kalk"
            KMeni6(4) = "a-pec_dev_fra"
            KMeni6(5) = "a-pec_devprofakt"
            KMeni6(6) = "a-naracka_scan"
            KMeni6(7) = "a-pec_rabnal"
            KMeni6(8) = "a-odob_zadol"

            ReDim KMeni7(9)
            KMeni7(0) = "Meni7Nasl"
            KMeni7(1) = "a-podgr"
            KMeni7(2) = "a-grupi"
            KMeni7(3) = "a-orged"
            KMeni7(4) = "a-tarifi"
            KMeni7(5) = "a-tipdok"
            KMeni7(6) = "a-tipnal"
            KMeni7(7) = "a-ktoan"
            KMeni7(8) = "a-gregion"
            KMeni7(9) = "a-gtipkup"
            ReDim KMeni8(9)
            KMeni8(0) = "Meni8Nasl"
            KMeni8(1) = "a-pregart"
            KMeni8(2) = "a-pregkomint"
            KMeni8(3) = "a-pregpgr"
            KMeni8(4) = "a-preggr"
            KMeni8(5) = "a-pregorg"
            KMeni8(6) = "a-pregtar"
            KMeni8(7) = "a-pregtipdok"
            KMeni8(8) = "a-pregtipnal"
            KMeni8(9) = "a-pregkto"

            ReDim KMeni9(6)
            KMeni9(0) = "Meni9Nasl"
            KMeni9(1) = "a-toplistavred"
            KMeni9(2) = "a-toplistakup"
            KMeni9(3) = "a-vkrs_pokom"
            KMeni9(4) = "a-prodart_komint"
            KMeni9(5) = "a-vkrs_poart"
            KMeni9(6) = "a-analfindok_naplata"

            ' MeniPrazen is recreated here. Every slot filled with it below shares this single
            ' object.
            ReDim MeniPrazen(0)
            MeniPrazen(0) = "a-meni-prazen"

            ' Nine tile slots, 0 to 8, matching InicPrazniMenija and PostaviPraznoMeniKvadr.
            ReDim MeniKvadr(8)
            'kvartovi
            MeniKvadr(0) = KMeni1
            MeniKvadr(1) = KMeni2
            MeniKvadr(2) = KMeni3
            MeniKvadr(3) = KMeni4
            MeniKvadr(4) = KMeni5
            MeniKvadr(5) = KMeni6
            MeniKvadr(6) = KMeni7
            MeniKvadr(7) = KMeni8
            MeniKvadr(8) = KMeni9
            ReDim MeniKvadrSamoX(8)
            ' These are the same MeniMdiX and MeniMdiX2 arrays that MeniMdiSamoX holds.
            MeniKvadrSamoX(0) = MeniMdiX
            MeniKvadrSamoX(1) = MeniMdiX2

            MeniKvadrSamoX(2) = MeniPrazen
            MeniKvadrSamoX(3) = MeniPrazen
            MeniKvadrSamoX(4) = MeniPrazen
            MeniKvadrSamoX(5) = MeniPrazen
            MeniKvadrSamoX(6) = MeniPrazen
            MeniKvadrSamoX(7) = MeniPrazen
            MeniKvadrSamoX(8) = MeniPrazen
            'kvartovi samo Продажна екипа
            ReDim MeniKvadrSamoProd(8)
            ' MeniMdiProd is shared with MeniMdiSamoProd(0).
            MeniKvadrSamoProd(0) = MeniMdiProd

            MeniKvadrSamoProd(1) = MeniPrazen
            MeniKvadrSamoProd(2) = MeniPrazen
            MeniKvadrSamoProd(3) = MeniPrazen
            MeniKvadrSamoProd(4) = MeniPrazen
            MeniKvadrSamoProd(5) = MeniPrazen
            MeniKvadrSamoProd(6) = MeniPrazen
            MeniKvadrSamoProd(7) = MeniPrazen
            MeniKvadrSamoProd(8) = MeniPrazen
            'Инит на мапата за слики
            SlikiMap = New System.Collections.Hashtable
		SlikiteSeInicirani = False
		
	End Sub
	
	''' <summary>
	''' Fills the icon map once. The flag matters because Hashtable.Add throws on a duplicate key.
	''' SlikiMap must already have been created by InicPrazniMenija or InicDefMenija. Both reset the
	''' flag, so call this again after either of them. Codes without an entry give vbNullString from
	''' DajSlika.
	''' </summary>
	Public Shared Sub InicSlikiMap()
		
		If SlikiteSeInicirani Then Return
		SlikiteSeInicirani = True
		SlikiMap.Add("a-kraj", "exit.ico")
		SlikiMap.Add("a-analfindok", "a-analfindok16.ico")
		SlikiMap.Add("a-analmatdok", "a-analmatdok16.ico")
		SlikiMap.Add("a-kalk", "a-kalk16.ico")
		SlikiMap.Add("a-kartart", "a-kartart16.ico")
		SlikiMap.Add("a-specifdob", "a-specifdob16.ico")
		SlikiMap.Add("a-specifkup", "a-specifkup16.ico")
		SlikiMap.Add("a-tekzal", "a-tekzal16.ico")
        SlikiMap.Add("a-pecdok", "print.ico")
	End Sub
	
	''' <summary>
	''' Gives "N" only for codes listed in prazno, matched exactly and case-sensitively. Every other
	''' code, Nothing included, gets "D".
	''' </summary>
	Public Shared Function PoDefaultDozvolenaOpcija(ByVal KodAkcija As String) As String
		
		Dim prazno() As String
		ReDim prazno(0)
		prazno(0) = "qwe"
		If System.Array.IndexOf(prazno, KodAkcija) >= 0 Then
			PoDefaultDozvolenaOpcija = "N"
		Else
			PoDefaultDozvolenaOpcija = "D"
		End If
		
	End Function
	
	''' <summary>
	''' Lists every action code reachable from MeniMdi, and returns the submenu names met on the way
	''' through SiteDodatniMenija. Only MeniMdi and the submenus its "+" codes reach are walked.
	''' Tiles, SamoX and SamoProd menus, and unreferenced MeniDod arrays are not listed. Repeats are
	''' kept. MeniMdi3 sits in MeniMdi(2) and is also reached through "a-meni3+" in MeniMdi2, so its
	''' codes come out twice. "a-pdrugimat" is recorded as a submenu three times: from MeniMdi(2),
	''' through "a-meni3+", and through "a-drugimat+".
	''' </summary>
	Public Shared Function DajSiteMoznosti(ByRef SiteDodatniMenija() As String) As String()
		
		Dim i As Integer
		Dim acMoznosti() As String
		Dim jdx As Integer
		Dim KodAkcija As String
		Dim brDodatniMenija As Integer
		
		' Empty arrays with upper bound -1, not Nothing, so callers can test UBound without a
		' Nothing check.
		ReDim acMoznosti(-1)
		ReDim SiteDodatniMenija(-1)
		brDodatniMenija = -1
		If MeniMdi Is Nothing Then
			DajSiteMoznosti = acMoznosti
			Exit Function
		End If
		' The outer loop covers every top-level menu in array order.
		For i = 0 To UBound(MeniMdi, 1)
			' Starts at 1 because element 0 is the menu header, not an action.
			For jdx = 1 To UBound(MeniMdi(i))
				KodAkcija = MeniMdi(i)(jdx)
				If KodAkcija.EndsWith("+") Then
					brDodatniMenija = brDodatniMenija + 1
					' The submenu name is recorded before recursing, so a parent always precedes
					' the submenus it contains.
					ReDim Preserve SiteDodatniMenija(brDodatniMenija)
					' Replace removes every "+", while the lookup removes only the last character.
					' The two agree only for a single trailing "+".
					SiteDodatniMenija(brDodatniMenija) = KodAkcija.Replace("+", "")
					RekurzDajSiteMoznosti(KodAkcija, acMoznosti, SiteDodatniMenija, brDodatniMenija)
				Else
					' Separators are not actions and are left out.
					If KodAkcija <> "-" Then
						ReDim Preserve acMoznosti(UBound(acMoznosti) + 1)
						acMoznosti(UBound(acMoznosti)) = KodAkcija
					End If
				End If
			Next jdx
		Next i
		DajSiteMoznosti = acMoznosti
		
	End Function
	
	''' <summary>
	''' Walks one submenu reference for DajSiteMoznosti. KodAkcija must end in exactly one "+".
	''' Substring drops only the last character to build the lookup name, while the caller records
	''' the name with every "+" removed. Example: "a-pecdok+" looks up header "a-pecdok" in
	''' MeniMdiDodatni, finds MeniDod8, and walks its items from index 1. There is no visited list,
	''' so a submenu that refers back to itself, directly or through another submenu, recurses
	''' without end. An unknown name returns at once; the caller has already recorded it in
	''' SiteDodatniMenija.
	''' </summary>
	Private Shared Sub RekurzDajSiteMoznosti(ByVal KodAkcija As String, ByRef acMoznosti() As String, ByRef SiteDodatniMenija() As String, ByRef wKolkuDodatniMenija As Integer)
		
		Dim acMeni() As String
		Dim i As Integer
		Dim sKod As String
		
		' Drops only the final "+" to get the header name to look up.
		sKod = KodAkcija.Substring(0, KodAkcija.Length - 1)
		If LocirajMeni(sKod, acMeni, MeniMdiDodatni) = False Then Exit Sub
		' Index 0 is the header. A submenu holding only its header, such as MeniDod63, contributes
		' no actions.
		For i = 1 To UBound(acMeni)
			KodAkcija = acMeni(i)
			If KodAkcija.EndsWith("+") Then
				' The counter is ByRef and must stay equal to UBound(SiteDodatniMenija) across
				' every recursion level.
				wKolkuDodatniMenija = wKolkuDodatniMenija + 1
				ReDim Preserve SiteDodatniMenija(wKolkuDodatniMenija)
				SiteDodatniMenija(wKolkuDodatniMenija) = KodAkcija.Replace("+", "")
				RekurzDajSiteMoznosti(KodAkcija, acMoznosti, SiteDodatniMenija, wKolkuDodatniMenija)
			Else
				If KodAkcija <> "-" Then
					ReDim Preserve acMoznosti(UBound(acMoznosti) + 1)
					acMoznosti(UBound(acMoznosti)) = KodAkcija
				End If
			End If
		Next i
		
	End Sub
	
	''' <summary>
	''' Finds the submenu whose element 0 equals KodAkcija. The first match wins, so with duplicate
	''' headers the later ones are never returned. MeniDod is written only on success. A Nothing
	''' collection returns the Boolean default False. Every element must be an array with at least
	''' element 0; a Nothing element throws.
	''' </summary>
	Public Shared Function LocirajMeni(ByVal KodAkcija As String, ByRef MeniDod() As String, ByRef MeniDodMdiPole()() As String) As Boolean
		
		Dim i As Integer
		
		' A Nothing collection returns the Boolean default False.
		If MeniDodMdiPole Is Nothing Then Exit Function
		For i = 0 To UBound(MeniDodMdiPole, 1)
			' Each element must have at least element 0.
			If MeniDodMdiPole(i)(0) = KodAkcija Then
				MeniDod = MeniDodMdiPole(i)
				Return True
			End If
		Next i
		Return False
		
	End Function
	
	''' <summary>
	''' Returns the icon file name for an action code. It returns vbNullString while the map is not
	''' filled or when the code has no entry. Once the map is filled, a Nothing KodSlika makes
	''' Hashtable throw.
	''' </summary>
	Public Shared Function DajSlika(ByVal KodSlika As String) As String
		
		Dim aSlika As Object
		
		If SlikiteSeInicirani = False Then
			DajSlika = vbNullString
			Exit Function
		End If
		
		' Hashtable.Item gives Nothing for a missing key instead of throwing.
		aSlika = SlikiMap.Item(KodSlika)
		If aSlika Is Nothing Then
			DajSlika = vbNullString
			Exit Function
		End If
		' Keys and values are strings as added in InicSlikiMap; Convert.ToString returns the
		' stored name unchanged.
		DajSlika = Convert.ToString(aSlika)
	End Function
	
	''' <summary>
	''' These getters return the stored arrays themselves. A caller that changes an element changes
	''' the shared definition.
	''' </summary>
	Public Shared ReadOnly Property ToolMeniDefinicija() As String()
        Get
            ToolMeniDefinicija = ToolMeni
        End Get
	End Property
	
	Public Shared ReadOnly Property ToolMeniDefinicijaAuto() As String()
        Get
            ToolMeniDefinicijaAuto = ToolMeniAuto
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh one-element array on every call, so a caller can change it without touching
    ''' any stored menu.
    ''' </summary>
    Public Shared ReadOnly Property ToolMeniSamoXDefinicija() As String()
        Get
            Dim prazno() As String
            ReDim prazno(0)
            prazno(0) = "prazno"
            ToolMeniSamoXDefinicija = prazno
        End Get
	End Property
	
	Public Shared ReadOnly Property ToolMeniSliki() As String()
        Get
            ToolMeniSliki = ToolSliki
        End Get
    End Property
    Public Shared ReadOnly Property ToolMeniSlikiAuto() As String()
        Get
            ToolMeniSlikiAuto = ToolSlikiAuto
        End Get
    End Property

    ''' <summary>
    ''' Returns the live jagged array. Callers see later additions and removals only if they read
    ''' the property again, since ReDim Preserve replaces the outer array.
    ''' </summary>
    Public Shared ReadOnly Property MdiMeniDefinicija() As String()()
        Get
            MdiMeniDefinicija = MeniMdi
        End Get
    End Property

    Public Shared ReadOnly Property MdiMeniSamoXDefinicija() As String()()
        Get
            MdiMeniSamoXDefinicija = MeniMdiSamoX
        End Get
    End Property
    Public Shared ReadOnly Property MdiMeniSamoProdDefinicija() As String()()
        Get
            MdiMeniSamoProdDefinicija = MeniMdiSamoProd
        End Get
    End Property

    Public Shared ReadOnly Property MdiMeniDodatniDefinicija() As String()()
        Get
            MdiMeniDodatniDefinicija = MeniMdiDodatni
        End Get
	End Property
	
	Public Shared ReadOnly Property KvadrMeniDefinicija() As String()()
        Get
            KvadrMeniDefinicija = MeniKvadr 'Ново Мени V.2.0
        End Get
	End Property
	Public Shared ReadOnly Property KvadrMeniSamoXDefinicija() As String()()
        Get
            KvadrMeniSamoXDefinicija = MeniKvadrSamoX 'Ново Мени V.2.0
        End Get
	End Property
	Public Shared ReadOnly Property KvadrMeniSamoProdDefinicija() As String()()
        Get
            KvadrMeniSamoProdDefinicija = MeniKvadrSamoProd 'Ново Мени V.2.21
        End Get
	End Property

    ''' <summary>
    ''' Adds or removes one option by submenu header. wAktDaNe "D" adds, "N" removes, and any other
    ''' value changes nothing. The collections are searched in a fixed order: tiles, MDI menus,
    ''' submenus, then the sales-team tiles and menus. The search stops at the first collection
    ''' holding a submenu whose element 0 equals wPodMeni. MeniKvadrSamoProd(0) and
    ''' MeniMdiSamoProd(0) both start with "a-menip", so a change aimed at "a-menip" lands only in
    ''' the tile collection. The SamoX collections are never touched here.
    ''' </summary>
    Public Shared Sub DodajOdzemiMoznost(ByVal wPodMeni As String, ByVal wMoznost As String, ByVal wAktDaNe As String, ByVal wLinijaPred As String, ByVal wPredMoznost As String)

        If wAktDaNe = "D" Then
            ' Tiles take no separator, so "N" is forced here regardless of wLinijaPred.
            If Dodaj_1_Moznost(MeniKvadr, wPodMeni, wMoznost, "N", wPredMoznost) Then Exit Sub
            If Dodaj_1_Moznost(MeniMdi, wPodMeni, wMoznost, wLinijaPred, wPredMoznost) Then Exit Sub
            If Dodaj_1_Moznost(MeniMdiDodatni, wPodMeni, wMoznost, wLinijaPred, wPredMoznost) Then Exit Sub

            ' The sales-team collections are searched only when Zemi.MeniProdDali is "D".
            If Zemi.MeniProdDali = "D" Then
                If Dodaj_1_Moznost(MeniKvadrSamoProd, wPodMeni, wMoznost, "N", wPredMoznost) Then Exit Sub
                If Dodaj_1_Moznost(MeniMdiSamoProd, wPodMeni, wMoznost, wLinijaPred, wPredMoznost) Then Exit Sub
            End If
        ElseIf wAktDaNe = "N" Then
            If Odzemi_1_Moznost(MeniKvadr, wPodMeni, wMoznost) Then Exit Sub
            If Odzemi_1_Moznost(MeniMdi, wPodMeni, wMoznost) Then Exit Sub
            If Odzemi_1_Moznost(MeniMdiDodatni, wPodMeni, wMoznost) Then Exit Sub
            If Zemi.MeniProdDali = "D" Then
                If Odzemi_1_Moznost(MeniKvadrSamoProd, wPodMeni, wMoznost) Then Exit Sub
                If Odzemi_1_Moznost(MeniMdiSamoProd, wPodMeni, wMoznost) Then Exit Sub
            End If
        End If

	End Sub
	
    ''' <summary>
    ''' Inserts wMoznost into the first submenu of MeniSite whose header is wPodMeni. It returns
    ''' True as soon as the header matches, so the caller stops searching other collections. It
    ''' returns False only when no header in this collection matches.
    ''' </summary>
    Private Shared Function Dodaj_1_Moznost(ByRef MeniSite()() As String, ByVal wPodMeni As String, ByVal wMoznost As String, ByVal wLinijaPred As String, ByVal wPredMoznost As String) As Boolean
        Dim i As Integer
        Dim arSubMeni() As String
        Dim WrMora As Integer
        Dim ImaPred As Boolean
        Dim indexPred As Integer

        For i = 0 To UBound(MeniSite, 1)
            arSubMeni = MeniSite(i)
            ' Zero-length submenus are skipped rather than read at element 0.
            If UBound(arSubMeni) > -1 AndAlso arSubMeni(0) = wPodMeni Then
                ' An option already present, anywhere in the array including the header slot,
                ' counts as done. Nothing is added, not even the separator. Array.IndexOf is an
                ' exact, case-sensitive match.
                If System.Array.IndexOf(arSubMeni, wMoznost) >= 0 Then Return True
                ImaPred = False
                ' The default position is one past the last item. A wPredMoznost that is empty or
                ' not found leaves the option appended at the end.
                WrMora = UBound(arSubMeni) + 1
                ' An empty wPredMoznost means append.
                If wPredMoznost <> "" Then
                    indexPred = System.Array.IndexOf(arSubMeni, wPredMoznost)
                    If indexPred >= 0 Then
                        WrMora = indexPred
                        ImaPred = True
                    End If
                End If

                If wLinijaPred = "D" Then
                    ' With a separator, the array grows by two: "-" goes at WrMora and the option
                    ' right after it. Example: appending "a-x" to {"a-meni10","a-pomos","a-about"}
                    ' gives {"a-meni10","a-pomos","a-about","-","a-x"}.
                    ReDim Preserve arSubMeni(UBound(arSubMeni) + 2)
                    ' ShiftNadolu is called only when the before-option was found. When appending,
                    ' the new slots are already free at the end.
                    If ImaPred Then UnvPole.ShiftNadolu(arSubMeni, WrMora, 2)
                    arSubMeni(WrMora) = "-"
                    WrMora = WrMora + 1
                Else
                    ReDim Preserve arSubMeni(UBound(arSubMeni) + 1)
                    If ImaPred Then UnvPole.ShiftNadolu(arSubMeni, WrMora, 1)
                End If
                ' The stored value is trimmed.
                arSubMeni(WrMora) = wMoznost.Trim
                ' ReDim Preserve made a new array, so this write-back is what makes the change
                ' visible. Any other variable or collection holding the old array keeps the old
                ' content. For example, MeniDod1 and MeniMdi(2) both hold MeniMdi3, and
                ' MeniKvadrSamoProd(0) and MeniMdiSamoProd(0) both hold MeniMdiProd.
                MeniSite(i) = arSubMeni
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Removes wMoznost from the first submenu whose header is wPodMeni. Like Dodaj_1_Moznost, it
    ''' returns True once the header matches, even when the option is missing, so later collections
    ''' are not searched. Only the first occurrence is removed. Passing "-" removes the first
    ''' separator. Passing the header itself removes element 0, after which the submenu can no
    ''' longer be found by name.
    ''' </summary>
    Private Shared Function Odzemi_1_Moznost(ByRef MeniSite()() As String, ByVal wPodMeni As String, ByVal wMoznost As String) As Boolean
        Dim i As Integer
        Dim ArSubMeni() As String
        Dim indexPocetok As Integer


        For i = 0 To UBound(MeniSite, 1)
            ArSubMeni = MeniSite(i)
            If UBound(ArSubMeni) > -1 AndAlso ArSubMeni(0) = wPodMeni Then
                ' The word "celomeni" removes the whole submenu, not one option.
                If wMoznost = "celomeni" Then
                    ShiftOstatok(MeniSite, i)
                    ' The collection becomes one slot shorter and every later submenu moves up one
                    ' index. After this on MeniKvadr, fixed tile indexes above the new upper bound
                    ' no longer exist. DodajEdnoMeniKvadr then ignores them, while ZameniKvadr and
                    ' the Brisi methods throw. Shrinking a one-element collection leaves a
                    ' zero-length array.
                    ReDim Preserve MeniSite(UBound(MeniSite, 1) - 1)
                    Return True
                End If
                ' A missing option still returns True below, ending the caller's search.
                indexPocetok = System.Array.IndexOf(ArSubMeni, wMoznost)
                If indexPocetok < 0 Then
                    Return True
                End If
                ArSubMeni = CType(ArSubMeni.Clone(), String())
                ShiftOstatok(ArSubMeni, indexPocetok)
                ReDim Preserve ArSubMeni(UBound(ArSubMeni) - 1)
                MeniSite(i) = ArSubMeni
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' wIndexNula True replaces slot 0, which must already exist. False appends at the end. MeniMdi
    ''' must not be Nothing.
    ''' </summary>
    Public Shared Sub DodajEdnoMeniMdi(ByVal acMeni() As String, ByVal wIndexNula As Boolean)
        If wIndexNula Then
            MeniMdi(0) = acMeni
        Else
            ReDim Preserve MeniMdi(UBound(MeniMdi, 1) + 1)
            MeniMdi(UBound(MeniMdi, 1)) = acMeni
        End If
    End Sub

    ''' <summary>
    ''' An index above the upper bound is silently ignored. A negative index passes this test and
    ''' throws.
    ''' </summary>
    Public Shared Sub DodajEdnoMeniKvadr(ByVal acMeni() As String, ByVal wIndex As Integer)
        If wIndex <= UBound(MeniKvadr, 1) Then
            MeniKvadr(wIndex) = acMeni
        End If
    End Sub

    ''' <summary>
    ''' Resets MeniMdi to one startup menu. The variant ending in "a-about" is used when
    ''' PrivKor.Meni_Ima is True.
    ''' </summary>
    Public Shared Sub PostaviPrvoMeniMdi()
        ReDim MeniMdi(0)
        If PrivKor.Meni_Ima Then
            MeniMdi(0) = MeniMdiPocetnoPrivKor
        Else
            MeniMdi(0) = MeniMdiPocetno
        End If
    End Sub

    ''' <summary>
    ''' Builds a new nine-slot outer array, leaving any array previously taken from
    ''' KvadrMeniDefinicija unchanged. All slots share the one MeniPrazen object, which must already
    ''' exist.
    ''' </summary>
    Public Shared Sub PostaviPraznoMeniKvadr()
        'kvartovi
        Dim acMeni(8)() As String
        acMeni(0) = MeniPrazen
        acMeni(1) = MeniPrazen
        acMeni(2) = MeniPrazen
        acMeni(3) = MeniPrazen
        acMeni(4) = MeniPrazen
        acMeni(5) = MeniPrazen
        acMeni(6) = MeniPrazen
        acMeni(7) = MeniPrazen
        acMeni(8) = MeniPrazen
        MeniKvadr = acMeni
    End Sub

    ''' <summary>
    ''' Rebuilds the full toolbar from DefToolBar, then keeps only the codes that appear somewhere
    ''' in the current MeniMdi, in their original order. Run it after MeniMdi has its final content.
    ''' "prazno" and "separ" survive only if some MDI submenu holds that exact string, and none of
    ''' the menus defined here do. ToolMeniAuto and ToolSlikiAuto are not filtered.
    ''' </summary>
    Public Shared Sub ReduciranToolBar()
        DefToolBar()
        Dim i As Integer
        ' Flags are collected for every entry first; compaction then runs in a second pass over
        ' them.
        Dim AktivnaMoznost(UBound(ToolMeni)) As Boolean
        Dim br As Integer
        Dim nov As Integer
        br = UBound(ToolMeni)
        For i = 0 To br
            AktivnaMoznost(i) = MoznostMdiPostoi(ToolMeni(i))
        Next i
        nov = -1
        For i = 0 To br
            If AktivnaMoznost(i) Then
                nov = nov + 1
                ' nov never exceeds i, so compacting in place never overwrites an entry not yet
                ' read. ToolSliki is moved with the same index so both arrays stay parallel.
                ToolMeni(nov) = ToolMeni(i)
                ToolSliki(nov) = ToolSliki(i)
            End If
        Next i
        ' No surviving code falls back to the single "prazno" entry, so the toolbar arrays are
        ' never empty.
        If nov < 0 Then
            PrazenToolBar()
        Else
            ReDim Preserve ToolMeni(nov)
            ReDim Preserve ToolSliki(nov)
        End If
    End Sub

    ''' <summary>
    ''' Searches every element of each MDI submenu, header included. MeniMdi must not be Nothing.
    ''' Zero-length submenus are skipped.
    ''' </summary>
    Private Shared Function MoznostMdiPostoi(ByVal wMoznost As String) As Boolean
        Dim acSub() As String
        Dim i As Integer
        For i = 0 To UBound(MeniMdi)
            acSub = MeniMdi(i)
            If UBound(acSub) > -1 Then
                If System.Array.IndexOf(acSub, wMoznost) >= 0 Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Moves items one slot up inside the array object itself. The array parameter is ByVal, but it
    ''' is a reference, so the caller's array is changed. The last slot keeps a copy until the
    ''' caller shrinks the array. Example: {"h","a","b","c"} with wPoc 1 becomes {"h","b","c","c"},
    ''' and ReDim Preserve to upper bound 2 then gives {"h","b","c"}. Any other holder of the same
    ''' array sees the shifted items with the old length.
    ''' </summary>
    Private Shared Sub ShiftOstatok(ByVal acMeni() As String, ByVal wPoc As Integer)
        Dim jdx As Integer
        For jdx = wPoc To UBound(acMeni) - 1
            acMeni(jdx) = acMeni(jdx + 1)
        Next
    End Sub

    Private Shared Sub ShiftOstatok(ByVal MeniSite()() As String, ByVal wPoc As Integer)
        Dim jdx As Integer
        For jdx = wPoc To UBound(MeniSite, 1) - 1
            MeniSite(jdx) = MeniSite(jdx + 1)
        Next
    End Sub

    ''' <summary>
    ''' Swaps only references. Both indexes must lie between 0 and the current upper bound.
    ''' </summary>
    Public Shared Sub ZameniKvadr(ByVal wPrvo As Integer, ByVal wVtoro As Integer)
        Dim arPom() As String
        arPom = MeniKvadr(wPrvo)
        MeniKvadr(wPrvo) = MeniKvadr(wVtoro)
        MeniKvadr(wVtoro) = arPom
    End Sub

    ''' <summary>
    ''' Keeps the slot but drops all items, leaving only the new header. Later DodajOdzemiMoznost
    ''' calls can then fill it by that name.
    ''' </summary>
    Public Shared Sub BrisiPodMeniKvadr(ByVal wKoePodMeni0Bazirano As Integer, ByVal wNovoIme As String)
        MeniKvadr(wKoePodMeni0Bazirano) = New String() {wNovoIme}
    End Sub
    ''' <summary>
    ''' Keeps the slot but drops all items, leaving only the new header. Later DodajOdzemiMoznost
    ''' calls can then fill it by that name.
    ''' </summary>
    Public Shared Sub BrisiPodMeniMdi(ByVal wKoePodMeni0Bazirano As Integer, ByVal wNovoIme As String)
        MeniMdi(wKoePodMeni0Bazirano) = New String() {wNovoIme}
    End Sub

    ''' <summary>
    ''' Appends a submenu holding only its header. Options are then added through DodajOdzemiMoznost
    ''' using wNovoIme.
    ''' </summary>
    Public Shared Sub DodajPraznoPodMeniMdi(ByVal wNovoIme As String)
        ReDim Preserve MeniMdi(UBound(MeniMdi) + 1)
        MeniMdi(UBound(MeniMdi)) = New String() {wNovoIme}
    End Sub
	
End Class
