' Wraps calls to stored procedures in the ixneRa library on an IBM i server that move, copy,
' reorder and read workshop order lines, and defines the data holders, status classes and
' return-code enums used alongside them. Each method that talks to the database builds an
' iDB2Command on the caller's Server.Connection, fills a fixed list of InputOutput parameters in
' the exact order the procedure expects, runs ExecuteNonQuery and, where needed, reads values back
' from the same parameter objects. Moving and copying a line between orders share one procedure
' and differ in the flag they send, the parameter count and whether a return code is read back.
' The nested classes hold plain strings, with a small padding rule for some clock-style fields.
' The enums number their members from zero in declaration order, so the two-digit code in each
' name is not the member's value.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace WorkShop
Partial Public Class WorkshopOrder

    ''' <summary>
    ''' Branches on the type of the source line; for a part line it takes the line's Dataline, the
    ''' same WorkshopOrderlineData shape that GetOrderLine fills, and starts a ServicePartRequest
    ''' that carries over the source amount.
    ''' </summary>
    Public Shared Sub ExportImportOrderLine(ByVal fromOrdernr As String, _
                                            ByVal toOrdernr As String, _
                                            ByVal insertAfterLine As String, _
                                            ByVal sourceLineStart As String, _
                                            ByVal targetLineStart As String, _
                                            ByVal sourceItem As WorkshopOrderLinesItem, _
                                            ByVal server As Iseries.Server, _
                                            Optional ByVal offerPar As String = "")

        ' Behaviour is picked by sourceItem.LineType alone; a type other than these three matches
        ' no Case, and the method then returns without doing anything.
        Select Case sourceItem.LineType
            Case LineType.PartLine
                Dim lineData As WorkshopOrderlineData = sourceItem.Dataline
                Dim partRequest As New ServicePartRequest()
                partRequest.amount = lineData.amount
            Case LineType.PriceLine

            Case LineType.TextLine

        End Select

    End Sub

    ''' <summary>
    ''' Flytter 'fralinje' og sletter fra-linjen.
    ''' </summary>
    Public Shared Sub FlyttOrdrelineTilAnnenOrdre(ByVal fraordre As String, _
                                            ByVal fralinje As String, _
                                            ByVal tilordre As String, _
                                            ByVal tillinje As String, _
                                            ByVal tilsalgskanal As String, _
                                            ByVal tilmvakode As String, _
                                            ByVal linjetype As String, _
                                            ByVal server As Iseries.Server, _
                                            ByRef returkode As String)

        ' The command is disposed at End Using, but server.Connection is used as given and is
        ' neither opened nor closed here, so the caller must pass a server whose connection is
        ' already open and must close it itself.
        Using myCmd As iDB2Command = New iDB2Command()
            ' The nine ? markers are bound by position, so the Add calls below must keep this
            ' exact order: from-order, from-line, to-order, to-line, target sales channel, target
            ' tax code, line type, action flag and return slot.
            myCmd.CommandText = "call ixneRa.dtp278R(?,?,?,?,?,?,?,?,?)"
            myCmd.Connection = server.Connection

            ' Every parameter is declared InputOutput as iDB2Char, even those that only carry
            ' input, so the procedure is free to write back into any slot.
            Dim frao = New iDB2Parameter("fraordre", iDB2DbType.iDB2Char)
            frao.Direction = ParameterDirection.InputOutput
            frao.Value = fraordre

            Dim fral = New iDB2Parameter("fralinje", iDB2DbType.iDB2Char)
            fral.Direction = ParameterDirection.InputOutput
            fral.Value = fralinje

            Dim tilo = New iDB2Parameter("tilordre", iDB2DbType.iDB2Char)
            tilo.Direction = ParameterDirection.InputOutput
            tilo.Value = tilordre

            Dim till = New iDB2Parameter("tillinje", iDB2DbType.iDB2Char)
            till.Direction = ParameterDirection.InputOutput
            till.Value = tillinje

            Dim tils = New iDB2Parameter("tillsalgskanal", iDB2DbType.iDB2Char)
            tils.Direction = ParameterDirection.InputOutput
            tils.Value = tilsalgskanal

            Dim tilm = New iDB2Parameter("tilmvakode", iDB2DbType.iDB2Char)
            tilm.Direction = ParameterDirection.InputOutput
            tilm.Value = tilmvakode

            Dim linjet = New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
            linjet.Direction = ParameterDirection.InputOutput
            linjet.Value = linjetype

            ' Sending "F" here and "K" in KopierOrdrelinjeTilAnnenOrdre is what tells dtp278R to
            ' move rather than copy; the copy call also leaves out the sales channel and tax code
            ' slots.
            Dim flytt = New iDB2Parameter("flyttkode", iDB2DbType.iDB2Char)
            flytt.Direction = ParameterDirection.InputOutput
            flytt.Value = "F"

            ' The return slot is seeded with "06" before the call; because it is InputOutput,
            ' whatever the procedure writes replaces it, and if the procedure leaves it untouched
            ' the caller receives "06" back.
            Dim ret = New iDB2Parameter("retur", iDB2DbType.iDB2Char)
            ret.Direction = ParameterDirection.InputOutput
            ret.Value = "06"

            ' Added in the same order as the markers; the names given to each iDB2Parameter do not
            ' decide which slot it fills.
            With myCmd.Parameters
                .Add(frao)
                .Add(fral)
                .Add(tilo)
                .Add(till)
                .Add(tils)
                .Add(tilm)
                .Add(linjet)
                .Add(flytt)
                .Add(ret)
            End With

            ' If the driver throws here, the assignment below is skipped and the caller's
            ' returkode keeps whatever value it held before the call.
            myCmd.ExecuteNonQuery()

            ' Trimmed so that padding on the fixed-length char value does not reach comparisons
            ' made by the caller.
            returkode = ret.Value.ToString().Trim()

        End Using

    End Sub


    ''' <summary>
    ''' Copierer en ordrelinje fra én ordre til en annen.
    ''' </summary>
    Public Shared Sub KopierOrdrelinjeTilAnnenOrdre(ByVal fraordre As String, _
                                            ByVal fralinje As String, _
                                            ByVal tilordre As String, _
                                            ByVal tillinje As String, _
                                            ByVal linjetype As String, _
                                            ByVal server As Iseries.Server)

        ' Same pattern as the move: the command is disposed here, while the connection belongs to
        ' the caller and is expected to be open.
        Using myCmd As iDB2Command = New iDB2Command()
            ' Seven positional markers for the seven Adds below; compared with the move call,
            ' sales channel and tax code are absent, so the slot after tillinje is linjetype here.
            myCmd.CommandText = "call ixneRa.dtp278R(?,?,?,?,?,?,?)"
            myCmd.Connection = server.Connection

            Dim frao = New iDB2Parameter("fraordre", iDB2DbType.iDB2Char)
            frao.Direction = ParameterDirection.InputOutput
            frao.Value = fraordre

            Dim fral = New iDB2Parameter("fralinje", iDB2DbType.iDB2Char)
            fral.Direction = ParameterDirection.InputOutput
            fral.Value = fralinje

            Dim tilo = New iDB2Parameter("tilordre", iDB2DbType.iDB2Char)
            tilo.Direction = ParameterDirection.InputOutput
            tilo.Value = tilordre

            Dim till = New iDB2Parameter("tillinje", iDB2DbType.iDB2Char)
            till.Direction = ParameterDirection.InputOutput
            till.Value = tillinje

            Dim linjet = New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
            linjet.Direction = ParameterDirection.InputOutput
            linjet.Value = linjetype

            Dim flytt = New iDB2Parameter("flyttkode", iDB2DbType.iDB2Char)
            flytt.Direction = ParameterDirection.InputOutput
            ' "K" selects the copy path of dtp278R; per the summaries, the source line is copied,
            ' whereas the move with "F" deletes the from-line.
            flytt.Value = "K"

            Dim ret = New iDB2Parameter("retur", iDB2DbType.iDB2Char)
            ret.Direction = ParameterDirection.InputOutput
            ' Seeded like the move's return slot, but whatever the procedure leaves here is not
            ' passed back, since this method has no ByRef output.
            ret.Value = "06"

            ' Order must match the seven markers: from-order, from-line, to-order, to-line, line
            ' type, flag and return slot.
            With myCmd.Parameters
                .Add(frao)
                .Add(fral)
                .Add(tilo)
                .Add(till)
                .Add(linjet)
                .Add(flytt)
                .Add(ret)
            End With

            ' Success or failure reaches the caller only as the presence or absence of an
            ' exception from the driver.
            myCmd.ExecuteNonQuery()

        End Using

    End Sub

    ''' <summary>
    ''' Reorders lines within one order through dtp222cl, passing a source line, a target line and
    ''' the line to insert after; the field list below gives the procedure's char lengths.
    ''' </summary>
    Public Shared Sub MoveOrderLine(ByVal ordernr As String, _
                                        ByVal sourceLineStart As String, _
                                        ByVal targetLineStart As String, _
                                        ByVal insertAfterLine As String, _
                                        ByVal server As Iseries.Server, _
                                        Optional ByVal offerPar As String = "")

        ' * ordrenr                  CHAR 10       
        ' * fralinje                 CHAR 10       
        ' * tillinje                 CHAR 10       
        ' * etterline                CHAR 10       
        ' * tilbud                   CHAR 10 (A=Tilbud, ellers blank)   
        ' * returskode               CHAR  2       

        Using myCmd As iDB2Command = New iDB2Command()

            ' The six markers match the field list in its order: order, fralinje, tillinje,
            ' etterline, tilbud and return code.
            With myCmd
                .CommandText = "call ixneRa.dtp222cl(?,?,?,?,?,?)"
                .Connection = server.Connection
            End With

            ' Each value is sent as iDB2Char; the field list gives CHAR 10 for the order and the
            ' three line fields, and the arguments are passed as the caller supplied them, without
            ' padding.
            Dim ordernrParam As New iDB2Parameter("ordernr", iDB2DbType.iDB2Char)
            ordernrParam.Direction = ParameterDirection.InputOutput
            ordernrParam.Value = ordernr

            Dim fromLineParam As New iDB2Parameter("fralinje", iDB2DbType.iDB2Char)
            fromLineParam.Direction = ParameterDirection.InputOutput
            fromLineParam.Value = sourceLineStart

            Dim targetlineParam As New iDB2Parameter("tillinje", iDB2DbType.iDB2Char)
            targetlineParam.Direction = ParameterDirection.InputOutput
            targetlineParam.Value = targetLineStart

            Dim insertAfterlineParam As New iDB2Parameter("etterline", iDB2DbType.iDB2Char)
            insertAfterlineParam.Direction = ParameterDirection.InputOutput
            insertAfterlineParam.Value = insertAfterLine

            Dim offerParameter As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
            offerParameter.Direction = ParameterDirection.InputOutput
            ' offerPar defaults to an empty string; per the field list, "A" is the one marked
            ' value and anything else counts as blank, so the default selects the non-"A" case.
            offerParameter.Value = offerPar

            Dim returnParameter As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
            returnParameter.Direction = ParameterDirection.InputOutput
            ' Seeded with "02"; no parameter is read back after ExecuteNonQuery, so this slot does
            ' not reach the caller.
            returnParameter.Value = "02"

            ' Positional binding: these Adds must stay in the same order as the field list comment
            ' and the markers.
            myCmd.Parameters.Add(ordernrParam)
            myCmd.Parameters.Add(fromLineParam)
            myCmd.Parameters.Add(targetlineParam)
            myCmd.Parameters.Add(insertAfterlineParam)
            myCmd.Parameters.Add(offerParameter)
            myCmd.Parameters.Add(returnParameter)

            myCmd.ExecuteNonQuery()

        End Using

    End Sub


    ''' <summary>
    ''' Runs dtp228cl for one order with the warehouse number fixed at zero; what the procedure does
    ''' with the order is decided on the server from the order number and the offer flag.
    ''' </summary>
    Public Shared Sub AddSuplements(ByVal ordernr As String, _
                                    ByVal server As Iseries.Server, _
                                    Optional ByVal offerPar As String = "")

        '* ordrenr                  CHAR 10       
        '* lagernr                  DEC  4 0 lagerett=j        
        '* tilbud                   CHAR 10       
        '* returskode               CHAR 2 RETURN KODE 

        Using myCmd As iDB2Command = New iDB2Command()

            ' Taken from the caller's server as in the other methods and not opened here.
            myCmd.Connection = server.Connection

            myCmd.CommandText = "call ixneRa.dtp228cl(?,?,?,?)"

            Dim ordernrpar = New iDB2Parameter("ordernr", iDB2DbType.iDB2Char)
            ordernrpar.Direction = ParameterDirection.InputOutput
            ordernrpar.Value = ordernr

            ' Declared as a decimal with Precision 4 and Scale 0 to match the DEC 4 0 field in the
            ' list above.
            Dim lagernrpar = New iDB2Parameter("lagernr", iDB2DbType.iDB2Decimal)
            lagernrpar.Direction = ParameterDirection.InputOutput
            lagernrpar.Precision = 4
            lagernrpar.Scale = 0
            ' 0D is a Decimal literal, so the driver is handed a decimal zero that fits the
            ' declared precision rather than an integer.
            lagernrpar.Value = 0D

            Dim tilbudpar = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
            tilbudpar.Direction = ParameterDirection.InputOutput
            tilbudpar.Value = offerPar

            Dim returnkode = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            returnkode.Direction = ParameterDirection.InputOutput
            ' Seeded with "02" and not read back after the call, so the caller gets no return code
            ' from this method.
            returnkode.Value = "02"

            ' Added in the order of the field list: ordrenr, lagernr, tilbud, returskode.
            With myCmd.Parameters
                .Add(ordernrpar)
                .Add(lagernrpar)
                .Add(tilbudpar)
                .Add(returnkode)
            End With

            myCmd.ExecuteNonQuery()

        End Using


    End Sub

    ''' <summary>
    ''' Reads one order line through dtp217CL and copies the returned fields into a new
    ''' WorkshopOrderlineData. Only the order number, data line number and offer flag are real
    ''' inputs; every other slot is sent empty, filled by the procedure and read back after the
    ''' call.
    ''' </summary>
    Public Shared Function GetOrderLine(ByVal ordernr As String, _
                                        ByVal datalinenr As String, _
                                        ByVal server As Iseries.Server, _
                                        Optional ByVal offerPar As String = "") _
                                                              As WorkshopOrderlineData

        ' Created before the Using so it can be returned after the command is disposed; if
        ' ExecuteNonQuery throws, the exception propagates and nothing is returned.
        Dim itemData As New WorkshopOrderlineData()

        Using myCmd As iDB2Command = New iDB2Command()

            ' Each ? is bound by position to the 24 Adds below, so adding, removing or reordering
            ' a parameter must be done in both places and must match the procedure's own parameter
            ' list.
            myCmd.CommandText = "call ixneRa.dtp217CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            myCmd.Connection = server.Connection

            ' Parameters are declared here and given values in a separate block further down; the
            ' Add order, not the declaration order, decides which slot each one fills.
            Dim ordernrParam As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            ordernrParam.Direction = ParameterDirection.InputOutput

            Dim datalineParam As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
            datalineParam.Direction = ParameterDirection.InputOutput

            Dim sekvensnrparm = New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
            sekvensnrparm.Direction = ParameterDirection.InputOutput

            Dim linjetypeparm As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
            linjetypeparm.Direction = ParameterDirection.InputOutput

            Dim displayOptionParm As New iDB2Parameter("kunpaafaktura", iDB2DbType.iDB2Char)
            displayOptionParm.Direction = ParameterDirection.InputOutput

            Dim text67Parm As New iDB2Parameter("text67", iDB2DbType.iDB2Char)
            text67Parm.Direction = ParameterDirection.InputOutput

            Dim replaceTxtParm As New iDB2Parameter("erstattTxt", iDB2DbType.iDB2Char)
            replaceTxtParm.Direction = ParameterDirection.InputOutput

            Dim partorderCodeParm As New iDB2Parameter("skaffekode", iDB2DbType.iDB2Char)
            partorderCodeParm.Direction = ParameterDirection.InputOutput

            Dim partnrParm As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
            partnrParm.Direction = ParameterDirection.InputOutput

            Dim partPriParm As New iDB2Parameter("deleprioritet", iDB2DbType.iDB2Char)
            partPriParm.Direction = ParameterDirection.InputOutput

            Dim amountParm As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
            amountParm.Direction = ParameterDirection.InputOutput

            Dim discountParm As New iDB2Parameter("rabatt", iDB2DbType.iDB2Char)
            discountParm.Direction = ParameterDirection.InputOutput

            Dim priceParm As New iDB2Parameter("pris", iDB2DbType.iDB2Char)
            priceParm.Direction = ParameterDirection.InputOutput

            Dim text25Parm As New iDB2Parameter("text25", iDB2DbType.iDB2Char)
            text25Parm.Direction = ParameterDirection.InputOutput

            Dim saleschannelParm As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
            saleschannelParm.Direction = ParameterDirection.InputOutput

            Dim taxCodeParm As New iDB2Parameter("mvakode", iDB2DbType.iDB2Char)
            taxCodeParm.Direction = ParameterDirection.InputOutput

            Dim unitParm As New iDB2Parameter("enhet", iDB2DbType.iDB2Char)
            unitParm.Direction = ParameterDirection.InputOutput

            Dim WarehouseParm As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
            WarehouseParm.Direction = ParameterDirection.InputOutput

            Dim textParm As New iDB2Parameter("text40", iDB2DbType.iDB2Char)
            textParm.Direction = ParameterDirection.InputOutput

            Dim opCodeParm As New iDB2Parameter("opkode", iDB2DbType.iDB2Char)
            opCodeParm.Direction = ParameterDirection.InputOutput

            Dim opNumberParm As New iDB2Parameter("opnr", iDB2DbType.iDB2Char)
            opNumberParm.Direction = ParameterDirection.InputOutput

            '* tilbud = "A" hvis det skal hentes fra tilbudstabellene (X-tabeller)
            Dim offerParameter As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
            offerParameter.Direction = ParameterDirection.InputOutput

            Dim bshCodeParam As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
            bshCodeParam.Direction = ParameterDirection.InputOutput

            Dim retkodeparam As New iDB2Parameter("retkode", iDB2DbType.iDB2Char)
            retkodeparam.Direction = ParameterDirection.InputOutput

            ' Only ordernr, datalinenr and offerPar come from the caller; the other slots start as
            ' empty strings so each one has a defined value before the procedure overwrites it.
            ordernrParam.Value = ordernr
            datalineParam.Value = datalinenr
            sekvensnrparm.Value = ""
            linjetypeparm.Value = ""
            displayOptionParm.Value = ""
            text67Parm.Value = ""
            replaceTxtParm.Value = ""
            partorderCodeParm.Value = ""
            partnrParm.Value = ""
            partPriParm.Value = ""
            amountParm.Value = ""
            discountParm.Value = ""
            priceParm.Value = ""
            text25Parm.Value = ""
            saleschannelParm.Value = ""
            taxCodeParm.Value = ""
            unitParm.Value = ""
            WarehouseParm.Value = ""
            textParm.Value = ""
            opCodeParm.Value = ""
            opNumberParm.Value = ""
            offerParameter.Value = offerPar
            ' behkode and retkode are sent with the fixed values "01" and "00"; neither is read
            ' back after the call.
            bshCodeParam.Value = "01"
            retkodeparam.Value = "00"

            ' This order is the contract with dtp217CL; for example, antall must stay the eleventh
            ' parameter and tilbud the twenty-second.
            With myCmd.Parameters
                .Add(ordernrParam)
                .Add(datalineParam)
                .Add(sekvensnrparm)
                .Add(linjetypeparm)
                .Add(displayOptionParm)
                .Add(text67Parm)
                .Add(replaceTxtParm)
                .Add(partorderCodeParm)
                .Add(partnrParm)
                .Add(partPriParm)
                .Add(amountParm)
                .Add(discountParm)
                .Add(priceParm)
                .Add(text25Parm)
                .Add(saleschannelParm)
                .Add(taxCodeParm)
                .Add(unitParm)
                .Add(WarehouseParm)
                .Add(textParm)
                .Add(opCodeParm)
                .Add(opNumberParm)
                .Add(offerParameter)
                .Add(bshCodeParam)
                .Add(retkodeparam)
            End With


            myCmd.ExecuteNonQuery()

            ' Values are read from the same parameter objects after the call, since InputOutput
            ' slots carry what the procedure wrote; CStr converts each Value, and unlike returkode
            ' in FlyttOrdrelineTilAnnenOrdre the text is not trimmed, so any padding stays in the
            ' fields.
            itemData.sequencenr = CStr(sekvensnrparm.Value)
            itemData.linetype = CStr(linjetypeparm.Value)
            itemData.displayOption = CStr(displayOptionParm.Value)
            itemData.text67 = CStr(text67Parm.Value)
            itemData.replaceTxt = CStr(replaceTxtParm.Value)
            itemData.partorderCode = CStr(partorderCodeParm.Value)
            itemData.partnr = CStr(partnrParm.Value)
            itemData.partpri = CStr(partPriParm.Value)
            itemData.amount = CStr(amountParm.Value)
            itemData.discount = CStr(discountParm.Value)
            itemData.price = CStr(priceParm.Value)
            itemData.text25 = CStr(text25Parm.Value)
            itemData.saleschannel = CStr(saleschannelParm.Value)
            itemData.taxCode = CStr(taxCodeParm.Value)
            itemData.unit = CStr(unitParm.Value)
            ' The lagernr slot lands in storenr, and the text40 field comes from the slot bound as
            ' textParm; sekvensnr, linjetype and kunpaafaktura fill sequencenr, linetype and
            ' displayOption.
            itemData.storenr = CStr(WarehouseParm.Value)
            itemData.text40 = CStr(textParm.Value)
            itemData.opcode = CStr(opCodeParm.Value)
            itemData.opnr = CStr(opNumberParm.Value)

        End Using

        ' Only the fields assigned above are set by this method; the order number and data line
        ' number passed in are not copied into itemData here.
        Return itemData

    End Function

    ''' <summary>
    ''' Holds one row of an order search as plain strings; the fields from fakturanr onward start as
    ''' empty strings, while the earlier public fields start as Nothing until set.
    ''' </summary>
    Public Class OrderSearchItem
        Public ordernr As String
        Public regnr As String
        Public inndato As String
        Public status As String
        Public kundenr As String
        Public delestatus As String
        Public anmstatus As String
        Public anmstatusUser As String
        Public ankstatus As String
        Public ordredato As String
        Public merke As String
        Public modkode As String
        Public modbet As String
        Public aarsmod As String
        Public navn As String
        Public fakturanr As String = ""
        Public leiebilregnr As String = ""
        Public ordresum As String = ""
        Public BetalerKundernr As String = ""
        Public Fakturatype As String = ""
        Public Selgernr As String = ""
        Public Selgernavn As String = ""
        Public BetalerNavn As String = ""
        Public Salgskanal As String = ""
        Public EpostBetaler As String = ""
        Private _innkl As String
        Private _BookingTid As DateTime

        ''' <summary>
        ''' Normalises the value on assignment: "0" becomes "0000" and a three-character value gets
        ''' a leading zero, so "730" is stored as "0730". Other lengths pass through unchanged, so
        ''' "5" stays "5" and "1230" stays "1230".
        ''' </summary>
        Public Property innkl() As String
            Get
                Return _innkl
            End Get
            Set(value As String)
                _innkl = value
                If _innkl = "0" Then
                    _innkl = "0000"
                End If
                ' Runs after the "0" check, so "0" is already four characters here and is not
                ' padded again; the value must not be Nothing, since its Length is read.
                If _innkl.Length = 3 Then
                    _innkl = "0" & _innkl
                End If
            End Set
        End Property

        ''' <summary>
        ''' An unset BookingTid reads as DateTime.MinValue, the default of the private field.
        ''' </summary>
        Public Property BookingTid() As DateTime
            Get
                Return _BookingTid
            End Get
            Set(value As DateTime)
                _BookingTid = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Ordrestatus
    ''' </summary>
    Public Class OrdreStatusListe
        ''' <summary>
        ''' Each backing field starts as Nothing; only Innkl and Utkl change a value on assignment,
        ''' and the other properties store exactly what they are given.
        ''' </summary>
        Private _ordrenr As String
        Private _regnr As String
        Private _inndato As String
        Private _innkl As String
        Private _status As String
        Private _kundenr As String
        Private _delestatus As String
        Private _anmstatus As String
        Private _anmbruker As String
        Private _ankomstatus As String
        Private _fakttype As String
        Private _kundenavn As String
        Private _utdato As String
        Private _utkl As String


        ''' <summary>
        ''' Empty constructor; all fields stay Nothing until their properties are set.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Property Kundenavn() As String
            Get
                Return _kundenavn
            End Get
            Set(value As String)
                _kundenavn = value
            End Set
        End Property

        Public Property Ordrenr() As String
            Get
                Return _ordrenr
            End Get
            Set(value As String)
                _ordrenr = value
            End Set
        End Property

        Public Property Regnr() As String
            Get
                Return _regnr
            End Get
            Set(value As String)
                _regnr = value
            End Set
        End Property

        Public Property Inndato() As String
            Get
                Return _inndato
            End Get
            Set(value As String)
                _inndato = value
            End Set
        End Property

        ''' <summary>
        ''' Same padding rule as OrderSearchItem.innkl: "0" becomes "0000", "915" becomes "0915",
        ''' and two-character values such as "45" are kept as they are.
        ''' </summary>
        Public Property Innkl() As String
            Get
                Return _innkl
            End Get
            Set(value As String)
                _innkl = value
                If _innkl = "0" Then
                    _innkl = "0000"
                End If
                If _innkl.Length = 3 Then
                    _innkl = "0" & _innkl
                End If
            End Set
        End Property

        Public Property Status() As String
            Get
                Return _status
            End Get
            Set(value As String)
                _status = value
            End Set
        End Property

        Public Property Kundenr() As String
            Get
                Return _kundenr
            End Get
            Set(value As String)
                _kundenr = value
            End Set
        End Property

        Public Property Delestatus() As String
            Get
                Return _delestatus
            End Get
            Set(value As String)
                _delestatus = value
            End Set
        End Property

        Public Property Anmstatus() As String
            Get
                Return _anmstatus
            End Get
            Set(ByVal value As String)
                _anmstatus = value
            End Set
        End Property

        Public Property Ankomstatus() As String
            Get
                Return _ankomstatus
            End Get
            Set(value As String)
                _ankomstatus = value
            End Set
        End Property

        Public Property Fakturatype() As String
            Get
                Return _fakttype
            End Get
            Set(value As String)
                _fakttype = value
            End Set
        End Property

        Public Property AnmBruker() As String
            Get
                Return _anmbruker
            End Get
            Set(value As String)
                _anmbruker = value
            End Set
        End Property

        Public Property Utdato() As String
            Get
                Return _utdato
            End Get
            Set(value As String)
                _utdato = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the same rule as Innkl, so a stored "0" reads back as "0000" and "800" as "0800";
        ''' Nothing must not be assigned here either, since the Length check reads it.
        ''' </summary>
        Public Property Utkl() As String
            Get
                Return _utkl
            End Get
            Set(value As String)
                _utkl = value
                If _utkl = "0" Then
                    _utkl = "0000"
                End If
                If _utkl.Length = 3 Then
                    _utkl = "0" & _utkl
                End If
            End Set
        End Property

    End Class

    Public Class PKKStatus
        Private _checked As Boolean
        Private _nextPkk As String
        Private _iperiode As Boolean

        ''' <summary>
        ''' IPeriode is set to False explicitly; Checked starts False as the Boolean default and
        ''' NextPkk starts as Nothing.
        ''' </summary>
        Public Sub New()
            _iperiode = False
        End Sub

        Public Property Checked() As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                _checked = value
            End Set
        End Property

        Public Property NextPkk() As String
            Get
                Return _nextPkk
            End Get
            Set(value As String)
                _nextPkk = value
            End Set
        End Property

        Public Property IPeriode() As Boolean
            Get
                Return _iperiode
            End Get
            Set(value As Boolean)
                _iperiode = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Pairs a code with its text as two public strings that start as Nothing.
    ''' </summary>
    Public Class OpCode
        Public code As String
        Public text As String
    End Class

    ''' <summary>
    ''' Holds the identifiers and result of a lock request as strings that start empty;
    ''' Dispose(Boolean) marks the object disposed and sets each of its public string fields to
    ''' Nothing.
    ''' </summary>
    Public Class OrderLock
        Implements IDisposable

        Public ordernr As String = ""
        Public userid As String = ""
        Public screenid As String = ""
        Public returnmessage As String = ""
        Public returncode As String = ""
        Private disposedValue As Boolean = False

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                End If
            End If
            ' These assignments sit outside the disposedValue check, so they run again on every
            ' Dispose call; after disposal, reading ordernr or returncode gives Nothing rather
            ' than an empty string.
            disposedValue = True
            ordernr = Nothing
            userid = Nothing
            screenid = Nothing
            returnmessage = Nothing
            returncode = Nothing
        End Sub

        ''' <summary>
        ''' Calls the Boolean overload with True and then GC.SuppressFinalize, the usual IDisposable
        ''' pattern, so a Using block around an OrderLock clears its fields on exit.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Holds order totals and sums as strings, so any arithmetic needs parsing first; every field
    ''' starts as Nothing.
    ''' </summary>
    Public Class Sumlinjeinfo
        Public Ordrenr As String
        Public Nettobelop As String
        Public MVAbelop As String
        Public Totalbelop As String
        Public MVAgrunnlag As String
        Public Oresavrunding As String
        Public FaktiskMVAgrunnlag As String
        Public Sumarbeid As String
        Public Sumdeler As String
        Public Nettobelop_B_deler As String
        Public MVAgrunnlag_B_deler As String
        Public Totalbelop_B_deler As String
        Public Tilbud As String
    End Class


    ''' <summary>
    ''' Beskriver linje i ordre med tidsverdier.
    ''' </summary>
    Public Class Tidlinje

        ''' <summary>
        ''' All time, rate and date values in this class are kept as strings, and no setter parses
        ''' or checks them.
        ''' </summary>
        Private _ordrenr As String
        Private _datalinjeNummer As String

        ' blank = kunde-/ordrelinje 
        ' 7 = Info-linje, 
        ' 8 = Enhets- og delekode linje
        Private _linjetype As String
        Private _sum_effektiv_tid As String
        Private _sum_fakturert_tid As String
        Private _mekanikernr As String
        Private _mekanikertekst As String
        ''' <summary>
        ''' Backs Timer_Effektiv_Tid; the field and property names are spelled differently, so
        ''' search for both when changing this value.
        ''' </summary>
        Private _timer_effektid_tid As String
        Private _timer_fakturert_tid As String
        Private _timepris As String
        Private _dato As String
        Private _sekvensNummer As String

        Public Property Ordrenr() As String
            Get
                Return _ordrenr
            End Get
            Set(value As String)
                _ordrenr = value
            End Set
        End Property

        Public Property DatalinjeNummer() As String
            Get
                Return _datalinjeNummer
            End Get
            Set(value As String)
                _datalinjeNummer = value
            End Set
        End Property

        Public Property Linjetype() As String
            Get
                Return _linjetype
            End Get
            Set(value As String)
                _linjetype = value
            End Set
        End Property

        Public Property Sum_Effektiv_Tid() As String
            Get
                Return _sum_effektiv_tid
            End Get
            Set(value As String)
                _sum_effektiv_tid = value
            End Set
        End Property

        Public Property Sum_Fakturert_Tid() As String
            Get
                Return _sum_fakturert_tid
            End Get
            Set(value As String)
                _sum_fakturert_tid = value
            End Set
        End Property

        Public Property MekanikerNr() As String
            Get
                Return _mekanikernr
            End Get
            Set(value As String)
                _mekanikernr = value
            End Set
        End Property

        Public Property MekanikerTekst() As String
            Get
                Return _mekanikertekst
            End Get
            Set(value As String)
                _mekanikertekst = value
            End Set
        End Property

        Public Property Timer_Effektiv_Tid() As String
            Get
                Return _timer_effektid_tid
            End Get
            Set(value As String)
                _timer_effektid_tid = value
            End Set
        End Property

        Public Property Timer_Fakturert_Tid() As String
            Get
                Return _timer_fakturert_tid
            End Get
            Set(value As String)
                _timer_fakturert_tid = value
            End Set
        End Property

        Public Property Timepris() As String
            Get
                Return _timepris
            End Get
            Set(value As String)
                _timepris = value
            End Set
        End Property

        Public Property Dato() As String
            Get
                Return _dato
            End Get
            Set(value As String)
                _dato = value
            End Set
        End Property

        Public Property SekvensNummer() As String
            Get
                Return _sekvensNummer
            End Get
            Set(value As String)
                _sekvensNummer = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Summering av arbeid og timeverdier på en ordre.
    ''' </summary>
    Public Class TidlinjeSum

        ''' <summary>
        ''' Carries the same order number and two sum fields as Tidlinje, without the per-line and
        ''' mechanic fields.
        ''' </summary>
        Private _ordrenr As String
        Private _sum_effektiv_tid As String
        Private _sum_fakturert_tid As String

        Public Property Ordrenr() As String
            Get
                Return _ordrenr
            End Get
            Set(value As String)
                _ordrenr = value
            End Set
        End Property

        Public Property Sum_Effektiv_Tid() As String
            Get
                Return _sum_effektiv_tid
            End Get
            Set(value As String)
                _sum_effektiv_tid = value
            End Set
        End Property

        Public Property Sum_Fakturert_Tid() As String
            Get
                Return _sum_fakturert_tid
            End Get
            Set(value As String)
                _sum_fakturert_tid = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Print = 0 is also the value of an unassigned variable of this enum type.
    ''' </summary>
    Public Enum DeleOrderOption
        Print = 0
        NoPrint = 1
    End Enum

    ''' <summary>
    ''' Member values run 0 to 7 in declaration order while the names carry the two-digit codes, so
    ''' a code read as "32" maps to EditNotAllowed_32, whose value is 1; casting the number 32 would
    ''' give no named member.
    ''' </summary>
    Public Enum ExecuteOrderReturnCode
        Success_00 = 0
        EditNotAllowed_32 = 1
        OrderNotFound_51 = 2
        NotAllowed_53 = 3
        ParameterError_61 = 4
        WarningBPartsExists_62 = 5
        CannotExecute_63 = 6
        UnkownError_99 = 7
    End Enum

    ''' <summary>
    ''' Values run 0 to 20 in declaration order: "83" maps to AlternatePartNr_83 with value 18 and
    ''' "99" to UnknownError_99 with value 20, while a code such as "55" has no member at all.
    ''' </summary>
    Public Enum PartReturnCode
        Success_00 = 0
        NotFound_51 = 1
        AllreadyExists_52 = 2
        NotAllowed_53 = 3
        InvalidLinetype_54 = 4
        Deleted_56 = 5
        DisplayOptionError_61 = 6
        PartorderCodeError_62 = 7
        PartnumberError_63 = 8
        AmuntError_64 = 9
        TaxcodeError_65 = 10
        PriceError_66 = 11
        TextError_67 = 12
        SaleschannelError_68 = 13
        SuggestedRest_69 = 14
        RestNotertPaaDenneOrdre_71 = 15
        PartNotInStockWarning_81 = 16
        PartReservedOnOrder_82 = 17
        AlternatePartNr_83 = 18
        EnvironementTax_84 = 19
        UnknownError_99 = 20
    End Enum

    ''' <summary>
    ''' The three FeilLinjeType members differ only in their code suffix and have values 9, 10 and
    ''' 11; as an example, "66" maps to PriceError_66 with value 14.
    ''' </summary>
    Public Enum PriceReturnCode
        Success_00 = 0
        NyLinjeIkkeTillattForBruker_31 = 1
        EndringIkkeTillattForBruker_32 = 2
        SlettingIkkeTillattForBruker_33 = 3
        NotFound_51 = 4
        AllreadyExists_52 = 5
        NotAllowed_53 = 6
        InvalidLineType_54 = 7
        Deleted_56 = 8
        FeilLinjeType_57 = 9
        FeilLinjeType_58 = 10
        FeilLinjeType_59 = 11
        DisplayOptionError_61 = 12
        TaxCodeError_65 = 13
        PriceError_66 = 14
        TextError_67 = 15
        SaleschannelError_68 = 16
        OpCodeError_69 = 17
        OpNrError_70 = 18
        UnknownError_99 = 19
    End Enum

    '''<summary>
    ''' Returkoder for tidlinja
    ''' 00 = Ingen feil
    ''' 51 = Ikke funnet
    ''' 52 = Finnes
    ''' 53 = Ikke tillatt
    ''' 54 = Ugyldig linjetype
    ''' 56 = Slettet
    ''' 61 = Feil i mekanikernr
    ''' 62 = Feil i dato  
    ''' 99 = Generell feil
    ''' </summary>
    Public Enum TidlinjeReturkode
        ''' <summary>
        ''' Member values are 0 to 8 in declaration order, so "62" maps to Feil_i_dato_62 with value
        ''' 7, not 62.
        ''' </summary>
        Ingen_feil_00 = 0
        Ikke_funnet_51 = 1
        Finnes_52 = 2
        Ikke_tillatt_53 = 3
        Ugyldig_linjetype_54 = 4
        Slettet_56 = 5
        Feil_i_mekanikernr_61 = 6
        Feil_i_dato_62 = 7
        Generell_feil_99 = 8
    End Enum

End Class
End Namespace
