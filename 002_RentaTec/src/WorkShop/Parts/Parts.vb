' Creates a part record on the server by passing every field of an Item to the stored procedure
' ixneRa.dlp206R. Item is a holder of string properties, each backed by a field that starts as an
' empty string. AddItem copies those properties one by one into input-output parameters, adds a
' fixed return-code parameter last, and runs the call with ExecuteNonQuery. All values travel as
' iDB2NChar text, so prices, dates and quantities must already be in the format the procedure
' expects when they are set on the Item.
Imports IBM.Data
Imports RentaTec.Iseries

Namespace WorkShop.Parts
Public Class Parts

    ''' <summary>
    ''' Binds the parameters by position, so the order of the Add calls below must match the order
    ''' of question marks in the call text. It returns an empty string once the call completes.
    ''' Parameter values are not read back after execution, and errors from the call reach the
    ''' caller as exceptions.
    ''' </summary>
    Public Function AddItem(partitem As Item, server As Server) As String
        Dim retmsg As String = ""

        Using sqlcmd As New IBM.Data.DB2.iSeries.iDB2Command
            ' The connection belongs to the Server object. End Using disposes only the command,
            ' not this connection.
            sqlcmd.Connection = server.Connection
            sqlcmd.CommandText = "call ixneRa.dlp206R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            Dim pdelenr As New IBM.Data.DB2.iSeries.iDB2Parameter("delenr", DB2.iSeries.iDB2DbType.iDB2NChar)
            pdelenr.Direction = ParameterDirection.InputOutput
            ' Every parameter is InputOutput and typed iDB2NChar, and each Item value is sent
            ' exactly as stored, with no trimming or length check.
            pdelenr.Value = partitem.ItemNr
            Dim ptekst As New IBM.Data.DB2.iSeries.iDB2Parameter("tekst", DB2.iSeries.iDB2DbType.iDB2NChar)
            ptekst.Direction = ParameterDirection.InputOutput
            ptekst.Value = partitem.Text
            Dim penhet As New IBM.Data.DB2.iSeries.iDB2Parameter("enhet", DB2.iSeries.iDB2DbType.iDB2NChar)
            penhet.Direction = ParameterDirection.InputOutput
            penhet.Value = partitem.Unit
            Dim pmerkekode As New IBM.Data.DB2.iSeries.iDB2Parameter("merkekode", DB2.iSeries.iDB2DbType.iDB2NChar)
            pmerkekode.Direction = ParameterDirection.InputOutput
            pmerkekode.Value = partitem.BrandCode
            Dim pnettopris As New IBM.Data.DB2.iSeries.iDB2Parameter("nettopris", DB2.iSeries.iDB2DbType.iDB2NChar)
            pnettopris.Direction = ParameterDirection.InputOutput
            pnettopris.Value = partitem.NettoPrice
            Dim pveiledendepris As New IBM.Data.DB2.iSeries.iDB2Parameter("veiledendepris", DB2.iSeries.iDB2DbType.iDB2NChar)
            pveiledendepris.Direction = ParameterDirection.InputOutput
            pveiledendepris.Value = partitem.VeilPrice
            Dim psalgspris As New IBM.Data.DB2.iSeries.iDB2Parameter("salgspris", DB2.iSeries.iDB2DbType.iDB2NChar)
            psalgspris.Direction = ParameterDirection.InputOutput
            psalgspris.Value = partitem.SalesPrice
            Dim pprisendringsdato As New IBM.Data.DB2.iSeries.iDB2Parameter("prisendringsdato", DB2.iSeries.iDB2DbType.iDB2NChar)
            pprisendringsdato.Direction = ParameterDirection.InputOutput
            pprisendringsdato.Value = partitem.PriceChangedDate
            Dim pmiljoavgiftskode As New IBM.Data.DB2.iSeries.iDB2Parameter("miljoavgiftskode", DB2.iSeries.iDB2DbType.iDB2NChar)
            pmiljoavgiftskode.Direction = ParameterDirection.InputOutput
            pmiljoavgiftskode.Value = partitem.EnvironementTax
            Dim pmiljoavgiftsystem As New IBM.Data.DB2.iSeries.iDB2Parameter("miljoavgiftsystem", DB2.iSeries.iDB2DbType.iDB2NChar)
            pmiljoavgiftsystem.Direction = ParameterDirection.InputOutput
            pmiljoavgiftsystem.Value = partitem.EnvironementTaxSystem
            Dim pprodukgruppe As New IBM.Data.DB2.iSeries.iDB2Parameter("produktgruppe", DB2.iSeries.iDB2DbType.iDB2NChar)
            pprodukgruppe.Direction = ParameterDirection.InputOutput
            pprodukgruppe.Value = partitem.ProductGroup
            Dim preserveutstyrskode As New IBM.Data.DB2.iSeries.iDB2Parameter("reserveutstyrskode", DB2.iSeries.iDB2DbType.iDB2NChar)
            preserveutstyrskode.Direction = ParameterDirection.InputOutput
            preserveutstyrskode.Value = partitem.ReserveEquipmentCode
            Dim pkampanjekode As New IBM.Data.DB2.iSeries.iDB2Parameter("kampanjekode", DB2.iSeries.iDB2DbType.iDB2NChar)
            pkampanjekode.Direction = ParameterDirection.InputOutput
            pkampanjekode.Value = partitem.CampaigneCode
            Dim pmaksrabatt As New IBM.Data.DB2.iSeries.iDB2Parameter("maksrabatt", DB2.iSeries.iDB2DbType.iDB2NChar)
            pmaksrabatt.Direction = ParameterDirection.InputOutput
            pmaksrabatt.Value = partitem.MaxDiscount
            Dim pgruppenr As New IBM.Data.DB2.iSeries.iDB2Parameter("gruppenr", DB2.iSeries.iDB2DbType.iDB2NChar)
            pgruppenr.Direction = ParameterDirection.InputOutput
            pgruppenr.Value = partitem.GroupNr
            Dim prabattkode As New IBM.Data.DB2.iSeries.iDB2Parameter("rabattkode", DB2.iSeries.iDB2DbType.iDB2NChar)
            prabattkode.Direction = ParameterDirection.InputOutput
            prabattkode.Value = partitem.DiscountCode
            Dim pminstemengde As New IBM.Data.DB2.iSeries.iDB2Parameter("minstemengde", DB2.iSeries.iDB2DbType.iDB2NChar)
            pminstemengde.Direction = ParameterDirection.InputOutput
            pminstemengde.Value = partitem.MinimumAmount
            Dim pomsetningsgruppe As New IBM.Data.DB2.iSeries.iDB2Parameter("omsetningsgruppe", DB2.iSeries.iDB2DbType.iDB2NChar)
            pomsetningsgruppe.Direction = ParameterDirection.InputOutput
            pomsetningsgruppe.Value = partitem.Omsetningsgruppe
            Dim perstatningstype As New IBM.Data.DB2.iSeries.iDB2Parameter("erstatningstype", DB2.iSeries.iDB2DbType.iDB2NChar)
            perstatningstype.Direction = ParameterDirection.InputOutput
            perstatningstype.Value = partitem.Erstatningstype
            Dim psalgskanaldeleordreeks As New IBM.Data.DB2.iSeries.iDB2Parameter("salgskanaldeleordreeks", DB2.iSeries.iDB2DbType.iDB2NChar)
            psalgskanaldeleordreeks.Direction = ParameterDirection.InputOutput
            psalgskanaldeleordreeks.Value = partitem.SaleschannelPartorderEx
            Dim psalgskanaldeleordreint As New IBM.Data.DB2.iSeries.iDB2Parameter("salgskanaldeleordreint", DB2.iSeries.iDB2DbType.iDB2NChar)
            psalgskanaldeleordreint.Direction = ParameterDirection.InputOutput
            psalgskanaldeleordreint.Value = partitem.SaleschannelPartorderInt
            Dim psalgskanalverkstedordreex As New IBM.Data.DB2.iSeries.iDB2Parameter("salgskanalverkstedordreex", DB2.iSeries.iDB2DbType.iDB2NChar)
            psalgskanalverkstedordreex.Direction = ParameterDirection.InputOutput
            psalgskanalverkstedordreex.Value = partitem.SaleschannelVerkstedOrderEx
            Dim psalgskanalverkstedordreint As New IBM.Data.DB2.iSeries.iDB2Parameter("salgskanalverkstedordreint", DB2.iSeries.iDB2DbType.iDB2NChar)
            psalgskanalverkstedordreint.Direction = ParameterDirection.InputOutput
            psalgskanalverkstedordreint.Value = partitem.SaleschannelVerkstedOrderInt
            Dim plagernr As New IBM.Data.DB2.iSeries.iDB2Parameter("lagernr", DB2.iSeries.iDB2DbType.iDB2NChar)
            plagernr.Direction = ParameterDirection.InputOutput
            plagernr.Value = partitem.Storenr
            Dim plagerplass As New IBM.Data.DB2.iSeries.iDB2Parameter("lagerplass", DB2.iSeries.iDB2DbType.iDB2NChar)
            plagerplass.Direction = ParameterDirection.InputOutput
            plagerplass.Value = partitem.StoreLocation
            Dim pleverandorskundenr As New IBM.Data.DB2.iSeries.iDB2Parameter("leverandorskundenr", DB2.iSeries.iDB2DbType.iDB2NChar)
            pleverandorskundenr.Direction = ParameterDirection.InputOutput
            pleverandorskundenr.Value = partitem.DistributorNr
            Dim psistefakturanr As New IBM.Data.DB2.iSeries.iDB2Parameter("sistefakturanr", DB2.iSeries.iDB2DbType.iDB2NChar)
            psistefakturanr.Direction = ParameterDirection.InputOutput
            psistefakturanr.Value = partitem.LastInvoicenr
            Dim pbestillingskode As New IBM.Data.DB2.iSeries.iDB2Parameter("bestillingskode", DB2.iSeries.iDB2DbType.iDB2NChar)
            pbestillingskode.Direction = ParameterDirection.InputOutput
            pbestillingskode.Value = partitem.OrderCode
            Dim pprognosetype As New IBM.Data.DB2.iSeries.iDB2Parameter("prognosetype", DB2.iSeries.iDB2DbType.iDB2NChar)
            pprognosetype.Direction = ParameterDirection.InputOutput
            pprognosetype.Value = partitem.PrognoseCode
            Dim pservicedelkode As New IBM.Data.DB2.iSeries.iDB2Parameter("servicedelkode", DB2.iSeries.iDB2DbType.iDB2NChar)
            pservicedelkode.Direction = ParameterDirection.InputOutput
            pservicedelkode.Value = partitem.ServicePartcode
            Dim pkostpris As New IBM.Data.DB2.iSeries.iDB2Parameter("kostpris", DB2.iSeries.iDB2DbType.iDB2NChar)
            pkostpris.Direction = ParameterDirection.InputOutput
            pkostpris.Value = partitem.Costprice
            Dim phastepunkt As New IBM.Data.DB2.iSeries.iDB2Parameter("hastepunkt", DB2.iSeries.iDB2DbType.iDB2NChar)
            phastepunkt.Direction = ParameterDirection.InputOutput
            phastepunkt.Value = partitem.Hastepunkt
            Dim pbestillingspunkt As New IBM.Data.DB2.iSeries.iDB2Parameter("bestillingspunkt", DB2.iSeries.iDB2DbType.iDB2NChar)
            pbestillingspunkt.Direction = ParameterDirection.InputOutput
            pbestillingspunkt.Value = partitem.Bestillingspunkt
            Dim pbestillingsantall As New IBM.Data.DB2.iSeries.iDB2Parameter("bestillingsantall", DB2.iSeries.iDB2DbType.iDB2NChar)
            pbestillingsantall.Direction = ParameterDirection.InputOutput
            pbestillingsantall.Value = partitem.Bestillingsantall
            Dim preturkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", DB2.iSeries.iDB2DbType.iDB2NChar)
            preturkode.Direction = ParameterDirection.InputOutput
            ' The last parameter always goes out as the literal "22", whatever the Item holds.
            preturkode.Value = "22"

            ' Adding in this exact order decides which value lands on which question mark. There
            ' are 35 Add calls, with delenr first and returkode last.
            Dim sparam = sqlcmd.Parameters
            sparam.Add(pdelenr)
            sparam.Add(ptekst)
            sparam.Add(penhet)
            sparam.Add(pmerkekode)
            sparam.Add(pnettopris)
            sparam.Add(pveiledendepris)
            sparam.Add(psalgspris)
            sparam.Add(pprisendringsdato)
            sparam.Add(pmiljoavgiftskode)
            sparam.Add(pmiljoavgiftsystem)
            sparam.Add(pprodukgruppe)
            sparam.Add(preserveutstyrskode)
            sparam.Add(pkampanjekode)
            sparam.Add(pmaksrabatt)
            sparam.Add(pgruppenr)
            sparam.Add(prabattkode)
            sparam.Add(pminstemengde)
            sparam.Add(pomsetningsgruppe)
            sparam.Add(perstatningstype)
            sparam.Add(psalgskanaldeleordreeks)
            sparam.Add(psalgskanaldeleordreint)
            sparam.Add(psalgskanalverkstedordreex)
            sparam.Add(psalgskanalverkstedordreint)
            sparam.Add(plagernr)
            sparam.Add(plagerplass)
            sparam.Add(pleverandorskundenr)
            sparam.Add(psistefakturanr)
            sparam.Add(pbestillingskode)
            sparam.Add(pprognosetype)
            sparam.Add(pservicedelkode)
            sparam.Add(pkostpris)
            sparam.Add(phastepunkt)
            sparam.Add(pbestillingspunkt)
            sparam.Add(pbestillingsantall)
            sparam.Add(preturkode)

            sparam = Nothing

            ' Runs the procedure as a non-query, so any rows it might return are ignored.
            sqlcmd.ExecuteNonQuery()

        End Using


        Return retmsg
    End Function

End Class



''' <summary>
''' Carries one part's data into AddItem. Every backing field below starts as an empty string, so a
''' new Item sends empty strings, not Nothing, for any property the caller leaves unset.
''' </summary>
Public Class Item
    Private mitemnr As String = ""
    Private mtext As String = ""
    Private munit As String = ""
    Private mbrandcode As String = ""
    Private mnetprice As String = ""
    Private mveilprice As String = ""
    Private msalesprice As String = ""
    Private mpricechangeddate As String = ""
    Private menvtax As String = ""
    Private menvtaxsys As String = ""
    Private mprodgrp As String = ""
    Private mreseqcode As String = ""
    Private mcampcode As String = ""
    Private mmaxdiscount As String = ""
    Private mgrpnr As String = ""
    Private mdiscountcode As String = ""
    Private mminamount As String = ""
    Private momsetgrp As String = ""
    Private mersttype As String = ""
    Private msaleschpartorderex As String = ""
    Private msaleschpartorderint As String = ""
    Private msaleschverkorderex As String = ""
    Private msaleschverkorderint As String = ""
    Private mstorenr As String = ""
    Private mstorelocation As String = ""
    Private mdistrnr As String = ""
    Private mlastinvoicenr As String = ""
    Private mordercode As String = ""
    Private mprogncode As String = ""
    Private mservicepartcode As String = ""
    Private mcostprice As String = ""
    Private mhastepunkt As String = ""
    Private mbestpunkt As String = ""
    Private mbestant As String = ""


    ''' <summary>
    ''' Sent first, as delenr, the leading parameter of the dlp206R call.
    ''' </summary>
    Public Property ItemNr As String
        Get
            Return mitemnr
        End Get
        Set(value As String)
            mitemnr = value
        End Set
    End Property

    ''' <summary>
    ''' Sent second, as tekst, without trimming, so trailing spaces reach the procedure.
    ''' </summary>
    Public Property Text As String
        Get
            Return mtext
        End Get
        Set(value As String)
            mtext = value
        End Set
    End Property

    ''' <summary>
    ''' Sent third, as enhet.
    ''' </summary>
    Public Property Unit As String
        Get
            Return munit
        End Get
        Set(value As String)
            munit = value
        End Set
    End Property

    ''' <summary>
    ''' Sent fourth, as merkekode.
    ''' </summary>
    Public Property BrandCode As String
        Get
            Return mbrandcode
        End Get
        Set(value As String)
            mbrandcode = value
        End Set
    End Property

    ''' <summary>
    ''' Sent fifth, as nettopris. Like every price here it is text, so its decimal format is
    ''' whatever the caller stored.
    ''' </summary>
    Public Property NettoPrice As String
        Get
            Return mnetprice
        End Get
        Set(value As String)
            mnetprice = value
        End Set
    End Property

    ''' <summary>
    ''' Sent sixth, as veiledendepris, also as unparsed text.
    ''' </summary>
    Public Property VeilPrice As String
        Get
            Return mveilprice
        End Get
        Set(value As String)
            mveilprice = value
        End Set
    End Property

    ''' <summary>
    ''' Sent seventh, as salgspris.
    ''' </summary>
    Public Property SalesPrice As String
        Get
            Return msalesprice
        End Get
        Set(value As String)
            msalesprice = value
        End Set
    End Property

    ''' <summary>
    ''' Sent eighth, as prisendringsdato; this code does no date parsing or validation.
    ''' </summary>
    Public Property PriceChangedDate As String
        Get
            Return mpricechangeddate
        End Get
        Set(value As String)
            mpricechangeddate = value
        End Set
    End Property

    ''' <summary>
    ''' Sent ninth, as miljoavgiftskode.
    ''' </summary>
    Public Property EnvironementTax As String
        Get
            Return menvtax
        End Get
        Set(value As String)
            menvtax = value
        End Set
    End Property

    ''' <summary>
    ''' Sent tenth, as miljoavgiftsystem, directly after EnvironementTax.
    ''' </summary>
    Public Property EnvironementTaxSystem As String
        Get
            Return menvtaxsys
        End Get
        Set(value As String)
            menvtaxsys = value
        End Set
    End Property

    ''' <summary>
    ''' Sent eleventh, as produktgruppe.
    ''' </summary>
    Public Property ProductGroup As String
        Get
            Return mprodgrp
        End Get
        Set(value As String)
            mprodgrp = value
        End Set
    End Property

    ''' <summary>
    ''' Sent twelfth, as reserveutstyrskode.
    ''' </summary>
    Public Property ReserveEquipmentCode As String
        Get
            Return mreseqcode
        End Get
        Set(value As String)
            mreseqcode = value
        End Set
    End Property

    ''' <summary>
    ''' Sent thirteenth, as kampanjekode.
    ''' </summary>
    Public Property CampaigneCode As String
        Get
            Return mcampcode
        End Get
        Set(value As String)
            mcampcode = value
        End Set
    End Property

    ''' <summary>
    ''' Sent fourteenth, as maksrabatt, as text with no range check.
    ''' </summary>
    Public Property MaxDiscount As String
        Get
            Return mmaxdiscount
        End Get
        Set(value As String)
            mmaxdiscount = value
        End Set
    End Property

    ''' <summary>
    ''' Sent fifteenth, as gruppenr, a parameter separate from ProductGroup and Omsetningsgruppe.
    ''' </summary>
    Public Property GroupNr As String
        Get
            Return mgrpnr
        End Get
        Set(value As String)
            mgrpnr = value
        End Set
    End Property

    ''' <summary>
    ''' Sent sixteenth, as rabattkode.
    ''' </summary>
    Public Property DiscountCode As String
        Get
            Return mdiscountcode
        End Get
        Set(value As String)
            mdiscountcode = value
        End Set
    End Property

    ''' <summary>
    ''' Sent seventeenth, as minstemengde.
    ''' </summary>
    Public Property MinimumAmount As String
        Get
            Return mminamount
        End Get
        Set(value As String)
            mminamount = value
        End Set
    End Property

    ''' <summary>
    ''' Sent eighteenth, under the parameter name omsetningsgruppe.
    ''' </summary>
    Public Property Omsetningsgruppe As String
        Get
            Return momsetgrp
        End Get
        Set(value As String)
            momsetgrp = value
        End Set
    End Property

    ''' <summary>
    ''' Sent nineteenth, as erstatningstype.
    ''' </summary>
    Public Property Erstatningstype As String
        Get
            Return mersttype
        End Get
        Set(value As String)
            mersttype = value
        End Set
    End Property

    ''' <summary>
    ''' Sent twentieth, as salgskanaldeleordreeks. The four Saleschannel properties fill positions
    ''' 20 to 23 in the order they are declared here.
    ''' </summary>
    Public Property SaleschannelPartorderEx As String
        Get
            Return msaleschpartorderex
        End Get
        Set(value As String)
            msaleschpartorderex = value
        End Set
    End Property

    ''' <summary>
    ''' Sent twenty-first, as salgskanaldeleordreint.
    ''' </summary>
    Public Property SaleschannelPartorderInt As String
        Get
            Return msaleschpartorderint
        End Get
        Set(value As String)
            msaleschpartorderint = value
        End Set
    End Property

    ''' <summary>
    ''' Sent twenty-second, as salgskanalverkstedordreex.
    ''' </summary>
    Public Property SaleschannelVerkstedOrderEx As String
        Get
            Return msaleschverkorderex
        End Get
        Set(value As String)
            msaleschverkorderex = value
        End Set
    End Property

    ''' <summary>
    ''' Sent twenty-third, as salgskanalverkstedordreint.
    ''' </summary>
    Public Property SaleschannelVerkstedOrderInt As String
        Get
            Return msaleschverkorderint
        End Get
        Set(value As String)
            msaleschverkorderint = value
        End Set
    End Property

    ''' <summary>
    ''' Sent twenty-fourth, as lagernr. AddItem does not pad it, whereas PartSearch pads a
    ''' one-character PartLagernr to two characters.
    ''' </summary>
    Public Property Storenr As String
        Get
            Return mstorenr
        End Get
        Set(value As String)
            mstorenr = value
        End Set
    End Property

    ''' <summary>
    ''' Sent twenty-fifth, as lagerplass.
    ''' </summary>
    Public Property StoreLocation As String
        Get
            Return mstorelocation
        End Get
        Set(value As String)
            mstorelocation = value
        End Set
    End Property

    ''' <summary>
    ''' Sent twenty-sixth, as leverandorskundenr.
    ''' </summary>
    Public Property DistributorNr As String
        Get
            Return mdistrnr
        End Get
        Set(value As String)
            mdistrnr = value
        End Set
    End Property

    ''' <summary>
    ''' Sent twenty-seventh, as sistefakturanr.
    ''' </summary>
    Public Property LastInvoicenr As String
        Get
            Return mlastinvoicenr
        End Get
        Set(value As String)
            mlastinvoicenr = value
        End Set
    End Property

    ''' <summary>
    ''' Sent twenty-eighth, as bestillingskode.
    ''' </summary>
    Public Property OrderCode As String
        Get
            Return mordercode
        End Get
        Set(value As String)
            mordercode = value
        End Set
    End Property

    ''' <summary>
    ''' Sent twenty-ninth, under the parameter name prognosetype.
    ''' </summary>
    Public Property PrognoseCode As String
        Get
            Return mprogncode
        End Get
        Set(value As String)
            mprogncode = value
        End Set
    End Property

    ''' <summary>
    ''' Sent thirtieth, as servicedelkode.
    ''' </summary>
    Public Property ServicePartcode As String
        Get
            Return mservicepartcode
        End Get
        Set(value As String)
            mservicepartcode = value
        End Set
    End Property

    ''' <summary>
    ''' Sent thirty-first, as kostpris, as unparsed text like the other prices.
    ''' </summary>
    Public Property Costprice As String
        Get
            Return mcostprice
        End Get
        Set(value As String)
            mcostprice = value
        End Set
    End Property

    ''' <summary>
    ''' Sent thirty-second, under the parameter name hastepunkt.
    ''' </summary>
    Public Property Hastepunkt As String
        Get
            Return mhastepunkt
        End Get
        Set(value As String)
            mhastepunkt = value
        End Set
    End Property

    ''' <summary>
    ''' Sent thirty-third, as bestillingspunkt.
    ''' </summary>
    Public Property Bestillingspunkt As String
        Get
            Return mbestpunkt
        End Get
        Set(value As String)
            mbestpunkt = value
        End Set
    End Property

    ''' <summary>
    ''' Sent thirty-fourth, as bestillingsantall, the last Item value before the fixed returkode.
    ''' </summary>
    Public Property Bestillingsantall As String
        Get
            Return mbestant
        End Get
        Set(value As String)
            mbestant = value
        End Set
    End Property


End Class


End Namespace
