' Searches invoice headers in the IBM i database and returns them as FakturaSokItem rows for
' display. It also looks up an order number from an invoice number. Each search builds a SELECT
' over the header table, left-joins the totals table and the customer register, and reads each row
' into a new item. The searches differ in their filter, their row limit and how the customer name
' is chosen. All of them run on the connection owned by the Iseries.Server passed in.
' PakkseddelUtskriftParameters is a separate set of fields for a print request, and the searches
' do not use it.
Imports IBM.Data.DB2.iSeries

Namespace SalesDesk
''' <summary>
''' One search hit. Every column is kept as the text the reader's ToString produced, so a database
''' null arrives as an empty string, because DBNull.ToString returns "".
''' </summary>
Public Class FakturaSokItem

    Private _Ordrenr As String
    Private _Fakturanr As String
    Private _Kundenr As String
    Private _Kundenavn As String
    Private _Dato As String
    Private _Sum As String

    Public Property Ordrenr() As String
        Get
            Return _Ordrenr
        End Get
        Set(ByVal value As String)
            _Ordrenr = value
        End Set
    End Property

    Public Property Fakturanr() As String
        Get
            Return _Fakturanr
        End Get
        Set(ByVal value As String)
            _Fakturanr = value
        End Set
    End Property

    Public Property Kundenr() As String
        Get
            Return _Kundenr
        End Get
        Set(ByVal value As String)
            _Kundenr = value
        End Set
    End Property

    Public Property Kundenavn() As String
        Get
            Return _Kundenavn
        End Get
        Set(ByVal value As String)
            _Kundenavn = value
        End Set
    End Property

    Public Property Dato() As String
        Get
            Return _Dato
        End Get
        Set(ByVal value As String)
            _Dato = value
        End Set
    End Property

    Public Property Sum() As String
        Get
            Return _Sum
        End Get
        Set(ByVal value As String)
            _Sum = value
        End Set
    End Property

End Class

''' <summary>
''' Holds no state. Each method builds its own command on the caller's connection, so one instance
''' can run any number of searches.
''' </summary>
Public Class FakturaSok

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns at most the 100 newest headers whose code is blank, newest invoice date first, or an
    ''' empty list when none match.
    ''' </summary>
    Public Function SokFakturaSiste(ByVal server As Iseries.Server) As List(Of FakturaSokItem)

        ' Each table name ends with a closing double quote, so it only forms a quoted identifier
        ' together with an opening quote supplied by SystemSettings.LibPath.
        Dim redigerFHoder As String = SystemSettings.LibPath & ".DHHD" & Chr(34)
        Dim FakturaLinjer As String = SystemSettings.LibPath & ".DHDT" & Chr(34)
        Dim Fakturatotal As String = SystemSettings.LibPath & ".DFTOT" & Chr(34)
        Dim Resklframm As String = SystemSettings.LibPath & ".RESK" & Chr(34)
        Dim AdreseVedlegg As String = SystemSettings.LibPath & ".ADRV" & Chr(34)
        Dim Data As New List(Of FakturaSokItem)

        ' Create an instance of the iDB2Command and set some of it's properties
        Using cmd As New iDB2Command

            cmd.Connection = server.Connection

            ' The left joins keep a header even when it has no total, no customer row or no
            ' attachment address. The vtypfv = '2' test sits in the ON clause, so it limits which
            ' attachment address joins rather than dropping headers.
            cmd.CommandText = "select pfdtfv fakturadato, ponrfv ordrenr, potofv ordresum, pfnrfv fakturanr, pknrfv kundenr, pvadfv adrkode, vnvnfv adrnavn, tfblfv fakturabelop, rnvnfr navn from " & redigerFHoder & " left join " & Fakturatotal & " on tfnrfv=pfnrfv left join " & Resklframm & " on rktofr=pknrfv left join " & AdreseVedlegg & " on vonrfv=ponrfv and vtypfv = '2' where pkodfv = '' order by pfdtfv desc fetch first 100 rows only"

            Dim t As String = cmd.CommandText
            ' Create a DataReader
            Dim Reader As iDB2DataReader = cmd.ExecuteReader()
            Dim i As FakturaSokItem
            While Reader.Read()
                i = New FakturaSokItem
                i.Fakturanr = Reader("fakturanr").ToString
                i.Dato = Reader("fakturadato").ToString
                i.Ordrenr = Reader("ordrenr").ToString
                i.Kundenr = Reader("kundenr").ToString
                ' Address code 2 or 3 takes the trimmed name from the joined attachment address.
                ' Any other code, including a missing one, falls back to the customer-register
                ' name, which is left untrimmed.
                If Reader("adrkode").ToString.Trim = "2" Or Reader("adrkode").ToString.Trim = "3" Then
                    i.Kundenavn = Reader("adrnavn").ToString.Trim
                Else
                    i.Kundenavn = Reader("navn").ToString
                End If
                ' Sum is filled from the order total column.
                i.Sum = Reader("ordresum").ToString
                Data.Add(i)
            End While

            ' Close the DataReader (free up server resources)
            Reader.Close()
            Reader = Nothing

        End Using

        Return Data
    End Function

    ''' <summary>
    ''' Returns every blank-coded header whose pregfv equals regnr, newest first, with no row limit.
    ''' </summary>
    Public Function SokFakturaRegnr(ByVal regnr As String, ByVal server As Iseries.Server) As List(Of FakturaSokItem)
        Dim redigerFHoder As String = SystemSettings.LibPath & ".DHHD" & Chr(34)
        Dim FakturaLinjer As String = SystemSettings.LibPath & ".DHDT" & Chr(34)
        Dim Fakturatotal As String = SystemSettings.LibPath & ".DFTOT" & Chr(34)
        Dim Resklframm As String = SystemSettings.LibPath & ".RESK" & Chr(34)
        Dim Data As New List(Of FakturaSokItem)

        ' Create an instance of the iDB2Command and set some of it's properties
        Using cmd As New iDB2Command

            cmd.Connection = server.Connection

            cmd.CommandText = "select pfdtfv fakturadato, ponrfv ordrenr, potofv ordresum, pfnrfv fakturanr, pknrfv kundenr,tfblfv fakturabelop, rnvnfr navn from " & redigerFHoder & " left join " & Fakturatotal & " on tfnrfv=pfnrfv left join " & Resklframm & " on rktofr=pknrfv where pregfv = @regnr and pkodfv = '' order by pfdtfv desc"
            ' A Nothing regnr is sent as an empty string, so it matches only headers with a blank
            ' pregfv.
            cmd.Parameters.Add("@regnr", iDB2DbType.iDB2VarChar).Value = If(regnr, "")

            Dim t As String = cmd.CommandText
            ' Create a DataReader
            Dim Reader As iDB2DataReader = cmd.ExecuteReader()
            Dim i As FakturaSokItem
            While Reader.Read()
                i = New FakturaSokItem
                i.Fakturanr = Reader("fakturanr").ToString
                i.Dato = Reader("fakturadato").ToString
                i.Ordrenr = Reader("ordrenr").ToString
                i.Kundenr = Reader("kundenr").ToString
                i.Kundenavn = Reader("navn").ToString
                i.Sum = Reader("ordresum").ToString
                Data.Add(i)
            End While

            ' Close the DataReader (free up server resources)
            Reader.Close()
            Reader = Nothing

        End Using

        Return Data
    End Function

    ''' <summary>
    ''' Returns every blank-coded header for one customer number, newest first. The name always
    ''' comes from the customer register.
    ''' </summary>
    Public Function SokFakturaKundenr(ByVal kundenr As String, ByVal server As Iseries.Server) As List(Of FakturaSokItem)
        Dim redigerFHoder As String = SystemSettings.LibPath & ".DHHD" & Chr(34)
        Dim FakturaLinjer As String = SystemSettings.LibPath & ".DHDT" & Chr(34)
        Dim Fakturatotal As String = SystemSettings.LibPath & ".DFTOT" & Chr(34)
        Dim Resklframm As String = SystemSettings.LibPath & ".RESK" & Chr(34)
        Dim Data As New List(Of FakturaSokItem)

        ' Create an instance of the iDB2Command and set some of it's properties
        Using cmd As New iDB2Command

            cmd.Connection = server.Connection

            cmd.CommandText = "select pfdtfv fakturadato, ponrfv ordrenr, potofv ordresum, pfnrfv fakturanr, pknrfv kundenr,tfblfv fakturabelop, rnvnfr navn from " & redigerFHoder & " left join " & Fakturatotal & " on tfnrfv=pfnrfv left join " & Resklframm & " on rktofr=pknrfv where pknrfv = @kundenr and pkodfv = '' order by pfdtfv desc"
            ' Bound as a decimal, so pknrfv is compared as a number and kundenr must be text the
            ' provider can convert to one.
            cmd.Parameters.Add("@kundenr", iDB2DbType.iDB2Decimal).Value = kundenr

            Dim t As String = cmd.CommandText
            ' Create a DataReader
            Dim Reader As iDB2DataReader = cmd.ExecuteReader()
            Dim i As FakturaSokItem
            While Reader.Read()
                i = New FakturaSokItem
                i.Fakturanr = Reader("fakturanr").ToString
                i.Dato = Reader("fakturadato").ToString
                i.Ordrenr = Reader("ordrenr").ToString
                i.Kundenr = Reader("kundenr").ToString
                i.Kundenavn = Reader("navn").ToString
                i.Sum = Reader("ordresum").ToString
                Data.Add(i)
            End While

            ' Close the DataReader (free up server resources)
            Reader.Close()
            Reader = Nothing

        End Using

        Return Data
    End Function

    ''' <summary>
    ''' Returns the trimmed order number of the newest blank-coded header carrying this invoice
    ''' number, or an empty string when none exists. Only the first row is read.
    ''' </summary>
    Public Function HentOrdrenrFraFaktura(ByVal fakturanr As String, ByVal server As Iseries.Server) As String
        Dim OrdreNr As String = ""
        Dim redigerFHoder As String = SystemSettings.LibPath & ".DHHD" & Chr(34)
        ' Create an instance of the iDB2Command and set some of it's properties
        Using cmd As New iDB2Command
            cmd.Connection = server.Connection

            cmd.CommandText = "select ponrfv ordrenr from " & redigerFHoder & " where pfnrfv = @fakturanr and pkodfv = '' order by pfdtfv desc"
            cmd.Parameters.Add("@fakturanr", iDB2DbType.iDB2VarChar).Value = If(fakturanr, "")

            ' Create a DataReader
            Dim Reader As iDB2DataReader = cmd.ExecuteReader()
            If Reader.Read() Then
                OrdreNr = Reader("ordrenr").ToString.Trim
            End If

            ' Close the DataReader (free up server resources)
            Reader.Close()
            Reader = Nothing

        End Using

        Return OrdreNr
    End Function

    ''' <summary>
    ''' Returns blank-coded headers dated from datofra to datotil, both ends included, newest first.
    ''' Only the calendar date of each argument counts, not its time of day.
    ''' </summary>
    Public Function SokFakturaDato(ByVal datofra As Date, ByVal datotil As Date, ByVal server As Iseries.Server) As List(Of FakturaSokItem)

        Dim fradag As String = ""
        Dim fradato As Integer = 0
        Dim tildato As Integer = 0
        Dim tilmnd As String = ""
        Dim tildag As String = ""
        Dim frmnd As String = ""

        Dim redigerFHoder As String = SystemSettings.LibPath & ".DHHD" & Chr(34)
        Dim FakturaLinjer As String = SystemSettings.LibPath & ".DHDT" & Chr(34)
        Dim Fakturatotal As String = SystemSettings.LibPath & ".DFTOT" & Chr(34)
        Dim Resklframm As String = SystemSettings.LibPath & ".RESK" & Chr(34)
        Dim Data As New List(Of FakturaSokItem)

        fradato = 0
        tildato = 0

        ' Day and month are zero-padded to two digits so the concatenation yields an eight-digit
        ' year-month-day number. For example, month 3 and day 7 become "03" and "07", and year Y
        ' then gives Y0307, which sorts in date order.
        fradag = datofra.Day.ToString
        If fradag.Length = 1 Then fradag = "0" & fradag

        frmnd = datofra.Month.ToString
        If frmnd.Length = 1 Then frmnd = "0" & frmnd

        tildag = datotil.Day.ToString
        If tildag.Length = 1 Then tildag = "0" & tildag

        tilmnd = datotil.Month.ToString
        If tilmnd.Length = 1 Then tilmnd = "0" & tilmnd

        ' The concatenated string becomes an Integer through Visual Basic's implicit conversion.
        fradato = datofra.Year.ToString & frmnd & fradag
        tildato = datotil.Year.ToString & tilmnd & tildag

        ' Create an instance of the iDB2Command and set some of it's properties
        Using cmd As New iDB2Command

            cmd.Connection = server.Connection

            ' Both numbers are written straight into the SQL text, and BETWEEN includes both ends.
            ' If datofra is later than datotil, nothing matches and the list comes back empty.
            cmd.CommandText = "select pfdtfv fakturadato, ponrfv ordrenr, potofv ordresum, pfnrfv fakturanr, pknrfv kundenr,tfblfv fakturabelop, rnvnfr navn from " & redigerFHoder & " left join " & Fakturatotal & " on tfnrfv=pfnrfv left join " & Resklframm & " on rktofr=pknrfv where pfdtfv between " & fradato & " and " & tildato & " and pkodfv = '' order by pfdtfv desc"

            Dim t As String = cmd.CommandText
            ' Create a DataReader
            Dim Reader As iDB2DataReader = cmd.ExecuteReader()
            Dim i As FakturaSokItem
            While Reader.Read()
                i = New FakturaSokItem
                i.Fakturanr = Reader("fakturanr").ToString
                i.Dato = Reader("fakturadato").ToString
                i.Ordrenr = Reader("ordrenr").ToString
                i.Kundenr = Reader("kundenr").ToString
                i.Kundenavn = Reader("navn").ToString
                i.Sum = Reader("ordresum").ToString
                Data.Add(i)
            End While

            ' Close the DataReader (free up server resources)
            Reader.Close()
            Reader = Nothing

        End Using

        Return Data
    End Function

End Class

''' <summary>
''' Plain public fields for a packing-slip print request. Every field starts as an empty string, so
''' an unset value is never Nothing.
''' </summary>
Public Class PakkseddelUtskriftParameters
    Public Utskriftstype As String = "" ' Legg ved forlegg på mail
    Public Ordrenr As String = ""
    Public Kundenr As String = ""
    Public FormKodeOriginal As String = ""
    Public AntKopi As String = ""
    Public FormKodeKopi As String = ""
    Public Skriverid As String = ""
    Public Kundenavn As String = ""

    Public Sub New()

    End Sub

End Class

End Namespace
