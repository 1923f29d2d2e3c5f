Partial Public Class OpstTugaComboBox

    ''' <summary>
    ''' Kombo so sifrovnikot KojSifrovnik (sp_podigni_sifrovnik @Tabela): dolzinata na sifrata i
    ''' vodeckite nuli se zemaat od karakteristikite na sifrovnikot. Bez PagackiPriVlez listata se
    ''' otvora pri vlez.
    ''' </summary>
    Public Sub New(ByVal KojSifrovnik As String, ByVal DaliSortiran As Boolean, Optional ByVal NasTip As OpstSifrovnik.KakovSifrovnikString = OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
        Me.New(KojSifrovnik, DaliSortiran, NasTip, True)
    End Sub

    Public Sub New(ByVal KojSifrovnik As String, ByVal DaliSortiran As Boolean, ByVal NasTip As OpstSifrovnik.KakovSifrovnikString, ByVal wPagackiPriVlez As Boolean)
        MyBase.New(DaliSortiran, NasTip, wPagackiPriVlez, Sifrovnici.OdrDolzSifra(KojSifrovnik))
        bKojSifrovnik = KojSifrovnik
        bKarakteristikiSifrovnici = Sifrovnici.OdrKarakteristiki(KojSifrovnik)
        bNapolnet = False
    End Sub

End Class
