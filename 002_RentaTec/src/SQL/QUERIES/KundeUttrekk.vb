' Builds customer-and-vehicle extracts from the RESK and BREG tables, joined with Z and R data,
' model texts and RESKG answers. The results are filtered by the brand list and date ranges held
' in the Kundeuttrekk properties. Callers set Merkeliste, the date properties and
' KundeBiltilknytning first. They then call HentUttrekk to get a finished List of
' KundeUttrekkData, or one of the enumerator functions to get an open reader on a command they
' supply. DatoNumerisk turns each date into the numeric form compared against bfrgfb and bsvbfb,
' and a Date left at its default counts as no bound. HentSamtykkeForespurt is a separate shared
' lookup of one customer's rsnffrg value.
Imports RentaTec.Iseries

Namespace SQL.QUERIES
  Public Class Kundeuttrekk
    ''' <summary>
    ''' Backing fields for the filter properties. Merkeliste starts as Nothing and must be assigned
    ''' before any extract function reads its Count.
    ''' </summary>
    Private _merkeliste As List(Of String)
    Private _regDatoFra As Date
    Private _regDatoTil As Date
    Private _verkbesDatoFra As Date
    Private _verkbesDatoTil As Date
    Private _kundeBiltilknytning As Biltilknytning

    ''' <summary>
    ''' Chooses which BREG column HentUttrekkEnumerator joins to the customer number: Eier uses
    ''' benrfb, Bruker uses bbnrfb.
    ''' </summary>
    Public Enum Biltilknytning As Integer
      Bruker = 0
      Eier = 1
    End Enum


    Property KundeBiltilknytning As Biltilknytning
      Get
        Return _kundeBiltilknytning
      End Get
      Set(value As Biltilknytning)
        _kundeBiltilknytning = value
      End Set
    End Property


    Property Merkeliste() As List(Of String)
      Get
        Return _merkeliste
      End Get
      Set(ByVal value As List(Of String))
        _merkeliste = value
      End Set
    End Property

    Property RegDatoFra() As Date

      Get
        Return _regDatoFra
      End Get
      Set(ByVal value As Date)
        _regDatoFra = value
      End Set
    End Property


    Property RegDatoTil() As Date
      Get
        Return _regDatoTil
      End Get
      Set(ByVal value As Date)
        _regDatoTil = value
      End Set
    End Property

    Property VerbesDatoFra() As Date

      Get
        Return _verkbesDatoFra
      End Get
      Set(ByVal value As Date)
        _verkbesDatoFra = value
      End Set
    End Property


    Property VerkbesDatoTil() As Date
      Get
        Return _verkbesDatoTil
      End Get
      Set(ByVal value As Date)
        _verkbesDatoTil = value
      End Set
    End Property

    ''' <summary>
    ''' Formats a date as the year followed by a two-digit month and a two-digit day, for numeric
    ''' comparison with bfrgfb and bsvbfb. The year is not padded, so the default Date value (year
    ''' 1, month 1, day 1) yields "1" &amp; "01" &amp; "01" = "10101", which the extract functions
    ''' treat as an unset bound. Month 3 and day 5 of a four-digit year give that year followed by
    ''' "0305".
    ''' </summary>
    Private Function DatoNumerisk(d As Date) As String
      Dim datoStr As String = ""
      Dim dag, måned As String
      ' The Integer parts are implicitly converted to String, which is what lets Length detect
      ' single digits below.
      Dim år As String = d.Year
      dag = d.Day
      måned = d.Month
      If dag.Length = 1 Then dag = "0" & dag
      If måned.Length = 1 Then måned = "0" & måned
      datoStr = år & måned & dag
      Return datoStr
    End Function


    ''' <summary>
    ''' Returns an open reader over customers whose number appears in neither benrfb nor bbnrfb of
    ''' BREG and whose RKODFR is not 'U'. Each row carries contact fields, epost from the Z row with
    ''' zseqfr=1, and a one-character firmakode from R. The caller owns cmd and the reader: it must
    ''' read them, close and dispose them, and keep the Server connection open meanwhile. A
    ''' CommandTimeout of 0 means the command waits without limit.
    ''' </summary>
    Function HentUttrekkEnumeratorBareKunder(server As Server, cmd As IBM.Data.DB2.iSeries.iDB2Command) As IBM.Data.DB2.iSeries.iDB2DataReader
      Dim sqlRegKunder As String = SystemSettings.LibPath & ".RESK"""
      Dim sqlBilreg As String = SystemSettings.LibPath & ".BREG"""
      Dim sqlKundeex As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Okonomi_Lib & ".Z"""
      Dim sqlKundeamp As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Okonomi_Lib & ".R"""

      ' R rows are matched by taking characters 8 to 13 of o.K00001 as a six-character key equal
      ' to the customer number.
      Dim sql As String = "select rktofr,rnvnfr,radrfr, RPNRFR, rad2fr,rpadfr,rtlffr,rtl3fr,rrrsfr,rsonfr,ztxtfr epost,cast(substr(o.F00002, 789, 1) as char(1)    ccsid 277) firmakode from " & sqlRegKunder & "  left join " & sqlKundeex & " e on zktofr=rktofr and zseqfr=1 left join " & sqlKundeamp & " o on cast(substr(o.K00001, 8, 6) as char(6)    ccsid 277)=rktofr where rktofr not in(select benrfb from " & sqlBilreg & ") and rktofr not in(select bbnrfb from " & sqlBilreg & ") and RKODFR <> 'U'"
      cmd.CommandText = sql
      cmd.Connection = server.Connection
      cmd.CommandTimeout = 0
      Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader
      reader = cmd.ExecuteReader
      Return reader
    End Function

    ''' <summary>
    ''' Returns True if any RESKG row for the customer has rsnffrg equal to "J". No rows, or only
    ''' other values, give False. A Nothing kundenr is bound as an empty string.
    ''' </summary>
    Shared Function HentSamtykkeForespurt(kundenr As String, server As Server) As Boolean
      Dim samtykkeForespurt As Boolean = False
      Dim sqlBkundesvar As String = SystemSettings.LibPath & ".RESKG"""
      Dim sql As String = "select rsnffrg samtykke_forespurt from " & sqlBkundesvar & " where rktofrg = @kundenr"
      Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
        cmd.CommandText = sql
        cmd.Connection = server.Connection
        cmd.Parameters.AddWithValue("@kundenr", If(kundenr, ""))
        Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader
        reader = cmd.ExecuteReader
        Do While reader.Read
          If reader("samtykke_forespurt") = "J" Then
            samtykkeForespurt = True
          End If
        Loop
        reader.Close()
        reader = Nothing
      End Using
      Return samtykkeForespurt
    End Function


    ''' <summary>
    ''' Returns an open reader with one row per customer-and-BREG match, filtered by the current
    ''' property values and sorted by brand and then the model columns. Unlike HentUttrekk it also
    ''' selects postnr, rrrsfr, rsonfr, biltype and the RESKG columns under the aliases a reader
    ''' consumer looks them up by. As with HentUttrekkEnumeratorBareKunder, the caller owns cmd and
    ''' must close the returned reader.
    ''' </summary>
    Function HentUttrekkEnumerator(server As Server, cmd As IBM.Data.DB2.iSeries.iDB2Command) As IBM.Data.DB2.iSeries.iDB2DataReader
      Dim sqlRegKunder As String = SystemSettings.LibPath & ".RESK"""
      Dim sqlBilreg As String = SystemSettings.LibPath & ".BREG"""
      Dim sqlKundeex As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Okonomi_Lib & ".Z"""
      Dim sqlKundeamp As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Okonomi_Lib & ".R"""
      Dim sqlAutmodreg As String = SystemSettings.Sql_Dagv_Lib & ".autmodreg"
      Dim sqlBkod As String = SystemSettings.LibPath & ".BKOD"""
      Dim sqlBkundesvar As String = SystemSettings.LibPath & ".RESKG"""
      Dim uttrekk As New List(Of KundeUttrekkData)

      Dim fra As String = "rktofr kundenr, rnvnfr navn, radrfr adresse, rad2fr adresse2,rpadfr poststed, RPNRFR postnr, rtlffr telefonprivat," _
      & " rtl3fr mobilnr," _
      & " rrrsfr, rsonfr," _
      & " bregfb regnr,bmrkfb merke,bmkdfb modell,modtekst modtekst, xtxtfb modtekst2,bfrgfb regdato,bsvbfb siste_verkstedbesok, rktpfr kundetype," _
      & "bmarfb aarsmodell, bchnfb chassisnr, bkmsfb sisteKm, bbdtfb nesteService, bgumfb dekkdimensjon, bbtpfb biltype, bsakfb serviceavtale, bavufb utlopService, bkvtfb servicetabell,bksdfb euUtfort,bdssfb sisteService, bklsfb innkalling, ztxtfr epost,cast(substr(o.F00002, 789, 1) as char(1)    ccsid 277) firmakode, " _
      & "rsnffrg samtykke_forespurt, rsvffrg samtykke_svart, rmtpfrg tillatt_medie, rmfkfrg tillatt_reklame, rpkkfrg tillatt_pkkinnk, rsrvfrg tillatt_serviceinnk, rsfpfrg tillatt_dekkhotellinnk "
      Dim sql As String = "select " & fra & " from " & sqlBilreg
      ' Eier matches benrfb, and any other value matches bbnrfb. The right join would keep
      ' customers with no BREG match, but the later WHERE conditions on BREG columns drop rows
      ' where those columns are null.
      If KundeBiltilknytning = Biltilknytning.Eier Then
        sql &= " right join " & sqlRegKunder & " on benrfb=rktofr and rkodfr <> 'U'"
      Else
        sql &= " right join " & sqlRegKunder & " on bbnrfb=rktofr and rkodfr <> 'U'"
      End If
      ' RESKG is left-joined, so customers without a RESKG row still appear with null values in
      ' those columns.
      sql &= " left join " & sqlBkundesvar & " g on rktofrg=rktofr"
      ' Z is restricted to rows with zseqfr=1. The autmodreg and BKOD (type 'A') texts are joined
      ' only when the model code bmkdfb is not blank.
      sql &= " left join " & sqlKundeex & " e on zktofr=rktofr and zseqfr=1 left join " & sqlKundeamp & " o on cast(substr(o.K00001, 8, 6) as char(6)    ccsid 277)=rktofr left join " & sqlAutmodreg & " on modmkod=bmkdfb and modmkod <> '' left join " & sqlBkod & " on xkeyfb=bmkdfb and xtypfb='A' and xkeyfb <> '' where"

      ' Each brand becomes a prefix match on its first three characters (shorter entries are used
      ' whole), with single quotes doubled so the value stays one SQL literal. The matches are
      ' ORed inside one pair of parentheses. Entries "Abcde" and "Xy" give (bmrkfb LIKE 'Abc%' or
      ' bmrkfb LIKE 'Xy%') and. An empty list adds no brand filter, and an empty entry gives LIKE
      ' '%'.
      If Merkeliste.Count > 0 Then
        Dim x As Integer = 0
        For Each e As String In Merkeliste
          Dim strLen = e.Length
          If strLen > 3 Then strLen = 3
          If x = 0 Then
            sql &= " (bmrkfb LIKE '" & e.Substring(0, strLen).Replace("'", "''") & "%'"
          Else
            sql &= " or bmrkfb LIKE '" & e.Substring(0, strLen).Replace("'", "''") & "%'"
          End If
          x = x + 1
        Next
        sql &= ") and"
      End If

      ' With both bounds unset, bfrgfb only has to be zero or positive. With only RegDatoFra set,
      ' bfrgfb must be at or after it, and with only RegDatoTil set it runs from 0 up to that
      ' bound. With both set, the range is an inclusive between. Each fragment ends with "and"
      ' because the chain is closed by the bkodfb condition.
      If DatoNumerisk(RegDatoTil) = "10101" Then
        If DatoNumerisk(RegDatoFra) = "10101" Then
          sql &= " (bfrgfb = 0 or bfrgfb > 0) and"
        Else
          sql &= " (bfrgfb = " & DatoNumerisk(RegDatoFra) & " or bfrgfb > " & DatoNumerisk(RegDatoFra) & " ) and"
        End If
      Else
        If DatoNumerisk(RegDatoFra) = "10101" Then
          sql &= " (bfrgfb between 0 and " & DatoNumerisk(RegDatoTil) & " ) and"
        Else
          sql &= " (bfrgfb between " & DatoNumerisk(RegDatoFra) & " and " & DatoNumerisk(RegDatoTil) & " ) and"
        End If
      End If

      ' The same four cases apply to bsvbfb, using VerbesDatoFra and VerkbesDatoTil.
      If DatoNumerisk(VerkbesDatoTil) = "10101" Then
        If DatoNumerisk(VerbesDatoFra) = "10101" Then
          sql &= " (bsvbfb = 0 or bsvbfb > 0) and"
        Else
          sql &= " (bsvbfb = " & DatoNumerisk(VerbesDatoFra) & " or bsvbfb > " & DatoNumerisk(VerbesDatoFra) & " ) and"
        End If
      Else
        If DatoNumerisk(VerbesDatoFra) = "10101" Then
          sql &= " (bsvbfb between 0 and " & DatoNumerisk(VerkbesDatoTil) & " ) and"
        Else
          sql &= " (bsvbfb between " & DatoNumerisk(VerbesDatoFra) & " and " & DatoNumerisk(VerkbesDatoTil) & " ) and"
        End If

      End If


      ' This closing condition absorbs the trailing "and" of the earlier fragments and excludes
      ' BREG rows whose bkodfb is 'U'.
      sql &= " bkodfb <> 'U'"
      ' merke, modtekst, modtekst2 and modell are select-list aliases, which the ORDER BY refers
      ' to directly.
      sql &= " order by merke,modtekst,modtekst2,modell asc "
      cmd.CommandText = sql
      cmd.Connection = server.Connection
      cmd.CommandTimeout = 0
      Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader
      reader = cmd.ExecuteReader
      Return reader
    End Function


    ''' <summary>
    ''' Runs the same kind of filtered join as HentUttrekkEnumerator, with several differences. It
    ''' matches customers on either benrfb or bbnrfb regardless of KundeBiltilknytning, takes epost
    ''' from e.F00001 instead of ztxtfr, and sorts by rnvnfr. It reads every row into a new
    ''' KundeUttrekkData list and closes its own command and reader. Postnr, Sted, Biltype,
    ''' KundeSone, ReservertReklame and the Boolean properties are left at their defaults.
    ''' </summary>
    Function HentUttrekk(server As Server) As List(Of KundeUttrekkData)
      Dim sqlRegKunder As String = SystemSettings.LibPath & ".RESK"""
      Dim sqlBilreg As String = SystemSettings.LibPath & ".BREG"""
      Dim sqlKundeex As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Okonomi_Lib & ".Z"""
      Dim sqlKundeamp As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Okonomi_Lib & ".R"""
      Dim sqlAutmodreg As String = SystemSettings.Sql_Dagv_Lib & ".autmodreg"
      Dim sqlBkod As String = SystemSettings.LibPath & ".BKOD"""
      Dim uttrekk As New List(Of KundeUttrekkData)
      Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
        Dim fra As String = "rktofr kundenr, rnvnfr navn, radrfr adresse, rad2fr adresse2,rpadfr poststed, rtlffr telefonprivat," _
        & " rtl3fr mobilnr," _
        & " bregfb regnr,bmrkfb merke,bmkdfb modell,modtekst modtekst, xtxtfb modtekst2,bfrgfb regdato,bsvbfb siste_verkstedbesok, rktpfr kundetype," _
        & "bmarfb aarsmodell, bchnfb chassisnr, bkmsfb sisteKm, bbdtfb nesteService, bgumfb dekkdimensjon,bsakfb serviceavtale, bavufb utlopService, bkvtfb servicetabell,bksdfb euUtfort,bdssfb sisteService, bklsfb innkalling, cast(substr(e.F00001, 1, 68) as char(68)    ccsid 277) epost,cast(substr(o.F00002, 789, 1) as char(1)    ccsid 277) firmakode "
        ' The OR is bracketed, so rkodfr <> 'U' applies to both the benrfb and the bbnrfb match.
        ' E-post comes from characters 1 to 68 of e.F00001, matched on characters 2 to 7 of
        ' e.K00001.
        Dim sql As String = "select " & fra & " from " & sqlBilreg & " right join " & sqlRegKunder & " on (benrfb=rktofr or bbnrfb=rktofr) and rkodfr <> 'U' left join " & sqlKundeex & " e on cast(substr(e.K00001, 2, 6) as char(6)    ccsid 277)=rktofr left join " & sqlKundeamp & " o on cast(substr(o.K00001, 8, 6) as char(6)    ccsid 277)=rktofr left join " & sqlAutmodreg & " on modmkod=bmkdfb and modmkod <> '' left join " & sqlBkod & " on xkeyfb=bmkdfb and xtypfb='A' and xkeyfb <> '' where"

        ' Brand filter built as in HentUttrekkEnumerator: three-character prefix matches with
        ' quotes doubled, ORed in parentheses.
        If Merkeliste.Count > 0 Then
          Dim x As Integer = 0
          For Each e As String In Merkeliste
            Dim strLen = e.Length
            If strLen > 3 Then strLen = 3
            If x = 0 Then
              sql &= " (bmrkfb LIKE '" & e.Substring(0, strLen).Replace("'", "''") & "%'"
            Else
              sql &= " or bmrkfb LIKE '" & e.Substring(0, strLen).Replace("'", "''") & "%'"
            End If
            x = x + 1
          Next
          sql &= ") and"
        End If

        ' Date bounds follow the same four cases as in HentUttrekkEnumerator, with "10101" from
        ' DatoNumerisk marking an unset Date.
        If DatoNumerisk(RegDatoTil) = "10101" Then
          If DatoNumerisk(RegDatoFra) = "10101" Then
            sql &= " (bfrgfb = 0 or bfrgfb > 0) and"
          Else
            sql &= " (bfrgfb = " & DatoNumerisk(RegDatoFra) & " or bfrgfb > " & DatoNumerisk(RegDatoFra) & " ) and"
          End If
        Else
          If DatoNumerisk(RegDatoFra) = "10101" Then
            sql &= " (bfrgfb between 0 and " & DatoNumerisk(RegDatoTil) & " ) and"
          Else
            sql &= " (bfrgfb between " & DatoNumerisk(RegDatoFra) & " and " & DatoNumerisk(RegDatoTil) & " ) and"
          End If
        End If

        If DatoNumerisk(VerkbesDatoTil) = "10101" Then
          If DatoNumerisk(VerbesDatoFra) = "10101" Then
            sql &= " (bsvbfb = 0 or bsvbfb > 0) and"
          Else
            sql &= " (bsvbfb = " & DatoNumerisk(VerbesDatoFra) & " or bsvbfb > " & DatoNumerisk(VerbesDatoFra) & " ) and"
          End If
        Else
          If DatoNumerisk(VerbesDatoFra) = "10101" Then
            sql &= " (bsvbfb between 0 and " & DatoNumerisk(VerkbesDatoTil) & " ) and"
          Else
            sql &= " (bsvbfb between " & DatoNumerisk(VerbesDatoFra) & " and " & DatoNumerisk(VerkbesDatoTil) & " ) and"
          End If

        End If


        sql &= " bkodfb <> 'U'"
        sql &= " order by rnvnfr asc"
        cmd.CommandText = sql
        cmd.Connection = server.Connection
        Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader
        reader = cmd.ExecuteReader
        ' A customer matching two BREG rows yields two entries, one per row, each with the same
        ' customer fields.
        Do While reader.Read
          Dim u As New KundeUttrekkData With {.Kundenr = reader("kundenr").ToString.Trim, .Navn = reader("navn").ToString.Trim, .Adresse = reader("adresse").ToString.Trim, .Adresse2 = reader("adresse2").ToString.Trim, .Poststed = reader("poststed").ToString.Trim, .Telefonprivat = reader("telefonprivat").ToString.Trim, .Mobilnr = reader("mobilnr").ToString.Trim, .Epost = reader("epost").ToString.Trim}
          ' A blank firmakode marks the customer Privat, and that includes a missing R row, whose
          ' null becomes an empty string through ToString. Any non-blank character marks Firma.
          If reader("firmakode").ToString.Trim = "" Then
            u.Kundetype = "Privat"
          Else
            u.Kundetype = "Firma"
          End If
          u.Regnr = reader("regnr").ToString.Trim
          u.Merke = reader("merke").ToString.Trim
          ' Modell prefers the autmodreg text, then the BKOD text, and falls back to the raw
          ' bmkdfb code only when both are blank.
          If reader("modtekst").ToString.Trim = "" Then
            If reader("modtekst2").ToString.Trim = "" Then
              u.Modell = reader("modell").ToString.Trim
            Else
              u.Modell = reader("modtekst2").ToString.Trim
            End If
          Else
            u.Modell = reader("modtekst").ToString.Trim
          End If
          ' Regdato and Siste_VerkBes hold the trimmed string form of bfrgfb and bsvbfb, not
          ' parsed Date values.
          u.Regdato = reader("regdato").ToString.Trim
          u.Siste_VerkBes = reader("siste_verkstedbesok").ToString.Trim
          u.Aarsmodell = reader("aarsmodell").ToString.Trim
          u.Chassisnr = reader("chassisnr").ToString.Trim
          u.SisteKm = reader("sisteKm").ToString.Trim
          u.Dekkdimensjon = reader("dekkdimensjon").ToString.Trim
          u.NesteService = reader("nesteService").ToString.Trim
          u.Serviceavtale = reader("serviceavtale").ToString.Trim
          u.UtlopServiceavtale = reader("utlopService").ToString.Trim
          u.Servicetabell = reader("servicetabell").ToString.Trim
          u.EukontrollUtfort = reader("euUtfort").ToString.Trim
          u.SisteService = reader("sisteService").ToString.Trim
          u.Innkalling = reader("innkalling").ToString.Trim
          uttrekk.Add(u)
        Loop
        reader.Close()
        reader = Nothing
      End Using

      Return uttrekk
    End Function

  End Class

#Region "DataClass"
  ''' <summary>
  ''' Property bag for one extract row, in which every property just stores and returns its backing
  ''' field. All properties except the six Boolean ones are strings.
  ''' </summary>
  Public Class KundeUttrekkData
    Dim _kundenr As String
    Dim _navn As String
    Dim _adresse As String
    Dim _adresse2 As String
    Dim _poststed As String
    Dim _telefonprivat As String
    Dim _mobilnr As String
    Dim _epost As String
    Dim _kundetype As String
    Dim _regnr As String
    Dim _merke As String
    Dim _modell As String
    Dim _regdato As String
    Dim _siste_verkbes As String
    Dim _biltype As String
    Dim _aarsmodell As String
    Dim _chassisnr As String
    Dim _sisteKm As String
    Dim _dekkdimensjon As String
    Dim _nesteservice As String
    Dim _serviceavtale As String
    Dim _utlopServiceavtale As String
    Dim _servicetabell As String
    Dim _eukontrollUtfort As String
    Dim _sisteService As String
    Dim _innkalling As String
    Dim _reservertReklame As String
    Dim _kundesone As String

    ''' <summary>
    ''' The six Boolean fields start as False and TillattKontaktmedie starts as an empty string, so
    ''' rows that never get these assigned read that way. Every other field starts as Nothing.
    ''' </summary>
    Dim _samtykkforespurt As Boolean = False
    Dim _samtykkesvart As Boolean = False
    Dim _tillattReklame As Boolean = False
    Dim _tillattPKKinnkalling As Boolean = False
    Dim _tillattServiceinnkalling As Boolean = False
    Dim _tillattDekkhotellinnkalling As Boolean = False
    Dim _tillattKontaktmedie As String = ""
    Dim _Sted As String
    Dim _Postnr As String

    Property Sted As String
      Get
        Return _Sted
      End Get
      Set(value As String)
        _Sted = value
      End Set
    End Property

    Property Postnr As String
      Get
        Return _Postnr
      End Get
      Set(value As String)
        _Postnr = value
      End Set
    End Property



    Property Biltype As String
      Get
        Return _biltype
      End Get
      Set(value As String)
        _biltype = value
      End Set
    End Property

    Property KundeSone() As String
      Get
        Return _kundesone
      End Get
      Set(ByVal value As String)
        _kundesone = value
      End Set
    End Property

    Property ReservertReklame() As String
      Get
        Return _reservertReklame
      End Get
      Set(ByVal value As String)
        _reservertReklame = value
      End Set
    End Property

    Property Innkalling() As String
      Get
        Return _innkalling
      End Get
      Set(ByVal value As String)
        _innkalling = value
      End Set
    End Property


    Property Kundenr() As String
      Get
        Return _kundenr
      End Get
      Set(ByVal value As String)
        _kundenr = value
      End Set
    End Property

    Property Navn() As String
      Get
        Return _navn
      End Get
      Set(ByVal value As String)
        _navn = value
      End Set
    End Property

    Property Adresse() As String
      Get
        Return _adresse
      End Get
      Set(ByVal value As String)
        _adresse = value
      End Set
    End Property

    Property Adresse2() As String
      Get
        Return _adresse2
      End Get
      Set(ByVal value As String)
        _adresse2 = value
      End Set
    End Property

    Property Poststed() As String
      Get
        Return _poststed
      End Get
      Set(ByVal value As String)
        _poststed = value
      End Set
    End Property

    Property Telefonprivat() As String
      Get
        Return _telefonprivat
      End Get
      Set(ByVal value As String)
        _telefonprivat = value
      End Set
    End Property

    Property Mobilnr() As String
      Get
        Return _mobilnr
      End Get
      Set(ByVal value As String)
        _mobilnr = value
      End Set
    End Property

    Property Epost() As String
      Get
        Return _epost
      End Get
      Set(ByVal value As String)
        _epost = value
      End Set
    End Property

    Property Kundetype() As String
      Get
        Return _kundetype
      End Get
      Set(ByVal value As String)
        _kundetype = value
      End Set
    End Property

    Property Regnr() As String
      Get
        Return _regnr
      End Get
      Set(ByVal value As String)
        _regnr = value
      End Set
    End Property

    Property Merke() As String
      Get
        Return _merke
      End Get
      Set(ByVal value As String)
        _merke = value
      End Set
    End Property

    Property Modell() As String
      Get
        Return _modell
      End Get
      Set(ByVal value As String)
        _modell = value
      End Set
    End Property

    Property Regdato() As String
      Get
        Return _regdato
      End Get
      Set(ByVal value As String)
        _regdato = value
      End Set
    End Property

    Property Siste_VerkBes() As String
      Get
        Return _siste_verkbes
      End Get
      Set(ByVal value As String)
        _siste_verkbes = value
      End Set
    End Property

    Property Aarsmodell() As String
      Get
        Return _aarsmodell
      End Get
      Set(ByVal value As String)
        _aarsmodell = value
      End Set
    End Property


    Property Chassisnr() As String
      Get
        Return _chassisnr
      End Get
      Set(ByVal value As String)
        _chassisnr = value
      End Set
    End Property


    Property SisteKm() As String
      Get
        Return _sisteKm
      End Get
      Set(ByVal value As String)
        _sisteKm = value
      End Set
    End Property


    Property Dekkdimensjon() As String
      Get
        Return _dekkdimensjon
      End Get
      Set(ByVal value As String)
        _dekkdimensjon = value
      End Set
    End Property


    Property NesteService() As String
      Get
        Return _nesteservice
      End Get
      Set(ByVal value As String)
        _nesteservice = value
      End Set
    End Property


    Property Serviceavtale() As String
      Get
        Return _serviceavtale
      End Get
      Set(ByVal value As String)
        _serviceavtale = value
      End Set
    End Property


    Property UtlopServiceavtale() As String
      Get
        Return _utlopServiceavtale
      End Get
      Set(ByVal value As String)
        _utlopServiceavtale = value
      End Set
    End Property


    Property Servicetabell() As String
      Get
        Return _servicetabell
      End Get
      Set(ByVal value As String)
        _servicetabell = value
      End Set
    End Property


    Property EukontrollUtfort() As String
      Get
        Return _eukontrollUtfort
      End Get
      Set(ByVal value As String)
        _eukontrollUtfort = value
      End Set
    End Property


    Property SisteService() As String
      Get
        Return _sisteService
      End Get
      Set(ByVal value As String)
        _sisteService = value
      End Set
    End Property

    Property SamtykkeForespurt() As Boolean
      Get
        Return _samtykkforespurt
      End Get
      Set(value As Boolean)
        _samtykkforespurt = value
      End Set
    End Property

    Property SamtykkeSvart() As Boolean
      Get
        Return _samtykkesvart
      End Get
      Set(value As Boolean)
        _samtykkesvart = value
      End Set
    End Property

    Property TillattReklame() As Boolean
      Get
        Return _tillattReklame
      End Get
      Set(value As Boolean)
        _tillattReklame = value
      End Set
    End Property

    Property TillattPKKinnkalling() As Boolean
      Get
        Return _tillattPKKinnkalling
      End Get
      Set(value As Boolean)
        _tillattPKKinnkalling = value
      End Set
    End Property


    Property TillattServiceinnkalling() As Boolean
      Get
        Return _tillattServiceinnkalling
      End Get
      Set(value As Boolean)
        _tillattServiceinnkalling = value
      End Set
    End Property


    Property TillattDekkhotellinnkalling() As Boolean
      Get
        Return _tillattDekkhotellinnkalling
      End Get
      Set(value As Boolean)
        _tillattDekkhotellinnkalling = value
      End Set
    End Property

    Property TillattKontaktmedie() As String
      Get
        Return _tillattKontaktmedie
      End Get
      Set(value As String)
        _tillattKontaktmedie = value
      End Set
    End Property

  End Class
#End Region

End Namespace
