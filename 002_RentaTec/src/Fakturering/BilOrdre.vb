' Calls stored programs on an IBM i server through the iDB2 provider to read, close, reopen, send
' on and invoice a vehicle sales order, using the order number held on the current BilOrdre
' instance. Every method builds an iDB2Command on the connection owned by the Iseries.Server
' argument, binds fixed-width character parameters positionally, executes once and then either
' copies the returned values into a new result object or ignores them. HentOrdreStatus, Sluttmeld
' and OpphevSluttmelding all call dbp213CL with the same 13-slot layout and differ only in the
' values they send, notably the last one. Fakturer calls dbp214cl with a 17-slot layout and then
' fetches the invoice number through FinnFakturenr.
Imports IBM.Data.DB2.iSeries
Imports IBM.Data


Namespace Fakturering


Partial Public Class BilFakturering
    Partial Public Class BilOrdre

        ''' <summary>
        ''' Reads the current state of the order named by Me.Bilsalgsordrenr and returns it as a new
        ''' Ordrestatuser whose fields are all trimmed strings. Only the order number and the final
        ''' code carry input; the other slots start empty so the program can fill them.
        ''' </summary>
        Public Function HentOrdreStatus(server As Iseries.Server) As Ordrestatuser
            ' Built before the call so the function has an object to fill; if ExecuteNonQuery
            ' throws, the exception leaves the method and this object is never returned.
            Dim r As Ordrestatuser = New Ordrestatuser
            ' Using disposes only the command. The connection belongs to the server object and is
            ' neither opened nor closed here, so the caller must hand in a connection that is
            ' ready to run commands.
            Using cmd_DB2 As New iDB2Command
                ' The thirteen "?" markers are bound by position, so the order of the Add calls
                ' below must match the program's parameter list exactly; the names given to the
                ' parameters are only labels.
                cmd_DB2.CommandText = "call ixneRa.dbp213CL(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' Sharing the server's connection means every method in this class runs on the
                ' same session the caller already uses.
                cmd_DB2.Connection = server.Connection

                ' Every parameter is InputOutput so the program can write its results back into
                ' the same slot it received, which is how the values are read after execution.
                Dim parOrdreNr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                parOrdreNr.Direction = ParameterDirection.InputOutput
                parOrdreNr.Value = Me.Bilsalgsordrenr
                Dim parOrdrestatus As New iDB2Parameter("ordrestatus", iDB2DbType.iDB2Char)
                parOrdrestatus.Direction = ParameterDirection.InputOutput
                ' Empty input for the slots the program is expected to fill; the same pattern
                ' repeats for every field down to the customer name.
                parOrdrestatus.Value = ""
                Dim parBelop As New iDB2Parameter("belop", iDB2DbType.iDB2Char)
                parBelop.Direction = ParameterDirection.InputOutput
                parBelop.Value = ""
                Dim parOrdredato As New iDB2Parameter("ordredato", iDB2DbType.iDB2Char)
                parOrdredato.Direction = ParameterDirection.InputOutput
                parOrdredato.Value = ""
                Dim parOrdretype As New iDB2Parameter("ordretype", iDB2DbType.iDB2Char)
                parOrdretype.Direction = ParameterDirection.InputOutput
                parOrdretype.Value = ""
                Dim parFakturadato As New iDB2Parameter("fakturadato", iDB2DbType.iDB2Char)
                parFakturadato.Direction = ParameterDirection.InputOutput
                parFakturadato.Value = ""
                Dim parForfallsdato As New iDB2Parameter("forfallsdato", iDB2DbType.iDB2Char)
                parForfallsdato.Direction = ParameterDirection.InputOutput
                parForfallsdato.Value = ""
                Dim parForfallstid As New iDB2Parameter("forfallstid", iDB2DbType.iDB2Char)
                parForfallstid.Direction = ParameterDirection.InputOutput
                parForfallstid.Value = ""
                Dim parRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                parRegnr.Direction = ParameterDirection.InputOutput
                parRegnr.Value = ""
                Dim parRegnrBeskrivelse As New iDB2Parameter("regnrbeskrivelse", iDB2DbType.iDB2Char)
                parRegnrBeskrivelse.Direction = ParameterDirection.InputOutput
                parRegnrBeskrivelse.Value = ""
                Dim parKundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                parKundenr.Direction = ParameterDirection.InputOutput
                parKundenr.Value = ""
                Dim parKundenavn As New iDB2Parameter("kundenavn", iDB2DbType.iDB2Char)
                parKundenavn.Direction = ParameterDirection.InputOutput
                parKundenavn.Value = ""
                Dim parReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                parReturkode.Direction = ParameterDirection.InputOutput
                ' This final code is the only value besides the order number that HentOrdreStatus
                ' supplies. Sluttmeld sends "02" and OpphevSluttmelding sends "09" in the same
                ' position to the same program.
                parReturkode.Value = "01"

                ' Order here is what binds each value to the program's parameters. Swapping two
                ' Add lines would silently send, for example, the amount in the status slot.
                With cmd_DB2.Parameters
                    .Add(parOrdreNr)
                    .Add(parOrdrestatus)
                    .Add(parBelop)
                    .Add(parOrdredato)
                    .Add(parOrdretype)
                    .Add(parFakturadato)
                    .Add(parForfallsdato)
                    .Add(parForfallstid)
                    .Add(parRegnr)
                    .Add(parRegnrBeskrivelse)
                    .Add(parKundenr)
                    .Add(parKundenavn)
                    .Add(parReturkode)
                End With
                ' After this returns, each parameter's Value holds whatever the program left in
                ' that slot.
                cmd_DB2.ExecuteNonQuery()

                With r
                    ' iDB2Char values come back blank-padded to the field width, so Trim is needed
                    ' before comparing them; a value returned as DBNull becomes "" through
                    ' ToString. The returkode slot is not copied into the result.
                    .Ordrenr = parOrdreNr.Value.ToString.Trim
                    .Ordrestatus = parOrdrestatus.Value.ToString.Trim
                    .Belop = parBelop.Value.ToString.Trim
                    .Ordredato = parOrdredato.Value.ToString.Trim
                    .Ordretype = parOrdretype.Value.ToString.Trim
                    .Fakturadato = parFakturadato.Value.ToString.Trim
                    .Forfallsdato = parForfallsdato.Value.ToString.Trim
                    .Forfallstid = parForfallstid.Value.ToString.Trim
                    .Regnr = parRegnr.Value.ToString.Trim
                    .Regnrbeskrivelse = parRegnrBeskrivelse.Value.ToString.Trim
                    .Kundenr = parKundenr.Value.ToString.Trim
                    .Kundenavn = parKundenavn.Value.ToString.Trim
                End With

            End Using
            ' Returned only on a completed call; the object is not checked for an empty status or
            ' a blank order number.
            Return r
        End Function

        ''' <summary>
        ''' Sends a single number, a type and a code to dbp222R and returns nothing. When fakturanr
        ''' is filled, it is sent with code "08" and ordrenr is ignored; otherwise ordrenr is sent
        ''' with code "06". For example ("123", "", "F") sends "123", "F", "06", while ("123",
        ''' "456", "F") sends "456", "F", "08".
        ''' </summary>
        Public Sub StartEhfBehandlingBilfaktura(ordrenr As String, fakturanr As String, fakturatype As String, server As Iseries.Server)
            Using cmd_DB2 As New iDB2Command
                ' Three positional slots; the Add calls further down must keep the number, type,
                ' code order.
                cmd_DB2.CommandText = "call ixneRa.dbp222R(?,?,?)"
                cmd_DB2.Connection = server.Connection
                Dim parOrdreFakturaNr As New iDB2Parameter("nr", iDB2DbType.iDB2Char)
                parOrdreFakturaNr.Direction = ParameterDirection.InputOutput
                ' In Visual Basic a string compared with "" treats Nothing as empty, so a
                ' fakturanr of Nothing takes the ordrenr branch rather than throwing.
                If fakturanr <> "" Then
                    parOrdreFakturaNr.Value = fakturanr
                Else
                    parOrdreFakturaNr.Value = ordrenr
                End If

                Dim parOrdreFakturaType As New iDB2Parameter("ft", iDB2DbType.iDB2Char)
                parOrdreFakturaType.Direction = ParameterDirection.InputOutput
                parOrdreFakturaType.Value = fakturatype

                ' Uses the same test as the number above, so the code always matches which number
                ' was sent: "08" with an invoice number, "06" with an order number.
                Dim parOrdreFakturaStatus As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                parOrdreFakturaStatus.Direction = ParameterDirection.InputOutput
                If fakturanr <> "" Then
                    parOrdreFakturaStatus.Value = "08"
                Else
                    parOrdreFakturaStatus.Value = "06"
                End If

                ' Values written back into these parameters by the program are never read, so this
                ' call has no visible result beyond any exception.
                cmd_DB2.Parameters.Add(parOrdreFakturaNr)
                cmd_DB2.Parameters.Add(parOrdreFakturaType)
                cmd_DB2.Parameters.Add(parOrdreFakturaStatus)
                cmd_DB2.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Calls dbp213CL with code "02", passing the fields of fakturastatus for the order in
        ''' Me.Bilsalgsordrenr. Nothing the program writes back is read, and the returned value is
        ''' fixed, so callers learn of a failed call only through an exception from ExecuteNonQuery.
        ''' </summary>
        Public Function Sluttmeld(ByVal fakturastatus As FaktureringsStatus, server As Iseries.Server) As SluttmeldReturMelding
            ' Never reassigned below, so any call that completes returns OK_00.
            Dim returmelding As SluttmeldReturMelding = SluttmeldReturMelding.OK_00
            Using cmd_DB2 As New iDB2Command
                ' Same program and slot layout as HentOrdreStatus; only the values sent differ.
                cmd_DB2.CommandText = "call ixneRa.dbp213CL(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd_DB2.Connection = server.Connection

                Dim parOrdreNr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                parOrdreNr.Direction = ParameterDirection.InputOutput
                parOrdreNr.Value = Me.Bilsalgsordrenr
                Dim parOrdrestatus As New iDB2Parameter("ordrestatus", iDB2DbType.iDB2Char)
                parOrdrestatus.Direction = ParameterDirection.InputOutput
                ' Unlike HentOrdreStatus, the caller's values fill every slot, so fakturastatus
                ' must already hold the data the program needs for this order.
                parOrdrestatus.Value = fakturastatus.Ordrestatus
                Dim parBelop As New iDB2Parameter("belop", iDB2DbType.iDB2Char)
                parBelop.Direction = ParameterDirection.InputOutput
                parBelop.Value = fakturastatus.Belop
                Dim parOrdredato As New iDB2Parameter("ordredato", iDB2DbType.iDB2Char)
                parOrdredato.Direction = ParameterDirection.InputOutput
                parOrdredato.Value = fakturastatus.Ordredato
                Dim parOrdretype As New iDB2Parameter("ordretype", iDB2DbType.iDB2Char)
                parOrdretype.Direction = ParameterDirection.InputOutput
                parOrdretype.Value = fakturastatus.Ordretype
                Dim parFakturadato As New iDB2Parameter("fakturadato", iDB2DbType.iDB2Char)
                parFakturadato.Direction = ParameterDirection.InputOutput
                parFakturadato.Value = fakturastatus.Fakturadato
                Dim parForfallsdato As New iDB2Parameter("forfallsdato", iDB2DbType.iDB2Char)
                parForfallsdato.Direction = ParameterDirection.InputOutput
                parForfallsdato.Value = fakturastatus.Forfallsdato
                Dim parForfallstid As New iDB2Parameter("forfallstid", iDB2DbType.iDB2Char)
                parForfallstid.Direction = ParameterDirection.InputOutput
                ' Sent as "00" whatever fakturastatus.Forfallstid holds; Fakturer and
                ' OpphevSluttmelding do the same.
                parForfallstid.Value = "00"
                Dim parRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                parRegnr.Direction = ParameterDirection.InputOutput
                parRegnr.Value = fakturastatus.Regnr
                Dim parRegnrBeskrivelse As New iDB2Parameter("regnrbeskrivelse", iDB2DbType.iDB2Char)
                parRegnrBeskrivelse.Direction = ParameterDirection.InputOutput
                parRegnrBeskrivelse.Value = fakturastatus.Regnrbeskrivelse
                Dim parKundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                parKundenr.Direction = ParameterDirection.InputOutput
                ' The payer's number and name go into the kundenr and kundenavn slots, so the
                ' customer fields HentOrdreStatus returns are not the ones sent back here.
                parKundenr.Value = fakturastatus.BetalersKundenr
                Dim parKundenavn As New iDB2Parameter("kundenavn", iDB2DbType.iDB2Char)
                parKundenavn.Direction = ParameterDirection.InputOutput
                parKundenavn.Value = fakturastatus.BetalersNavn
                Dim parReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                parReturkode.Direction = ParameterDirection.InputOutput
                ' This code is what separates the call from HentOrdreStatus ("01") and
                ' OpphevSluttmelding ("09"), which reach the same program with the same layout.
                parReturkode.Value = "02"

                With cmd_DB2.Parameters
                    .Add(parOrdreNr)
                    .Add(parOrdrestatus)
                    .Add(parBelop)
                    .Add(parOrdredato)
                    .Add(parOrdretype)
                    .Add(parFakturadato)
                    .Add(parForfallsdato)
                    .Add(parForfallstid)
                    .Add(parRegnr)
                    .Add(parRegnrBeskrivelse)
                    .Add(parKundenr)
                    .Add(parKundenavn)
                    .Add(parReturkode)
                End With
                ' Output values are discarded when the command is disposed; returkode in
                ' particular is not compared with anything.
                cmd_DB2.ExecuteNonQuery()
            End Using
            ' Always the OK_00 set at the start, as no branch changes it.
            Return returmelding
        End Function

        ''' <summary>
        ''' Identical to Sluttmeld except that the final code is "09" instead of "02"; the same
        ''' fakturastatus fields, the fixed "00" for Forfallstid and the fixed OK_00 result apply.
        ''' </summary>
        Public Function OpphevSluttmelding(ByVal fakturastatus As FaktureringsStatus, server As Iseries.Server) As SluttmeldReturMelding
            Dim returmelding As SluttmeldReturMelding = SluttmeldReturMelding.OK_00
            Using cmd_DB2 As New iDB2Command
                cmd_DB2.CommandText = "call ixneRa.dbp213CL(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd_DB2.Connection = server.Connection

                Dim parOrdreNr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                parOrdreNr.Direction = ParameterDirection.InputOutput
                parOrdreNr.Value = Me.Bilsalgsordrenr
                Dim parOrdrestatus As New iDB2Parameter("ordrestatus", iDB2DbType.iDB2Char)
                parOrdrestatus.Direction = ParameterDirection.InputOutput
                parOrdrestatus.Value = fakturastatus.Ordrestatus
                Dim parBelop As New iDB2Parameter("belop", iDB2DbType.iDB2Char)
                parBelop.Direction = ParameterDirection.InputOutput
                parBelop.Value = fakturastatus.Belop
                Dim parOrdredato As New iDB2Parameter("ordredato", iDB2DbType.iDB2Char)
                parOrdredato.Direction = ParameterDirection.InputOutput
                parOrdredato.Value = fakturastatus.Ordredato
                Dim parOrdretype As New iDB2Parameter("ordretype", iDB2DbType.iDB2Char)
                parOrdretype.Direction = ParameterDirection.InputOutput
                parOrdretype.Value = fakturastatus.Ordretype
                Dim parFakturadato As New iDB2Parameter("fakturadato", iDB2DbType.iDB2Char)
                parFakturadato.Direction = ParameterDirection.InputOutput
                parFakturadato.Value = fakturastatus.Fakturadato
                Dim parForfallsdato As New iDB2Parameter("forfallsdato", iDB2DbType.iDB2Char)
                parForfallsdato.Direction = ParameterDirection.InputOutput
                parForfallsdato.Value = fakturastatus.Forfallsdato
                Dim parForfallstid As New iDB2Parameter("forfallstid", iDB2DbType.iDB2Char)
                parForfallstid.Direction = ParameterDirection.InputOutput
                ' Fixed "00", matching Sluttmeld, rather than the value in fakturastatus.
                parForfallstid.Value = "00"
                Dim parRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                parRegnr.Direction = ParameterDirection.InputOutput
                parRegnr.Value = fakturastatus.Regnr
                Dim parRegnrBeskrivelse As New iDB2Parameter("regnrbeskrivelse", iDB2DbType.iDB2Char)
                parRegnrBeskrivelse.Direction = ParameterDirection.InputOutput
                parRegnrBeskrivelse.Value = fakturastatus.Regnrbeskrivelse
                Dim parKundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                parKundenr.Direction = ParameterDirection.InputOutput
                parKundenr.Value = fakturastatus.BetalersKundenr
                Dim parKundenavn As New iDB2Parameter("kundenavn", iDB2DbType.iDB2Char)
                parKundenavn.Direction = ParameterDirection.InputOutput
                parKundenavn.Value = fakturastatus.BetalersNavn
                Dim parReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                parReturkode.Direction = ParameterDirection.InputOutput
                ' The only value that differs from Sluttmeld; a change to one method's other slots
                ' usually needs the same change in the other to keep both calls consistent.
                parReturkode.Value = "09"

                With cmd_DB2.Parameters
                    .Add(parOrdreNr)
                    .Add(parOrdrestatus)
                    .Add(parBelop)
                    .Add(parOrdredato)
                    .Add(parOrdretype)
                    .Add(parFakturadato)
                    .Add(parForfallsdato)
                    .Add(parForfallstid)
                    .Add(parRegnr)
                    .Add(parRegnrBeskrivelse)
                    .Add(parKundenr)
                    .Add(parKundenavn)
                    .Add(parReturkode)
                End With
                cmd_DB2.ExecuteNonQuery()
            End Using
            Return returmelding
        End Function

        ''' <summary>
        ''' Sends the invoice data in fakturastatus to dbp214cl, copies every slot the program
        ''' writes back into a new FaktureringsStatus, and then looks up the invoice number
        ''' separately. The caller's fakturastatus object is left unchanged; the result is a
        ''' different instance.
        ''' </summary>
        Public Function Fakturer(ByVal fakturastatus As FaktureringsStatus, server As Iseries.Server) As FaktureringsStatus
            ' A fresh object, so fields not set below, if FaktureringsStatus has any, keep their
            ' defaults rather than the caller's values.
            Dim r = New FaktureringsStatus
            Using cmd_DB2 As New iDB2Command
                ' Seventeen positional slots in an order that differs from dbp213CL: order date
                ' comes before amount and status, and the print and copy fields sit between order
                ' type and invoice date.
                cmd_DB2.CommandText = "call ixneRa.dbp214cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd_DB2.Connection = server.Connection

                Dim parOrdreNr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                parOrdreNr.Direction = ParameterDirection.InputOutput
                parOrdreNr.Value = Me.Bilsalgsordrenr
                ' Unlike the dbp213CL methods, order date is the second slot here; the Add
                ' sequence below follows this declaration order.
                Dim parOrdredato As New iDB2Parameter("ordredato", iDB2DbType.iDB2Char)
                parOrdredato.Direction = ParameterDirection.InputOutput
                parOrdredato.Value = fakturastatus.Ordredato
                Dim parBelop As New iDB2Parameter("belop", iDB2DbType.iDB2Char)
                parBelop.Direction = ParameterDirection.InputOutput
                parBelop.Value = fakturastatus.Belop
                Dim parOrdrestatus As New iDB2Parameter("ordrestatus", iDB2DbType.iDB2Char)
                parOrdrestatus.Direction = ParameterDirection.InputOutput
                parOrdrestatus.Value = fakturastatus.Ordrestatus
                Dim parOrdretype As New iDB2Parameter("ordretype", iDB2DbType.iDB2Char)
                parOrdretype.Direction = ParameterDirection.InputOutput
                parOrdretype.Value = fakturastatus.Ordretype
                Dim parFakturaFormular As New iDB2Parameter("fakturaformular", iDB2DbType.iDB2Char)
                parFakturaFormular.Direction = ParameterDirection.InputOutput
                parFakturaFormular.Value = fakturastatus.FakturaFormular
                Dim parKopierAntall As New iDB2Parameter("kopierantall", iDB2DbType.iDB2Char)
                parKopierAntall.Direction = ParameterDirection.InputOutput
                ' Passed as character data like every other slot, so KopierAntall travels as text
                ' rather than as a number.
                parKopierAntall.Value = fakturastatus.KopierAntall
                Dim parKopierFormular As New iDB2Parameter("kopierformular", iDB2DbType.iDB2Char)
                parKopierFormular.Direction = ParameterDirection.InputOutput
                parKopierFormular.Value = fakturastatus.KopierFormular
                Dim parSkriverId As New iDB2Parameter("printerid", iDB2DbType.iDB2Char)
                parSkriverId.Direction = ParameterDirection.InputOutput
                parSkriverId.Value = fakturastatus.SkriverId
                Dim parFakturadato As New iDB2Parameter("fakturadato", iDB2DbType.iDB2Char)
                parFakturadato.Direction = ParameterDirection.InputOutput
                parFakturadato.Value = fakturastatus.Fakturadato
                Dim parForfallsdato As New iDB2Parameter("forfallsdato", iDB2DbType.iDB2Char)
                parForfallsdato.Direction = ParameterDirection.InputOutput
                parForfallsdato.Value = fakturastatus.Forfallsdato
                Dim parForfallstid As New iDB2Parameter("forfallstid", iDB2DbType.iDB2Char)
                parForfallstid.Direction = ParameterDirection.InputOutput
                ' Forced to "00" on the way in, yet read back afterwards, so the result's
                ' Forfallstid holds whatever the program left in this slot.
                parForfallstid.Value = "00"
                Dim parRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                parRegnr.Direction = ParameterDirection.InputOutput
                parRegnr.Value = fakturastatus.Regnr
                Dim parRegnrBeskrivelse As New iDB2Parameter("regnrbeskrivelse", iDB2DbType.iDB2Char)
                parRegnrBeskrivelse.Direction = ParameterDirection.InputOutput
                parRegnrBeskrivelse.Value = fakturastatus.Regnrbeskrivelse
                Dim parBetalerskundenr As New iDB2Parameter("betalerskundenr", iDB2DbType.iDB2Char)
                parBetalerskundenr.Direction = ParameterDirection.InputOutput
                parBetalerskundenr.Value = fakturastatus.BetalersKundenr
                Dim parBetalersnavn As New iDB2Parameter("betalersnavn", iDB2DbType.iDB2Char)
                parBetalersnavn.Direction = ParameterDirection.InputOutput
                parBetalersnavn.Value = fakturastatus.BetalersNavn
                Dim parRetur As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                parRetur.Direction = ParameterDirection.InputOutput
                ' Initial value of the status slot; after execution it holds what the program
                ' wrote, which is copied into Returstatus.
                parRetur.Value = "08"

                ' The blank line before End With has no effect; what matters is that these
                ' seventeen Add calls stay in the program's parameter order.
                With cmd_DB2.Parameters
                    .Add(parOrdreNr)
                    .Add(parOrdredato)
                    .Add(parBelop)
                    .Add(parOrdrestatus)
                    .Add(parOrdretype)
                    .Add(parFakturaFormular)
                    .Add(parKopierAntall)
                    .Add(parKopierFormular)
                    .Add(parSkriverId)
                    .Add(parFakturadato)
                    .Add(parForfallsdato)
                    .Add(parForfallstid)
                    .Add(parRegnr)
                    .Add(parRegnrBeskrivelse)
                    .Add(parBetalerskundenr)
                    .Add(parBetalersnavn)
                    .Add(parRetur)

                End With
                ' If this throws, FinnFakturenr is never called and no FaktureringsStatus is
                ' returned.
                cmd_DB2.ExecuteNonQuery()

                ' Each value is trimmed because iDB2Char output is blank-padded; the field mapping
                ' mirrors the input mapping, so a slot added above needs a matching line here.
                With r
                    .Ordrenr = parOrdreNr.Value.ToString.Trim
                    .Ordredato = parOrdredato.Value.ToString.Trim
                    .Belop = parBelop.Value.ToString.Trim
                    .Ordrestatus = parOrdrestatus.Value.ToString.Trim
                    .Ordretype = parOrdretype.Value.ToString.Trim
                    .FakturaFormular = parFakturaFormular.Value.ToString.Trim
                    .KopierAntall = parKopierAntall.Value.ToString.Trim
                    .KopierFormular = parKopierFormular.Value.ToString.Trim
                    .SkriverId = parSkriverId.Value.ToString.Trim
                    .Fakturadato = parFakturadato.Value.ToString.Trim
                    .Forfallsdato = parForfallsdato.Value.ToString.Trim
                    ' Comes from the program's output, not from the "00" sent in.
                    .Forfallstid = parForfallstid.Value.ToString.Trim
                    .Regnr = parRegnr.Value.ToString.Trim
                    .Regnrbeskrivelse = parRegnrBeskrivelse.Value.ToString.Trim
                    .BetalersKundenr = parBetalerskundenr.Value.ToString.Trim
                    .BetalersNavn = parBetalersnavn.Value.ToString.Trim
                    ' The only place the program's status code reaches the caller. Fakturer itself
                    ' does not inspect it, so callers must check Returstatus to see what the
                    ' program reported.
                    .Returstatus = parRetur.Value.ToString.Trim
                    ' dbp214cl has no invoice number slot; the invoice it wrote has it.
                    .Fakturanr = FinnFakturenr(Bilsalgsordrenr, server)
                End With
            End Using
            ' Holds the program's outputs plus the invoice number from FinnFakturenr, which runs
            ' only after dbp214cl has completed.
            Return r
        End Function

    End Class

End Class

End Namespace
