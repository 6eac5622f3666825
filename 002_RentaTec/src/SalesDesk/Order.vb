
Namespace SalesDesk

    ''' <summary>
    ''' Order carries one sales order's header fields as strings, together with the calls that
    ''' create, update, fetch, print and bill it on the IBM i side. Every method works on
    ''' server.Connection as it is passed in and never opens or closes it, so the caller owns the
    ''' connection's lifetime and state. The stored programs take positional "?" markers. In every
    ''' method the order of the Parameters.Add calls must therefore match the program's parameter
    ''' list; the names given to iDB2Parameter only label the parameters.
    ''' </summary>
    Public Class Order

#Region "void"
        ''' <summary>
        ''' Every field starts as an empty string rather than Nothing, so an unset property still
        ''' reaches an iDB2Char parameter as a blank value.
        ''' </summary>
        Private _ordernr As String = ""
        Private _custnr As String = ""
        Private _orderdate As String = ""
        ''' <summary>
        ''' The sum is kept as text exactly as the server returns it; nothing in this class parses
        ''' it.
        ''' </summary>
        Private _ordersum As String = ""
        Private _custname As String = ""
        Private _custadr1 As String = ""
        Private _custadr2 As String = ""
        Private _custpostalcode As String = ""
        Private _custpostnr As String = ""
        Private _custsted As String = ""
        Private _custland As String = ""
        Private _phonePrivate As String = ""
        Private _phoneWork As String = ""
        Private _phoneCell As String = ""
        Private _faxPriv As String = ""
        Private _faxWork As String = ""
        Private _delAdrCustname As String = ""
        Private _delAdr1 As String = ""
        Private _delAdr2 As String = ""
        Private _delAdrPostalCode As String = ""
        Private _delPostnr As String = ""
        Private _delSted As String = ""
        Private _delLand As String = ""
        Private _regNr As String = ""
        Private _sellerNr As String = ""
        Private _salestype As String = ""
        Private _invoicetype As String = ""
        Private _saleschannel As String = ""
        Private _shipmentmethod As String = ""
        Private _taxcode As String = ""
        Private _usercode As String = ""
        Private _rekvnr As String = ""
        Private _singleinvoicecode As String = ""
        Private _regnrInfo As String = ""
        Private _sellername As String = ""
        Private _orderstatus As String = ""
#End Region
#Region "Properties"
        Public Property Orderstatus() As String
            Get
                Return _orderstatus
            End Get
            Set(ByVal value As String)
                _orderstatus = value
            End Set
        End Property

        Public Property OrderNr() As String
            Get
                Return _ordernr
            End Get
            Set(ByVal value As String)
                _ordernr = value
            End Set
        End Property

        Public Property CustNr() As String
            Get
                Return _custnr
            End Get
            Set(ByVal value As String)
                _custnr = value
            End Set
        End Property

        Public Property OrderDate() As String
            Get
                Return _orderdate
            End Get
            Set(ByVal value As String)
                _orderdate = value
            End Set
        End Property

        Public Property OrderSum() As String
            Get
                Return _ordersum
            End Get
            Set(ByVal value As String)
                _ordersum = value
            End Set
        End Property

        Public Property CustName() As String
            Get
                Return _custname
            End Get
            Set(ByVal value As String)
                _custname = value
            End Set
        End Property

        Public Property CustAdr1() As String
            Get
                Return _custadr1
            End Get
            Set(ByVal value As String)
                _custadr1 = value
            End Set
        End Property

        Public Property CustAdr2() As String
            Get
                Return _custadr2
            End Get
            Set(ByVal value As String)
                _custadr2 = value
            End Set
        End Property

        ''' <summary>
        ''' Filled by OpprettOrdre, OppdaterOrdre and HentOrdre as the trimmed postnr, one space and
        ''' the trimmed sted. It is never sent to the server.
        ''' </summary>
        Public Property CustPostalCode() As String
            Get
                Return _custpostalcode
            End Get
            Set(ByVal value As String)
                _custpostalcode = value
            End Set
        End Property

        Public Property CustPostnr() As String
            Get
                Return _custpostnr
            End Get
            Set(ByVal value As String)
                _custpostnr = value
            End Set
        End Property

        Public Property CustSted() As String
            Get
                Return _custsted
            End Get
            Set(ByVal value As String)
                _custsted = value
            End Set
        End Property

        Public Property CustLand() As String
            Get
                Return _custland
            End Get
            Set(ByVal value As String)
                _custland = value
            End Set
        End Property


        Public Property PhonePrivate() As String
            Get
                Return _phonePrivate
            End Get
            Set(ByVal value As String)
                _phonePrivate = value
            End Set
        End Property

        Public Property PhoneWork() As String
            Get
                Return _phoneWork
            End Get
            Set(ByVal value As String)
                _phoneWork = value
            End Set
        End Property

        Public Property PhoneCell() As String
            Get
                Return _phoneCell
            End Get
            Set(ByVal value As String)
                _phoneCell = value
            End Set
        End Property

        Public Property FaxPrivate() As String
            Get
                Return _faxPriv
            End Get
            Set(ByVal value As String)
                _faxPriv = value
            End Set
        End Property

        Public Property FaxWork() As String
            Get
                Return _faxWork
            End Get
            Set(ByVal value As String)
                _faxWork = value
            End Set
        End Property

        Public Property DelAdrCustName() As String
            Get
                Return _delAdrCustname
            End Get
            Set(ByVal value As String)
                _delAdrCustname = value
            End Set
        End Property

        Public Property DelAdr1() As String
            Get
                Return _delAdr1
            End Get
            Set(ByVal value As String)
                _delAdr1 = value
            End Set
        End Property

        Public Property DelAdr2() As String
            Get
                Return _delAdr2
            End Get
            Set(ByVal value As String)
                _delAdr2 = value
            End Set
        End Property

        Public Property DelAdrPostalCode() As String
            Get
                Return _delAdrPostalCode
            End Get
            Set(ByVal value As String)
                _delAdrPostalCode = value
            End Set
        End Property
        Public Property DelPostnr() As String
            Get
                Return _delPostnr
            End Get
            Set(ByVal value As String)
                _delPostnr = value
            End Set
        End Property

        Public Property DelSted() As String
            Get
                Return _delSted
            End Get
            Set(ByVal value As String)
                _delSted = value
            End Set
        End Property

        Public Property DelLand() As String
            Get
                Return _delLand
            End Get
            Set(ByVal value As String)
                _delLand = value
            End Set
        End Property

        Public Property RegNr() As String
            Get
                Return _regNr
            End Get
            Set(ByVal value As String)
                _regNr = value
            End Set
        End Property


        Public Property SellerNr() As String
            Get
                Return _sellerNr
            End Get
            Set(ByVal value As String)
                _sellerNr = value
            End Set
        End Property

        Public Property SalesType() As String
            Get
                Return _salestype
            End Get
            Set(ByVal value As String)
                _salestype = value
            End Set
        End Property

        Public Property InvoiceType() As String
            Get
                Return _invoicetype
            End Get
            Set(ByVal value As String)
                _invoicetype = value
            End Set
        End Property

        Public Property SalesChannel() As String
            Get
                Return _saleschannel
            End Get
            Set(ByVal value As String)
                _saleschannel = value
            End Set
        End Property

        Public Property ShipmentMethod() As String
            Get
                Return _shipmentmethod
            End Get
            Set(ByVal value As String)
                _shipmentmethod = value
            End Set
        End Property

        Public Property TaxCode() As String
            Get
                Return _taxcode
            End Get
            Set(ByVal value As String)
                _taxcode = value
            End Set
        End Property

        Public Property UserCode() As String
            Get
                Return _usercode
            End Get
            Set(ByVal value As String)
                _usercode = value
            End Set
        End Property

        Public Property RekvNr() As String
            Get
                Return _rekvnr
            End Get
            Set(ByVal value As String)
                _rekvnr = value
            End Set
        End Property

        Public Property SingleInvoiceCode() As String
            Get
                Return _singleinvoicecode
            End Get
            Set(ByVal value As String)
                _singleinvoicecode = value
            End Set
        End Property

        Public Property RegNrInfo() As String
            Get
                Return _regnrInfo
            End Get
            Set(ByVal value As String)
                _regnrInfo = value
            End Set
        End Property

        Public Property SellerName() As String
            Get
                Return _sellername
            End Get
            Set(ByVal value As String)
                _sellername = value
            End Set
        End Property
#End Region

#Region "Subs"


        ''' <summary>
        ''' Calls dap211r for OrderNr. The kode input is "B" when isOn is True and blank otherwise;
        ''' type and returkode go in as fixed values. Nothing is read back, so the outcome of the
        ''' call is not checked here.
        ''' </summary>
        Public Sub SetFirma2(ByVal isOn As Boolean, ByVal server As Iseries.Server)

            ' A new command is built for each call and disposed at End Using, so its parameter
            ' list never carries over from an earlier call. The connection it borrows from server
            ' is the caller's and is left as it was.
            Using c As New Data.DB2.iSeries.iDB2Command

                c.Connection = server.Connection
                ' DB2 folds unquoted names in a CALL to upper case, so the mixed spellings
                ' ixnera and ixneRa in this class name the same library.
                c.CommandText = "Call ixnera.dap211r(?,?,?,?)"

                ' The order number goes in as this object holds it. After OpprettOrdre or
                ' OppdaterOrdre has run, that is the trimmed value the program wrote back, not
                ' necessarily what the caller first set.
                Dim p1 As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                ' All program parameters in this class are InputOutput, so the program can write
                ' back into them; results are read from the parameter objects after
                ' ExecuteNonQuery.
                p1.Direction = Data.ParameterDirection.InputOutput
                p1.Value = OrderNr

                Dim p2 As New Data.DB2.iSeries.iDB2Parameter("kode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p2.Direction = Data.ParameterDirection.InputOutput
                ' The comparison with True gives the same branch as testing isOn directly. False
                ' sends an empty string, which reaches the iDB2Char parameter as a blank value
                ' rather than as a database null.
                If isOn = True Then
                    p2.Value = "B"
                Else
                    p2.Value = ""
                End If

                Dim p3 As New Data.DB2.iSeries.iDB2Parameter("type", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p3.Direction = Data.ParameterDirection.InputOutput
                ' type and returkode are constants, so across calls SetFirma2 varies only the
                ' order number and the kode flag. A caller cannot choose another type value
                ' through this method.
                p3.Value = "D"

                Dim p4 As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p4.Direction = Data.ParameterDirection.InputOutput
                ' "21" is the same value OppdaterOrdre puts in its retkode slot and EditTextLine
                ' and OppdaterNettoprisOgVaregruppe put in their returkode slot.
                p4.Value = "21"

                ' These four Add calls must stay in this order because the markers are bound by
                ' position.
                With c.Parameters
                    .Add(p1)
                    .Add(p2)
                    .Add(p3)
                    .Add(p4)
                End With

                ' There is no Try around the call, so a driver or program error propagates to the
                ' caller. Using still disposes the command on the way out, and no output parameter
                ' is inspected afterwards.
                c.ExecuteNonQuery()

            End Using
        End Sub

        ''' <summary>
        ''' Reads the notes for OrderNr from the result set of dtp0601r. Column 0 is skipped, and
        ''' columns 1 to 7 map in order to the Note fields. A change in the program's column layout
        ''' therefore shifts every field.
        ''' </summary>
        Public Function GetNoteList(ByVal server As Iseries.Server) As List(Of Note)

            ' The list exists before the call is made, so an order with no notes yields an empty
            ' list rather than Nothing. Callers can enumerate the result without a null check.
            Dim objList As New List(Of Note)

            Using c As New Data.DB2.iSeries.iDB2Command

                With c
                    ' The library and program names sit in the command text, while the order
                    ' number travels through the single marker, so no caller value is ever spliced
                    ' into this SQL.
                    .CommandText = "call ixneRa.dtp0601r(?)"
                    .Connection = server.Connection

                    Dim p1 As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p1.Direction = Data.ParameterDirection.InputOutput
                    ' Me.OrderNr must be set before this call. An unset order number goes in as a
                    ' blank string, and whatever the program returns for a blank order number
                    ' becomes the result.
                    p1.Value = Me.OrderNr
                    .Parameters.Add(p1)

                    ' For a CALL statement, ExecuteReader exposes the result set the program
                    ' returns, and the loop reads it until Read gives False. The reader holds the
                    ' connection until dr.Close below.
                    Dim dr As Data.DB2.iSeries.iDB2DataReader = .ExecuteReader

                    While dr.Read

                        ' A new Note is created per row, so list entries never share an instance
                        ' and later edits to one note leave the others unchanged.
                        Dim obj As Note = New Note

                        ' ToString turns a DBNull column into an empty string. Unlike the other
                        ' readers in this class, these values are not trimmed, so fixed-width
                        ' padding from the program stays in the Note fields.
                        obj.Sekvens = dr.Item(1).ToString
                        obj.Tekst = dr.Item(2).ToString
                        obj.KortTekst = dr.Item(3).ToString
                        obj.Endrekode = dr.Item(4).ToString
                        obj.OpprettetAv = dr.Item(5).ToString
                        obj.SkrevetTil = dr.Item(6).ToString
                        obj.LestAv = dr.Item(7).ToString

                        objList.Add(obj)
                    End While

                    ' The reader is closed before the command is disposed at End Using.
                    dr.Close()
                    dr = Nothing
                End With
            End Using

            ' The list keeps the row order of the program's result set. Nothing here sorts or
            ' filters it.
            Return objList
        End Function

        ''' <summary>
        ''' Adds a note to OrderNr through dtp2651cl. Only the text comes from the note object.
        ''' Sequence, short text, text code and the user fields go in blank, and behkode goes in as
        ''' "22". Returns the trimmed returkode the program writes back. It is sent as "00", so a
        ''' program that leaves it untouched makes this return "00".
        ''' </summary>
        Public Function NewNote(ByVal note As Note, ByVal server As Iseries.Server) As String

            ' retkode stays empty unless the call returns normally. An exception from
            ' ExecuteNonQuery leaves the method before retkode is assigned.
            Dim retkode As String = ""

            Using c As New Data.DB2.iSeries.iDB2Command

                With c
                    ' Ten markers match the ten Add calls below. Dropping or reordering one shifts
                    ' every later value into the wrong program parameter.
                    .CommandText = "call ixneRa.dtp2651cl(?,?,?,?,?,?,?,?,?,?)"
                    .Connection = server.Connection

                    Dim p1 As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p1.Direction = Data.ParameterDirection.InputOutput
                    ' The note is attached to this Order's number, not to any order number held on
                    ' the note object.
                    p1.Value = Me.OrderNr

                    Dim p2 As New Data.DB2.iSeries.iDB2Parameter("sekvens", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p2.Direction = Data.ParameterDirection.InputOutput
                    p2.Value = ""

                    Dim p3 As New Data.DB2.iSeries.iDB2Parameter("tekst", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p3.Direction = Data.ParameterDirection.InputOutput
                    ' note.Tekst is read here, before the command runs. Passing Nothing for note
                    ' therefore fails at this line without any call reaching the server.
                    p3.Value = note.Tekst

                    Dim p4 As New Data.DB2.iSeries.iDB2Parameter("fork_tekst", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p4.Direction = Data.ParameterDirection.InputOutput
                    p4.Value = ""

                    Dim p5 As New Data.DB2.iSeries.iDB2Parameter("tekstkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p5.Direction = Data.ParameterDirection.InputOutput
                    p5.Value = ""

                    Dim p6 As New Data.DB2.iSeries.iDB2Parameter("skrevet_av_bruker", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p6.Direction = Data.ParameterDirection.InputOutput
                    p6.Value = ""

                    Dim p7 As New Data.DB2.iSeries.iDB2Parameter("skrevet_til_bruker", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p7.Direction = Data.ParameterDirection.InputOutput
                    p7.Value = ""

                    Dim p8 As New Data.DB2.iSeries.iDB2Parameter("lest_av_bruker", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p8.Direction = Data.ParameterDirection.InputOutput
                    p8.Value = ""

                    Dim p9 As New Data.DB2.iSeries.iDB2Parameter("behkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p9.Direction = Data.ParameterDirection.InputOutput
                    ' "22" is the same value CreatePartLine sends as behandlingskode and
                    ' CreateTextLine sends as returkode.
                    p9.Value = "22"

                    ' This parameter is named p11 but is the tenth and last marker in the call.
                    Dim p11 As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p11.Direction = Data.ParameterDirection.InputOutput
                    ' Because the InputOutput value starts as "00", the result below cannot tell a
                    ' program that wrote "00" from one that left the slot untouched.
                    p11.Value = "00"

                    With .Parameters
                        .Add(p1)
                        .Add(p2)
                        .Add(p3)
                        .Add(p4)
                        .Add(p5)
                        .Add(p6)
                        .Add(p7)
                        .Add(p8)
                        .Add(p9)
                        .Add(p11)
                    End With
                    ' After ExecuteNonQuery each InputOutput parameter holds what the program
                    ' wrote back. Only the tenth one is read.
                    .ExecuteNonQuery()

                    ' Sequence, user fields and any other values the program writes back are
                    ' discarded. Only the trimmed return code leaves this method.
                    retkode = p11.Value.ToString.Trim()

                End With
            End Using

            ' With the preset "00" and a program that keeps it, the caller receives "00"; any
            ' other code comes back exactly as trimmed above.
            Return retkode
        End Function

        ''' <summary>
        ''' Sets PID1FV to betalingskode on every DHEAD row whose PONRFV equals ordrenr. The two
        ''' markers are bound by position, so betalingskode must be added before ordrenr. Both
        ''' parameters keep the default input direction, and nothing is read back.
        ''' </summary>
        Public Shared Sub SettBetalingstype(ByVal ordrenr As String, ByVal betalingskode As String, ByVal server As Iseries.Server)
            ' Shared, so it can run without an Order instance. It works only from its arguments
            ' and the library path in SystemSettings.
            Using c As New Data.DB2.iSeries.iDB2Command
                c.Connection = server.Connection
                ' Only the library part of the statement comes from SystemSettings.LibPath. Both
                ' values travel through markers, so a payment code or order number containing
                ' quotes cannot alter the SQL text.
                c.CommandText = "update " & SystemSettings.LibPath & ".DHEAD"" set PID1FV=? where PONRFV=?"

                Dim p_betalingskode As New Data.DB2.iSeries.iDB2Parameter("betalingskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                ' Direction is left at its default, so these two parameters are inputs only,
                ' unlike the InputOutput parameters used for program calls in this class.
                p_betalingskode.Value = betalingskode

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Value = ordrenr

                c.Parameters.Add(p_betalingskode)
                c.Parameters.Add(p_ordrenr)

                ' ExecuteNonQuery returns the number of rows changed, and that number is
                ' discarded. An order number that matches no DHEAD row completes silently with
                ' nothing updated.
                c.ExecuteNonQuery()
            End Using
        End Sub


        ''' <summary>
        ''' Lists the orders billed on one invoice. dlp009R gets a blank kundenr and the invoice
        ''' number. VisDelerForFaktura makes the same call with the same two inputs.
        ''' </summary>
        Public Shared Function VisOrdrenrForFaktura(ByVal fakturanr As String, ByVal server As Iseries.Server) As List(Of FakturertDeleOrdre)

            ' The result list is created up front, so an invoice with no orders gives an empty
            ' list.
            Dim objList As New List(Of FakturertDeleOrdre)

            Using c As New Data.DB2.iSeries.iDB2Command

                ' Both invoice methods call the same program with a blank customer number.
                ' Changing the inputs in one of them leaves the other on the old behaviour.
                c.CommandText = "call ixneRa.dlp009R(?,?)"
                c.Connection = server.Connection

                Dim p1 As New Data.DB2.iSeries.iDB2Parameter("kundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p1.Direction = Data.ParameterDirection.InputOutput
                ' kundenr goes in blank, so only the invoice number narrows the program's result.
                p1.Value = ""

                Dim p2 As New Data.DB2.iSeries.iDB2Parameter("fakturanr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p2.Direction = Data.ParameterDirection.InputOutput
                p2.Value = fakturanr

                c.Parameters.Add(p1)
                c.Parameters.Add(p2)

                Dim rd As Data.DB2.iSeries.iDB2DataReader
                ' The reader stays open over the whole loop and is closed before the command is
                ' disposed.
                rd = c.ExecuteReader

                While rd.Read
                    ' Each row gets its own FakturertDeleOrdre, and every value is trimmed before
                    ' it is stored.
                    Dim obj As New FakturertDeleOrdre

                    ' Column 1 is skipped; columns 0, 2, 3 and 4 give the order number, customer
                    ' name, date and sum.
                    obj.Ordrenr = rd.Item(0).ToString.Trim
                    obj.Kundenavn = rd.Item(2).ToString.Trim
                    obj.Dato = rd.Item(3).ToString.Trim
                    obj.Ordresum = rd.Item(4).ToString.Trim
                    objList.Add(obj)
                End While

                ' The reader is closed explicitly before End Using disposes the command.
                rd.Close()
                rd = Nothing
            End Using

            ' Rows appear in the order the program returns them.
            Return objList
        End Function

        ''' <summary>
        ''' Returns one FakturertDel per part line of every order on the invoice. For each order row
        ''' from dlp009R it calls OrderLines, so the number of program calls grows with the number
        ''' of orders. The result keeps the row order, and within each order it keeps the order in
        ''' which OrderLines returns the lines.
        ''' </summary>
        Public Function VisDelerForFaktura(ByVal fakturanr As String, ByVal server As Iseries.Server) As List(Of FakturertDel)

            ' Although this is an instance method, it reads no field of this Order. Each order
            ' number comes from the result rows.
            Dim objList As New List(Of FakturertDel)

            Using c As New Data.DB2.iSeries.iDB2Command

                ' This is the same call as VisOrdrenrForFaktura, but only column 0 of each row is
                ' used here.
                c.CommandText = "call ixneRa.dlp009R(?,?)"
                c.Connection = server.Connection

                Dim p1 As New Data.DB2.iSeries.iDB2Parameter("kundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p1.Direction = Data.ParameterDirection.InputOutput
                p1.Value = ""

                Dim p2 As New Data.DB2.iSeries.iDB2Parameter("fakturanr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p2.Direction = Data.ParameterDirection.InputOutput
                p2.Value = fakturanr

                c.Parameters.Add(p1)
                c.Parameters.Add(p2)

                Dim rd As Data.DB2.iSeries.iDB2DataReader
                rd = c.ExecuteReader

                While rd.Read
                    ' The trimmed order number serves twice: as the input to OrderLines and as
                    ' Ordrenr on every FakturertDel built from that order's lines.
                    Dim lOrdrenr As String = rd.Item(0).ToString.Trim
                    ' OrderLines runs its own command on the same connection while this reader is
                    ' still open.
                    Dim lPartListe As List(Of OrderLine) = OrderLines(lOrdrenr, server)
                    ' An order whose OrderLines result is empty adds nothing to the list. Such an
                    ' order is therefore absent from the result even though it is on the invoice.
                    For Each part As OrderLine In lPartListe
                        Dim objItem As New FakturertDel
                        ' The seven fields are copied one to one from the OrderLine. Ordrenr comes
                        ' from the invoice row rather than from part.Ordernr.
                        objItem.Ordrenr = lOrdrenr
                        objItem.Delenr = part.Partnr
                        objItem.Tekst = part.Text
                        objItem.Antall = part.Amount
                        objItem.Pris = part.Price
                        objItem.Rabatt = part.Discount
                        objItem.Linjesum = part.Linjesum
                        objList.Add(objItem)
                    Next

                End While

                ' The outer reader is closed only after every nested OrderLines call has finished.
                rd.Close()
                rd = Nothing
            End Using

            ' The list holds one entry per part line, grouped by order in the program's row order.
            Return objList

        End Function

        ''' <summary>
        ''' Unlike GetOrderlist, this reads DHEAD directly with SQL rather than through a program.
        ''' The status filter is literal text, so no marker is bound.
        ''' </summary>
        Public Shared Function ListOrders(ByVal sp As OrderSearchParameters, ByVal server As Iseries.Server) As List(Of OrderListItem2)
            Dim lstOrders As New List(Of OrderListItem2)
            ' Columns are given aliases, and the reader below looks them up by alias name. The
            ' alias text and the Item names must match exactly, including the spelling statuskdoe.
            Dim cmdText As String =
                        "select ponrfv ordrenr, " &
                        "pknrfv kundenr, " &
                        "pfdtfv fakturadato, " &
                        "pfnrfv fakturanr, " &
                        "potofv sum, " &
                        "psknfv salgskanal, " &
                        "penffv enkeltfaktura, " &
                        "pstsfv statuskdoe, " &
                        "psvlfv siste_linje, " &
                        "pregfv regnr, " &
                        "pbknfv kundenr_betaler, " &
                        "pfacfv kundenr_factoring, " &
                        "psfkfv kunde_samlefaktura, " &
                        "podtfv ordredato, " &
                        "plnrfv lagernr, " &
                        "pffkfv forfallskode, " &
                        "pfftfv forfallstid, " &
                        "pffdfv forfallsdato" &
                        " from " & SystemSettings.LibPath & ".DHEAD"" where PSTSFV='S'"

            Using c As New Data.DB2.iSeries.iDB2Command

                ' The whole statement is fixed text apart from SystemSettings.LibPath, and no
                ' parameters are added to the command.
                c.CommandText = cmdText
                c.Connection = server.Connection

                Dim dr As Data.DB2.iSeries.iDB2DataReader
                ' ExecuteReader runs the select, and rows are read one at a time until Read
                ' returns False.
                dr = c.ExecuteReader


                While dr.Read
                    ' Each item starts with InvoiceReady False and the Print invoice method, and
                    ' this loop sets neither.
                    Dim item As New OrderListItem2

                    With item
                        .ordrenr = dr.Item("ordrenr").ToString.Trim
                        .kundenr = dr.Item("kundenr").ToString.Trim
                        ' dato takes ordredato from podtfv, not fakturadato. The invoice date
                        ' column is selected but not copied.
                        .dato = dr.Item("ordredato").ToString.Trim
                        .ordresum = dr.Item("sum").ToString.Trim
                        .status = dr.Item("statuskdoe").ToString.Trim
                        .regnr = dr.Item("regnr").ToString.Trim
                    End With
                    ' Items are added in the order DB2 returns them. The statement has no ORDER
                    ' BY, so that order is not fixed by this code.
                    lstOrders.Add(item)
                End While


                dr.Close()
                dr = Nothing
            End Using

            ' The returned list can be empty when no row has PSTSFV 'S'.
            Return lstOrders
        End Function

        ''' <summary>
        ''' Lists orders through dlp0022R, optionally narrowed by kundenr and regnr; both default to
        ''' blank. Columns 0 to 6 map to the fields in the order assigned below.
        ''' </summary>
        Public Shared Function GetOrderlist(ByVal server As Iseries.Server, Optional kundenr As String = "", Optional regnr As String = "") As List(Of OrderListItem)
            ' An empty list is returned when the program yields no rows.
            Dim lstOrder As New List(Of OrderListItem)

            Using c As New Data.DB2.iSeries.iDB2Command

                ' Two markers take kundenr and regnr in that order. The default blank values pass
                ' through as blanks.
                c.CommandText = "call ixneRa.dlp0022R(?,?)"
                c.Connection = server.Connection

                Dim p1 As New Data.DB2.iSeries.iDB2Parameter("kundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p1.Direction = Data.ParameterDirection.InputOutput
                ' kundenr is passed as given, without trimming or case change, unlike regnr below.
                p1.Value = kundenr

                Dim p2 As New Data.DB2.iSeries.iDB2Parameter("regnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p2.Direction = Data.ParameterDirection.InputOutput
                ' regnr is upper-cased before the call. Passing Nothing explicitly, instead of
                ' relying on the default, throws here.
                p2.Value = regnr.ToUpper

                c.Parameters.Add(p1)
                c.Parameters.Add(p2)

                Dim dr As Data.DB2.iSeries.iDB2DataReader
                ' The program's result set is read positionally, so its column order is part of
                ' the contract with this method.
                dr = c.ExecuteReader


                While dr.Read
                    Dim objOrderList As New OrderListItem

                    With objOrderList
                        ' Every column is trimmed, and DBNull becomes an empty string through
                        ' ToString. For example, a padded ordrenr "12345   " is stored as "12345".
                        .ordrenr = dr.Item(0).ToString.Trim
                        .kundenr = dr.Item(1).ToString.Trim
                        .navn = dr.Item(2).ToString.Trim
                        .dato = dr.Item(3).ToString.Trim
                        .ordresum = dr.Item(4).ToString.Trim
                        .status = dr.Item(5).ToString.Trim
                        .regnr = dr.Item(6).ToString.Trim
                    End With

                    lstOrder.Add(objOrderList)

                End While

                dr.Close()
                dr = Nothing
            End Using

            ' The list keeps the program's row order.
            Return lstOrder
        End Function

#Region " pakkseddel "

        ''' <summary>
        ''' Fetches the packing-slip print settings from dlp221r. All inputs go in blank and the
        ''' program fills them. Each output is trimmed into the returned object. The returkode
        ''' written back is not read, so the object is returned whatever code the program leaves.
        ''' </summary>
        Public Shared Function HentPakkseddelParameter(ByVal server As Iseries.Server) As PakkseddelUtskriftParameters
            ' A fresh parameters object is returned on every call. Values not written by the
            ' program come back as blanks after trimming.
            Dim lObj As New PakkseddelUtskriftParameters

            Using c As New Data.DB2.iSeries.iDB2Command

                ' Nine markers match the nine Add calls. PakkseddelUtskrift sends the same nine in
                ' the same order to dlp221CL.
                c.CommandText = "call ixneRa.dlp221r(?,?,?,?,?,?,?,?,?)"
                c.Connection = server.Connection

                Dim p_utskriftstype As New Data.DB2.iSeries.iDB2Parameter("utskriftstype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_utskriftstype.Direction = Data.ParameterDirection.InputOutput
                ' Every input except returkode starts blank, so the program receives no order or
                ' customer to work from.
                p_utskriftstype.Value = ""

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                p_ordrenr.Value = ""

                Dim p_kundenr As New Data.DB2.iSeries.iDB2Parameter("kundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundenr.Direction = Data.ParameterDirection.InputOutput
                p_kundenr.Value = ""

                Dim p_formularkodeoriginal As New Data.DB2.iSeries.iDB2Parameter("formularkodeoriginal", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_formularkodeoriginal.Direction = Data.ParameterDirection.InputOutput
                p_formularkodeoriginal.Value = ""

                Dim p_antallkopier As New Data.DB2.iSeries.iDB2Parameter("antallkopier", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_antallkopier.Direction = Data.ParameterDirection.InputOutput
                p_antallkopier.Value = ""

                Dim p_formularkodekopi As New Data.DB2.iSeries.iDB2Parameter("formularkodekopi", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_formularkodekopi.Direction = Data.ParameterDirection.InputOutput
                p_formularkodekopi.Value = ""

                Dim p_skriverid As New Data.DB2.iSeries.iDB2Parameter("skriverid", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_skriverid.Direction = Data.ParameterDirection.InputOutput
                p_skriverid.Value = ""

                Dim p_kundenavn As New Data.DB2.iSeries.iDB2Parameter("kundenavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundenavn.Direction = Data.ParameterDirection.InputOutput
                p_kundenavn.Value = ""

                Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_returkode.Direction = Data.ParameterDirection.InputOutput
                ' The returkode slot starts as "01", while PakkseddelUtskrift uses "06" in the
                ' same position.
                p_returkode.Value = "01"

                With c.Parameters
                    .Add(p_utskriftstype)
                    .Add(p_ordrenr)
                    .Add(p_kundenr)
                    .Add(p_formularkodeoriginal)
                    .Add(p_antallkopier)
                    .Add(p_formularkodekopi)
                    .Add(p_skriverid)
                    .Add(p_kundenavn)
                    .Add(p_returkode)
                End With

                ' After this call the eight InputOutput values hold the program's settings.
                c.ExecuteNonQuery()

                With lObj
                    ' Trimming here means a later PakkseddelUtskrift sends these values without
                    ' the padding the program returned.
                    .Utskriftstype = p_utskriftstype.Value.ToString.Trim
                    .Ordrenr = p_ordrenr.Value.ToString.Trim
                    .Kundenr = p_kundenr.Value.ToString.Trim
                    .FormKodeOriginal = p_formularkodeoriginal.Value.ToString.Trim
                    .AntKopi = p_antallkopier.Value.ToString.Trim
                    .FormKodeKopi = p_formularkodekopi.Value.ToString.Trim
                    .Skriverid = p_skriverid.Value.ToString.Trim
                    .Kundenavn = p_kundenavn.Value.ToString.Trim
                End With


            End Using
            ' The object is returned after the command is disposed. Its fields are plain strings,
            ' so they stay valid after End Using.
            Return lObj
        End Function

        ''' <summary>
        ''' Prints a packing slip by sending psup's eight fields to dlp221CL, in the order
        ''' HentPakkseddelParameter reads them. Returkode is preset to "06". Returns the trimmed
        ''' returkode the program writes back.
        ''' </summary>
        Public Function PakkseddelUtskrift(ByVal psup As PakkseddelUtskriftParameters, ByVal server As Iseries.Server) As String
            ' retkode stays empty unless the call returns normally.
            Dim retkode As String = ""
            Using c As New Data.DB2.iSeries.iDB2Command

                ' This is dlp221CL, not the dlp221r program that HentPakkseddelParameter reads
                ' from. The marker layout is the same.
                c.CommandText = "call ixneRa.dlp221CL(?,?,?,?,?,?,?,?,?)"
                c.Connection = server.Connection

                Dim p_utskriftstype As New Data.DB2.iSeries.iDB2Parameter("utskriftstype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_utskriftstype.Direction = Data.ParameterDirection.InputOutput
                ' psup's values go in as held. If psup came from HentPakkseddelParameter they are
                ' already trimmed; otherwise any padding the caller left is sent.
                p_utskriftstype.Value = psup.Utskriftstype

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                p_ordrenr.Value = psup.Ordrenr

                Dim p_kundenr As New Data.DB2.iSeries.iDB2Parameter("kundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundenr.Direction = Data.ParameterDirection.InputOutput
                p_kundenr.Value = psup.Kundenr

                Dim p_formularkodeoriginal As New Data.DB2.iSeries.iDB2Parameter("formularkodeoriginal", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_formularkodeoriginal.Direction = Data.ParameterDirection.InputOutput
                p_formularkodeoriginal.Value = psup.FormKodeOriginal

                Dim p_antallkopier As New Data.DB2.iSeries.iDB2Parameter("antallkopier", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_antallkopier.Direction = Data.ParameterDirection.InputOutput
                p_antallkopier.Value = psup.AntKopi

                Dim p_formularkodekopi As New Data.DB2.iSeries.iDB2Parameter("formularkodekopi", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_formularkodekopi.Direction = Data.ParameterDirection.InputOutput
                p_formularkodekopi.Value = psup.FormKodeKopi

                Dim p_skriverid As New Data.DB2.iSeries.iDB2Parameter("skriverid", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_skriverid.Direction = Data.ParameterDirection.InputOutput
                p_skriverid.Value = psup.Skriverid

                Dim p_kundenavn As New Data.DB2.iSeries.iDB2Parameter("kundenavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundenavn.Direction = Data.ParameterDirection.InputOutput
                p_kundenavn.Value = psup.Kundenavn

                Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_returkode.Direction = Data.ParameterDirection.InputOutput
                ' "06" is also the value that KjorEhf and BillOrder send as kode to dlp256R.
                p_returkode.Value = "06"

                With c.Parameters
                    .Add(p_utskriftstype)
                    .Add(p_ordrenr)
                    .Add(p_kundenr)
                    .Add(p_formularkodeoriginal)
                    .Add(p_antallkopier)
                    .Add(p_formularkodekopi)
                    .Add(p_skriverid)
                    .Add(p_kundenavn)
                    .Add(p_returkode)
                End With

                ' The other eight outputs may be changed by the program, but only returkode is
                ' read back, and psup is left as the caller passed it.
                c.ExecuteNonQuery()

                retkode = p_returkode.Value.ToString.Trim
            End Using

            ' The caller gets the trimmed code with no mapping or interpretation.
            Return retkode
        End Function

#End Region


#Region "store invoice"


        ''' <summary>
        ''' Sends the store invoice fields to dlp217CL with returkode preset to "02". UndoExecute
        ''' calls the same program with the same 13 parameters and differs only in that preset, so
        ''' the two parameter lists must stay identical. Nothing is read back.
        ''' </summary>
        Public Sub Execute(ByVal shopinvoice As StoreInvoice, ByVal server As Iseries.Server)
            ' The command is disposed at End Using, and nothing from the call is copied back into
            ' shopinvoice.
            Using c As New Data.DB2.iSeries.iDB2Command

                c.Connection = server.Connection
                ' Thirteen markers. The order here puts ordrestatus before belop and ordredato,
                ' which differs from the dlp218CL calls, so parameter blocks cannot be copied
                ' between the two programs.
                c.CommandText = "call ixneRa.dlp217CL(?,?,?,?,?,?,?,?,?,?,?,?,?)"

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                ' shopinvoice supplies every input except returkode. A Nothing shopinvoice fails
                ' on this line before anything reaches the server.
                p_ordrenr.Value = shopinvoice.Ordernr

                Dim p_orderstatus As New Data.DB2.iSeries.iDB2Parameter("ordrestatus", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_orderstatus.Direction = Data.ParameterDirection.InputOutput
                ' The status is the second marker here, whereas dlp218CL takes it fourth.
                p_orderstatus.Value = shopinvoice.Orderstatus

                Dim p_belop As New Data.DB2.iSeries.iDB2Parameter("belop", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_belop.Direction = Data.ParameterDirection.InputOutput
                p_belop.Value = shopinvoice.Belop

                Dim p_ordredato As New Data.DB2.iSeries.iDB2Parameter("ordredato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordredato.Direction = Data.ParameterDirection.InputOutput
                p_ordredato.Value = shopinvoice.Orderdato

                Dim p_fakturatype As New Data.DB2.iSeries.iDB2Parameter("fakturatype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_fakturatype.Direction = Data.ParameterDirection.InputOutput
                p_fakturatype.Value = shopinvoice.Fakturatype

                Dim p_fakturadato As New Data.DB2.iSeries.iDB2Parameter("fakturadato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_fakturadato.Direction = Data.ParameterDirection.InputOutput
                p_fakturadato.Value = shopinvoice.Fakturadato

                Dim p_forfallsdato As New Data.DB2.iSeries.iDB2Parameter("forfallsdato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_forfallsdato.Direction = Data.ParameterDirection.InputOutput
                p_forfallsdato.Value = shopinvoice.Forfallsdato

                Dim p_forfallstid As New Data.DB2.iSeries.iDB2Parameter("forfallstid", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_forfallstid.Direction = Data.ParameterDirection.InputOutput
                p_forfallstid.Value = shopinvoice.Forfallstid

                Dim p_regnr As New Data.DB2.iSeries.iDB2Parameter("regnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_regnr.Direction = Data.ParameterDirection.InputOutput
                ' regnr and regnrbeskrivelse are the ninth and tenth markers, ahead of the payer
                ' fields.
                p_regnr.Value = shopinvoice.Regnr

                Dim p_regnrbeskrivelse As New Data.DB2.iSeries.iDB2Parameter("regnrbeskrivelse", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_regnrbeskrivelse.Direction = Data.ParameterDirection.InputOutput
                p_regnrbeskrivelse.Value = shopinvoice.Regnrbeskrivelse

                ' The payer's number and name travel in parameters named kundenr and kundenavn.
                ' Binding is by position, so only their place as the 11th and 12th markers
                ' matters.
                Dim p_betalerskundenr As New Data.DB2.iSeries.iDB2Parameter("kundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_betalerskundenr.Direction = Data.ParameterDirection.InputOutput
                p_betalerskundenr.Value = shopinvoice.Betalerskundenr

                Dim p_betalernavn As New Data.DB2.iSeries.iDB2Parameter("kundenavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_betalernavn.Direction = Data.ParameterDirection.InputOutput
                p_betalernavn.Value = shopinvoice.Betalersnavn

                Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_returkode.Direction = Data.ParameterDirection.InputOutput
                p_returkode.Value = "02"

                With c.Parameters
                    .Add(p_ordrenr)
                    .Add(p_orderstatus)
                    .Add(p_belop)
                    .Add(p_ordredato)
                    .Add(p_fakturatype)
                    .Add(p_fakturadato)
                    .Add(p_forfallsdato)
                    .Add(p_forfallstid)
                    .Add(p_regnr)
                    .Add(p_regnrbeskrivelse)
                    .Add(p_betalerskundenr)
                    .Add(p_betalernavn)
                    .Add(p_returkode)
                End With

                ' No output is read. The program's returkode stays in p_returkode and is discarded
                ' when the command is disposed.
                c.ExecuteNonQuery()

            End Using
        End Sub



        ''' <summary>
        ''' Same call as Execute, except that returkode goes in as "09". Any parameter added to one
        ''' of the two methods must be added to the other at the same position.
        ''' </summary>
        Public Sub UndoExecute(ByVal shopinvoice As StoreInvoice, ByVal server As Iseries.Server)
            ' The body mirrors Execute line for line. Only the value assigned to p_returkode
            ' further down differs.
            Using c As New Data.DB2.iSeries.iDB2Command

                c.Connection = server.Connection
                c.CommandText = "call ixneRa.dlp217CL(?,?,?,?,?,?,?,?,?,?,?,?,?)"

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                ' The same StoreInvoice fields go in as for Execute, so the object that was
                ' executed can be passed back unchanged.
                p_ordrenr.Value = shopinvoice.Ordernr

                Dim p_orderstatus As New Data.DB2.iSeries.iDB2Parameter("ordrestatus", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_orderstatus.Direction = Data.ParameterDirection.InputOutput
                p_orderstatus.Value = shopinvoice.Orderstatus

                Dim p_belop As New Data.DB2.iSeries.iDB2Parameter("belop", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_belop.Direction = Data.ParameterDirection.InputOutput
                p_belop.Value = shopinvoice.Belop

                Dim p_ordredato As New Data.DB2.iSeries.iDB2Parameter("ordredato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordredato.Direction = Data.ParameterDirection.InputOutput
                p_ordredato.Value = shopinvoice.Orderdato

                Dim p_fakturatype As New Data.DB2.iSeries.iDB2Parameter("fakturatype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_fakturatype.Direction = Data.ParameterDirection.InputOutput
                p_fakturatype.Value = shopinvoice.Fakturatype

                Dim p_fakturadato As New Data.DB2.iSeries.iDB2Parameter("fakturadato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_fakturadato.Direction = Data.ParameterDirection.InputOutput
                p_fakturadato.Value = shopinvoice.Fakturadato

                Dim p_forfallsdato As New Data.DB2.iSeries.iDB2Parameter("forfallsdato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_forfallsdato.Direction = Data.ParameterDirection.InputOutput
                p_forfallsdato.Value = shopinvoice.Forfallsdato

                Dim p_forfallstid As New Data.DB2.iSeries.iDB2Parameter("forfallstid", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_forfallstid.Direction = Data.ParameterDirection.InputOutput
                p_forfallstid.Value = shopinvoice.Forfallstid

                Dim p_regnr As New Data.DB2.iSeries.iDB2Parameter("regnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_regnr.Direction = Data.ParameterDirection.InputOutput
                p_regnr.Value = shopinvoice.Regnr

                Dim p_regnrbeskrivelse As New Data.DB2.iSeries.iDB2Parameter("regnrbeskrivelse", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_regnrbeskrivelse.Direction = Data.ParameterDirection.InputOutput
                p_regnrbeskrivelse.Value = shopinvoice.Regnrbeskrivelse

                Dim p_betalerskundenr As New Data.DB2.iSeries.iDB2Parameter("kundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_betalerskundenr.Direction = Data.ParameterDirection.InputOutput
                p_betalerskundenr.Value = shopinvoice.Betalerskundenr

                Dim p_betalernavn As New Data.DB2.iSeries.iDB2Parameter("kundenavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_betalernavn.Direction = Data.ParameterDirection.InputOutput
                p_betalernavn.Value = shopinvoice.Betalersnavn

                Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_returkode.Direction = Data.ParameterDirection.InputOutput
                ' This preset is the single difference from Execute.
                p_returkode.Value = "09"

                With c.Parameters
                    .Add(p_ordrenr)
                    .Add(p_orderstatus)
                    .Add(p_belop)
                    .Add(p_ordredato)
                    .Add(p_fakturatype)
                    .Add(p_fakturadato)
                    .Add(p_forfallsdato)
                    .Add(p_forfallstid)
                    .Add(p_regnr)
                    .Add(p_regnrbeskrivelse)
                    .Add(p_betalerskundenr)
                    .Add(p_betalernavn)
                    .Add(p_returkode)
                End With

                ' As in Execute, nothing is read back, so the caller cannot tell from here whether
                ' the program accepted the call.
                c.ExecuteNonQuery()
            End Using
        End Sub


#End Region

#Region "Order update"

        ''' <summary>
        ''' Sends all header fields of this order to dlp2011CL with retkode preset to "22", then
        ''' copies every value the program writes back into this object. OppdaterOrdre and HentOrdre
        ''' call the same program with the same 36 markers. They differ in the retkode preset ("21"
        ''' and "01"), and HentOrdre also sends blanks. Returns "00" when behkode comes back "00";
        ''' otherwise it returns a code-and-text string from the table below.
        ''' </summary>
        Public Function OpprettOrdre(ByVal server As Iseries.Server) As String

            ' retkode stays empty when behkode is not "00" and retkode matches none of the listed
            ' codes. That empty result is the case the comment after ExecuteNonQuery describes.
            Dim retkode As String = ""

            Using c As New Data.DB2.iSeries.iDB2Command

                ' There are 36 markers and 36 Add calls below; the two must stay in step.
                c.CommandText = "call ixneRa.dlp2011CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' The connection must already be usable. This method neither opens nor checks it.
                c.Connection = server.Connection

                ' The order number goes in and comes out. OrderNr is replaced after the call by
                ' whatever the program leaves in this parameter.
                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                p_ordrenr.Value = Me.OrderNr

                Dim p_kundenr As New Data.DB2.iSeries.iDB2Parameter("kundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundenr.Direction = Data.ParameterDirection.InputOutput
                ' CustNr is the second marker and comes back into CustNr afterwards.
                p_kundenr.Value = Me.CustNr

                Dim p_ordredato As New Data.DB2.iSeries.iDB2Parameter("ordredato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordredato.Direction = Data.ParameterDirection.InputOutput
                p_ordredato.Value = Me.OrderDate

                Dim p_ordrebelop As New Data.DB2.iSeries.iDB2Parameter("ordrebelop", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrebelop.Direction = Data.ParameterDirection.InputOutput
                ' OrderSum goes as text, fourth in the list.
                p_ordrebelop.Value = Me.OrderSum

                Dim p_kundenavn As New Data.DB2.iSeries.iDB2Parameter("kundenavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundenavn.Direction = Data.ParameterDirection.InputOutput
                p_kundenavn.Value = Me.CustName

                Dim p_kundeadresse1 As New Data.DB2.iSeries.iDB2Parameter("kundeadresse1", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundeadresse1.Direction = Data.ParameterDirection.InputOutput
                p_kundeadresse1.Value = Me.CustAdr1

                Dim p_kundeadresse2 As New Data.DB2.iSeries.iDB2Parameter("kundeadresse2", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundeadresse2.Direction = Data.ParameterDirection.InputOutput
                p_kundeadresse2.Value = Me.CustAdr2

                Dim p_kundepostnr As New Data.DB2.iSeries.iDB2Parameter("kundepostnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundepostnr.Direction = Data.ParameterDirection.InputOutput
                ' CustPostnr is sent as this object currently holds it. After an earlier call has
                ' removed a leading zero, the four-character form such as "1234" is what goes in.
                p_kundepostnr.Value = Me.CustPostnr

                Dim p_kundested As New Data.DB2.iSeries.iDB2Parameter("kundested", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundested.Direction = Data.ParameterDirection.InputOutput
                ' Sted is sent separately from postnr. CustPostalCode, the combined text, is not
                ' sent.
                p_kundested.Value = Me.CustSted

                Dim p_kundeland As New Data.DB2.iSeries.iDB2Parameter("kundeland", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundeland.Direction = Data.ParameterDirection.InputOutput
                ' Country is always sent blank. CustLand is never sent and is only set from the
                ' value the program returns.
                p_kundeland.Value = ""

                Dim p_tlfpriv As New Data.DB2.iSeries.iDB2Parameter("tlfpriv", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_tlfpriv.Direction = Data.ParameterDirection.InputOutput
                p_tlfpriv.Value = Me.PhonePrivate

                Dim p_tlfjobb As New Data.DB2.iSeries.iDB2Parameter("tlfjobb", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_tlfjobb.Direction = Data.ParameterDirection.InputOutput
                p_tlfjobb.Value = Me.PhoneWork

                Dim p_tlfmob As New Data.DB2.iSeries.iDB2Parameter("tlfmob", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_tlfmob.Direction = Data.ParameterDirection.InputOutput
                p_tlfmob.Value = Me.PhoneCell

                Dim p_faxpriv As New Data.DB2.iSeries.iDB2Parameter("faxpriv", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_faxpriv.Direction = Data.ParameterDirection.InputOutput
                p_faxpriv.Value = Me.FaxPrivate

                Dim p_faxjobb As New Data.DB2.iSeries.iDB2Parameter("faxjobb", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_faxjobb.Direction = Data.ParameterDirection.InputOutput
                p_faxjobb.Value = Me.FaxWork

                Dim p_levadresseNavn As New Data.DB2.iSeries.iDB2Parameter("levadresseNavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseNavn.Direction = Data.ParameterDirection.InputOutput
                ' Markers 16 to 21 carry the delivery address in the order name, address 1,
                ' address 2, postnr, sted, land.
                p_levadresseNavn.Value = Me.DelAdrCustName

                Dim p_levadresseAdr1 As New Data.DB2.iSeries.iDB2Parameter("levadresseAdr1", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseAdr1.Direction = Data.ParameterDirection.InputOutput
                p_levadresseAdr1.Value = Me.DelAdr1

                Dim p_levadresseAdr2 As New Data.DB2.iSeries.iDB2Parameter("levadresseAdr2", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseAdr2.Direction = Data.ParameterDirection.InputOutput
                p_levadresseAdr2.Value = Me.DelAdr2

                Dim p_levadressePostnr As New Data.DB2.iSeries.iDB2Parameter("levadressePostnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadressePostnr.Direction = Data.ParameterDirection.InputOutput
                p_levadressePostnr.Value = Me.DelPostnr

                Dim p_levadresseSted As New Data.DB2.iSeries.iDB2Parameter("levadresseSted", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseSted.Direction = Data.ParameterDirection.InputOutput
                p_levadresseSted.Value = Me.DelSted

                Dim p_levadresseLand As New Data.DB2.iSeries.iDB2Parameter("levadresseLand", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseLand.Direction = Data.ParameterDirection.InputOutput
                ' The delivery country is sent as held, unlike the customer country, which goes in
                ' blank.
                p_levadresseLand.Value = Me.DelLand

                Dim p_regnr As New Data.DB2.iSeries.iDB2Parameter("regnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_regnr.Direction = Data.ParameterDirection.InputOutput
                ' regnr and selgernummer are markers 22 and 23.
                p_regnr.Value = Me.RegNr

                Dim p_selgernummer As New Data.DB2.iSeries.iDB2Parameter("selgernummer", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_selgernummer.Direction = Data.ParameterDirection.InputOutput
                p_selgernummer.Value = Me.SellerNr

                Dim p_salgstype As New Data.DB2.iSeries.iDB2Parameter("salgstype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_salgstype.Direction = Data.ParameterDirection.InputOutput
                p_salgstype.Value = Me.SalesType

                Dim p_fakturatype As New Data.DB2.iSeries.iDB2Parameter("fakturatype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_fakturatype.Direction = Data.ParameterDirection.InputOutput
                p_fakturatype.Value = Me.InvoiceType

                Dim p_salgskanal As New Data.DB2.iSeries.iDB2Parameter("salgskanal", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_salgskanal.Direction = Data.ParameterDirection.InputOutput
                p_salgskanal.Value = Me.SalesChannel

                Dim p_forsendelsesmetode As New Data.DB2.iSeries.iDB2Parameter("forsendelsesmetode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_forsendelsesmetode.Direction = Data.ParameterDirection.InputOutput
                p_forsendelsesmetode.Value = Me.ShipmentMethod

                Dim p_momskode As New Data.DB2.iSeries.iDB2Parameter("momskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_momskode.Direction = Data.ParameterDirection.InputOutput
                p_momskode.Value = Me.TaxCode

                Dim p_brukerkode As New Data.DB2.iSeries.iDB2Parameter("brukerkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_brukerkode.Direction = Data.ParameterDirection.InputOutput
                ' UserCode is marker 29. It travels like the other header fields and comes back
                ' into UserCode afterwards.
                p_brukerkode.Value = Me.UserCode

                Dim p_rekvnr As New Data.DB2.iSeries.iDB2Parameter("rekvnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_rekvnr.Direction = Data.ParameterDirection.InputOutput
                p_rekvnr.Value = Me.RekvNr

                Dim p_enkeltfakturakode As New Data.DB2.iSeries.iDB2Parameter("enkeltfakturakode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_enkeltfakturakode.Direction = Data.ParameterDirection.InputOutput
                p_enkeltfakturakode.Value = Me.SingleInvoiceCode

                Dim p_regnrinfo As New Data.DB2.iSeries.iDB2Parameter("regnrinfo", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_regnrinfo.Direction = Data.ParameterDirection.InputOutput
                p_regnrinfo.Value = Me.RegNrInfo

                Dim p_selgernavn As New Data.DB2.iSeries.iDB2Parameter("selgernavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_selgernavn.Direction = Data.ParameterDirection.InputOutput
                p_selgernavn.Value = Me.SellerName

                Dim p_orderstatus As New Data.DB2.iSeries.iDB2Parameter("orderstatus", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_orderstatus.Direction = Data.ParameterDirection.InputOutput
                ' Orderstatus is marker 34, the last data field before behkode and retkode.
                p_orderstatus.Value = Me.Orderstatus

                Dim p_behkode As New Data.DB2.iSeries.iDB2Parameter("behkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_behkode.Direction = Data.ParameterDirection.InputOutput
                ' behkode goes in as "00" and is the only success test after the call. retkode is
                ' consulted only when behkode comes back different.
                p_behkode.Value = "00"

                Dim p_retkode As New Data.DB2.iSeries.iDB2Parameter("retkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_retkode.Direction = Data.ParameterDirection.InputOutput
                p_retkode.Value = "22"

                With c.Parameters
                    .Add(p_ordrenr)
                    .Add(p_kundenr)
                    .Add(p_ordredato)
                    .Add(p_ordrebelop)
                    .Add(p_kundenavn)
                    .Add(p_kundeadresse1)
                    .Add(p_kundeadresse2)
                    .Add(p_kundepostnr)
                    .Add(p_kundested)
                    .Add(p_kundeland)

                    .Add(p_tlfpriv)
                    .Add(p_tlfjobb)
                    .Add(p_tlfmob)
                    .Add(p_faxpriv)
                    .Add(p_faxjobb)
                    .Add(p_levadresseNavn)
                    .Add(p_levadresseAdr1)
                    .Add(p_levadresseAdr2)
                    .Add(p_levadressePostnr)
                    .Add(p_levadresseSted)
                    .Add(p_levadresseLand)

                    .Add(p_regnr)
                    .Add(p_selgernummer)

                    .Add(p_salgstype)
                    .Add(p_fakturatype)

                    .Add(p_salgskanal)
                    .Add(p_forsendelsesmetode)
                    .Add(p_momskode)
                    .Add(p_brukerkode)
                    .Add(p_rekvnr)
                    .Add(p_enkeltfakturakode)
                    .Add(p_regnrinfo)

                    .Add(p_selgernavn)
                    .Add(p_orderstatus)

                    .Add(p_behkode)
                    .Add(p_retkode)

                End With

                c.ExecuteNonQuery()
                ' Success is judged by behkode alone. A retkode not listed below leaves retkode as
                ' an empty string, which is neither "00" nor a coded message.
                If p_behkode.Value.ToString.Trim = "00" Then
                    ' On success the fixed string "00" is returned, not the trimmed retkode value
                    ' the program wrote.
                    retkode = "00"
                Else
                    ' Failures are returned as "code_text", for example "62_Feil i kundenummer.".
                    ' A caller that needs the bare code takes the part before the underscore.
                    Select Case p_retkode.Value.ToString.Trim
                        ' The comparison uses the trimmed value, so a padded code such as "51 "
                        ' still selects "51_Ikke funnet.".
                        Case "51"
                            retkode = "51_Ikke funnet."
                        Case "53"
                            retkode = "53_Sluttmeldt."
                        Case "54"
                            retkode = "54_Fakturert."
                        Case "55"
                            retkode = "55_slettet."
                        Case "61"
                            retkode = "61_Feil i ordrenummer."
                        Case "62"
                            retkode = "62_Feil i kundenummer."
                        Case "63"
                            retkode = "63_Feil i ordredato."
                        Case "64"
                            retkode = "64_Feil i kundenavn."
                        Case "65"
                            retkode = "65_Feil i registreringsnummer."
                        Case "66"
                            retkode = "66_Feil i selgernummer."
                        Case "67"
                            retkode = "67_Feil i salgstype."
                        Case "68"
                            retkode = "68_Feil i fakturatype."
                        Case "69"
                            retkode = "69_Feil i salgskanal."
                        Case "70"
                            retkode = "70_Feil i momskode."
                        Case "71"
                            retkode = "71_Feil i enkeltfakturakode."
                        Case "99"
                            ' "99" has its own text. A code outside this table, such as "52",
                            ' falls through every case and leaves retkode empty.
                            retkode = "99_Ukjent feil."
                    End Select
                End If

                ' The object is overwritten from the outputs whether or not the call succeeded.
                ' After a failure it holds whatever the program left in each parameter.
                Me.OrderNr = p_ordrenr.Value.ToString.Trim
                ' Each output replaces the field it was sent from, so an input the program blanks
                ' comes back as an empty string.
                Me.CustNr = p_kundenr.Value.ToString.Trim
                Me.OrderDate = p_ordredato.Value.ToString.Trim
                Me.OrderSum = p_ordrebelop.Value.ToString.Trim
                Me.CustName = p_kundenavn.Value.ToString.Trim
                Me.CustAdr1 = p_kundeadresse1.Value.ToString.Trim
                Me.CustAdr2 = p_kundeadresse2.Value.ToString.Trim
                Me.CustPostnr = p_kundepostnr.Value.ToString.Trim

                ' A five-character postnr that starts with "0" loses that zero, so "01234" becomes
                ' "1234". Other lengths and values are kept. Trim runs first, so any padding is
                ' not counted in the length.
                If Me.CustPostnr.Length = 5 Then
                    If Me.CustPostnr.Substring(0, 1) = "0" Then
                        ' Substring(1, 4) takes the four characters after the first. With the
                        ' five-character length checked above, that is everything but the leading
                        ' zero.
                        Me.CustPostnr = Me.CustPostnr.Substring(1, 4)
                    End If
                End If

                Me.CustSted = p_kundested.Value.ToString.Trim
                ' With postnr "1234" and sted "Sted" this gives "1234 Sted". With both empty it is
                ' a single space.
                Me.CustPostalCode = Me.CustPostnr.TrimEnd() + " " + Me.CustSted.TrimEnd()
                ' CustLand is assigned only from program output, so after this call it holds
                ' whatever country the program filled in.
                Me.CustLand = p_kundeland.Value.ToString.Trim

                Me.PhonePrivate = p_tlfpriv.Value.ToString.Trim
                Me.PhoneWork = p_tlfjobb.Value.ToString.Trim
                Me.PhoneCell = p_tlfmob.Value.ToString.Trim
                Me.FaxPrivate = p_faxpriv.Value.ToString.Trim
                Me.FaxWork = p_faxjobb.Value.ToString.Trim
                ' Delivery fields are copied back as trimmed text, with no postnr adjustment. A
                ' delivery postnr "01234" stays "01234".
                Me.DelAdrCustName = p_levadresseNavn.Value.ToString.Trim
                Me.DelAdr1 = p_levadresseAdr1.Value.ToString.Trim
                Me.DelAdr2 = p_levadresseAdr2.Value.ToString.Trim
                Me.DelPostnr = p_levadressePostnr.Value.ToString.Trim
                Me.DelSted = p_levadresseSted.Value.ToString.Trim
                Me.DelLand = p_levadresseLand.Value.ToString.Trim
                Me.RegNr = p_regnr.Value.ToString.Trim
                Me.SellerNr = p_selgernummer.Value.ToString.Trim

                Me.SalesType = p_salgstype.Value.ToString.Trim
                Me.InvoiceType = p_fakturatype.Value.ToString.Trim

                Me.SalesChannel = p_salgskanal.Value.ToString.Trim
                Me.ShipmentMethod = p_forsendelsesmetode.Value.ToString.Trim
                Me.TaxCode = p_momskode.Value.ToString.Trim
                Me.UserCode = p_brukerkode.Value.ToString.Trim
                Me.RekvNr = p_rekvnr.Value.ToString.Trim
                Me.SingleInvoiceCode = p_enkeltfakturakode.Value.ToString.Trim
                Me.RegNrInfo = p_regnrinfo.Value.ToString.Trim

                Me.SellerName = p_selgernavn.Value.ToString.Trim
                ' Orderstatus is the last field refreshed. Everything from OrderNr to here has
                ' been overwritten by this point, whether the call succeeded or not.
                Me.Orderstatus = p_orderstatus.Value.ToString.Trim

            End Using

            ' Callers compare with "00" for success. Anything else is either a code_text string
            ' from the table or an empty string.
            Return retkode
        End Function

        ''' <summary>
        ''' English-named entry point with the same behaviour and return value as OpprettOrdre.
        ''' </summary>
        Public Function Create(ByVal server As Iseries.Server) As String
            ' Create adds nothing of its own. The postnr rule, the copy-back and the return table
            ' are all those of OpprettOrdre.
            Return OpprettOrdre(server)
        End Function

        ''' <summary>
        ''' Same call and result handling as OpprettOrdre; only the retkode preset differs ("21").
        ''' All three dlp2011CL callers bind the same 36 parameters, so a change to the list here
        ''' needs the same change in OpprettOrdre and HentOrdre.
        ''' </summary>
        Public Function OppdaterOrdre(ByVal server As Iseries.Server) As String

            ' As in OpprettOrdre, retkode stays empty when the code is not in the table.
            Dim retkode As String = ""

            Using c As New Data.DB2.iSeries.iDB2Command

                c.CommandText = "call ixneRa.dlp2011CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' The connection comes from server as it is and is not opened or closed here.
                c.Connection = server.Connection

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                ' The order number to update comes from this object. Set OrderNr, for example from
                ' HentOrdre, before calling.
                p_ordrenr.Value = Me.OrderNr

                Dim p_kundenr As New Data.DB2.iSeries.iDB2Parameter("kundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundenr.Direction = Data.ParameterDirection.InputOutput
                p_kundenr.Value = Me.CustNr

                Dim p_ordredato As New Data.DB2.iSeries.iDB2Parameter("ordredato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordredato.Direction = Data.ParameterDirection.InputOutput
                p_ordredato.Value = Me.OrderDate

                Dim p_ordrebelop As New Data.DB2.iSeries.iDB2Parameter("ordrebelop", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrebelop.Direction = Data.ParameterDirection.InputOutput
                p_ordrebelop.Value = Me.OrderSum

                Dim p_kundenavn As New Data.DB2.iSeries.iDB2Parameter("kundenavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundenavn.Direction = Data.ParameterDirection.InputOutput
                p_kundenavn.Value = Me.CustName

                Dim p_kundeadresse1 As New Data.DB2.iSeries.iDB2Parameter("kundeadresse1", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundeadresse1.Direction = Data.ParameterDirection.InputOutput
                p_kundeadresse1.Value = Me.CustAdr1

                Dim p_kundeadresse2 As New Data.DB2.iSeries.iDB2Parameter("kundeadresse2", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundeadresse2.Direction = Data.ParameterDirection.InputOutput
                p_kundeadresse2.Value = Me.CustAdr2

                Dim p_kundepostnr As New Data.DB2.iSeries.iDB2Parameter("kundepostnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundepostnr.Direction = Data.ParameterDirection.InputOutput
                ' As in OpprettOrdre, a postnr shortened by an earlier call goes in as the
                ' shortened text.
                p_kundepostnr.Value = Me.CustPostnr

                Dim p_kundested As New Data.DB2.iSeries.iDB2Parameter("kundested", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundested.Direction = Data.ParameterDirection.InputOutput
                p_kundested.Value = Me.CustSted

                Dim p_kundeland As New Data.DB2.iSeries.iDB2Parameter("kundeland", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundeland.Direction = Data.ParameterDirection.InputOutput
                ' The customer country is sent blank here too.
                p_kundeland.Value = ""

                Dim p_tlfpriv As New Data.DB2.iSeries.iDB2Parameter("tlfpriv", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_tlfpriv.Direction = Data.ParameterDirection.InputOutput
                p_tlfpriv.Value = Me.PhonePrivate

                Dim p_tlfjobb As New Data.DB2.iSeries.iDB2Parameter("tlfjobb", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_tlfjobb.Direction = Data.ParameterDirection.InputOutput
                p_tlfjobb.Value = Me.PhoneWork

                Dim p_tlfmob As New Data.DB2.iSeries.iDB2Parameter("tlfmob", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_tlfmob.Direction = Data.ParameterDirection.InputOutput
                p_tlfmob.Value = Me.PhoneCell

                Dim p_faxpriv As New Data.DB2.iSeries.iDB2Parameter("faxpriv", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_faxpriv.Direction = Data.ParameterDirection.InputOutput
                p_faxpriv.Value = Me.FaxPrivate

                Dim p_faxjobb As New Data.DB2.iSeries.iDB2Parameter("faxjobb", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_faxjobb.Direction = Data.ParameterDirection.InputOutput
                p_faxjobb.Value = Me.FaxWork

                Dim p_levadresseNavn As New Data.DB2.iSeries.iDB2Parameter("levadresseNavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseNavn.Direction = Data.ParameterDirection.InputOutput
                p_levadresseNavn.Value = Me.DelAdrCustName

                Dim p_levadresseAdr1 As New Data.DB2.iSeries.iDB2Parameter("levadresseAdr1", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseAdr1.Direction = Data.ParameterDirection.InputOutput
                p_levadresseAdr1.Value = Me.DelAdr1

                Dim p_levadresseAdr2 As New Data.DB2.iSeries.iDB2Parameter("levadresseAdr2", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseAdr2.Direction = Data.ParameterDirection.InputOutput
                p_levadresseAdr2.Value = Me.DelAdr2

                Dim p_levadressePostnr As New Data.DB2.iSeries.iDB2Parameter("levadressePostnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadressePostnr.Direction = Data.ParameterDirection.InputOutput
                p_levadressePostnr.Value = Me.DelPostnr

                Dim p_levadresseSted As New Data.DB2.iSeries.iDB2Parameter("levadresseSted", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseSted.Direction = Data.ParameterDirection.InputOutput
                p_levadresseSted.Value = Me.DelSted

                Dim p_levadresseLand As New Data.DB2.iSeries.iDB2Parameter("levadresseLand", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseLand.Direction = Data.ParameterDirection.InputOutput
                ' The delivery country is sent as held.
                p_levadresseLand.Value = Me.DelLand

                Dim p_regnr As New Data.DB2.iSeries.iDB2Parameter("regnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_regnr.Direction = Data.ParameterDirection.InputOutput
                p_regnr.Value = Me.RegNr

                Dim p_selgernummer As New Data.DB2.iSeries.iDB2Parameter("selgernummer", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_selgernummer.Direction = Data.ParameterDirection.InputOutput
                p_selgernummer.Value = Me.SellerNr

                Dim p_salgstype As New Data.DB2.iSeries.iDB2Parameter("salgstype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_salgstype.Direction = Data.ParameterDirection.InputOutput
                p_salgstype.Value = Me.SalesType

                Dim p_fakturatype As New Data.DB2.iSeries.iDB2Parameter("fakturatype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_fakturatype.Direction = Data.ParameterDirection.InputOutput
                p_fakturatype.Value = Me.InvoiceType

                Dim p_salgskanal As New Data.DB2.iSeries.iDB2Parameter("salgskanal", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_salgskanal.Direction = Data.ParameterDirection.InputOutput
                p_salgskanal.Value = Me.SalesChannel

                Dim p_forsendelsesmetode As New Data.DB2.iSeries.iDB2Parameter("forsendelsesmetode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_forsendelsesmetode.Direction = Data.ParameterDirection.InputOutput
                p_forsendelsesmetode.Value = Me.ShipmentMethod

                Dim p_momskode As New Data.DB2.iSeries.iDB2Parameter("momskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_momskode.Direction = Data.ParameterDirection.InputOutput
                p_momskode.Value = Me.TaxCode

                Dim p_brukerkode As New Data.DB2.iSeries.iDB2Parameter("brukerkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_brukerkode.Direction = Data.ParameterDirection.InputOutput
                p_brukerkode.Value = Me.UserCode

                Dim p_rekvnr As New Data.DB2.iSeries.iDB2Parameter("rekvnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_rekvnr.Direction = Data.ParameterDirection.InputOutput
                p_rekvnr.Value = Me.RekvNr

                Dim p_enkeltfakturakode As New Data.DB2.iSeries.iDB2Parameter("enkeltfakturakode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_enkeltfakturakode.Direction = Data.ParameterDirection.InputOutput
                p_enkeltfakturakode.Value = Me.SingleInvoiceCode

                Dim p_regnrinfo As New Data.DB2.iSeries.iDB2Parameter("regnrinfo", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_regnrinfo.Direction = Data.ParameterDirection.InputOutput
                p_regnrinfo.Value = Me.RegNrInfo

                Dim p_selgernavn As New Data.DB2.iSeries.iDB2Parameter("selgernavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_selgernavn.Direction = Data.ParameterDirection.InputOutput
                p_selgernavn.Value = Me.SellerName

                Dim p_orderstatus As New Data.DB2.iSeries.iDB2Parameter("orderstatus", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_orderstatus.Direction = Data.ParameterDirection.InputOutput
                p_orderstatus.Value = Me.Orderstatus

                Dim p_behkode As New Data.DB2.iSeries.iDB2Parameter("behkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_behkode.Direction = Data.ParameterDirection.InputOutput
                p_behkode.Value = "00"

                Dim p_retkode As New Data.DB2.iSeries.iDB2Parameter("retkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_retkode.Direction = Data.ParameterDirection.InputOutput
                ' "21" in this slot is what separates an update from OpprettOrdre's "22" and
                ' HentOrdre's "01".
                p_retkode.Value = "21"

                With c.Parameters
                    .Add(p_ordrenr)
                    .Add(p_kundenr)
                    .Add(p_ordredato)
                    .Add(p_ordrebelop)
                    .Add(p_kundenavn)
                    .Add(p_kundeadresse1)
                    .Add(p_kundeadresse2)
                    .Add(p_kundepostnr)
                    .Add(p_kundested)
                    .Add(p_kundeland)

                    .Add(p_tlfpriv)
                    .Add(p_tlfjobb)
                    .Add(p_tlfmob)
                    .Add(p_faxpriv)
                    .Add(p_faxjobb)
                    .Add(p_levadresseNavn)
                    .Add(p_levadresseAdr1)
                    .Add(p_levadresseAdr2)
                    .Add(p_levadressePostnr)
                    .Add(p_levadresseSted)
                    .Add(p_levadresseLand)

                    .Add(p_regnr)
                    .Add(p_selgernummer)

                    .Add(p_salgstype)
                    .Add(p_fakturatype)

                    .Add(p_salgskanal)
                    .Add(p_forsendelsesmetode)
                    .Add(p_momskode)
                    .Add(p_brukerkode)
                    .Add(p_rekvnr)
                    .Add(p_enkeltfakturakode)
                    .Add(p_regnrinfo)

                    .Add(p_selgernavn)
                    .Add(p_orderstatus)

                    .Add(p_behkode)
                    .Add(p_retkode)

                End With

                ' The call is identical to OpprettOrdre apart from the retkode preset, so the
                ' program receives every current header field of this object.
                c.ExecuteNonQuery()
                ' Same success test and code table as in OpprettOrdre.
                If p_behkode.Value.ToString.Trim = "00" Then
                    ' The fixed "00" is returned, matching OpprettOrdre.
                    retkode = "00"
                Else
                    Select Case p_retkode.Value.ToString.Trim
                        Case "51"
                            retkode = "51_Ikke funnet."
                        Case "53"
                            retkode = "53_Sluttmeldt."
                        Case "54"
                            retkode = "54_Fakturert."
                        Case "55"
                            retkode = "55_slettet."
                        Case "61"
                            retkode = "61_Feil i ordrenummer."
                        Case "62"
                            retkode = "62_Feil i kundenummer."
                        Case "63"
                            retkode = "63_Feil i ordredato."
                        Case "64"
                            retkode = "64_Feil i kundenavn."
                        Case "65"
                            retkode = "65_Feil i registreringsnummer."
                        Case "66"
                            retkode = "66_Feil i selgernummer."
                        Case "67"
                            retkode = "67_Feil i salgstype."
                        Case "68"
                            retkode = "68_Feil i fakturatype."
                        Case "69"
                            retkode = "69_Feil i salgskanal."
                        Case "70"
                            retkode = "70_Feil i momskode."
                        Case "71"
                            retkode = "71_Feil i enkeltfakturakode."
                        Case "99"
                            retkode = "99_Ukjent feil."
                    End Select
                End If

                ' Outputs overwrite this object even after a failure, as in OpprettOrdre.
                Me.OrderNr = p_ordrenr.Value.ToString.Trim
                ' The copy-back order follows the marker order. A field added to the call must
                ' also be added here, or its output is lost.
                Me.CustNr = p_kundenr.Value.ToString.Trim
                Me.OrderDate = p_ordredato.Value.ToString.Trim
                Me.OrderSum = p_ordrebelop.Value.ToString.Trim
                Me.CustName = p_kundenavn.Value.ToString.Trim
                Me.CustAdr1 = p_kundeadresse1.Value.ToString.Trim
                Me.CustAdr2 = p_kundeadresse2.Value.ToString.Trim
                Me.CustPostnr = p_kundepostnr.Value.ToString.Trim

                ' Same leading-zero rule for postnr as in OpprettOrdre.
                If Me.CustPostnr.Length = 5 Then
                    If Me.CustPostnr.Substring(0, 1) = "0" Then
                        Me.CustPostnr = Me.CustPostnr.Substring(1, 4)
                    End If
                End If

                Me.CustSted = p_kundested.Value.ToString.Trim
                ' The combined text is rebuilt from the adjusted postnr. For example, postnr
                ' "01234" and sted "Sted" give "1234 Sted".
                Me.CustPostalCode = Me.CustPostnr.TrimEnd() + " " + Me.CustSted.TrimEnd()
                Me.CustLand = p_kundeland.Value.ToString.Trim

                Me.PhonePrivate = p_tlfpriv.Value.ToString.Trim
                Me.PhoneWork = p_tlfjobb.Value.ToString.Trim
                Me.PhoneCell = p_tlfmob.Value.ToString.Trim
                Me.FaxPrivate = p_faxpriv.Value.ToString.Trim
                Me.FaxWork = p_faxjobb.Value.ToString.Trim
                Me.DelAdrCustName = p_levadresseNavn.Value.ToString.Trim
                Me.DelAdr1 = p_levadresseAdr1.Value.ToString.Trim
                Me.DelAdr2 = p_levadresseAdr2.Value.ToString.Trim
                Me.DelPostnr = p_levadressePostnr.Value.ToString.Trim
                Me.DelSted = p_levadresseSted.Value.ToString.Trim
                Me.DelLand = p_levadresseLand.Value.ToString.Trim
                Me.RegNr = p_regnr.Value.ToString.Trim
                Me.SellerNr = p_selgernummer.Value.ToString.Trim

                Me.SalesType = p_salgstype.Value.ToString.Trim
                Me.InvoiceType = p_fakturatype.Value.ToString.Trim

                Me.SalesChannel = p_salgskanal.Value.ToString.Trim
                Me.ShipmentMethod = p_forsendelsesmetode.Value.ToString.Trim
                Me.TaxCode = p_momskode.Value.ToString.Trim
                Me.UserCode = p_brukerkode.Value.ToString.Trim
                Me.RekvNr = p_rekvnr.Value.ToString.Trim
                Me.SingleInvoiceCode = p_enkeltfakturakode.Value.ToString.Trim
                Me.RegNrInfo = p_regnrinfo.Value.ToString.Trim

                Me.SellerName = p_selgernavn.Value.ToString.Trim
                ' After this line the object mirrors the program's view of the order, failure or
                ' not.
                Me.Orderstatus = p_orderstatus.Value.ToString.Trim

            End Using

            ' The return follows the same table as OpprettOrdre, so callers can share one handler
            ' for both.
            Return retkode
        End Function

        ''' <summary>
        ''' English-named entry point with the same behaviour and return value as OppdaterOrdre.
        ''' </summary>
        Public Function Update(ByVal server As Iseries.Server) As String
            ' Update only forwards to OppdaterOrdre, so the two names behave identically.
            Return OppdaterOrdre(server)
        End Function

        ''' <summary>
        ''' Reads an order into a new Order and leaves this instance untouched. Only ordernr is
        ''' sent; every other input goes in blank, with retkode "01". Returns Nothing when behkode
        ''' is not "00", so callers must check for Nothing. The retkode value is not passed on.
        ''' </summary>
        Public Function HentOrdre(ByVal ordernr As String, ByVal server As Iseries.Server) As Order

            ' The new Order starts with every field as an empty string. On success each one is
            ' overwritten below.
            Dim localOrder As New Order
            Using c As New Data.DB2.iSeries.iDB2Command

                c.CommandText = "call ixneRa.dlp2011CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                c.Connection = server.Connection

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                ' The order number comes from the argument, not from Me.OrderNr, so this method
                ' can run on any Order instance.
                p_ordrenr.Value = ordernr

                Dim p_kundenr As New Data.DB2.iSeries.iDB2Parameter("kundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundenr.Direction = Data.ParameterDirection.InputOutput
                ' Every data field other than the order number goes in blank. HentOrdre therefore
                ' never sends an existing order's values to the program.
                p_kundenr.Value = ""

                Dim p_ordredato As New Data.DB2.iSeries.iDB2Parameter("ordredato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordredato.Direction = Data.ParameterDirection.InputOutput
                p_ordredato.Value = ""

                Dim p_ordrebelop As New Data.DB2.iSeries.iDB2Parameter("ordrebelop", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrebelop.Direction = Data.ParameterDirection.InputOutput
                p_ordrebelop.Value = ""

                Dim p_kundenavn As New Data.DB2.iSeries.iDB2Parameter("kundenavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundenavn.Direction = Data.ParameterDirection.InputOutput
                p_kundenavn.Value = ""

                Dim p_kundeadresse1 As New Data.DB2.iSeries.iDB2Parameter("kundeadresse1", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundeadresse1.Direction = Data.ParameterDirection.InputOutput
                p_kundeadresse1.Value = ""

                Dim p_kundeadresse2 As New Data.DB2.iSeries.iDB2Parameter("kundeadresse2", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundeadresse2.Direction = Data.ParameterDirection.InputOutput
                p_kundeadresse2.Value = ""

                Dim p_kundepostnr As New Data.DB2.iSeries.iDB2Parameter("kundepostnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundepostnr.Direction = Data.ParameterDirection.InputOutput
                p_kundepostnr.Value = ""

                Dim p_kundested As New Data.DB2.iSeries.iDB2Parameter("kundested", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundested.Direction = Data.ParameterDirection.InputOutput
                p_kundested.Value = ""

                Dim p_kundeland As New Data.DB2.iSeries.iDB2Parameter("kundeland", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundeland.Direction = Data.ParameterDirection.InputOutput
                p_kundeland.Value = ""

                Dim p_tlfpriv As New Data.DB2.iSeries.iDB2Parameter("tlfpriv", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_tlfpriv.Direction = Data.ParameterDirection.InputOutput
                p_tlfpriv.Value = ""

                Dim p_tlfjobb As New Data.DB2.iSeries.iDB2Parameter("tlfjobb", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_tlfjobb.Direction = Data.ParameterDirection.InputOutput
                p_tlfjobb.Value = ""

                Dim p_tlfmob As New Data.DB2.iSeries.iDB2Parameter("tlfmob", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_tlfmob.Direction = Data.ParameterDirection.InputOutput
                p_tlfmob.Value = ""

                Dim p_faxpriv As New Data.DB2.iSeries.iDB2Parameter("faxpriv", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_faxpriv.Direction = Data.ParameterDirection.InputOutput
                p_faxpriv.Value = ""

                Dim p_faxjobb As New Data.DB2.iSeries.iDB2Parameter("faxjobb", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_faxjobb.Direction = Data.ParameterDirection.InputOutput
                p_faxjobb.Value = ""

                Dim p_levadresseNavn As New Data.DB2.iSeries.iDB2Parameter("levadresseNavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseNavn.Direction = Data.ParameterDirection.InputOutput
                p_levadresseNavn.Value = ""

                Dim p_levadresseAdr1 As New Data.DB2.iSeries.iDB2Parameter("levadresseAdr1", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseAdr1.Direction = Data.ParameterDirection.InputOutput
                p_levadresseAdr1.Value = ""

                Dim p_levadresseAdr2 As New Data.DB2.iSeries.iDB2Parameter("levadresseAdr2", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseAdr2.Direction = Data.ParameterDirection.InputOutput
                p_levadresseAdr2.Value = ""

                Dim p_levadressePostnr As New Data.DB2.iSeries.iDB2Parameter("levadressePostnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadressePostnr.Direction = Data.ParameterDirection.InputOutput
                p_levadressePostnr.Value = ""

                Dim p_levadresseSted As New Data.DB2.iSeries.iDB2Parameter("levadresseSted", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseSted.Direction = Data.ParameterDirection.InputOutput
                p_levadresseSted.Value = ""

                Dim p_levadresseLand As New Data.DB2.iSeries.iDB2Parameter("levadresseLand", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_levadresseLand.Direction = Data.ParameterDirection.InputOutput
                p_levadresseLand.Value = ""

                Dim p_regnr As New Data.DB2.iSeries.iDB2Parameter("regnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_regnr.Direction = Data.ParameterDirection.InputOutput
                p_regnr.Value = ""

                Dim p_selgernummer As New Data.DB2.iSeries.iDB2Parameter("selgernummer", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_selgernummer.Direction = Data.ParameterDirection.InputOutput
                p_selgernummer.Value = ""

                Dim p_salgstype As New Data.DB2.iSeries.iDB2Parameter("salgstype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_salgstype.Direction = Data.ParameterDirection.InputOutput
                p_salgstype.Value = ""

                Dim p_fakturatype As New Data.DB2.iSeries.iDB2Parameter("fakturatype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_fakturatype.Direction = Data.ParameterDirection.InputOutput
                p_fakturatype.Value = ""

                Dim p_salgskanal As New Data.DB2.iSeries.iDB2Parameter("salgskanal", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_salgskanal.Direction = Data.ParameterDirection.InputOutput
                p_salgskanal.Value = ""

                Dim p_forsendelsesmetode As New Data.DB2.iSeries.iDB2Parameter("forsendelsesmetode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_forsendelsesmetode.Direction = Data.ParameterDirection.InputOutput
                p_forsendelsesmetode.Value = ""

                Dim p_momskode As New Data.DB2.iSeries.iDB2Parameter("momskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_momskode.Direction = Data.ParameterDirection.InputOutput
                p_momskode.Value = ""

                Dim p_brukerkode As New Data.DB2.iSeries.iDB2Parameter("brukerkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_brukerkode.Direction = Data.ParameterDirection.InputOutput
                p_brukerkode.Value = ""

                Dim p_rekvnr As New Data.DB2.iSeries.iDB2Parameter("rekvnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_rekvnr.Direction = Data.ParameterDirection.InputOutput
                p_rekvnr.Value = ""

                Dim p_enkeltfakturakode As New Data.DB2.iSeries.iDB2Parameter("enkeltfakturakode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_enkeltfakturakode.Direction = Data.ParameterDirection.InputOutput
                p_enkeltfakturakode.Value = ""

                Dim p_regnrinfo As New Data.DB2.iSeries.iDB2Parameter("regnrinfo", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_regnrinfo.Direction = Data.ParameterDirection.InputOutput
                p_regnrinfo.Value = ""

                Dim p_selgernavn As New Data.DB2.iSeries.iDB2Parameter("selgernavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_selgernavn.Direction = Data.ParameterDirection.InputOutput
                p_selgernavn.Value = ""

                Dim p_orderstatus As New Data.DB2.iSeries.iDB2Parameter("orderstatus", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_orderstatus.Direction = Data.ParameterDirection.InputOutput
                p_orderstatus.Value = ""

                Dim p_behkode As New Data.DB2.iSeries.iDB2Parameter("behkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_behkode.Direction = Data.ParameterDirection.InputOutput
                p_behkode.Value = "00"

                Dim p_retkode As New Data.DB2.iSeries.iDB2Parameter("retkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_retkode.Direction = Data.ParameterDirection.InputOutput
                ' "01" is the retkode preset that distinguishes this read from the create ("22")
                ' and update ("21") calls.
                p_retkode.Value = "01"

                With c.Parameters
                    .Add(p_ordrenr)
                    .Add(p_kundenr)
                    .Add(p_ordredato)
                    .Add(p_ordrebelop)
                    .Add(p_kundenavn)
                    .Add(p_kundeadresse1)
                    .Add(p_kundeadresse2)
                    .Add(p_kundepostnr)
                    .Add(p_kundested)
                    .Add(p_kundeland)

                    .Add(p_tlfpriv)
                    .Add(p_tlfjobb)
                    .Add(p_tlfmob)
                    .Add(p_faxpriv)
                    .Add(p_faxjobb)
                    .Add(p_levadresseNavn)
                    .Add(p_levadresseAdr1)
                    .Add(p_levadresseAdr2)
                    .Add(p_levadressePostnr)
                    .Add(p_levadresseSted)
                    .Add(p_levadresseLand)

                    .Add(p_regnr)
                    .Add(p_selgernummer)

                    .Add(p_salgstype)
                    .Add(p_fakturatype)

                    .Add(p_salgskanal)
                    .Add(p_forsendelsesmetode)
                    .Add(p_momskode)
                    .Add(p_brukerkode)
                    .Add(p_rekvnr)
                    .Add(p_enkeltfakturakode)
                    .Add(p_regnrinfo)

                    .Add(p_selgernavn)
                    .Add(p_orderstatus)

                    .Add(p_behkode)
                    .Add(p_retkode)

                End With

                ' The program writes the order's fields into the InputOutput parameters. Nothing
                ' is returned as a result set.
                c.ExecuteNonQuery()

                ' On success every field is copied into localOrder, with the same trimming and
                ' postnr rule as OpprettOrdre.
                If p_behkode.Value.ToString.Trim = "00" Then
                    ' localOrder receives the trimmed order number the program returns, which may
                    ' differ in padding from the argument.
                    localOrder.OrderNr = p_ordrenr.Value.ToString.Trim
                    localOrder.CustNr = p_kundenr.Value.ToString.Trim
                    localOrder.OrderDate = p_ordredato.Value.ToString.Trim
                    localOrder.OrderSum = p_ordrebelop.Value.ToString.Trim
                    localOrder.CustName = p_kundenavn.Value.ToString.Trim
                    localOrder.CustAdr1 = p_kundeadresse1.Value.ToString.Trim
                    localOrder.CustAdr2 = p_kundeadresse2.Value.ToString.Trim
                    localOrder.CustPostnr = p_kundepostnr.Value.ToString.Trim

                    ' The same five-character, leading-zero rule as in OpprettOrdre applies before
                    ' CustPostalCode is built.
                    If localOrder.CustPostnr.Length = 5 Then
                        If localOrder.CustPostnr.Substring(0, 1) = "0" Then
                            localOrder.CustPostnr = localOrder.CustPostnr.Substring(1, 4)
                        End If
                    End If

                    localOrder.CustSted = p_kundested.Value.ToString.Trim
                    ' With postnr "1234" and sted "Sted" this gives "1234 Sted".
                    localOrder.CustPostalCode = localOrder.CustPostnr.TrimEnd() + " " + localOrder.CustSted.TrimEnd()
                    localOrder.CustLand = p_kundeland.Value.ToString.Trim

                    localOrder.PhonePrivate = p_tlfpriv.Value.ToString.Trim
                    localOrder.PhoneWork = p_tlfjobb.Value.ToString.Trim
                    localOrder.PhoneCell = p_tlfmob.Value.ToString.Trim
                    localOrder.FaxPrivate = p_faxpriv.Value.ToString.Trim
                    localOrder.FaxWork = p_faxjobb.Value.ToString.Trim
                    localOrder.DelAdrCustName = p_levadresseNavn.Value.ToString.Trim
                    localOrder.DelAdr1 = p_levadresseAdr1.Value.ToString.Trim
                    localOrder.DelAdr2 = p_levadresseAdr2.Value.ToString.Trim
                    localOrder.DelPostnr = p_levadressePostnr.Value.ToString.Trim
                    localOrder.DelSted = p_levadresseSted.Value.ToString.Trim
                    localOrder.DelLand = p_levadresseLand.Value.ToString.Trim
                    localOrder.RegNr = p_regnr.Value.ToString.Trim
                    localOrder.SellerNr = p_selgernummer.Value.ToString.Trim

                    localOrder.SalesType = p_salgstype.Value.ToString.Trim
                    localOrder.InvoiceType = p_fakturatype.Value.ToString.Trim

                    localOrder.SalesChannel = p_salgskanal.Value.ToString.Trim
                    localOrder.ShipmentMethod = p_forsendelsesmetode.Value.ToString.Trim
                    localOrder.TaxCode = p_momskode.Value.ToString.Trim
                    localOrder.UserCode = p_brukerkode.Value.ToString.Trim
                    localOrder.RekvNr = p_rekvnr.Value.ToString.Trim
                    localOrder.SingleInvoiceCode = p_enkeltfakturakode.Value.ToString.Trim
                    localOrder.RegNrInfo = p_regnrinfo.Value.ToString.Trim

                    localOrder.SellerName = p_selgernavn.Value.ToString.Trim
                    ' Orderstatus is the last field filled. After this line localOrder holds the
                    ' complete header.
                    localOrder.Orderstatus = p_orderstatus.Value.ToString.Trim

                Else
                    ' Setting the variable to Nothing makes the method return Nothing. The partly
                    ' built object is discarded.
                    localOrder = Nothing

                End If

            End Using

            ' The caller receives either a filled Order or Nothing, and this instance is not
            ' modified either way.
            Return localOrder
        End Function

        ''' <summary>
        ''' English-named entry point with the same behaviour as HentOrdre.
        ''' </summary>
        Public Function FetchOrder(ByVal ordernr As String, ByVal server As Iseries.Server) As Order
            ' FetchOrder only forwards, so it returns Nothing under the same condition as
            ' HentOrdre.
            Return HentOrdre(ordernr, server)
        End Function

#End Region

#Region " textline "

        ''' <summary>
        ''' Updates one part line through dlp203CL with behandlingskode "21" and copies all outputs
        ''' back into orderline. DeletePartLine and CreatePartLine use the same 19-marker call with
        ''' "23" and "22". The order number always comes from this Order, not from
        ''' orderline.Ordernr.
        ''' </summary>
        Public Sub EditPartLine(ByVal server As Iseries.Server, ByVal orderline As OrderLine)

            ' The command is disposed at End Using. Changes reach the caller only through the
            ' mutated orderline.
            Using c As New Data.DB2.iSeries.iDB2Command

                ' Nineteen markers match the nineteen Add calls. All three part-line methods share
                ' this layout.
                c.CommandText = "call ixneRa.dlp203CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                c.Connection = server.Connection

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                ' Because the order number comes from Me.OrderNr, the method must run on an Order
                ' whose OrderNr is set, even when orderline carries its own number.
                p_ordrenr.Value = Me.OrderNr

                Dim p_linjenr As New Data.DB2.iSeries.iDB2Parameter("linjenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_linjenr.Direction = Data.ParameterDirection.InputOutput
                ' The line to update is chosen by OrderLineNr, sent as the second marker.
                p_linjenr.Value = orderline.OrderLineNr

                Dim p_skaffekode As New Data.DB2.iSeries.iDB2Parameter("skaffekode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_skaffekode.Direction = Data.ParameterDirection.InputOutput
                p_skaffekode.Value = orderline.Skaffekode

                Dim p_delenummer As New Data.DB2.iSeries.iDB2Parameter("delenummer", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_delenummer.Direction = Data.ParameterDirection.InputOutput
                p_delenummer.Value = orderline.Partnr

                Dim p_antall As New Data.DB2.iSeries.iDB2Parameter("antall", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_antall.Direction = Data.ParameterDirection.InputOutput
                ' Quantity goes in as text. The class does no numeric check, so any formatting is
                ' left to the program.
                p_antall.Value = orderline.Amount

                Dim p_antall_levert As New Data.DB2.iSeries.iDB2Parameter("antall_levert", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_antall_levert.Direction = Data.ParameterDirection.InputOutput
                p_antall_levert.Value = orderline.AntallLevert

                Dim p_antall_restnotert As New Data.DB2.iSeries.iDB2Parameter("antall_restnotert", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_antall_restnotert.Direction = Data.ParameterDirection.InputOutput
                p_antall_restnotert.Value = orderline.AntallRestnotert

                Dim p_bestillingskode As New Data.DB2.iSeries.iDB2Parameter("bestillingskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_bestillingskode.Direction = Data.ParameterDirection.InputOutput
                p_bestillingskode.Value = orderline.Bestillingskode

                Dim p_restkode As New Data.DB2.iSeries.iDB2Parameter("restkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_restkode.Direction = Data.ParameterDirection.InputOutput
                p_restkode.Value = orderline.Restkode

                Dim p_rabatt As New Data.DB2.iSeries.iDB2Parameter("rabatt", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_rabatt.Direction = Data.ParameterDirection.InputOutput
                p_rabatt.Value = orderline.Discount

                Dim p_pris As New Data.DB2.iSeries.iDB2Parameter("pris", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_pris.Direction = Data.ParameterDirection.InputOutput
                p_pris.Value = orderline.Price

                Dim p_deletekst As New Data.DB2.iSeries.iDB2Parameter("deletekst", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_deletekst.Direction = Data.ParameterDirection.InputOutput
                p_deletekst.Value = orderline.Text

                Dim p_salgskanal As New Data.DB2.iSeries.iDB2Parameter("salgskanal", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_salgskanal.Direction = Data.ParameterDirection.InputOutput
                p_salgskanal.Value = orderline.Salgskanal

                Dim p_enhetsbetegnelse As New Data.DB2.iSeries.iDB2Parameter("enhetsbetegnelse", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_enhetsbetegnelse.Direction = Data.ParameterDirection.InputOutput
                p_enhetsbetegnelse.Value = orderline.Enhetsbetegnelse

                Dim p_lagernr As New Data.DB2.iSeries.iDB2Parameter("lagernr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_lagernr.Direction = Data.ParameterDirection.InputOutput
                p_lagernr.Value = orderline.Lagernr

                Dim p_programinfo As New Data.DB2.iSeries.iDB2Parameter("programinfo", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_programinfo.Direction = Data.ParameterDirection.InputOutput
                ' programinfo and programdata are passed through as the line holds them and come
                ' back trimmed.
                p_programinfo.Value = orderline.Programinfo

                Dim p_programdata As New Data.DB2.iSeries.iDB2Parameter("programdata", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_programdata.Direction = Data.ParameterDirection.InputOutput
                p_programdata.Value = orderline.Programdata


                ' behandlingskode is the value that differs between the edit, create and delete
                ' calls to dlp203CL.
                Dim p_behandlingskode As New Data.DB2.iSeries.iDB2Parameter("behandlingskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_behandlingskode.Direction = Data.ParameterDirection.InputOutput
                p_behandlingskode.Value = "21"

                Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_returkode.Direction = Data.ParameterDirection.InputOutput
                ' returkode starts as "00". The value written back becomes Statuskode on the line.
                p_returkode.Value = "00"

                With c.Parameters
                    .Add(p_ordrenr)
                    .Add(p_linjenr)
                    .Add(p_skaffekode)
                    .Add(p_delenummer)
                    .Add(p_antall)
                    .Add(p_antall_levert)
                    .Add(p_antall_restnotert)
                    .Add(p_bestillingskode)
                    .Add(p_restkode)
                    .Add(p_rabatt)
                    .Add(p_pris)
                    .Add(p_deletekst)
                    .Add(p_salgskanal)
                    .Add(p_enhetsbetegnelse)
                    .Add(p_lagernr)
                    .Add(p_programinfo)
                    .Add(p_programdata)
                    .Add(p_behandlingskode)
                    .Add(p_returkode)
                End With

                ' After this call every InputOutput slot holds the program's version of the line.
                c.ExecuteNonQuery()

                With orderline
                    ' orderline.Ordernr is overwritten with the order number the program returns,
                    ' so afterwards it matches this Order's number as the program saw it.
                    .Ordernr = p_ordrenr.Value.ToString.Trim
                    .OrderLineNr = p_linjenr.Value.ToString.Trim
                    .Skaffekode = p_skaffekode.Value.ToString.Trim
                    .Partnr = p_delenummer.Value.ToString.Trim
                    .Amount = p_antall.Value.ToString.Trim
                    .AntallLevert = p_antall_levert.Value.ToString.Trim
                    .AntallRestnotert = p_antall_restnotert.Value.ToString.Trim
                    .Bestillingskode = p_bestillingskode.Value.ToString.Trim
                    .Restkode = p_restkode.Value.ToString.Trim

                    .Discount = p_rabatt.Value.ToString.Trim
                    .Price = p_pris.Value.ToString.Trim
                    .Text = p_deletekst.Value.ToString.Trim
                    .Salgskanal = p_salgskanal.Value.ToString.Trim
                    .Enhetsbetegnelse = p_enhetsbetegnelse.Value.ToString.Trim
                    .Lagernr = p_lagernr.Value.ToString.Trim
                    ' The second Trim has no further effect. Programinfo ends up trimmed once,
                    ' like the other fields.
                    .Programinfo = p_programinfo.Value.ToString.Trim.Trim
                    .Programdata = p_programdata.Value.ToString.Trim
                    ' Statuskode takes the returkode written back; it went in as "00".
                    .Statuskode = p_returkode.Value.ToString.Trim
                End With
            End Using
        End Sub

        ''' <summary>
        ''' Deletes the line identified by this order's number and orderline.OrderLineNr, with
        ''' behandlingskode "23". restkode is sent blank here rather than taken from the line.
        ''' Afterwards orderline is refreshed from the outputs, Statuskode included.
        ''' </summary>
        Public Sub DeletePartLine(ByVal server As Iseries.Server, ByRef orderline As OrderLine)

            ' ByRef is not needed for the changes below, because they mutate the object the caller
            ' already holds. The reference itself is never replaced.
            Using c As New Data.DB2.iSeries.iDB2Command

                c.CommandText = "call ixneRa.dlp203CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                c.Connection = server.Connection

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                p_ordrenr.Value = Me.OrderNr

                Dim p_linjenr As New Data.DB2.iSeries.iDB2Parameter("linjenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_linjenr.Direction = Data.ParameterDirection.InputOutput
                ' The line to delete is identified by this Order's number and OrderLineNr. The
                ' other values go along as held.
                p_linjenr.Value = orderline.OrderLineNr

                Dim p_skaffekode As New Data.DB2.iSeries.iDB2Parameter("skaffekode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_skaffekode.Direction = Data.ParameterDirection.InputOutput
                p_skaffekode.Value = orderline.Skaffekode

                Dim p_delenummer As New Data.DB2.iSeries.iDB2Parameter("delenummer", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_delenummer.Direction = Data.ParameterDirection.InputOutput
                p_delenummer.Value = orderline.Partnr

                Dim p_antall As New Data.DB2.iSeries.iDB2Parameter("antall", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_antall.Direction = Data.ParameterDirection.InputOutput
                p_antall.Value = orderline.Amount

                Dim p_antall_levert As New Data.DB2.iSeries.iDB2Parameter("antall_levert", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_antall_levert.Direction = Data.ParameterDirection.InputOutput
                p_antall_levert.Value = orderline.AntallLevert

                Dim p_antall_restnotert As New Data.DB2.iSeries.iDB2Parameter("antall_restnotert", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_antall_restnotert.Direction = Data.ParameterDirection.InputOutput
                p_antall_restnotert.Value = orderline.AntallRestnotert

                Dim p_bestillingskode As New Data.DB2.iSeries.iDB2Parameter("bestillingskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_bestillingskode.Direction = Data.ParameterDirection.InputOutput
                p_bestillingskode.Value = orderline.Bestillingskode

                Dim p_restkode As New Data.DB2.iSeries.iDB2Parameter("restkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_restkode.Direction = Data.ParameterDirection.InputOutput
                p_restkode.Value = ""

                Dim p_rabatt As New Data.DB2.iSeries.iDB2Parameter("rabatt", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_rabatt.Direction = Data.ParameterDirection.InputOutput
                p_rabatt.Value = orderline.Discount

                Dim p_pris As New Data.DB2.iSeries.iDB2Parameter("pris", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_pris.Direction = Data.ParameterDirection.InputOutput
                p_pris.Value = orderline.Price

                Dim p_deletekst As New Data.DB2.iSeries.iDB2Parameter("deletekst", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_deletekst.Direction = Data.ParameterDirection.InputOutput
                p_deletekst.Value = orderline.Text

                Dim p_salgskanal As New Data.DB2.iSeries.iDB2Parameter("salgskanal", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_salgskanal.Direction = Data.ParameterDirection.InputOutput
                p_salgskanal.Value = orderline.Salgskanal

                Dim p_enhetsbetegnelse As New Data.DB2.iSeries.iDB2Parameter("enhetsbetegnelse", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_enhetsbetegnelse.Direction = Data.ParameterDirection.InputOutput
                p_enhetsbetegnelse.Value = orderline.Enhetsbetegnelse

                Dim p_lagernr As New Data.DB2.iSeries.iDB2Parameter("lagernr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_lagernr.Direction = Data.ParameterDirection.InputOutput
                p_lagernr.Value = orderline.Lagernr

                Dim p_programinfo As New Data.DB2.iSeries.iDB2Parameter("programinfo", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_programinfo.Direction = Data.ParameterDirection.InputOutput
                p_programinfo.Value = orderline.Programinfo

                Dim p_programdata As New Data.DB2.iSeries.iDB2Parameter("programdata", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_programdata.Direction = Data.ParameterDirection.InputOutput
                p_programdata.Value = orderline.Programdata

                Dim p_behandlingskode As New Data.DB2.iSeries.iDB2Parameter("behandlingskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_behandlingskode.Direction = Data.ParameterDirection.InputOutput
                ' "23" selects the delete handling here, and the same value is the delete preset
                ' in DeleteTextLine.
                p_behandlingskode.Value = "23"

                Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_returkode.Direction = Data.ParameterDirection.InputOutput
                p_returkode.Value = "00"

                With c.Parameters
                    .Add(p_ordrenr)
                    .Add(p_linjenr)
                    .Add(p_skaffekode)
                    .Add(p_delenummer)
                    .Add(p_antall)
                    .Add(p_antall_levert)
                    .Add(p_antall_restnotert)
                    .Add(p_bestillingskode)
                    .Add(p_restkode)
                    .Add(p_rabatt)
                    .Add(p_pris)
                    .Add(p_deletekst)
                    .Add(p_salgskanal)
                    .Add(p_enhetsbetegnelse)
                    .Add(p_lagernr)
                    .Add(p_programinfo)
                    .Add(p_programdata)
                    .Add(p_behandlingskode)
                    .Add(p_returkode)
                End With

                ' After the call, orderline reflects whatever the program wrote back.
                c.ExecuteNonQuery()

                With orderline
                    ' A deleted line object stays in the caller's hands with refreshed fields.
                    ' Removing it from any list is up to the caller.
                    .Ordernr = p_ordrenr.Value.ToString.Trim
                    .OrderLineNr = p_linjenr.Value.ToString.Trim
                    .Skaffekode = p_skaffekode.Value.ToString.Trim
                    .Partnr = p_delenummer.Value.ToString.Trim
                    .Amount = p_antall.Value.ToString.Trim
                    .AntallLevert = p_antall_levert.Value.ToString.Trim
                    .AntallRestnotert = p_antall_restnotert.Value.ToString.Trim
                    .Bestillingskode = p_bestillingskode.Value.ToString.Trim
                    ' Restkode is read back from the output even though the input was blank.
                    .Restkode = p_restkode.Value.ToString.Trim

                    .Discount = p_rabatt.Value.ToString.Trim

                    .Price = p_pris.Value.ToString.Trim
                    .Text = p_deletekst.Value.ToString.Trim
                    .Salgskanal = p_salgskanal.Value.ToString.Trim
                    .Enhetsbetegnelse = p_enhetsbetegnelse.Value.ToString.Trim
                    .Lagernr = p_lagernr.Value.ToString.Trim
                    .Programinfo = p_programinfo.Value.ToString.Trim.Trim
                    .Programdata = p_programdata.Value.ToString.Trim

                    ' Statuskode carries the program's return code, as in EditPartLine.
                    .Statuskode = p_returkode.Value.ToString.Trim
                End With
            End Using
        End Sub

        ''' <summary>
        ''' Adds a part line with behandlingskode "22". linjenr goes in blank, and the value the
        ''' program writes back is copied into both OrderLineNr and DataLineNr.
        ''' </summary>
        Public Sub CreatePartLine(ByVal server As Iseries.Server, ByRef orderline As OrderLine)
            ' Like DeletePartLine, the ByRef parameter is only mutated, never reassigned.
            Using c As New Data.DB2.iSeries.iDB2Command

                c.CommandText = "call ixneRa.dlp203CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                c.Connection = server.Connection

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                ' The new line is attached to this Order's number.
                p_ordrenr.Value = Me.OrderNr

                Dim p_linjenr As New Data.DB2.iSeries.iDB2Parameter("linjenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_linjenr.Direction = Data.ParameterDirection.InputOutput
                p_linjenr.Value = ""

                Dim p_skaffekode As New Data.DB2.iSeries.iDB2Parameter("skaffekode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_skaffekode.Direction = Data.ParameterDirection.InputOutput
                p_skaffekode.Value = orderline.Skaffekode

                Dim p_delenummer As New Data.DB2.iSeries.iDB2Parameter("delenummer", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_delenummer.Direction = Data.ParameterDirection.InputOutput
                p_delenummer.Value = orderline.Partnr

                Dim p_antall As New Data.DB2.iSeries.iDB2Parameter("antall", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_antall.Direction = Data.ParameterDirection.InputOutput
                p_antall.Value = orderline.Amount

                Dim p_antall_levert As New Data.DB2.iSeries.iDB2Parameter("antall_levert", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_antall_levert.Direction = Data.ParameterDirection.InputOutput
                p_antall_levert.Value = orderline.AntallLevert

                Dim p_antall_restnotert As New Data.DB2.iSeries.iDB2Parameter("antall_restnotert", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_antall_restnotert.Direction = Data.ParameterDirection.InputOutput
                p_antall_restnotert.Value = orderline.AntallRestnotert

                Dim p_bestillingskode As New Data.DB2.iSeries.iDB2Parameter("bestillingskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_bestillingskode.Direction = Data.ParameterDirection.InputOutput
                p_bestillingskode.Value = orderline.Bestillingskode

                Dim p_restkode As New Data.DB2.iSeries.iDB2Parameter("restkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_restkode.Direction = Data.ParameterDirection.InputOutput
                ' Unlike DeletePartLine, restkode is taken from the line here.
                p_restkode.Value = orderline.Restkode

                Dim p_rabatt As New Data.DB2.iSeries.iDB2Parameter("rabatt", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_rabatt.Direction = Data.ParameterDirection.InputOutput
                p_rabatt.Value = orderline.Discount

                Dim p_pris As New Data.DB2.iSeries.iDB2Parameter("pris", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_pris.Direction = Data.ParameterDirection.InputOutput
                p_pris.Value = orderline.Price

                Dim p_deletekst As New Data.DB2.iSeries.iDB2Parameter("deletekst", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_deletekst.Direction = Data.ParameterDirection.InputOutput
                p_deletekst.Value = orderline.Text

                Dim p_salgskanal As New Data.DB2.iSeries.iDB2Parameter("salgskanal", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_salgskanal.Direction = Data.ParameterDirection.InputOutput
                p_salgskanal.Value = orderline.Salgskanal

                Dim p_enhetsbetegnelse As New Data.DB2.iSeries.iDB2Parameter("enhetsbetegnelse", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_enhetsbetegnelse.Direction = Data.ParameterDirection.InputOutput
                p_enhetsbetegnelse.Value = orderline.Enhetsbetegnelse

                Dim p_lagernr As New Data.DB2.iSeries.iDB2Parameter("lagernr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_lagernr.Direction = Data.ParameterDirection.InputOutput
                p_lagernr.Value = orderline.Lagernr

                Dim p_programinfo As New Data.DB2.iSeries.iDB2Parameter("programinfo", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_programinfo.Direction = Data.ParameterDirection.InputOutput
                p_programinfo.Value = orderline.Programinfo

                Dim p_programdata As New Data.DB2.iSeries.iDB2Parameter("programdata", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_programdata.Direction = Data.ParameterDirection.InputOutput
                p_programdata.Value = orderline.Programdata

                Dim p_behandlingskode As New Data.DB2.iSeries.iDB2Parameter("behandlingskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_behandlingskode.Direction = Data.ParameterDirection.InputOutput
                ' "22" selects creation in the shared dlp203CL call.
                p_behandlingskode.Value = "22"

                Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_returkode.Direction = Data.ParameterDirection.InputOutput
                p_returkode.Value = "00"

                With c.Parameters
                    .Add(p_ordrenr)
                    .Add(p_linjenr)
                    .Add(p_skaffekode)
                    .Add(p_delenummer)
                    .Add(p_antall)
                    .Add(p_antall_levert)
                    .Add(p_antall_restnotert)
                    .Add(p_bestillingskode)
                    .Add(p_restkode)
                    .Add(p_rabatt)
                    .Add(p_pris)
                    .Add(p_deletekst)
                    .Add(p_salgskanal)
                    .Add(p_enhetsbetegnelse)
                    .Add(p_lagernr)
                    .Add(p_programinfo)
                    .Add(p_programdata)
                    .Add(p_behandlingskode)
                    .Add(p_returkode)
                End With

                ' The program fills in the new line number and any other values it decides. All of
                ' them are copied back below.
                c.ExecuteNonQuery()

                With orderline
                    .Ordernr = p_ordrenr.Value.ToString.Trim
                    ' OrderLineNr keeps the program's text, for example "007", while DataLineNr
                    ' below receives the integer form.
                    .OrderLineNr = p_linjenr.Value.ToString.Trim
                    ' DataLineNr is the line number as an integer string, so "007" becomes "7".
                    ' CInt throws if the program returns a blank or non-numeric line number. In
                    ' that case orderline has already received Ordernr and OrderLineNr but nothing
                    ' after them.
                    .DataLineNr = CInt(p_linjenr.Value.ToString.Trim).ToString
                    .Skaffekode = p_skaffekode.Value.ToString.Trim
                    .Partnr = p_delenummer.Value.ToString.Trim
                    .Amount = p_antall.Value.ToString.Trim
                    .AntallLevert = p_antall_levert.Value.ToString.Trim
                    .AntallRestnotert = p_antall_restnotert.Value.ToString.Trim
                    .Bestillingskode = p_bestillingskode.Value.ToString.Trim
                    ' Restkode and the fields after it are assigned only if the CInt conversion
                    ' above succeeded.
                    .Restkode = p_restkode.Value.ToString.Trim

                    .Discount = p_rabatt.Value.ToString.Trim
                    .Price = p_pris.Value.ToString.Trim
                    .Text = p_deletekst.Value.ToString.Trim
                    .Salgskanal = p_salgskanal.Value.ToString.Trim
                    .Enhetsbetegnelse = p_enhetsbetegnelse.Value.ToString.Trim
                    .Lagernr = p_lagernr.Value.ToString.Trim
                    .Programinfo = p_programinfo.Value.ToString.Trim.Trim
                    .Programdata = p_programdata.Value.ToString.Trim

                    ' Statuskode holds the returkode the program wrote back, which started as
                    ' "00".
                    .Statuskode = p_returkode.Value.ToString.Trim
                End With
            End Using
        End Sub

        ''' <summary>
        ''' dlp202CL handles reading, editing, creating and deleting a text line. The call is the
        ''' same in all four methods except for the returkode preset ("01" read, "21" edit, "22"
        ''' create, "23" delete) and whether text is sent. Here the text goes in blank and the
        ''' program's text is copied back. After the call, Behandlingskode and Returkode on the line
        ''' hold the program's outputs.
        ''' </summary>
        Public Sub ReadTextLine(ByVal server As Iseries.Server, ByRef orderTxtline As OrderTextLine)
            ' The command is disposed at End Using. Outputs reach the caller only through
            ' orderTxtline.
            Using c As New Data.DB2.iSeries.iDB2Command
                With c
                    .Connection = server.Connection
                    ' Five markers, shared by the four text-line methods.
                    .CommandText = "call ixneRa.dlp202CL(?,?,?,?,?)"

                    Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                    ' The order number comes from the text line, not from Me.OrderNr, unlike the
                    ' part-line methods.
                    p_ordrenr.Value = orderTxtline.OrderNr

                    Dim p_linjenr As New Data.DB2.iSeries.iDB2Parameter("linjenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_linjenr.Direction = Data.ParameterDirection.InputOutput
                    p_linjenr.Value = orderTxtline.LinjeNr

                    Dim p_tekst As New Data.DB2.iSeries.iDB2Parameter("tekst", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_tekst.Direction = Data.ParameterDirection.InputOutput
                    p_tekst.Value = ""

                    Dim p_behkode As New Data.DB2.iSeries.iDB2Parameter("behandlingskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_behkode.Direction = Data.ParameterDirection.InputOutput
                    ' In the text-line calls behandlingskode is fixed at "00" and the varying code
                    ' sits in returkode, the reverse of dlp203CL, where behandlingskode varies.
                    p_behkode.Value = "00"

                    Dim p_retur As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_retur.Direction = Data.ParameterDirection.InputOutput
                    ' "01" is the read preset here, the same value HentOrdre sends to dlp2011CL.
                    p_retur.Value = "01"

                    With .Parameters
                        .Add(p_ordrenr)
                        .Add(p_linjenr)
                        .Add(p_tekst)
                        .Add(p_behkode)
                        .Add(p_retur)
                    End With

                    ' The program's outputs replace the five input values, so a read with an
                    ' unknown line number returns whatever the program leaves.
                    .ExecuteNonQuery()

                    With orderTxtline
                        .OrderNr = p_ordrenr.Value.ToString.Trim
                        .LinjeNr = p_linjenr.Value.ToString.Trim
                        ' The text comes back trimmed, so trailing spaces in a stored text line do
                        ' not survive a read.
                        .Tekst = p_tekst.Value.ToString.Trim
                        .Behandlingskode = p_behkode.Value.ToString.Trim
                        ' Returkode on the line holds the program's answer after the call, not the
                        ' "01" preset.
                        .Returkode = p_retur.Value.ToString.Trim
                    End With

                End With
            End Using
        End Sub

        ''' <summary>
        ''' Deletes a text line with returkode preset to "23"; the text goes in blank. The line
        ''' object is refreshed from the outputs afterwards.
        ''' </summary>
        Public Sub DeleteTextLine(ByVal server As Iseries.Server, ByRef orderTxtline As OrderTextLine)
            ' Same shape as ReadTextLine. Only the returkode preset differs.
            Using c As New Data.DB2.iSeries.iDB2Command
                With c
                    .Connection = server.Connection
                    .CommandText = "call ixneRa.dlp202CL(?,?,?,?,?)"

                    Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                    p_ordrenr.Value = orderTxtline.OrderNr

                    Dim p_linjenr As New Data.DB2.iSeries.iDB2Parameter("linjenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_linjenr.Direction = Data.ParameterDirection.InputOutput
                    ' The line to delete is identified by OrderNr and LinjeNr from the text line.
                    p_linjenr.Value = orderTxtline.LinjeNr

                    Dim p_tekst As New Data.DB2.iSeries.iDB2Parameter("tekst", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_tekst.Direction = Data.ParameterDirection.InputOutput
                    p_tekst.Value = ""

                    Dim p_behkode As New Data.DB2.iSeries.iDB2Parameter("behandlingskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_behkode.Direction = Data.ParameterDirection.InputOutput
                    p_behkode.Value = "00"

                    Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_returkode.Direction = Data.ParameterDirection.InputOutput
                    p_returkode.Value = "23"

                    With .Parameters
                        .Add(p_ordrenr)
                        .Add(p_linjenr)
                        .Add(p_tekst)
                        .Add(p_behkode)
                        .Add(p_returkode)
                    End With

                    ' After the call the line object holds the program's values, not the inputs.
                    .ExecuteNonQuery()

                    With orderTxtline
                        .OrderNr = p_ordrenr.Value.ToString.Trim
                        .LinjeNr = p_linjenr.Value.ToString.Trim
                        .Tekst = p_tekst.Value.ToString.Trim
                        .Behandlingskode = p_behkode.Value.ToString.Trim
                        ' The caller reads Returkode to learn what the program answered. This
                        ' method does not check it.
                        .Returkode = p_returkode.Value.ToString.Trim
                    End With

                End With
            End Using
        End Sub

        ''' <summary>
        ''' Saves the line's text with returkode preset to "21", then refreshes the line object from
        ''' the outputs.
        ''' </summary>
        Public Sub EditTextLine(ByVal server As Iseries.Server, ByRef orderTxtline As OrderTextLine)
            ' The third marker carries the line's text, so an edit replaces the stored text with
            ' orderTxtline.Tekst.
            Using c As New Data.DB2.iSeries.iDB2Command
                With c
                    .Connection = server.Connection
                    .CommandText = "call ixneRa.dlp202CL(?,?,?,?,?)"

                    Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                    p_ordrenr.Value = orderTxtline.OrderNr

                    Dim p_linjenr As New Data.DB2.iSeries.iDB2Parameter("linjenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_linjenr.Direction = Data.ParameterDirection.InputOutput
                    p_linjenr.Value = orderTxtline.LinjeNr

                    Dim p_tekst As New Data.DB2.iSeries.iDB2Parameter("tekst", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_tekst.Direction = Data.ParameterDirection.InputOutput
                    ' Tekst is sent as held. Its trimmed form comes back below.
                    p_tekst.Value = orderTxtline.Tekst

                    Dim p_behkode As New Data.DB2.iSeries.iDB2Parameter("behandlingskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_behkode.Direction = Data.ParameterDirection.InputOutput
                    p_behkode.Value = "00"

                    Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_returkode.Direction = Data.ParameterDirection.InputOutput
                    p_returkode.Value = "21"

                    With .Parameters
                        .Add(p_ordrenr)
                        .Add(p_linjenr)
                        .Add(p_tekst)
                        .Add(p_behkode)
                        .Add(p_returkode)
                    End With

                    ' The refreshed values let the caller compare the stored text with what it
                    ' sent.
                    .ExecuteNonQuery()

                    With orderTxtline
                        .OrderNr = p_ordrenr.Value.ToString.Trim
                        .LinjeNr = p_linjenr.Value.ToString.Trim
                        .Tekst = p_tekst.Value.ToString.Trim
                        .Behandlingskode = p_behkode.Value.ToString.Trim
                        .Returkode = p_returkode.Value.ToString.Trim
                    End With
                End With
            End Using
        End Sub


        ''' <summary>
        ''' Deletes the whole order through dlp216CL with behkode "24". Returns "00" on success.
        ''' Otherwise it returns the retur code written back, an underscore and the behkode written
        ''' back. For example, retur "51" with behkode left at "24" gives "51_24".
        ''' </summary>
        Public Shared Function DeleteOrder(ByVal ordernr As String, ByVal server As Iseries.Server) As String
            ' retkode stays empty only when ExecuteNonQuery throws, because both branches below
            ' assign it.
            Dim retkode As String = ""
            Using c As New Data.DB2.iSeries.iDB2Command

                ' Three markers: order number, behkode and retur.
                c.CommandText = "call ixneRa.dlp216CL(?,?,?)"
                c.Connection = server.Connection

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                ' The order number comes from the argument, so the method is Shared and needs no
                ' Order instance.
                p_ordrenr.Value = ordernr

                Dim p_behkode As New Data.DB2.iSeries.iDB2Parameter("behkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_behkode.Direction = Data.ParameterDirection.InputOutput
                p_behkode.Value = "24"

                Dim p_retur As New Data.DB2.iSeries.iDB2Parameter("retur", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_retur.Direction = Data.ParameterDirection.InputOutput
                ' retur starts as "00". A program that leaves it untouched therefore makes this
                ' method report success.
                p_retur.Value = "00"

                With c.Parameters
                    .Add(p_ordrenr)
                    .Add(p_behkode)
                    .Add(p_retur)
                End With

                ' After the call both behkode and retur may hold values written by the program.
                c.ExecuteNonQuery()

                ' Success is judged by retur alone, and behkode is read only for the failure
                ' string.
                If p_retur.Value.ToString.Trim = "00" Then
                    retkode = p_retur.Value.ToString.Trim
                Else
                    ' A blank retur gives an underscore followed by behkode, for example "_24".
                    retkode = p_retur.Value.ToString.Trim + "_" + p_behkode.Value.ToString.Trim
                End If

            End Using
            Return retkode
        End Function


        ''' <summary>
        ''' Creates a text line with returkode preset to "22". LinjeNr is sent as the caller set it,
        ''' and the value the program writes back replaces it.
        ''' </summary>
        Public Sub CreateTextLine(ByVal server As Iseries.Server, ByRef orderTxtline As OrderTextLine)
            ' Same five-marker call as the other text-line methods. The line's text goes in, and
            ' the outputs come back.
            Using c As New Data.DB2.iSeries.iDB2Command
                With c
                    .Connection = server.Connection
                    .CommandText = "call ixneRa.dlp202CL(?,?,?,?,?)"

                    Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                    p_ordrenr.Value = orderTxtline.OrderNr

                    Dim p_linjenr As New Data.DB2.iSeries.iDB2Parameter("linjenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_linjenr.Direction = Data.ParameterDirection.InputOutput
                    ' The caller's LinjeNr goes in as the second marker. A blank value is passed
                    ' as blank.
                    p_linjenr.Value = orderTxtline.LinjeNr

                    Dim p_tekst As New Data.DB2.iSeries.iDB2Parameter("tekst", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_tekst.Direction = Data.ParameterDirection.InputOutput
                    p_tekst.Value = orderTxtline.Tekst

                    Dim p_behkode As New Data.DB2.iSeries.iDB2Parameter("behandlingskode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_behkode.Direction = Data.ParameterDirection.InputOutput
                    p_behkode.Value = "00"

                    Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p_returkode.Direction = Data.ParameterDirection.InputOutput
                    ' "22" is the create preset, as in CreatePartLine's behandlingskode.
                    p_returkode.Value = "22"

                    With .Parameters
                        .Add(p_ordrenr)
                        .Add(p_linjenr)
                        .Add(p_tekst)
                        .Add(p_behkode)
                        .Add(p_returkode)
                    End With

                    ' After the call orderTxtline carries the program's line number and text,
                    ' trimmed.
                    .ExecuteNonQuery()

                    With orderTxtline
                        .OrderNr = p_ordrenr.Value.ToString.Trim
                        .LinjeNr = p_linjenr.Value.ToString.Trim
                        .Tekst = p_tekst.Value.ToString.Trim
                        .Behandlingskode = p_behkode.Value.ToString.Trim
                        .Returkode = p_returkode.Value.ToString.Trim
                    End With

                End With
            End Using
        End Sub

#End Region

        ''' <summary>
        ''' The invoice number is an Integer, and the two-argument iDB2Parameter constructor takes
        ''' it as the parameter value, so no explicit iDB2DbType is set.
        ''' </summary>
        Public Function FakturaLinjer(ByVal fakturanr As Integer, ByVal server As Iseries.Server) As List(Of OrderLine)

            ' The list is filled by AddRange, so it holds the lines of all orders concatenated.
            Dim lOrderLinjer As New List(Of OrderLine)
            ' The lines of every order on the invoice, order by order.
            Using c As New Data.DB2.iSeries.iDB2Command
                ' ORDER BY ponrfv makes the orders, and so their blocks of lines, appear in
                ' ascending order-number order.
                c.CommandText = "select ponrfv from " & SystemSettings.LibPath & ".DHHD"" where pfnrfv = ? order by ponrfv"
                c.Connection = server.Connection
                ' The parameter is bound positionally to the one marker in the where clause.
                c.Parameters.Add(New Data.DB2.iSeries.iDB2Parameter("fakturanr", fakturanr))
                Dim dr As Data.DB2.iSeries.iDB2DataReader = c.ExecuteReader
                While dr.Read
                    ' Each DHHD row starts a separate OrderAllLines query on the same connection
                    ' while this reader is still open. An invoice with five orders runs six
                    ' queries in total.
                    lOrderLinjer.AddRange(OrderAllLines(dr.Item("ponrfv").ToString.Trim, server))
                End While
                ' The reader is closed before End Using disposes the command.
                dr.Close()
            End Using
            ' Lines filtered out by OrderAllLines, such as unrecognised "F" lines, are absent here
            ' as well.
            Return lOrderLinjer
        End Function

        ''' <summary>
        ''' Reads the stored lines of one order straight from the DHDT file instead of through a
        ''' program. Rows with qrecfv "S" or qkodfv "U" are left out. Lines of type "F" are kept
        ''' only when their text starts with a known fee word; those are turned into a plain priced
        ''' line, and other "F" lines are dropped.
        ''' </summary>
        Public Function OrderAllLines(ByVal ordrenr As String, ByVal server As Iseries.Server) As List(Of OrderLine)

            ' The suffix closes a quoted identifier. SystemSettings.LibPath must therefore end
            ' inside an opened double quote.
            Dim Tablibpath As String = SystemSettings.LibPath & ".DHDT"""
            ' The list starts empty, so an order with no eligible rows yields an empty list.
            Dim lOrderLinjer As New List(Of OrderLine)

            ' The comparisons with 'S' and 'U' are SQL inequalities, so a row whose qrecfv or
            ' qkodfv is NULL is also left out, because NULL comparisons are not true.
            Dim sql As String = "select * from " & Tablibpath & " where qonrfv=? and qrecfv <> 'S' and qkodfv <> 'U'"

            Using c As New Data.DB2.iSeries.iDB2Command

                ' These locals are declared once and overwritten on every row before they are
                ' used, so no value carries over from the previous line.
                Dim qlinfv As String
                Dim qvnrfv As String
                Dim qvgrfv As String
                Dim qtxtfv As String
                Dim qskdfv As String
                Dim qbesfv As String
                Dim qlevfv As String
                Dim qrstfv As String
                Dim qrabfv As String
                Dim qsprfv As String
                Dim qntifv As String
                Dim qlsmfv As String
                Dim qenhfv As String
                Dim qsknfv As String
                Dim qbtpfv As String
                Dim qrdkfv As String
                Dim qlnrfv As String
                Dim qsnrfv As String
                Dim qid1fv As String
                Dim qrecfv As String
                Dim qlplfv As String
                Dim qstkfv As String
                Dim qtrdfv As String
                Dim qorefv As String
                Dim qntofv As String
                Dim qgrlfv As String
                Dim qfblfv As String
                Dim qkomfv As String
                Dim q3i1fv As String

                ' The SQL text holds only the table name from LibPath. The order number is bound
                ' to the marker.
                c.CommandText = sql
                c.Connection = server.Connection

                ' The single marker binds ordrenr. Columns are read by name below, so their
                ' position in DHDT does not matter, but every named column must exist or Item
                ' throws.
                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                ' The order number is bound as iDB2Char with the default input direction.
                p_ordrenr.Value = ordrenr
                c.Parameters.Add(p_ordrenr)

                Dim dr As Data.DB2.iSeries.iDB2DataReader
                ' The reader returns every DHDT column because the statement selects *. The
                ' columns the loop needs are picked by name.
                dr = c.ExecuteReader

                While dr.Read

                    ' Every value is trimmed, so fixed-width padding never reaches the OrderLine.
                    qlinfv = dr.Item("qlinfv").ToString.Trim
                    ' ToString turns a DBNull column into an empty string, and Trim then removes
                    ' any fixed-width padding.
                    qvnrfv = dr.Item("qvnrfv").ToString.Trim
                    qvgrfv = dr.Item("qvgrfv").ToString.Trim
                    qtxtfv = dr.Item("qtxtfv").ToString.Trim
                    qskdfv = dr.Item("qskdfv").ToString.Trim
                    qbesfv = dr.Item("qbesfv").ToString.Trim
                    qlevfv = dr.Item("qlevfv").ToString.Trim
                    qrstfv = dr.Item("qrstfv").ToString.Trim
                    qrabfv = dr.Item("qrabfv").ToString.Trim
                    qsprfv = dr.Item("qsprfv").ToString.Trim
                    qntifv = dr.Item("qntifv").ToString.Trim
                    qlsmfv = dr.Item("qlsmfv").ToString.Trim
                    qenhfv = dr.Item("qenhfv").ToString.Trim
                    qsknfv = dr.Item("qsknfv").ToString.Trim
                    qbtpfv = dr.Item("qbtpfv").ToString.Trim
                    qrdkfv = dr.Item("qrdkfv").ToString.Trim
                    qlnrfv = dr.Item("qlnrfv").ToString.Trim
                    qsnrfv = dr.Item("qsnrfv").ToString.Trim
                    qid1fv = dr.Item("qid1fv").ToString.Trim
                    qrecfv = dr.Item("qrecfv").ToString.Trim
                    qlplfv = dr.Item("qlplfv").ToString.Trim
                    qstkfv = dr.Item("qstkfv").ToString.Trim
                    qtrdfv = dr.Item("qtrdfv").ToString.Trim
                    qorefv = dr.Item("qorefv").ToString.Trim
                    qntofv = dr.Item("qntofv").ToString.Trim
                    qgrlfv = dr.Item("qgrlfv").ToString.Trim
                    qfblfv = dr.Item("qfblfv").ToString.Trim
                    qkomfv = dr.Item("qkomfv").ToString.Trim
                    q3i1fv = dr.Item("Q3I1FV").ToString.Trim

                    ' A new OrderLine per row keeps the lines independent of each other.
                    Dim l As OrderLine = New OrderLine
                    With l
                        .Amount = qbesfv
                        .AntallLevert = qlevfv
                        .AntallRestnotert = qrstfv
                        .Bestillingskode = qbtpfv
                        ' DataLineNr and OrderLineNr both take qlinfv, the same pairing OrderLines
                        ' makes from its column 1.
                        .DataLineNr = qlinfv
                        .Discount = qrabfv
                        ' Enhetsbetegnelse is empty on lines read here, whereas OrderLines fills
                        ' it from the program's column 10.
                        .Enhetsbetegnelse = ""
                        .Lagernr = qlnrfv
                        .Lagerplass = qlplfv
                        ' LineType keeps the raw qrecfv so that the check after the With block can
                        ' drop unrecognised "F" lines.
                        .LineType = qrecfv
                        .Linjesum = qlsmfv
                        .Nettopris = qntifv
                        .OrderLineNr = qlinfv
                        ' Ordernr comes from the argument rather than from a column, so every line
                        ' carries the caller's order number text.
                        .Ordernr = ordrenr
                        .Partnr = qvnrfv
                        .Price = qsprfv
                        .Restkode = qrdkfv
                        .Salgskanal = qsknfv
                        .Selger = qsnrfv
                        .Skaffekode = qskdfv

                        ' Lines of type "T" and "F" take their text from qkomfv; all other lines
                        ' take it from qtxtfv.
                        If qrecfv = "T" Or qrecfv = "F" Then
                            ' For "T" and "F" lines the text is read from qkomfv, and the qtxtfv
                            ' value is ignored.
                            .Text = qkomfv
                        Else
                            .Text = qtxtfv
                        End If


                        ' An "F" line counts as a fee when its trimmed text starts, ignoring case,
                        ' with one of five words: fakturagebyr, faktureringsgebyr,
                        ' fakturaomkostninger, faktureringsomkostninger or administrasjonsgebyr.
                        ' Each check first makes sure the text is long enough for Substring, so
                        ' short texts never throw.
                        If qrecfv = "F" Then
                            ' lFakturagebyr records whether a fee word matched, and lFritekst
                            ' keeps the prefix taken by the last check that ran.
                            Dim lFakturagebyr As Boolean = False
                            Dim lFritekst As String = ""
                            ' The length test is strictly greater than 11, which means at least 12
                            ' characters, the length of "fakturagebyr". "Fakturagebyr 45,00"
                            ' passes with 18 characters.
                            If .Text.Trim.Length > 11 Then
                                lFritekst = .Text.Trim.Substring(0, 12)
                                If lFritekst.Trim.ToLower = "fakturagebyr" Then
                                    lFakturagebyr = True
                                End If
                            End If

                            ' The Not lFakturagebyr guard skips the remaining checks after a
                            ' match, so lFritekst keeps the matching prefix for use as the line's
                            ' text.
                            If Not lFakturagebyr AndAlso .Text.Trim.Length > 16 Then
                                lFritekst = .Text.Trim.Substring(0, 17)
                                If lFritekst.Trim.ToLower = "faktureringsgebyr" Then
                                    lFakturagebyr = True
                                End If
                            End If

                            ' A text must hold at least 19 characters before the 19-character
                            ' prefix is compared.
                            If Not lFakturagebyr AndAlso .Text.Trim.Length > 18 Then
                                lFritekst = .Text.Trim.Substring(0, 19)
                                If lFritekst.Trim.ToLower = "fakturaomkostninger" Then
                                    lFakturagebyr = True
                                End If
                            End If

                            ' The 24-character word is tested before the 20-character one. Since
                            ' the five words differ from their first letters on, at most one can
                            ' match.
                            If Not lFakturagebyr AndAlso .Text.Trim.Length > 23 Then
                                lFritekst = .Text.Trim.Substring(0, 24)
                                If lFritekst.Trim.ToLower = "faktureringsomkostninger" Then
                                    lFakturagebyr = True
                                End If
                            End If

                            ' If nothing matched, lFritekst holds a prefix that is not used,
                            ' because the conversion below runs only for a match.
                            If Not lFakturagebyr AndAlso .Text.Trim.Length > 19 Then
                                lFritekst = .Text.Trim.Substring(0, 20)
                                If lFritekst.Trim.ToLower = "administrasjonsgebyr" Then
                                    lFakturagebyr = True
                                End If
                            End If


                            ' The amount is the last space-separated word of the text. Only the
                            ' part before the first comma is kept, and ",00" is appended.
                            ' "Fakturagebyr 45,50" gives "45,00", and a last word without a comma,
                            ' such as "45", gives "45,00". The converted line loses its quantity
                            ' and discount, and LineType is cleared so the filter below keeps it.
                            If lFakturagebyr = True Then
                                ' Splitting the trimmed text on single spaces makes the last
                                ' element the text after the final space. For "Fakturagebyr 45,50"
                                ' that is "45,50".
                                Dim linje() As String = .Text.Trim.Split(" "c)
                                ' v is the last word. Its split at the comma below keeps only the
                                ' whole-number part.
                                Dim v As String = linje(linje.Length - 1)

                                Dim pris() As String = v.Split(","c)
                                ' For v "45,50", pris(0) is "45" and verdi becomes "45,00".
                                Dim verdi As String = pris(0) + ",00"

                                ' Price and Linjesum get the same rounded text, so the converted
                                ' fee line is self-consistent.
                                .Price = verdi
                                .Amount = ""
                                .Discount = ""
                                .Linjesum = verdi
                                ' Text is replaced by the matched word alone, so "Fakturagebyr
                                ' 45,50" becomes "Fakturagebyr" and the amount appears only in
                                ' Price and Linjesum.
                                .Text = lFritekst.Trim
                                .LineType = ""

                            End If
                        End If


                        ' Varegruppe is set after the fee handling and so applies to converted and
                        ' ordinary lines alike.
                        .Varegruppe = qgrlfv

                    End With

                    ' "F" lines not recognised as fees still have LineType "F" and are left out of
                    ' the result.
                    If l.LineType <> "F" Then
                        ' Lines are added in reader order. The statement has no ORDER BY, so that
                        ' order is whatever DB2 returns.
                        lOrderLinjer.Add(l)
                    End If
                End While

                ' The reader is closed before End Using disposes the command.
                dr.Close()
                dr = Nothing
            End Using


            ' The caller receives ordinary lines together with any fee lines converted above.
            Return lOrderLinjer
        End Function

        ''' <summary>
        ''' Reads the part lines of one order from dlp012r's result set by position; columns 0 to 19
        ''' map to the fields below. Column 1 fills both OrderLineNr and DataLineNr. Values are
        ''' trimmed strings.
        ''' </summary>
        Public Function OrderLines(ByVal ordernr As String, ByVal server As Iseries.Server) As List(Of OrderLine)

            ' The list starts empty, so an order with no rows gives an empty list.
            Dim lOrderLinjer As New List(Of OrderLine)

            Using c As New Data.DB2.iSeries.iDB2Command

                ' One marker carries the order number. The lines come back as a result set.
                c.CommandText = "call ixneRa.dlp012r(?)"
                c.Connection = server.Connection

                Dim p1 As New Data.DB2.iSeries.iDB2Parameter("ordernr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p1.Direction = Data.ParameterDirection.InputOutput
                ' The order number is passed as given, without trimming.
                p1.Value = ordernr
                c.Parameters.Add(p1)

                Dim dr As Data.DB2.iSeries.iDB2DataReader
                ' Columns are read by position below, so the program's column order is part of
                ' this method's contract.
                dr = c.ExecuteReader

                While dr.Read

                    ' A new OrderLine per row keeps the entries independent.
                    Dim l As OrderLine = New OrderLine

                    With l
                        ' Ordernr comes from column 0 of each row, not from the argument, unlike
                        ' OrderAllLines, which uses the argument.
                        .Ordernr = dr.Item(0).ToString.Trim
                        .OrderLineNr = dr.Item(1).ToString.Trim
                        .DataLineNr = dr.Item(1).ToString.Trim

                        .Partnr = dr.Item(2).ToString.Trim
                        .Text = dr.Item(3).ToString.Trim
                        .Amount = dr.Item(4).ToString.Trim
                        .Price = dr.Item(5).ToString.Trim
                        .Discount = dr.Item(6).ToString.Trim
                        .Linjesum = dr.Item(7).ToString.Trim
                        ' Taxcode is filled here, whereas OrderAllLines leaves it unset.
                        .Taxcode = dr.Item(8).ToString.Trim
                        .Skaffekode = dr.Item(9).ToString.Trim
                        .Enhetsbetegnelse = dr.Item(10).ToString.Trim
                        .Salgskanal = dr.Item(11).ToString.Trim
                        .Lagernr = dr.Item(12).ToString.Trim
                        .Selger = dr.Item(13).ToString.Trim
                        .Lagerplass = dr.Item(14).ToString.Trim
                        .AntallLevert = dr.Item(15).ToString.Trim
                        .AntallRestnotert = dr.Item(16).ToString.Trim
                        .Bestillingskode = dr.Item(17).ToString.Trim
                        .Nettopris = dr.Item(18).ToString.Trim
                        .Varegruppe = dr.Item(19).ToString.Trim
                    End With

                    ' Every row is added. This method does no fee or line-type filtering.
                    lOrderLinjer.Add(l)
                End While

                dr.Close()
                dr = Nothing
            End Using

            ' VisDelerForFaktura depends on this list's order to order its result within each
            ' order.
            Return lOrderLinjer
        End Function

        ''' <summary>
        ''' Writes the net price and product group for one data line through dlp248R, with returkode
        ''' preset to "21". The return code is not read back.
        ''' </summary>
        Public Shared Sub OppdaterNettoprisOgVaregruppe(ByVal ordrenr As String, ByVal datalinjenr As String, ByVal nettopris As String, ByVal varegruppe As String, ByVal server As Iseries.Server)
            ' The command is disposed at End Using, and no output is read.
            Using c As New Data.DB2.iSeries.iDB2Command

                c.Connection = server.Connection
                ' Five markers are shared with HentNettoprisOgVaregruppe.
                c.CommandText = "call ixneRa.dlp248R(?,?,?,?,?)"

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                ' The line is identified by order number plus data line number, the second marker.
                p_ordrenr.Value = ordrenr

                Dim p_datalinjenr As New Data.DB2.iSeries.iDB2Parameter("datalinjenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_datalinjenr.Direction = Data.ParameterDirection.InputOutput
                ' datalinjenr is passed as text, as the DataLineNr strings in OrderLine are.
                p_datalinjenr.Value = datalinjenr

                Dim p_nettopris As New Data.DB2.iSeries.iDB2Parameter("nettopris", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_nettopris.Direction = Data.ParameterDirection.InputOutput
                p_nettopris.Value = nettopris

                Dim p_varegruppe As New Data.DB2.iSeries.iDB2Parameter("varegruppe", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_varegruppe.Direction = Data.ParameterDirection.InputOutput
                p_varegruppe.Value = varegruppe

                Dim p_retkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_retkode.Direction = Data.ParameterDirection.InputOutput
                p_retkode.Value = "21"

                With c.Parameters
                    .Add(p_ordrenr)
                    .Add(p_datalinjenr)
                    .Add(p_nettopris)
                    .Add(p_varegruppe)
                    .Add(p_retkode)
                End With

                ' The program's outputs, including returkode, are discarded when the command is
                ' disposed.
                c.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Same program and parameter list as OppdaterNettoprisOgVaregruppe, with returkode preset
        ''' to "01" instead of "21". The caller's current nettopris and varegruppe go in as inputs,
        ''' and the program's values come back in them.
        ''' </summary>
        Public Shared Sub HentNettoprisOgVaregruppe(ByVal ordrenr As String, ByVal datalinjenr As String, ByRef nettopris As String, ByRef varegruppe As String, ByVal server As Iseries.Server)
            Using c As New Data.DB2.iSeries.iDB2Command

                c.Connection = server.Connection
                c.CommandText = "call ixneRa.dlp248R(?,?,?,?,?)"

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_ordrenr.Direction = Data.ParameterDirection.InputOutput
                p_ordrenr.Value = ordrenr

                Dim p_datalinjenr As New Data.DB2.iSeries.iDB2Parameter("datalinjenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_datalinjenr.Direction = Data.ParameterDirection.InputOutput
                p_datalinjenr.Value = datalinjenr

                Dim p_nettopris As New Data.DB2.iSeries.iDB2Parameter("nettopris", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_nettopris.Direction = Data.ParameterDirection.InputOutput
                ' Whatever the caller's variable holds goes in as input. The output then
                ' overwrites it.
                p_nettopris.Value = nettopris

                Dim p_varegruppe As New Data.DB2.iSeries.iDB2Parameter("varegruppe", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_varegruppe.Direction = Data.ParameterDirection.InputOutput
                p_varegruppe.Value = varegruppe

                Dim p_retkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_retkode.Direction = Data.ParameterDirection.InputOutput
                ' "01" here against "21" in OppdaterNettoprisOgVaregruppe is the only difference
                ' in the call.
                p_retkode.Value = "01"

                With c.Parameters
                    .Add(p_ordrenr)
                    .Add(p_datalinjenr)
                    .Add(p_nettopris)
                    .Add(p_varegruppe)
                    .Add(p_retkode)
                End With

                c.ExecuteNonQuery()
                ' ByRef is needed here, because the caller's string variables are replaced with
                ' new trimmed strings.
                nettopris = p_nettopris.Value.ToString.Trim
                ' Returkode is not read, so these variables receive the program's values whatever
                ' code it leaves.
                varegruppe = p_varegruppe.Value.ToString.Trim
            End Using
        End Sub

        ''' <summary>
        ''' Reads the printable line layout from dlp001R: text, line number, data line number and
        ''' line type in columns 0 to 3. The values are assigned without ToString or Trim, so any
        ''' padding is kept and a DBNull column throws on assignment.
        ''' </summary>
        Public Function HentOrdreLinjerPreview(ByVal ordrenr As String, ByVal server As Iseries.Server) As List(Of OrderLine)
            ' An empty list is returned when the program gives no rows.
            Dim lOrderLinjer As New List(Of OrderLine)

            Using c As New Data.DB2.iSeries.iDB2Command

                c.Connection = server.Connection
                ' One marker carries the order number. The layout rows come back as a result set.
                c.CommandText = "call ixneRa.dlp001R(?)"

                Dim p1 As New Data.DB2.iSeries.iDB2Parameter("ordernr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p1.Direction = Data.ParameterDirection.InputOutput
                ' The order number is passed as given.
                p1.Value = ordrenr
                c.Parameters.Add(p1)

                Dim dr As Data.DB2.iSeries.iDB2DataReader
                ' Four columns are read by position from each row.
                dr = c.ExecuteReader

                While dr.Read

                    Dim l As OrderLine = New OrderLine
                    With l
                        .Text = dr.Item(0)
                        ' The line numbers from columns 1 and 2 are stored through implicit
                        ' conversion, without ToString.
                        .OrderLineNr = dr.Item(1)
                        .DataLineNr = dr.Item(2)
                        .LineType = dr.Item(3)
                    End With

                    ' Every row is added, fee texts included. OrderLinesLayout is the variant that
                    ' filters them out.
                    lOrderLinjer.Add(l)
                End While

                dr.Close()
                dr = Nothing
            End Using

            ' The list keeps the program's row order.
            Return lOrderLinjer

        End Function

        ''' <summary>
        ''' Makes the same layout read as HentOrdreLinjerPreview for the given order number. Lines
        ''' whose trimmed text starts, ignoring case, with one of the five fee words are left out
        ''' rather than converted. The remaining lines keep the program's order.
        ''' </summary>
        Public Function OrderLinesLayout(ByVal ordernr As String, ByVal server As Iseries.Server) As List(Of OrderLine)
            ' This list gets only the rows that pass the fee-word tests below.
            Dim lOrderLinjer As New List(Of OrderLine)

            Using c As New Data.DB2.iSeries.iDB2Command

                c.Connection = server.Connection
                c.CommandText = "call ixneRa.dlp001R(?)"

                Dim p1 As New Data.DB2.iSeries.iDB2Parameter("ordernr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p1.Direction = Data.ParameterDirection.InputOutput
                p1.Value = ordernr
                c.Parameters.Add(p1)

                Dim dr As Data.DB2.iSeries.iDB2DataReader
                dr = c.ExecuteReader

                While dr.Read
                    Dim l As OrderLine
                    l = New OrderLine

                    With l
                        ' As in HentOrdreLinjerPreview, the columns are assigned without ToString,
                        ' so the padding the program returns stays in the text.
                        .Text = dr.Item(0)
                        .OrderLineNr = dr.Item(1)
                        .DataLineNr = dr.Item(2)
                        .LineType = dr.Item(3)
                    End With

                    ' Texts of 12 or more characters that start with "fakturagebyr" fall into the
                    ' empty branch and are skipped. All other texts go through the longer checks.
                    ' A text of 11 characters or fewer cannot match any fee word and is always
                    ' added.
                    If l.Text.Trim.Length > 11 Then
                        ' The text is trimmed and lowered before Substring, so "FAKTURAGEBYR
                        ' 45,00" matches as well.
                        If l.Text.Trim.ToLower.Substring(0, 12) = "fakturagebyr" Then
                        Else
                            If l.Text.Trim.Length > 16 Then
                                If l.Text.Trim.ToLower.Substring(0, 17) = "faktureringsgebyr" Then
                                    ' Continue While skips the Add at the end of this branch, so a
                                    ' matching row is never stored.
                                    Continue While
                                End If
                            End If

                            If l.Text.Trim.Length > 18 Then
                                If l.Text.Trim.ToLower.Substring(0, 19) = "fakturaomkostninger" Then
                                    Continue While
                                End If
                            End If

                            If l.Text.Trim.Length > 23 Then
                                If l.Text.Trim.ToLower.Substring(0, 24) = "faktureringsomkostninger" Then
                                    Continue While
                                End If
                            End If

                            ' Each length test guards its Substring. A 19-character text is not
                            ' compared with the 20-character word.
                            If l.Text.Trim.Length > 19 Then
                                If l.Text.Trim.ToLower.Substring(0, 20) = "administrasjonsgebyr" Then
                                    Continue While
                                End If
                            End If

                            ' Reached only when none of the longer words matched a text of 12 or
                            ' more characters that does not start with "fakturagebyr".
                            lOrderLinjer.Add(l)
                        End If
                    Else
                        If l.Text.Trim.Length > 16 Then
                            If l.Text.Trim.ToLower.Substring(0, 17) = "faktureringsgebyr" Then
                                Continue While
                            End If
                        End If

                        If l.Text.Trim.Length > 18 Then
                            If l.Text.Trim.ToLower.Substring(0, 19) = "fakturaomkostninger" Then
                                Continue While
                            End If
                        End If

                        If l.Text.Trim.Length > 23 Then
                            If l.Text.Trim.ToLower.Substring(0, 24) = "faktureringsomkostninger" Then
                                Continue While
                            End If
                        End If

                        If l.Text.Trim.Length > 19 Then
                            If l.Text.Trim.ToLower.Substring(0, 20) = "administrasjonsgebyr" Then
                                Continue While
                            End If
                        End If

                        ' Short texts reach this Add once the checks above have been evaluated
                        ' against them.
                        lOrderLinjer.Add(l)
                    End If
                End While

                dr.Close()
                dr = Nothing
            End Using

            ' The result keeps the program's order with fee rows removed.
            Return lOrderLinjer
        End Function

        ''' <summary>
        ''' Asks dlp257R for the invoice state of one order. kode goes in as "01", and the value
        ''' written back is returned trimmed. The polling loops in this class stop on "85". They set
        ''' their result to False on "99", "51", "52" or "81" but keep polling.
        ''' </summary>
        Public Shared Function FakturaKlar(ByVal ordrenr As String, ByVal server As Iseries.Server) As String
            ' retkode stays empty only if ExecuteNonQuery throws.
            Dim retkode As String = ""
            Using c As New Data.DB2.iSeries.iDB2Command

                With c
                    ' Two markers: order number and kode.
                    .CommandText = "call ixneRa.dlp257R(?,?)"
                    .Connection = server.Connection

                    Dim p0 As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p0.Direction = Data.ParameterDirection.InputOutput
                    ' The order number is passed as given.
                    p0.Value = ordrenr

                    Dim p1 As New Data.DB2.iSeries.iDB2Parameter("kode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p1.Direction = Data.ParameterDirection.InputOutput
                    p1.Value = "01"

                    .Parameters.Add(p0)
                    .Parameters.Add(p1)

                    ' The program writes its answer into the kode slot.
                    .ExecuteNonQuery()

                    ' If the program leaves the slot untouched, the result is the preset "01".
                    retkode = p1.Value.ToString.Trim
                End With

            End Using

            ' The polling loops call this back to back, so each poll is one program call on the
            ' shared connection.
            Return retkode
        End Function

        ''' <summary>
        ''' Prepares the invoice print through dlp218CL with returkode preset to "08" and stores the
        ''' program's return code in invoice.Returkode. It then polls FakturaKlar and returns True
        ''' only when FakturaKlar reports "85" within 5000 calls. The other outputs of dlp218CL are
        ''' not copied back into invoice.
        ''' </summary>
        Public Function FakturaKlargjortUtskrift(ByRef invoice As StoreInvoice, ByVal server As Iseries.Server) As Boolean
            ' printed becomes True only in the polling loop. The early-exit path below leaves it
            ' False.
            Dim printed As Boolean = False

            ' The command is created without Using, and it is built for this single dlp218CL call.
            Dim c As New Data.DB2.iSeries.iDB2Command
            c.Connection = server.Connection
            ' Seventeen markers. BillOrder and KlargjorEpostFaktura send the same list in the same
            ' order.
            c.CommandText = "call ixneRa.dlp218CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

            ' The parameters are declared first, valued in one block and added in another. Only
            ' the Add order decides which marker each one binds to.
            Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_ordrenr.Direction = Data.ParameterDirection.InputOutput
            Dim p_orderdato As New Data.DB2.iSeries.iDB2Parameter("ordredato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_orderdato.Direction = Data.ParameterDirection.InputOutput
            Dim p_belop As New Data.DB2.iSeries.iDB2Parameter("belop", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_belop.Direction = Data.ParameterDirection.InputOutput
            Dim p_orderstatus As New Data.DB2.iSeries.iDB2Parameter("ordrestatus", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_orderstatus.Direction = Data.ParameterDirection.InputOutput
            Dim p_fakturatype As New Data.DB2.iSeries.iDB2Parameter("fakturatype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_fakturatype.Direction = Data.ParameterDirection.InputOutput
            Dim p_formularkodefaktura As New Data.DB2.iSeries.iDB2Parameter("formularkode_faktura", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_formularkodefaktura.Direction = Data.ParameterDirection.InputOutput
            Dim p_anttall_kopier As New Data.DB2.iSeries.iDB2Parameter("antall_kopier", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_anttall_kopier.Direction = Data.ParameterDirection.InputOutput
            Dim p_formularkodekopi As New Data.DB2.iSeries.iDB2Parameter("formularkode_kopi", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_formularkodekopi.Direction = Data.ParameterDirection.InputOutput
            Dim p_skriverid As New Data.DB2.iSeries.iDB2Parameter("skriverid", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_skriverid.Direction = Data.ParameterDirection.InputOutput
            Dim p_fakturadato As New Data.DB2.iSeries.iDB2Parameter("fakturadato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_fakturadato.Direction = Data.ParameterDirection.InputOutput
            Dim p_forfallsdato As New Data.DB2.iSeries.iDB2Parameter("forfallsdato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_forfallsdato.Direction = Data.ParameterDirection.InputOutput
            Dim p_forfallstid As New Data.DB2.iSeries.iDB2Parameter("forfallstid", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_forfallstid.Direction = Data.ParameterDirection.InputOutput
            Dim p_regnr As New Data.DB2.iSeries.iDB2Parameter("regnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_regnr.Direction = Data.ParameterDirection.InputOutput
            Dim p_regnrbeskrivelse As New Data.DB2.iSeries.iDB2Parameter("regnrbeskrivelse", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_regnrbeskrivelse.Direction = Data.ParameterDirection.InputOutput
            Dim p_betalerskundenr As New Data.DB2.iSeries.iDB2Parameter("betalerskundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_betalerskundenr.Direction = Data.ParameterDirection.InputOutput
            Dim p_betalersnavn As New Data.DB2.iSeries.iDB2Parameter("betalersnavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_betalersnavn.Direction = Data.ParameterDirection.InputOutput
            Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_returkode.Direction = Data.ParameterDirection.InputOutput

            ' Every input except returkode comes from invoice. A Nothing invoice fails here,
            ' before any call.
            p_ordrenr.Value = invoice.Ordernr
            p_orderdato.Value = invoice.Orderdato
            p_belop.Value = invoice.Belop
            p_orderstatus.Value = invoice.Orderstatus
            p_fakturatype.Value = invoice.Fakturatype
            p_formularkodefaktura.Value = invoice.Formularkode_faktura
            p_anttall_kopier.Value = invoice.Antall_kopier
            p_formularkodekopi.Value = invoice.Formularkode_kopi
            p_skriverid.Value = invoice.Skriverid
            p_fakturadato.Value = invoice.Fakturadato
            p_forfallsdato.Value = invoice.Forfallsdato
            p_forfallstid.Value = invoice.Forfallstid
            p_regnr.Value = invoice.Regnr
            p_regnrbeskrivelse.Value = invoice.Regnrbeskrivelse
            p_betalerskundenr.Value = invoice.Betalerskundenr
            p_betalersnavn.Value = invoice.Betalersnavn
            p_returkode.Value = "08"

            ' Add order puts ordredato second and ordrestatus fourth, matching dlp218CL rather
            ' than dlp217CL.
            With c.Parameters
                .Add(p_ordrenr)
                .Add(p_orderdato)
                .Add(p_belop)
                .Add(p_orderstatus)
                .Add(p_fakturatype)
                .Add(p_formularkodefaktura)
                .Add(p_anttall_kopier)
                .Add(p_formularkodekopi)
                .Add(p_skriverid)
                .Add(p_fakturadato)
                .Add(p_forfallsdato)
                .Add(p_forfallstid)
                .Add(p_regnr)
                .Add(p_regnrbeskrivelse)
                .Add(p_betalerskundenr)
                .Add(p_betalersnavn)
                .Add(p_returkode)
            End With

            Dim returCode As String
            ' The one call to dlp218CL. The outputs other than returkode are not copied into
            ' invoice.
            c.ExecuteNonQuery()
            ' The code is trimmed before the comparisons below, so "99 " counts as "99".
            returCode = p_returkode.Value.ToString.Trim
            ' Returkode is stored in invoice before the early-exit test, so the caller sees it
            ' even when the method returns False without polling.
            invoice.Returkode = returCode
            ' These return codes end the method at once with False, and no polling takes place.
            If returCode = "99" Or returCode = "51" Or returCode = "61" Or returCode = "62" Or returCode = "63" Or returCode = "64" Or returCode = "65" Then
            Else
                ' cnt counts FakturaKlar calls, and found ends the loop on "85".
                Dim cnt As Integer = 0
                Dim found As Boolean = False
                Dim faktrKode As Boolean = False
                ' Polling calls FakturaKlar back to back without waiting, so the 5000-call cap is
                ' the only limit. The codes "99", "51", "52" and "81" set printed to False but do
                ' not stop the loop; only "85" or the cap does. printed starts False and becomes
                ' True only on "85", so the result is True exactly when "85" was seen.
                While found = False
                    ' Polling uses invoice.Ordernr as passed in, because this method does not
                    ' refresh it from the program's output.
                    Dim kode As String = Order.FakturaKlar(invoice.Ordernr, server)
                    ' "85" is the one code that sets both found and printed.
                    If kode = "85" Then
                        found = True
                        printed = True
                    ElseIf kode = "99" Or kode = "51" Or kode = "52" Or kode = "81" Then
                        printed = False
                    End If
                    ' The counter rises after every call, matched or not.
                    cnt += 1
                    ' After the 5000th call the loop exits, and printed keeps whatever value it
                    ' last had.
                    If cnt = 5000 Then
                        Exit While
                    End If
                End While

            End If

            ' False covers three cases: an early-exit code, a cap reached without "85", and a last
            ' failure code seen.
            Return printed
        End Function


        ''' <summary>
        ''' Makes the same dlp218CL call as FakturaKlargjortUtskrift. The returkode preset comes
        ''' from invoice.Returkode, and only when that is "01" or "06"; for any other value no
        ''' preset is assigned. The outputs are not copied back, and polling runs without first
        ''' checking the return code. Returns True only if FakturaKlar reports "85" within 5000
        ''' calls.
        ''' </summary>
        Public Function KlargjorEpostFaktura(ByRef invoice As StoreInvoice, ByVal server As Iseries.Server) As Boolean
            ' printed becomes True only in the polling loop below.
            Dim printed As Boolean = False

            ' The command is created without Using and used for this one call.
            Dim c As New Data.DB2.iSeries.iDB2Command
            c.Connection = server.Connection
            c.CommandText = "call ixneRa.dlp218CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

            Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_ordrenr.Direction = Data.ParameterDirection.InputOutput
            Dim p_orderdato As New Data.DB2.iSeries.iDB2Parameter("ordredato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_orderdato.Direction = Data.ParameterDirection.InputOutput
            Dim p_belop As New Data.DB2.iSeries.iDB2Parameter("belop", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_belop.Direction = Data.ParameterDirection.InputOutput
            Dim p_orderstatus As New Data.DB2.iSeries.iDB2Parameter("ordrestatus", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_orderstatus.Direction = Data.ParameterDirection.InputOutput
            Dim p_fakturatype As New Data.DB2.iSeries.iDB2Parameter("fakturatype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_fakturatype.Direction = Data.ParameterDirection.InputOutput
            Dim p_formularkodefaktura As New Data.DB2.iSeries.iDB2Parameter("formularkode_faktura", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_formularkodefaktura.Direction = Data.ParameterDirection.InputOutput
            Dim p_anttall_kopier As New Data.DB2.iSeries.iDB2Parameter("antall_kopier", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_anttall_kopier.Direction = Data.ParameterDirection.InputOutput
            Dim p_formularkodekopi As New Data.DB2.iSeries.iDB2Parameter("formularkode_kopi", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_formularkodekopi.Direction = Data.ParameterDirection.InputOutput
            Dim p_skriverid As New Data.DB2.iSeries.iDB2Parameter("skriverid", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_skriverid.Direction = Data.ParameterDirection.InputOutput
            Dim p_fakturadato As New Data.DB2.iSeries.iDB2Parameter("fakturadato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_fakturadato.Direction = Data.ParameterDirection.InputOutput
            Dim p_forfallsdato As New Data.DB2.iSeries.iDB2Parameter("forfallsdato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_forfallsdato.Direction = Data.ParameterDirection.InputOutput
            Dim p_forfallstid As New Data.DB2.iSeries.iDB2Parameter("forfallstid", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_forfallstid.Direction = Data.ParameterDirection.InputOutput
            Dim p_regnr As New Data.DB2.iSeries.iDB2Parameter("regnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_regnr.Direction = Data.ParameterDirection.InputOutput
            Dim p_regnrbeskrivelse As New Data.DB2.iSeries.iDB2Parameter("regnrbeskrivelse", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_regnrbeskrivelse.Direction = Data.ParameterDirection.InputOutput
            Dim p_betalerskundenr As New Data.DB2.iSeries.iDB2Parameter("betalerskundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_betalerskundenr.Direction = Data.ParameterDirection.InputOutput
            Dim p_betalersnavn As New Data.DB2.iSeries.iDB2Parameter("betalersnavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_betalersnavn.Direction = Data.ParameterDirection.InputOutput
            Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_returkode.Direction = Data.ParameterDirection.InputOutput

            ' The same input mapping as FakturaKlargjortUtskrift, taken field by field from
            ' invoice.
            p_ordrenr.Value = invoice.Ordernr
            p_orderdato.Value = invoice.Orderdato
            p_belop.Value = invoice.Belop
            p_orderstatus.Value = invoice.Orderstatus
            p_fakturatype.Value = invoice.Fakturatype
            p_formularkodefaktura.Value = invoice.Formularkode_faktura
            p_anttall_kopier.Value = invoice.Antall_kopier
            p_formularkodekopi.Value = invoice.Formularkode_kopi
            p_skriverid.Value = invoice.Skriverid
            p_fakturadato.Value = invoice.Fakturadato
            p_forfallsdato.Value = invoice.Forfallsdato
            p_forfallstid.Value = invoice.Forfallstid
            p_regnr.Value = invoice.Regnr
            p_regnrbeskrivelse.Value = invoice.Regnrbeskrivelse
            p_betalerskundenr.Value = invoice.Betalerskundenr
            p_betalersnavn.Value = invoice.Betalersnavn

            With c.Parameters
                .Add(p_ordrenr)
                .Add(p_orderdato)
                .Add(p_belop)
                .Add(p_orderstatus)
                .Add(p_fakturatype)
                .Add(p_formularkodefaktura)
                .Add(p_anttall_kopier)
                .Add(p_formularkodekopi)
                .Add(p_skriverid)
                .Add(p_fakturadato)
                .Add(p_forfallsdato)
                .Add(p_forfallstid)
                .Add(p_regnr)
                .Add(p_regnrbeskrivelse)
                .Add(p_betalerskundenr)
                .Add(p_betalersnavn)
                ' The returkode parameter joins the list last, as the seventeenth marker.
                .Add(p_returkode)
            End With

            ' Only "01" and "06" are passed on here, while BillOrder also passes on "08". The
            ' preset has to be assigned before ExecuteNonQuery for the program to see it.
            If invoice.Returkode = "01" Then
                ' When invoice.Returkode is "01" or "06", the same value is sent as the preset.
                p_returkode.Value = "01"
            ElseIf invoice.Returkode = "06" Then
                p_returkode.Value = "06"
            End If
            ' Nothing is copied back into invoice after this call, including Returkode.
            c.ExecuteNonQuery()

            Dim cnt As Integer = 0
            Dim found As Boolean = False
            Dim faktrKode As Boolean = False
            ' Same polling rule as in FakturaKlargjortUtskrift: only "85" makes the result True,
            ' and the failure codes do not end the loop.
            While found = False
                ' Polling uses invoice.Ordernr as passed in.
                Dim kode As String = Order.FakturaKlar(invoice.Ordernr, server)
                If kode = "85" Then
                    found = True
                    printed = True
                ElseIf kode = "99" Or kode = "51" Or kode = "52" Or kode = "81" Then
                    printed = False
                End If
                cnt += 1
                If cnt = 5000 Then
                    Exit While
                End If
            End While

            ' The result depends only on whether "85" was seen within the cap.
            Return printed
        End Function

        ''' <summary>
        ''' Returns True when dap2041r writes back a non-blank KID code. The returkode written back
        ''' is not checked.
        ''' </summary>
        Public Shared Function HarDelefakturaKid(ByVal server As Iseries.Server) As Boolean
            ' retval becomes True only for a non-blank KID.
            Dim retval As Boolean = False

            Using c As New Data.DB2.iSeries.iDB2Command

                ' Two markers: the KID code and returkode.
                c.CommandText = "Call ixnera.dap2041r(?,?)"
                c.Connection = server.Connection

                Dim p_kidkode As New Data.DB2.iSeries.iDB2Parameter("KID_Kode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kidkode.Direction = Data.ParameterDirection.InputOutput
                ' The KID slot goes in blank, so a blank result means the program wrote nothing or
                ' wrote only spaces.
                p_kidkode.Value = ""

                Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_returkode.Direction = Data.ParameterDirection.InputOutput
                ' "01" is the returkode preset, the same read preset used elsewhere in this class.
                p_returkode.Value = "01"


                With c.Parameters
                    .Add(p_kidkode)
                    .Add(p_returkode)
                End With

                ' After the call the KID slot holds the program's value.
                c.ExecuteNonQuery()

                Dim s As String = p_kidkode.Value.ToString.Trim
                ' The test is on the trimmed text, so a KID of spaces only counts as blank.
                If s <> "" Then
                    retval = True
                End If
            End Using

            ' False is returned both for a blank KID and when the call wrote nothing.
            Return retval
        End Function

        ''' <summary>
        ''' Looks up the KID for one invoice through dap207r. The markers go in the order firmakode,
        ''' kundenr, fakturanr, which differs from this method's argument order. Returns the trimmed
        ''' KID only when returkode comes back "00", and an empty string otherwise.
        ''' </summary>
        Public Shared Function FinnKidForDelefaktura(ByVal fakturanr As String, ByVal kundenr As String, ByVal firmakode As String, ByVal server As Iseries.Server) As String
            ' kid stays empty unless returkode comes back "00".
            Dim kid As String = ""
            Using c As New Data.DB2.iSeries.iDB2Command
                c.Connection = server.Connection
                ' Five markers: firmakode, kundenr, fakturanr, KID and returkode.
                c.CommandText = "Call ixnera.dap207r(?,?,?,?,?)"

                Dim p_firmakode As New Data.DB2.iSeries.iDB2Parameter("firmakode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_firmakode.Direction = Data.ParameterDirection.InputOutput
                ' firmakode is first here although it is the last argument of the method.
                p_firmakode.Value = firmakode

                Dim p_kundenr As New Data.DB2.iSeries.iDB2Parameter("kundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kundenr.Direction = Data.ParameterDirection.InputOutput
                p_kundenr.Value = kundenr

                Dim p_fakturanr As New Data.DB2.iSeries.iDB2Parameter("fakturanr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_fakturanr.Direction = Data.ParameterDirection.InputOutput
                p_fakturanr.Value = fakturanr

                Dim p_kidnr As New Data.DB2.iSeries.iDB2Parameter("KID", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_kidnr.Direction = Data.ParameterDirection.InputOutput
                ' The KID slot goes in blank and is read back only on success.
                p_kidnr.Value = ""

                Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p_returkode.Direction = Data.ParameterDirection.InputOutput
                ' The "01" preset means a program that leaves returkode untouched makes the method
                ' return an empty string.
                p_returkode.Value = "01"


                With c.Parameters
                    .Add(p_firmakode)
                    .Add(p_kundenr)
                    .Add(p_fakturanr)
                    .Add(p_kidnr)
                    .Add(p_returkode)
                End With

                ' After the call both the KID and returkode slots hold the program's values.
                c.ExecuteNonQuery()

                ' The comparison is on the trimmed code, so "00 " also counts as success.
                If p_returkode.Value.ToString.Trim = "00" Then
                    kid = p_kidnr.Value.ToString.Trim
                End If

            End Using

            ' An empty string stands for both failure and no KID, and the caller cannot tell the
            ' two apart.
            Return kid
        End Function


        ''' <summary>
        ''' Builds the invoice that contains ordrenr: header fields, one OrderInfo with its lines
        ''' for each order on the invoice, and the totals from DFTOT. Returns Nothing when the order
        ''' has no header row or its invoice number is 0.
        ''' </summary>
        Public Function HentFakturadata(ordrenr As String, ByVal server As Iseries.Server) As FakturaData

            ' lFakturaData is built up row by row. It is returned even when DFTOT has no row for
            ' the invoice.
            Dim lFakturaData As New FakturaData
            ' Same LibPath rule as in OrderAllLines: each suffix closes a quoted identifier opened
            ' in LibPath.
            Dim tablibpath As String = SystemSettings.LibPath & ".DHHD"""
            ' The order lines are read from DHDT, the same file OrderAllLines queries.
            Dim linetablib As String = SystemSettings.LibPath & ".DHDT"""
            ' DFTOT supplies the invoice totals read after the main loop.
            Dim totaltablib As String = SystemSettings.LibPath & ".DFTOT"""
            ' ADRV supplies the delivery address fields joined in the main query.
            Dim postLibPath As String = SystemSettings.LibPath & ".ADRV"""
            ' oi stays Nothing until the first row whose ponrfv differs from the empty starting
            ' value.
            Dim oi As OrderInfo = Nothing

            Using c As New Data.DB2.iSeries.iDB2Command
                c.Connection = server.Connection

                ' The first query finds the invoice number of the given order from DHHD.
                Dim faktnr As String = "select pfnrfv from " & tablibpath & " where ponrfv = ?"
                c.CommandText = faktnr

                Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                ' The order number is bound to the marker.
                p_ordrenr.Value = ordrenr
                c.Parameters.Add(p_ordrenr)


                ' fnr stays 0 when no DHHD row matches. That case returns Nothing below.
                Dim fnr As Integer = 0
                Dim dr3 As Data.DB2.iSeries.iDB2DataReader
                dr3 = c.ExecuteReader
                ' Only the first row is read. If several DHHD rows match, the first one's pfnrfv
                ' is used.
                If dr3.Read Then
                    ' pfnrfv is converted implicitly to Integer, so a DBNull value throws here. An
                    ' order with no header row keeps fnr at 0.
                    fnr = dr3.Item("pfnrfv")
                End If
                ' The reader is closed before the same command is reused for the next statement.
                dr3.Close()
                dr3 = Nothing

                ' The marker is removed because the next two statements carry their values in the
                ' SQL text. fnr is an Integer, so only digits end up there.
                c.Parameters.Clear()

                ' Return inside Using still disposes the command, so no open reader or command is
                ' left behind.
                If fnr = 0 Then Return Nothing

                '###### LES HELE FAKTURAEN MED ALLE ORDRE OG DELER
                Dim sql As String = "select * from " & tablibpath & " left join " & linetablib & " on qonrfv=ponrfv and qkodfv <> 'U' left join " & _
                    postLibPath & " on vonrfv=ponrfv and vkodfv='' and vtypfv='1'  where pfnrfv = " & fnr & " order by ponrfv,qonrfv desc"

                ' Rows come sorted by order number, so all rows of one order are adjacent. A new
                ' OrderInfo starts each time ponrfv differs from the previous row; without the
                ' ORDER BY, one order could be split into several OrderInfo entries. The left
                ' joins keep an order that has no lines or no type-"1" address row.
                Dim oldordrenr As String = ""
                ' The command is reused with the joined statement. Its parameter list was cleared
                ' above.
                c.CommandText = sql
                Dim dr1 As Data.DB2.iSeries.iDB2DataReader
                ' Rows arrive sorted by ponrfv and then qonrfv descending, per the ORDER BY.
                dr1 = c.ExecuteReader
                Dim lOrdrenr As String
                Dim qlinfv As String
                Dim qvnrfv As String
                Dim qvgrfv As String
                Dim qtxtfv As String
                Dim qskdfv As String
                Dim qbesfv As String
                Dim qlevfv As String
                Dim qrstfv As String
                Dim qrabfv As String
                Dim qsprfv As String
                Dim qntifv As String
                Dim qlsmfv As String
                Dim qenhfv As String
                Dim qsknfv As String
                Dim qbtpfv As String
                Dim qrdkfv As String
                Dim qlnrfv As String
                Dim qsnrfv As String
                Dim qid1fv As String
                Dim qrecfv As String
                Dim qlplfv As String
                Dim qstkfv As String
                Dim qtrdfv As String

                Dim qorefv As String
                Dim qntofv As String
                Dim qgrlfv As String
                Dim qfblfv As String
                Dim qkomfv As String
                Dim q3i1fv As String

                ' Each row is one order line joined with its order header and address, so header
                ' columns repeat across rows of the same order.
                While dr1.Read
                    With lFakturaData
                        ' Header fields are overwritten on every row, so after the loop they hold
                        ' the values of the last row read.
                        .Fakturadato = dr1.Item("pfdtfv").ToString.Trim
                        ' Fakturanr is also used as text in the DFTOT query after the loop.
                        .Fakturanr = dr1.Item("pfnrfv").ToString.Trim
                        .Forfallsdato = dr1.Item("pffdfv").ToString.Trim
                        .Kundenr = dr1.Item("pknrfv").ToString.Trim
                        .Ordrenr = dr1.Item("ponrfv").ToString.Trim
                        .Regnr = dr1.Item("pregfv").ToString.Trim
                        .Rekvnr = dr1.Item("prekfv").ToString.Trim
                        ' Fakturatype is set only in this loop. The block after the loop does not
                        ' touch it.
                        .Fakturatype = dr1.Item("pkttfv").ToString.Trim
                    End With

                    ' lOrdrenr drives the grouping and is copied into every OrderLine built from
                    ' this row.
                    lOrdrenr = dr1.Item("ponrfv").ToString.Trim
                    ' oldordrenr starts empty, so the first row with a non-blank ponrfv always
                    ' creates an OrderInfo before any line is added to it.
                    If lOrdrenr <> oldordrenr Then
                        ' A new OrderInfo is created when the order number changes. Its defaults
                        ' come from the field initialisers.
                        oi = New OrderInfo
                        With oi
                            ' The Clear and blank assignments act on a fresh object, and the
                            ' values set below replace them.
                            .OrderLines.Clear()
                            .Ordrenr = ""
                            .Regnr = ""
                            .Rekvnr = ""
                            .Ordrenr = lOrdrenr
                            .HarLeveringsadresse = False
                            ' Regnr and Rekvnr come from the header columns of the first row of
                            ' each order.
                            .Regnr = dr1.Item("pregfv").ToString.Trim
                            .Rekvnr = dr1.Item("prekfv").ToString.Trim
                            ' The delivery address is copied only when pvadfv is "1"; otherwise
                            ' the empty defaults of OrderInfo remain.
                            If dr1.Item("pvadfv").ToString.Trim = "1" Then
                                ' Leveringsadresse fields come from the ADRV join columns. A
                                ' missing ADRV row gives empty strings through ToString.
                                .HarLeveringsadresse = True
                                .Leveringsadresse_navn = dr1.Item("vnvnfv").ToString.Trim
                                .Leveringsadresse_adresse = dr1.Item("vadrfv").ToString.Trim
                                ' The field is named Leversingsadresse_postnr in OrderInfo, and
                                ' this line uses that name.
                                .Leversingsadresse_postnr = dr1.Item("vpnrfv").ToString.Trim
                                .Leveringsadresse_postadresse = dr1.Item("vpstfv").ToString.Trim
                            End If
                        End With
                        ' The OrderInfo is added before its lines. Lines are then added through
                        ' oi, the same object.
                        lFakturaData.OrdreDataList.Add(oi)
                    End If

                    ' In a row with no matching line these columns are DBNull, which ToString
                    ' turns into empty strings. Such an order therefore still gets one OrderLine
                    ' with empty fields and an empty LineType.
                    qlinfv = dr1.Item("qlinfv").ToString.Trim
                    ' Line columns come from the DHDT join, and DBNull turns into an empty string.
                    qvnrfv = dr1.Item("qvnrfv").ToString.Trim
                    qvgrfv = dr1.Item("qvgrfv").ToString.Trim
                    qtxtfv = dr1.Item("qtxtfv").ToString.Trim
                    qskdfv = dr1.Item("qskdfv").ToString.Trim
                    qbesfv = dr1.Item("qbesfv").ToString.Trim
                    qlevfv = dr1.Item("qlevfv").ToString.Trim
                    qrstfv = dr1.Item("qrstfv").ToString.Trim
                    qrabfv = dr1.Item("qrabfv").ToString.Trim
                    qsprfv = dr1.Item("qsprfv").ToString.Trim
                    qntifv = dr1.Item("qntifv").ToString.Trim
                    qlsmfv = dr1.Item("qlsmfv").ToString.Trim
                    qenhfv = dr1.Item("qenhfv").ToString.Trim
                    qsknfv = dr1.Item("qsknfv").ToString.Trim
                    qbtpfv = dr1.Item("qbtpfv").ToString.Trim
                    qrdkfv = dr1.Item("qrdkfv").ToString.Trim
                    qlnrfv = dr1.Item("qlnrfv").ToString.Trim
                    qsnrfv = dr1.Item("qsnrfv").ToString.Trim
                    qid1fv = dr1.Item("qid1fv").ToString.Trim
                    ' qrecfv decides both the text source and the fee handling below.
                    qrecfv = dr1.Item("qrecfv").ToString.Trim
                    qlplfv = dr1.Item("qlplfv").ToString.Trim
                    qstkfv = dr1.Item("qstkfv").ToString.Trim
                    qtrdfv = dr1.Item("qtrdfv").ToString.Trim

                    qorefv = dr1.Item("qorefv").ToString.Trim
                    qntofv = dr1.Item("qntofv").ToString.Trim
                    qgrlfv = dr1.Item("qgrlfv").ToString.Trim
                    qfblfv = dr1.Item("qfblfv").ToString.Trim
                    qkomfv = dr1.Item("qkomfv").ToString.Trim
                    q3i1fv = dr1.Item("Q3I1FV").ToString.Trim


                    ' A new OrderLine per row keeps the entries independent.
                    Dim ol As New OrderLine
                    With ol
                        .Amount = qbesfv
                        .AntallLevert = qlevfv
                        .AntallRestnotert = qrstfv
                        .Bestillingskode = qbtpfv
                        ' DataLineNr and OrderLineNr both take qlinfv, as in OrderAllLines.
                        .DataLineNr = qlinfv
                        .Discount = qrabfv
                        .Enhetsbetegnelse = ""
                        .Lagernr = qlnrfv
                        .Lagerplass = qlplfv
                        .LineType = qrecfv
                        .Linjesum = qlsmfv
                        .Nettopris = qntifv
                        .OrderLineNr = qlinfv
                        ' Ordernr comes from ponrfv of the row, so each line carries its own
                        ' order's number.
                        .Ordernr = lOrdrenr
                        .Partnr = qvnrfv
                        .Price = qsprfv
                        .Restkode = qrdkfv
                        .Salgskanal = qsknfv
                        .Selger = qsnrfv
                        .Skaffekode = qskdfv
                        ' "T" and "F" lines take their text from qkomfv, matching OrderAllLines.
                        If qrecfv = "T" Or qrecfv = "F" Then
                            .Text = qkomfv
                        Else
                            .Text = qtxtfv
                        End If
                        ' Same fee recognition as in OrderAllLines.
                        If qrecfv = "F" Then
                            Dim lFakturagebyr As Boolean = False
                            Dim lFritekst As String = ""
                            ' "Fakturagebyr 12,50-" has 19 characters after Trim, so the
                            ' 12-character test applies.
                            If .Text.Trim.Length > 11 Then
                                lFritekst = .Text.Trim.Substring(0, 12)
                                If lFritekst.Trim.ToLower = "fakturagebyr" Then
                                    lFakturagebyr = True
                                End If
                            End If

                            If Not lFakturagebyr AndAlso .Text.Trim.Length > 16 Then
                                lFritekst = .Text.Trim.Substring(0, 17)
                                If lFritekst.Trim.ToLower = "faktureringsgebyr" Then
                                    lFakturagebyr = True
                                End If
                            End If

                            If Not lFakturagebyr AndAlso .Text.Trim.Length > 18 Then
                                lFritekst = .Text.Trim.Substring(0, 19)
                                If lFritekst.Trim.ToLower = "fakturaomkostninger" Then
                                    lFakturagebyr = True
                                End If
                            End If

                            If Not lFakturagebyr AndAlso .Text.Trim.Length > 23 Then
                                lFritekst = .Text.Trim.Substring(0, 24)
                                If lFritekst.Trim.ToLower = "faktureringsomkostninger" Then
                                    lFakturagebyr = True
                                End If
                            End If

                            If Not lFakturagebyr AndAlso .Text.Trim.Length > 19 Then
                                lFritekst = .Text.Trim.Substring(0, 20)
                                If lFritekst.Trim.ToLower = "administrasjonsgebyr" Then
                                    lFakturagebyr = True
                                End If
                            End If


                            ' Unlike OrderAllLines, a trailing minus on the decimals keeps the
                            ' sign: "12,50-" gives "-12,00" and "45,50" gives "45,00". The last
                            ' word must contain a comma, because pris(1) is read.
                            If lFakturagebyr = True Then
                                ' The last word after splitting on spaces holds the amount, for
                                ' example "12,50-".
                                Dim linje() As String = .Text.Trim.Split(" "c)
                                Dim v As String = linje(linje.Length - 1)

                                Dim pris() As String = v.Split(","c)
                                Dim verdi As String = ""
                                If pris(1).Contains("-") Then
                                    ' A minus anywhere in the decimal part puts a minus before the
                                    ' whole number.
                                    verdi = "-" + pris(0) + ",00"
                                Else
                                    verdi = pris(0) + ",00"
                                End If


                                ' Price and Linjesum share the converted value.
                                .Price = verdi
                                .Amount = ""
                                .Discount = ""
                                .Linjesum = verdi
                                .Text = lFritekst.Trim
                                .LineType = ""

                            End If
                        End If

                        ' Varegruppe is set for every line after the fee handling.
                        .Varegruppe = qgrlfv
                    End With

                    ' Unrecognised "F" lines are dropped; every other line goes to the OrderInfo
                    ' of its order.
                    If ol.LineType <> "F" Then
                        oi.OrderLines.Add(ol)
                    End If

                    ' Updating oldordrenr after each row lets the next row detect a change of
                    ' order.
                    oldordrenr = lOrdrenr
                End While
                If dr1.Read Then
                    With lFakturaData

                        .Fakturadato = dr1.Item("pfdtfv").ToString.Trim
                        .Fakturanr = dr1.Item("pfnrfv").ToString.Trim
                        .Forfallsdato = dr1.Item("pffdfv").ToString.Trim
                        .Kundenr = dr1.Item("pknrfv").ToString.Trim
                        .Ordrenr = dr1.Item("ponrfv").ToString.Trim
                        .Regnr = dr1.Item("pregfv").ToString.Trim
                        .Rekvnr = dr1.Item("prekfv").ToString.Trim
                    End With
                End If

                ' The reader is closed before the command is reused for the DFTOT query.
                dr1.Close()
                dr1 = Nothing

                ' When several DFTOT rows exist for the invoice, the one with the latest tfdtfv is
                ' used.
                Dim fakturatotalsql As String = "select * from " & totaltablib & " where tfnrfv = " & lFakturaData.Fakturanr & " order by tfdtfv desc"
                ' Fakturanr is the trimmed text of the last row read. Since fnr was an Integer, it
                ' holds digits.
                c.CommandText = fakturatotalsql
                Dim fakturaTotalDR As Data.DB2.iSeries.iDB2DataReader
                fakturaTotalDR = c.ExecuteReader
                ' Only the first row, the one with the latest tfdtfv, is used.
                If fakturaTotalDR.Read Then
                    With lFakturaData
                        ' These columns are converted implicitly to Double and String, so a DBNull
                        ' in any of them throws.
                        .FakturaSum = fakturaTotalDR.Item("tfblfv")
                        ' The VAT basis decides below whether VAT is derived.
                        .FakturaMvaGrunnlag = fakturaTotalDR.Item("tgrlfv")
                        ' The rounding amount is stored but does not enter FakturaSumBetales.
                        .FakturaSumOreAvrunding = fakturaTotalDR.Item("torefv")
                        ' Netto comes from tntofv and feeds the VAT derivation.
                        .FakturaSumNetto = fakturaTotalDR.Item("tntofv")
                        ' The amount to pay is the gross sum; the rounding amount is stored
                        ' separately and not added.
                        .FakturaSumBetales = .FakturaSum
                        ' VAT is derived only when there is a VAT basis: sum 1250 and netto 1000
                        ' give 250. With a zero basis it is 0, even if the sum and netto differ.
                        If .FakturaMvaGrunnlag <> 0 Then
                            .FakturaSumMva = .FakturaSum - .FakturaSumNetto
                        Else
                            ' Zero VAT is set when the basis is 0.
                            .FakturaSumMva = 0
                        End If
                        ' tfklfv is converted implicitly to String.
                        .Utskriftstid = fakturaTotalDR.Item("tfklfv")
                        ' A four-character time is shown as hh:mm, so "1435" becomes "14:35". Any
                        ' other length is kept as read, so "935" stays "935".
                        If .Utskriftstid.Length = 4 Then
                            Dim ss As String = ""
                            ss = .Utskriftstid.Substring(0, 2) + ":" + .Utskriftstid.Substring(2, 2)
                            .Utskriftstid = ss
                        End If
                    End With

                End If
                ' The totals reader is closed before End Using disposes the command.
                fakturaTotalDR.Close()
                fakturaTotalDR = Nothing

            End Using
            ' The returned object has header, orders and totals. The totals stay at their defaults
            ' when DFTOT has no row.
            Return lFakturaData
        End Function

        ''' <summary>
        ''' Runs dlp218CL for the invoice and copies every output back into invoice, including the
        ''' new Returkode. The returkode preset is taken from invoice.Returkode when it is "01",
        ''' "06" or "08"; otherwise none is assigned. With ehf set, it polls FakturaKlar up to 5000
        ''' times. Once "85" is seen, it sends the order through dlp256R with kode "06", the same
        ''' call KjorEhf makes. If "85" is not seen within the cap, no EHF step runs and the caller
        ''' is not told.
        ''' </summary>
        Public Sub BillOrder(ByRef invoice As StoreInvoice, ByVal server As Iseries.Server, Optional ByVal ehf As Boolean = False)
            ' The command is created without Using and is reused for the dlp256R step.
            Dim c As New Data.DB2.iSeries.iDB2Command
            c.Connection = server.Connection
            ' Seventeen markers, the same as the other dlp218CL callers.
            c.CommandText = "call ixneRa.dlp218CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"


            ' Parameters are declared here, valued below and added in marker order.
            Dim p_ordrenr As New Data.DB2.iSeries.iDB2Parameter("ordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_ordrenr.Direction = Data.ParameterDirection.InputOutput
            Dim p_orderdato As New Data.DB2.iSeries.iDB2Parameter("ordredato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_orderdato.Direction = Data.ParameterDirection.InputOutput
            Dim p_belop As New Data.DB2.iSeries.iDB2Parameter("belop", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_belop.Direction = Data.ParameterDirection.InputOutput
            Dim p_orderstatus As New Data.DB2.iSeries.iDB2Parameter("ordrestatus", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_orderstatus.Direction = Data.ParameterDirection.InputOutput
            Dim p_fakturatype As New Data.DB2.iSeries.iDB2Parameter("fakturatype", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_fakturatype.Direction = Data.ParameterDirection.InputOutput
            Dim p_formularkodefaktura As New Data.DB2.iSeries.iDB2Parameter("formularkode_faktura", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_formularkodefaktura.Direction = Data.ParameterDirection.InputOutput
            Dim p_anttall_kopier As New Data.DB2.iSeries.iDB2Parameter("antall_kopier", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_anttall_kopier.Direction = Data.ParameterDirection.InputOutput
            Dim p_formularkodekopi As New Data.DB2.iSeries.iDB2Parameter("formularkode_kopi", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_formularkodekopi.Direction = Data.ParameterDirection.InputOutput
            Dim p_skriverid As New Data.DB2.iSeries.iDB2Parameter("skriverid", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_skriverid.Direction = Data.ParameterDirection.InputOutput
            Dim p_fakturadato As New Data.DB2.iSeries.iDB2Parameter("fakturadato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_fakturadato.Direction = Data.ParameterDirection.InputOutput
            Dim p_forfallsdato As New Data.DB2.iSeries.iDB2Parameter("forfallsdato", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_forfallsdato.Direction = Data.ParameterDirection.InputOutput
            Dim p_forfallstid As New Data.DB2.iSeries.iDB2Parameter("forfallstid", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_forfallstid.Direction = Data.ParameterDirection.InputOutput
            Dim p_regnr As New Data.DB2.iSeries.iDB2Parameter("regnr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_regnr.Direction = Data.ParameterDirection.InputOutput
            Dim p_regnrbeskrivelse As New Data.DB2.iSeries.iDB2Parameter("regnrbeskrivelse", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_regnrbeskrivelse.Direction = Data.ParameterDirection.InputOutput
            Dim p_betalerskundenr As New Data.DB2.iSeries.iDB2Parameter("betalerskundenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_betalerskundenr.Direction = Data.ParameterDirection.InputOutput
            Dim p_betalersnavn As New Data.DB2.iSeries.iDB2Parameter("betalersnavn", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_betalersnavn.Direction = Data.ParameterDirection.InputOutput
            Dim p_returkode As New Data.DB2.iSeries.iDB2Parameter("returkode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
            p_returkode.Direction = Data.ParameterDirection.InputOutput

            ' Every input except returkode comes from invoice. A Nothing invoice fails here.
            p_ordrenr.Value = invoice.Ordernr
            p_orderdato.Value = invoice.Orderdato
            p_belop.Value = invoice.Belop
            p_orderstatus.Value = invoice.Orderstatus
            p_fakturatype.Value = invoice.Fakturatype
            p_formularkodefaktura.Value = invoice.Formularkode_faktura
            p_anttall_kopier.Value = invoice.Antall_kopier
            p_formularkodekopi.Value = invoice.Formularkode_kopi
            p_skriverid.Value = invoice.Skriverid
            p_fakturadato.Value = invoice.Fakturadato
            p_forfallsdato.Value = invoice.Forfallsdato
            p_forfallstid.Value = invoice.Forfallstid
            p_regnr.Value = invoice.Regnr
            p_regnrbeskrivelse.Value = invoice.Regnrbeskrivelse
            p_betalerskundenr.Value = invoice.Betalerskundenr
            p_betalersnavn.Value = invoice.Betalersnavn

            ' The Add order follows dlp218CL's list and ends with returkode.
            With c.Parameters
                .Add(p_ordrenr)
                .Add(p_orderdato)
                .Add(p_belop)
                .Add(p_orderstatus)
                .Add(p_fakturatype)
                .Add(p_formularkodefaktura)
                .Add(p_anttall_kopier)
                .Add(p_formularkodekopi)
                .Add(p_skriverid)
                .Add(p_fakturadato)
                .Add(p_forfallsdato)
                .Add(p_forfallstid)
                .Add(p_regnr)
                .Add(p_regnrbeskrivelse)
                .Add(p_betalerskundenr)
                .Add(p_betalersnavn)
                .Add(p_returkode)
            End With

            ' For "01", "06" and "08" the same value is sent as the preset.
            If invoice.Returkode = "01" Then
                p_returkode.Value = "01"
            ElseIf invoice.Returkode = "06" Then
                p_returkode.Value = "06"
            ElseIf invoice.Returkode = "08" Then
                p_returkode.Value = "08"

            End If
            ' One call to dlp218CL. Its outputs are copied into invoice before any polling.
            c.ExecuteNonQuery()
            ' invoice.Ordernr is refreshed here and then used both for polling and for dlp256R, so
            ' a value changed by the program applies to both.
            invoice.Ordernr = p_ordrenr.Value.ToString.Trim
            ' Each output replaces the invoice field it came from, trimmed.
            invoice.Orderdato = p_orderdato.Value.ToString.Trim
            invoice.Belop = p_belop.Value.ToString.Trim
            invoice.Orderstatus = p_orderstatus.Value.ToString.Trim
            invoice.Fakturatype = p_fakturatype.Value.ToString.Trim
            invoice.Formularkode_faktura = p_formularkodefaktura.Value.ToString.Trim
            invoice.Antall_kopier = p_anttall_kopier.Value.ToString.Trim
            invoice.Formularkode_kopi = p_formularkodekopi.Value.ToString.Trim
            invoice.Skriverid = p_skriverid.Value.ToString.Trim
            invoice.Fakturadato = p_fakturadato.Value.ToString.Trim
            invoice.Forfallsdato = p_forfallsdato.Value.ToString.Trim
            invoice.Forfallstid = p_forfallstid.Value.ToString.Trim
            invoice.Regnr = p_regnr.Value.ToString.Trim
            invoice.Regnrbeskrivelse = p_regnrbeskrivelse.Value.ToString.Trim
            ' The second Trim has no further effect.
            invoice.Betalerskundenr = p_betalerskundenr.Value.ToString.Trim.Trim
            invoice.Betalersnavn = p_betalersnavn.Value.ToString.Trim
            ' Returkode holds the program's answer after this line.
            invoice.Returkode = p_returkode.Value.ToString.Trim

            ' Without ehf the method ends here, having only billed and copied back.
            If ehf Then
                ' cnt caps the polling at 5000 calls, as in the other loops.
                Dim cnt As Integer = 0
                Dim found As Boolean = False
                Dim faktrKode As Boolean = False
                ' faktrKode ends True only when "85" was seen; the failure codes do not stop the
                ' loop.
                While found = False
                    ' Polling uses the invoice.Ordernr refreshed above.
                    Dim kode As String = Order.FakturaKlar(invoice.Ordernr, server)
                    ' "85" sets both found and faktrKode.
                    If kode = "85" Then
                        found = True
                        faktrKode = True
                    ElseIf kode = "99" Or kode = "51" Or kode = "52" Or kode = "81" Then
                        faktrKode = True
                        faktrKode = False
                    End If
                    cnt += 1
                    ' After the 5000th call the loop exits.
                    If cnt = 5000 Then
                        Exit While
                    End If
                End While
                ' This step runs only after "85". The same command is reused, so its parameters
                ' are cleared first.
                If faktrKode = True Then
                    'faktura ok
                    c.Parameters.Clear()
                    ' The command is reused with a two-marker call. Its parameters were just
                    ' cleared.
                    c.CommandText = "call ixneRa.dlp256R(?,?)"
                    Dim p0 As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p0.Direction = Data.ParameterDirection.InputOutput
                    ' The order number is the refreshed invoice.Ordernr.
                    p0.Value = invoice.Ordernr

                    Dim p1 As New Data.DB2.iSeries.iDB2Parameter("kode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    p1.Direction = Data.ParameterDirection.InputOutput
                    ' "06" is the same kode KjorEhf sends.
                    p1.Value = "06"

                    c.Parameters.Add(p0)
                    c.Parameters.Add(p1)

                    ' No output of dlp256R is read.
                    c.ExecuteNonQuery()

                End If
            End If

        End Sub

        ''' <summary>
        ''' Runs the dlp256R step with kode "06" on its own, without the billing and polling that
        ''' BillOrder does first. Nothing is read back.
        ''' </summary>
        Public Sub KjorEhf(ordrenr As String, ByVal server As Iseries.Server)
            ' The command is disposed at End Using.
            Using c As New Data.DB2.iSeries.iDB2Command
                c.Connection = server.Connection
                c.CommandText = "call ixneRa.dlp256R(?,?)"
                Dim p0 As New Data.DB2.iSeries.iDB2Parameter("deleordrenr", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p0.Direction = Data.ParameterDirection.InputOutput
                ' The order number is passed as given.
                p0.Value = ordrenr

                Dim p1 As New Data.DB2.iSeries.iDB2Parameter("kode", Data.DB2.iSeries.iDB2DbType.iDB2Char)
                p1.Direction = Data.ParameterDirection.InputOutput
                ' "06" is the same kode BillOrder sends.
                p1.Value = "06"

                c.Parameters.Add(p0)
                c.Parameters.Add(p1)

                ' No output is read back.
                c.ExecuteNonQuery()

            End Using
        End Sub

        ''' <summary>
        ''' Reads the invoice type code (pkttfv) for this order from DHHD. OrderNr is converted with
        ''' CLng, so it must be numeric: "000123" is sent as 123, and a blank or non-numeric OrderNr
        ''' throws before the query runs. Fakturatype is left unchanged when no row is found.
        ''' </summary>
        Public Function HentFakturertInfo(ByVal server As Iseries.Server) As FakturertInfo
            ' A fresh FakturertInfo is returned. Its Fakturatype stays at its default when no row
            ' matches.
            Dim lFakturertInfo As New FakturertInfo
            ' The table name comes from SystemSettings.LibPath.
            Dim Tablibpath As String = SystemSettings.LibPath & ".DHHD"""

            Using c As New Data.DB2.iSeries.iDB2Command
                ' The order number is put into the SQL text as a Long, so only digits reach the
                ' statement.
                Dim sql As String = "select pkttfv faktkode from " & Tablibpath & " where ponrfv=" & CLng(Me.OrderNr)
                c.CommandText = sql
                c.Connection = server.Connection
                Dim dr As Data.DB2.iSeries.iDB2DataReader
                dr = c.ExecuteReader
                ' Only the first row is read.
                If dr.Read Then
                    ' faktkode is converted implicitly to the Fakturatype field's type.
                    lFakturertInfo.Fakturatype = dr.Item("faktkode")
                End If
                dr.Close()
                dr = Nothing
            End Using
            ' The result is returned after the command is disposed.
            Return lFakturertInfo
        End Function

#End Region

#Region "classes"

        ''' <summary>
        ''' Adds invoice readiness and the preferred invoice method to OrderListItem. They default
        ''' to not ready and Print.
        ''' </summary>
        Public Class OrderListItem2
            Inherits OrderListItem

            ''' <summary>
            ''' Print is 0, so a zeroed or default value means printing.
            ''' </summary>
            Public Enum InvoiceMethods
                ''' <summary>
                ''' Print is the default for new OrderListItem2 objects.
                ''' </summary>
                Print = 0
                Email = 1
                EHF = 2
            End Enum


            ''' <summary>
            ''' InvoiceReady starts False.
            ''' </summary>
            Private _InvoiceReady As Boolean = False
            Public Property InvoiceReady() As Boolean
                Get
                    Return _InvoiceReady
                End Get
                Set(ByVal value As Boolean)
                    _InvoiceReady = value
                End Set
            End Property

            ''' <summary>
            ''' PreferredInvoiceMethod starts as Print.
            ''' </summary>
            Private _PreferredInvoiceMethod As InvoiceMethods = InvoiceMethods.Print
            Public Property PreferredInvoiceMethod() As InvoiceMethods
                Get
                    Return _PreferredInvoiceMethod
                End Get
                Set(ByVal value As InvoiceMethods)
                    _PreferredInvoiceMethod = value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Search options for ListOrders; IsInvoiceReady defaults to False.
        ''' </summary>
        Public Class OrderSearchParameters
            ''' <summary>
            ''' IsInvoiceReady starts False.
            ''' </summary>
            Private _IsInvoiceReady As Boolean = False
            Public Property IsInvoiceReady() As Boolean
                Get
                    Return _IsInvoiceReady
                End Get
                Set(ByVal value As Boolean)
                    _IsInvoiceReady = value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Result of HentFakturadata. The amounts are Doubles taken from DFTOT, and the header
        ''' strings are trimmed. OrdreDataList holds one OrderInfo per order on the invoice, in
        ''' order-number order.
        ''' </summary>
        Public Class FakturaData
            Public Kundenr As String
            Public Ordrenr As String
            Public Regnr As String
            Public Fakturanr As String
            Public Fakturadato As String
            Public Forfallsdato As String
            Public FakturaSum As Double
            Public FakturaSumMva As Double
            Public FakturaSumOreAvrunding As Double
            Public FakturaSumBetales As Double
            Public FakturaMvaGrunnlag As Double
            Public FakturaSumNetto As Double
            Public Rekvnr As String
            ''' <summary>
            ''' OrdreDataList is created with the object, so it is never Nothing.
            ''' </summary>
            Public OrdreDataList As New List(Of OrderInfo)
            ''' <summary>
            ''' Fakturatype starts as an empty string.
            ''' </summary>
            Public Fakturatype As String = ""
            ''' <summary>
            ''' Utskriftstid starts as an empty string.
            ''' </summary>
            Public Utskriftstid As String = ""
        End Class

        ''' <summary>
        ''' One order within an invoice, with its optional delivery address and its lines. The
        ''' address fields stay empty unless HarLeveringsadresse is True.
        ''' </summary>
        Public Class OrderInfo
            ''' <summary>
            ''' The OrderInfo fields start as empty strings.
            ''' </summary>
            Public Regnr As String = ""
            Public Ordrenr As String = ""
            Public Rekvnr As String = ""
            Public HarLeveringsadresse As Boolean = False
            Public Leveringsadresse_navn As String = ""
            Public Leveringsadresse_adresse As String = ""
            Public Leversingsadresse_postnr As String = ""
            Public Leveringsadresse_postadresse As String = ""
            ''' <summary>
            ''' OrderLines is created with the object, so it is never Nothing.
            ''' </summary>
            Public OrderLines As New List(Of OrderLine)
        End Class

#End Region

    End Class

End Namespace
