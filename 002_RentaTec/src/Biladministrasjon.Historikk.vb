' Reads and changes a car's stock and invoice records on the IBM i database, keyed by registration
' number. EndreStatus and the price updates write through a stored procedure and the BLAG table,
' HentLagerPerioder lists that car's BLAG rows, and six readers build FakturaListInfo lists from
' one stored procedure. Every method runs its command on server.Connection, which must already be
' open because none of them opens it. The invoice readers all call dtp048r with code 01 and map
' the same column positions; they differ only in which rows they keep, by invoice type VI or VE,
' by stock sequence or by date. Stock sequence values recur throughout: EndreStatus hands back new
' ones, HentLagerPerioder lists them, and the price updates and the FraSekvens readers select by
' one.
Imports System.Data
Imports IBM.Data.DB2.iSeries
Imports System.Data.OleDb
Imports RentaTec.Iseries
Imports System.Net.Mail
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Drawing.Imaging
Imports Newtonsoft.Json

Partial Public Class Biladministrasjon
    Partial Public Class Bil

        ''' <summary>
        ''' Changes a car's status through the dbp206R procedure and returns the procedure's return
        ''' code, trimmed. The new stock and sold sequences come back through the ByRef arguments.
        ''' Although it is an instance member, it reads only its parameters, so the Bil instance it
        ''' is called on has no effect on the result.
        ''' </summary>
        Public Function EndreStatus(ByVal modus As String, ByVal regnr As String, ByVal nystatus As String, _
                               ByVal server As Server, ByRef nylagersekvens As String, ByRef nysolgtsekvens As String) As String

            ' Stays empty only if the code after it never runs; after a successful call it holds
            ' whatever the procedure left in the returkode parameter.
            Dim ReturKode As String = ""
            Using Comm As New iDB2Command
                Comm.Connection = server.Connection
                Comm.CommandText = "call ixneRa.dbp206R(?,?,?,?,?)"
                ' All five parameters are InputOutput, so the procedure can read each value sent
                ' and overwrite it. Their values are matched to the ? markers by the order they
                ' are added below, not by name, so the Add calls must keep that order.
                Dim regnrParameter As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                regnrParameter.Direction = ParameterDirection.InputOutput
                regnrParameter.Value = regnr
                Dim nystatusParameter As New iDB2Parameter("bilstatus", iDB2DbType.iDB2VarChar)
                nystatusParameter.Direction = ParameterDirection.InputOutput
                nystatusParameter.Value = nystatus
                Dim nylagersekvensParameter As New iDB2Parameter("nylagersekvens", iDB2DbType.iDB2VarChar)
                nylagersekvensParameter.Direction = ParameterDirection.InputOutput
                ' Both sequence parameters start empty; the values the procedure writes into them
                ' are what the caller receives.
                nylagersekvensParameter.Value = ""
                Dim nysolgtsekvensParameter As New iDB2Parameter("nysolgtsekvens", iDB2DbType.iDB2VarChar)
                nysolgtsekvensParameter.Direction = ParameterDirection.InputOutput
                nysolgtsekvensParameter.Value = ""
                Dim returkodeParameter As New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                returkodeParameter.Direction = ParameterDirection.InputOutput
                ' The return-code parameter also carries the request. For any modus other than
                ' "ny" or "endre", no value is assigned and the procedure receives an unset
                ' parameter.
                If modus = "ny" Then returkodeParameter.Value = "21" 'Ny bil på lageret
                If modus = "endre" Then returkodeParameter.Value = "29" ' Bil fra lager til annen status, evt reversering av dette
                Comm.Parameters.Add(regnrParameter)
                Comm.Parameters.Add(nystatusParameter)
                Comm.Parameters.Add(nylagersekvensParameter)
                Comm.Parameters.Add(nysolgtsekvensParameter)
                Comm.Parameters.Add(returkodeParameter)
                Comm.ExecuteNonQuery()
                ' A null output value becomes an empty string through ToString, so an empty return
                ' code here means the procedure wrote nothing into that parameter.
                ReturKode = returkodeParameter.Value.ToString.Trim
                nylagersekvens = nylagersekvensParameter.Value.ToString.Trim
                nysolgtsekvens = nysolgtsekvensParameter.Value.ToString.Trim
            End Using
            Return ReturKode
        End Function

        ''' <summary>
        ''' Writes a new purchase price into column linpfb of the one BLAG row that matches both the
        ''' car's stock sequence and its registration number. If no row matches, the update changes
        ''' nothing and raises no error.
        ''' </summary>
        Public Shared Sub OppdaterBilInnpris(ByVal bil As RentaTec.Bilsalg.LagerBil, ByVal nyinnpris As String, ByVal server As Server)
            ' Only the table name is concatenated into the SQL, from SystemSettings.LibPath, the
            ' literal .BLAG and a double-quote character. All row values travel as parameters. The
            ' same expression appears in the two methods below, so they must change together.
            Dim Tabell As String = RentaTec.SystemSettings.LibPath + ".BLAG" + Chr(34)
            Using Comm As New iDB2Command
                ' A negative price is stored as its absolute value: for example, -1500 becomes
                ' 1500. CDec uses the current culture and throws on non-numeric text before any
                ' SQL is sent.
                If CDec(nyinnpris) < 0 Then nyinnpris = nyinnpris.Replace("-", "")
                Comm.Connection = server.Connection
                Comm.CommandText = "update " + Tabell + " set linpfb=? where lseqfb=? and lregfb=?"
                Dim prisParameter As New iDB2Parameter("innpris", iDB2DbType.iDB2Decimal)
                ' Commas become points so the invariant parse treats them as the decimal mark:
                ' 1500,50 becomes 1500.50. Text that has both a point and a comma, such as
                ' 1.500,50, becomes 1.500.50 and fails with a FormatException.
                prisParameter.Value = Decimal.Parse(nyinnpris.Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture)
                Dim sekvensParameter As New iDB2Parameter("lagersekvens", iDB2DbType.iDB2Decimal)
                ' The stock sequence is stored as text on the car and must parse as a number; a
                ' blank value throws here, before the update runs.
                sekvensParameter.Value = Decimal.Parse(bil.Lageropplysninger.Lagersekvens, NumberStyles.Number, CultureInfo.InvariantCulture)
                Dim regnrParameter As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                regnrParameter.Value = bil.Regnr
                Comm.Parameters.Add(prisParameter)
                Comm.Parameters.Add(sekvensParameter)
                Comm.Parameters.Add(regnrParameter)
                Comm.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Writes a new sales price into column lfprfb of the BLAG row that matches the car's stock
        ''' sequence and registration number. It follows the same steps as OppdaterBilInnpris,
        ''' except that it strips no minus sign, so a negative price is written as it is.
        ''' </summary>
        Public Shared Sub OppdaterBilSalgspris(ByVal bil As RentaTec.Bilsalg.LagerBil, ByVal nysalgspris As String, ByVal server As Server)
            Dim Tabell As String = RentaTec.SystemSettings.LibPath + ".BLAG" + Chr(34)
            Using Comm As New iDB2Command
                Comm.Connection = server.Connection
                Comm.CommandText = "update " + Tabell + " set lfprfb=? where lseqfb=? and lregfb=?"
                Dim prisParameter As New iDB2Parameter("salgspris", iDB2DbType.iDB2Decimal)
                ' Same comma-to-point conversion as the purchase price: 99900,00 parses to
                ' 99900.00.
                prisParameter.Value = Decimal.Parse(nysalgspris.Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture)
                Dim sekvensParameter As New iDB2Parameter("lagersekvens", iDB2DbType.iDB2Decimal)
                sekvensParameter.Value = Decimal.Parse(bil.Lageropplysninger.Lagersekvens, NumberStyles.Number, CultureInfo.InvariantCulture)
                Dim regnrParameter As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                regnrParameter.Value = bil.Regnr
                Comm.Parameters.Add(prisParameter)
                Comm.Parameters.Add(sekvensParameter)
                Comm.Parameters.Add(regnrParameter)
                Comm.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Lists the car's BLAG rows as LagerPeriode objects, highest sequence first. The display
        ''' date comes from lidtfb, or from lflifb when lidtfb is not eight characters long.
        ''' </summary>
        Public Shared Function HentLagerPerioder(ByVal regnr As String, ByVal server As Server) As List(Of LagerPeriode)
            Dim tabell As String = RentaTec.SystemSettings.LibPath + ".BLAG" + Chr(34)
            Dim lagerPerioder As New List(Of LagerPeriode)
            Using comm As New iDB2Command
                ' The descending sort puts the highest sequence number at index 0 of the returned
                ' list.
                Dim cmd As String = "select lregfb,lseqfb,lidtfb,lflifb from " + tabell + " where lregfb=? order by lseqfb desc"
                comm.CommandText = cmd
                comm.Connection = server.Connection
                Dim regnrParameter As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                regnrParameter.Value = regnr
                comm.Parameters.Add(regnrParameter)
                Dim reader As iDB2DataReader = comm.ExecuteReader
                Do While reader.Read
                    Dim nyLagerPeriode As LagerPeriode = New LagerPeriode
                    nyLagerPeriode.Nr = reader("lseqfb").ToString.Trim
                    nyLagerPeriode.Lagerdato = reader("lidtfb").ToString.Trim
                    ' An eight-character value is read as YYYYMMDD and rewritten as DD.MM.YYYY.
                    ' Only the length is checked, so any eight-character text is split the same
                    ' way.
                    If nyLagerPeriode.Lagerdato.Length = 8 Then
                        Dim aar As String = nyLagerPeriode.Lagerdato.Substring(0, 4)
                        Dim maaned As String = nyLagerPeriode.Lagerdato.Substring(4, 2)
                        Dim dag As String = nyLagerPeriode.Lagerdato.Substring(6, 2)
                        nyLagerPeriode.Lagerdato = dag + "." + maaned + "." + aar
                    Else
                        ' Fallback column. If it is not eight characters long either, its trimmed
                        ' raw text is kept unchanged as Lagerdato, which may be empty.
                        nyLagerPeriode.Lagerdato = reader("lflifb").ToString.Trim
                        If nyLagerPeriode.Lagerdato.Length = 8 Then
                            Dim aar As String = nyLagerPeriode.Lagerdato.Substring(0, 4)
                            Dim maaned As String = nyLagerPeriode.Lagerdato.Substring(4, 2)
                            Dim dag As String = nyLagerPeriode.Lagerdato.Substring(6, 2)
                            nyLagerPeriode.Lagerdato = dag + "." + maaned + "." + aar
                        End If
                    End If
                    lagerPerioder.Add(nyLagerPeriode)
                Loop
                ' The reader is not inside a Using block, so it is closed here, before the command
                ' is disposed.
                reader.Close()
                reader = Nothing
            End Using
            Return lagerPerioder
        End Function

        ''' <summary>
        ''' Returns every invoice row from dtp048r whose stock sequence equals frasekvens, of any
        ''' invoice type. Each row is mapped into a FakturaListInfo, including the payer's customer
        ''' number.
        ''' </summary>
        Public Shared Function HentBilhistorikkFraSekvens(ByVal regnr As String, ByVal frasekvens As String, ByVal server As Server) As List(Of FakturaListInfo)
            Dim fakturaer As List(Of Bil.FakturaListInfo) = New List(Of Bil.FakturaListInfo)
            Using comm As iDB2Command = New iDB2Command
                ' The procedure is given the registration number and code 01, and the rows it
                ' returns are read as a result set. The positional column indexes used below (0
                ' type, 1 date, 2 number, 3 amount, 5 and 6 seller, 7 sequence, 9 payer) must
                ' match its output.
                comm.CommandText = "call ixneRa.dtp048r(?,?)"
                comm.Connection = server.Connection
                Dim regnrParameter As iDB2Parameter = New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                regnrParameter.Direction = ParameterDirection.InputOutput
                regnrParameter.Value = regnr
                Dim returkodeParameter As iDB2Parameter = New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                returkodeParameter.Direction = ParameterDirection.InputOutput
                returkodeParameter.Value = "01" ' Hente info om bilen
                comm.Parameters.Add(regnrParameter)
                comm.Parameters.Add(returkodeParameter)
                ' With no matching rows, the method returns an empty list rather than Nothing.
                Dim reader As iDB2DataReader = comm.ExecuteReader
                Dim total As Decimal = 0
                Do While reader.Read
                    Dim fakturatype As String = reader.Item(0).ToString.Trim
                    Dim fakturadato As Date = CDate(reader.Item(1))
                    Dim lagersekvens As String = reader.Item(7).ToString.Trim
                    ' Compared as integers, so "01" and "1" match. Rows with a blank sequence are
                    ' skipped.
                    If lagersekvens <> "" AndAlso CInt(frasekvens) = CInt(lagersekvens) Then
                        Dim fakturalistinfo As Bil.FakturaListInfo = New Bil.FakturaListInfo
                        Dim belop As String = reader.Item(3).ToString.Trim
                        ' Points are stripped from the amount text, so 12.500 becomes 12500. A
                        ' blank amount becomes 0. The amount stays a string.
                        belop = belop.Replace(".", "")
                        If belop = "" Then belop = "0"
                        fakturalistinfo.Belop = belop
                        fakturalistinfo.Dato = reader.Item(1).ToString.Trim
                        fakturalistinfo.Fakturanr = reader.Item(2).ToString.Trim
                        fakturalistinfo.Lagersekvens = lagersekvens
                        ' The seller text is the two columns joined by one space. If both are
                        ' blank, the result is a single space.
                        fakturalistinfo.Selger = reader.Item(5).ToString.Trim + " " + reader.Item(6).ToString.Trim
                        fakturalistinfo.Fakturatype = fakturatype
                        fakturalistinfo.BetalerKundenr = reader.Item(9).ToString.Trim
                        fakturaer.Add(fakturalistinfo)
                    End If
                Loop
                reader.Close()
                reader = Nothing
            End Using
            Return fakturaer
        End Function

        ''' <summary>
        ''' Like HentBilhistorikkFraSekvens, but keeps only rows of type VI or VE for the given
        ''' stock sequence.
        ''' </summary>
        Public Shared Function HentFakturaerFraSekvens(ByVal regnr As String, ByVal frasekvens As String, ByVal server As Server) As List(Of FakturaListInfo)
            Dim fakturaer As List(Of Bil.FakturaListInfo) = New List(Of Bil.FakturaListInfo)
            Using comm As iDB2Command = New iDB2Command
                comm.CommandText = "call ixneRa.dtp048r(?,?)"
                comm.Connection = server.Connection
                Dim regnrParameter As iDB2Parameter = New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                regnrParameter.Direction = ParameterDirection.InputOutput
                regnrParameter.Value = regnr
                Dim returkodeParameter As iDB2Parameter = New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                returkodeParameter.Direction = ParameterDirection.InputOutput
                returkodeParameter.Value = "01" ' Hente info om bilen
                comm.Parameters.Add(regnrParameter)
                comm.Parameters.Add(returkodeParameter)
                Dim reader As iDB2DataReader = comm.ExecuteReader
                Dim total As Decimal = 0
                Do While reader.Read
                    Dim fakturatype As String = reader.Item(0).ToString.Trim
                    Dim fakturadato As Date = CDate(reader.Item(1))
                    Dim lagersekvens As String = reader.Item(7).ToString.Trim
                    ' The type test comes first. CInt(frasekvens) is reached only for VI or VE
                    ' rows with a non-blank sequence, and it throws if frasekvens is not numeric.
                    If (fakturatype = "VI" Or fakturatype = "VE") AndAlso lagersekvens <> "" AndAlso CInt(frasekvens) = CInt(lagersekvens) Then
                        Dim fakturalistinfo As Bil.FakturaListInfo = New Bil.FakturaListInfo
                        Dim belop As String = reader.Item(3).ToString.Trim
                        belop = belop.Replace(".", "")
                        If belop = "" Then belop = "0"
                        fakturalistinfo.Belop = belop
                        fakturalistinfo.Dato = reader.Item(1).ToString.Trim
                        fakturalistinfo.Fakturanr = reader.Item(2).ToString.Trim
                        fakturalistinfo.Lagersekvens = lagersekvens
                        fakturalistinfo.Selger = reader.Item(5).ToString.Trim + " " + reader.Item(6).ToString.Trim
                        fakturalistinfo.Fakturatype = fakturatype
                        fakturalistinfo.BetalerKundenr = reader.Item(9).ToString.Trim
                        fakturaer.Add(fakturalistinfo)
                    End If
                Loop
                reader.Close()
                reader = Nothing
            End Using
            Return fakturaer
        End Function

        ''' <summary>
        ''' Returns every VI and VE invoice for the car, whatever its stock sequence or date.
        ''' BetalerKundenr is never assigned here, so callers get that property's default value.
        ''' </summary>
        Public Shared Function HentVerkstedfakturaer(ByVal regnr As String, ByVal server As Server) As List(Of FakturaListInfo)
            Dim fakturaer As List(Of Bil.FakturaListInfo) = New List(Of Bil.FakturaListInfo)
            Using comm As iDB2Command = New iDB2Command
                comm.CommandText = "call ixneRa.dtp048r(?,?)"
                comm.Connection = server.Connection
                Dim regnrParameter As iDB2Parameter = New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                regnrParameter.Direction = ParameterDirection.InputOutput
                regnrParameter.Value = regnr
                Dim returkodeParameter As iDB2Parameter = New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                returkodeParameter.Direction = ParameterDirection.InputOutput
                returkodeParameter.Value = "01" ' Hente info om bilen
                comm.Parameters.Add(regnrParameter)
                comm.Parameters.Add(returkodeParameter)
                Dim reader As iDB2DataReader = comm.ExecuteReader
                Dim total As Decimal = 0
                Do While reader.Read
                    Dim fakturatype As String = reader.Item(0).ToString.Trim
                    If (fakturatype = "VI" Or fakturatype = "VE") Then
                        Dim fakturalistinfo As Bil.FakturaListInfo = New Bil.FakturaListInfo
                        Dim belop As String = reader.Item(3).ToString.Trim
                        belop = belop.Replace(".", "")
                        If belop = "" Then belop = "0"
                        ' The sequence is copied as it is and may be blank, because no row is
                        ' filtered on it here.
                        Dim sekvens As String = reader.Item(7).ToString.Trim
                        fakturalistinfo.Belop = belop
                        fakturalistinfo.Dato = reader.Item(1).ToString.Trim
                        fakturalistinfo.Fakturanr = reader.Item(2).ToString.Trim
                        fakturalistinfo.Lagersekvens = sekvens
                        fakturalistinfo.Selger = reader.Item(5).ToString.Trim + " " + reader.Item(6).ToString.Trim
                        fakturalistinfo.Fakturatype = fakturatype
                        fakturaer.Add(fakturalistinfo)
                    End If
                Loop
                reader.Close()
                reader = Nothing
            End Using
            Return fakturaer
        End Function

        ''' <summary>
        ''' Returns only VI invoices for the car. It assigns neither Fakturatype nor BetalerKundenr,
        ''' so the objects carry just amount, date, number, sequence and seller.
        ''' </summary>
        Public Shared Function HentInternFakturaer(ByVal regnr As String, ByVal server As Server) As List(Of FakturaListInfo)
            Dim fakturaer As List(Of Bil.FakturaListInfo) = New List(Of Bil.FakturaListInfo)
            Using comm As iDB2Command = New iDB2Command
                comm.CommandText = "call ixneRa.dtp048r(?,?)"
                comm.Connection = server.Connection
                Dim regnrParameter As iDB2Parameter = New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                regnrParameter.Direction = ParameterDirection.InputOutput
                regnrParameter.Value = regnr
                Dim returkodeParameter As iDB2Parameter = New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                returkodeParameter.Direction = ParameterDirection.InputOutput
                returkodeParameter.Value = "01" ' Hente info om bilen
                comm.Parameters.Add(regnrParameter)
                comm.Parameters.Add(returkodeParameter)
                Dim reader As iDB2DataReader = comm.ExecuteReader
                Dim total As Decimal = 0
                Do While reader.Read
                    Dim fakturatype As String = reader.Item(0).ToString.Trim
                    ' A single type is accepted, so VE rows that the other readers include are
                    ' left out here.
                    If (fakturatype = "VI") Then
                        Dim fakturalistinfo As Bil.FakturaListInfo = New Bil.FakturaListInfo
                        Dim belop As String = reader.Item(3).ToString.Trim
                        belop = belop.Replace(".", "")
                        If belop = "" Then belop = "0"
                        Dim sekvens As String = reader.Item(7).ToString.Trim
                        fakturalistinfo.Belop = belop
                        fakturalistinfo.Dato = reader.Item(1).ToString.Trim
                        fakturalistinfo.Fakturanr = reader.Item(2).ToString.Trim
                        fakturalistinfo.Lagersekvens = sekvens
                        fakturalistinfo.Selger = reader.Item(5).ToString.Trim + " " + reader.Item(6).ToString.Trim
                        fakturaer.Add(fakturalistinfo)
                    End If
                Loop
                reader.Close()
                reader = Nothing
            End Using
            Return fakturaer
        End Function

        ''' <summary>
        ''' Returns the VI and VE invoices dated on or after fradato, with the payer's customer
        ''' number.
        ''' </summary>
        Public Shared Function HentFakturaerFraDato(ByVal regnr As String, ByVal fradato As Date, ByVal server As Server) As List(Of FakturaListInfo)
            Dim fakturaer As List(Of Bil.FakturaListInfo) = New List(Of Bil.FakturaListInfo)
            Using comm As iDB2Command = New iDB2Command
                comm.CommandText = "call ixneRa.dtp048r(?,?)"
                comm.Connection = server.Connection
                Dim regnrParameter As iDB2Parameter = New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                regnrParameter.Direction = ParameterDirection.InputOutput
                regnrParameter.Value = regnr
                Dim returkodeParameter As iDB2Parameter = New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                returkodeParameter.Direction = ParameterDirection.InputOutput
                returkodeParameter.Value = "01" ' Hente info om bilen
                comm.Parameters.Add(regnrParameter)
                comm.Parameters.Add(returkodeParameter)
                Dim reader As iDB2DataReader = comm.ExecuteReader
                Dim total As Decimal = 0
                Do While reader.Read
                    Dim fakturatype As String = reader.Item(0).ToString.Trim
                    Dim fakturadato As Date = CDate(reader.Item(1))
                    ' Pass på å få med alle input fra fradato til første faktura
                    If (fakturatype = "VI" Or fakturatype = "VE") And fakturadato >= fradato Then
                        Dim fakturalistinfo As Bil.FakturaListInfo = New Bil.FakturaListInfo
                        Dim belop As String = reader.Item(3).ToString.Trim
                        belop = belop.Replace(".", "")
                        If belop = "" Then belop = "0"
                        Dim sekvens As String = reader.Item(7).ToString.Trim
                        fakturalistinfo.Belop = belop
                        ' Dato is the provider's text for column 1, not the converted Date, so its
                        ' format can differ from how fradato was compared.
                        fakturalistinfo.Dato = reader.Item(1).ToString.Trim
                        fakturalistinfo.Fakturanr = reader.Item(2).ToString.Trim
                        fakturalistinfo.Lagersekvens = sekvens
                        fakturalistinfo.Selger = reader.Item(5).ToString.Trim + " " + reader.Item(6).ToString.Trim
                        fakturalistinfo.Fakturatype = fakturatype
                        fakturalistinfo.BetalerKundenr = reader.Item(9).ToString.Trim
                        fakturaer.Add(fakturalistinfo)
                    End If
                Loop
                reader.Close()
                reader = Nothing
            End Using
            Return fakturaer
        End Function

        ''' <summary>
        ''' Same as HentFakturaerFraDato without the type filter: every invoice row dated on or
        ''' after fradato is returned, whatever its type.
        ''' </summary>
        Public Shared Function HentBilhistorikkFraDato(ByVal regnr As String, ByVal fradato As Date, ByVal server As Server) As List(Of FakturaListInfo)
            Dim fakturaer As List(Of Bil.FakturaListInfo) = New List(Of Bil.FakturaListInfo)
            Using comm As iDB2Command = New iDB2Command
                comm.CommandText = "call ixneRa.dtp048r(?,?)"
                comm.Connection = server.Connection
                Dim regnrParameter As iDB2Parameter = New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                regnrParameter.Direction = ParameterDirection.InputOutput
                regnrParameter.Value = regnr
                Dim returkodeParameter As iDB2Parameter = New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                returkodeParameter.Direction = ParameterDirection.InputOutput
                returkodeParameter.Value = "01" ' Hente info om bilen
                comm.Parameters.Add(regnrParameter)
                comm.Parameters.Add(returkodeParameter)
                Dim reader As iDB2DataReader = comm.ExecuteReader
                Dim total As Decimal = 0
                Do While reader.Read
                    Dim fakturatype As String = reader.Item(0).ToString.Trim
                    Dim fakturadato As Date = CDate(reader.Item(1))
                    ' Pass på å få med alle input fra fradato til første faktura
                    If fakturadato >= fradato Then
                        Dim fakturalistinfo As Bil.FakturaListInfo = New Bil.FakturaListInfo
                        Dim belop As String = reader.Item(3).ToString.Trim
                        belop = belop.Replace(".", "")
                        If belop = "" Then belop = "0"
                        Dim sekvens As String = reader.Item(7).ToString.Trim
                        fakturalistinfo.Belop = belop
                        fakturalistinfo.Dato = reader.Item(1).ToString.Trim
                        fakturalistinfo.Fakturanr = reader.Item(2).ToString.Trim
                        ' A row with a blank stock sequence is still returned, because this method
                        ' does not look at the sequence.
                        fakturalistinfo.Lagersekvens = sekvens
                        fakturalistinfo.Selger = reader.Item(5).ToString.Trim + " " + reader.Item(6).ToString.Trim
                        fakturalistinfo.Fakturatype = fakturatype
                        fakturalistinfo.BetalerKundenr = reader.Item(9).ToString.Trim
                        fakturaer.Add(fakturalistinfo)
                    End If
                Loop
                reader.Close()
                reader = Nothing
            End Using
            Return fakturaer
        End Function

    End Class
End Class
