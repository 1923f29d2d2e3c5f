''' <summary>
''' All four timeouts multiply the shared default TekParam.DefTimeOutIzv, so changing it moves every
''' tier together.
''' </summary>
Public Class TekOpc

    Public Shared Function TimeOutStd() As Integer
        Return TekParam.DefTimeOutIzv
    End Function

    Public Shared Function TimeOutGolem() As Integer
        Return TekParam.DefTimeOutIzv * 5
    End Function

    Public Shared Function TimeOutOgromen() As Integer
        Return TekParam.DefTimeOutIzv * 50
    End Function

    ''' <summary>
    ''' This 15x tier sits between Golem and Ogromen: a default of 10 gives 10, 50, 150, 500.
    ''' </summary>
    Public Shared Function TimeOutPogolem() As Integer
        Return TekParam.DefTimeOutIzv * 15
    End Function

End Class
