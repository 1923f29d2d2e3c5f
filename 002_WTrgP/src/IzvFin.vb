' Adds a shorter overload of the shared KartIOS routine, which passes every argument unchanged to
' the fuller overload and adds the fixed value "N" as the last argument.
Option Strict Off
Option Explicit On
Partial Public Class IzvFin
	
    ''' <summary>
    ''' Shared by the whole class rather than per instance, and set to "D" when the class is first
    ''' used.
    ''' </summary>
    Private Shared PrikKom As String = "D"

	''' <summary>
	''' Takes the same parameters as the fuller overload minus the last one, so callers that leave
	''' it out get "N".
	''' </summary>
	Public Shared Sub KartIOS(ByVal EkranPrinter As String, ByVal SifKomint As String, ByVal SifOrgEd As String, ByVal Konto As String, ByVal DaliIos As DaNe, ByVal KupDob As KupuvacDobavuvac, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal KakoZatv As DaNe, ByVal GSifOrgEd As String, ByVal PokojDat As Podreduvanje, ByVal PoKonta As DaNe, ByVal DatDospOd As String, ByVal DatDospDo As String, ByVal Prored As DaNe, ByVal ImeParBaza As String, ByVal PoFaktUpl As String, ByVal Pat As String, ByVal TipNal As String, ByVal Divizija As String, ByVal KoiPat As String, ByVal PoDivizii As DaNe, ByVal GrpPo As GrupirajPo, ByVal PrikPrebPrethProm As DaNe)

		' Positional order must match the target's parameter list exactly, because swapping two
		' String arguments would still compile.
		KartIOS(EkranPrinter, SifKomint, SifOrgEd, Konto, DaliIos, KupDob, DatDokOd, DatDokDo, DatNalOd, DatNalDo, KakoZatv, GSifOrgEd, PokojDat, PoKonta, DatDospOd, DatDospDo, Prored, ImeParBaza, PoFaktUpl, Pat, TipNal, Divizija, KoiPat, PoDivizii, GrpPo, PrikPrebPrethProm, "N")

	End Sub

End Class
