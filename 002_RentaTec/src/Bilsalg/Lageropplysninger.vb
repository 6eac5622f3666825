' Collects one car's stock record as string fields and saves it with a single call to a DB2 stored
' procedure. Lagre builds one character parameter per field and adds them in a fixed order. The ?
' markers of the call text bind to them by that position. It then runs the call on the connection
' held by the server object and hands back the trimmed return code. Every parameter is declared
' input-output, yet only the return code is read back, so the fields keep the values the caller
' put in. The caller fills the fields first, then calls Lagre.
Imports IBM.Data.DB2.iSeries
Imports System.Data

Namespace Bilsalg
Public Class Lageropplysninger
    ''' <summary>
    ''' This field and those down to Produsert_dato have no initialiser and stay Nothing unless the
    ''' caller sets them; each is passed unchanged as a parameter value.
    ''' </summary>
    Public Regnr As String
    Public Lagersekvens As String
    Public Lagersted As String
    Public Ansvarlig_selgernr As String
    Public Bestillingsnr_importor As String
    ''' <summary>
    ''' Dates, the production week and the expected price are all held as text and sent as character
    ''' parameters, so any format the procedure expects must already be in place before Lagre runs.
    ''' </summary>
    Public Bestilt_dato As String
    Public forventet_produksjonsuke As String
    Public Forventet_leveringsdato As String
    Public Fakturanr_importor As String
    Public Fakturadato_importor As String
    Public Ankommet_lager_dato As String
    Public Fortollet_dato As String
    Public Tollnotanr As String
    Public Reservert_til_dato As String
    Public Reservert_av_selgernr As String
    Public Status As String
    Public Klargjoringskode As String
    Public Lokalisering As String
    Public Forventet_pris As String
    Public Salgsmelding_sendt_dato As String
    Public Avgitt_til_forhandler_dato As String
    Public Avgitt_til_forhandlernr As String

    Public Avbestilt_dato As String

    Public Produsert_dato As String

    'NB Dette sender vi inn, men vi har ingen innpris før faktura er foreskrevet.

    Public Innpris As String = ""
    ''' <summary>
    ''' Like Innpris, this field and the eight Ekstra fields start as empty strings, so a caller
    ''' that never sets them still sends text rather than Nothing.
    ''' </summary>
    Public BonusFraImportor As String = ""
    Public Engangsavgift As String = ""
    Public Ekstra1 As String = ""
    Public Ekstra2 As String = ""
    Public Ekstra3 As String = ""
    Public Ekstra4 As String = ""
    Public Ekstra5 As String = ""
    Public Ekstra6 As String = ""
    Public Ekstra7 As String = ""
    Public Ekstra8 As String = ""


    ''' <summary>
    ''' Lagre neither reads nor writes Returkode or Feilstatuskoder; the code it gets back is only
    ''' returned, so a caller that wants it here must assign it.
    ''' </summary>
    Public Returkode As String
    Public Feilstatuskoder As String


    ''' <summary>
    ''' Calls stored procedure dbp204R in ixneRa with all 37 values and returns its return code,
    ''' trimmed. The connection must already be open. A database error throws instead of returning a
    ''' code.
    ''' </summary>
    Public Function Lagre(ByVal server As RentaTec.Iseries.Server) As String
        Dim sReturn As String = ""

        ' Using disposes only the command; the connection belongs to server and is not closed
        ' here.
        Using cmd As New iDB2Command

            ' The 37 markers are matched to cmd.Parameters by position, so the count of ? here
            ' must equal the number of Add calls below. Their order must follow the procedure's
            ' parameter list.
            cmd.CommandText = "call ixneRa.dbp204R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection

            ' Each field gets the same three steps: a character parameter, input-output direction
            ' and the field's current value. Only the value sent in is used for these; nothing but
            ' the return code is read back after the call.
            Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            pRegnr.Direction = ParameterDirection.InputOutput
            pRegnr.Value = Me.Regnr

            Dim plagersekvens As New iDB2Parameter("lagersekvens", iDB2DbType.iDB2Char)
            plagersekvens.Direction = ParameterDirection.InputOutput
            plagersekvens.Value = Me.Lagersekvens

            Dim plagersted As New iDB2Parameter("lagersted", iDB2DbType.iDB2Char)
            plagersted.Direction = ParameterDirection.InputOutput
            plagersted.Value = Me.Lagersted

            Dim pansvarlig_selgernr As New iDB2Parameter("ansvarlig_selgernr", iDB2DbType.iDB2Char)
            pansvarlig_selgernr.Direction = ParameterDirection.InputOutput
            pansvarlig_selgernr.Value = Me.Ansvarlig_selgernr

            Dim pbestillingsnr_importor As New iDB2Parameter("bestillingsnr_importor", iDB2DbType.iDB2Char)
            pbestillingsnr_importor.Direction = ParameterDirection.InputOutput
            pbestillingsnr_importor.Value = Me.Bestillingsnr_importor

            Dim pbestilt_dato As New iDB2Parameter("bestilt_dato", iDB2DbType.iDB2Char)
            pbestilt_dato.Direction = ParameterDirection.InputOutput
            pbestilt_dato.Value = Me.Bestilt_dato

            Dim pforventet_produksjonsuke As New iDB2Parameter("forventet_produksjonsuke", iDB2DbType.iDB2Char)
            pforventet_produksjonsuke.Direction = ParameterDirection.InputOutput
            pforventet_produksjonsuke.Value = Me.forventet_produksjonsuke

            Dim pForventet_leveringsdato As New iDB2Parameter("forventet_leveringsdato", iDB2DbType.iDB2Char)
            pForventet_leveringsdato.Direction = ParameterDirection.InputOutput
            pForventet_leveringsdato.Value = Me.Forventet_leveringsdato

            Dim pfakturanr_importor As New iDB2Parameter("fakturanr_importor", iDB2DbType.iDB2Char)
            pfakturanr_importor.Direction = ParameterDirection.InputOutput
            pfakturanr_importor.Value = Me.Fakturanr_importor

            Dim pfakturadato_importor As New iDB2Parameter("fakturadato_importor", iDB2DbType.iDB2Char)
            pfakturadato_importor.Direction = ParameterDirection.InputOutput
            pfakturadato_importor.Value = Me.Fakturadato_importor

            Dim pankommet_lager_dato As New iDB2Parameter("ankommet_lager_dato", iDB2DbType.iDB2Char)
            pankommet_lager_dato.Direction = ParameterDirection.InputOutput
            pankommet_lager_dato.Value = Me.Ankommet_lager_dato

            Dim pfortollet_dato As New iDB2Parameter("fortollet_dato", iDB2DbType.iDB2Char)
            pfortollet_dato.Direction = ParameterDirection.InputOutput
            pfortollet_dato.Value = Me.Fortollet_dato

            Dim ptollnotanr As New iDB2Parameter("tollnotanr", iDB2DbType.iDB2Char)
            ptollnotanr.Direction = ParameterDirection.InputOutput
            ptollnotanr.Value = Me.Tollnotanr

            Dim preservert_til_dato As New iDB2Parameter("reservert_til_dato", iDB2DbType.iDB2Char)
            preservert_til_dato.Direction = ParameterDirection.InputOutput
            preservert_til_dato.Value = Me.Reservert_til_dato

            Dim preservert_av_selgernr As New iDB2Parameter("reservert_av_selgernr", iDB2DbType.iDB2Char)
            preservert_av_selgernr.Direction = ParameterDirection.InputOutput
            preservert_av_selgernr.Value = Me.Reservert_av_selgernr

            Dim pStatus As New iDB2Parameter("status", iDB2DbType.iDB2Char)
            pStatus.Direction = ParameterDirection.InputOutput
            pStatus.Value = Me.Status

            Dim pklargjoringskode As New iDB2Parameter("klargjoringskode", iDB2DbType.iDB2Char)
            pklargjoringskode.Direction = ParameterDirection.InputOutput
            pklargjoringskode.Value = Me.Klargjoringskode

            Dim plokalisering As New iDB2Parameter("lokalisering", iDB2DbType.iDB2Char)
            plokalisering.Direction = ParameterDirection.InputOutput
            plokalisering.Value = Me.Lokalisering

            Dim pforventet_pris As New iDB2Parameter("forventet_pris", iDB2DbType.iDB2Char)
            pforventet_pris.Direction = ParameterDirection.InputOutput
            pforventet_pris.Value = Me.Forventet_pris

            Dim psalgsmelding_sendt_dato As New iDB2Parameter("salgsmelding_sendt_dato", iDB2DbType.iDB2Char)
            psalgsmelding_sendt_dato.Direction = ParameterDirection.InputOutput
            psalgsmelding_sendt_dato.Value = Me.Salgsmelding_sendt_dato

            Dim pavgitt_til_forhandler_dato As New iDB2Parameter("avgitt_til_forhandler_dato", iDB2DbType.iDB2Char)
            pavgitt_til_forhandler_dato.Direction = ParameterDirection.InputOutput
            pavgitt_til_forhandler_dato.Value = Me.Avgitt_til_forhandler_dato

            ' The parameter name differs from the field name here. Binding goes by position in the
            ' Add list, so the value still reaches its marker.
            Dim pavgitt_til_forhandlernr As New iDB2Parameter("avgitt_til_forhandler_nr", iDB2DbType.iDB2Char)
            pavgitt_til_forhandlernr.Direction = ParameterDirection.InputOutput
            pavgitt_til_forhandlernr.Value = Me.Avgitt_til_forhandlernr

            Dim pavbestilt_dato As New iDB2Parameter("avbestilt_dato", iDB2DbType.iDB2Char)
            pavbestilt_dato.Direction = ParameterDirection.InputOutput
            pavbestilt_dato.Value = Me.Avbestilt_dato

            Dim pproduserer_dato As New iDB2Parameter("produsert_dato", iDB2DbType.iDB2Char)
            pproduserer_dato.Direction = ParameterDirection.InputOutput
            pproduserer_dato.Value = Me.Produsert_dato

            Dim pinnpris As New iDB2Parameter("innpris", iDB2DbType.iDB2Char)
            pinnpris.Direction = ParameterDirection.InputOutput
            pinnpris.Value = Me.Innpris

            Dim pbonusfraimp As New iDB2Parameter("bonusfraimp", iDB2DbType.iDB2Char)
            pbonusfraimp.Direction = ParameterDirection.InputOutput
            pbonusfraimp.Value = Me.BonusFraImportor

            Dim pengangsavgift As New iDB2Parameter("engangsavgift", iDB2DbType.iDB2Char)
            pengangsavgift.Direction = ParameterDirection.InputOutput
            pengangsavgift.Value = Me.Engangsavgift

            Dim pekstra1 As New iDB2Parameter("ekstra1", iDB2DbType.iDB2Char)
            pekstra1.Direction = ParameterDirection.InputOutput
            pekstra1.Value = Me.Ekstra1

            Dim pekstra2 As New iDB2Parameter("ekstra2", iDB2DbType.iDB2Char)
            pekstra2.Direction = ParameterDirection.InputOutput
            pekstra2.Value = Me.Ekstra2

            Dim pekstra3 As New iDB2Parameter("ekstra3", iDB2DbType.iDB2Char)
            pekstra3.Direction = ParameterDirection.InputOutput
            pekstra3.Value = Me.Ekstra3

            Dim pekstra4 As New iDB2Parameter("ekstra4", iDB2DbType.iDB2Char)
            pekstra4.Direction = ParameterDirection.InputOutput
            pekstra4.Value = Me.Ekstra4

            Dim pekstra5 As New iDB2Parameter("ekstra5", iDB2DbType.iDB2Char)
            pekstra5.Direction = ParameterDirection.InputOutput
            pekstra5.Value = Me.Ekstra5

            Dim pekstra6 As New iDB2Parameter("ekstra6", iDB2DbType.iDB2Char)
            pekstra6.Direction = ParameterDirection.InputOutput
            pekstra6.Value = Me.Ekstra6

            Dim pekstra7 As New iDB2Parameter("ekstra7", iDB2DbType.iDB2Char)
            pekstra7.Direction = ParameterDirection.InputOutput
            pekstra7.Value = Me.Ekstra7

            Dim pekstra8 As New iDB2Parameter("ekstra8", iDB2DbType.iDB2Char)
            pekstra8.Direction = ParameterDirection.InputOutput
            pekstra8.Value = Me.Ekstra8


            ' The return code is seeded with "21" before the call; if the procedure leaves this
            ' parameter unchanged, Lagre returns "21".
            Dim pReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            pReturkode.Direction = ParameterDirection.InputOutput
            pReturkode.Value = "21"

            ' Sent empty and never read after the call, so any error status the procedure writes
            ' here is not passed on by Lagre.
            Dim pFeilstatuser As New iDB2Parameter("feilstatuser", iDB2DbType.iDB2Char)
            pFeilstatuser.Direction = ParameterDirection.InputOutput
            pFeilstatuser.Value = ""

            ' This Add order is the binding order: moving, inserting or removing one line shifts
            ' every later value onto a different procedure parameter.
            With cmd.Parameters
                .Add(pRegnr)
                .Add(plagersekvens)
                .Add(plagersted)
                .Add(pansvarlig_selgernr)
                .Add(pbestillingsnr_importor)
                .Add(pbestilt_dato)
                .Add(pforventet_produksjonsuke)
                .Add(pForventet_leveringsdato)
                .Add(pfakturanr_importor)
                .Add(pfakturadato_importor)
                .Add(pankommet_lager_dato)
                .Add(pfortollet_dato)
                .Add(ptollnotanr)
                .Add(preservert_til_dato)
                .Add(preservert_av_selgernr)

                .Add(pStatus)
                .Add(pklargjoringskode)
                .Add(plokalisering)
                .Add(pforventet_pris)
                .Add(psalgsmelding_sendt_dato)
                .Add(pavgitt_til_forhandler_dato)
                .Add(pavgitt_til_forhandlernr)
                .Add(pavbestilt_dato)
                .Add(pproduserer_dato)
                .Add(pinnpris)
                .Add(pbonusfraimp)
                .Add(pengangsavgift)

                ' The eight spare values follow the three price values and fill positions 28 to 35
                ' of the call.
                .Add(pekstra1)
                .Add(pekstra2)
                .Add(pekstra3)
                .Add(pekstra4)
                .Add(pekstra5)
                .Add(pekstra6)
                .Add(pekstra7)
                .Add(pekstra8)

                ' The return code and error status take the last two positions, 36 and 37.
                .Add(pReturkode)
                .Add(pFeilstatuser)
            End With

            ' Any values the procedure writes back land in the parameter objects, not in the
            ' fields of this class.
            cmd.ExecuteNonQuery()
            ' CHAR values come back blank-padded to the parameter's length, so Trim lets callers
            ' compare the result with a bare code such as "21".
            sReturn = pReturkode.Value.ToString.Trim

        End Using

        Return sReturn

    End Function

End Class
End Namespace
