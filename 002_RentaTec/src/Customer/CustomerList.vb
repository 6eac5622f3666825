' Three List(Of Customer) classes each run a customer search against the IBM i database as soon as
' they are constructed, and fill themselves with the matching rows. CustomerList3 and
' CustomerList2 build a parameterized SELECT on the RESK table in the configured read library.
' CustomerList passes its search values to a stored procedure instead. Every row becomes a
' Customer with a one-line card text, its id and the server's user, password and address copied
' onto it. When no separate zip column is read, the combined postal text is split into zip code
' and city by each class's private GetZip and GetCity.
Imports IBM.Data.DB2.iSeries

Namespace Customer

    ''' <summary>
    ''' Searches by name, street address and postal place, where each is optional. An address or
    ''' place on its own narrows the search, and together with a name they are joined with AND.
    ''' </summary>
    Public Class CustomerList3
        Inherits List(Of Customer)

        ''' <summary>
        ''' The query runs inside the constructor, so the list is complete when New returns. sp is
        ''' matched exactly against RKTPFR and defaults to "D".
        ''' </summary>
        Public Sub New(ByVal kundenavn As String, ByVal adresse As String, ByVal postnrogsted As String, ByVal server As RentaTec.Iseries.Server, Optional sp As String = "D")
            Call DoSearch(kundenavn, adresse, postnrogsted, server, sp)
        End Sub

        ''' <summary>
        ''' Executes the database query and populates the list with the retrieved customer records.
        ''' </summary>
        Private Sub DoSearch(ByVal kundenavn As String, ByVal adresse As String, ByVal postnrogsted As String, ByVal server As RentaTec.Iseries.Server, ByVal sp As String)
            ' When the configured version number is 1850 or higher, the zip code is read from its
            ' own column RPNRFR. Otherwise it is parsed out of the combined RPADFR text.
            Dim showZipcode As Boolean = False
            If CInt(SystemSettings.i5_wg_version) >= 1850 Then
                showZipcode = True
            End If
            ' Each space-separated word becomes its own LIKE term. Two spaces in a row give an
            ' empty word, whose pattern "%%" matches any name.
            Dim termList() As String = kundenavn.Split(" ")
            Using cmd As New iDB2Command()
                Dim zipSql As String = ""
                If showZipcode Then
                    zipSql = ", RPNRFR"
                End If
                ' The text ends with "where", so every later branch appends its condition straight
                ' after it. The table name is the library, a dot, then the quoted prefix plus
                ' ".RESK".
                cmd.CommandText = "select RKTOFR, RNVNFR, RRRSFR, RADRFR, RAD2FR, RPADFR" & zipSql & " from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".RESK"" where"
                If Not kundenavn.Trim = "" Then
                    ' The name either matches RALFFR as an uppercase prefix, or passes the
                    ' per-word test built in the loop below.
                    cmd.CommandText = cmd.CommandText & " ((RALFFR LIKE @navn) or  ("
                    cmd.Parameters.AddWithValue("@navn", kundenavn.ToUpper & "%")
                    ' Example: "ola hansen" gives @term0 = "%OLA%" and @term1 = "%HANSEN%". The
                    ' clause becomes UPPER(RNVNFR) LIKE @term0 AND UPPER(RNVNFR) LIKE @term1 or
                    ' cast(RKTOFR ...) LIKE @kundenr. Because SQL AND binds tighter than OR,
                    ' either all words appear in the name or the customer number starts with the
                    ' input.
                    For i = 0 To termList.Length - 1
                        cmd.Parameters.AddWithValue("@term" & i, "%" & termList(i).ToUpper & "%")
                        If i = termList.Length - 1 Then
                            'last loop
                            cmd.CommandText = cmd.CommandText & " UPPER(RNVNFR) LIKE @term" & i & " or cast(RKTOFR as Char ( 6 ))  LIKE @kundenr"
                            ' The customer-number prefix uses the untrimmed, original-case input,
                            ' compared against RKTOFR cast to six characters.
                            cmd.Parameters.AddWithValue("@kundenr", kundenavn & "%")
                        Else
                            cmd.CommandText = cmd.CommandText & " UPPER(RNVNFR) LIKE @term" & i & " AND"
                        End If
                    Next
                    cmd.CommandText = cmd.CommandText & "))"
                    ' The parentheses opened here are always closed below. With address and place
                    ' the result is "and (addr and place)", with address only "and (addr)", and
                    ' with place only "and ( place)".
                    If Not adresse.Trim = "" Then
                        cmd.CommandText = cmd.CommandText & " and (UPPER(RADRFR) LIKE @adresse"
                        cmd.Parameters.AddWithValue("@adresse", "%" & adresse.ToUpper.Trim & "%")
                    ElseIf Not postnrogsted.Trim = "" Then
                        cmd.CommandText = cmd.CommandText & " and ("
                    End If
                    If Not postnrogsted.Trim = "" Then
                        If Not adresse.Trim = "" Then
                            cmd.CommandText = cmd.CommandText & " and"
                        End If
                        cmd.CommandText = cmd.CommandText & " UPPER(RPADFR) LIKE @sted)"
                        cmd.Parameters.AddWithValue("@sted", "%" & postnrogsted.ToUpper.Trim & "%")
                    ElseIf Not adresse.Trim = "" Then
                        cmd.CommandText = cmd.CommandText & ")"
                    End If
                ElseIf Not adresse.Trim = "" Then
                    'If search contains no name then search for address only
                    cmd.CommandText = cmd.CommandText & " UPPER(RADRFR) LIKE @adresse"
                    cmd.Parameters.AddWithValue("@adresse", "%" & adresse.ToUpper.Trim & "%")
                    ' With no name, the address and place conditions follow "where" directly,
                    ' without extra parentheses.
                    If Not postnrogsted.Trim = "" Then
                        cmd.CommandText = cmd.CommandText & " and UPPER(RPADFR) LIKE @sted"
                        cmd.Parameters.AddWithValue("@sted", "%" & postnrogsted.ToUpper.Trim & "%")
                    End If
                ElseIf Not postnrogsted.Trim = "" Then
                    ' Place-only search, using the same contains-match on RPADFR.
                    cmd.CommandText = cmd.CommandText & " UPPER(RPADFR) LIKE @sted"
                    cmd.Parameters.AddWithValue("@sted", "%" & postnrogsted.ToUpper.Trim & "%")
                End If

                ' Appended in every case. It restricts to the requested RKTPFR value, excludes
                ' rows whose RKODFR is 'U', and sorts by name.
                cmd.CommandText = cmd.CommandText & " AND RKTPFR=@sp AND RKODFR <> 'U'  order by RNVNFR ASC"
                cmd.Parameters.AddWithValue("@sp", sp)
                cmd.Connection = server.Connection
                Try
                    ' Any exception during execution or reading lands in the empty Catch. Rows
                    ' already added stay in the list.
                    Dim rdr As iDB2DataReader = cmd.ExecuteReader
                    While rdr.Read
                        Dim c As New Customer
                        Dim kundenr As String = rdr("RKTOFR").ToString.Trim
                        c.Name = rdr("RNVNFR").ToString.Trim
                        c.Address1 = rdr("RADRFR").ToString.Trim
                        c.Address2 = rdr("RAD2FR").ToString.Trim

                        If showZipcode Then
                            c.ZipCode = rdr("RPNRFR").ToString.Trim
                            c.City = rdr("RPADFR").ToString.Trim
                        Else
                            ' The older layout keeps zip and city together in RPADFR, so both are
                            ' parsed from the same string.
                            c.ZipCode = GetZip(rdr("RPADFR").ToString.Trim)
                            c.City = GetCity(rdr("RPADFR").ToString.Trim)
                        End If
                        c.ReservertReklame = rdr("RRRSFR").ToString.Trim

                        ' The card reads "Name, number, address zip city", for example "Ola
                        ' Hansen, 1234, Storgata 1 0150 Town".
                        c.CustCard = c.Name & ", " & kundenr & ", " & c.Address1 & " " & c.ZipCode & " " & c.City
                        c.SetId(kundenr)
                        c.PartialRendered = True
                        c.PartialRenderedUsr = server.Userid
                        ' The server's credentials and address are copied onto each customer,
                        ' along with the PartialRendered flag.
                        c.PartialRenderedPsw = server.Password
                        c.PartialRenderedServ = server.Serveraddress
                        Me.Add(c)
                    End While
                    ' The reader is closed explicitly because it is not inside its own Using
                    ' block.
                    rdr.Close()
                    rdr = Nothing
                Catch ex As Exception
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' Returns the first space-separated word when IsNumeric accepts it, otherwise "". For
        ''' example, "0150 Town" gives "0150", while "Town" and "" give "".
        ''' </summary>
        Private Function GetZip(ByVal adrStr As String) As String
            Dim tmp As String = adrStr.Trim
            Dim aStr() As String = tmp.Split(" ")
            If IsNumeric(aStr(0)) Then
                Return aStr(0)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Returns the city only when the text is exactly a number and one word. "0150 Town" gives
        ''' "Town", but "0150 New Town" gives "", and a text that does not start with a number
        ''' returns its first word.
        ''' </summary>
        Private Function GetCity(ByVal adrStr As String) As String
            Dim tmp As String = adrStr.Trim
            Dim aStr() As String = tmp.Split(" ")
            If IsNumeric(aStr(0)) Then
                If aStr.Length = 2 Then
                    Return aStr(1)
                Else
                    Return ""
                End If
            Else
                Return aStr(0)
            End If
        End Function
    End Class


    ''' <summary>
    ''' Single-field search. One input string is tried as a name prefix, a phone prefix, all its
    ''' words inside the name, or a customer-number prefix.
    ''' </summary>
    Public Class CustomerList2
        Inherits List(Of Customer)

        ''' <summary>
        ''' The search runs in the constructor. sp defaults to "D" and is matched against RKTPFR.
        ''' </summary>
        Public Sub New(ByVal kundenavn As String, ByVal server As RentaTec.Iseries.Server, Optional sp As String = "D", Optional visLev As Boolean = False)
            Call DoSearch(kundenavn, server, sp, visLev)
        End Sub

        ''' <summary>
        ''' Executes the database query and populates the list with the retrieved customer records.
        ''' </summary>
        Private Sub DoSearch(ByVal searchstring As String, ByVal server As RentaTec.Iseries.Server, ByVal sp As String, ByVal visLev As Boolean)
            Dim showZipcode As Boolean = False
            If CInt(SystemSettings.i5_wg_version) >= 1850 Then
                showZipcode = True
            End If
            ' Splitting works as in CustomerList3. Each word must occur somewhere in the
            ' uppercased name.
            Dim termList() As String = searchstring.Split(" ")
            Using cmd As New iDB2Command()
                Dim zipSql As String = ""
                If showZipcode Then
                    zipSql = ", RPNRFR"
                End If
                cmd.CommandText = "select RKTOFR, RNVNFR, RRRSFR, RTL3FR, RADRFR, RAD2FR, RPADFR" & zipSql & " from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".RESK"""
                ' The search string is matched as an uppercase prefix against RALFFR and,
                ' unchanged, as a prefix against RTL3FR.
                cmd.CommandText = cmd.CommandText & " where ((RALFFR LIKE @navn) or  ( "
                cmd.Parameters.AddWithValue("@navn", searchstring.ToUpper & "%")
                cmd.CommandText = cmd.CommandText & " RTL3FR LIKE @tlf) or  ( "
                cmd.Parameters.AddWithValue("@tlf", searchstring & "%")
                ' For example, "ola h" adds @term0 = "%OLA%" and @term1 = "%H%", joined with AND.
                ' The last term is followed by the OR'd customer-number prefix.
                For i = 0 To termList.Length - 1
                    cmd.Parameters.AddWithValue("@term" & i, "%" & termList(i).ToUpper & "%")
                    If i = termList.Length - 1 Then
                        'last loop
                        cmd.CommandText = cmd.CommandText & " UPPER(RNVNFR) LIKE @term" & i & " or cast(RKTOFR as Char ( 6 ))  LIKE @kundenr"
                        cmd.Parameters.AddWithValue("@kundenr", searchstring & "%")
                    Else
                        cmd.CommandText = cmd.CommandText & " UPPER(RNVNFR) LIKE @term" & i & " AND"
                    End If
                Next
                ' Closes both open parentheses, then restricts by RKTPFR and RKODFR and sorts by
                ' name, as in CustomerList3.
                cmd.CommandText = cmd.CommandText & ")) and RKTPFR=@sp AND RKODFR <> 'U' order by RNVNFR ASC"
                cmd.Parameters.AddWithValue("@sp", sp)

                cmd.Connection = server.Connection
                Try
                    Dim rdr As iDB2DataReader = cmd.ExecuteReader
                    While rdr.Read
                        Dim c As New Customer
                        Dim kundenr As String = rdr("RKTOFR").ToString.Trim
                        c.Name = rdr("RNVNFR").ToString.Trim
                        c.Address1 = rdr("RADRFR").ToString.Trim
                        c.Address2 = rdr("RAD2FR").ToString.Trim

                        If showZipcode Then
                            c.ZipCode = rdr("RPNRFR").ToString.Trim
                            c.City = rdr("RPADFR").ToString.Trim
                        Else
                            c.ZipCode = GetZip(rdr("RPADFR").ToString.Trim)
                            c.City = GetCity(rdr("RPADFR").ToString.Trim)
                        End If
                        ' Left-pads short zip codes with zeros to four digits, so "150" becomes
                        ' "0150" and "7" becomes "0007". An empty zip and longer values are left
                        ' as they are.
                        If c.ZipCode.Length = 3 Then
                            c.ZipCode = "0" & c.ZipCode
                        ElseIf c.ZipCode.Length = 2 Then
                            c.ZipCode = "00" & c.ZipCode
                        ElseIf c.ZipCode.Length = 1 Then
                            c.ZipCode = "000" & c.ZipCode
                        End If
                        c.ReservertReklame = rdr("RRRSFR").ToString.Trim

                        c.CustCard = c.Name & ", " & kundenr & ", " & c.Address1 & " " & c.ZipCode & " " & c.City
                        c.SetId(kundenr)
                        c.PartialRendered = True
                        c.PartialRenderedUsr = server.Userid
                        c.PartialRenderedPsw = server.Password
                        c.PartialRenderedServ = server.Serveraddress
                        Me.Add(c)
                    End While
                    rdr.Close()
                    rdr = Nothing
                Catch ex As Exception
                    ' Unlike the other two classes, a failure is shown to the user in a message
                    ' box. Rows read before the failure stay in the list.
                    MsgBox(ex.ToString)
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' Same rule as CustomerList3.GetZip: the first word if numeric, else "".
        ''' </summary>
        Private Function GetZip(ByVal adrStr As String) As String
            Dim tmp As String = adrStr.Trim
            Dim aStr() As String = tmp.Split(" ")
            If IsNumeric(aStr(0)) Then
                Return aStr(0)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Unlike the other classes, every word after a numeric zip is joined with single spaces.
        ''' "0150 New Town" gives "New Town", "0150" alone gives "", and non-numeric text gives its
        ''' first word.
        ''' </summary>
        Private Function GetCity(ByVal adrStr As String) As String
            Dim tmp As String = adrStr.Trim
            Dim aStr() As String = tmp.Split(" ")
            If IsNumeric(aStr(0)) Then
                If aStr.Length > 1 Then
                    Dim rtnStr As String = ""
                    For i = 1 To aStr.Length - 1
                        If rtnStr = "" Then
                            rtnStr = aStr(i)
                        Else
                            rtnStr = rtnStr & " " & aStr(i)
                        End If
                    Next
                    Return rtnStr
                Else
                    Return ""
                End If
            Else
                Return aStr(0)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Searches through a stored procedure that takes five parameters in a fixed order. Each
    ''' overload fills more of them, and unused ones are passed as "". Optionally, a second copy of
    ''' each result is added with a different card text.
    ''' </summary>
    Public Class CustomerList
        Inherits List(Of Customer)

        ''' <summary>
        ''' Name-only search. Address, second address and postal values are sent empty, and
        ''' custClass defaults to "D".
        ''' </summary>
        Public Sub New(ByVal searchName As String, ByVal server As RentaTec.Iseries.Server, Optional ByVal custClass As String = "D", Optional extendList As Boolean = False)
            ' Apostrophes and double quotes are removed from every search value before it is
            ' passed on.
            searchName = searchName.Replace("'", "")
            searchName = searchName.Replace("""", "")
            Dim params() As IBM.Data.DB2.iSeries.iDB2Parameter
            ' The order P1 to P5 must match the procedure's five parameter markers, because
            ' DoSearch adds them in array order.
            Dim P1 As New iDB2Parameter("navn", iDB2DbType.iDB2Char)
            P1.Direction = ParameterDirection.InputOutput
            P1.Value = searchName
            Dim P2 As New iDB2Parameter("adr", iDB2DbType.iDB2Char)
            P2.Direction = ParameterDirection.InputOutput
            P2.Value = ""
            Dim P3 As New iDB2Parameter("adr2", iDB2DbType.iDB2Char)
            P3.Direction = ParameterDirection.InputOutput
            P3.Value = ""
            Dim P4 As New iDB2Parameter("post", iDB2DbType.iDB2Char)
            P4.Direction = ParameterDirection.InputOutput
            P4.Value = ""
            Dim P5 As New iDB2Parameter("kundepar", iDB2DbType.iDB2Char)
            P5.Direction = ParameterDirection.InputOutput
            P5.Value = custClass

            params = New iDB2Parameter() {P1, P2, P3, P4, P5}
            DoSearch(params, server)

            ' ExtendAutosearchList must run after DoSearch, since it duplicates whatever the
            ' search put into the list.
            If extendList Then
                ExtendAutosearchList(server)
            End If
        End Sub


        ''' <summary>
        ''' Same as the name-only overload, but the address is also passed to the procedure.
        ''' </summary>
        Public Sub New(ByVal searchName As String, ByVal searchAddress As String, ByVal server As RentaTec.Iseries.Server, Optional ByVal custClass As String = "D", Optional extendList As Boolean = False)
            searchName = searchName.Replace("'", "")
            searchName = searchName.Replace("""", "")
            searchAddress = searchAddress.Replace("'", "")
            searchAddress = searchAddress.Replace("""", "")
            Dim params() As IBM.Data.DB2.iSeries.iDB2Parameter
            Dim P1 As New iDB2Parameter("navn", iDB2DbType.iDB2Char)
            P1.Direction = ParameterDirection.InputOutput
            P1.Value = searchName
            Dim P2 As New iDB2Parameter("adr", iDB2DbType.iDB2Char)
            P2.Direction = ParameterDirection.InputOutput
            P2.Value = searchAddress
            Dim P3 As New iDB2Parameter("adr2", iDB2DbType.iDB2Char)
            P3.Direction = ParameterDirection.InputOutput
            P3.Value = ""
            Dim P4 As New iDB2Parameter("post", iDB2DbType.iDB2Char)
            P4.Direction = ParameterDirection.InputOutput
            P4.Value = ""
            Dim P5 As New iDB2Parameter("kundepar", iDB2DbType.iDB2Char)
            P5.Direction = ParameterDirection.InputOutput
            P5.Value = custClass

            params = New iDB2Parameter() {P1, P2, P3, P4, P5}
            DoSearch(params, server)

            If extendList Then
                ExtendAutosearchList(server)
            End If
        End Sub


        ''' <summary>
        ''' Adds a second address value. The postal parameter is still sent empty.
        ''' </summary>
        Public Sub New(ByVal searchName As String, ByVal searchAddress As String, ByVal searchAddress2 As String, ByVal server As RentaTec.Iseries.Server, Optional ByVal custClass As String = "D", Optional extendList As Boolean = False)
            searchName = searchName.Replace("'", "")
            searchName = searchName.Replace("""", "")
            searchAddress = searchAddress.Replace("'", "")
            searchAddress = searchAddress.Replace("""", "")
            searchAddress2 = searchAddress2.Replace("'", "")
            searchAddress2 = searchAddress2.Replace("""", "")
            Dim params() As IBM.Data.DB2.iSeries.iDB2Parameter
            Dim P1 As New iDB2Parameter("navn", iDB2DbType.iDB2Char)
            P1.Direction = ParameterDirection.InputOutput
            P1.Value = searchName
            Dim P2 As New iDB2Parameter("adr", iDB2DbType.iDB2Char)
            P2.Direction = ParameterDirection.InputOutput
            P2.Value = searchAddress
            Dim P3 As New iDB2Parameter("adr2", iDB2DbType.iDB2Char)
            P3.Direction = ParameterDirection.InputOutput
            P3.Value = searchAddress2
            Dim P4 As New iDB2Parameter("post", iDB2DbType.iDB2Char)
            P4.Direction = ParameterDirection.InputOutput
            P4.Value = ""
            Dim P5 As New iDB2Parameter("kundepar", iDB2DbType.iDB2Char)
            P5.Direction = ParameterDirection.InputOutput
            P5.Value = custClass

            params = New iDB2Parameter() {P1, P2, P3, P4, P5}
            DoSearch(params, server)

            If extendList Then
                ExtendAutosearchList(server)
            End If
        End Sub

        ''' <summary>
        ''' Fills all four search parameters plus the customer class.
        ''' </summary>
        Public Sub New(ByVal searchName As String, ByVal searchAddress As String, ByVal searchAddress2 As String, ByVal searchZipcode As String, ByVal server As RentaTec.Iseries.Server, Optional ByVal custClass As String = "D", Optional extendList As Boolean = False)
            searchName = searchName.Replace("'", "")
            searchName = searchName.Replace("""", "")
            searchAddress = searchAddress.Replace("'", "")
            searchAddress = searchAddress.Replace("""", "")
            searchAddress2 = searchAddress2.Replace("'", "")
            searchAddress2 = searchAddress2.Replace("""", "")
            searchZipcode = searchZipcode.Replace("'", "")
            searchZipcode = searchZipcode.Replace("""", "")
            Dim params() As IBM.Data.DB2.iSeries.iDB2Parameter
            Dim P1 As New iDB2Parameter("navn", iDB2DbType.iDB2Char)
            P1.Direction = ParameterDirection.InputOutput
            P1.Value = searchName
            Dim P2 As New iDB2Parameter("adr", iDB2DbType.iDB2Char)
            P2.Direction = ParameterDirection.InputOutput
            P2.Value = searchAddress
            Dim P3 As New iDB2Parameter("adr2", iDB2DbType.iDB2Char)
            P3.Direction = ParameterDirection.InputOutput
            P3.Value = searchAddress2
            Dim P4 As New iDB2Parameter("post", iDB2DbType.iDB2Char)
            P4.Direction = ParameterDirection.InputOutput
            P4.Value = searchZipcode
            Dim P5 As New iDB2Parameter("kundepar", iDB2DbType.iDB2Char)
            P5.Direction = ParameterDirection.InputOutput
            P5.Value = custClass

            params = New iDB2Parameter() {P1, P2, P3, P4, P5}
            DoSearch(params, server)

            If extendList Then
                ExtendAutosearchList(server)
            End If
        End Sub

        ''' <summary>
        ''' Executes the Stored procedure and populates the list with the retrieved customer records.
        ''' </summary>
        Private Sub DoSearch(ByVal params() As IBM.Data.DB2.iSeries.iDB2Parameter, ByVal server As RentaTec.Iseries.Server)
            Try
                ' Clears the list first, so any earlier entries are dropped before the new results
                ' are added.
                Clear()
                Using cmd As New iDB2Command
                    cmd.Connection = server.Connection

                    ' The five ? markers are bound in the order the parameters are added from the
                    ' params array.
                    cmd.CommandText = "call ixneRa.dtp0041R(?,?,?,?,?)"
                    For Each P In params
                        cmd.Parameters.Add(P)
                    Next

                    Dim rdr As iDB2DataReader = cmd.ExecuteReader
                    While rdr.Read
                        Dim c As New Customer
                        ' Result columns are read by position: 0 name, 1 and 2 address lines, 3
                        ' combined postal text, 4 customer number, and 6 search term. Column 5 is
                        ' not read.
                        Dim kundenr As String = rdr(4).ToString.Trim
                        c.Name = rdr(0).ToString.Trim
                        c.Address1 = rdr(1).ToString.Trim
                        c.Address2 = rdr(2).ToString.Trim
                        ' Both values are parsed from the same untrimmed column. GetZip and
                        ' GetCity trim it themselves.
                        c.ZipCode = GetZip(rdr(3).ToString)
                        c.City = GetCity(rdr(3).ToString)
                        ' SearchTerm is set only here. The copies made in ExtendAutosearchList do
                        ' not carry it over.
                        c.SearchTerm = rdr(6).ToString.Trim
                        c.CustCard = c.Name & ", " & kundenr & ", " & c.Address1 & " " & c.ZipCode & " " & c.City
                        c.SetId(kundenr)
                        c.PartialRendered = True
                        c.PartialRenderedUsr = server.Userid
                        c.PartialRenderedPsw = server.Password
                        c.PartialRenderedServ = server.Serveraddress
                        Me.Add(c)
                    End While
                    rdr.Close()
                    rdr = Nothing
                End Using
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Appends one copy of every current customer. The copies keep name, address, zip, city and
        ''' id, but their card text comes from the original's CustCardSearchterm. Five results
        ''' therefore become ten entries.
        ''' </summary>
        Sub ExtendAutosearchList(ByVal server As RentaTec.Iseries.Server)
            ' The copies are collected in a separate list because adding to a List while a For
            ' Each is enumerating it throws InvalidOperationException.
            Dim l As New List(Of Customer)
            For Each thisCustomer As Customer In Me
                Dim c As New Customer
                c.Name = thisCustomer.Name
                c.Address1 = thisCustomer.Address1
                c.Address2 = thisCustomer.Address2
                c.ZipCode = thisCustomer.ZipCode
                c.City = thisCustomer.City
                c.SetId(thisCustomer.ID)
                c.PartialRendered = True
                c.PartialRenderedUsr = server.Userid
                c.PartialRenderedPsw = server.Password
                c.PartialRenderedServ = server.Serveraddress
                ' This is the only field that differs in meaning from the original entry: the copy
                ' shows CustCardSearchterm as its card.
                c.CustCard = thisCustomer.CustCardSearchterm
                l.Add(c)
            Next


            ' Added only after enumeration has finished, so the copies are not themselves copied.
            Me.AddRange(l)
        End Sub

        ''' <summary>
        ''' Returns the leading word when IsNumeric accepts it, otherwise "". This handles the
        ''' combined postal column 3.
        ''' </summary>
        Private Function GetZip(ByVal adrStr As String) As String
            Dim tmp As String = adrStr.Trim
            Dim aStr() As String = tmp.Split(" ")
            If IsNumeric(aStr(0)) Then
                Return aStr(0)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Like CustomerList3.GetCity, it returns a city only for exactly "number word". Multi-word
        ''' city names after a zip yield "".
        ''' </summary>
        Private Function GetCity(ByVal adrStr As String) As String
            Dim tmp As String = adrStr.Trim
            Dim aStr() As String = tmp.Split(" ")
            If IsNumeric(aStr(0)) Then
                If aStr.Length = 2 Then
                    Return aStr(1)
                Else
                    Return ""
                End If
            Else
                Return aStr(0)
            End If
        End Function
    End Class


End Namespace
