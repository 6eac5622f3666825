' Wraps IBM i programs and a few tables behind typed calls, grouped into nested classes for the
' backorder register, out-of-stock alerts, stock counting and adjustment, alternative part
' numbers, order and packing-slip receiving, and manual goods receipt. Most methods build an
' iDB2Command on the caller's server.Connection and bind character InputOutput parameters in the
' order of the call's question marks. The connection is borrowed: nothing here opens or closes it.
' A trailing code parameter picks the program's action and then holds its return code. Results
' come back either as result sets read into property classes or as output values copied onto the
' object passed in.
Imports IBM.Data.DB2.iSeries

''' <summary>
''' Only a container for the nested classes, with no members of its own, so callers reach everything
''' through qualified names such as InventoryManager.Varetelling.LagerJustering.
''' </summary>
Public Class InventoryManager
    ''' <summary>
    ''' Backorder register access: reading rows for a customer and part, saving or deleting one row,
    ''' loading that row's quantities, and moving an order to another customer. Every member here
    ''' goes through an ixneRa program call rather than direct table access.
    ''' </summary>
    Public Class RestRegister
        ''' <summary>
        ''' Each member name carries the return code text as a suffix; the mapping itself lives in
        ''' OppdaterKundenrForOrdre, so a new code needs both a member here and a branch there.
        ''' </summary>
        Public Enum OppdaterKundenrForOrdreReturkoder
            Vellykket00
            OrdreIkkeFunnet_i_Rest51
            UkjentFeil99
        End Enum
        ''' <summary>
        ''' One backorder register row. HentRestregister fills every property except AntBestilt and
        ''' AntLevert, which stay Nothing until LastEkstraDetaljer runs; Lagre then sends Varenr,
        ''' Kundenr, Ordrenr, the three quantities and Lagernr back to the same program. All values
        ''' are kept as the untrimmed text the programs deliver.
        ''' </summary>
        Public Class RestregisterItem

            ''''' <summary>
            ''''' Lagrer posten til Iseries.
            ''''' </summary>
            ''''' <param name="slett">Setter denne til true om linjen skal slettes.</param>
            Public Sub Lagre(server As Iseries.Server, Optional slett As Boolean = False)

                ' Saving and deleting share dlp258R with LastEkstraDetaljer; only the value in the
                ' last of the eight positions differs between the three uses.
                Using cmd As New iDB2Command
                    cmd.CommandText = "call ixneRa.dlp258R(?,?,?,?,?,?,?,?)"
                    cmd.Connection = server.Connection

                    ' Properties go out exactly as they stand, so an item taken straight from
                    ' HentRestregister without calling LastEkstraDetaljer binds Nothing in the
                    ' antbest and antlev positions.
                    Dim pVarenr As New iDB2Parameter("varenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Me.Varenr}
                    Dim pKundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Me.Kundenr}
                    Dim pOrdreNr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Me.Ordrenr}
                    Dim pAntBest As New iDB2Parameter("antbest", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Me.AntBestilt}
                    Dim pAntLev As New iDB2Parameter("antlev", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Me.AntLevert}
                    Dim pAntRest As New iDB2Parameter("antrest", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Me.Antall}
                    Dim pLagernr As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Me.Lagernr}
                    Dim pKode As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput}
                    ' 23 is sent only when slett is True; every other call, including one that
                    ' omits the argument, sends 21.
                    If slett = True Then
                        pKode.Value = "23"
                    Else
                        pKode.Value = "21"
                    End If

                    ' With ? markers the provider binds by position, not by the names given to the
                    ' parameters, so the Add order must match the program's parameter list;
                    ' reordering these lines would feed values into the wrong fields.
                    With cmd.Parameters
                        .Add(pVarenr)
                        .Add(pKundenr)
                        .Add(pOrdreNr)
                        .Add(pAntBest)
                        .Add(pAntLev)
                        .Add(pAntRest)
                        .Add(pLagernr)
                        .Add(pKode)
                    End With

                    ' Nothing is read back after the call, so the item keeps its own values
                    ' whatever the program writes into the InputOutput positions, the return code
                    ' included.
                    cmd.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Loads the three quantities for the row identified by Varenr, Kundenr and Ordrenr by
            ''' calling dlp258R with code 01 and blank quantity and warehouse positions. After the
            ''' call, antbest, antlev and antrest are copied into AntBestilt, AntLevert and Antall;
            ''' whatever comes back in the lagernr position is ignored, so Lagernr keeps its earlier
            ''' value.
            ''' </summary>
            Public Sub LastEkstraDetaljer(server As Iseries.Server)
                Using cmd As New iDB2Command
                    cmd.CommandText = "call ixneRa.dlp258R(?,?,?,?,?,?,?,?)"
                    cmd.Connection = server.Connection

                    Dim pVarenr As New iDB2Parameter("varenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Me.Varenr}
                    Dim pKundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Me.Kundenr}
                    Dim pOrdreNr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Me.Ordrenr}
                    Dim pAntBest As New iDB2Parameter("antbest", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    Dim pAntLev As New iDB2Parameter("antlev", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    Dim pAntRest As New iDB2Parameter("antrest", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    Dim pLagernr As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    Dim pKode As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01"}

                    With cmd.Parameters
                        .Add(pVarenr)
                        .Add(pKundenr)
                        .Add(pOrdreNr)
                        .Add(pAntBest)
                        .Add(pAntLev)
                        .Add(pAntRest)
                        .Add(pLagernr)
                        .Add(pKode)
                    End With

                    cmd.ExecuteNonQuery()
                    ' The values are assigned untrimmed through implicit conversion, so any
                    ' padding of the character positions stays in the strings; compare them after
                    ' Trim. Antall takes the antrest position, and Lagre sends Antall back in that
                    ' same position, so a load followed by a save round-trips the value.
                    AntBestilt = pAntBest.Value
                    AntLevert = pAntLev.Value
                    Antall = pAntRest.Value
                End Using
            End Sub

            ''' <summary>
            ''' Quantities and dates are strings too, because the program positions are character
            ''' parameters and result columns are converted to text on assignment; convert before
            ''' doing any arithmetic.
            ''' </summary>
            Public Property Varenr As String
            Public Property Varenavn As String
            Public Property Kundenr As String
            Public Property Dato As String
            Public Property Restkode As String
            Public Property Antall As String
            Public Property Ordrenr As String
            Public Property Lagernr As String
            Public Property Avdeling As String
            Public Property ForventetDato As String
            Public Property BekreftetSelgernr As String
            Public Property AntBestilt As String
            Public Property AntLevert As String

        End Class

        ''' <summary>
        ''' Returns every row dtp0391r yields for the given customer and part number, in the order
        ''' the program delivers them, or an empty list when it yields none. The program takes
        ''' delenr first and kundenr second, the reverse of this method's own parameter order.
        ''' Columns are read by position, so the mapping below must follow the program's column
        ''' layout.
        ''' </summary>
        Public Shared Function HentRestregister(kundenr As String, delenr As String, server As Iseries.Server) As List(Of RestregisterItem)

            Dim retval As New List(Of RestregisterItem)
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dtp0391r(?,?)"
                cmd.Connection = server.Connection

                Dim p0 As New iDB2Parameter("delenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = delenr}
                Dim p1 As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = kundenr}
                cmd.Parameters.Add(p0)
                cmd.Parameters.Add(p1)

                ' The program hands back a result set, so ExecuteReader is used; the two
                ' InputOutput parameters are not read afterwards.
                Dim DR As iDB2DataReader = cmd.ExecuteReader
                Do While DR.Read
                    Dim item As New RestregisterItem
                    With item
                        ' Position 1 goes to Lagernr and 2 to Varenavn, which is not the order in
                        ' which RestregisterItem declares them. Each value is assigned directly
                        ' from the reader, so a database null in any of these columns fails the
                        ' conversion to String instead of becoming an empty string.
                        .Varenr = DR(0)
                        .Lagernr = DR(1)
                        .Varenavn = DR(2)
                        .Kundenr = DR(3)
                        .Dato = DR(4)
                        .Restkode = DR(5)
                        .Antall = DR(6)
                        .Ordrenr = DR(7)
                        .Avdeling = DR(8)
                        .ForventetDato = DR(9)
                        .BekreftetSelgernr = DR(10)
                    End With
                    retval.Add(item)
                Loop
                DR.Close()
                DR = Nothing
            End Using
            Return retval
        End Function

        ''' <summary>
        ''' Moves an order to another customer in the backorder register using code "22". The codes
        ''' "00" and "51" are mapped to their enum members, any other code to UkjentFeil99.
        ''' </summary>
        Public Shared Function OppdaterKundenrForOrdre(ordrenr As String, kundenr As String, server As Iseries.Server) As OppdaterKundenrForOrdreReturkoder
            Using cmd As New iDB2Command
                With cmd
                    .CommandText = "call ixneRa.dtp321r(?,?,?)"
                    .Connection = server.Connection

                    Dim p0 As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ordrenr}
                    Dim p1 As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = kundenr}
                    Dim p2 As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "22"}
                    .Parameters.Add(p0)
                    .Parameters.Add(p1)
                    .Parameters.Add(p2)

                    .ExecuteNonQuery()

                    ' The code is trimmed before the comparisons, so a padded value such as "00 "
                    ' still maps to Vellykket00.
                    Dim returkode As String = p2.Value.ToString.Trim
                    If (returkode = "00") Then
                        Return OppdaterKundenrForOrdreReturkoder.Vellykket00
                    ElseIf (returkode = "51") Then
                        Return OppdaterKundenrForOrdreReturkoder.OrdreIkkeFunnet_i_Rest51
                    Else
                        Return OppdaterKundenrForOrdreReturkoder.UkjentFeil99
                    End If
                End With
            End Using
        End Function

    End Class

    ''' <summary>
    ''' Holds only the UtsolgteDeler alert list.
    ''' </summary>
    Public Class VarselListe
        ''' <summary>
        ''' Reads the out-of-stock alert list that dlp403R produces into VarselListeItem rows.
        ''' </summary>
        Public Class UtsolgteDeler


            ''' <summary>
            ''' One alert row: part data, sales figures, stock, quantities on order and five
            ''' numbered pairs of BestillingsForslag and BestillingAntall. Every value is the
            ''' untrimmed text of its column, assigned by List.
            ''' </summary>
            Public Class VarselListeItem
                Public Property Varenr As String
                Public Property Tekst As String
                Public Property Lokalisering As String
                Public Property Omsetningsgruppe As String
                Public Property Salgs_Siste_12_Mnd As String
                Public Property Salg_Siste_03_Mnd As String
                Public Property Salg_Siste_01_Mnd As String
                Public Property Beholdning As String
                Public Property I_Bestilling As String
                Public Property RestKunder As String
                Public Property BestillingsPunkt As String
                Public Property AntallBestilles As String
                Public Property BestillingsForslag01 As String
                Public Property BestillingAntall01 As String
                Public Property BestillingsForslag02 As String
                Public Property BestillingAntall02 As String
                Public Property BestillingsForslag03 As String
                Public Property BestillingAntall03 As String
                Public Property BestillingsForslag04 As String
                Public Property BestillingAntall04 As String
                Public Property BestillingsForslag05 As String
                Public Property BestillingAntall05 As String
                Public Property Minimumspunkt As String
            End Class

            ''' <summary>
            ''' A List(Of String) under its own name; it adds no members.
            ''' </summary>
            Public Class ListRow
                Inherits List(Of String)
            End Class

            ''' <summary>
            ''' Runs dlp403R with the start date and code 07 and maps each returned row into a
            ''' VarselListeItem; no rows gives an empty list. Columns are positional, and
            ''' Minimumspunkt is read from position 12, ahead of the five suggestion pairs in
            ''' positions 13 to 22, even though the property is declared last.
            ''' </summary>
            Public Shared Function List(fradato As Date, server As Iseries.Server) As List(Of VarselListeItem)
                Dim retval As New List(Of VarselListeItem)
                Using cmd As New iDB2Command
                    cmd.CommandText = "call ixneRa.dlp403R(?,?)"
                    cmd.Connection = server.Connection

                    ' The date reaches the program as ToShortDateString text, which follows the
                    ' current culture of the running thread, so the program must accept the short
                    ' date format of whatever machine runs this code.
                    Dim p0 As New iDB2Parameter("dato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = fradato.ToShortDateString}
                    Dim p1 As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "07"}
                    cmd.Parameters.Add(p0)
                    cmd.Parameters.Add(p1)

                    ' Rows are read in the order dlp403R returns them, and the reader is closed
                    ' before the Using block disposes the command.
                    Dim DR As iDB2DataReader = cmd.ExecuteReader
                    Do While DR.Read
                        Dim item As New VarselListeItem
                        With item
                            .Varenr = DR(0)
                            .Tekst = DR(1)
                            .Lokalisering = DR(2)
                            .Omsetningsgruppe = DR(3)
                            .Salgs_Siste_12_Mnd = DR(4)
                            .Salg_Siste_03_Mnd = DR(5)
                            .Salg_Siste_01_Mnd = DR(6)
                            .Beholdning = DR(7)
                            .I_Bestilling = DR(8)
                            .RestKunder = DR(9)
                            .BestillingsPunkt = DR(10)
                            .AntallBestilles = DR(11)
                            .Minimumspunkt = DR(12)
                            .BestillingsForslag01 = DR(13)
                            .BestillingAntall01 = DR(14)
                            .BestillingsForslag02 = DR(15)
                            .BestillingAntall02 = DR(16)
                            .BestillingsForslag03 = DR(17)
                            .BestillingAntall03 = DR(18)
                            .BestillingsForslag04 = DR(19)
                            .BestillingAntall04 = DR(20)
                            .BestillingsForslag05 = DR(21)
                            .BestillingAntall05 = DR(22)
                        End With
                        retval.Add(item)
                    Loop
                    DR.Close()
                    DR = Nothing
                End Using
                Return retval
            End Function
        End Class

    End Class

    ''' <summary>
    ''' Stock counting: building a count list, listing list headers and lines, printing pages and
    ''' the change report, applying counted values line by line, reading change totals, deleting a
    ''' list and suggesting storage locations. The nested LagerJustering reads and adjusts one
    ''' part's stock outside a list and holds a nested class for order receipts.
    ''' </summary>
    Public Class Varetelling
        ''' <summary>
        ''' HentJuseringInfo and JusterDelenummer both call dlp251R with the same twenty positions;
        ''' the last one carries 01 for reading and 21 for adjusting.
        ''' </summary>
        Public Class LagerJustering
            ''' <summary>
            ''' Snapshot of one part filled by HentJuseringInfo from output positions, every value
            ''' trimmed text. JusterDelenummer does not take this object; it receives its inputs as
            ''' separate arguments.
            ''' </summary>
            Public Class JusteringsInfo
                Public Property Delenummer As String
                Public Property Lagernummer As String
                Public Property Antall_Justeres As String
                Public Property Aarsak As String
                Public Property Selgernr As String
                Public Property Tekst As String
                Public Property Lagerplass As String
                Public Property Beholdning As String
                Public Property Nettopris As String
                Public Property Veilpris As String
                Public Property Salgspris As String
                Public Property Siste_Bestillingsdato As String
                Public Property Sist_Bruktdato As String
                Public Property Siste_Telledato As String
                Public Property Justert_Hittil_I_Aar As String
                Public Property Salg_Denne_Periode As String
                Public Property Salg_Hittil_i_Aar As String
                Public Property Restnotert As String
                Public Property Reservert As String
            End Class
            ''' <summary>
            ''' Fetches the adjustment details for one part. Only delenr, lagernr and the code 01
            ''' carry input; every other position starts blank and is read back after the call, so
            ''' the object reflects whatever the program filled in. When lagernr is omitted it goes
            ''' in as an empty string.
            ''' </summary>
            Public Shared Function HentJuseringInfo(delenr As String, server As Iseries.Server, Optional lagernr As String = "") As JusteringsInfo
                Dim info As New JusteringsInfo
                Using cmd As New iDB2Command
                    With cmd
                        .Connection = server.Connection
                        .CommandText = "call ixneRa.dlp251R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

                        Dim pDelenummer As New iDB2Parameter("delenummer", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = delenr}
                        Dim pLagerNummer As New iDB2Parameter("lagernummer", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = lagernr}
                        ' Output-only positions start as empty strings so each parameter is bound
                        ' with a value before the program fills it.
                        Dim panall_justeres As New iDB2Parameter("antall_justeres", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim paarsak As New iDB2Parameter("aarsak", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim pSelgernr As New iDB2Parameter("selgernr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim ptekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim plagerplass As New iDB2Parameter("lagerplass", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim pbeholdning As New iDB2Parameter("beholdning", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim pnettopris As New iDB2Parameter("nettopris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim pveilpris As New iDB2Parameter("veilpris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim psalgspris As New iDB2Parameter("salgspris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim psiste_bestdato As New iDB2Parameter("siste_bestdato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim psist_bruktdato As New iDB2Parameter("sist_bruktdato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim psiste_telledato As New iDB2Parameter("siste_telledato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim pjustert_hittil_i_aar As New iDB2Parameter("justert_hittil_i_aar", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim psalg_denne_periode As New iDB2Parameter("salg_denne_periode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim psalg_hittil_i_aar As New iDB2Parameter("salg_hittil_i_aar", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim prestnotert As New iDB2Parameter("restnotert", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim preservert As New iDB2Parameter("reservert", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        ' This is the twentieth position, matching the twenty question marks in
                        ' CommandText; adding or dropping a parameter without changing both breaks
                        ' the call.
                        Dim pReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01"}

                        With .Parameters
                            .Add(pDelenummer)
                            .Add(pLagerNummer)
                            .Add(panall_justeres)
                            .Add(paarsak)
                            .Add(pSelgernr)
                            .Add(ptekst)
                            .Add(plagerplass)
                            .Add(pbeholdning)
                            .Add(pnettopris)
                            .Add(pveilpris)
                            .Add(psalgspris)
                            .Add(psiste_bestdato)
                            .Add(psist_bruktdato)
                            .Add(psiste_telledato)
                            .Add(pjustert_hittil_i_aar)
                            .Add(psalg_denne_periode)
                            .Add(psalg_hittil_i_aar)
                            .Add(prestnotert)
                            .Add(preservert)
                            .Add(pReturkode)
                        End With

                        .ExecuteNonQuery()

                        ' Trim removes any padding of the character positions. Delenummer and
                        ' Lagernummer are also taken from the output rather than from the
                        ' arguments, so they show the values the program settled on.
                        With info
                            .Delenummer = pDelenummer.Value.ToString.Trim
                            .Lagernummer = pLagerNummer.Value.ToString.Trim
                            .Antall_Justeres = panall_justeres.Value.ToString.Trim
                            .Aarsak = paarsak.Value.ToString.Trim
                            .Selgernr = pSelgernr.Value.ToString.Trim
                            .Tekst = ptekst.Value.ToString.Trim
                            .Lagerplass = plagerplass.Value.ToString.Trim
                            .Beholdning = pbeholdning.Value.ToString.Trim
                            .Nettopris = pnettopris.Value.ToString.Trim
                            .Veilpris = pveilpris.Value.ToString.Trim
                            .Salgspris = psalgspris.Value.ToString.Trim
                            .Siste_Bestillingsdato = psiste_bestdato.Value.ToString.Trim
                            .Sist_Bruktdato = psist_bruktdato.Value.ToString.Trim
                            .Siste_Telledato = psiste_telledato.Value.ToString.Trim
                            .Justert_Hittil_I_Aar = pjustert_hittil_i_aar.Value.ToString.Trim
                            .Salg_Denne_Periode = psalg_denne_periode.Value.ToString.Trim
                            .Salg_Hittil_i_Aar = psalg_hittil_i_aar.Value.ToString.Trim
                            .Restnotert = prestnotert.Value.ToString.Trim
                            .Reservert = preservert.Value.ToString.Trim
                        End With


                    End With

                End Using
                Return info
            End Function

            ''' <summary>
            ''' Order receipt and order lookup for a dealer id. These are instance methods, unlike
            ''' the Shared members around them, so callers need an instance even though the class
            ''' holds no fields.
            ''' </summary>
            Public Class EDOS
                ''' <summary>
                ''' Header of an order as HentBestillingsoversikt lists it: order number, date and
                ''' line count, all trimmed text. Its lines are fetched separately through
                ''' HentBestillingLinjer into DetaljLinje objects; nothing links the two in code.
                ''' </summary>
                Public Class EDOSBestilling
                    Public Property OrdreNr As String
                    Public Property BestDato As String
                    Public Property Antall_Linjer As String
                    ''' <summary>
                    ''' One order line from HentBestillingLinjer, with every column trimmed and
                    ''' nulls turned into empty strings by ToString.
                    ''' </summary>
                    Public Class DetaljLinje
                        Public Property LinjeNr As String
                        Public Property DeleNr As String
                        Public Property Tekst As String
                        Public Property Antall_Best As String
                        Public Property Antall_Levert As String
                        Public Property Enhetspris As String
                        Public Property SendtDato As String


                    End Class

                End Class

                ''' <summary>
                ''' Runs a receipt in two steps: dlp260R with the order number, dealer id and code
                ''' 06, and only when that returns 00, dlp211R with code 06. The returned string is
                ''' the code of the last step that ran, so 00 means both returned 00, while any
                ''' other value may come from either step. Example: if the first call gives 51, the
                ''' method returns 51 without calling dlp211R.
                ''' </summary>
                Public Function KjorLagerinngangEDOS(edosbestnr As String, forhandlerid As String, server As Iseries.Server) As String
                    Dim returkode As String = ""
                    Using cmd As New iDB2Command
                        cmd.CommandText = "call ixneRa.dlp260R(?,?,?)"
                        cmd.Connection = server.Connection

                        Dim pEdosbestnr As New iDB2Parameter("edosbestnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = edosbestnr}
                        Dim pForhandlerId As New iDB2Parameter("forhandlerid", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = forhandlerid}
                        Dim pKode As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}

                        With cmd.Parameters
                            .Add(pEdosbestnr)
                            .Add(pForhandlerId)
                            .Add(pKode)
                        End With

                        cmd.ExecuteNonQuery()
                        ' The code is trimmed before the 00 test below, so a padded 00 still lets
                        ' the second step run.
                        returkode = pKode.Value.ToString.Trim
                    End Using

                    ' dlp211R with code 06 is the same call KjorManuellLagerinngang makes; here it
                    ' is only reached after the first step returned 00.
                    If returkode = "00" Then
                        Using cmd As New iDB2Command
                            cmd.CommandText = "call ixneRa.dlp211R(?)"
                            cmd.Connection = server.Connection

                            'Kjør ulevert-posteringer
                            Dim pKode2 As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}
                            With cmd.Parameters
                                .Add(pKode2)
                            End With

                            cmd.ExecuteNonQuery()
                            returkode = pKode2.Value.ToString.Trim
                        End Using
                    End If

                    Return returkode
                End Function
                ''' <summary>
                ''' Same two-step pattern as KjorLagerinngangEDOS, with dlp261R taking flexibestnr
                ''' as an extra second position. After a 00 the second step is dlp212R, the program
                ''' KjorBestNr also calls. Returns the trimmed code of the last step that ran.
                ''' </summary>
                Public Function KjorLagerinngangLordevan(edosbestnr As String, flexibestnr As String, forhandlerid As String, server As Iseries.Server) As String
                    Dim returkode As String = ""
                    Using cmd As New iDB2Command
                        cmd.CommandText = "call ixneRa.dlp261R(?,?,?,?)"
                        cmd.Connection = server.Connection

                        Dim pEdosbestnr As New iDB2Parameter("edosbestnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = edosbestnr}
                        Dim pflexibestnr As New iDB2Parameter("flexibestnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = flexibestnr}
                        Dim pForhandlerId As New iDB2Parameter("forhandlerid", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = forhandlerid}
                        Dim pKode As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}
                        With cmd.Parameters
                            .Add(pEdosbestnr)
                            .Add(pflexibestnr)
                            .Add(pForhandlerId)
                            .Add(pKode)
                        End With

                        cmd.ExecuteNonQuery()
                        returkode = pKode.Value.ToString.Trim
                    End Using

                    If returkode = "00" Then
                        Using cmd As New iDB2Command
                            cmd.CommandText = "call ixneRa.dlp212R(?,?,?)"
                            cmd.Connection = server.Connection

                            Dim pbestnr As New iDB2Parameter("bestnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = flexibestnr}
                            ' The pakkseddelnr position also receives flexibestnr, so both first
                            ' positions of dlp212R carry the same number here.
                            Dim ppakkseddelnr As New iDB2Parameter("pakkseddelnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = flexibestnr}
                            Dim pKode As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}
                            With cmd.Parameters
                                .Add(pbestnr)
                                .Add(ppakkseddelnr)
                                .Add(pKode)
                            End With

                            cmd.ExecuteNonQuery()
                            returkode = pKode.Value.ToString.Trim
                        End Using
                    End If

                    Return returkode
                End Function

                ''' <summary>
                ''' Reads the lines of one order from the given data library through dlp027R with
                ''' code 01. Columns are read by position and trimmed, so nulls become empty
                ''' strings; an order with no lines gives an empty list.
                ''' </summary>
                Public Function HentBestillingLinjer(databibliotek As String, bestillingsnr As String, server As Iseries.Server) As List(Of EDOSBestilling.DetaljLinje)
                    Dim retval As New List(Of EDOSBestilling.DetaljLinje)

                    Using cmd As New iDB2Command
                        cmd.CommandText = "call ixneRa.dlp027R(?,?,?)"
                        cmd.Connection = server.Connection

                        ' The library goes first and the order number second; the code 01 goes
                        ' last.
                        Dim pBibl As New iDB2Parameter("bibl", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = databibliotek}
                        Dim pBestnr As New iDB2Parameter("bestnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = bestillingsnr}
                        Dim pKode As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01"}
                        cmd.Parameters.Add(pBibl)
                        cmd.Parameters.Add(pBestnr)
                        cmd.Parameters.Add(pKode)

                        Dim DR As iDB2DataReader = cmd.ExecuteReader
                        Do While DR.Read
                            Dim linje As New EDOSBestilling.DetaljLinje
                            With linje
                                .LinjeNr = DR(0).ToString.Trim
                                .DeleNr = DR(1).ToString.Trim
                                .Tekst = DR(2).ToString.Trim
                                .Antall_Best = DR(3).ToString.Trim
                                .Antall_Levert = DR(4).ToString.Trim
                                .Enhetspris = DR(5).ToString.Trim
                                .SendtDato = DR(6).ToString.Trim
                            End With
                            retval.Add(linje)
                        Loop
                        DR.Close()
                        DR = Nothing
                    End Using

                    Return retval
                End Function
                ''' <summary>
                ''' Lists order headers for a dealer from the given library by calling dlp026R with
                ''' code 06 and reading its result set. HentEdosBibliotek calls the same program
                ''' with the same code but reads the first position back instead of rows.
                ''' </summary>
                Public Function HentBestillingsoversikt(forhandlerID As String, bibliotek As String, server As Iseries.Server) As List(Of EDOSBestilling)
                    Dim retval As New List(Of EDOSBestilling)

                    Using cmd As New iDB2Command
                        cmd.CommandText = "call ixneRa.dlp026R(?,?,?)"
                        cmd.Connection = server.Connection

                        Dim pBibl As New iDB2Parameter("bibl", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = bibliotek}
                        Dim pForhId As New iDB2Parameter("forhid", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = forhandlerID}
                        Dim pKode As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}
                        cmd.Parameters.Add(pBibl)
                        cmd.Parameters.Add(pForhId)
                        cmd.Parameters.Add(pKode)

                        Dim DR As iDB2DataReader = cmd.ExecuteReader
                        Do While DR.Read
                            Dim bestilling As New EDOSBestilling
                            With bestilling
                                .OrdreNr = DR(0).ToString.Trim
                                .BestDato = DR(1).ToString.Trim
                                .Antall_Linjer = DR(2).ToString.Trim
                            End With
                            retval.Add(bestilling)
                        Loop
                        DR.Close()
                        DR = Nothing
                    End Using

                    Return retval
                End Function

                ''' <summary>
                ''' Calls dlp026R with a blank first position and returns that position's trimmed
                ''' output, or an empty string when the program leaves it blank. It is the same
                ''' first position into which HentBestillingsoversikt sends its bibliotek argument.
                ''' </summary>
                Public Function HentEdosBibliotek(forhandlerID As String, server As Iseries.Server) As String
                    Dim retval As String = ""

                    Using cmd As New iDB2Command
                        cmd.CommandText = "call ixneRa.dlp026R(?,?,?)"
                        cmd.Connection = server.Connection

                        Dim pBibl As New iDB2Parameter("databibl", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim pForhId As New iDB2Parameter("forhid", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = forhandlerID}
                        Dim pKode As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}
                        cmd.Parameters.Add(pBibl)
                        cmd.Parameters.Add(pForhId)
                        cmd.Parameters.Add(pKode)

                        ' ExecuteNonQuery is used even though HentBestillingsoversikt reads rows
                        ' from the same program; any result set is ignored and only the first
                        ' position matters.
                        cmd.ExecuteNonQuery()
                        retval = pBibl.Value.ToString.Trim
                    End Using

                    Return retval
                End Function

            End Class
            ''' <summary>
            ''' Sends an adjustment for one part to dlp251R with code 21: part number, optional
            ''' warehouse, quantity and reason, and blank values in every other position. The method
            ''' reads nothing back after the call, not even the return code.
            ''' </summary>
            Public Shared Sub JusterDelenummer(delenr As String, justerantall As Double, aarsak As String, server As Iseries.Server, Optional lagernr As String = "")
                Using cmd As New iDB2Command
                    With cmd
                        .Connection = server.Connection
                        ' Same twenty-position layout as HentJuseringInfo; a change to the
                        ' program's parameter list needs both methods updated together.
                        .CommandText = "call ixneRa.dlp251R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

                        Dim pDelenummer As New iDB2Parameter("delenummer", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = delenr}
                        Dim pLagerNummer As New iDB2Parameter("lagernummer", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = lagernr}
                        ' The Double is bound to a character position without explicit formatting,
                        ' so the provider decides its text form.
                        Dim panall_justeres As New iDB2Parameter("antall_justeres", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = justerantall}
                        Dim paarsak As New iDB2Parameter("aarsak", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = aarsak}
                        Dim pSelgernr As New iDB2Parameter("selgernr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim ptekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim plagerplass As New iDB2Parameter("lagerplass", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim pbeholdning As New iDB2Parameter("beholdning", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim pnettopris As New iDB2Parameter("nettopris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim pveilpris As New iDB2Parameter("veilpris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim psalgspris As New iDB2Parameter("salgspris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim psiste_bestdato As New iDB2Parameter("siste_bestdato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim psist_bruktdato As New iDB2Parameter("sist_bruktdato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim psiste_telledato As New iDB2Parameter("siste_telledato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim pjustert_hittil_i_aar As New iDB2Parameter("justert_hittil_i_aar", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim psalg_denne_periode As New iDB2Parameter("salg_denne_periode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim psalg_hittil_i_aar As New iDB2Parameter("salg_hittil_i_aar", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim prestnotert As New iDB2Parameter("restnotert", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim preservert As New iDB2Parameter("reservert", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                        Dim pReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "21"}

                        With .Parameters
                            .Add(pDelenummer)
                            .Add(pLagerNummer)
                            .Add(panall_justeres)
                            .Add(paarsak)
                            .Add(pSelgernr)
                            .Add(ptekst)
                            .Add(plagerplass)
                            .Add(pbeholdning)
                            .Add(pnettopris)
                            .Add(pveilpris)
                            .Add(psalgspris)
                            .Add(psiste_bestdato)
                            .Add(psist_bruktdato)
                            .Add(psiste_telledato)
                            .Add(pjustert_hittil_i_aar)
                            .Add(psalg_denne_periode)
                            .Add(psalg_hittil_i_aar)
                            .Add(prestnotert)
                            .Add(preservert)
                            .Add(pReturkode)
                        End With

                        .ExecuteNonQuery()

                    End With

                End Using
            End Sub
        End Class
        ''' <summary>
        ''' One count list header as returned by HentVaretellingslistebeskrivelser: list number,
        ''' date and line count.
        ''' </summary>
        Public Class VaretellingslisteBeskrivelse
            ''' <summary>
            ''' _dato starts at the Date default, the same value TurnToDate returns for a
            ''' one-character date, so an unset date and a single-character date look alike.
            ''' </summary>
            Private _listenr As Integer
            Private _dato As Date
            Private _antallLinjer As Integer
            Public Property Listenr As Integer
                Get
                    Return _listenr
                End Get
                Set(value As Integer)
                    _listenr = value
                End Set
            End Property
            Public Property Dato As Date
                Get
                    Return _dato
                End Get
                Set(value As Date)
                    _dato = value
                End Set
            End Property
            Public Property AntallLinjer As Integer
                Get
                    Return _antallLinjer
                End Get
                Set(value As Integer)
                    _antallLinjer = value
                End Set
            End Property
            ''' <summary>
            ''' Joins the list number and the date in the current culture's short format, e.g. list
            ''' 12 becomes "12 - " followed by that date text.
            ''' </summary>
            Public ReadOnly Property DisplayMember As String
                Get
                    Return Listenr.ToString & " - " & Dato.ToShortDateString
                End Get
            End Property
        End Class
        ''' <summary>
        ''' One line of a count list. HentListeLinjer fills both the Oppr_ and Endr_ pairs;
        ''' UtforJustering sends only Endr_lagerplass and Endr_beholdning and, on return code 00,
        ''' replaces them and Endret_dato with what the program wrote back.
        ''' </summary>
        Public Class VaretellingLinje
            ''' <summary>
            ''' The two Date fields start at Date's default, the same value TurnToDate gives for a
            ''' one-character date, so an untouched line and a line loaded with such a date cannot
            ''' be told apart.
            ''' </summary>
            Private _listenr As Integer
            Private _sidenr As Integer
            Private _linjenr As Integer
            Private _varenummer As String
            Private _tekst As String
            Private _oppr_lagerplass As String
            Private _oppr_beholdning As String
            Private _endr_lagerplass As String
            Private _endr_beholdning As String
            Private _lagernr As String
            Private _lagt_ut_dato As Date
            Private _endret_dato As Date
            Private _erEndret As Boolean = False
            Private _gjortInput As Boolean = False
            Public Property GjortInput As Boolean
                Get
                    Return _gjortInput
                End Get
                Set(value As Boolean)
                    _gjortInput = value
                End Set
            End Property
            Public Property ErEndret As Boolean
                Get
                    Return _erEndret
                End Get
                Set(value As Boolean)
                    _erEndret = value
                End Set
            End Property
            Public Property Listenr As Integer
                Get
                    Return _listenr
                End Get
                Set(value As Integer)
                    _listenr = value
                End Set
            End Property
            Public Property Sidenr As Integer
                Get
                    Return _sidenr
                End Get
                Set(value As Integer)
                    _sidenr = value
                End Set
            End Property
            Public Property linjenr As Integer
                Get
                    Return _linjenr
                End Get
                Set(value As Integer)
                    _linjenr = value
                End Set
            End Property
            Public Property Varenummer As String
                Get
                    Return _varenummer
                End Get
                Set(value As String)
                    _varenummer = value
                End Set
            End Property
            Public Property Tekst As String
                Get
                    Return _tekst
                End Get
                Set(value As String)
                    _tekst = value
                End Set
            End Property
            Public Property Oppr_lagerplass As String
                Get
                    Return _oppr_lagerplass
                End Get
                Set(value As String)
                    _oppr_lagerplass = value
                End Set
            End Property
            Public Property Oppr_beholdning As String
                Get
                    Return _oppr_beholdning
                End Get
                Set(value As String)
                    _oppr_beholdning = value
                End Set
            End Property
            Public Property Endr_lagerplass As String
                Get
                    Return _endr_lagerplass
                End Get
                Set(value As String)
                    _endr_lagerplass = value
                End Set
            End Property
            Public Property Endr_beholdning As String
                Get
                    Return _endr_beholdning
                End Get
                Set(value As String)
                    _endr_beholdning = value
                End Set
            End Property
            Public Property Lagernr As String
                Get
                    Return _lagernr
                End Get
                Set(value As String)
                    _lagernr = value
                End Set
            End Property
            Public Property Lagt_ut_dato As Date
                Get
                    Return _lagt_ut_dato
                End Get
                Set(value As Date)
                    _lagt_ut_dato = value
                End Set
            End Property
            Public Property Endret_dato As Date
                Get
                    Return _endret_dato
                End Get
                Set(value As Date)
                    _endret_dato = value
                End Set
            End Property

            ''' <summary>
            ''' Applies one counted line through dlp253R with code 21, sending the list number, part
            ''' number and the Endr_ location and quantity; text, original values, warehouse and
            ''' both dates go in blank. The object changes only when the trimmed return code is 00;
            ''' any other code leaves it as it was.
            ''' </summary>
            Public Sub UtforJustering(server As Iseries.Server)
                Using cmd As New iDB2Command
                    cmd.Connection = server.Connection
                    ' Eleven positions; the line's Lagernr property is not sent, the warehouse
                    ' position goes in blank.
                    cmd.CommandText = "call ixneRa.dlp253R(?,?,?,?,?,?,?,?,?,?,?)"

                    Dim pListenr As New iDB2Parameter("listenummer", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Listenr}
                    Dim pDelenummer As New iDB2Parameter("delenummer", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Varenummer}
                    Dim ptekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    Dim popprinnelig_vareplass As New iDB2Parameter("opprinnelig_vareplass", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    Dim popprinnelig_beholdning As New iDB2Parameter("opprinnelig_beholdning", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    Dim pny_lagerplass As New iDB2Parameter("ny_lagerplass", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Endr_lagerplass}
                    Dim pny_beholdning As New iDB2Parameter("ny_beholdning", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Endr_beholdning}
                    Dim plagernummer As New iDB2Parameter("lagernummer", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    Dim plagt_ut_dato As New iDB2Parameter("lagt_ut_dato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    Dim pendret_dato As New iDB2Parameter("endret_dato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    ' Starts as 21 and holds the program's return code after the call, which
                    ' decides whether the line is updated below.
                    Dim preturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "21"}

                    With cmd.Parameters
                        .Add(pListenr)
                        .Add(pDelenummer)
                        .Add(ptekst)
                        .Add(popprinnelig_vareplass)
                        .Add(popprinnelig_beholdning)
                        .Add(pny_lagerplass)
                        .Add(pny_beholdning)
                        .Add(plagernummer)
                        .Add(plagt_ut_dato)
                        .Add(pendret_dato)
                        .Add(preturkode)
                    End With

                    cmd.ExecuteNonQuery()

                    If preturkode.Value.ToString.Trim = "00" Then
                        ' Taking the values from the parameters instead of keeping what was sent
                        ' leaves the object equal to what the program wrote back; they are
                        ' assigned untrimmed.
                        Endr_beholdning = pny_beholdning.Value
                        Endr_lagerplass = pny_lagerplass.Value
                        ' A blank date or "0" leaves Endret_dato unchanged. Any other text is read
                        ' as yyyymmdd, the form dlp023R gives the same date in.
                        If pendret_dato.Value.ToString.Trim <> "0" AndAlso pendret_dato.Value.ToString.Trim <> "" Then
                            ' A value of any other shape throws FormatException out of this
                            ' method, after the quantity and location above have already been
                            ' updated on the object.
                            Endret_dato = Date.ParseExact(pendret_dato.Value.ToString.Trim, "yyyyMMdd", Nothing)
                        End If
                    End If


                End Using
            End Sub


        End Class
        ''' <summary>
        ''' Prints pages 1 through antallSider of a count list via dlp255CL with blank form code and
        ''' printer id. The program is called twice on the same command, first with code 01 and then
        ''' with the code set to 06. Since the positions are InputOutput, the second call receives
        ''' whatever the first wrote back into them, so any form code or printer id the first call
        ''' fills in carries into the second.
        ''' </summary>
        Public Shared Sub PrintHeleListen(listenr As Integer, antallSider As Integer, server As Iseries.Server)
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dlp255CL(?,?,?,?,?,?)"

                Dim plistenr As New iDB2Parameter("listenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = listenr}
                Dim pfraside As New iDB2Parameter("fraside", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = 1}
                Dim ptilside As New iDB2Parameter("tilside", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = antallSider}
                Dim pformularkode As New iDB2Parameter("formularkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim pskriver_id As New iDB2Parameter("skriver_id", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim preturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01"}

                With cmd.Parameters
                    .Add(plistenr)
                    .Add(pfraside)
                    .Add(ptilside)
                    .Add(pformularkode)
                    .Add(pskriver_id)
                    .Add(preturkode)
                End With
                cmd.ExecuteNonQuery()

                ' Only the code is reset; every other position keeps the first call's output as
                ' its input for the second call.
                preturkode.Value = "06"
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Same two-call sequence as PrintHeleListen for any page range; frasidetall 1 with
        ''' tilsidetall equal to the page count makes the same calls PrintHeleListen does.
        ''' </summary>
        Public Shared Sub PrintSide(listenr As Integer, frasidetall As Integer, tilsidetall As Integer, server As Iseries.Server)
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dlp255CL(?,?,?,?,?,?)"

                Dim plistenr As New iDB2Parameter("listenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = listenr}
                Dim pfraside As New iDB2Parameter("fraside", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = frasidetall}
                Dim ptilside As New iDB2Parameter("tilside", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = tilsidetall}
                Dim pformularkode As New iDB2Parameter("formularkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim pskriver_id As New iDB2Parameter("skriver_id", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim preturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01"}

                With cmd.Parameters
                    .Add(plistenr)
                    .Add(pfraside)
                    .Add(ptilside)
                    .Add(pformularkode)
                    .Add(pskriver_id)
                    .Add(preturkode)
                End With
                cmd.ExecuteNonQuery()

                preturkode.Value = "06"
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Reads yyyyMMdd text: characters 0-3 become the year, 4-5 the month and 6-7 the day, and
        ''' anything after the eighth character is ignored. A one-character value such as "0" gives
        ''' DateTime.MinValue. Any other length below eight throws ArgumentOutOfRangeException from
        ''' Substring, and an impossible month or day throws from the DateTime constructor.
        ''' </summary>
        Private Function TurnToDate(d As String) As Date
            If d.Length = 1 Then
                Return DateTime.MinValue
            Else
                Dim dato As String = d.Substring(0, 4)
                Dim Maaned As String = d.Substring(4, 2)
                Dim aar As String = d.Substring(6, 2)

                Return New DateTime(dato, Maaned, aar)
            End If
        End Function

        ''' <summary>
        ''' Deletes every LTEL row whose ttnrfv equals the list number, with a direct SQL statement
        ''' rather than a program call. The table reference is SystemSettings.LibPath, then .LTEL,
        ''' then a double quote character; that quote must pair with one inside LibPath for the
        ''' statement to parse, the same pattern LagerplassForslag and AlternativtNr use.
        ''' </summary>
        Public Shared Sub SlettTelleliste(listenr As Integer, server As Iseries.Server)
            Dim tabell As String = SystemSettings.LibPath & ".LTEL" & Chr(34)

            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "delete from " & tabell & " where ttnrfv=" & listenr
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Prints list output through dlp254CL with blank form code and printer id, using the same
        ''' two-call sequence as PrintHeleListen: code 01 first, then 06 with the other positions
        ''' carrying the first call's output.
        ''' </summary>
        Public Shared Sub PrintBeholdningsEndring(listenr As Integer, server As Iseries.Server)
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dlp254CL(?,?,?,?)"

                Dim plistenr As New iDB2Parameter("listenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = listenr}
                Dim pformular_kode As New iDB2Parameter("formular_kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim pskriver_id As New iDB2Parameter("skriver_id", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim preturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01"}


                With cmd.Parameters
                    .Add(plistenr)
                    .Add(pformular_kode)
                    .Add(pskriver_id)
                    .Add(preturkode)
                End With
                cmd.ExecuteNonQuery()

                preturkode.Value = "06"
                cmd.ExecuteNonQuery()
            End Using
        End Sub
        ''' <summary>
        ''' Calls dlp401R with list type S and code 06 and keeps only the rows whose trimmed first
        ''' column contains one of two total labels, in result order. Each row is tested against
        ''' both labels, so a row containing both texts is added twice. The labels include a
        ''' trailing space and Contains runs on the trimmed text, so a row that ends with a label is
        ''' not matched.
        ''' </summary>
        Public Shared Function VisBeholdningsEndringsSum(listenr As Integer, server As Iseries.Server) As List(Of String)
            Dim retval As New List(Of String)
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                ' Only the first column of each result row is read.
                cmd.CommandText = "call ixneRa.dlp401R(?,?,?)"

                Dim plistenr As New iDB2Parameter("listenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = listenr}
                Dim pListeType As New iDB2Parameter("listetype", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "S"}
                Dim preturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}


                With cmd.Parameters
                    .Add(plistenr)
                    .Add(pListeType)
                    .Add(preturkode)
                End With
                Dim DR As iDB2DataReader = cmd.ExecuteReader
                Do While DR.Read
                    If DR(0).ToString.Trim.Contains("Sum beholdningsendring ") Then
                        retval.Add(DR(0).ToString.Trim)
                    End If

                    If DR(0).ToString.Trim.Contains("Sum beholdning alle varer ") Then
                        retval.Add(DR(0).ToString.Trim)
                    End If
                Loop
                DR.Close()
                DR = Nothing
            End Using
            Return retval
        End Function
        ''' <summary>
        ''' Reads every line of a count list through dlp023R, sending the list number and sort code
        ''' as text; sort_kode defaults to 1. Columns are read by name, so the program's column
        ''' names must match those used here. Both dates go through TurnToDate, which needs yyyyMMdd
        ''' text or a single character.
        ''' </summary>
        Public Function HentListeLinjer(listenr As Integer, server As Iseries.Server, Optional sort_kode As Integer = 1) As List(Of VaretellingLinje)
            Dim retval As New List(Of VaretellingLinje)

            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dlp023R(?,?)"

                ' The list number and sort code are converted to strings before binding, unlike
                ' the print methods, which bind the Integer directly.
                Dim pListenr As New iDB2Parameter("listenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = listenr.ToString}
                Dim pSorterkode As New iDB2Parameter("sorterings_kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = sort_kode.ToString}

                cmd.Parameters.Add(pListenr)
                cmd.Parameters.Add(pSorterkode)

                Dim dr As iDB2DataReader = cmd.ExecuteReader
                Do While dr.Read
                    Dim linje As New VaretellingLinje
                    With linje
                        ' These assignments rely on implicit conversion, so a null in any of these
                        ' columns fails the assignment; only the two beholdning columns go through
                        ' ToString, which turns a null into an empty string.
                        .Listenr = dr("listenr")
                        .Sidenr = dr("sidenr")
                        .linjenr = dr("linjenr")
                        .Varenummer = dr("varenummer")
                        .Tekst = dr("tekst")
                        .Oppr_lagerplass = dr("oppr_lagerplass")
                        .Oppr_beholdning = dr("oppr_beholdning").ToString
                        .Endr_lagerplass = dr("endr_lagerplass")
                        .Endr_beholdning = dr("endr_beholdning").ToString
                        .Lagernr = dr("lagernr")

                        ' The column values are passed to TurnToDate's String parameter by
                        ' implicit conversion, so a null date column fails here as well.
                        .Lagt_ut_dato = TurnToDate(dr("lagt_ut_dato"))
                        .Endret_dato = TurnToDate(dr("endret_dato"))
                    End With
                    retval.Add(linje)
                Loop
                dr.Close()
                dr = Nothing

            End Using

            Return retval
        End Function


        ''' <summary>
        ''' Lists every count list header that dlp022R returns. The dato column is converted to text
        ''' before TurnToDate, so a numeric column works as long as its text is eight digits or a
        ''' single character; a zero date comes out as DateTime.MinValue.
        ''' </summary>
        Public Function HentVaretellingslistebeskrivelser(server As Iseries.Server) As List(Of VaretellingslisteBeskrivelse)
            Dim retval As New List(Of VaretellingslisteBeskrivelse)

            Using cmd As New iDB2Command
                ' dlp022R takes no parameters and returns its rows as a result set.
                cmd.CommandText = "call ixneRa.dlp022R"
                cmd.Connection = server.Connection
                Dim dr As iDB2DataReader = cmd.ExecuteReader
                Do While dr.Read
                    Dim beskrivelse As New VaretellingslisteBeskrivelse
                    With beskrivelse
                        .Listenr = dr("listenr")
                        .Dato = TurnToDate(dr("dato").ToString)
                        .AntallLinjer = dr("linjer")
                    End With
                    retval.Add(beskrivelse)
                Loop
                dr.Close()
                dr = Nothing
            End Using

            Return retval
        End Function
        ''' <summary>
        ''' Returns the storage locations found for one warehouse in the LAGER table, upper-cased,
        ''' without duplicates and sorted ascending. Grouping by UPPER merges values that differ
        ''' only in case, so "a1" and "A1" come back as one "A1". An unknown warehouse gives an
        ''' empty list.
        ''' </summary>
        Public Shared Function LagerplassForslag(lagernr As String, server As Iseries.Server) As List(Of String)
            Dim TabLager As String
            TabLager = SystemSettings.LibPath & ".LAGER" & Chr(34)
            Dim retval As New List(Of String)

            Using cmd As New iDB2Command
                ' UPPER is applied in the select list, the grouping and the ordering alike, so the
                ' alias llplfv holds the upper-cased text the loop reads; CommandTimeout 0 lifts
                ' the time limit on this query.
                cmd.CommandText = "select UPPER(llplfv) as llplfv from " & TabLager & " where llnrfv=? group by UPPER(llplfv) order by UPPER(llplfv) asc"
                cmd.Connection = server.Connection
                cmd.CommandTimeout = 0
                ' The warehouse is bound as an input-only parameter, since a plain select writes
                ' nothing back.
                cmd.Parameters.Add(New iDB2Parameter("lagernr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.Input, .Value = lagernr})

                Dim DR As iDB2DataReader = cmd.ExecuteReader
                Do While DR.Read
                    retval.Add(DR("llplfv").ToString.Trim)
                Loop
                DR.Close()
                DR = Nothing
            End Using
            Return retval
        End Function

        ''' <summary>
        ''' Selection for LagVaretellingsliste: from and to storage location and minimum stock,
        ''' passed through as text.
        ''' </summary>
        Public Class VaretelleValg
            ''' <summary>
            ''' The fields start as Nothing and LagVaretellingsliste binds them as they are.
            ''' </summary>
            Private _fraLagerplass As String
            Private _tilLagerplass As String
            Private _minimumBeholdning As String

            Public Property FraLagerplass As String
                Get
                    Return _fraLagerplass
                End Get
                Set(value As String)
                    _fraLagerplass = value
                End Set
            End Property

            Public Property TilLagerplass As String
                Get
                    Return _tilLagerplass
                End Get
                Set(value As String)
                    _tilLagerplass = value
                End Set
            End Property

            Public Property Minimumsbeholdning As String
                Get
                    Return _minimumBeholdning
                End Get
                Set(value As String)
                    _minimumBeholdning = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Builds a count list through dlp252CL from the selection, with skriv_liste N, blank
        ''' printer and form code, and code 06. Only the trimmed return code comes back; no list
        ''' number is read from the call.
        ''' </summary>
        Public Shared Function LagVaretellingsliste(valg As VaretelleValg, server As Iseries.Server) As String
            Dim returkode As String = ""
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dlp252CL(?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                Dim pFraLagerplass As New iDB2Parameter("fralagerplass", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = valg.FraLagerplass}
                Dim pTilLagerplass As New iDB2Parameter("tillagerplass", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = valg.TilLagerplass}
                Dim pMinimumsbeholdning As New iDB2Parameter("min_beholdning", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = valg.Minimumsbeholdning}
                Dim plistType As New iDB2Parameter("skriv_liste", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "N"}
                Dim pskriver As New iDB2Parameter("skriver_id", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim pFormularNr As New iDB2Parameter("formular_kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim pRetkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}

                With cmd.Parameters
                    .Add(pFraLagerplass)
                    .Add(pTilLagerplass)
                    .Add(pMinimumsbeholdning)
                    .Add(plistType)
                    .Add(pskriver)
                    .Add(pFormularNr)
                    .Add(pRetkode)
                End With

                cmd.ExecuteNonQuery()
                returkode = pRetkode.Value.ToString.Trim
            End Using
            Return returkode
        End Function

    End Class
    ''' <summary>
    ''' One row of the ALTN table: AlternativTil is the part the row belongs to, Varenr the
    ''' alternative part and DbSequence its position. Those three values together pick the row that
    ''' Slett deletes.
    ''' </summary>
    Public Class AlternativtNr
        ''' <summary>
        ''' The fields start as Nothing; Slett binds an empty string for any of its three key values
        ''' that is still Nothing.
        ''' </summary>
        Private _kode As String
        Private _varenr As String
        Private _txt As String
        Private _dbseq As String
        Private _varegrp As String
        Private _alternativTil As String


        Public Property Kode As String
            Get
                Return _kode
            End Get
            Set(value As String)
                _kode = value
            End Set
        End Property
        Public Property Varenr As String
            Get
                Return _varenr
            End Get
            Set(value As String)
                _varenr = value
            End Set
        End Property
        Public Property Text As String
            Get
                Return _txt
            End Get
            Set(value As String)
                _txt = value
            End Set
        End Property
        Public Property DbSequence As String
            Get
                Return _dbseq
            End Get
            Set(value As String)
                _dbseq = value
            End Set
        End Property
        Public Property Varegruppe As String
            Get
                Return _varegrp
            End Get
            Set(value As String)
                _varegrp = value
            End Set
        End Property
        Public Property AlternativTil As String
            Get
                Return _alternativTil
            End Get
            Set(value As String)
                _alternativTil = value
            End Set
        End Property

        ''' <summary>
        ''' Lists the alternatives for a part ordered by sequence, joining VARE on the alternative's
        ''' number to pick up its text. The join is a left outer join, so an alternative without a
        ''' VARE row still appears, with Text empty because ToString turns the null into an empty
        ''' string. Single quotes are removed from varenr before binding, so a part number that
        ''' contains one is looked up without it.
        ''' </summary>
        Public Shared Function AlternativtNrListe(varenr As String, server As Iseries.Server) As List(Of AlternativtNr)
            varenr = varenr.Replace("'", "")
            Dim retval As New List(Of AlternativtNr)
            Using cmd As New iDB2Command

                Dim tabNr As String = SystemSettings.LibPath & ".ALTN" & Chr(34)
                Dim tabVT As String = SystemSettings.LibPath & ".VARE" & Chr(34)

                ' akodff, avnrff, aseqff, aantff and agrpff are read from the ALTN side and vtxtff
                ' from the joined VARE row, all by name.
                cmd.CommandText = "select * from " & tabNr & " left outer join " & tabVT & " ON vvnrff=aantff " & " where avnrff=? order by aseqff asc"
                cmd.Connection = server.Connection
                cmd.Parameters.Add(New iDB2Parameter("avnrff", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.Input, .Value = varenr})

                Dim DR As iDB2DataReader = cmd.ExecuteReader
                Do While DR.Read
                    Dim alternativ As New AlternativtNr
                    With alternativ
                        .Kode = DR("akodff").ToString.Trim
                        .AlternativTil = DR("avnrff").ToString.Trim
                        .DbSequence = DR("aseqff").ToString.Trim
                        .Varenr = DR("aantff").ToString.Trim
                        .Varegruppe = DR("agrpff").ToString.Trim
                        .Text = DR("vtxtff").ToString.Trim
                    End With
                    retval.Add(alternativ)
                Loop
                DR.Close()
                DR = Nothing
            End Using

            Return retval
        End Function

        ''' <summary>
        ''' Adds alternativtNr as the next alternative of alternativForNr and returns an object
        ''' describing the new row. The sequence is one more than the highest stored aseqff for that
        ''' part, or 1 when there is none: with sequences 1, 2 and 3 stored, the new row gets 4. The
        ''' VARE row of alternativForNr then gets that number in both vseqff and vsmnff.
        ''' </summary>
        Public Shared Function LeggTilAlternativtNr(alternativForNr As String, alternativtNr As String, server As Iseries.Server) As AlternativtNr
            ' Single quotes are stripped from both numbers, as in AlternativtNrListe, and the
            ' stripped values are what gets stored and returned.
            alternativForNr = alternativForNr.Replace("'", "")
            alternativtNr = alternativtNr.Replace("'", "")
            Dim retval As New AlternativtNr
            Using cmd As New iDB2Command
                ' The part is loaded in the current user's warehouse, and only its Parttext is
                ' used, for the returned object; the text is not written to ALTN.
                Dim part As New RentaTec.WorkShop.Parts.Part
                part.Load(alternativtNr, SystemSettings.User_Lagernr, server)
                Dim txt As String = part.Parttext

                ' Kode and Varegruppe are set empty because the insert below writes only avnrff,
                ' aseqff and aantff.
                retval.Kode = ""
                retval.AlternativTil = alternativForNr
                retval.Text = txt
                retval.Varegruppe = ""
                retval.Varenr = alternativtNr

                Dim nesteNr As Integer
                Dim tabNr As String = SystemSettings.LibPath & ".ALTN" & Chr(34)
                Dim tabVT As String = SystemSettings.LibPath & ".VARE" & Chr(34)
                cmd.Connection = server.Connection
                nesteNr = 1
                cmd.CommandText = "select aseqff sek from " & tabNr & " where avnrff=? order by aseqff desc"
                cmd.Parameters.Add(New iDB2Parameter("avnrff", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.Input, .Value = alternativForNr})
                Dim DR As iDB2DataReader = cmd.ExecuteReader
                ' The query sorts descending, so the first row alone holds the highest sequence.
                If DR.Read Then
                    ' CInt needs the stored sequence to be numeric text.
                    nesteNr = CInt(DR("sek")) + 1
                End If
                DR.Close()
                DR = Nothing
                ' The command is reused, so its parameters are cleared before each new statement;
                ' otherwise the next statement would also carry the previous one's values.
                cmd.Parameters.Clear()
                cmd.CommandText = "insert into " & tabNr & " (avnrff,aseqff,aantff) values (?,?,?)"
                cmd.Parameters.Add(New iDB2Parameter("avnrff", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.Input, .Value = alternativForNr})
                cmd.Parameters.Add(New iDB2Parameter("aseqff", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.Input, .Value = nesteNr.ToString})
                cmd.Parameters.Add(New iDB2Parameter("aantff", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.Input, .Value = alternativtNr})
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()

                retval.DbSequence = nesteNr
                ' The sequence goes into the statement as quoted text, and both VARE columns get
                ' the same value, the sequence just inserted.
                cmd.CommandText = "update " & tabVT & " set vseqff='" & nesteNr & "', vsmnff='" & nesteNr & "' where vvnrff=?"
                cmd.Parameters.Add(New iDB2Parameter("vvnrff", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.Input, .Value = alternativForNr})
                cmd.ExecuteNonQuery()
            End Using

            Return retval
        End Function

        ''' <summary>
        ''' Deletes this alternative, matched on AlternativTil, Varenr and DbSequence, then sets
        ''' both sequence columns of that part's VARE row to the highest sequence still stored, or 0
        ''' when none remains. Example: with sequences 1, 2 and 3, deleting 2 leaves 3 as the
        ''' highest, so VARE gets 3; deleting the only row writes 0.
        ''' </summary>
        Public Sub Slett(server As Iseries.Server)
            Dim tabNr As String = SystemSettings.LibPath & ".ALTN" & Chr(34)
            Dim tabVT As String = SystemSettings.LibPath & ".VARE" & Chr(34)
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "delete from " & tabNr & " where avnrff=? and aantff=? and aseqff=?"
                cmd.Parameters.Add(New iDB2Parameter("avnrff", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.Input, .Value = If(AlternativTil, "")})
                cmd.Parameters.Add(New iDB2Parameter("aantff", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.Input, .Value = If(Varenr, "")})
                cmd.Parameters.Add(New iDB2Parameter("aseqff", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.Input, .Value = If(DbSequence, "")})
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()

                Dim DR As iDB2DataReader

                Dim forhSeq As Integer = 0
                cmd.CommandText = "select aseqff as seq from " & tabNr & " where avnrff=? order by aseqff desc"
                cmd.Parameters.Add(New iDB2Parameter("avnrff", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.Input, .Value = If(AlternativTil, "")})
                DR = cmd.ExecuteReader
                ' The value is assigned to an Integer by implicit conversion, so the stored
                ' sequence must be numeric text.
                If DR.Read Then forhSeq = DR("seq")
                DR.Close()
                DR = Nothing
                cmd.Parameters.Clear()

                ' The same value goes into both columns, so the order in which they are listed
                ' does not matter.
                cmd.CommandText = "update " & tabVT & " set vsmnff='" & forhSeq & "', vseqff='" & forhSeq & "' where vvnrff=?"
                cmd.Parameters.Add(New iDB2Parameter("vvnrff", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.Input, .Value = If(AlternativTil, "")})
                cmd.ExecuteNonQuery()

            End Using
        End Sub
    End Class
    ''' <summary>
    ''' Receiving against orders and packing slips: checking whether net price may be changed,
    ''' reading and writing order lines and packing slip lines, turning a packing slip into a work
    ''' file and running or printing it, and listing orders and packing slips.
    ''' </summary>
    Public Class AutoInventoryReg
        Public sharewd As Object

        ''' <summary>
        ''' Asks dlp239R, with code 01, for the net price setting and maps its trimmed value: J
        ''' gives True; N, blank or any other value gives False, since retval starts False and the
        ''' Select has no Case Else.
        ''' </summary>
        Public Shared Function NettoPrisEndringTillat(server As Iseries.Server) As Boolean
            Dim blslnettopris As String = ""
            Dim retval As Boolean = False
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dlp239R(?,?)"
                cmd.Connection = server.Connection

                Dim pnettpriskode As New iDB2Parameter("nettopriskode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim pretkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01"}

                cmd.Parameters.Add(pnettpriskode)
                cmd.Parameters.Add(pretkode)

                cmd.ExecuteNonQuery()
                blslnettopris = pnettpriskode.Value.ToString.Trim

                Select Case blslnettopris
                    Case ""
                        retval = False
                    Case "N"
                        retval = False
                    Case "J"
                        retval = True
                End Select
            End Using

            Return retval
        End Function

        ''' <summary>
        ''' Sends a new quantity for an order line to dlp209R with rest_kode E and code 21.
        ''' bestilldata must hold at least three entries, the part number at 0, the quantity at 1
        ''' and the order number at 2; a shorter array throws before the Try. The result is True
        ''' whenever the call completes without an exception, whatever return code the program
        ''' wrote, and False when it throws.
        ''' </summary>
        Public Function EndreAntall(bestilldata As String(), server As Iseries.Server) As Boolean
            Dim retval As Boolean = False
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dlp209R(?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                ' The positions follow the program's order, with antall fourth, the same layout
                ' UpdateBestilling binds.
                cmd.Parameters.Add(DbHelpers.CreateParameter("delenr", bestilldata(0), ParameterDirection.InputOutput, iDB2DbType.iDB2Char))
                cmd.Parameters.Add(DbHelpers.CreateParameter("tekst", "", ParameterDirection.InputOutput, iDB2DbType.iDB2Char))
                cmd.Parameters.Add(DbHelpers.CreateParameter("bestilt_antall", "", ParameterDirection.InputOutput, iDB2DbType.iDB2Char))
                cmd.Parameters.Add(DbHelpers.CreateParameter("antall", bestilldata(1), ParameterDirection.InputOutput, iDB2DbType.iDB2Char))
                cmd.Parameters.Add(DbHelpers.CreateParameter("bestillingsnr", bestilldata(2), ParameterDirection.InputOutput, iDB2DbType.iDB2Char))
                cmd.Parameters.Add(DbHelpers.CreateParameter("rest_kode", "E", ParameterDirection.InputOutput, iDB2DbType.iDB2Char))
                cmd.Parameters.Add(DbHelpers.CreateParameter("rest_antall", "", ParameterDirection.InputOutput, iDB2DbType.iDB2Char))
                cmd.Parameters.Add(DbHelpers.CreateParameter("rest_pakkseddel", "", ParameterDirection.InputOutput, iDB2DbType.iDB2Char))
                cmd.Parameters.Add(DbHelpers.CreateParameter("antall_lev", "", ParameterDirection.InputOutput, iDB2DbType.iDB2Char))
                cmd.Parameters.Add(DbHelpers.CreateParameter("forventet_leveringsuke", "", ParameterDirection.InputOutput, iDB2DbType.iDB2Char))
                cmd.Parameters.Add(DbHelpers.CreateParameter("returkode", "21", ParameterDirection.InputOutput, iDB2DbType.iDB2Char))

                Try
                    cmd.ExecuteNonQuery()
                    retval = True
                Catch ex As Exception
                    retval = False
                End Try

            End Using
            Return retval
        End Function


        ''' <summary>
        ''' One packing slip line. Every field starts as an empty string, so a partly filled object
        ''' still sends blanks rather than Nothing to dlp210R. Ordrenr and BestVnr are filled only
        ''' by GetPakkseddelLines; UpdatePakkseddel neither sends nor reads them.
        ''' </summary>
        Public Class Pakkseddel
            Private _pakkseddelnr As String = ""
            Private _bestnr As String = ""
            Private _sorteringsvarenr As String = ""
            Private _bestvarenr As String = ""
            Private _sekvens As String = ""
            Private _levvarenr As String = ""
            Private _tekst As String = ""
            Private _bestantall As String = ""
            Private _levantall As String = ""
            Private _nettopris As String = ""
            Private _veilpris As String = ""
            Private _lagernr As String = ""
            Private _selgernr As String = ""
            Private _ordrenr As String = ""
            Private _returnkode As String = ""
            Private _bestvnr As String = ""
            Public Property Pakkseddelnr As String
                Get
                    Return _pakkseddelnr
                End Get
                Set(value As String)
                    _pakkseddelnr = value
                End Set
            End Property

            Public Property Bestillingsnr As String
                Get
                    Return _bestnr
                End Get
                Set(value As String)
                    _bestnr = value
                End Set
            End Property

            Public Property Sorteringsvarenr As String
                Get
                    Return _sorteringsvarenr
                End Get
                Set(value As String)
                    _sorteringsvarenr = value
                End Set
            End Property

            Public Property BestiltVarenr As String
                Get
                    Return _bestvarenr
                End Get
                Set(value As String)
                    _bestvarenr = value
                End Set
            End Property

            Public Property Sekvens As String
                Get
                    Return _sekvens
                End Get
                Set(value As String)
                    _sekvens = value
                End Set
            End Property

            Public Property LevertVarenr As String
                Get
                    Return _levvarenr
                End Get
                Set(value As String)
                    _levvarenr = value
                End Set
            End Property

            Public Property Tekst As String
                Get
                    Return _tekst
                End Get
                Set(value As String)
                    _tekst = value
                End Set
            End Property

            Public Property BestiltAntall As String
                Get
                    Return _bestantall
                End Get
                Set(value As String)
                    _bestantall = value
                End Set
            End Property

            Public Property LevertAntall As String
                Get
                    Return _levantall
                End Get
                Set(value As String)
                    _levantall = value
                End Set
            End Property

            Public Property Nettopris As String
                Get
                    Return _nettopris
                End Get
                Set(value As String)
                    _nettopris = value
                End Set
            End Property

            Public Property Veilpris As String
                Get
                    Return _veilpris
                End Get
                Set(value As String)
                    _veilpris = value
                End Set
            End Property

            Public Property Lagernr As String
                Get
                    Return _lagernr
                End Get
                Set(value As String)
                    _lagernr = value
                End Set
            End Property

            Public Property Selgernr As String
                Get
                    Return _selgernr
                End Get
                Set(value As String)
                    _selgernr = value
                End Set
            End Property

            Public Property Ordrenr As String
                Get
                    Return _ordrenr
                End Get
                Set(value As String)
                    _ordrenr = value
                End Set
            End Property

            Public Property Returkode As String
                Get
                    Return _returnkode
                End Get
                Set(value As String)
                    _returnkode = value
                End Set
            End Property
            Public Property BestVnr As String
                Get
                    Return _bestvnr
                End Get
                Set(value As String)
                    _bestvnr = value
                End Set
            End Property

        End Class
        ''' <summary>
        ''' One order line exchanged with dlp209R by UpdateBestilling; fields start empty so unset
        ''' values go out as blanks. Returkode is filled only when UpdateBestilling runs in read
        ''' mode.
        ''' </summary>
        Public Class Bestilling
            Private _delenr As String = ""
            Private _tekst As String = ""
            Private _bestAnt As String = ""
            Private _antall As String = ""
            Private _bestnr As String = ""
            Private _restkode As String = ""
            Private _restAnt As String = ""
            Private _restPakkseddel As String = ""
            Private _antLev As String = ""
            Private _forventetLevUke As String = ""
            Private _returkode As String = ""
            Public Property Delenr As String
                Get
                    Return _delenr
                End Get
                Set(value As String)
                    _delenr = value
                End Set
            End Property

            Public Property Tekst As String
                Get
                    Return _tekst
                End Get
                Set(value As String)
                    _tekst = value
                End Set
            End Property

            Public Property BestAnt As String
                Get
                    Return _bestAnt
                End Get
                Set(value As String)
                    _bestAnt = value
                End Set
            End Property

            Public Property Antall As String
                Get
                    Return _antall
                End Get
                Set(value As String)
                    _antall = value
                End Set
            End Property

            Public Property BestNr As String
                Get
                    Return _bestnr
                End Get
                Set(value As String)
                    _bestnr = value
                End Set
            End Property

            Public Property RestKode As String
                Get
                    Return _restkode
                End Get
                Set(value As String)
                    _restkode = value
                End Set
            End Property

            Public Property RestAnt As String
                Get
                    Return _restAnt
                End Get
                Set(value As String)
                    _restAnt = value
                End Set
            End Property

            Public Property RestPakkseddel As String
                Get
                    Return _restPakkseddel
                End Get
                Set(value As String)
                    _restPakkseddel = value
                End Set
            End Property

            Public Property AntLev As String
                Get
                    Return _antLev
                End Get
                Set(value As String)
                    _antLev = value
                End Set
            End Property

            Public Property ForventetLevUke As String
                Get
                    Return _forventetLevUke
                End Get
                Set(value As String)
                    _forventetLevUke = value
                End Set
            End Property

            Public Property Returkode As String
                Get
                    Return _returkode
                End Get
                Set(value As String)
                    _returkode = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Calls dlp231R with the order number and code 24 and returns the trimmed return code.
        ''' </summary>
        Public Function DeleteBestilling(bestnr As String, server As Iseries.Server) As String
            Dim retval As String = ""

            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dlp231R(?,?)"
                cmd.Connection = server.Connection

                Dim pBestnr As New iDB2Parameter("bestnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = bestnr}
                Dim pRetkode As New iDB2Parameter("retkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "24"}

                cmd.Parameters.Add(pBestnr)
                cmd.Parameters.Add(pRetkode)

                cmd.ExecuteNonQuery()
                retval = pRetkode.Value.ToString.Trim
            End Using

            Return retval
        End Function

        ''' <summary>
        ''' Reads or writes one order line through dlp209R. Besides the quantity recalculation below,
        ''' read mode copies the call's outputs back into best, as UpdatePakkseddel does.
        ''' </summary>
        Public Function UpdateBestilling(ByRef best As Bestilling, server As Iseries.Server, Optional readData As Boolean = False) As String
            Dim retval As String = ""
            Dim retkode As String = "21"

            ' Read mode sends 01; otherwise 21 goes out and best changes only through the quantity
            ' recalculation below.
            If readData = True Then retkode = "01"


            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dlp209R(?,?,?,?,?,?,?,?,?,?,?)"

                Dim pDelenr As New iDB2Parameter("delenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = best.Delenr}
                Dim pTekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = best.Tekst}
                Dim pBestAnt As New iDB2Parameter("bestant", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = best.BestAnt}
                Dim pBestnr As New iDB2Parameter("bestnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = best.BestNr}
                Dim pRestkode As New iDB2Parameter("restkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = best.RestKode}
                Dim pRestant As New iDB2Parameter("restant", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput}
                ' The rest quantity is sent only for RestKode R; for any other code the program
                ' receives 0 in that position whatever best.RestAnt holds.
                If best.RestKode = "R" Then
                    pRestant.Value = best.RestAnt
                Else
                    pRestant.Value = "0"
                End If

                'Dirty hack...
                If best.RestKode <> "A" AndAlso IsNumeric(best.RestAnt) AndAlso CDec(best.RestAnt) < CDec(best.BestAnt) Then
                    best.Antall = CDec(best.BestAnt) - CDec(best.RestAnt)
                End If

                Dim pAntall As New iDB2Parameter("antall", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = best.Antall}
                Dim prestpakkseddel As New iDB2Parameter("restpakkseddel", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = best.RestPakkseddel}
                Dim pAntlev As New iDB2Parameter("antlev", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = best.AntLev}
                Dim pForventLevUke As New iDB2Parameter("forvlevuke", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = best.ForventetLevUke}
                Dim pRetkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = retkode}

                ' The Add order differs from the declaration order: antall goes fourth, between
                ' bestant and bestnr, following the program's positions.
                With cmd.Parameters
                    .Add(pDelenr)
                    .Add(pTekst)
                    .Add(pBestAnt)
                    .Add(pAntall)
                    .Add(pBestnr)
                    .Add(pRestkode)
                    .Add(pRestant)
                    .Add(prestpakkseddel)
                    .Add(pAntlev)
                    .Add(pForventLevUke)
                    .Add(pRetkode)
                End With

                cmd.ExecuteNonQuery()
                If readData = True Then
                    With best
                        .Delenr = pDelenr.Value.ToString
                        .Tekst = pTekst.Value.ToString
                        .BestAnt = pBestAnt.Value.ToString
                        .Antall = pAntall.Value.ToString
                        .BestNr = pBestnr.Value.ToString
                        .RestKode = pRestkode.Value.ToString
                        .RestAnt = pRestant.Value.ToString
                        .RestPakkseddel = prestpakkseddel.Value.ToString
                        .AntLev = pAntlev.Value.ToString
                        .ForventetLevUke = pForventLevUke.Value.ToString
                        .Returkode = pRetkode.Value.ToString
                    End With
                End If
                ' The code is assigned without ToString or Trim, so any padding stays; compare it
                ' after Trim.
                retval = pRetkode.Value
            End Using

            Return retval
        End Function

        ''' <summary>
        ''' Returns one list of five untrimmed strings per row that dlp013r yields for levnr, in
        ''' column order; callers index into each inner list by position.
        ''' </summary>
        Public Function HentBestillingsNummerList(levnr As String, server As Iseries.Server) As List(Of List(Of String))
            Dim retval As New List(Of List(Of String))

            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                ' levnr is the only position; the rows come from the result set.
                cmd.CommandText = "call ixneRa.dlp013r(?)"

                Dim pLevnr As New iDB2Parameter("levnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = levnr}
                cmd.Parameters.Add(pLevnr)
                Dim DR As iDB2DataReader = cmd.ExecuteReader
                Do While DR.Read
                    Dim rad As New List(Of String)
                    With rad
                        .Add(DR(0).ToString)
                        .Add(DR(1).ToString)
                        .Add(DR(2).ToString)
                        .Add(DR(3).ToString)
                        .Add(DR(4).ToString)
                    End With
                    retval.Add(rad)
                Loop
                DR.Close()
                DR = Nothing
            End Using

            Return retval
        End Function
        ''' <summary>
        ''' Reads the eighteen columns of each dlp006R row for one order number into a list of
        ''' untrimmed strings. A result set with fewer than eighteen columns makes the positional
        ''' reads throw.
        ''' </summary>
        Public Function HentBestillingsNummer(bestnr As String, server As Iseries.Server) As List(Of List(Of String))
            Dim retval As New List(Of List(Of String))

            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dlp006R(?)"
                cmd.Connection = server.Connection

                Dim pBestnr As New iDB2Parameter("bestnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = bestnr}
                cmd.Parameters.Add(pBestnr)
                Dim DR As iDB2DataReader = cmd.ExecuteReader
                Do While DR.Read
                    Dim rad As New List(Of String)
                    With rad
                        .Add(DR(0).ToString)
                        .Add(DR(1).ToString)
                        .Add(DR(2).ToString)
                        .Add(DR(3).ToString)
                        .Add(DR(4).ToString)
                        .Add(DR(5).ToString)
                        .Add(DR(6).ToString)
                        .Add(DR(7).ToString)
                        .Add(DR(8).ToString)
                        .Add(DR(9).ToString)
                        .Add(DR(10).ToString)
                        .Add(DR(11).ToString)
                        .Add(DR(12).ToString)
                        .Add(DR(13).ToString)
                        .Add(DR(14).ToString)
                        .Add(DR(15).ToString)
                        .Add(DR(16).ToString)
                        .Add(DR(17).ToString)
                    End With
                    retval.Add(rad)
                Loop
            End Using

            Return retval
        End Function

        ''' <summary>
        ''' Asks dlp213R, with code 22, for the work file of a packing slip. On 00 the trimmed work
        ''' file name is returned; for 51, 61 and 99 a Norwegian message starting with that code is
        ''' returned instead, and any other code gives an empty string. AddPakkseddelToStore makes
        ''' the same call but returns the code and hands the work file back by reference.
        ''' </summary>
        Public Shared Function HentPakkseddelArbFil(pakkseddelnr As String, server As Iseries.Server) As String
            Dim retval As String = ""

            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dlp213R(?,?,?)"
                cmd.Connection = server.Connection

                Dim pPakkseddelnr As New iDB2Parameter("pakkseddelnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddelnr}
                Dim pArbfil As New iDB2Parameter("arbfil", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim pReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "22"}

                With cmd.Parameters
                    .Add(pPakkseddelnr)
                    .Add(pArbfil)
                    .Add(pReturkode)
                End With

                cmd.ExecuteNonQuery()

                Dim returkode As String = pReturkode.Value.ToString.Trim
                ' The code is compared trimmed, so padding does not hide a match.
                If returkode = "00" Then
                    retval = pArbfil.Value.ToString.Trim
                ElseIf returkode = "51" Then
                    retval = "51 - pakkseddelnr ikke funnet."
                ElseIf returkode = "61" Then
                    retval = "61 - feil i navn på arbeidsfil."
                ElseIf returkode = "99" Then
                    retval = "99 - generell feil."
                End If

            End Using

            Return retval
        End Function

        ''' <summary>
        ''' Sends a work file name to dlp245R with code 06 and returns the trimmed return code.
        ''' </summary>
        Public Shared Function BestillPakkseddelUtskrift(arbfil As String, server As Iseries.Server) As String
            Dim retval As String = ""
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dlp245R(?,?)"
                cmd.Connection = server.Connection

                Dim pArbfil As New iDB2Parameter("arbfil", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = arbfil}
                Dim pKode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}

                cmd.Parameters.Add(pArbfil)
                cmd.Parameters.Add(pKode)
                cmd.ExecuteNonQuery()
                retval = pKode.Value.ToString.Trim
            End Using


            Return retval
        End Function

        ''' <summary>
        ''' Reads or writes one packing slip line through dlp210R, with code 01 when readData is
        ''' True and 21 otherwise. In read mode every position, the key fields included, is copied
        ''' back untrimmed into pakkseddel; in write mode the object is left as it was. The return
        ''' code is returned untrimmed.
        ''' </summary>
        Public Function UpdatePakkseddel(ByRef pakkseddel As Pakkseddel, server As Iseries.Server, Optional readData As Boolean = False) As String
            Dim retval As String = ""
            Dim retkode As String = "21"

            If readData = True Then retkode = "01"


            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dlp210R(?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

                Dim pPakkseddelnr As New iDB2Parameter("pakkseddelnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.Pakkseddelnr}
                Dim pBestnr As New iDB2Parameter("bestnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.Bestillingsnr}
                Dim psortvarenr As New iDB2Parameter("sortvarenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.Sorteringsvarenr}
                Dim pBestvarenr As New iDB2Parameter("bestvarenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.BestiltVarenr}
                Dim psekvens As New iDB2Parameter("sekvens", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.Sekvens}
                Dim plevvarenr As New iDB2Parameter("levvarenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.LevertVarenr}
                Dim ptekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.Tekst}
                Dim pbestantall As New iDB2Parameter("bestant", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.BestiltAntall}
                Dim plevantall As New iDB2Parameter("levant", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.LevertAntall}
                Dim pnettopris As New iDB2Parameter("nettopris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.Nettopris}
                Dim pveilpris As New iDB2Parameter("veilpris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.Veilpris}
                Dim plagernr As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.Lagernr}
                Dim pselgernr As New iDB2Parameter("selgernr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakkseddel.Selgernr}
                Dim pretkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = retkode}

                With cmd.Parameters
                    .Add(pPakkseddelnr)
                    .Add(pBestnr)
                    .Add(psortvarenr)
                    .Add(pBestvarenr)
                    .Add(psekvens)
                    .Add(plevvarenr)
                    .Add(ptekst)
                    .Add(pbestantall)
                    .Add(plevantall)
                    .Add(pnettopris)
                    .Add(pveilpris)
                    .Add(plagernr)
                    .Add(pselgernr)
                    .Add(pretkode)
                End With

                cmd.ExecuteNonQuery()

                If readData = True Then
                    With pakkseddel
                        .Bestillingsnr = pBestnr.Value.ToString
                        .BestiltAntall = pbestantall.Value.ToString
                        .BestiltVarenr = pBestvarenr.Value.ToString
                        .Lagernr = plagernr.Value.ToString
                        .LevertAntall = plevantall.Value.ToString
                        .LevertVarenr = plevvarenr.Value.ToString
                        .Nettopris = pnettopris.Value.ToString
                        .Pakkseddelnr = pPakkseddelnr.Value.ToString
                        .Returkode = pretkode.Value.ToString
                        .Sekvens = psekvens.Value.ToString
                        .Selgernr = pselgernr.Value.ToString
                        .Sorteringsvarenr = psortvarenr.Value.ToString
                        .Tekst = ptekst.Value.ToString
                        .Veilpris = pveilpris.Value.ToString
                    End With
                End If

                retval = pretkode.Value.ToString
            End Using

            Return retval
        End Function

        ''' <summary>
        ''' Calls dlp213R with code 22, the same call HentPakkseddelArbFil makes, but returns the
        ''' untrimmed code and writes the work file position back into arbfil whatever the code is.
        ''' The value the caller passes in arbfil is sent as the input for that position.
        ''' </summary>
        Public Function AddPakkseddelToStore(pakksnr As String, server As Iseries.Server, ByRef arbfil As String) As String
            Dim retval As String = ""

            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dlp213R(?,?,?)"

                Dim ppakksnr As New iDB2Parameter("pakksnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakksnr}
                Dim parbfil As New iDB2Parameter("arbeidsfil", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = arbfil}
                Dim pretkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "22"}


                cmd.Parameters.Add(ppakksnr)
                cmd.Parameters.Add(parbfil)
                cmd.Parameters.Add(pretkode)

                cmd.ExecuteNonQuery()
                ' arbfil receives the raw position value through implicit conversion, padding
                ' included.
                arbfil = parbfil.Value
                retval = pretkode.Value.ToString
            End Using

            Return retval
        End Function

        ''' <summary>
        ''' Sends a work file to dlp215R with code 06 and returns the untrimmed return code.
        ''' </summary>
        Public Function KjorPakkseddel(arbfil As String, server As Iseries.Server) As String
            Dim retval As String = ""
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dlp215R(?,?)"
                cmd.Connection = server.Connection
                Dim parbfil As New iDB2Parameter("arbfil", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = arbfil}
                Dim pRetkode As New iDB2Parameter("retur", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}
                cmd.Parameters.Add(parbfil)
                cmd.Parameters.Add(pRetkode)
                cmd.ExecuteNonQuery()
                retval = pRetkode.Value.ToString
            End Using


            Return retval
        End Function

        ''' <summary>
        ''' Calls dlp212R with the order number, levfaktnr and code 06; KjorLagerinngangLordevan
        ''' calls the same program as its second step, with one number in both first positions.
        ''' </summary>
        Public Function KjorBestNr(bestnr As String, levfaktnr As String, server As Iseries.Server) As String
            Dim retval As String = ""

            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dlp212R(?,?,?)"
                Dim pBestnr As New iDB2Parameter("bestnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = bestnr}
                Dim pLevfaktnr As New iDB2Parameter("levfaktnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = levfaktnr}
                Dim pRetkode As New iDB2Parameter("retur", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}

                cmd.Parameters.Add(pBestnr)
                cmd.Parameters.Add(pLevfaktnr)
                cmd.Parameters.Add(pRetkode)
                cmd.ExecuteNonQuery()

                ' Assigned from the parameter without ToString or Trim, so the code keeps any
                ' padding.
                retval = pRetkode.Value
            End Using

            Return retval
        End Function

        ''' <summary>
        ''' Lists packing slips from dlp007R, which takes no parameters, as rows of three trimmed
        ''' strings in column order.
        ''' </summary>
        Public Function ListPakksedler(server As Iseries.Server) As List(Of List(Of String))
            Dim retval As New List(Of List(Of String))
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dlp007R"
                cmd.Connection = server.Connection
                Dim dr As iDB2DataReader = cmd.ExecuteReader
                Do While dr.Read
                    Dim rad As New List(Of String)
                    With rad
                        .Add(dr(0).ToString.Trim)
                        .Add(dr(1).ToString.Trim)
                        .Add(dr(2).ToString.Trim)
                    End With
                    retval.Add(rad)
                Loop
                dr.Close()
                dr = Nothing
            End Using

            Return retval
        End Function

        ''' <summary>
        ''' Reads the lines of one packing slip from dlp008R into Pakkseddel objects, mapping
        ''' thirteen columns by position. Any exception, from the call or from reading a row, is
        ''' caught and discarded, and the lines read up to that point are returned, so an empty list
        ''' results both when there are no lines and when the call fails.
        ''' </summary>
        Public Function GetPakkseddelLines(pakksnr As String, server As Iseries.Server) As List(Of Pakkseddel)
            Dim retval As New List(Of Pakkseddel)
            Try
                Using cmd As New iDB2Command
                    cmd.CommandText = "call ixneRa.dlp008R(?)"
                    cmd.Connection = server.Connection
                    Dim ppakksnr As New iDB2Parameter("pnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = pakksnr}
                    cmd.Parameters.Add(ppakksnr)
                    Dim dr As iDB2DataReader = cmd.ExecuteReader
                    Do While dr.Read
                        Dim linje As New Pakkseddel
                        With linje
                            .BestiltVarenr = dr(0).ToString
                            .LevertVarenr = dr(1).ToString
                            .Tekst = dr(2).ToString
                            .BestiltAntall = dr(3).ToString
                            .LevertAntall = dr(4).ToString
                            .Bestillingsnr = dr(5).ToString
                            .Nettopris = dr(6).ToString
                            .Veilpris = dr(7).ToString
                            .Pakkseddelnr = dr(8).ToString
                            .Ordrenr = dr(9).ToString
                            .Sorteringsvarenr = dr(10).ToString
                            .Sekvens = dr(11).ToString
                            ' No column is mapped to Selgernr, so it is set blank explicitly; a
                            ' later UpdatePakkseddel with this line sends that blank.
                            .Selgernr = ""
                            .BestVnr = dr(12).ToString
                            retval.Add(linje)
                        End With
                    Loop
                    dr.Close()
                    dr = Nothing
                End Using
            Catch ex As Exception

            End Try
            Return retval
        End Function

    End Class
    ''' <summary>
    ''' Manual goods receipt: single lines go through dlp208R, written by AddInventoryLine with code
    ''' 21 or read by GetInventoryLineInfo with code 01, and KjorManuellLagerinngang runs dlp211R.
    ''' </summary>
    Public Class ManualInventoryReg
        ''' <summary>
        ''' Sends all seventeen input fields of Inventory with code 21, then overwrites every field,
        ''' Returkode included, with the program's trimmed output, so afterwards the object shows
        ''' what the program wrote back rather than what was sent.
        ''' </summary>
        Public Sub AddInventoryLine(ByRef Inventory As Inventory, server As Iseries.Server)
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dlp208R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                Dim pDelenr As New iDB2Parameter("delenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Delenr}
                Dim pTekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Tekst}
                Dim pAntall As New iDB2Parameter("antall", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Antall}
                Dim pLev_Faktnr As New iDB2Parameter("lev_faktnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Lev_Faktnr}
                Dim pBestnr As New iDB2Parameter("bestnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Bestnr}
                Dim pRestkode As New iDB2Parameter("restkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Restkode}
                Dim pRestantall As New iDB2Parameter("restantall", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Restantall}
                Dim pRestpakksnr As New iDB2Parameter("restpakksnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Restpakksnr}
                Dim pAntlevert As New iDB2Parameter("antlevert", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.AntLevert}
                Dim pForvlevuke As New iDB2Parameter("forvlevuke", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.ForventLevUke}
                Dim pLagerplass As New iDB2Parameter("lagerplass", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Lagerplass}
                Dim pNettopris As New iDB2Parameter("nettopris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Nettopris}
                Dim pVeilpris As New iDB2Parameter("veilpris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Veilpris}
                Dim pSalgspris As New iDB2Parameter("salgspris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Salgspris}
                Dim pBeholdning As New iDB2Parameter("beholdning", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Beholdning}
                Dim pLagernr As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Lagernr}
                Dim pSelgernr As New iDB2Parameter("selgernr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Selgernr}
                ' Code 21 here; GetInventoryLineInfo sends 01 into the same position and is
                ' otherwise identical.
                Dim pReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "21"}

                With cmd.Parameters
                    .Add(pDelenr)
                    .Add(pTekst)
                    .Add(pAntall)
                    .Add(pLev_Faktnr)
                    .Add(pBestnr)
                    .Add(pRestkode)
                    .Add(pRestantall)
                    .Add(pRestpakksnr)
                    .Add(pAntlevert)
                    .Add(pForvlevuke)
                    .Add(pLagerplass)
                    .Add(pNettopris)
                    .Add(pVeilpris)
                    .Add(pSalgspris)
                    .Add(pBeholdning)
                    .Add(pLagernr)
                    .Add(pSelgernr)
                    .Add(pReturkode)
                End With

                cmd.ExecuteNonQuery()
                ' Every field is replaced, so a value the caller set survives only if the program
                ' writes it back into its position.
                With Inventory
                    .Delenr = pDelenr.Value.ToString.Trim
                    .Tekst = pTekst.Value.ToString.Trim
                    .Antall = pAntall.Value.ToString.Trim
                    .Lev_Faktnr = pLev_Faktnr.Value.ToString.Trim
                    .Bestnr = pBestnr.Value.ToString.Trim
                    .Restkode = pRestkode.Value.ToString.Trim
                    .Restantall = pRestantall.Value.ToString.Trim
                    .Restpakksnr = pRestpakksnr.Value.ToString.Trim
                    .AntLevert = pAntlevert.Value.ToString.Trim
                    .ForventLevUke = pForvlevuke.Value.ToString.Trim
                    .Lagerplass = pLagerplass.Value.ToString.Trim
                    .Nettopris = pNettopris.Value.ToString.Trim
                    .Veilpris = pVeilpris.Value.ToString.Trim
                    .Salgspris = pSalgspris.Value.ToString.Trim
                    .Beholdning = pBeholdning.Value.ToString.Trim
                    .Lagernr = pLagernr.Value.ToString.Trim
                    .Selgernr = pSelgernr.Value.ToString.Trim
                    .Returkode = pReturkode.Value.ToString.Trim
                End With


            End Using
        End Sub
        ''' <summary>
        ''' Identical to AddInventoryLine except for code 01; the current field values still go in
        ''' as inputs, and all of them are then replaced by the trimmed outputs.
        ''' </summary>
        Public Sub GetInventoryLineInfo(ByRef Inventory As Inventory, server As Iseries.Server)
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dlp208R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                Dim pDelenr As New iDB2Parameter("delenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Delenr}
                Dim pTekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Tekst}
                Dim pAntall As New iDB2Parameter("antall", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Antall}
                Dim pLev_Faktnr As New iDB2Parameter("lev_faktnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Lev_Faktnr}
                Dim pBestnr As New iDB2Parameter("bestnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Bestnr}
                Dim pRestkode As New iDB2Parameter("restkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Restkode}
                Dim pRestantall As New iDB2Parameter("restantall", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Restantall}
                Dim pRestpakksnr As New iDB2Parameter("restpakksnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Restpakksnr}
                Dim pAntlevert As New iDB2Parameter("antlevert", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.AntLevert}
                Dim pForvlevuke As New iDB2Parameter("forvlevuke", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.ForventLevUke}
                Dim pLagerplass As New iDB2Parameter("lagerplass", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Lagerplass}
                Dim pNettopris As New iDB2Parameter("nettopris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Nettopris}
                Dim pVeilpris As New iDB2Parameter("veilpris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Veilpris}
                Dim pSalgspris As New iDB2Parameter("salgspris", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Salgspris}
                Dim pBeholdning As New iDB2Parameter("beholdning", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Beholdning}
                Dim pLagernr As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Lagernr}
                Dim pSelgernr As New iDB2Parameter("selgernr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = Inventory.Selgernr}
                Dim pReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01"}

                With cmd.Parameters
                    .Add(pDelenr)
                    .Add(pTekst)
                    .Add(pAntall)
                    .Add(pLev_Faktnr)
                    .Add(pBestnr)
                    .Add(pRestkode)
                    .Add(pRestantall)
                    .Add(pRestpakksnr)
                    .Add(pAntlevert)
                    .Add(pForvlevuke)
                    .Add(pLagerplass)
                    .Add(pNettopris)
                    .Add(pVeilpris)
                    .Add(pSalgspris)
                    .Add(pBeholdning)
                    .Add(pLagernr)
                    .Add(pSelgernr)
                    .Add(pReturkode)
                End With

                cmd.ExecuteNonQuery()
                With Inventory
                    .Delenr = pDelenr.Value.ToString.Trim
                    .Tekst = pTekst.Value.ToString.Trim
                    .Antall = pAntall.Value.ToString.Trim
                    .Lev_Faktnr = pLev_Faktnr.Value.ToString.Trim
                    .Bestnr = pBestnr.Value.ToString.Trim
                    .Restkode = pRestkode.Value.ToString.Trim
                    .Restantall = pRestantall.Value.ToString.Trim
                    .Restpakksnr = pRestpakksnr.Value.ToString.Trim
                    .AntLevert = pAntlevert.Value.ToString.Trim
                    .ForventLevUke = pForvlevuke.Value.ToString.Trim
                    .Lagerplass = pLagerplass.Value.ToString.Trim
                    .Nettopris = pNettopris.Value.ToString.Trim
                    .Veilpris = pVeilpris.Value.ToString.Trim
                    .Salgspris = pSalgspris.Value.ToString.Trim
                    .Beholdning = pBeholdning.Value.ToString.Trim
                    .Lagernr = pLagernr.Value.ToString.Trim
                    .Selgernr = pSelgernr.Value.ToString.Trim
                    .Returkode = pReturkode.Value.ToString.Trim
                End With


            End Using
        End Sub

        ''' <summary>
        ''' Runs dlp211R with code 06, the same call KjorLagerinngangEDOS makes as its second step,
        ''' and returns the trimmed code. Any value other than 00 also shows a modal critical
        ''' message box, which blocks until the user closes it before the code is returned.
        ''' </summary>
        Public Function KjorManuellLagerinngang(server As Iseries.Server) As String
            Dim retval As String = ""
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dlp211R(?)"
                cmd.Connection = server.Connection

                Dim pKode As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}
                cmd.Parameters.Add(pKode)
                cmd.ExecuteNonQuery()
                retval = pKode.Value.ToString.Trim
                If pKode.Value.ToString <> "00" Then
                    MsgBox("En feil oppstod under manuell lagerinngang.", MsgBoxStyle.Critical, "Feil")
                End If
            End Using

            Return retval
        End Function

    End Class
    ''' <summary>
    ''' Data object for dlp208R: the seventeen input fields plus Returkode, which AddInventoryLine
    ''' and GetInventoryLineInfo fill from the program's output. All fields start as empty strings,
    ''' so every position has a value when sent.
    ''' </summary>
    Public Class Inventory
        Private _delenr As String = ""
        Private _tekst As String = ""
        Private _antall As String = ""
        Private _lev_faktnr As String = ""
        Private _bestnr As String = ""
        Private _restkode As String = ""
        Private _restantall As String = ""
        Private _restpakksnr As String = ""
        Private _antlevert As String = ""
        Private _forvlevuke As String = ""
        Private _lagerplass As String = ""
        Private _nettopris As String = ""
        Private _veilpris As String = ""
        Private _salgspris As String = ""
        Private _beholdning As String = ""
        Private _lagernr As String = ""
        Private _selgernr As String = ""


        'Utgående felter
        Private _returkode As String = ""


        Public Property Delenr As String
            Get
                Return _delenr
            End Get
            Set(value As String)
                _delenr = value
            End Set
        End Property
        Public Property Tekst As String
            Get
                Return _tekst
            End Get
            Set(value As String)
                _tekst = value
            End Set
        End Property
        Public Property Antall As String
            Get
                Return _antall
            End Get
            Set(value As String)
                _antall = value
            End Set
        End Property
        Public Property Lev_Faktnr As String
            Get
                Return _lev_faktnr
            End Get
            Set(value As String)
                _lev_faktnr = value
            End Set
        End Property
        Public Property Bestnr As String
            Get
                Return _bestnr
            End Get
            Set(value As String)
                _bestnr = value
            End Set
        End Property
        Public Property Restkode As String
            Get
                Return _restkode
            End Get
            Set(value As String)
                _restkode = value
            End Set
        End Property
        Public Property Restantall As String
            Get
                Return _restantall
            End Get
            Set(value As String)
                _restantall = value
            End Set
        End Property
        Public Property Restpakksnr As String
            Get
                Return _restpakksnr
            End Get
            Set(value As String)
                _restpakksnr = value
            End Set
        End Property
        Public Property AntLevert As String
            Get
                Return _antlevert
            End Get
            Set(value As String)
                _antlevert = value
            End Set
        End Property
        Public Property ForventLevUke As String
            Get
                Return _forvlevuke
            End Get
            Set(value As String)
                _forvlevuke = value
            End Set
        End Property
        Public Property Lagerplass As String
            Get
                Return _lagerplass
            End Get
            Set(value As String)
                _lagerplass = value
            End Set
        End Property
        Public Property Nettopris As String
            Get
                Return _nettopris
            End Get
            Set(value As String)
                _nettopris = value
            End Set
        End Property
        Public Property Veilpris As String
            Get
                Return _veilpris
            End Get
            Set(value As String)
                _veilpris = value
            End Set
        End Property
        Public Property Salgspris As String
            Get
                Return _salgspris
            End Get
            Set(value As String)
                _salgspris = value
            End Set
        End Property
        Public Property Beholdning As String
            Get
                Return _beholdning
            End Get
            Set(value As String)
                _beholdning = value
            End Set
        End Property
        Public Property Lagernr As String
            Get
                Return _lagernr
            End Get
            Set(value As String)
                _lagernr = value
            End Set
        End Property
        Public Property Selgernr As String
            Get
                Return _selgernr
            End Get
            Set(value As String)
                _selgernr = value
            End Set
        End Property
        Public Property Returkode As String
            Get
                Return _returkode
            End Get
            Set(value As String)
                _returkode = value
            End Set
        End Property
    End Class
End Class
