' Holds session and installation values read from an IBM i server and groups the database
' housekeeping done through the iDB2 provider. GetInfo calls a stored procedure that returns one
' fixed-width text record and slices it into the instance properties. The shared methods each take
' a server and work on its Connection. The Lag* methods create tables in the library named by
' SystemSettings.Sql_Write_Lib and then label them, while the Oppgrader* methods probe for a
' column and add it when the probe fails. A licence key string is kept in a text file under the
' all-users application data folder, written by SaveKey and read by LordeVanWgLisenceKey.
Imports System.IO
Imports System.IO.Path
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports IBM.Data.DB2.iSeries

Namespace CyvetraInfo
''' <summary>
''' Only GetInfo, SaveKey and the licence property need an instance; every other method is Shared
''' and keeps no state between calls.
''' </summary>
Public Class SystemInfo
    ''' <summary>
    ''' The backing fields below hold raw slices of the GetInfo record. Every property is Nothing
    ''' until GetInfo runs, and the public setters let a caller replace any value afterwards.
    ''' </summary>
    Private m_sysname As String
    ''' <summary>
    ''' WgVersion, UserIpAdr and SqlLib are also filled by GetInfo, from offsets 214, 224 and 239.
    ''' The last two have their trailing spaces removed and WgVersion does not.
    ''' </summary>
    Public Property WgVersion As String
    Public Property UserIpAdr As String
    Public Property SqlLib As String
    ''' <summary>
    ''' Eight characters from offset 0 of the GetInfo record, kept with any padding.
    ''' </summary>
    Public Property Sysname() As String
        Get
            Return m_sysname
        End Get
        Set(ByVal value As String)
            m_sysname = value
        End Set
    End Property
    Private m_sessionUserid As String
    ''' <summary>
    ''' Ten characters from offset 8, untrimmed, so a shorter user id keeps its trailing blanks and
    ''' must be trimmed before it is compared.
    ''' </summary>
    Public Property SessionUserId() As String
        Get
            Return m_sessionUserid
        End Get
        Set(ByVal value As String)
            m_sessionUserid = value
        End Set
    End Property
    ''' <summary>
    ''' One character at offset 18 of the GetInfo record.
    ''' </summary>
    Private m_dsb_tidr As String
    Public Property Dsb_TidR() As String
        Get
            Return m_dsb_tidr
        End Get
        Set(ByVal value As String)
            m_dsb_tidr = value
        End Set
    End Property
    Private m_lib_dagv As String
    Public Property Lib_Dagv() As String
        Get
            Return m_lib_dagv
        End Get
        Set(ByVal value As String)
            m_lib_dagv = value
        End Set
    End Property
    Private m_lib_tid As String
    Public Property Lib_Tid() As String
        Get
            Return m_lib_tid
        End Get
        Set(ByVal value As String)
            m_lib_tid = value
        End Set
    End Property
    Private m_lib_qs36f As String
    Public Property Lib_Qs36f() As String
        Get
            Return m_lib_qs36f
        End Get
        Set(ByVal value As String)
            m_lib_qs36f = value
        End Set
    End Property
    Private m_prefix_qs36f As String
    Public Property Prefix_Qs36f() As String
        Get
            Return m_prefix_qs36f
        End Get
        Set(ByVal value As String)
            m_prefix_qs36f = value
        End Set
    End Property
    ''' <summary>
    ''' Kli_Bil and Kli_Okonomi are six characters each, taken from offsets 50 and 56.
    ''' </summary>
    Private m_kli_bil As String
    Public Property Kli_Bil() As String
        Get
            Return m_kli_bil
        End Get
        Set(ByVal value As String)
            m_kli_bil = value
        End Set
    End Property
    Private m_kli_okonomi As String
    Public Property Kli_Okonomi() As String
        Get
            Return m_kli_okonomi
        End Get
        Set(ByVal value As String)
            m_kli_okonomi = value
        End Set
    End Property
    Private m_kundeservice As String
    Public Property Kundeservice() As String
        Get
            Return m_kundeservice
        End Get
        Set(ByVal value As String)
            m_kundeservice = value
        End Set
    End Property
    Private m_wsid As String
    Public Property WsId() As String
        Get
            Return m_wsid
        End Get
        Set(ByVal value As String)
            m_wsid = value
        End Set
    End Property
    ''' <summary>
    ''' Three characters from offset 65, untrimmed.
    ''' </summary>
    Private m_selgernr As String
    Public Property SelgerNr() As String
        Get
            Return m_selgernr
        End Get
        Set(ByVal value As String)
            m_selgernr = value
        End Set
    End Property
    Private m_firmanavn As String
    Public Property Firmanavn() As String
        Get
            Return m_firmanavn
        End Get
        Set(ByVal value As String)
            m_firmanavn = value
        End Set
    End Property
    Private m_firmaadresse As String
    Public Property FirmaAdresse() As String
        Get
            Return m_firmaadresse
        End Get
        Set(ByVal value As String)
            m_firmaadresse = value
        End Set
    End Property
    Private m_postadresse As String
    Public Property Postadresse() As String
        Get
            Return m_postadresse
        End Get
        Set(ByVal value As String)
            m_postadresse = value
        End Set
    End Property
    ''' <summary>
    ''' Fifty characters from offset 158, untrimmed.
    ''' </summary>
    Private m_sessionUseridName As String
    Public Property SessionUserIdName() As String
        Get
            Return m_sessionUseridName
        End Get
        Set(ByVal value As String)
            m_sessionUseridName = value
        End Set
    End Property
    Private m_i5_release As String
    Public Property i5_Release() As String
        Get
            Return m_i5_release
        End Get
        Set(ByVal value As String)
            m_i5_release = value
        End Set
    End Property
    Private m_sessionSkjermId As String
    Public Property SessionSkjermId() As String
        Get
            Return m_sessionSkjermId
        End Get
        Set(ByVal value As String)
            m_sessionSkjermId = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the whole file on every access, with nothing cached and no trimming, so a newline
    ''' added to the file by hand becomes part of the key. Any read error, including a missing file
    ''' or folder, yields an empty string rather than an exception.
    ''' </summary>
    Public ReadOnly Property LordeVanWgLisenceKey() As String
        Get
            Dim lisens As String
            Try
                lisens = System.IO.File.ReadAllText(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\ActivatedLicense.txt")
            Catch ex As Exception
                lisens = ""
            End Try

            Return lisens
        End Get
    End Property
    ''' <summary>
    ''' Set from offsets 249–250 only when the record is long enough; otherwise GetInfo leaves the
    ''' previous value in place.
    ''' </summary>
    Private m_lagernr As String
    Public Property Lagernr() As String
        Get
            Return m_lagernr
        End Get
        Set(ByVal value As String)
            m_lagernr = value
        End Set
    End Property
    ''' <summary>
    ''' Set from offsets 251–260 only when the record reaches that far; otherwise the old value
    ''' stays.
    ''' </summary>
    Private m_edosid As String
    Public Property EdosId() As String
        Get
            Return m_edosid
        End Get
        Set(ByVal value As String)
            m_edosid = value
        End Set
    End Property
    ''' <summary>
    ''' Fetches four address texts from the stored procedure and returns them through the ByRef
    ''' arguments. Their incoming values are ignored, because every parameter is sent as an empty
    ''' string with kode "01". Results are trimmed, so padding from the Char parameters never
    ''' reaches the caller. LagreFirmaAdresser uses the same procedure and the same parameter
    ''' layout.
    ''' </summary>
    Public Shared Sub HentFirmaAdresser(ByRef epost As String, ByRef hjemmeside As String, ByRef adr1 As String, ByRef adr2 As String, ByVal server As RentaTec.Iseries.Server)
        Using c As New iDB2Command

            ' The parameters are bound by position to the five markers, so the Add calls below
            ' must stay in the order epost, hjemmeside, adr1, adr2, kode.
            c.CommandText = "call ixneRa.dtp297R(?,?,?,?,?)"
            ' The command uses the server's connection as it is. Nothing here opens or closes that
            ' connection, and Using disposes only the command.
            c.Connection = server.Connection
            ' Every parameter is InputOutput, so the procedure can send values back in the same
            ' slots it receives them.
            Dim ip_epost As New iDB2Parameter("epost", iDB2DbType.iDB2Char)
            ip_epost.Direction = ParameterDirection.InputOutput
            ip_epost.Value = ""
            Dim ip_hjemmeside As New iDB2Parameter("hjemmeside", iDB2DbType.iDB2Char)
            ip_hjemmeside.Direction = ParameterDirection.InputOutput
            ip_hjemmeside.Value = ""

            Dim ip_adr1 As New iDB2Parameter("adr1", iDB2DbType.iDB2Char)
            ip_adr1.Direction = ParameterDirection.InputOutput
            ip_adr1.Value = ""
            Dim ip_adr2 As New iDB2Parameter("adr2", iDB2DbType.iDB2Char)
            ip_adr2.Direction = ParameterDirection.InputOutput
            ip_adr2.Value = ""

            Dim ip_kode As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            ip_kode.Direction = ParameterDirection.InputOutput
            ip_kode.Value = "01"

            c.Parameters.Add(ip_epost)
            c.Parameters.Add(ip_hjemmeside)
            c.Parameters.Add(ip_adr1)
            c.Parameters.Add(ip_adr2)
            c.Parameters.Add(ip_kode)


            ' The values are read only after ExecuteNonQuery. If the call throws, the exception
            ' leaves this method and the ByRef arguments stay unchanged.
            c.ExecuteNonQuery()
            epost = ip_epost.Value.ToString.Trim
            hjemmeside = ip_hjemmeside.Value.ToString.Trim
            adr1 = ip_adr1.Value.ToString.Trim
            adr2 = ip_adr2.Value.ToString.Trim

        End Using


    End Sub
    ''' <summary>
    ''' Sends the caller's four texts with kode "21". It then overwrites the ByRef arguments with
    ''' what the procedure hands back, trimmed, so after the call the caller holds the procedure's
    ''' version and not its own input. The positional binding and the way exceptions propagate match
    ''' HentFirmaAdresser.
    ''' </summary>
    Public Shared Sub LagreFirmaAdresser(ByRef epost As String, ByRef hjemmeside As String, ByRef adr1 As String, ByRef adr2 As String, ByVal server As RentaTec.Iseries.Server)
        Using c As New iDB2Command

            c.CommandText = "call ixneRa.dtp297R(?,?,?,?,?)"
            c.Connection = server.Connection
            Dim ip_epost As New iDB2Parameter("epost", iDB2DbType.iDB2Char)
            ip_epost.Direction = ParameterDirection.InputOutput
            ip_epost.Value = epost
            Dim ip_hjemmeside As New iDB2Parameter("hjemmeside", iDB2DbType.iDB2Char)
            ip_hjemmeside.Direction = ParameterDirection.InputOutput
            ip_hjemmeside.Value = hjemmeside

            Dim ip_adr1 As New iDB2Parameter("adr1", iDB2DbType.iDB2Char)
            ip_adr1.Direction = ParameterDirection.InputOutput
            ip_adr1.Value = adr1
            Dim ip_adr2 As New iDB2Parameter("adr2", iDB2DbType.iDB2Char)
            ip_adr2.Direction = ParameterDirection.InputOutput
            ip_adr2.Value = adr2

            Dim ip_kode As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            ip_kode.Direction = ParameterDirection.InputOutput
            ip_kode.Value = "21"

            c.Parameters.Add(ip_epost)
            c.Parameters.Add(ip_hjemmeside)
            c.Parameters.Add(ip_adr1)
            c.Parameters.Add(ip_adr2)
            c.Parameters.Add(ip_kode)

            c.ExecuteNonQuery()
            epost = ip_epost.Value.ToString.Trim
            hjemmeside = ip_hjemmeside.Value.ToString.Trim
            adr1 = ip_adr1.Value.ToString.Trim
            adr2 = ip_adr2.Value.ToString.Trim

        End Using


    End Sub
    ''' <summary>
    ''' Calls the procedure with one empty InputOutput character parameter and treats the returned
    ''' text as a fixed-width record, sliced by position into the properties. The fields are mostly
    ''' contiguous: Sysname 0–7, SessionUserId 8–17, Dsb_TidR 18, and so on up to EdosId at 251–260,
    ''' so a full record is 261 characters. A record shorter than 249 characters makes a Substring
    ''' throw ArgumentOutOfRangeException, which is not caught. Example: with 240 characters every
    ''' field through UserIpAdr (224–238) is set, then Substring(239, 10) throws.
    ''' </summary>
    Public Sub GetInfo(ByVal server As RentaTec.Iseries.Server)
        Dim rawdata As String
        rawdata = ""
        Using c As New iDB2Command
            c.Connection = server.Connection
            c.CommandText = "call ixneRa.dtp300r(?)"
            Dim ip_data As New iDB2Parameter("data", iDB2DbType.iDB2Char)
            ip_data.Direction = ParameterDirection.InputOutput
            ip_data.Value = ""

            c.Parameters.Add(ip_data)
            c.ExecuteNonQuery()

            ' ToString keeps all padding. Trimming is decided field by field below, so untrimmed
            ' fields such as Firmanavn keep trailing blanks up to their full width.
            rawdata = ip_data.Value.ToString()

        End Using

        Sysname = rawdata.Substring(0, 8)
        SessionUserId = rawdata.Substring(8, 10)

        Dsb_TidR = rawdata.Substring(18, 1)
        Lib_Dagv = rawdata.Substring(19, 10)
        Lib_Tid = rawdata.Substring(29, 10)

        ' Lib_Qs36f is trimmed at the end, while Lib_Dagv and Lib_Tid above are not, so only this
        ' library value comes back without trailing blanks.
        Lib_Qs36f = rawdata.Substring(39, 10).TrimEnd

        Prefix_Qs36f = rawdata.Substring(49, 1)
        Kli_Bil = rawdata.Substring(50, 6)
        Kli_Okonomi = rawdata.Substring(56, 6)

        Kundeservice = rawdata.Substring(62, 1)
        WsId = rawdata.Substring(63, 2)
        SelgerNr = rawdata.Substring(65, 3)

        ' Three 30-character blocks at 68–97, 98–127 and 128–157, each kept untrimmed.
        Firmanavn = rawdata.Substring(68, 30)
        FirmaAdresse = rawdata.Substring(98, 30)
        Postadresse = rawdata.Substring(128, 30)

        SessionUserIdName = rawdata.Substring(158, 50)

        ' Six characters at 208–213; WgVersion follows directly at 214–223.
        i5_Release = rawdata.Substring(208, 6)

        ' Reads the same two characters at offset 63 as WsId, so the two properties always hold
        ' the same value after GetInfo.
        SessionSkjermId = rawdata.Substring(63, 2)
        WgVersion = rawdata.Substring(214, 10)

        UserIpAdr = rawdata.Substring(224, 15).TrimEnd
        SqlLib = rawdata.Substring(239, 10).TrimEnd
        ' Lagernr and EdosId sit at the end of the record, and each is read inside its own Try so
        ' that a short record does not fail the whole call. Example: with 255 characters Lagernr
        ' is set from 249–250, but Substring(251, 10) needs 261 characters and throws, so EdosId
        ' keeps its old value.
        Try
            Lagernr = rawdata.Substring(249, 2).TrimEnd
        Catch ex As Exception

        End Try
        Try

            EdosId = rawdata.Substring(251, 10).TrimEnd
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Close releases the handle from File.Create before WriteAllText opens the same path. The key
    ''' is written exactly as given, with no newline, which matches how LordeVanWgLisenceKey reads it
    ''' back.
    ''' </summary>
    Public Sub SaveKey(ByVal key As String)
        If Not IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\ActivatedLicense.txt") Then IO.File.Create(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\ActivatedLicense.txt").Close()
        ' WriteAllText replaces the whole file, so only the latest key is kept. Errors such as a
        ' denied write go to the caller.
        IO.File.WriteAllText(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\ActivatedLicense.txt", key)


    End Sub
    ''' <summary>
    ''' Tests for a table by selecting from it and reading at most one row. It returns True when the
    ''' query runs and False when it throws for any reason, so a lost connection or missing rights
    ''' also reads as a missing table. The library comes from SystemSettings.Sql_Write_Lib, and the
    ''' caller passes only the unqualified table name.
    ''' </summary>
    Public Shared Function SjekkTabellFinnes(ByVal server As RentaTec.Iseries.Server, ByVal tabell As String) As Boolean
        Dim ok As Boolean = True
        ' The name is pasted into the SQL text, so it is first limited to letters, digits and _ $
        ' # @. Nothing, an empty string or a name such as "MY TABLE" returns False without
        ' touching the database. An unquoted lowercase name is folded to uppercase by DB2.
        If tabell Is Nothing OrElse Not Regex.IsMatch(tabell, "^[A-Za-z0-9_$#@]+$") Then Return False
        Try
            Using ct As New iDB2Command
                ct.Connection = server.Connection
                ct.CommandText = "select * from " & SystemSettings.Sql_Write_Lib & "." & tabell
                Dim dr As iDB2DataReader = ct.ExecuteReader
                ' The empty If only forces one fetch; the row itself is never used.
                If dr.Read Then
                End If
                dr.Close()
                dr = Nothing
            End Using

        Catch ex As Exception
            ' Reached when either ExecuteReader or the fetch throws.
            ok = False
        End Try
        Return ok

    End Function
    ''' <summary>
    ''' Creates BFAKTYPER with an identity key and five nullable text columns, then sets the table
    ''' text and the column texts. As in the other Lag* methods, each step runs only when the step
    ''' before it succeeded, and every error is swallowed. When the table already exists the create
    ''' fails and nothing more is tried, and the caller gets no signal either way.
    ''' </summary>
    Public Shared Sub LagBfaktyperTabell(ByVal server As RentaTec.Iseries.Server)
        ' GENERATED ALWAYS means inserts must leave BFAKTID out and the database assigns 1, 2, 3
        ' and so on. CACHE 20 lets the database reserve numbers in blocks, so gaps can appear
        ' after a restart.
        Dim sqlcreate As String = "CREATE TABLE " & SystemSettings.Sql_Write_Lib & ".BFAKTYPER ( " & _
        "BFAKTID BIGINT GENERATED ALWAYS AS IDENTITY ( START WITH 1 INCREMENT BY 1 NO MINVALUE NO MAXVALUE NO CYCLE NO ORDER CACHE 20 )" & _
         " , BFAKTKOD VARCHAR(2) CCSID 277 DEFAULT NULL , BFAKTSK VARCHAR(4) CCSID 277 DEFAULT NULL , BFAKTMK VARCHAR(1) CCSID 277 DEFAULT NULL , BFAKTBPT VARCHAR(67) CCSID 277 DEFAULT NULL , BFAKTEASK CHAR(4) CCSID 277 DEFAULT NULL " & _
        ")   "
        Dim sqllabel1 As String = "LABEL ON TABLE " & SystemSettings.Sql_Write_Lib & ".BFAKTYPER IS 'Bilfakturatyper' "
        Dim sqllabel2 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".BFAKTYPER ( " & _
         "BFAKTID TEXT IS 'ID' , BFAKTKOD TEXT IS 'KODE' , BFAKTSK TEXT IS 'SALGSKANAL' , BFAKTMK TEXT IS 'MOMSKODE' , BFAKTBPT TEXT IS 'TEKST BILPRIS' , BFAKTEASK TEXT IS 'ENGANGSAVG SALGSKAN' ) "

        Using cnn As New iDB2Command
            cnn.Connection = server.Connection

            cnn.CommandText = sqlcreate
            Dim ok As Boolean = False
            Dim ok1 As Boolean = False
            Try
                cnn.ExecuteNonQuery()
                ok = True
            Catch ex As Exception
                ok = False
            End Try

            ' ok gates the table label on a successful create, and ok1 gates the column labels on
            ' the table label, so a failed table label also skips the column labels.
            If ok Then
                Try
                    cnn.CommandText = sqllabel1
                    cnn.ExecuteNonQuery()
                    ok1 = True
                Catch ex As Exception
                    ok1 = False
                End Try
            End If

            If ok1 Then
                Try
                    cnn.CommandText = sqllabel2
                    cnn.ExecuteNonQuery()
                Catch ex As Exception

                End Try

            End If
        End Using

    End Sub

    ''' <summary>
    ''' Inserts twenty fixed PERSONBIL rows into OMREGAVG: four OMRVERDI bands (1–800, 800–1200,
    ''' 1200–1600, 1600–9000), each with five OMRAAR ranges. In every row OMRAAR1 is the later year
    ''' and OMRAAR2 the earlier one, for example 2010 and 2003. The 2002-to-1 row carries 1535 in
    ''' all four bands. Neighbouring bands share their boundary value, so 800 closes the first band
    ''' and opens the second.
    ''' </summary>
    Public Shared Sub SettInnDefaultOmregAvg(ByVal server As RentaTec.Iseries.Server)


        ' Within each band, 2014–2013 share one row, 2012 and 2011 each have their own, 2010–2003
        ' form one range, and 2002 down to 1 covers the rest.
        Dim sql0 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1,800,2014,2013,6772)"
        Dim sql0a As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1,800,2012,2012,5130)"
        Dim sql1 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1,800,2011,2011,3867)"
        Dim sql2 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1,800,2010,2003,2508)"
        Dim sql3 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1,800,2002,1,1535)"

        Dim sql4 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',800,1200,2014,2013,9249)"
        Dim sql4a As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',800,1200,2012,2012,7191)"
        Dim sql5 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',800,1200,2011,2011,5324)"
        Dim sql6 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',800,1200,2010,2003,3580)"
        Dim sql7 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',800,1200,2002,1,1535)"

        Dim sql8 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1200,1600,2014,2013,13299)"
        Dim sql8a As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1200,1600,2012,2012,10329)"
        Dim sql9 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1200,1600,2011,2011,7550)"
        Dim sql10 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1200,1600,2010,2003,4977)"
        Dim sql11 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1200,1600,2002,1,1535)"

        Dim sql12 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1600,9000,2014,2013,17223)"
        Dim sql12a As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1600,9000,2012,2012,13299)"
        Dim sql13 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1600,9000,2011,2011,9723)"
        Dim sql14 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1600,9000,2010,2003,6438)"
        Dim sql15 As String = "insert into " & SystemSettings.Sql_Write_Lib & ".OMREGAVG (OMRKLASSE,OMRVERDI1,OMRVERDI2,OMRAAR1,OMRAAR2,OMRKR) values ('PERSONBIL',1600,9000,2002,1,1535)"

        ' The inserts run one after another with no Try and no transaction opened here. The first
        ' failing insert throws and leaves the rows before it in the table, and a rerun starts
        ' again from the first row.
        Using cnn As New iDB2Command
            cnn.Connection = server.Connection
            cnn.CommandText = sql0
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql0a
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql1
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql2
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql3
            cnn.ExecuteNonQuery()

            cnn.CommandText = sql4
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql4a
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql5
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql6
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql7
            cnn.ExecuteNonQuery()

            cnn.CommandText = sql8
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql8a
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql9
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql10
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql11
            cnn.ExecuteNonQuery()

            cnn.CommandText = sql12
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql12a
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql13
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql14
            cnn.ExecuteNonQuery()
            cnn.CommandText = sql15
            cnn.ExecuteNonQuery()

        End Using
    End Sub
    ''' <summary>
    ''' Adds the BFFAKDAT date column to BILFAKTINF when a select of that column fails. Any failure
    ''' of the probe counts as a missing column, including a missing table or a lost connection. In
    ''' those cases the alter below throws, and because it is not in a Try the exception reaches the
    ''' caller. When the column already exists the method does nothing, so it can run at every
    ''' start.
    ''' </summary>
    Public Shared Sub OppgraderBilfaktEkstraTabell2(ByVal server As RentaTec.Iseries.Server)
        Dim lagCol As Boolean = False
        Dim sql As String = "select bffakdat from " & SystemSettings.Sql_Write_Lib & ".BILFAKTINF"

        Using cnn As New iDB2Command
            cnn.Connection = server.Connection
            cnn.CommandText = sql
            Try
                ' The reader is opened only to show that the column name resolves; no row is read.
                Dim dr As iDB2DataReader = cnn.ExecuteReader
                dr.Close()
                dr = Nothing
            Catch ex As Exception
                lagCol = True
            End Try
        End Using
        If lagCol Then
            ' The alter and its label run one after the other with no error handling of their own.
            ' If the label fails, the column stays added, and the next run finds the column and
            ' skips both steps.
            Dim sql1 As String = "alter table " & SystemSettings.Sql_Write_Lib & ".BILFAKTINF add BFFAKDAT DATE DEFAULT NULL"
            Dim sql_Label1 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".BILFAKTINF ( BFFAKDAT TEXT IS 'Fakturadato' ) "
            Using cnn As New iDB2Command
                cnn.Connection = server.Connection
                cnn.CommandText = sql1
                cnn.ExecuteNonQuery()
                cnn.CommandText = sql_Label1
                cnn.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Uses the same probe-then-alter pattern for BFAVDTXT and then always continues with
    ''' OppgraderBilfaktEkstraTabell2, so one call brings BILFAKTINF up to date for both added
    ''' columns. A table made by LagBilfaktEkstraTabell already has BFAVDTXT, so on such a table
    ''' only BFFAKDAT gets added.
    ''' </summary>
    Public Shared Sub OppgraderBilfaktEkstraTabell(ByVal server As RentaTec.Iseries.Server)
        Dim lagCol As Boolean = False
        Dim sql As String = "select bfavdtxt from " & SystemSettings.Sql_Write_Lib & ".BILFAKTINF"

        Using cnn As New iDB2Command
            cnn.Connection = server.Connection
            cnn.CommandText = sql
            Try
                Dim dr As iDB2DataReader = cnn.ExecuteReader
                dr.Close()
                dr = Nothing
            Catch ex As Exception
                lagCol = True
            End Try
        End Using
        If lagCol Then
            Dim sql1 As String = "alter table " & SystemSettings.Sql_Write_Lib & ".BILFAKTINF add BFAVDTXT VARCHAR(67) DEFAULT NULL"
            Dim sql_Label1 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".BILFAKTINF ( BFAVDTXT TEXT IS 'Avdelingtekst' ) "
            Using cnn As New iDB2Command
                cnn.Connection = server.Connection
                cnn.CommandText = sql1
                cnn.ExecuteNonQuery()
                cnn.CommandText = sql_Label1
                cnn.ExecuteNonQuery()

            End Using
        End If

        ' Runs even when BFAVDTXT already existed, but an exception thrown above stops the call
        ' before it gets here.
        OppgraderBilfaktEkstraTabell2(server)
    End Sub

    ''' <summary>
    ''' Creates BILFAKTINF with five nullable text columns and labels it, using the same gated,
    ''' error-swallowing steps as the other Lag* methods. BFFAKDAT is not part of this create; only
    ''' OppgraderBilfaktEkstraTabell2 adds it. The vbTab characters are just whitespace inside the
    ''' SQL text.
    ''' </summary>
    Public Shared Sub LagBilfaktEkstraTabell(ByVal server As RentaTec.Iseries.Server)
        Dim sqlcreate As String = "CREATE TABLE " & SystemSettings.Sql_Write_Lib & ".BILFAKTINF ( " & _
         vbTab & "BFONR VARCHAR(20) CCSID 277 DEFAULT NULL , " & _
         vbTab & "BFFNR VARCHAR(20) CCSID 277 DEFAULT NULL , " & _
         vbTab & "BFSTATUS VARCHAR(2) CCSID 277 DEFAULT NULL , " & _
         vbTab & "BFBETMET VARCHAR(2) CCSID 277 DEFAULT NULL ,   " & _
          " BFAVDTXT VARCHAR(67) CCSID 277 DEFAULT NULL)  " & _
         " "

        Dim sqllabel1 As String = "LABEL ON TABLE " & SystemSettings.Sql_Write_Lib & ".BILFAKTINF " & _
        vbTab & "IS 'Ekstra info for bilfaktura' "


        Dim sqllabel2 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".BILFAKTINF ( BFONR TEXT IS 'Bilordrenr' , " & _
        vbTab & "BFFNR TEXT IS 'Bilfakturanr' , " & _
        vbTab & "BFSTATUS TEXT IS 'Statuskode' , " & _
        vbTab & "BFBETMET TEXT IS 'Betalingsmetode' , BFAVDTXT TEXT IS 'Avdelingtekst' ) "

        Using cnn As New iDB2Command
            cnn.Connection = server.Connection

            cnn.CommandText = sqlcreate
            Dim ok As Boolean = False
            Dim ok1 As Boolean = False
            Try
                cnn.ExecuteNonQuery()
                ok = True
            Catch ex As Exception
                ok = False
            End Try

            If ok Then
                Try
                    cnn.CommandText = sqllabel1
                    cnn.ExecuteNonQuery()
                    ok1 = True
                Catch ex As Exception
                    ok1 = False
                End Try
            End If

            If ok1 Then
                Try
                    cnn.CommandText = sqllabel2
                    cnn.ExecuteNonQuery()
                Catch ex As Exception

                End Try

            End If
        End Using
    End Sub
    ''' <summary>
    ''' Creates OMREGAVG with every numeric column NOT NULL and no defaults, so each insert must
    ''' supply all five numbers. It then tries to insert the default rows when the create succeeded.
    ''' </summary>
    Public Shared Sub LagOmregAvgTabell(ByVal server As RentaTec.Iseries.Server)
        Dim sqlcreate As String = "CREATE TABLE " & SystemSettings.Sql_Write_Lib & ".OMREGAVG ( " & _
         "OMRKLASSE VARCHAR(20) CCSID 277 DEFAULT NULL , " & _
         "OMRVERDI1 INTEGER NOT NULL , " & _
         "OMRVERDI2 INTEGER NOT NULL , " & _
         "OMRAAR1 INTEGER NOT NULL , " & _
         "OMRAAR2 INTEGER NOT NULL , " & _
         "OMRKR INTEGER NOT NULL )   "

        Dim sqllabel1 As String = "LABEL ON TABLE " & SystemSettings.Sql_Write_Lib & ".OMREGAVG IS 'Omregavgift'"


        Dim sqllabel2 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".OMREGAVG ( OMRKLASSE TEXT IS 'Klasse' , " & _
         vbTab & "OMRVERDI1 TEXT IS 'Verdi1' , " & _
         vbTab & "OMRVERDI2 TEXT IS 'Verdi2' , " & _
         vbTab & "OMRAAR1 TEXT IS 'Aar1' , " & _
         vbTab & "OMRAAR2 TEXT IS 'Aar2' , " & _
         vbTab & "OMRKR TEXT IS 'Kroner' ) "

        Using cnn As New iDB2Command
            cnn.Connection = server.Connection

            cnn.CommandText = sqlcreate
            Dim ok As Boolean = False
            Dim ok1 As Boolean = False
            Try
                cnn.ExecuteNonQuery()
                ok = True
            Catch ex As Exception
                ok = False
            End Try

            If ok Then
                Try
                    cnn.CommandText = sqllabel1
                    cnn.ExecuteNonQuery()
                    ok1 = True
                Catch ex As Exception
                    ok1 = False
                End Try
            End If

            If ok1 Then
                Try
                    cnn.CommandText = sqllabel2
                    cnn.ExecuteNonQuery()
                Catch ex As Exception

                End Try

            End If
            ' This runs only when the create succeeded, and every error is swallowed. An existing
            ' OMREGAVG table keeps its rows, because the table has no key to reject duplicates.
            If ok Then
                Try
                    SettInnDefaultOmregAvg(server)
                Catch ex As Exception

                End Try
            End If
        End Using

    End Sub
    ''' <summary>
    ''' Creates FOLINJER and runs three label steps instead of two, each gated on the one before.
    ''' Unlike the other identity columns in this class, OLID is declared with CYCLE. After the
    ''' largest BIGINT value the numbers therefore start over instead of the insert failing, and
    ''' OLID values could repeat after such a wrap.
    ''' </summary>
    Public Shared Sub LagFolinjerTabell(ByVal server As RentaTec.Iseries.Server)
        Dim sqlcreate As String = "CREATE TABLE " & SystemSettings.Sql_Write_Lib & ".FOLINJER ( " & _
        vbTab & "OLID BIGINT GENERATED ALWAYS AS IDENTITY ( " & _
        vbTab & "START WITH 1 INCREMENT BY 1 " & _
        vbTab & "NO MINVALUE NO MAXVALUE " & _
        vbTab & "CYCLE NO ORDER " & _
        vbTab & "CACHE 20 ) , " & _
        vbTab & "OLTYPE CHAR(2) CCSID 277 DEFAULT NULL , " & _
        vbTab & "OLOTYPE VARCHAR(2) CCSID 277 DEFAULT NULL , " & _
        vbTab & "OLTXT VARCHAR(67) CCSID 277 DEFAULT NULL , " &
        vbTab & "OLBELOP DECIMAL(11, 2) DEFAULT NULL , " & _
        vbTab & "OLANTALL DECIMAL(9, 2) DEFAULT NULL )   "

        Dim sqllabel1 As String = "LABEL ON TABLE " & SystemSettings.Sql_Write_Lib & ".FOLINJER " & _
        vbTab & "IS 'Faste ordrelinjer' "


        ' Without the TEXT keyword, LABEL ON COLUMN sets the column headings of OLTYPE and
        ' OLOTYPE. sqllabel3 then sets the text descriptions, so both kinds of label get applied.
        Dim sqllabel2 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".FOLINJER ( OLTYPE IS 'T eller B            ' , " & _
        vbTab & "OLOTYPE IS 'B,V eller blank      ' ) "
        Dim sqllabel3 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".FOLINJER ( OLTYPE TEXT IS 'Linjetype' , " & _
        vbTab & "OLOTYPE TEXT IS 'Ordretype' , " & _
        vbTab & "OLTXT TEXT IS 'Tekst' , " & _
        vbTab & "OLBELOP TEXT IS 'Beløp' , " & _
        vbTab & "OLANTALL TEXT IS 'Antall' ) "

        Using cnn As New iDB2Command
            cnn.Connection = server.Connection

            cnn.CommandText = sqlcreate
            Dim ok As Boolean = False
            Dim ok1 As Boolean = False
            Dim ok2 As Boolean = False
            Try
                cnn.ExecuteNonQuery()
                ok = True
            Catch ex As Exception
                ok = False
            End Try

            If ok Then
                Try
                    cnn.CommandText = sqllabel1
                    cnn.ExecuteNonQuery()
                    ok1 = True
                Catch ex As Exception
                    ok1 = False
                End Try
            End If

            If ok1 Then
                Try
                    cnn.CommandText = sqllabel2
                    cnn.ExecuteNonQuery()
                    ok2 = True
                Catch ex As Exception

                End Try

            End If

            ' ok2 is set only when sqllabel2 succeeds, so a failed heading step also skips the
            ' text descriptions.
            If ok2 Then
                Try
                    cnn.CommandText = sqllabel3
                    cnn.ExecuteNonQuery()
                Catch ex As Exception

                End Try

            End If

        End Using
    End Sub
    ''' <summary>
    ''' Creates SMSTEKSTER with an INTEGER identity, a text column of up to 804 characters and two
    ''' BIGINT columns. SMSTRANK is NOT NULL with no default, so every insert must supply it, while
    ''' SMSTSBD falls back to 0 when it is left out.
    ''' </summary>
    Public Shared Sub LagSMSTeksterTabell(ByVal server As RentaTec.Iseries.Server)
        Dim sqlcreate As String = "CREATE TABLE " & SystemSettings.Sql_Write_Lib & ".SMSTEKSTER ( " & _
        "SMSTID INTEGER GENERATED ALWAYS AS IDENTITY ( START WITH 1 INCREMENT BY 1 NO MINVALUE NO MAXVALUE NO CYCLE NO ORDER CACHE 20 ) ," & _
        "SMSTTXT VARCHAR(804) CCSID 277 DEFAULT NULL , " & _
            "SMSTRANK BIGINT NOT NULL , " & _
            "SMSTSBD BIGINT DEFAULT 0 )   "

        Dim sqllabel1 As String = "LABEL ON TABLE " & SystemSettings.Sql_Write_Lib & ".SMSTEKSTER " & _
        "IS 'Faste tekster SMS' "

        Dim sqllabel2 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".SMSTEKSTER ( " & _
        "SMSTID TEXT IS 'ID' , " & _
        "SMSTTXT TEXT IS 'TEKST' , " & _
        "SMSTRANK TEXT IS 'ANT BRUKT' , " & _
        "SMSTSBD TEXT IS 'SIST BRUKT TIMESTAMP' )"

        Using cnn As New iDB2Command
            cnn.Connection = server.Connection

            cnn.CommandText = sqlcreate
            Dim ok As Boolean = False
            Dim ok1 As Boolean = False

            Try
                cnn.ExecuteNonQuery()
                ok = True
            Catch ex As Exception
                ok = False
            End Try

            If ok Then
                Try
                    cnn.CommandText = sqllabel1
                    cnn.ExecuteNonQuery()
                    ok1 = True
                Catch ex As Exception
                    ok1 = False
                End Try
            End If

            If ok1 Then
                Try
                    cnn.CommandText = sqllabel2
                    cnn.ExecuteNonQuery()
                Catch ex As Exception

                End Try

            End If

        End Using
    End Sub
    ''' <summary>
    ''' Creates BILHKPK with two short nullable text columns and no key, so nothing stops duplicate
    ''' codes. The labels are applied only after a successful create.
    ''' </summary>
    Public Shared Sub LagHkPkTabell(ByVal server As RentaTec.Iseries.Server)
        Dim sqlcreate As String = "CREATE TABLE " & SystemSettings.Sql_Write_Lib & ".BILHKPK ( " & _
        vbTab & "PKHKKODE VARCHAR(2) CCSID 277 DEFAULT NULL , " & _
            vbTab & "PKSNUFT VARCHAR(1) CCSID 277 DEFAULT NULL )   "

        Dim sqllabel1 As String = "LABEL ON TABLE " & SystemSettings.Sql_Write_Lib & ".BILHKPK " & _
        vbTab & "IS 'Historikk-koder brukt til påkostberegning'  "


        Dim sqllabel2 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".BILHKPK ( PKHKKODE TEXT IS 'Historikk-kode' , " & _
        vbTab & "PKSNUFT TEXT IS 'Snu fortegn. J/N' ) "

        Using cnn As New iDB2Command
            cnn.Connection = server.Connection

            cnn.CommandText = sqlcreate
            Dim ok As Boolean = False
            Dim ok1 As Boolean = False

            Try
                cnn.ExecuteNonQuery()
                ok = True
            Catch ex As Exception
                ok = False
            End Try

            If ok Then
                Try
                    cnn.CommandText = sqllabel1
                    cnn.ExecuteNonQuery()
                    ok1 = True
                Catch ex As Exception
                    ok1 = False
                End Try
            End If

            If ok1 Then
                Try
                    cnn.CommandText = sqllabel2
                    cnn.ExecuteNonQuery()
                Catch ex As Exception

                End Try

            End If

        End Using
    End Sub
    ''' <summary>
    ''' Creates BILHKNAVN, a table of code and name pairs with no key or uniqueness rule, then
    ''' labels it with the usual gated steps.
    ''' </summary>
    Public Shared Sub LagHkTabell(ByVal server As RentaTec.Iseries.Server)
        Dim sqlcreate As String = "CREATE TABLE " & SystemSettings.Sql_Write_Lib & ".BILHKNAVN ( " & _
        vbTab & "HKKODE VARCHAR(2) CCSID 277 DEFAULT NULL , " & _
         vbTab & "HKNAVN VARCHAR(67) CCSID 277 DEFAULT NULL )   "

        Dim sqllabel1 As String = "LABEL ON TABLE " & SystemSettings.Sql_Write_Lib & ".BILHKNAVN " & _
        vbTab & "IS 'Egendefinerte navn på historikk-koder'"

        Dim sqllabel2 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".BILHKNAVN ( HKKODE TEXT IS 'Kode' , " & _
        vbTab & "HKNAVN TEXT IS 'Navn' ) "

        Using cnn As New iDB2Command
            cnn.Connection = server.Connection

            cnn.CommandText = sqlcreate
            Dim ok As Boolean = False
            Dim ok1 As Boolean = False

            Try
                cnn.ExecuteNonQuery()
                ok = True
            Catch ex As Exception
                ok = False
            End Try

            If ok Then
                Try
                    cnn.CommandText = sqllabel1
                    cnn.ExecuteNonQuery()
                    ok1 = True
                Catch ex As Exception
                    ok1 = False
                End Try
            End If

            If ok1 Then
                Try
                    cnn.CommandText = sqllabel2
                    cnn.ExecuteNonQuery()
                Catch ex As Exception

                End Try

            End If

        End Using
    End Sub
    ''' <summary>
    ''' Creates IMG with a CHAR(10) name, which DB2 pads with blanks to ten characters, and a BLOB
    ''' limited to 5242880 bytes. That limit is 5 × 1024 × 1024, so an image larger than 5 MiB
    ''' cannot be stored in one row.
    ''' </summary>
    Public Shared Sub LagImgTabell(ByVal server As RentaTec.Iseries.Server)
        Dim sqlcreate As String = "CREATE TABLE " & SystemSettings.Sql_Write_Lib & ".IMG ( " & _
        "IMGNAVN CHAR(10) CCSID 277 DEFAULT NULL , " & _
         "IMGBIN BLOB(5242880) DEFAULT NULL )   "

        Dim sqllabel1 As String = "LABEL ON TABLE " & SystemSettings.Sql_Write_Lib & ".IMG IS 'Bilde-filer'"
        Dim sqllabel2 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".IMG ( IMGNAVN TEXT IS 'IMGNAVN' , " & _
        "IMGBIN TEXT IS 'IMGBIN' )"

        Using cnn As New iDB2Command
            cnn.Connection = server.Connection

            cnn.CommandText = sqlcreate
            Dim ok As Boolean = False
            Dim ok1 As Boolean = False

            Try
                cnn.ExecuteNonQuery()
                ok = True
            Catch ex As Exception
                ok = False
            End Try

            If ok Then
                Try
                    cnn.CommandText = sqllabel1
                    cnn.ExecuteNonQuery()
                    ok1 = True
                Catch ex As Exception
                    ok1 = False
                End Try
            End If

            If ok1 Then
                Try
                    cnn.CommandText = sqllabel2
                    cnn.ExecuteNonQuery()
                Catch ex As Exception

                End Try

            End If

        End Using
    End Sub
    ''' <summary>
    ''' Creates INTERNKNR with a BIGINT identity, which inserts must leave out, and a VARCHAR(10)
    ''' customer number. Nothing enforces unique numbers.
    ''' </summary>
    Public Shared Sub LagInternknrTabell(ByVal server As RentaTec.Iseries.Server)
        Dim sqlcreate As String = "CREATE TABLE " & SystemSettings.Sql_Write_Lib & ".INTERNKNR ( " & _
         "INTKNDID BIGINT GENERATED ALWAYS AS IDENTITY ( START WITH 1 INCREMENT BY 1 NO MINVALUE NO MAXVALUE NO CYCLE NO ORDER CACHE 20 ) , INTKNDNR VARCHAR(10) CCSID 277 DEFAULT NULL )   "

        Dim sqllabel1 As String = "LABEL ON TABLE " & SystemSettings.Sql_Write_Lib & ".INTERNKNR " & _
        "IS 'Interne kundenr' "

        Dim sqllabel2 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".INTERNKNR ( INTKNDID TEXT IS 'ID FELT' , " & _
        vbTab & "INTKNDNR TEXT IS 'KUNDENUMMER' ) "

        Using cnn As New iDB2Command
            cnn.Connection = server.Connection

            cnn.CommandText = sqlcreate
            Dim ok As Boolean = False
            Dim ok1 As Boolean = False

            Try
                cnn.ExecuteNonQuery()
                ok = True
            Catch ex As Exception
                ok = False
            End Try

            If ok Then
                Try
                    cnn.CommandText = sqllabel1
                    cnn.ExecuteNonQuery()
                    ok1 = True
                Catch ex As Exception
                    ok1 = False
                End Try
            End If

            If ok1 Then
                Try
                    cnn.CommandText = sqllabel2
                    cnn.ExecuteNonQuery()
                Catch ex As Exception

                End Try

            End If

        End Using
    End Sub

    ''' <summary>
    ''' Creates BFAKTTXT with an identity, a two-character code and text of up to 250 characters.
    ''' Codes are not unique, so several texts can share one code.
    ''' </summary>
    Public Shared Sub LagBfaktxtTabell(ByVal server As RentaTec.Iseries.Server)
        Dim sqlcreate As String = "CREATE TABLE " & SystemSettings.Sql_Write_Lib & ".BFAKTTXT ( " & _
         "BFTXTID BIGINT GENERATED ALWAYS AS IDENTITY ( START WITH 1 INCREMENT BY 1 NO MINVALUE NO MAXVALUE NO CYCLE NO ORDER CACHE 20 ) , BFTXTKOD VARCHAR(2) CCSID 277 DEFAULT NULL , BFTXTTXT VARCHAR(250) CCSID 277 DEFAULT NULL )   "

        Dim sqllabel1 As String = "LABEL ON TABLE " & SystemSettings.Sql_Write_Lib & ".BFAKTTXT " & _
        "IS 'TEKSTER BILFAKTURA' "

        Dim sqllabel2 As String = "LABEL ON COLUMN " & SystemSettings.Sql_Write_Lib & ".BFAKTTXT ( " & _
        "BFTXTID TEXT IS 'ID' , " & _
        "BFTXTKOD TEXT IS 'KODE' , " & _
        "BFTXTTXT TEXT IS 'TEKST' )"

        Using cnn As New iDB2Command
            cnn.Connection = server.Connection

            cnn.CommandText = sqlcreate
            Dim ok As Boolean = False
            Dim ok1 As Boolean = False

            Try
                cnn.ExecuteNonQuery()
                ok = True
            Catch ex As Exception
                ok = False
            End Try

            If ok Then
                Try
                    cnn.CommandText = sqllabel1
                    cnn.ExecuteNonQuery()
                    ok1 = True
                Catch ex As Exception
                    ok1 = False
                End Try
            End If

            If ok1 Then
                Try
                    cnn.CommandText = sqllabel2
                    cnn.ExecuteNonQuery()
                Catch ex As Exception

                End Try

            End If

        End Using
    End Sub
    ''' <summary>
    ''' Describes one column for CreateSqlTable. Both fields are pasted into the SQL text unchanged,
    ''' so DataType holds the full type clause, for example "VARCHAR(20) DEFAULT NULL".
    ''' </summary>
    Public Class SqlColumn
        Public Name As String = ""
        Public DataType As String = ""
    End Class
    ''' <summary>
    ''' Builds and runs a CREATE TABLE from the given columns in array order, with no labels and no
    ''' error handling. A failure such as an existing table therefore throws to the caller, unlike
    ''' in the Lag* methods. Example: columns A INTEGER and B CHAR(2) for table T give "Create
    ''' Table" plus the Sql_Write_Lib library, ".T (A INTEGER,B CHAR(2))".
    ''' </summary>
    Public Shared Sub CreateSqlTable(ByVal server As RentaTec.Iseries.Server, ByVal tablename As String, ByVal cols() As SqlColumn)

        Using com As New iDB2Command
            com.Connection = server.Connection

            com.CommandText = "Create Table " & SystemSettings.Sql_Write_Lib & "." & tablename & " ("
            Dim teller As Integer = 0
            For Each col As SqlColumn In cols
                ' teller puts a comma before every column except the first. An empty array leaves
                ' "()", which the database rejects, and a Nothing array throws before any SQL is
                ' sent.
                If teller > 0 Then com.CommandText = com.CommandText & ","
                com.CommandText = com.CommandText & col.Name & " " & col.DataType
                teller += 1
            Next
            com.CommandText = com.CommandText & ")"
            com.ExecuteNonQuery()


        End Using
    End Sub

End Class
End Namespace
