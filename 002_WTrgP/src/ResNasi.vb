''' <summary>
''' Gives out the program's resource sets, compiled into WTrgP.exe from Resursi\Res*.resx as
''' WTrgP.Res&lt;Ime&gt;.resources. A language with a set of its own (WTrgP.Res&lt;Ime&gt;_&lt;jazik&gt;)
''' gets it; any other language falls back to the one set of that name.
''' </summary>
Public Module ResNasi

    ''' <summary>Screen language set by PostaviIminja, "MK" until then.</summary>
    Public Kultura As String = "MK"

    Private Setovi As New Hashtable

    Public Sub PostaviIminja(ByVal jazik As String)
        Kultura = jazik
    End Sub

    Private Function DajSet(ByVal Ime As String, ByVal jazik As String) As ResN
        Dim Asm As Reflection.Assembly = GetType(ResN).Assembly
        Dim Osnova As String = "WTrgP.Res" & Ime
        If Asm.GetManifestResourceInfo(Osnova & "_" & jazik & ".resources") IsNot Nothing Then Osnova &= "_" & jazik
        If Not Setovi.ContainsKey(Osnova) Then
            Dim rm As New ResN(Osnova, Asm)
            ' The code asks for a few keys in two spellings (m-SifOE, m-sifoe); the set holds one.
            rm.IgnoreCase = True
            Setovi(Osnova) = rm
        End If
        Return Setovi(Osnova)
    End Function

    Public Function ResTekDaj() As ResN
        Return DajSet("Tek", Kultura)
    End Function

    Public Function ResMeniDaj() As ResN
        Return DajSet("Meni", Kultura)
    End Function

    Public Function ResNorrelorDaj() As ResN
        Return DajSet("Norrelor", Kultura)
    End Function

    Public Function ResPorDaj() As ResN
        Return DajSet("Por", Kultura)
    End Function

    Public Function ResMatDaj() As ResN
        Return DajSet("Mat", Kultura)
    End Function

    Public Function ResAboutDaj() As ResN
        Return DajSet("About", Kultura)
    End Function

    ''' <summary>Report captions in the report language, which may differ from the screen's.</summary>
    Public Function ResOpisiDaj(ByVal jazik As String) As ResN
        Return DajSet("Opisi", jazik)
    End Function

    ''' <summary>
    ''' The wait message for a level, keyed by the level's name in the Por set; upozor gets the
    ''' "Prekin" text, shown when the run can be interrupted.
    ''' </summary>
    Public Function StatusPor(ByVal Nivo As JaviPor.OpasNivo, ByRef upozor As String) As String
        upozor = ResPorDaj.GetStrRob("Prekin")
        Return ResPorDaj.GetStrRob(Nivo.ToString())
    End Function

    ''' <summary>Label of the catalogue purchase price (TekParam.CenaNabSifrovnik).</summary>
    Public Function CenaNabSifr() As String
        Return ResTekDaj.GetStrRob("CenaNabSifr")
    End Function

End Module
