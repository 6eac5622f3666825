' Holds one line of a workshop service order and moves it to and from the iSeries database through
' stored procedure calls, whose InputOutput parameters carry values both in and out. Load and Save
' share the 24-slot layout that GetParamList builds: SerializeProperties fills slots 0 to 20 from
' the properties, and ManifestProperties turns the returned slots back into properties and enum
' values, while slots 21 to 23 carry the offer value, a two-character code and a return code. Save
' throws until Load has finished on the same instance; the text-line create and update calls end
' with a Load, so they also leave the object loaded. Text lines are created, updated and deleted
' through a ten-parameter procedure and parts lines through an eighteen-parameter one, each
' building its own parameters. The parts calls return the trimmed return code instead of
' reloading.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace WorkShop
Public Class ServiceOrderDataLine
    ''' <summary>
    ''' Set only at the end of Load, after the call and the read-back have both finished without an
    ''' exception, and Save throws while it is still False. Nothing in this class sets it back to
    ''' False, so one successful Load allows any number of later Saves on the same instance.
    ''' </summary>
    Dim isLoaded As Boolean = False
    ''' <summary>
    ''' Procurement codes for parts lines. SavePartsDataLine sends them as "S", "A", "B", and an
    ''' empty string for _Ingen. ManifestProperties sets them from the trimmed code at position 7,
    ''' with empty or unknown codes giving _Ingen.
    ''' </summary>
    Public Enum SkaffeKodeEnum
        _Ingen
        S_Skaffe
        A_Reserver
        B_TrengsKanskje
    End Enum
    ''' <summary>
    ''' Starts as _Ingen, so a line that was never loaded or assigned sends an empty procurement
    ''' code from SavePartsDataLine.
    ''' </summary>
    Private m_skaffekode As SkaffeKodeEnum = SkaffeKodeEnum._Ingen
    Public Property SkaffeKode As SkaffeKodeEnum
        Get
            Return m_skaffekode
        End Get
        Set(value As SkaffeKodeEnum)
            m_skaffekode = value
        End Set
    End Property
    Private m_serviceordernr As String
    ''' <summary>
    ''' Position 0 of the dtp217CL layout and the verkstedordrenr value in SavePartsDataLine; after
    ''' Load it holds whatever order number the call returned.
    ''' </summary>
    Public Property ServiceOrdernr As String
        Get
            Return m_serviceordernr
        End Get
        Set(ByVal value As String)
            m_serviceordernr = value
        End Set
    End Property
    Private m_datalinenr As String
    ''' <summary>
    ''' Position 1 in the dtp217CL layout, and the datalinjenr value that SavePartsDataLine sends.
    ''' </summary>
    Public Property DataLinenr As String
        Get
            Return m_datalinenr
        End Get
        Set(ByVal value As String)
            m_datalinenr = value
        End Set
    End Property
    Private m_sequencenr As String
    ''' <summary>
    ''' Position 2 in the dtp217CL layout, and the sekvensnr value that SavePartsDataLine sends.
    ''' </summary>
    Public Property Sequencenr As String
        Get
            Return m_sequencenr
        End Get
        Set(ByVal value As String)
            m_sequencenr = value
        End Set
    End Property
    Private m_linetype As String
    ''' <summary>
    ''' Position 3, passed through as text both ways; SavePartsDataLine does not send it and always
    ''' sends "BLD" instead.
    ''' </summary>
    Public Property LineType As String
        Get
            Return m_linetype
        End Get
        Set(ByVal value As String)
            m_linetype = value
        End Set
    End Property
    ''' <summary>
    ''' Goes over the wire as one character: "F" for OnlyOnInvoice, "*" for OnlyOnOrder, and blank
    ''' or empty for OnInvoiceAndOrder. Reading back trims first, so " " and "" both become
    ''' OnInvoiceAndOrder, and so does any other unknown code.
    ''' </summary>
    Public Enum LineVisibility
        OnlyOnInvoice
        OnlyOnOrder
        OnInvoiceAndOrder
    End Enum
    Private m_linevisible As LineVisibility
    Public Property LineVisible As LineVisibility
        Get
            Return m_linevisible
        End Get
        Set(ByVal value As LineVisibility)
            m_linevisible = value
        End Set
    End Property
    Private m_text67 As String
    ''' <summary>
    ''' Position 5, sent and read back unchanged with no trimming.
    ''' </summary>
    Public Property Text67 As String
        Get
            Return m_text67
        End Get
        Set(ByVal value As String)
            m_text67 = value
        End Set
    End Property
    ''' <summary>
    ''' Sent as "#" when True and as an empty string when False; when loading, only a trimmed "#"
    ''' gives True.
    ''' </summary>
    Private m_erstattTxt As Boolean ' #
    Public Property ErstattTxt As Boolean
        Get
            Return m_erstattTxt
        End Get
        Set(value As Boolean)
            m_erstattTxt = value
        End Set
    End Property
    ''' <summary>
    ''' Drives position 7 in Save: NotInStock is sent as "S" and NoStatus as empty. When loading, an
    ''' empty code gives NoStatus and every other code, including "A" and "B", gives NotInStock.
    ''' </summary>
    Public Enum PartStatus
        NotInStock
        NoStatus
    End Enum
    Private m_stockstatus As PartStatus
    Public Property StockStatus As PartStatus
        Get
            Return m_stockstatus
        End Get
        Set(ByVal value As PartStatus)
            m_stockstatus = value
        End Set
    End Property
    Private m_partnr As String
    ''' <summary>
    ''' Position 8, and the delenummer value in SavePartsDataLine.
    ''' </summary>
    Public Property Partnr As String
        Get
            Return m_partnr
        End Get
        Set(ByVal value As String)
            m_partnr = value
        End Set
    End Property
    ''' <summary>
    ''' Stored at position 9 as "A" for Reserve, "B" for ReserveLater and a single blank for Ingen.
    ''' Normal has no code of its own: SerializeProperties leaves the slot at the empty string
    ''' GetParamList set, and reading back never gives Normal, because empty and unknown codes both
    ''' map to Ingen.
    ''' </summary>
    Public Enum PartPriority
        Ingen
        Normal
        Reserve
        ReserveLater
    End Enum
    Private m_partPri As PartPriority
    Public Property PartPri As PartPriority
        Get
            Return m_partPri
        End Get
        Set(ByVal value As PartPriority)
            m_partPri = value
        End Set
    End Property
    ''' <summary>
    ''' Amount, Discount and Price are kept as text in the form the procedure returns them. Only
    ''' Discount and Price are trimmed on load, and SavePartsDataLine sends a Discount or Price that
    ''' converts to zero as a blank.
    ''' </summary>
    Private m_amount As String
    Public Property Amount As String
        Get
            Return m_amount
        End Get
        Set(ByVal value As String)
            m_amount = value
        End Set
    End Property
    Private m_discount As String
    Public Property Discount As String
        Get
            Return m_discount
        End Get
        Set(ByVal value As String)
            m_discount = value
        End Set
    End Property
    Private m_price As String
    Public Property Price As String
        Get
            Return m_price
        End Get
        Set(ByVal value As String)
            m_price = value
        End Set
    End Property
    Private m_text25 As String
    ''' <summary>
    ''' Position 13 for Save and Load; SavePartsDataLine sends it as the deletekst part description.
    ''' </summary>
    Public Property Text25 As String
        Get
            Return m_text25
        End Get
        Set(ByVal value As String)
            m_text25 = value
        End Set
    End Property
    Private m_saleschannel As String
    Public Property SalesChannel As String
        Get
            Return m_saleschannel
        End Get
        Set(ByVal value As String)
            m_saleschannel = value
        End Set
    End Property
    ''' <summary>
    ''' Sent at position 15 as "0", "1" or "2", in declaration order. When loading, an empty or
    ''' unknown code becomes AddMva, so a line with no code and a line coded "0" look the same here.
    ''' </summary>
    Public Enum MvaOption
        AddMva
        DontAddMva
        AllreadyWithMva
    End Enum
    Private m_mva As MvaOption
    Public Property Mva As MvaOption
        Get
            Return m_mva
        End Get
        Set(ByVal value As MvaOption)
            m_mva = value
        End Set
    End Property
    Private m_unit As String
    Public Property Unit As String
        Get
            Return m_unit
        End Get
        Set(ByVal value As String)
            m_unit = value
        End Set
    End Property
    Private m_storenr As String
    ''' <summary>
    ''' Position 17, and the lagernr value in SavePartsDataLine.
    ''' </summary>
    Public Property Storenr As String
        Get
            Return m_storenr
        End Get
        Set(ByVal value As String)
            m_storenr = value
        End Set
    End Property
    Private m_text40 As String
    Public Property Text40 As String
        Get
            Return m_text40
        End Get
        Set(ByVal value As String)
            m_text40 = value
        End Set
    End Property
    Private m_operationcode As String
    Public Property OperationCode As String
        Get
            Return m_operationcode
        End Get
        Set(ByVal value As String)
            m_operationcode = value
        End Set
    End Property
    Private m_operationcodenr As String
    Public Property OperationCodenr As String
        Get
            Return m_operationcodenr
        End Get
        Set(ByVal value As String)
            m_operationcodenr = value
        End Set
    End Property
    ''' <summary>
    ''' Trimmed raw text from position 15 as last loaded. It starts as a single blank, so
    ''' SavePartsDataLine sends " " as momskode for a line never loaded. Save does not use this
    ''' field; it derives position 15 from Mva.
    ''' </summary>
    Private m_mvacode As String = " "
    Public Property MvaCode As String
        Get
            Return m_mvacode
        End Get
        Set(ByVal value As String)
            m_mvacode = value
        End Set
    End Property
    ''' <summary>
    ''' Writes the properties of the object into the
    ''' service parameters.
    ''' </summary>
    ''' <param name="params">Service parameters</param>
    Private Sub SerializeProperties(ByRef params As iDB2ParameterCollection)
        ' Fills only positions 0 to 20; the callers set 21 to 23 afterwards. The collection must
        ' already hold the 24 parameters from GetParamList in their fixed order, or these indexes
        ' fail or land on the wrong field.
        Dim _True As Boolean = True
        ' Positions 0 to 3 identify the line, so a Save writes back the order, line and sequence
        ' numbers that the preceding Load returned, unless a caller has changed them since.
        params(0).Value = ServiceOrdernr
        params(1).Value = DataLinenr
        params(2).Value = Sequencenr
        params(3).Value = LineType
        ' The visibility code goes to position 4 (kunpaafaktura), in the codes ManifestProperties
        ' reads: "F" only on invoice, "*" only on order, empty on both.
        Select Case LineVisible
            Case LineVisibility.OnInvoiceAndOrder
                params(4).Value = "" 'On both
            Case LineVisibility.OnlyOnInvoice
                params(4).Value = "F" ' Only invoice
            Case LineVisibility.OnlyOnOrder
                params(4).Value = "*" 'only order
            Case Else
                ' Only a value outside the enum reaches this branch, and it goes out as empty, the
                ' same code as OnInvoiceAndOrder.
                params(4).Value = "" 'only order
        End Select
        params(5).Value = Text67
        ' Case _True matches True, so the two cases cover both Boolean values.
        Select Case ErstattTxt
            Case False
                params(6).Value = ""
            Case _True
                params(6).Value = "#"
        End Select
        ' Any StockStatus other than NoStatus, including a value outside the enum, is sent as "S".
        ' SkaffeKode plays no part here; only SavePartsDataLine sends it.
        Select Case StockStatus
            Case PartStatus.NoStatus
                params(7).Value = ""
            Case PartStatus.NotInStock
                params(7).Value = "S" 'Must order part
            Case Else
                params(7).Value = "S"
        End Select
        params(8).Value = Partnr
        ' Ingen goes out as a single blank rather than an empty string, and both read back as
        ' Ingen because ManifestProperties trims before matching.
        Select Case PartPri
            Case PartPriority.Ingen
                params(9).Value = " "
            Case PartPriority.Reserve
                params(9).Value = "A"
            Case PartPriority.ReserveLater
                params(9).Value = "B"
        End Select
        params(10).Value = Amount
        params(11).Value = Discount
        params(12).Value = Price
        params(13).Value = Text25
        params(14).Value = SalesChannel
        ' Mva goes out as its digit code; MvaCode is not used by Save, only by SavePartsDataLine.
        Select Case Mva
            Case MvaOption.AddMva
                params(15).Value = "0"
            Case MvaOption.DontAddMva
                params(15).Value = "1"
            Case MvaOption.AllreadyWithMva
                params(15).Value = "2"
        End Select
        params(16).Value = Unit
        params(17).Value = Storenr
        params(18).Value = Text40
        params(19).Value = OperationCode ' must fill??? but blank gives 0. Missing text.
        params(20).Value = OperationCodenr
    End Sub
    ''' <summary>
    ''' Runs after the call, when the InputOutput parameters hold what the procedure returned, and
    ''' reads positions 0 to 20. Plain text fields take the Object values through implicit
    ''' conversion. Coded fields are trimmed before matching, so a value such as "F " or " " matches
    ''' "F" or the empty case.
    ''' </summary>
    Private Sub ManifestProperties(ByRef params As iDB2ParameterCollection)
        ServiceOrdernr = params(0).Value
        DataLinenr = params(1).Value
        Sequencenr = params(2).Value
        LineType = params(3).Value 'Ikke legge til LineType fordi denne brukes til print og sqlQuery må tilpasses
        ' For example, a returned "*" becomes OnlyOnOrder, while an unexpected "X" falls to
        ' OnInvoiceAndOrder just like a blank.
        Select Case params(4).Value.ToString.Trim
            Case "" : LineVisible = LineVisibility.OnInvoiceAndOrder
            Case "F" : LineVisible = LineVisibility.OnlyOnInvoice
            Case "*" : LineVisible = LineVisibility.OnlyOnOrder
            Case Else : LineVisible = LineVisibility.OnInvoiceAndOrder
        End Select
        Text67 = params(5).Value
        Select Case params(6).Value.ToString.Trim
            Case "" : ErstattTxt = False
            Case "#" : ErstattTxt = True
            Case Else : ErstattTxt = False ' should never happen, but just in  case.
        End Select
        ' Position 7 is read twice: here into the two-state StockStatus, then again into the
        ' four-state SkaffeKode. A returned "A" gives StockStatus NotInStock and SkaffeKode
        ' A_Reserver.
        Select Case params(7).Value.ToString.Trim
            Case "" : StockStatus = PartStatus.NoStatus ' Ingen skaffekode
            Case "S" : StockStatus = PartStatus.NotInStock
            Case Else : StockStatus = PartStatus.NotInStock
        End Select
        ' The same code as SavePartsDataLine sends it back, so a loaded line keeps it.
        Select Case params(7).Value.ToString.Trim
            Case "S" : SkaffeKode = SkaffeKodeEnum.S_Skaffe
            Case "A" : SkaffeKode = SkaffeKodeEnum.A_Reserver
            Case "B" : SkaffeKode = SkaffeKodeEnum.B_TrengsKanskje
            Case Else : SkaffeKode = SkaffeKodeEnum._Ingen
        End Select
        Partnr = params(8).Value
        ' Reads position 9. For example, "B" gives ReserveLater, while " " trims to empty and
        ' gives Ingen.
        Select Case params(9).Value.ToString.Trim
            Case "" : PartPri = PartPriority.Ingen ' Ingen
            Case "A" : PartPri = PartPriority.Reserve ' A Reserve
            Case "B" : PartPri = PartPriority.ReserveLater ' B May be Needed
            Case Else : PartPri = PartPriority.Ingen ' Ingen
        End Select
        Select Case StockStatus
            Case PartStatus.NotInStock
            Case PartStatus.NoStatus
        End Select
        Select Case PartPri
            Case PartPriority.Ingen
            Case PartPriority.Normal
            Case PartPriority.Reserve
            Case PartPriority.ReserveLater
        End Select
        ' Amount is taken as returned with no trimming, unlike Discount and Price just below.
        Amount = params(10).Value
        Discount = params(11).Value.ToString.Trim
        Price = params(12).Value.ToString.Trim
        Text25 = params(13).Value
        SalesChannel = params(14).Value
        ' For example, "1" gives DontAddMva, while "", "0" and any unknown code give AddMva. The
        ' trimmed raw text is also kept in MvaCode, so an unknown code survives there even though
        ' Mva loses it.
        Select Case params(15).Value.ToString.Trim
            Case "" : Mva = MvaOption.AddMva
            Case "0" : Mva = MvaOption.AddMva
            Case "1" : Mva = MvaOption.DontAddMva
            Case "2" : Mva = MvaOption.AllreadyWithMva
            Case Else : Mva = MvaOption.AddMva
        End Select
        MvaCode = params(15).Value.ToString.Trim
        Unit = params(16).Value
        Storenr = params(17).Value
        Text40 = params(18).Value
        OperationCode = params(19).Value
        OperationCodenr = params(20).Value
    End Sub
    ''' <summary>
    ''' Builds a new list of 24 Char InputOutput parameters on each call, each preset to an empty
    ''' string, in the order the 24 placeholders of the dtp217CL call expect. An entry's index is
    ''' the position that SerializeProperties and ManifestProperties use. The last three, at 21 to
    ''' 23, carry the offer value, the two-character code and the return code.
    ''' </summary>
    Private Function GetParamList() As List(Of iDB2Parameter)

        Dim paramlist As New List(Of iDB2Parameter)
        Dim _ordrenr As New iDB2Parameter("verkstedordrenr", iDB2DbType.iDB2Char)
        _ordrenr.Direction = ParameterDirection.InputOutput
        _ordrenr.Value = ""
        Dim _datalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
        _datalinjenr.Direction = ParameterDirection.InputOutput
        _datalinjenr.Value = ""
        Dim _sekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
        _sekvensnr.Direction = ParameterDirection.InputOutput
        _sekvensnr.Value = ""
        Dim _linetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
        _linetype.Direction = ParameterDirection.InputOutput
        _linetype.Value = ""
        Dim _kunpaafaktura As New iDB2Parameter("kunpaafaktura", iDB2DbType.iDB2Char)
        _kunpaafaktura.Direction = ParameterDirection.InputOutput
        _kunpaafaktura.Value = ""
        Dim _text67 As New iDB2Parameter("text67", iDB2DbType.iDB2Char)
        _text67.Direction = ParameterDirection.InputOutput
        _text67.Value = ""
        Dim _erstattTxt As New iDB2Parameter("erstattTxt", iDB2DbType.iDB2Char)
        _erstattTxt.Direction = ParameterDirection.InputOutput
        _erstattTxt.Value = ""
        Dim _status As New iDB2Parameter("skaffekode", iDB2DbType.iDB2Char)
        _status.Direction = ParameterDirection.InputOutput
        _status.Value = ""
        Dim _artnr As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
        _artnr.Direction = ParameterDirection.InputOutput
        _artnr.Value = ""
        Dim _artpri As New iDB2Parameter("deleprioritet", iDB2DbType.iDB2Char)
        _artpri.Direction = ParameterDirection.InputOutput
        _artpri.Value = ""
        Dim _antall As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
        _antall.Direction = ParameterDirection.InputOutput
        _antall.Value = ""
        Dim _rabatt As New iDB2Parameter("rabatt", iDB2DbType.iDB2Char)
        _rabatt.Direction = ParameterDirection.InputOutput
        _rabatt.Value = ""
        Dim _pris As New iDB2Parameter("pris", iDB2DbType.iDB2Char)
        _pris.Direction = ParameterDirection.InputOutput
        _pris.Value = ""
        Dim _text25 As New iDB2Parameter("text25", iDB2DbType.iDB2Char)
        _text25.Direction = ParameterDirection.InputOutput
        _text25.Value = ""
        Dim _salgskanal As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
        _salgskanal.Direction = ParameterDirection.InputOutput
        _salgskanal.Value = ""
        Dim _mvakode As New iDB2Parameter("mvakode", iDB2DbType.iDB2Char)
        _mvakode.Direction = ParameterDirection.InputOutput
        _mvakode.Value = ""
        Dim _enhet As New iDB2Parameter("enhet", iDB2DbType.iDB2Char)
        _enhet.Direction = ParameterDirection.InputOutput
        _enhet.Value = ""
        Dim _lagernr As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
        _lagernr.Direction = ParameterDirection.InputOutput
        _lagernr.Value = ""
        Dim _text40 As New iDB2Parameter("text40", iDB2DbType.iDB2Char)
        _text40.Direction = ParameterDirection.InputOutput
        _text40.Value = ""
        Dim _oprcode As New iDB2Parameter("operasjonskode", iDB2DbType.iDB2Char)
        _oprcode.Direction = ParameterDirection.InputOutput
        _oprcode.Value = ""
        Dim _oprcodenr As New iDB2Parameter("operasjonskodenr", iDB2DbType.iDB2Char)
        _oprcodenr.Direction = ParameterDirection.InputOutput
        _oprcodenr.Value = ""
        Dim _tilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
        _tilbud.Direction = ParameterDirection.InputOutput
        _tilbud.Value = ""
        Dim _action As New iDB2Parameter("behandlingskode", iDB2DbType.iDB2Char)
        _action.Direction = ParameterDirection.InputOutput
        _action.Value = ""
        Dim _returnCode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
        _returnCode.Direction = ParameterDirection.InputOutput
        _returnCode.Value = ""

        ' This order is the contract. Inserting, removing or moving an entry shifts every later
        ' index, so both mapping methods, Load, Save and the placeholder count must change with
        ' it.
        paramlist.AddRange({_ordrenr, _datalinjenr, _sekvensnr, _linetype,
                            _kunpaafaktura, _text67, _erstattTxt, _status, _artnr,
                            _artpri, _antall, _rabatt, _pris, _text25, _salgskanal,
                            _mvakode, _enhet, _lagernr, _text40, _oprcode, _oprcodenr,
                            _tilbud, _action, _returnCode})

        Return paramlist
    End Function
    ''' <summary>
    ''' Loads a data line.
    ''' </summary>
    ''' <param name="server">The iSeries server</param>
    ''' <param name="ordernr">Service Order Number</param>
    ''' <param name="datalinenr">Data Line </param>
    ''' <remarks>Only use this sub when creating new data lines.</remarks>
    Public Sub Load(server As RentaTec.Iseries.Server, ordernr As String, datalinenr As String, Optional offerPar As String = "")
        ' Sends only the order number, the line number, the offer value and the code "01"; every
        ' other position goes out as the empty string from GetParamList. ManifestProperties then
        ' reads back whatever the call left in the 21 data positions, replacing every mapped
        ' property on this object.
        Using cmd = New iDB2Command
            With cmd
                .Connection = server.Connection
                ' Twenty-four placeholders, one for each parameter GetParamList returns, bound by
                ' position and not by name.
                .CommandText = "call ixneRa.dtp217CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)" ' Verkstedordrelinje
                For Each parameter In Me.GetParamList
                    .Parameters.Add(parameter)
                Next
                .Parameters(0).Value = ordernr
                .Parameters(1).Value = datalinenr
                .Parameters(21).Value = offerPar '"" Blank = must be ordered.
                ' Load sends "01" at position 22 and Save sends "21"; position 23 starts as "00"
                ' in both.
                .Parameters(22).Value = "01"
                .Parameters(23).Value = "00"
            End With
            cmd.ExecuteNonQuery()
            ' Runs before the command is disposed, while its parameter collection still holds the
            ' returned values.
            Me.ManifestProperties(cmd.Parameters)
        End Using
        ' Set outside the Using block, after the read-back. If the call or the mapping throws,
        ' this line is skipped and the flag keeps its earlier value.
        isLoaded = True
    End Sub
    ''' <summary>
    ''' Saves an existing dataline
    ''' </summary>
    ''' <param name="server">The iSeries server</param>
    ''' <remarks>Use the Load method to retrieve 
    ''' updated data from the server before
    ''' attempting to save.</remarks>
    Public Sub Save(server As RentaTec.Iseries.Server, Optional offerPar As String = "")
        ' Throws before any database work on an instance where no Load, UpdateTextDataLine or
        ' CreateTextDataLine has finished.
        If Not isLoaded Then Throw New Exception("Data line must be loaded before it can be saved. Call Load method to retrieve updated data from server.")
        Using cmd = New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp217CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)" ' Verkstedordrelinje
                For Each parameter In Me.GetParamList
                    .Parameters.Add(parameter)
                Next
                ' The properties fill positions 0 to 20 first; positions 21 to 23 are then set
                ' from the offer argument and the fixed codes.
                Me.SerializeProperties(.Parameters)
                .Parameters(21).Value = offerPar '"" Blank = must be ordered.
                .Parameters(22).Value = "21"
                .Parameters(23).Value = "00"
            End With
            ' After the call the properties are rebuilt from the returned values, so changes made
            ' by the procedure show up on this object. Codes outside the mapped sets fall back to
            ' their defaults, such as OnInvoiceAndOrder. Position 23 is not read, so Save gives
            ' the caller no return code.
            cmd.ExecuteNonQuery()
            Me.ManifestProperties(cmd.Parameters)
        End Using
    End Sub
    ''' <summary>
    ''' Each member maps to a three-letter line type code in the three text-line methods:
    ''' TXTCanEditAndDelete to "TXT", TXFCanDelete to "TXF" and TXRCanDelete to "TXR".
    ''' </summary>
    Public Enum TextLineType
        TXTCanEditAndDelete
        TXFCanDelete
        TXRCanDelete
    End Enum
    ''' <summary>
    ''' Its only member is sent as "BLD", and CreatePartsDataLine sends "BLD" for any value.
    ''' </summary>
    Public Enum PartLineType
        BLDCanEditAndDelete
    End Enum
    ''' <summary>
    ''' Removes a text line by calling dtp218CL with the code "23". Only the order, line and
    ''' sequence numbers, the line type code and the offer value carry data; visibility, text and
    ''' the replace flag go out empty. The object's properties and isLoaded stay unchanged, and
    ''' nothing the call returns, including the return code, is read.
    ''' </summary>
    Public Sub DeleteTextDataLine(server As RentaTec.Iseries.Server,
                                  serviceordernr As String,
                                  dataline As String,
                                  sequencenr As String,
                                  linetype As TextLineType,
                                  Optional offerPar As String = "")
        Using cmd = New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp218CL(?,?,?,?,?,?,?,?,?,?)" ' Verkstedordrelinje
                'DtP218CL
                'Verkstedordre Lll6
                'Verkstedordrelinje Lll7
                'datalinjenr Lll3
                'sekvensnr Lll6
                'linetype Lll3R
                'kunpaafaktura C
                'text67 Lll1
                'erstattTxt
                'tilbud
                'behandlingskode
                'returkode
                Dim _ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                _ordrenr.Direction = ParameterDirection.InputOutput
                _ordrenr.Value = serviceordernr
                Dim _datalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                _datalinjenr.Direction = ParameterDirection.InputOutput
                _datalinjenr.Value = dataline
                Dim _sekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                _sekvensnr.Direction = ParameterDirection.InputOutput
                _sekvensnr.Value = sequencenr
                Dim _linetype As New iDB2Parameter("linetype", iDB2DbType.iDB2Char)
                _linetype.Direction = ParameterDirection.InputOutput
                ' A value outside TextLineType matches no Case, so no code is assigned to this
                ' parameter.
                Select Case linetype
                    Case TextLineType.TXFCanDelete
                        _linetype.Value = "TXF"
                    Case TextLineType.TXRCanDelete
                        _linetype.Value = "TXR"
                    Case TextLineType.TXTCanEditAndDelete
                        _linetype.Value = "TXT"
                End Select
                Dim _kunpaafaktura As New iDB2Parameter("kunpaafaktura", iDB2DbType.iDB2Char)
                _kunpaafaktura.Direction = ParameterDirection.InputOutput
                _kunpaafaktura.Value = ""
                Dim _text67 As New iDB2Parameter("text67", iDB2DbType.iDB2Char)
                _text67.Direction = ParameterDirection.InputOutput
                _text67.Value = ""
                Dim _erstattTxt As New iDB2Parameter("erstattTxt", iDB2DbType.iDB2Char)
                _erstattTxt.Direction = ParameterDirection.InputOutput
                _erstattTxt.Value = ""
                Dim _tilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                _tilbud.Direction = ParameterDirection.InputOutput
                _tilbud.Value = offerPar
                Dim _behandlingskode As New iDB2Parameter("behandlingskode", iDB2DbType.iDB2Char)
                _behandlingskode.Direction = ParameterDirection.InputOutput
                ' Delete sends "23" to this procedure, UpdateTextDataLine sends "21" and
                ' CreateTextDataLine sends "22".
                _behandlingskode.Value = "23"
                Dim _returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                _returkode.Direction = ParameterDirection.InputOutput
                _returkode.Value = "00"

                ' Added in the order of the ten placeholders, because the procedure matches them
                ' by position.
                .Parameters.Add(_ordrenr)
                .Parameters.Add(_datalinjenr)
                .Parameters.Add(_sekvensnr)
                .Parameters.Add(_linetype)
                .Parameters.Add(_kunpaafaktura)
                .Parameters.Add(_text67)
                .Parameters.Add(_erstattTxt)
                .Parameters.Add(_tilbud)
                .Parameters.Add(_behandlingskode)
                .Parameters.Add(_returkode)

                cmd.ExecuteNonQuery()

            End With
        End Using

    End Sub
    ''' <summary>
    ''' Opdater tekst datalinje. Endre text67 280 maks.
    ''' If the offer offset is not "" (Tilbud) Ordrelinejen er ikke synlig
    ''' før skaffetilbud er gitt. 
    ''' </summary>
    ''' <param name="offerPar">If the offer offset is not "" (Tilbud) Ordrelinejen er ikke synlig
    ''' før skaffetilbud er gitt. </param>
    Public Sub UpdateTextDataLine(server As RentaTec.Iseries.Server,
                                  serviceordernr As String,
                                  dataline As String,
                                  sequencenr As String,
                                  linetype As TextLineType,
                                  linevisible As LineVisibility,
                                  txt As String,
                                  replacetxt As Boolean,
                                  Optional offerPar As String = "")
        ' Rewrites the text, visibility and replace flag of an existing text line through dtp218CL
        ' with the code "21", then reloads the whole line through Load. The reload refreshes every
        ' mapped property and marks the object loaded. If the call throws, Load is never reached
        ' and the object keeps its previous state.
        Using cmd = New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp218CL(?,?,?,?,?,?,?,?,?,?)" ' Verkstedordrelinje
                'DtP218CL
                'Verkstedordre Lll6
                'Verkstedordrelinje Lll7
                'datalinjenr Lll3
                'sekvensnr Lll6
                'linetype Lll3R
                'kunpaafaktura C
                'text67 Lll1
                'erstattTxt
                'tilbud
                'behandlingskode
                'returkode
                Dim _ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                _ordrenr.Direction = ParameterDirection.InputOutput
                _ordrenr.Value = serviceordernr
                Dim _datalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                _datalinjenr.Direction = ParameterDirection.InputOutput
                _datalinjenr.Value = dataline
                Dim _sekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                _sekvensnr.Direction = ParameterDirection.InputOutput
                _sekvensnr.Value = sequencenr
                Dim _linetype As New iDB2Parameter("linetype", iDB2DbType.iDB2Char)
                _linetype.Direction = ParameterDirection.InputOutput
                ' Same mapping as in DeleteTextDataLine; a value outside the enum assigns no code.
                Select Case linetype
                    Case TextLineType.TXFCanDelete
                        _linetype.Value = "TXF"
                    Case TextLineType.TXRCanDelete
                        _linetype.Value = "TXR"
                    Case TextLineType.TXTCanEditAndDelete
                        _linetype.Value = "TXT"
                End Select
                Dim _kunpaafaktura As New iDB2Parameter("kunpaafaktura", iDB2DbType.iDB2Char)
                _kunpaafaktura.Direction = ParameterDirection.InputOutput
                ' OnInvoiceAndOrder is sent as a single blank here, where SerializeProperties
                ' sends an empty string. ManifestProperties trims, so both read back as
                ' OnInvoiceAndOrder.
                Select Case linevisible
                    Case LineVisibility.OnInvoiceAndOrder
                        _kunpaafaktura.Value = " "
                    Case LineVisibility.OnlyOnInvoice
                        _kunpaafaktura.Value = "F"
                    Case LineVisibility.OnlyOnOrder
                        _kunpaafaktura.Value = "*"
                End Select
                Dim _text67 As New iDB2Parameter("text67", iDB2DbType.iDB2Char)
                _text67.Direction = ParameterDirection.InputOutput
                _text67.Value = txt
                Dim _erstattTxt As New iDB2Parameter("erstattTxt", iDB2DbType.iDB2Char)
                _erstattTxt.Direction = ParameterDirection.InputOutput
                ' True sends "#", the same marker that ErstattTxt maps to in SerializeProperties.
                If Not replacetxt Then
                    _erstattTxt.Value = ""
                Else
                    _erstattTxt.Value = "#"
                End If
                ' Ordrelinejen er ikke synlig før skaffetilbud er gitt. 
                Dim _tilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                _tilbud.Direction = ParameterDirection.InputOutput
                _tilbud.Value = offerPar
                Dim _behandlingskode As New iDB2Parameter("behandlingskode", iDB2DbType.iDB2Char)
                _behandlingskode.Direction = ParameterDirection.InputOutput
                ' Update sends "21", the same code that Save and SavePartsDataLine send to their
                ' own procedures.
                _behandlingskode.Value = "21"
                Dim _returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                _returkode.Direction = ParameterDirection.InputOutput
                _returkode.Value = "00"

                .Parameters.Add(_ordrenr)
                .Parameters.Add(_datalinjenr)
                .Parameters.Add(_sekvensnr)
                .Parameters.Add(_linetype)
                .Parameters.Add(_kunpaafaktura)
                .Parameters.Add(_text67)
                .Parameters.Add(_erstattTxt)
                .Parameters.Add(_tilbud)
                .Parameters.Add(_behandlingskode)
                .Parameters.Add(_returkode)

                cmd.ExecuteNonQuery()

                ' Reloads using the InputOutput values left after the call, not the method
                ' arguments, so whatever the procedure returns in them is what gets read. The offer
                ' value goes with the reload, so an offer line is read from the offer tables.
                Load(server, _ordrenr.Value, _datalinjenr.Value, offerPar)
            End With
        End Using
    End Sub
    ''' <summary>
    ''' Create a new text data line.
    ''' 280 max characters per line.
    ''' 
    ''' If the offer offset is not "" (Tilbud) Ordrelinejen er ikke synlig
    ''' før skaffetilbud er gitt. 
    ''' 
    ''' </summary>
    Public Sub CreateTextDataLine(server As RentaTec.Iseries.Server,
                                  serviceordernr As String,
                                  dataline As String,
                                  sequencenr As String,
                                  linetype As TextLineType,
                                  linevisible As LineVisibility,
                                  txt As String,
                                  replacetxt As Boolean,
                                   Optional offerPar As String = "")
        ' Builds the same ten-parameter call as UpdateTextDataLine but sends the code "22". The
        ' order and line numbers given to Load come from the parameters after the call, so if the
        ' procedure returns a line number different from the one passed in, this object loads the
        ' returned line.
        Using cmd = New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp218CL(?,?,?,?,?,?,?,?,?,?)" ' Verkstedordrelinje
                'DtP218CL
                'Verkstedordre Lll6
                'Verkstedordrelinje Lll7
                'datalinjenr Lll3
                'sekvensnr Lll6
                'linetype Lll3R
                'kunpaafaktura C
                'text67 Lll1
                'erstattTxt
                'tilbud
                'behandlingskode
                'returkode
                Dim _ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                _ordrenr.Direction = ParameterDirection.InputOutput
                _ordrenr.Value = serviceordernr
                Dim _datalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                _datalinjenr.Direction = ParameterDirection.InputOutput
                _datalinjenr.Value = dataline
                Dim _sekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                _sekvensnr.Direction = ParameterDirection.InputOutput
                _sekvensnr.Value = sequencenr
                Dim _linetype As New iDB2Parameter("linetype", iDB2DbType.iDB2Char)
                _linetype.Direction = ParameterDirection.InputOutput
                Select Case linetype
                    Case TextLineType.TXFCanDelete
                        _linetype.Value = "TXF"
                    Case TextLineType.TXRCanDelete
                        _linetype.Value = "TXR"
                    Case TextLineType.TXTCanEditAndDelete
                        _linetype.Value = "TXT"
                End Select
                Dim _kunpaafaktura As New iDB2Parameter("kunpaafaktura", iDB2DbType.iDB2Char)
                _kunpaafaktura.Direction = ParameterDirection.InputOutput
                ' Same visibility mapping as in UpdateTextDataLine: a single blank for both, "F"
                ' for invoice only and "*" for order only.
                Select Case linevisible
                    Case LineVisibility.OnInvoiceAndOrder
                        _kunpaafaktura.Value = " "
                    Case LineVisibility.OnlyOnInvoice
                        _kunpaafaktura.Value = "F"
                    Case LineVisibility.OnlyOnOrder
                        _kunpaafaktura.Value = "*"
                End Select
                Dim _text67 As New iDB2Parameter("text67", iDB2DbType.iDB2Char)
                _text67.Direction = ParameterDirection.InputOutput
                _text67.Value = txt
                Dim _erstattTxt As New iDB2Parameter("erstattTxt", iDB2DbType.iDB2Char)
                _erstattTxt.Direction = ParameterDirection.InputOutput
                If Not replacetxt Then
                    _erstattTxt.Value = ""
                Else
                    _erstattTxt.Value = "#"
                End If
                ' Ordrelinejen er ikke synlig før skaffetilbud er gitt. 
                Dim _tilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                _tilbud.Direction = ParameterDirection.InputOutput
                _tilbud.Value = offerPar
                Dim _behandlingskode As New iDB2Parameter("behandlingskode", iDB2DbType.iDB2Char)
                _behandlingskode.Direction = ParameterDirection.InputOutput
                _behandlingskode.Value = "22"
                Dim _returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                _returkode.Direction = ParameterDirection.InputOutput
                _returkode.Value = "00"

                .Parameters.Add(_ordrenr)
                .Parameters.Add(_datalinjenr)
                .Parameters.Add(_sekvensnr)
                .Parameters.Add(_linetype)
                .Parameters.Add(_kunpaafaktura)
                .Parameters.Add(_text67)
                .Parameters.Add(_erstattTxt)
                .Parameters.Add(_tilbud)
                .Parameters.Add(_behandlingskode)
                .Parameters.Add(_returkode)
                cmd.ExecuteNonQuery()

                ' The reload passes the same offer value, so the new line is read back with that
                ' value at position 21, and isLoaded becomes True, which lets Save follow.
                Load(server, _ordrenr.Value, _datalinjenr.Value, offerPar)
            End With
        End Using
    End Sub
    ''' <summary>
    ''' Sends one part line to dtp219CL with the code "22", taking every value from part rather than
    ''' from this object, and returns the trimmed return code. The order, line and sequence numbers
    ''' come from the arguments. This object's properties and isLoaded stay unchanged. The return
    ''' code starts as "00", so if the procedure leaves it as it is, the caller gets "00".
    ''' </summary>
    Public Function CreatePartsDataLine(server As RentaTec.Iseries.Server,
                                        serviceordernr As String,
                                        dataline As String,
                                        sequencenr As String,
                                        part As PartsOrderLine,
                                        Optional offerPar As String = "") As String
        Dim _returnvalue As String = ""

        Using cmd = New iDB2Command
            With cmd
                .CommandText = "call ixneRa.dtp219CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection
                Dim _verkstedordrenr As New iDB2Parameter("verkstedordrenr", iDB2DbType.iDB2Char)
                _verkstedordrenr.Direction = ParameterDirection.InputOutput
                _verkstedordrenr.Value = serviceordernr
                Dim _datalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                _datalinjenr.Direction = ParameterDirection.InputOutput
                _datalinjenr.Value = dataline
                Dim _sekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                _sekvensnr.Direction = ParameterDirection.InputOutput
                _sekvensnr.Value = sequencenr
                Dim _linjetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
                _linjetype.Direction = ParameterDirection.InputOutput
                ' Both branches send "BLD", so the line type code is "BLD" whatever part.LineType
                ' holds.
                Select Case part.LineType
                    Case PartLineType.BLDCanEditAndDelete
                        _linjetype.Value = "BLD"
                    Case Else
                        _linjetype.Value = "BLD"
                End Select
                Dim _kunpaafaktura As New iDB2Parameter("kunpaafaktura", iDB2DbType.iDB2Char)
                _kunpaafaktura.Direction = ParameterDirection.InputOutput
                ' Only True gives "F"; this call has no order-only code, so a parts line is either
                ' invoice-only or blank.
                Select Case part.OnlyOnInvoice
                    Case False : _kunpaafaktura.Value = " "
                    Case True : _kunpaafaktura.Value = "F"
                    Case Else : _kunpaafaktura.Value = " "
                End Select

                'Case für skaffekode
                Dim _skaffekode As New iDB2Parameter("skaffekode", iDB2DbType.iDB2Char)
                _skaffekode.Direction = ParameterDirection.InputOutput
                ' A_Reserve, B_MayBeNeeded and S_PartMustBeOrdered send "A", "B" and "S". NoStatus
                ' sends an empty string, while a value outside the enum sends a single blank.
                Select Case part.PartStockStatus
                    Case PartsOrderLine.StockStatus.A_Reserve
                        _skaffekode.Value = "A"
                    Case PartsOrderLine.StockStatus.B_MayBeNeeded
                        _skaffekode.Value = "B"
                    Case PartsOrderLine.StockStatus.NoStatus
                        _skaffekode.Value = ""
                    Case PartsOrderLine.StockStatus.S_PartMustBeOrdered
                        _skaffekode.Value = "S"
                    Case Else
                        _skaffekode.Value = " "
                End Select

                Dim _delenummer As New iDB2Parameter("delenummer", iDB2DbType.iDB2Char)
                _delenummer.Direction = ParameterDirection.InputOutput
                _delenummer.Value = part.PartNumber
                Dim _antall As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
                _antall.Direction = ParameterDirection.InputOutput
                _antall.Value = part.Amount
                Dim _rabatt As New iDB2Parameter("rabatt", iDB2DbType.iDB2Char)
                _rabatt.Direction = ParameterDirection.InputOutput
                ' An empty Discount becomes a single blank. Unlike SavePartsDataLine, a zero such
                ' as "0" is sent as it is; Price below follows the same rule.
                If part.Discount = "" Then
                    _rabatt.Value = " "
                Else
                    _rabatt.Value = part.Discount
                End If

                Dim _pris As New iDB2Parameter("pris", iDB2DbType.iDB2Char)
                _pris.Direction = ParameterDirection.InputOutput
                If part.Price = "" Then
                    _pris.Value = " "
                Else
                    _pris.Value = part.Price
                End If
                Dim _deletekst As New iDB2Parameter("deletekst", iDB2DbType.iDB2Char)
                _deletekst.Direction = ParameterDirection.InputOutput
                _deletekst.Value = part.PartDescription
                Dim _salgskanal As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                _salgskanal.Direction = ParameterDirection.InputOutput
                _salgskanal.Value = part.SalesChannel
                Dim _momskode As New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
                _momskode.Direction = ParameterDirection.InputOutput
                ' part.Mva is passed directly as the parameter value, without the digit mapping
                ' that SerializeProperties applies to Mva.
                _momskode.Value = part.Mva
                Dim _enhetsbetegnelse As New iDB2Parameter("enhetsbetegnelse", iDB2DbType.iDB2Char)
                _enhetsbetegnelse.Direction = ParameterDirection.InputOutput
                _enhetsbetegnelse.Value = part.UnitDescription
                Dim _lagernr As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
                _lagernr.Direction = ParameterDirection.InputOutput
                _lagernr.Value = part.StockNumber
                Dim _tilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                _tilbud.Direction = ParameterDirection.InputOutput
                _tilbud.Value = offerPar
                Dim _behkode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                _behkode.Direction = ParameterDirection.InputOutput
                _behkode.Value = "22"
                Dim _returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                _returkode.Direction = ParameterDirection.InputOutput
                _returkode.Value = "00"

                With cmd.Parameters
                    .Add(_verkstedordrenr)
                    .Add(_datalinjenr)
                    .Add(_sekvensnr)
                    .Add(_linjetype)
                    .Add(_kunpaafaktura)
                    .Add(_skaffekode)
                    .Add(_delenummer)
                    .Add(_antall)
                    .Add(_rabatt)
                    .Add(_pris)
                    .Add(_deletekst)
                    .Add(_salgskanal)
                    .Add(_momskode)
                    .Add(_enhetsbetegnelse)
                    .Add(_lagernr)
                    .Add(_tilbud)
                    .Add(_behkode)
                    .Add(_returkode)
                End With

                cmd.ExecuteNonQuery()
                ' Read after the call and trimmed; this becomes the function's result.
                _returnvalue = _returkode.Value.ToString.Trim

                'Write changes back to the part
                With part
                    .Discount = _rabatt.Value
                    .PartDescription = _deletekst.Value
                    .PartNumber = _delenummer.Value
                    .Price = _pris.Value
                End With

            End With
        End Using
        Return _returnvalue
    End Function
    ''' <summary>
    ''' Create a data line according to the properties of the object.
    ''' Warning MSB bug responds 1 o on creation and returns 0 during save of the same object.
    ''' </summary>
    Public Function SavePartsDataLine(server As RentaTec.Iseries.Server,
                                      Optional offerPar As String = "") As String
        ' Writes this object's own properties to dtp219CL with the code "21" and returns the
        ' trimmed return code. Unlike Save, it does not check isLoaded and reads no returned
        ' values back into the properties, so the object keeps what it held before the call.
        Dim _returnvalue As String = ""

        Using cmd = New iDB2Command
            ' Der finns ett fel i MSB:
            ' Varje gång row.save kalle vid uppdatering av row så kraschar den.
            ' En manuell undantags handering måste skapas.
            With cmd
                .CommandText = "call ixneRa.dtp219CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection
                Dim _verkstedordrenr As New iDB2Parameter("verkstedordrenr", iDB2DbType.iDB2Char)
                _verkstedordrenr.Direction = ParameterDirection.InputOutput
                _verkstedordrenr.Value = Me.ServiceOrdernr
                Dim _datalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                _datalinjenr.Direction = ParameterDirection.InputOutput
                _datalinjenr.Value = Me.DataLinenr
                Dim _sekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                _sekvensnr.Direction = ParameterDirection.InputOutput
                _sekvensnr.Value = Me.Sequencenr
                Dim _linjetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
                _linjetype.Direction = ParameterDirection.InputOutput
                ' Both branches send "BLD", so linjetype is "BLD" whatever LineType holds.
                Select Case Me.LineType
                    Case 0
                        _linjetype.Value = "BLD"
                    Case Else
                        _linjetype.Value = "BLD"
                End Select

                Dim _kunpaafaktura As New iDB2Parameter("kunpaafaktura", iDB2DbType.iDB2Char)
                _kunpaafaktura.Direction = ParameterDirection.InputOutput
                ' OnlyOnOrder is sent as a blank, the same as OnInvoiceAndOrder, so this method
                ' only ever sends "F" or " " for visibility.
                Select Case LineVisible
                    Case LineVisibility.OnInvoiceAndOrder
                        _kunpaafaktura.Value = " "
                    Case LineVisibility.OnlyOnInvoice
                        _kunpaafaktura.Value = "F"
                    Case LineVisibility.OnlyOnOrder
                        _kunpaafaktura.Value = " "
                    Case Else
                        _kunpaafaktura.Value = " "
                End Select

                'Case för skaffekode
                Dim _skaffekode As New iDB2Parameter("skaffekode", iDB2DbType.iDB2Char)
                _skaffekode.Direction = ParameterDirection.InputOutput
                ' Takes the code from SkaffeKode, not StockStatus. _Ingen sends an empty string,
                ' while a value outside the enum sends a single blank.
                Select Case Me.SkaffeKode
                    Case SkaffeKodeEnum.A_Reserver
                        _skaffekode.Value = "A"
                    Case SkaffeKodeEnum.B_TrengsKanskje
                        _skaffekode.Value = "B"
                    Case SkaffeKodeEnum._Ingen
                        _skaffekode.Value = ""
                    Case SkaffeKodeEnum.S_Skaffe
                        _skaffekode.Value = "S"
                    Case Else
                        _skaffekode.Value = " "
                End Select

                Dim _delenummer As New iDB2Parameter("delenummer", iDB2DbType.iDB2Char)
                _delenummer.Direction = ParameterDirection.InputOutput
                _delenummer.Value = Me.Partnr
                Dim _antall As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
                _antall.Direction = ParameterDirection.InputOutput
                _antall.Value = Me.Amount
                Dim _rabatt As New iDB2Parameter("rabatt", iDB2DbType.iDB2Char)
                _rabatt.Direction = ParameterDirection.InputOutput
                ' A blank Discount, or one that converts to 0, sends a single blank. For example,
                ' "", "0" or "0,00" sends a blank, and "12,5" is sent as it is. The same applies to
                ' Price below.
                If Trim(Me.Discount) = "" OrElse Me.Discount = 0 Then
                    _rabatt.Value = " "
                Else
                    _rabatt.Value = Me.Discount
                End If
                Dim _pris As New iDB2Parameter("pris", iDB2DbType.iDB2Char)
                _pris.Direction = ParameterDirection.InputOutput
                If Trim(Me.Price) = "" OrElse Me.Price = 0 Then
                    _pris.Value = " "
                Else
                    _pris.Value = Me.Price
                End If
                Dim _deletekst As New iDB2Parameter("deletekst", iDB2DbType.iDB2Char)
                _deletekst.Direction = ParameterDirection.InputOutput
                ' Text25 is sent as the part description, matching the deletekst slot
                ' CreatePartsDataLine fills from part.PartDescription.
                _deletekst.Value = Me.Text25
                Dim _salgskanal As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                _salgskanal.Direction = ParameterDirection.InputOutput
                _salgskanal.Value = Me.SalesChannel
                Dim _momskode As New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
                _momskode.Direction = ParameterDirection.InputOutput
                ' Sends the raw MvaCode text rather than the Mva enum. A line never loaded sends
                ' MvaCode's initial single blank, while a loaded line sends back the trimmed code
                ' it was read with.
                _momskode.Value = Me.MvaCode
                Dim _enhetsbetegnelse As New iDB2Parameter("enhetsbetegnelse", iDB2DbType.iDB2Char)
                _enhetsbetegnelse.Direction = ParameterDirection.InputOutput
                _enhetsbetegnelse.Value = Me.Unit
                Dim _lagernr As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
                _lagernr.Direction = ParameterDirection.InputOutput
                _lagernr.Value = Me.Storenr
                Dim _tilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                _tilbud.Direction = ParameterDirection.InputOutput
                _tilbud.Value = offerPar
                Dim _behkode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                _behkode.Direction = ParameterDirection.InputOutput
                ' Sends "21" where CreatePartsDataLine sends "22"; the other seventeen slots are
                ' laid out the same way in both.
                _behkode.Value = "21"
                Dim _returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                _returkode.Direction = ParameterDirection.InputOutput
                _returkode.Value = "00"

                With cmd.Parameters
                    .Add(_verkstedordrenr)
                    .Add(_datalinjenr)
                    .Add(_sekvensnr)
                    .Add(_linjetype)
                    .Add(_kunpaafaktura)
                    .Add(_skaffekode)
                    .Add(_delenummer)
                    .Add(_antall)
                    .Add(_rabatt)
                    .Add(_pris)
                    .Add(_deletekst)
                    .Add(_salgskanal)
                    .Add(_momskode)
                    .Add(_enhetsbetegnelse)
                    .Add(_lagernr)
                    .Add(_tilbud)
                    .Add(_behkode)
                    .Add(_returkode)
                End With

                cmd.ExecuteNonQuery()
                ' Only the return code is read after the call; no other value the procedure
                ' returns is read back into this object.
                _returnvalue = _returkode.Value.ToString.Trim
            End With
        End Using
        ' The return code slot starts as "00", so if the procedure leaves it unchanged, the caller
        ' gets "00".
        Return _returnvalue
    End Function

End Class
End Namespace
