' Reads marketing campaigns and the vehicles enrolled in them from DB2 on IBM i. Some methods
' build SQL against tables named from SystemSettings, and others CALL programs in ixneRa. Every
' method is Shared and runs its command on the Connection of the Server it is given; none opens or
' closes that connection. Kampanje instances carry one campaign's code, period and description,
' and the nested KampanjeBil carries one vehicle with its owner. The PKK date is either read from
' A_GPKK text (characters 39 to 46, as yyyymmdd) or computed from the last digit of the
' registration number.
Imports RentaTec.Iseries
Imports IBM.Data


Namespace WorkShop
Public Class Kampanje
    ''' <summary>
    ''' Holds one vehicle in a campaign as HentKampanjeBiler fills it: owner contact data, vehicle
    ''' data and the campaign status code, all as trimmed text. Every backing field starts as "", so
    ''' a property read before it is set yields an empty string, not Nothing.
    ''' </summary>
    Public Class KampanjeBil
        Private _regnr As String = ""
        Private _custnr As String = ""
        Private _pkkdate As String = ""
        Private _classification As String = ""
        Private _name As String = ""
        Private _address1 As String = ""
        Private _address2 As String = ""
        Private _postadr As String = ""
        Private _cellphone As String = ""
        Private _brand As String = ""
        Private _modell As String = ""
        Private _yearmodell As String = ""
        Private _firstregdate As String = ""
        ''' <summary>
        ''' Filled from the campaign table's jskdfg column through the utfortkode alias; this class
        ''' only stores it.
        ''' </summary>
        Private _UtfortKode As String = ""
        Public Property UtfortKode As String
            Get
                Return _UtfortKode
            End Get
            Set(value As String)
                _UtfortKode = value
            End Set
        End Property


        Public Property Regnr() As String
            Get
                Return _regnr
            End Get
            Set(ByVal value As String)
                _regnr = value
            End Set
        End Property
        Public Property Custnr() As String
            Get
                Return _custnr
            End Get
            Set(ByVal value As String)
                _custnr = value
            End Set
        End Property
        ''' <summary>
        ''' Text form of the Date from HentPkkFristForRegnr, converted with the current culture when
        ''' HentKampanjeBiler assigns it. A registration number that doesn't fit that method's rule
        ''' gives the year-1901 fallback here.
        ''' </summary>
        Public Property PkkDate() As String
            Get
                Return _pkkdate
            End Get
            Set(ByVal value As String)
                _pkkdate = value
            End Set
        End Property
        Public Property Classification() As String
            Get
                Return _classification
            End Get
            Set(ByVal value As String)
                _classification = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Public Property Address1() As String
            Get
                Return _address1
            End Get
            Set(ByVal value As String)
                _address1 = value
            End Set
        End Property
        Public Property Address2() As String
            Get
                Return _address2
            End Get
            Set(ByVal value As String)
                _address2 = value
            End Set
        End Property

        Public Property Postadr() As String
            Get
                Return _postadr
            End Get
            Set(ByVal value As String)
                _postadr = value
            End Set
        End Property

        Public Property Cellphone() As String
            Get
                Return _cellphone
            End Get
            Set(ByVal value As String)
                _cellphone = value
            End Set
        End Property
        Public Property Brand() As String
            Get
                Return _brand
            End Get
            Set(ByVal value As String)
                _brand = value
            End Set
        End Property
        Public Property Modell() As String
            Get
                Return _modell
            End Get
            Set(ByVal value As String)
                _modell = value
            End Set
        End Property
        Public Property YearModell() As String
            Get
                Return _yearmodell
            End Get
            Set(ByVal value As String)
                _yearmodell = value
            End Set
        End Property
        Public Property FirstRegDate() As String
            Get
                Return _firstregdate
            End Get
            Set(ByVal value As String)
                _firstregdate = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Campaign fields hold text exactly as read from the campaign table or returned by the
    ''' campaign program; nothing here parses or checks the dates.
    ''' </summary>
    Private _KampanjeKode As String = ""
    Private _Beskrivelse As String = ""
    Private _Fradato As String = ""
    Private _Tildato As String = ""


    Public Property KampanjeKode() As String
        Get
            Return _KampanjeKode
        End Get
        Set(ByVal value As String)
            _KampanjeKode = value
        End Set
    End Property
    Public Property Beskrivelse() As String
        Get
            Return _Beskrivelse
        End Get
        Set(ByVal value As String)
            _Beskrivelse = value
        End Set
    End Property
    ''' <summary>
    ''' Filled from jkfdfg; the search methods below sort and filter on that column on the server,
    ''' not on this string.
    ''' </summary>
    Public Property Fradato() As String
        Get
            Return _Fradato
        End Get
        Set(ByVal value As String)
            _Fradato = value
        End Set
    End Property

    Public Property Tildato() As String
        Get
            Return _Tildato
        End Get
        Set(ByVal value As String)
            _Tildato = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the PKK date for one registration number from A_GPKK, where it sits inside SFTXWG as
    ''' yyyymmdd. It returns the year-1901 date when no row matches, so callers must treat that
    ''' value as "no date found".
    ''' </summary>
    Public Shared Function HentPkkFrist(server As Server, regnr As String) As Date
        Dim bildato As Date = New Date(1901, 1, 1)
        Dim [lib] As String = SystemSettings.Sql_Read_Lib & ".A_GPKK"
        Using cmd As New DB2.iSeries.iDB2Command
            Dim datostr As String = ""
            ' DB2 substr is 1-based, so start 39 with length 8 covers characters 39 through 46 of
            ' SFTXWG.
            cmd.CommandText = "select substr(SFTXWG, 39, 8) str from " & [lib] & " where sregfg=?"
            cmd.Parameters.AddWithValue("regnr", regnr)
            cmd.Connection = server.Connection
            Dim rdr As DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            ' If several rows match, the loop keeps the value from the last row read; with no rows
            ' datostr stays "" and the fallback date is returned.
            Do While rdr.Read
                datostr = rdr("str")
            Loop
            rdr.Close()
            rdr = Nothing
            ' Non-empty text must have at least eight characters in yyyymmdd order. Substring
            ' throws on shorter text, and the Date constructor throws on non-numeric or
            ' out-of-range parts. The year, month and day strings are converted to Integer
            ' implicitly.
            If datostr <> "" Then
                Dim y As String = datostr.Substring(0, 4)
                Dim m As String = datostr.Substring(4, 2)
                Dim d As String = datostr.Substring(6, 2)
                bildato = New Date(y, m, d)
            End If
        End Using
        Return bildato
    End Function

    ''' <summary>
    ''' Derives a PKK date without any database access. For a seven-character registration number,
    ''' the last character picks a month-end in gjelderaar, which becomes the current year when 0 is
    ''' passed. Any other length, or a non-digit last character, returns the year-1901 fallback.
    ''' </summary>
    Public Shared Function HentPkkFristForRegnr(regnr As String, Optional gjelderaar As Integer = 0) As Date

        Dim dato As Date = New Date(1901, 1, 1)
        Dim md As Integer
        If regnr.Length = 7 Then
            md = 0
            If gjelderaar = 0 Then gjelderaar = Date.Now.Year
            ' Only the seventh character counts. For example, "AB12345" ends in 5 and gives 31 May
            ' of gjelderaar, and "AB12340" gives 31 October.
            If IsNumeric(regnr.Substring(6, 1)) Then
                md = CInt(regnr.Substring(6, 1))
                Select Case md
                    Case 1
                        dato = New Date(gjelderaar, 1, 31)
                    Case 2
                        ' February always ends on the 28th here, leap year or not.
                        dato = New Date(gjelderaar, 2, 28)
                    Case 3
                        dato = New Date(gjelderaar, 3, 31)
                    Case 4
                        dato = New Date(gjelderaar, 4, 30)
                    Case 5
                        dato = New Date(gjelderaar, 5, 31)
                    Case 6
                        dato = New Date(gjelderaar, 6, 30)
                    ' Digits 1 to 6 and 8 to 9 map to the month of the same number, 7 maps to
                    ' November and 0 to October, so no digit yields July or December.
                    Case 7
                        dato = New Date(gjelderaar, 11, 30)
                    Case 8
                        dato = New Date(gjelderaar, 8, 31)
                    Case 9
                        dato = New Date(gjelderaar, 9, 30)

                    Case 0
                        dato = New Date(gjelderaar, 10, 31)
                End Select
            End If
        End If
        Return dato
    End Function

    ''' <summary>
    ''' Lists each vehicle carrying the given campaign code, with owner and vehicle data, as
    ''' CRM.Service_Regnr. Each row is then filled out with computed service data from
    ''' Biladministrasjon.Bil.HentServicedata. That helper runs once per row while this reader is
    ''' still open on the same connection, so the cost grows with the size of the campaign.
    ''' </summary>
    Public Shared Function HentKampanjeBilerService(kampanje As Kampanje, server As Server) As List(Of CRM.Service_Regnr)
        Dim list As New List(Of CRM.Service_Regnr)
        Dim beg As String = SystemSettings.LibPath & ".BREG"""
        Dim reskontro As String = SystemSettings.LibPath & ".RESK"""
        Dim resgrp As String = SystemSettings.LibPath & ".RESKG"""
        Dim kmpreg As String = SystemSettings.LibPath & ".GKMP"""
        Dim [lib] As String = SystemSettings.Sql_Read_Lib & ".A_GPKK"
        ' The campaign table is right-joined to the vehicle register on registration number and to
        ' the customer ledger on customer number. Only register rows with a blank bkodfb and
        ' ledger rows with a blank rkodfr take part. The where clause on jkkdfg then keeps only
        ' rows that carry the requested campaign code.
        Dim sql As String = _
          "select jregfg regnr, jskdfg utfortkode, bbnrfb kundenr, rnvnfr navn, radrfr adresse1, rad2fr adresse2," _
            & " rpnrfr postnr, rpadfr postadresse, rtl3fr mobilnr, rrrsfr reservert, " _
            & " bmrkfb merke, bmkdfb modell, bmarfb aarsmodell, bfrgfb fregdato," _
            & " bklkfb klass, bbdtfb nesteservicedato, bsvkfb nesteservicekode, bbkdfb bilkode,bbtpfb biltype " _
            & "  from " _
            & kmpreg & " right join " & beg & " on bregfb=jregfg and bkodfb = '' right join " & reskontro & " on rktofr=bbnrfb and rkodfr = '' where jkkdfg = ?"

        Using cmd As New DB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = sql
            ' The campaign code is bound as a parameter; the table names are concatenated from
            ' SystemSettings.
            cmd.Parameters.AddWithValue("kampanjekode", kampanje.KampanjeKode)
            Dim rdr As DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            Do While rdr.Read
                Dim bil As New CRM.Service_Regnr
                With bil

                    .Aarsmodell = rdr("aarsmodell").ToString.Trim
                    .Adresse1 = rdr("adresse1").ToString.Trim
                    .Adresse2 = rdr("adresse2").ToString.Trim
                    .Bilkode = rdr("bilkode").ToString.Trim
                    .Biltype = rdr("biltype").ToString.Trim
                    .Fregdato = rdr("fregdato").ToString.Trim
                    ' A registration date of exactly eight characters gives FregDatoAar as the
                    ' integer of its first four characters; any other length, including empty,
                    ' gives 0. CInt throws if those four characters are not numeric.
                    If .Fregdato.Length = 8 Then
                        .FregDatoAar = CInt(.Fregdato.Substring(0, 4))
                    Else
                        .FregDatoAar = 0
                    End If
                    .Kundenr = rdr("kundenr").ToString.Trim
                    .Leasingkode = ""
                    .Merke = rdr("merke").ToString.Trim
                    .Mobilnr = rdr("mobilnr").ToString.Trim
                    .Modellbetegnelse = rdr("modell").ToString.Trim
                    ' The single modell column fills both the model description and the model
                    ' code.
                    .Modellkode = rdr("modell").ToString.Trim
                    .Navn = rdr("navn").ToString.Trim
                    ' Postcode and place are joined with one space, so two empty values leave a
                    ' single space.
                    .Postadresse = rdr("postnr").ToString.Trim & " " & rdr("postadresse").ToString.Trim
                    .Postnr = rdr("postnr").ToString.Trim
                    .Poststed = rdr("postadresse").ToString.Trim
                    .Regnr = rdr("regnr").ToString.Trim
                    .Utfortkode = rdr("utfortkode").ToString.Trim
                    .Reservasjonskode = rdr("reservert").ToString.Trim

                    ' This is one extra lookup per vehicle. Its results fill the computed km
                    ' reading, the next service date, code and text, and the latest visit across
                    ' all service tables.
                    Dim servdata As Biladministrasjon.Bil.Servicedata = Biladministrasjon.Bil.HentServicedata(.Regnr, server)
                    .BeregnetKmStand = servdata.Beregnet_kmstand
                    .BeregnetNesteServiceDato = servdata.Beregnet_neste_service_dato
                    .BeregnetService = servdata.Beregnet_neste_servicekode
                    .BeregnetServiceTekst = servdata.Beregnet_neste_servicetekst
                    ' The agreement fields and the last-visit km reading are always empty from
                    ' this method.
                    .Serviceavtaledato = ""
                    .Serviceavtalekode = ""
                    .SisteVerkstedbesokDato = servdata.Dato_siste_service_alle_servicetabeller
                    .SisteVerkstedbesokKmstand = ""

                End With
                list.Add(bil)
            Loop
            rdr.Close()
            rdr = Nothing
        End Using
        Return list
    End Function

    ''' <summary>
    ''' Runs the same campaign/vehicle query as HentKampanjeBilerService, but takes the bare code
    ''' string and returns KampanjeBil. The ledger join here is a left join, so a vehicle whose
    ''' customer number has no matching ledger row still comes back, with its owner fields ""
    ''' because DBNull.ToString gives an empty string.
    ''' </summary>
    Public Shared Function HentKampanjeBiler(kampanje As String, server As Server) As List(Of KampanjeBil)
        Dim list As New List(Of KampanjeBil)
        Dim beg As String = SystemSettings.LibPath & ".BREG"""
        Dim reskontro As String = SystemSettings.LibPath & ".RESK"""
        Dim kmpreg As String = SystemSettings.LibPath & ".GKMP"""
        Dim [lib] As String = SystemSettings.Sql_Read_Lib & ".A_GPKK"
        Dim sql As String = _
          "select jregfg regnr, jskdfg utfortkode, bbnrfb kundenr, rnvnfr navn, radrfr adresse1, rad2fr adresse2," _
            & " rpadfr postadresse, rtl3fr mobilnr," _
            & " bmrkfb merke, bmkdfb modell, bmarfb aarsmodell, bfrgfb fregdato," _
            & " bklkfb klass" _
            & " from " _
            & kmpreg & " right join " & beg & " on bregfb=jregfg and bkodfb = '' left join " & reskontro & " on rktofr=bbnrfb and rkodfr = '' where jkkdfg = ?"

        Using cmd As New DB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("kampanjekode", kampanje)
            Dim rdr As DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            Do While rdr.Read
                Dim bil As New KampanjeBil
                With bil

                    .Address1 = rdr("adresse1").ToString.Trim
                    .Address2 = rdr("adresse2").ToString.Trim
                    .Brand = rdr("merke").ToString.Trim
                    .Cellphone = rdr("mobilnr").ToString.Trim
                    .Classification = rdr("klass").ToString.Trim
                    .Custnr = rdr("kundenr").ToString.Trim
                    .FirstRegDate = rdr("fregdato").ToString.Trim
                    .Modell = rdr("modell").ToString.Trim
                    .Name = rdr("navn").ToString.Trim
                    .Postadr = rdr("postadresse").ToString.Trim
                    .Regnr = rdr("regnr").ToString.Trim
                    .YearModell = rdr("aarsmodell").ToString.Trim
                    .UtfortKode = rdr("utfortkode").ToString.Trim
                    ' The PKK date is computed from the registration number for the current year
                    ' rather than read from A_GPKK, then stored as text.
                    .PkkDate = HentPkkFristForRegnr(.Regnr)
                End With
                list.Add(bil)
            Loop
            rdr.Close()
            rdr = Nothing
        End Using
        Return list
    End Function

    ''' <summary>
    ''' Calls the IBM i program dtp0521r with a classification code and the campaign code, and reads
    ''' its result set by column position, 0 to 17. The order of the reads below must match the
    ''' program's column order. Date columns arrive as yyyymmdd and are turned into dd/mm/yyyy text.
    ''' </summary>
    Public Shared Function PKK_kampanje(klass_kode As String, kampanje As Kampanje, server As Server) As List(Of CRM.PKK_Regnr)
        Dim list As New List(Of CRM.PKK_Regnr)
        Using cmd As New DB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp0521r(?,?)"
            cmd.Connection = server.Connection

            ' Both parameters use the same InputOutput direction and iDB2DbType value as the other
            ' program calls in this class; only their input values are used here.
            Dim txtklass As New DB2.iSeries.iDB2Parameter("klasskode", CType(7, DB2.iSeries.iDB2DbType))
            txtklass.Direction = ParameterDirection.InputOutput
            txtklass.Value = klass_kode
            Dim txtKmpnr As New DB2.iSeries.iDB2Parameter("kampanjekode", CType(7, DB2.iSeries.iDB2DbType))
            txtKmpnr.Direction = ParameterDirection.InputOutput
            txtKmpnr.Value = kampanje.KampanjeKode

            cmd.Parameters.Add(txtklass)
            cmd.Parameters.Add(txtKmpnr)
            Dim rdr As DB2.iSeries.iDB2DataReader = cmd.ExecuteReader

            Do While rdr.Read
                Dim bil As New CRM.PKK_Regnr
                With bil
                    .Regnr = rdr.Item(0).ToString
                    .Custnr = rdr.Item(1).ToString
                    .PkkDate = rdr.Item(2).ToString
                    ' Only a value that is eight characters after trimming is reformatted, so
                    ' "YYYYMMDD" becomes "DD/MM/YYYY". Anything else is kept as received,
                    ' untrimmed.
                    If bil.PkkDate.Trim.Length = 8 Then
                        .PkkDate = bil.PkkDate.Substring(6, 2) & "/" & bil.PkkDate.Substring(4, 2) & "/" & bil.PkkDate.Substring(0, 4)
                    End If
                    .Classification = rdr.Item(3).ToString
                    .Name = rdr.Item(4).ToString
                    .Address1 = rdr.Item(5).ToString
                    .Address2 = rdr.Item(6).ToString
                    .Postadr = rdr.Item(7).ToString
                    .Cellphone = rdr.Item(8).ToString
                    .Brand = rdr.Item(9).ToString
                    .Modell = rdr.Item(10).ToString
                    .FirstRegDate = rdr.Item(11).ToString
                    .YearModell = rdr.Item(12).ToString
                    ' This is a string comparison, character by character: "02000" and "01950"
                    ' pass, and "01900" does not. The version text must therefore have the same
                    ' number of digits. Columns 13 and 14 are read only when it passes, and
                    ' Poststed then repeats column 7, the same value Postadr holds.
                    If SystemSettings.i5_wg_version >= "01950" Then
                        .Poststed = rdr.Item(7).ToString
                        .Postnr = rdr.Item(13).ToString
                        .Land = rdr.Item(14).ToString
                    End If
                    ' Columns 15 to 17 are read whatever the version, so the result set must
                    ' always carry at least 18 columns.
                    .Samtykke = rdr.Item(15).ToString.Trim
                    .Reservasjonskode = rdr.Item(16).ToString.Trim
                    Dim datestr As String = rdr.Item(17).ToString.Trim
                    Dim verkdato As String
                    Dim y As String
                    Dim m As String
                    Dim d As String
                    ' A value of "0" means no recorded visit and yields "". Any other value needs
                    ' at least eight characters in yyyymmdd order, or Substring throws.
                    If datestr = "0" Then
                        .SistVerkstedBesok = ""
                    Else
                        verkdato = datestr
                        y = verkdato.Substring(0, 4)
                        m = verkdato.Substring(4, 2)
                        d = verkdato.Substring(6, 2)
                        .SistVerkstedBesok = d & "/" & m & "/" & y
                    End If

                End With
                list.Add(bil)
            Loop
            rdr.Close()
            rdr = Nothing
        End Using

        Return list
    End Function

    ''' <summary>
    ''' Builds the PKK list with one SQL query instead of the program call. It uses the campaign,
    ''' vehicle and ledger joins of HentKampanjeBilerService, plus a left join to A_GPKK for the
    ''' same SFTXWG slice that HentPkkFrist reads. A vehicle with several A_GPKK rows appears once
    ''' per row.
    ''' </summary>
    Public Shared Function HentKampanjeBilerPkk(kampanje As Kampanje, server As Server) As List(Of CRM.PKK_Regnr)
        Dim list As New List(Of CRM.PKK_Regnr)
        Dim beg As String = SystemSettings.LibPath & ".BREG"""
        Dim reskontro As String = SystemSettings.LibPath & ".RESK"""
        Dim resgrp As String = SystemSettings.LibPath & ".RESKG"""
        Dim kmpreg As String = SystemSettings.LibPath & ".GKMP"""
        Dim [lib] As String = SystemSettings.Sql_Read_Lib & ".A_GPKK"
        Dim sql As String = _
          "select jregfg regnr, bmrkfb merke, bsvbfb sistverkbesok, jskdfg utfortkode, bbnrfb kundenr, rnvnfr navn, radrfr adresse1, rad2fr adresse2,rpnrfr postnr, rpadfr postadresse, rtl3fr mobilnr, " _
            & "rrrsfr reservert, bmrkfb merke, bmkdfb modell, bmarfb aarsmodell, bfrgfb fregdato," _
            & " bklkfb klass, substr(SFTXWG, 39, 8) datestr from " _
            & kmpreg & " right join " & beg & " on bregfb=jregfg and bkodfb = '' right join " _
            & reskontro & " on rktofr=bbnrfb and rkodfr = '' left join " _
            & [lib] & " on sregfg=jregfg" _
            & " where jkkdfg = ?"

        Using cmd As New DB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("kampanjekode", kampanje.KampanjeKode)
            Dim rdr As DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            Do While rdr.Read
                Dim bil As New CRM.PKK_Regnr
                With bil
                    ' A vehicle with no A_GPKK row gets DBNull, which becomes "" and keeps the
                    ' 01/01/1901 text, matching the fallback Date of HentPkkFrist. Non-empty text
                    ' needs eight characters in yyyymmdd order, and the comparison and Substring
                    ' calls are late-bound because pkk_dato is an Object.
                    Dim pkk_dato As Object = rdr("datestr").ToString.Trim
                    Dim pkk_dato_str As String = "01/01/1901"
                    If pkk_dato <> "" Then
                        Dim i_Aar As String = pkk_dato.Substring(0, 4)
                        Dim i_Maned As String = pkk_dato.Substring(4, 2)
                        Dim i_Dag As String = pkk_dato.Substring(6, 2)
                        pkk_dato_str = i_Dag & "/" & i_Maned & "/" & i_Aar

                    End If
                    .Address1 = rdr("adresse1").ToString.Trim
                    .Address2 = rdr("adresse2").ToString.Trim
                    .Brand = rdr("merke").ToString.Trim
                    .Cellphone = rdr("mobilnr").ToString.Trim
                    .Classification = rdr("klass").ToString.Trim
                    .Custnr = rdr("kundenr").ToString.Trim
                    .FirstRegDate = rdr("fregdato").ToString.Trim
                    .Modell = rdr("modell").ToString.Trim
                    .Name = rdr("navn").ToString.Trim
                    ' Here Postadr joins postcode and place with a space, whereas PKK_kampanje
                    ' puts column 7 alone into it.
                    .Postadr = rdr("postnr").ToString.Trim & " " & rdr("postadresse").ToString.Trim
                    .Postnr = rdr("postnr").ToString.Trim
                    .Poststed = rdr("postadresse").ToString.Trim
                    .Regnr = rdr("regnr").ToString.Trim
                    .YearModell = rdr("aarsmodell").ToString.Trim
                    .UtfortKode = rdr("utfortkode").ToString.Trim
                    .PkkDate = pkk_dato_str
                    .Reservasjonskode = rdr("reservert").ToString.Trim
                    .Brand = rdr("merke").ToString.Trim
                    ' The last workshop visit is passed through as stored, without the dd/mm/yyyy
                    ' conversion that PKK_kampanje applies.
                    .SistVerkstedBesok = rdr("sistverkbesok").ToString.Trim
                End With
                list.Add(bil)
            Loop
            rdr.Close()
            rdr = Nothing
        End Using
        Return list

    End Function

    ''' <summary>
    ''' Passes a campaign's code, period, description and a file name to the IBM i program dtp283cl,
    ''' with "06" as the last parameter; HentKampanje calls the same program with "01". Nothing is
    ''' read back afterwards, so a failed call shows up only as an exception from ExecuteNonQuery.
    ''' </summary>
    Public Shared Sub StartRegnrListeKampanjeOppdatering(kampanjekode As String, fradato As String, tildato As String, beskrivelse As String, filtabellprefix As String, server As Server)
        Using cmd As New DB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp283cl(?,?,?,?,?,?)"
            cmd.Connection = server.Connection

            Dim txtkampanjekode As New DB2.iSeries.iDB2Parameter("kampanjekode", CType(7, DB2.iSeries.iDB2DbType))
            txtkampanjekode.Direction = ParameterDirection.InputOutput
            txtkampanjekode.Value = kampanjekode
            Dim txtfradato As New DB2.iSeries.iDB2Parameter("fradato", CType(7, DB2.iSeries.iDB2DbType))
            txtfradato.Direction = ParameterDirection.InputOutput
            txtfradato.Value = fradato
            Dim txttildato As New DB2.iSeries.iDB2Parameter("tildato", CType(7, DB2.iSeries.iDB2DbType))
            txttildato.Direction = ParameterDirection.InputOutput
            txttildato.Value = tildato
            Dim txtbeskrivelse As New DB2.iSeries.iDB2Parameter("beskrivelse", CType(7, DB2.iSeries.iDB2DbType))
            txtbeskrivelse.Direction = ParameterDirection.InputOutput
            txtbeskrivelse.Value = beskrivelse
            Dim txtfile As New DB2.iSeries.iDB2Parameter("file", CType(7, DB2.iSeries.iDB2DbType))
            txtfile.Direction = ParameterDirection.InputOutput
            ' The file parameter is the given prefix followed by ".GKMPR"; for example, prefix
            ' "MYLIB" gives "MYLIB.GKMPR".
            txtfile.Value = filtabellprefix & ".GKMPR"
            Dim txtretur As New DB2.iSeries.iDB2Parameter("retur", CType(7, DB2.iSeries.iDB2DbType))
            txtretur.Direction = ParameterDirection.InputOutput
            txtretur.Value = "06"
            With cmd.Parameters
                .Add(txtkampanjekode)
                .Add(txtfradato)
                .Add(txttildato)
                .Add(txtbeskrivelse)
                .Add(txtfile)
                .Add(txtretur)
            End With

            cmd.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Returns the distinct campaign codes in ascending order, each trimmed after it is read.
    ''' </summary>
    Public Shared Function HentKampanjekoder(server As Server) As List(Of String)
        Dim kmpreg As String = SystemSettings.LibPath & ".GKMP"""
        Dim liste As New List(Of String)
        Dim sql As String = "select distinct(" & "JKKDFG" & ") from " & kmpreg & " order by " & "JKKDFG" & " asc"
        Using cmd As New DB2.iSeries.iDB2Command
            cmd.CommandText = sql
            cmd.Connection = server.Connection
            Dim rdr As DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            Do While rdr.Read
                liste.Add(rdr.Item("JKKDFG").ToString.Trim)
            Loop
            rdr.Close()
            rdr = Nothing
        End Using
        Return liste
    End Function
    Public Shared Function SokSistBrukteKampanjer(server As Server) As List(Of Kampanje)
        Dim kmpreg As String = SystemSettings.LibPath & ".GKMP"""
        Dim list As New List(Of Kampanje)
        ' DISTINCT covers all three columns, so one code can appear more than once with different
        ' dates. The ten with the latest from-dates come back, the latest first.
        Dim sql As String = "select distinct(JKKDFG),jkfdfg,jktdfg from " & kmpreg & " order by jkfdfg desc fetch first 10 rows only"
        Using cmd As New DB2.iSeries.iDB2Command
            cmd.CommandText = sql
            cmd.Connection = server.Connection
            Dim rdr As DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            Do While rdr.Read
                Dim kampanje As New Kampanje
                With kampanje
                    .KampanjeKode = rdr.Item("jkkdfg").ToString.Trim
                    .Fradato = rdr.Item("jkfdfg").ToString.Trim
                    .Tildato = rdr.Item("jktdfg").ToString.Trim
                    ' The query does not fetch the description; in this class only HentKampanje
                    ' fills it.
                    .Beskrivelse = ""
                End With
                list.Add(kampanje)
            Loop
            rdr.Close()
            rdr = Nothing
        End Using
        Return list
    End Function
    ''' <summary>
    ''' Sends two patterns, the search text in upper case and in lower case, each wrapped in %. For
    ''' example, "ab" gives "%AB%" and "%ab%", so a stored "aB" matches neither. Empty search text
    ''' matches every code. Unlike SokSistBrukteKampanjer, there is no row limit.
    ''' </summary>
    Public Shared Function SokKampenjekode(sokestring As String, server As Server) As List(Of Kampanje)
        Dim kmpreg As String = SystemSettings.LibPath & ".GKMP"""
        Dim list As New List(Of Kampanje)
        Dim sql As String = "select distinct(JKKDFG),jkfdfg,jktdfg from " & kmpreg _
            & " where jkkdfg LIKE ? or jkkdfg LIKE ? order by jkfdfg desc"
        Using cmd As New DB2.iSeries.iDB2Command
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("sokeupper", "%" & sokestring.ToUpper & "%")
            cmd.Parameters.AddWithValue("sokelower", "%" & sokestring.ToLower & "%")
            cmd.Connection = server.Connection
            Dim rdr As DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            Do While rdr.Read
                Dim kampanje As New Kampanje
                With kampanje
                    .KampanjeKode = rdr.Item("jkkdfg").ToString.Trim
                    .Fradato = rdr.Item("jkfdfg").ToString.Trim
                    .Tildato = rdr.Item("jktdfg").ToString.Trim
                    .Beskrivelse = ""
                End With
                list.Add(kampanje)
            Loop
            rdr.Close()
            rdr = Nothing
        End Using
        Return list
    End Function
    ''' <summary>
    ''' Returns campaigns lying wholly inside the window: start at or after fradato and end at or
    ''' before tildato. For example, window 100 to 200 includes a campaign running 120 to 180 but
    ''' not 90 to 150 or 150 to 210. The "desc" applies only to jktdfg, so rows are sorted by start
    ''' ascending, then by end descending.
    ''' </summary>
    Public Shared Function HentKampanjekoder(fradato As Integer, tildato As Integer, server As Server) As List(Of Kampanje)
        Dim kmpreg As String = SystemSettings.LibPath & ".GKMP"""
        Dim list As New List(Of Kampanje)
        ' The integers are written into the SQL text and compared with the columns numerically.
        Dim sql As String = "select distinct(JKKDFG),jkfdfg,jktdfg from " & kmpreg _
            & " where jkfdfg >= " & fradato & " and jktdfg <= " & tildato & " order by jkfdfg,jktdfg desc"
        Using cmd As New DB2.iSeries.iDB2Command
            cmd.CommandText = sql
            cmd.Connection = server.Connection
            Dim rdr As DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            Do While rdr.Read
                Dim kampanje As New Kampanje
                With kampanje
                    .KampanjeKode = rdr.Item("jkkdfg").ToString.Trim
                    .Fradato = rdr.Item("jkfdfg").ToString.Trim
                    .Tildato = rdr.Item("jktdfg").ToString.Trim
                    .Beskrivelse = ""
                End With
                list.Add(kampanje)
            Loop
            rdr.Close()
            rdr = Nothing
        End Using
        Return list
    End Function
    ''' <summary>
    ''' Returns campaigns running on the given day, with both bounds inclusive. For example, day 150
    ''' picks campaigns 120 to 180 and 150 to 150, but not 160 to 200. The sort order is the same as
    ''' in the overload above.
    ''' </summary>
    Public Shared Function HentKampanjekoder(fradato As Integer, server As Server) As List(Of Kampanje)
        Dim kmpreg As String = SystemSettings.LibPath & ".GKMP"""
        Dim list As New List(Of Kampanje)
        Dim sql As String = "select distinct(JKKDFG),jkfdfg,jktdfg from " & kmpreg _
            & " where jkfdfg <= " & fradato & " and jktdfg >= " & fradato & " order by jkfdfg,jktdfg desc"
        Using cmd As New DB2.iSeries.iDB2Command
            cmd.CommandText = sql
            cmd.Connection = server.Connection
            Dim rdr As DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            Do While rdr.Read
                Dim kampanje As New Kampanje
                With kampanje
                    .KampanjeKode = rdr.Item("jkkdfg").ToString.Trim
                    .Fradato = rdr.Item("jkfdfg").ToString.Trim
                    .Tildato = rdr.Item("jktdfg").ToString.Trim
                    .Beskrivelse = ""
                End With
                list.Add(kampanje)
            Loop
            rdr.Close()
            rdr = Nothing
        End Using
        Return list
    End Function
    ''' <summary>
    ''' Reads one campaign by calling dtp283cl with "01" as the last parameter, the code, and empty
    ''' strings for the other fields. After the call, the InputOutput parameter values are read back
    ''' into a new Kampanje, so even the returned code is whatever the program left in that
    ''' parameter.
    ''' </summary>
    Public Shared Function HentKampanje(kampanjekode As String, server As Server) As Kampanje
        Dim k As New Kampanje
        Using cmd As New DB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp283cl(?,?,?,?,?,?)"
            cmd.Connection = server.Connection

            Dim txtKampanjekode As New DB2.iSeries.iDB2Parameter("kampanjekode", CType(7, DB2.iSeries.iDB2DbType))
            txtKampanjekode.Direction = ParameterDirection.InputOutput
            txtKampanjekode.Value = kampanjekode
            Dim txtfradato As New DB2.iSeries.iDB2Parameter("fradato", CType(7, DB2.iSeries.iDB2DbType))
            txtfradato.Direction = ParameterDirection.InputOutput
            txtfradato.Value = ""
            Dim txttildato As New DB2.iSeries.iDB2Parameter("tildato", CType(7, DB2.iSeries.iDB2DbType))
            txttildato.Direction = ParameterDirection.InputOutput
            txttildato.Value = ""
            Dim txtBeskrivelse As New DB2.iSeries.iDB2Parameter("beskrivelse", CType(7, DB2.iSeries.iDB2DbType))
            txtBeskrivelse.Direction = ParameterDirection.InputOutput
            txtBeskrivelse.Value = ""
            Dim txtfile As New DB2.iSeries.iDB2Parameter("file", CType(7, DB2.iSeries.iDB2DbType))
            txtfile.Direction = ParameterDirection.InputOutput
            txtfile.Value = ""
            Dim txtretur As New DB2.iSeries.iDB2Parameter("retur", CType(7, DB2.iSeries.iDB2DbType))
            txtretur.Direction = ParameterDirection.InputOutput
            txtretur.Value = "01"
            With cmd.Parameters
                .Add(txtKampanjekode)
                .Add(txtfradato)
                .Add(txttildato)
                .Add(txtBeskrivelse)
                .Add(txtfile)
                .Add(txtretur)
            End With
            cmd.ExecuteNonQuery()
            With k
                ' The values are read only after ExecuteNonQuery, and each Object value reaches
                ' its String property through implicit conversion.
                .KampanjeKode = txtKampanjekode.Value
                .Fradato = txtfradato.Value
                .Tildato = txttildato.Value
                .Beskrivelse = txtBeskrivelse.Value
            End With
        End Using
        Return k
    End Function
End Class
End Namespace
