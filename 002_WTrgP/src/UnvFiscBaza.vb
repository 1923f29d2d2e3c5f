''' <summary>
''' Records and reads back, through two stored procedures on the shared connection cn, whether a
''' document has been printed on the fiscal device. The document is identified by unit code,
''' document code and document number. Both functions start from False and become True only once
''' ExecuteNonQuery returns. Any exception is shown in a message box and not rethrown, so callers
''' must test the Boolean result rather than catch errors.
''' </summary>
Public Class UnvFiscBaza

  'BIBLIOTEKA  SO FUNKCII BAZA ZA FISKALNI KASI


  Public Shared Function MarkirajIspecatenoNaFisc( _
                            ByVal wSifOe As String, _
                            ByVal wSifDok As String, _
                            ByVal wBrDok As String _
                            ) As Boolean

    Dim Cmd As New System.Data.SqlClient.SqlCommand
    Dim wProc As String

    ' The result stays False unless every step up to ExecuteNonQuery succeeds. The three key
    ' values are passed as strings exactly as given, with no trimming or conversion.
    MarkirajIspecatenoNaFisc = False
    wProc = "SP_AzurPecFiscDokr_KS"

    Try
      With Cmd
        .CommandType = System.Data.CommandType.StoredProcedure
        .CommandText = wProc
        .Connection = cn
        '-----------------------------
        .Parameters.Clear()
        '-----------------------------
        .Parameters.Add( _
                      New SqlClient.SqlParameter( _
                                                 "@Sifra_oe", _
                                                  wSifOe))
        .Parameters.Add( _
                      New SqlClient.SqlParameter( _
                                                 "@Sifra_dok", _
                                                   wSifDok))
        .Parameters.Add( _
                      New SqlClient.SqlParameter( _
                                                 "@Broj_dok", _
                                                   wBrDok))
        .ExecuteNonQuery()
        MarkirajIspecatenoNaFisc = True
      End With
    Catch Exc As Exception
      ' The error is reported to the user and swallowed, so the caller sees only the False result.
      MsgBox(Exc.Message)

    End Try

  End Function
  Public Shared Function ProveriIspecatenoNaFisc( _
                              ByVal wSifOe As String, _
                              ByVal wSifDok As String, _
                              ByVal wBrDok As String, _
                              ByRef wKolkuPec As Integer _
                            ) As Boolean

    Dim Cmd As New System.Data.SqlClient.SqlCommand
    Dim wProc As String

    ProveriIspecatenoNaFisc = False
    wProc = "SP_VratiPecFiscDokr_KS"

    Try
      With Cmd
        .CommandType = System.Data.CommandType.StoredProcedure
        .CommandText = wProc
        .Connection = cn
        '-----------------------------
        .Parameters.Clear()
        '-----------------------------
        .Parameters.Add( _
                      New SqlClient.SqlParameter( _
                                                 "@Sifra_oe", _
                                                  wSifOe))
        .Parameters.Add( _
                      New SqlClient.SqlParameter( _
                                                 "@Sifra_dok", _
                                                   wSifDok))
        .Parameters.Add( _
                      New SqlClient.SqlParameter( _
                                                 "@Broj_dok", _
                                                   wBrDok))
        ' @Pec_Fisc is an Int output that the procedure fills. wKolkuPec is written only after a
        ' successful execute, so on failure it keeps whatever value the caller passed in.
        .Parameters.Add( _
                      New SqlClient.SqlParameter( _
                                            "@Pec_Fisc", _
                                            SqlDbType.Int))
        .Parameters("@Pec_Fisc").Direction = ParameterDirection.Output

        .ExecuteNonQuery()

        wKolkuPec = ObjVoInt(Cmd.Parameters("@Pec_Fisc").Value)
        ProveriIspecatenoNaFisc = True

      End With
    Catch Exc As Exception
      MsgBox(Exc.Message)

    End Try

  End Function

End Class
