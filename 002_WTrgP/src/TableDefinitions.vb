Public Enum SostDataObj
    Nedefiniran
    DefiniranNov
    DefiniranOdBaza
End Enum
Public Enum SostStavka
    ''' <summary>
    ''' Nov is 0, so an unset SostStavka field reads as Nov.
    ''' </summary>
    Nov 'Ovaa stavka e nova i ne ja zapisuvaj vo baza, pri azuriranje
    Brisi
    Postoecki  'Ovaa stavka e postoecka i vo baza treba da bide postoecka vo baza
    PostoeckiPromenet
End Enum
