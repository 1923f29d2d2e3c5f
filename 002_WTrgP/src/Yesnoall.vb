''' <summary>
''' Three choices for a prompt: yes, no, or yes to all.
''' </summary>
Public Enum Yesnoall
    yes
    no
    yestoall
End Enum
