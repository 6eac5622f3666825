' Reads open workshop orders and related order data from the IBM i database by calling stored
' programs in the ixneRa library through iDB2Command, with each method building its own command on
' the caller's server.Connection. Rows come back in one of three forms: as typed items
' (OrderSearchItem, OrdreStatusListe), as OrderItem objects built one by one through
' GetOrderstatus from the order number in column 0, or as plain string lists. Several methods
' share one procedure and differ only in their arguments: dtp049r serves the all-orders and
' per-customer lists, dtp035r the per-vehicle lists, dtp067r the part-delivery lists, and dtp256cl
' both reads and updates mileage. Every parameter is declared InputOutput, so the calls that
' return values read them back from the same parameter objects after execution. None of these
' methods opens or closes the connection, so they depend on server.Connection already being
' usable.
Imports System.Collections.Generic
Imports RentaTec.Customer
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace WorkShop
Partial Public Class WorkshopOrder
    ''' <summary>
    ''' Calls dtp063r with a customer number and a registration number, and maps each of the 26
    ''' returned columns by position onto one OrderSearchItem; the column order of the procedure's
    ''' result set must match these indexes exactly.
    ''' </summary>
    Function OpenOrdersFullList(server As Server, kundenr As String, regnr As String) As List(Of OrderSearchItem)
        Dim listItems As New List(Of OrderSearchItem)
        Using cmd As New iDB2Command()
            ' The two ? markers are bound by position, so the order of the two Parameters.Add
            ' calls below (kundenr, then regnr) decides which argument the procedure receives
            ' first.
            cmd.CommandText = "call ixneRa.dtp063r(?,?)"
            cmd.Connection = server.Connection
            ' A CommandTimeout of 0 removes the ADO.NET time limit, so this call waits as long as
            ' the procedure runs; the other methods here keep the provider's default timeout.
            cmd.CommandTimeout = 0

            Dim parameter1 As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
            parameter1.Direction = ParameterDirection.InputOutput
            parameter1.Value = kundenr

            Dim parameter2 As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
            parameter2.Direction = ParameterDirection.InputOutput
            parameter2.Value = regnr

            cmd.Parameters.Add(parameter1)
            cmd.Parameters.Add(parameter2)
            ' An empty result set means the loop never runs and an empty list is returned, never
            ' Nothing.
            Dim dataReader As iDB2DataReader = cmd.ExecuteReader

            While dataReader.Read
                Dim item As New OrderSearchItem
                With item
                    .ordernr = dataReader(0).ToString.Trim
                    .regnr = dataReader(1).ToString.Trim
                    .inndato = dataReader(2).ToString.Trim
                    .innkl = dataReader(3).ToString.Trim
                    .status = dataReader(4).ToString.Trim
                    .kundenr = dataReader(5).ToString.Trim
                    .delestatus = dataReader(6).ToString.Trim
                    .anmstatus = dataReader(7).ToString.Trim
                    .anmstatusUser = dataReader(8).ToString.Trim
                    .ankstatus = dataReader(9).ToString.Trim
                    .ordredato = dataReader(10).ToString.Trim
                    .merke = dataReader(11).ToString.Trim
                    .modkode = dataReader(12).ToString.Trim
                    .modbet = dataReader(13).ToString.Trim
                    .aarsmod = dataReader(14).ToString.Trim
                    .navn = dataReader(15).ToString.Trim
                    .leiebilregnr = dataReader(16).ToString.Trim
                    ' A null column yields an empty string through ToString, so both null and
                    ' blank sums become "0" and ordresum is never blank.
                    If dataReader(17).ToString.Trim = "" Then
                        .ordresum = "0"
                    Else
                        .ordresum = dataReader(17).ToString.Trim
                    End If
                    .BetalerKundernr = dataReader(18).ToString.Trim
                    .Fakturatype = dataReader(19).ToString.Trim

                    .Selgernr = dataReader(20).ToString.Trim
                    .Selgernavn = dataReader(21).ToString.Trim
                    .Salgskanal = dataReader(22).ToString.Trim
                    ' Columns 23 and 24 are converted to Date directly rather than through
                    ' ToString; a DBNull in either raises an InvalidCastException, which leaves
                    ' the loop and the Using block before any list is returned.
                    Dim dato As Date = dataReader(23)
                    Dim tid As Date = dataReader(24)
                    ' Only the calendar date from column 23 and the clock time from column 24 are
                    ' kept: a time of 14:30:15.250 gives hour 14, minute 30 and second 15, and
                    ' both the milliseconds and column 23's own time of day are dropped.
                    Dim finalDate As New DateTime(dato.Year, dato.Month, dato.Day, tid.Hour, tid.Minute, tid.Second)
                    .BookingTid = finalDate
                    .EpostBetaler = dataReader(25).ToString.Trim

                End With
                listItems.Add(item)
            End While
            dataReader.Close()
            dataReader = Nothing
        End Using
        Return listItems
    End Function

    ''' <summary>
    ''' Lists every open order by passing an empty customer id to dtp049r, the same procedure
    ''' GetOpenOrdersByCustomer calls with a real id.
    ''' </summary>
    Function GetOpenOrdersAll(server As Server) As List(Of OrderItem)
        Dim listitem As New List(Of OrderItem)
        Using cmd As New iDB2Command()
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dtp049r(?)"
            Dim Parameter1 As New iDB2Parameter("kundeid", iDB2DbType.iDB2VarChar)
            Parameter1.Direction = ParameterDirection.InputOutput
            Parameter1.Value = ""
            cmd.Parameters.Add(Parameter1)
            Dim vehiclesearchDataReader As iDB2DataReader = cmd.ExecuteReader
            While vehiclesearchDataReader.Read
                ' Each row triggers a further GetOrderstatus call with the untrimmed order number
                ' from column 0, so the number of database round trips grows with the number of
                ' open orders.
                Dim item As OrderItem = GetOrderstatus(vehiclesearchDataReader(0).ToString(), server)

                ' These three fields are overwritten from this reader's columns 9, 7 and 8 after
                ' GetOrderstatus has built the item, so the dtp049r values take precedence over
                ' whatever GetOrderstatus set.
                item.AnkommetStatus = vehiclesearchDataReader(9).ToString.Trim
                item.Anmstatus = vehiclesearchDataReader(7).ToString.Trim
                item.AnmstatusUserId = vehiclesearchDataReader(8).ToString.Trim
                listitem.Add(item)
            End While
            vehiclesearchDataReader.Close()
            vehiclesearchDataReader = Nothing
        End Using
        Return listitem
    End Function

    ''' <summary>
    ''' Reads the same dtp049r rows as GetOpenOrdersAll but skips GetOrderstatus, returning each row
    ''' as a list of 11 strings in column order 0 to 10.
    ''' </summary>
    Function GetOpenOrdersAllQuick(server As Server) As List(Of List(Of String))
        Dim listitem As New List(Of List(Of String))
        Using cmd As New iDB2Command()
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dtp049r(?)"
            Dim Parameter1 As New iDB2Parameter("kundeid", iDB2DbType.iDB2VarChar)
            Parameter1.Direction = ParameterDirection.InputOutput
            Parameter1.Value = ""
            cmd.Parameters.Add(Parameter1)
            Dim vehiclesearchDataReader As iDB2DataReader = cmd.ExecuteReader
            While vehiclesearchDataReader.Read
                Dim item As New List(Of String)
                ' Columns 0 to 6 keep their padding because they are not trimmed, while columns 7
                ' to 9 are trimmed; callers that compare these strings must allow for the
                ' difference.
                item.Add(vehiclesearchDataReader(0).ToString())

                item.Add(vehiclesearchDataReader(1).ToString())
                item.Add(vehiclesearchDataReader(2).ToString())
                item.Add(vehiclesearchDataReader(3).ToString())
                item.Add(vehiclesearchDataReader(4).ToString())
                item.Add(vehiclesearchDataReader(5).ToString())
                item.Add(vehiclesearchDataReader(6).ToString())
                item.Add(vehiclesearchDataReader(7).ToString.Trim)
                item.Add(vehiclesearchDataReader(8).ToString.Trim)
                item.Add(vehiclesearchDataReader(9).ToString.Trim)
                Dim typ = vehiclesearchDataReader(10).ToString.Trim
                ' The comparison is exact and case-sensitive: "I" becomes "INTERN", while "i", a
                ' blank or any other value becomes "KUNDE".
                If typ = "I" Then typ = "INTERN" Else typ = "KUNDE"
                item.Add(typ)

                listitem.Add(item)
            End While
            vehiclesearchDataReader.Close()
            vehiclesearchDataReader = Nothing
        End Using
        Return listitem
    End Function

    ''' <summary>
    ''' Fetches the part-delivery list for the status codes "2,4,3", which are passed together as
    ''' one comma-separated string.
    ''' </summary>
    Function HentDeleleveringsListe_mottatt(lagernr As String, server As Server) As List(Of OrdreStatusListe)
        Dim listitem As New List(Of OrdreStatusListe)
        Using cmd As New iDB2Command()
            ' i5_wg_version is compared as a string, character by character, so it must be
            ' zero-padded to five digits: "02000" passes and "01929" does not. Older versions get
            ' the one-parameter form, and lagernr is then not sent at all.
            If SystemSettings.i5_wg_version >= "01930" Then
                cmd.CommandText = "call ixneRa.dtp067r(?,?)"


                Dim Parameter1 As New iDB2Parameter("statuskode", iDB2DbType.iDB2VarChar)
                Parameter1.Direction = ParameterDirection.InputOutput
                Parameter1.Value = "2,4,3"
                cmd.Parameters.Add(Parameter1)

                Dim Parameter2 As New iDB2Parameter("lagernr", iDB2DbType.iDB2VarChar)
                Parameter2.Direction = ParameterDirection.InputOutput
                Parameter2.Value = lagernr
                cmd.Parameters.Add(Parameter2)
            Else
                cmd.CommandText = "call ixneRa.dtp067r(?)"

                Dim Parameter1 As New iDB2Parameter("statuskode", iDB2DbType.iDB2VarChar)
                Parameter1.Direction = ParameterDirection.InputOutput
                Parameter1.Value = "2,4,3"
                cmd.Parameters.Add(Parameter1)
            End If


            ' The connection is attached after the parameters are built; it only has to be set
            ' before ExecuteReader.
            cmd.Connection = server.Connection
            Dim r As iDB2DataReader = cmd.ExecuteReader
            While r.Read
                Dim item As New OrdreStatusListe
                With item
                    ' Columns 0 to 11, 13 and 14 are mapped onto the item; no field here reads
                    ' column 12.
                    .Ordrenr = r(0).ToString.Trim
                    .Regnr = r(1).ToString.Trim
                    .Inndato = r(2).ToString.Trim
                    .Innkl = r(3).ToString.Trim
                    .Status = r(4).ToString.Trim
                    .Kundenr = r(5).ToString.Trim
                    .Delestatus = r(6).ToString.Trim
                    .Anmstatus = r(7).ToString.Trim
                    .AnmBruker = r(8).ToString.Trim
                    .Ankomstatus = r(9).ToString.Trim
                    .Fakturatype = r(10).ToString.Trim
                    .Kundenavn = r(11).ToString.Trim
                    '12 er dato
                    .Utdato = r(13).ToString.Trim
                    .Utkl = r(14).ToString.Trim
                End With
                listitem.Add(item)
            End While
            r.Close()
            r = Nothing
        End Using
        Return listitem
    End Function

    ''' <summary>
    ''' Statuscode "1" with the same version split as the received list. This mapping reads columns
    ''' 0 to 7, 9, 11, 13 and 14, and does not set AnmBruker or Fakturatype.
    ''' </summary>
    Function HentDeleleveringsListe_ubehandlet(lagernr As String, server As Server) As List(Of OrdreStatusListe)
        Dim listitem As New List(Of OrdreStatusListe)
        Using cmd As New iDB2Command()
            If SystemSettings.i5_wg_version >= "01930" Then
                cmd.CommandText = "call ixneRa.dtp067r(?,?)"


                Dim Parameter1 As New iDB2Parameter("statuskode", iDB2DbType.iDB2VarChar)
                Parameter1.Direction = ParameterDirection.InputOutput
                ' Unlike the received list, which sends "2,4,3", both version branches here send
                ' only the single code "1".
                Parameter1.Value = "1"
                cmd.Parameters.Add(Parameter1)

                Dim Parameter2 As New iDB2Parameter("lagernr", iDB2DbType.iDB2VarChar)
                Parameter2.Direction = ParameterDirection.InputOutput
                Parameter2.Value = lagernr
                cmd.Parameters.Add(Parameter2)
            Else
                cmd.CommandText = "call ixneRa.dtp067r(?)"

                Dim Parameter1 As New iDB2Parameter("statuskode", iDB2DbType.iDB2VarChar)
                Parameter1.Direction = ParameterDirection.InputOutput
                Parameter1.Value = "1"
                cmd.Parameters.Add(Parameter1)
            End If


            cmd.Connection = server.Connection
            Dim r As iDB2DataReader = cmd.ExecuteReader
            While r.Read
                Dim item As New OrdreStatusListe
                With item
                    .Ordrenr = r(0).ToString.Trim
                    .Regnr = r(1).ToString.Trim
                    .Inndato = r(2).ToString.Trim
                    .Innkl = r(3).ToString.Trim
                    .Status = r(4).ToString.Trim
                    .Kundenr = r(5).ToString.Trim
                    .Delestatus = r(6).ToString.Trim
                    .Anmstatus = r(7).ToString.Trim
                    .Ankomstatus = r(9).ToString.Trim
                    .Kundenavn = r(11).ToString.Trim
                    '12 er dato
                    .Utdato = r(13).ToString.Trim
                    .Utkl = r(14).ToString.Trim
                End With
                listitem.Add(item)
            End While
            r.Close()
            r = Nothing
        End Using
        Return listitem
    End Function

    ''' <summary>
    ''' Unlike the other dtp067r lists, this one skips the i5_wg_version check and always sends both
    ''' parameters: an empty status code and the given store number.
    ''' </summary>
    Function HentDeleleveringsListe_tilbehandling(lagernr As String, server As Server) As List(Of OrdreStatusListe)
        Dim listitem As New List(Of OrdreStatusListe)
        Using cmd As New iDB2Command()
            cmd.CommandText = "call ixneRa.dtp067r(?,?)"

            Dim Parameter1 As New iDB2Parameter("statuskode", iDB2DbType.iDB2VarChar)
            Parameter1.Direction = ParameterDirection.InputOutput
            Parameter1.Value = ""
            cmd.Parameters.Add(Parameter1)

            Dim Parameter2 As New iDB2Parameter("lagernr", iDB2DbType.iDB2VarChar)
            Parameter2.Direction = ParameterDirection.InputOutput
            Parameter2.Value = lagernr
            cmd.Parameters.Add(Parameter2)

            cmd.Connection = server.Connection
            Dim r As iDB2DataReader = cmd.ExecuteReader
            While r.Read
                Dim item As New OrdreStatusListe
                With item
                    .Ordrenr = r(0).ToString.Trim
                    .Regnr = r(1).ToString.Trim
                    .Inndato = r(2).ToString.Trim
                    .Innkl = r(3).ToString.Trim
                    .Status = r(4).ToString.Trim
                    .Kundenr = r(5).ToString.Trim
                    .Delestatus = r(6).ToString.Trim
                    .Anmstatus = r(7).ToString.Trim
                    .AnmBruker = r(8).ToString.Trim
                    .Ankomstatus = r(9).ToString.Trim
                    .Fakturatype = r(10).ToString.Trim
                    .Kundenavn = r(11).ToString.Trim
                    '12 er dato
                    .Utdato = r(13).ToString.Trim
                    .Utkl = r(14).ToString.Trim
                End With
                listitem.Add(item)
            End While
            r.Close()
            r = Nothing
        End Using
        Return listitem
    End Function

    ''' <summary>
    ''' Sends status code "1" through the same version split as HentDeleleveringsListe_ubehandlet,
    ''' so both methods make the same call; this one also fills AnmBruker and Fakturatype from
    ''' columns 8 and 10.
    ''' </summary>
    Function HentDeleleveringsListe_ferdig(lagernr As String, server As Server) As List(Of OrdreStatusListe)
        Dim listitem As New List(Of OrdreStatusListe)
        Using cmd As New iDB2Command()
            If SystemSettings.i5_wg_version >= "01930" Then
                cmd.CommandText = "call ixneRa.dtp067r(?,?)"


                Dim Parameter1 As New iDB2Parameter("statuskode", iDB2DbType.iDB2VarChar)
                Parameter1.Direction = ParameterDirection.InputOutput
                Parameter1.Value = "1"
                cmd.Parameters.Add(Parameter1)

                Dim Parameter2 As New iDB2Parameter("lagernr", iDB2DbType.iDB2VarChar)
                Parameter2.Direction = ParameterDirection.InputOutput
                Parameter2.Value = lagernr
                cmd.Parameters.Add(Parameter2)
            Else
                cmd.CommandText = "call ixneRa.dtp067r(?)"

                Dim Parameter1 As New iDB2Parameter("statuskode", iDB2DbType.iDB2VarChar)
                Parameter1.Direction = ParameterDirection.InputOutput
                Parameter1.Value = "1"
                cmd.Parameters.Add(Parameter1)
            End If


            cmd.Connection = server.Connection
            Dim r As iDB2DataReader = cmd.ExecuteReader
            While r.Read
                Dim item As New OrdreStatusListe
                With item
                    .Ordrenr = r(0).ToString.Trim
                    .Regnr = r(1).ToString.Trim
                    .Inndato = r(2).ToString.Trim
                    .Innkl = r(3).ToString.Trim
                    .Status = r(4).ToString.Trim
                    .Kundenr = r(5).ToString.Trim
                    .Delestatus = r(6).ToString.Trim
                    .Anmstatus = r(7).ToString.Trim
                    .AnmBruker = r(8).ToString.Trim
                    .Ankomstatus = r(9).ToString.Trim
                    .Fakturatype = r(10).ToString.Trim
                    .Kundenavn = r(11).ToString.Trim
                    '12 er dato
                    .Utdato = r(13).ToString.Trim
                    .Utkl = r(14).ToString.Trim
                End With
                listitem.Add(item)
            End While
            r.Close()
            r = Nothing
        End Using
        Return listitem
    End Function

    ''' <summary>
    ''' Runs dtp229cl once with six InputOutput parameters and reads the outcome from the parameters
    ''' themselves, because ExecuteNonQuery yields no result set.
    ''' </summary>
    Public Shared Function GetPkkStatus(ordernr As String, regnr As String, server As Server) As PKKStatus
        Dim Result As New PKKStatus

        Using cmd As New iDB2Command()
            cmd.Connection = server.Connection

            cmd.CommandText = "call ixneRa.dtp229cl(?,?,?,?,?,?)"
            Dim Parameter1 As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
            Parameter1.Direction = ParameterDirection.InputOutput
            ' A missing registration number is sent as an empty string; ordernr has no such guard
            ' and is passed as given.
            If regnr IsNot Nothing Then
                Parameter1.Value = regnr
            Else
                Parameter1.Value = ""
            End If

            Dim Parameter2 As New iDB2Parameter("ordrenr", iDB2DbType.iDB2VarChar)
            Parameter2.Direction = ParameterDirection.InputOutput
            Parameter2.Value = ordernr

            Dim Parameter3 As New iDB2Parameter("siste", iDB2DbType.iDB2VarChar)
            Parameter3.Direction = ParameterDirection.InputOutput
            Parameter3.Value = ""

            Dim Parameter4 As New iDB2Parameter("neste", iDB2DbType.iDB2VarChar)
            Parameter4.Direction = ParameterDirection.InputOutput
            Parameter4.Value = ""

            Dim Parameter5 As New iDB2Parameter("kontrollutfort", iDB2DbType.iDB2VarChar)
            Parameter5.Direction = ParameterDirection.InputOutput
            Parameter5.Value = ""

            ' behkode goes in as "01" and comes back from the procedure; it is the only returned
            ' value that sets the two flags below.
            Dim Parameter6 As New iDB2Parameter("behkode", iDB2DbType.iDB2VarChar)
            Parameter6.Direction = ParameterDirection.InputOutput
            Parameter6.Value = "01"

            With cmd.Parameters
                .Add(Parameter1)
                .Add(Parameter2)
                .Add(Parameter3)
                .Add(Parameter4)
                .Add(Parameter5)
                .Add(Parameter6)
            End With

            cmd.ExecuteNonQuery()
            ' NextPkk takes the returned neste value untrimmed; the values returned in siste and
            ' kontrollutfort are not read.
            Result.NextPkk = Parameter4.Value.ToString
            ' The returned code is trimmed before comparison, so "52 " still counts. "52" sets
            ' Checked and "00" sets IPeriode; because the two tests look for different codes, at
            ' most one flag is True, and any other code, including an unchanged "01", leaves both
            ' False.
            If Parameter6.Value.ToString.Trim = "52" Then
                Result.Checked = True
            Else
                Result.Checked = False
            End If

            If Parameter6.Value.ToString.Trim = "00" Then
                Result.IPeriode = True
            Else
                Result.IPeriode = False
            End If

        End Using

        Return Result

    End Function


    ''' <summary>
    ''' Returns an empty list without touching the database when the vehicle or its RegNr is
    ''' Nothing; otherwise each dtp035r row becomes one OrderItem through a separate GetOrderstatus
    ''' call.
    ''' </summary>
    Function GetOpenOrdersByVehicle(vehicle As Car, server As Server) As List(Of OrderItem)
        Dim listitem As New List(Of OrderItem)
        If vehicle IsNot Nothing Then
            If vehicle.RegNr IsNot Nothing Then
                Using cmd As New iDB2Command()
                    cmd.Connection = server.Connection
                    cmd.CommandText = "call ixneRa.dtp035r(?)"
                    Dim Parameter1 As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                    Parameter1.Direction = ParameterDirection.InputOutput
                    Parameter1.Value = vehicle.RegNr
                    cmd.Parameters.Add(Parameter1)

                    Dim vehiclesearchDataReader As iDB2DataReader = cmd.ExecuteReader
                    While vehiclesearchDataReader.Read
                        Dim item As OrderItem = GetOrderstatus(vehiclesearchDataReader(0).ToString(), server)
                        listitem.Add(item)
                    End While
                    vehiclesearchDataReader.Close()
                    vehiclesearchDataReader = Nothing
                End Using
            End If
        End If
        Return listitem
    End Function

    ''' <summary>
    ''' Shared counterpart of GetOpenOrdersByVehicle that builds plain string rows from the same
    ''' dtp035r call, with the same Nothing guards and no GetOrderstatus calls.
    ''' </summary>
    Shared Function GetVehicleOpenOrders(vehicle As Car, server As Server) As List(Of List(Of String))
        Dim listitem As New List(Of List(Of String))
        If vehicle IsNot Nothing Then
            If vehicle.RegNr IsNot Nothing Then
                Using cmd As New iDB2Command()
                    cmd.Connection = server.Connection
                    cmd.CommandText = "call ixneRa.dtp035r(?)"
                    Dim Parameter1 As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                    Parameter1.Direction = ParameterDirection.InputOutput
                    Parameter1.Value = vehicle.RegNr
                    cmd.Parameters.Add(Parameter1)

                    Dim vehiclesearchDataReader As iDB2DataReader = cmd.ExecuteReader
                    While vehiclesearchDataReader.Read
                        ' Rows whose column 4 is "S" are left out; the value is trimmed and
                        ' upper-cased first, so " s" also matches.
                        If vehiclesearchDataReader(4).ToString.Trim.ToUpper <> "S" Then
                            Dim l As New List(Of String)
                            ' Each kept row has six entries: the untrimmed columns 0, 1, 2, 4 and
                            ' 5 (column 3 is skipped), followed by an empty string that always
                            ' fills the sixth slot.
                            l.Add(vehiclesearchDataReader(0).ToString)
                            l.Add(vehiclesearchDataReader(1).ToString)
                            l.Add(vehiclesearchDataReader(2).ToString)
                            l.Add(vehiclesearchDataReader(4).ToString)
                            l.Add(vehiclesearchDataReader(5).ToString)
                            l.Add("")
                            listitem.Add(l)
                        End If
                    End While
                    vehiclesearchDataReader.Close()
                    vehiclesearchDataReader = Nothing
                End Using
            End If
        End If
        Return listitem
    End Function

    ''' <summary>
    ''' customer.ID is read without a Nothing check, so a Nothing customer raises a
    ''' NullReferenceException before any database call; an empty ID makes this the same call as
    ''' GetOpenOrdersAll, but without that method's three field overrides.
    ''' </summary>
    Public Function GetOpenOrdersByCustomer(customer As Customer.Customer, server As Server) As List(Of OrderItem)
        Dim listitem As New List(Of OrderItem)
        Using cmd As New iDB2Command()
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dtp049r(?)"
            Dim Parameter1 As New iDB2Parameter("kundeid", iDB2DbType.iDB2VarChar)
            Parameter1.Direction = ParameterDirection.InputOutput
            Parameter1.Value = customer.ID
            cmd.Parameters.Add(Parameter1)

            Dim vehiclesearchDataReader As iDB2DataReader = cmd.ExecuteReader
            While vehiclesearchDataReader.Read
                Dim item As OrderItem = GetOrderstatus(vehiclesearchDataReader(0).ToString(), server)
                listitem.Add(item)
            End While
            vehiclesearchDataReader.Close()
            vehiclesearchDataReader = Nothing
        End Using
        Return listitem
    End Function

    ''' <summary>
    ''' Reads an order's mileage by calling dtp256cl with kode "01" and an empty km; the km value
    ''' the procedure writes back is returned trimmed, and it stays empty if nothing is written.
    ''' </summary>
    Public Shared Function GetOrderKm(orderid As String, server As Server) As String
        Dim res As String = ""
        Using cmd As New iDB2Command
            With cmd
                .CommandText = "call ixneRa.dtp256cl(?,?,?)"
                .Connection = server.Connection
            End With
            Dim Parameter1 As New iDB2Parameter("ordrenr", iDB2DbType.iDB2VarChar)
            Parameter1.Direction = ParameterDirection.InputOutput
            Parameter1.Value = orderid

            Dim Parameter2 As New iDB2Parameter("km", iDB2DbType.iDB2VarChar)
            Parameter2.Direction = ParameterDirection.InputOutput
            Parameter2.Value = ""

            Dim Parameter3 As New iDB2Parameter("kode", iDB2DbType.iDB2VarChar)
            Parameter3.Direction = ParameterDirection.InputOutput
            Parameter3.Value = "01"

            cmd.Parameters.Add(Parameter1)
            cmd.Parameters.Add(Parameter2)
            cmd.Parameters.Add(Parameter3)
            cmd.ExecuteNonQuery()

            ' Only the km parameter is read back here; the returned kode is ignored, whereas
            ' UpdateOrderKm returns it.
            res = Parameter2.Value.ToString.Trim


        End Using
        Return res
    End Function

    ''' <summary>
    ''' Uses the same dtp256cl call as GetOrderKm but sends the new km value with kode "21"; the
    ''' result is the trimmed kode parameter as returned, not the mileage, so callers must interpret
    ''' that code themselves.
    ''' </summary>
    Public Shared Function UpdateOrderKm(orderid As String, newkm As String, server As Server) As String
        Dim res As String = ""
        Using cmd As New iDB2Command

            With cmd
                .CommandText = "call ixneRa.dtp256cl(?,?,?)"
                .Connection = server.Connection
            End With

            Dim Parameter1 As New iDB2Parameter("ordrenr", iDB2DbType.iDB2VarChar)
            Parameter1.Direction = ParameterDirection.InputOutput
            Parameter1.Value = orderid

            Dim Parameter2 As New iDB2Parameter("km", iDB2DbType.iDB2VarChar)
            Parameter2.Direction = ParameterDirection.InputOutput
            Parameter2.Value = newkm

            Dim Parameter3 As New iDB2Parameter("kode", iDB2DbType.iDB2VarChar)
            Parameter3.Direction = ParameterDirection.InputOutput
            Parameter3.Value = "21"

            cmd.Parameters.Add(Parameter1)
            cmd.Parameters.Add(Parameter2)
            cmd.Parameters.Add(Parameter3)

            cmd.ExecuteNonQuery()
            res = Parameter3.Value.ToString.Trim

        End Using

        Return res
    End Function
    ''' <summary>
    ''' Exposes the _lineslist field directly: the getter returns the same List instance, so a
    ''' caller's changes to it change this order's lines, and the setter replaces the reference
    ''' without copying.
    ''' </summary>
    Public Property Items() As List(Of WorkshopOrderLinesItem)
        Get
            Return _lineslist
        End Get
        Set(value As List(Of WorkshopOrderLinesItem))
            _lineslist = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the text of the tekstlinje column for each dtp074r row, in the order the procedure
    ''' yields them; the returned ant_lin value is not read.
    ''' </summary>
    Public Shared Function GetDescriptionLines(ordernr As String, server As Server) As List(Of String)
        Dim res As New List(Of String)
        Using cmd As New iDB2Command()
            cmd.CommandText = "call ixneRa.dtp074r(?,?)"

            Dim Parameter1 As New iDB2Parameter("ordrenr", iDB2DbType.iDB2VarChar)
            Parameter1.Direction = ParameterDirection.InputOutput
            Parameter1.Value = ordernr
            Dim parameter2 As New iDB2Parameter("ant_lin", iDB2DbType.iDB2VarChar)
            parameter2.Direction = ParameterDirection.InputOutput
            parameter2.Value = ""
            cmd.Parameters.Add(Parameter1)
            cmd.Parameters.Add(parameter2)
            cmd.Connection = server.Connection

            Dim r As iDB2DataReader = cmd.ExecuteReader
            While r.Read
                ' r.Item returns Object, which is converted to String on Add; a DBNull in
                ' tekstlinje raises an InvalidCastException instead of adding an empty line.
                res.Add(r.Item("tekstlinje"))
            End While
            r.Close()
            r = Nothing
        End Using
        Return res
    End Function

End Class


End Namespace
