' Lookup data for car settings lives here. getLordevanBrand turns a brand code into a text through
' a stored procedure. Five list classes (wheel drive, transmission, car code, car type and class
' code) fill themselves with fixed entries in their constructors, so a new instance is ready to
' bind. HentGirKoder puts three fixed transmissions first and then appends the BKOD rows of type
' 'G'. Both database methods use server.Connection as given and never open or close it.
Namespace CarSettings

    ''' <summary>
    ''' Brukes for å gjøre intern/ekstern Brandkode-konvertering
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AutoSysExtender


        ''' <summary>
        ''' The three parameters are char InputOutput values, and the procedure writes into them. k
        ''' goes in as the first one. The other two start empty. Only the value the procedure leaves
        ''' in the second parameter is returned. Errors from the call propagate, and Using disposes
        ''' the command.
        ''' </summary>
        Public Function getLordevanBrand(ByVal k As String, ByVal server As RentaTec.Iseries.Server) As String
            Dim result As String = ""
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                ' The three ? markers are positional, so they bind in the order the parameters are
                ' added below: kode, merktekst, merkekode.
                cmd.CommandText = "call ixneRa.dtp206r(?,?,?)"


                Dim kode As IBM.Data.DB2.iSeries.iDB2Parameter
                kode = New IBM.Data.DB2.iSeries.iDB2Parameter("kode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                kode.Direction = ParameterDirection.InputOutput
                kode.Value = k


                Dim merktekst As IBM.Data.DB2.iSeries.iDB2Parameter
                merktekst = New IBM.Data.DB2.iSeries.iDB2Parameter("merktekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                merktekst.Direction = ParameterDirection.InputOutput
                merktekst.Value = ""


                Dim merkekode As IBM.Data.DB2.iSeries.iDB2Parameter
                merkekode = New IBM.Data.DB2.iSeries.iDB2Parameter("merkekode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                merkekode.Direction = ParameterDirection.InputOutput
                merkekode.Value = ""

                ' This Add order must match the procedure's parameter order, because the markers
                ' carry no names.
                With cmd
                    .Parameters.Add(kode)
                    .Parameters.Add(merktekst)
                    .Parameters.Add(merkekode)
                End With

                cmd.ExecuteNonQuery()

                ' The returned text comes from the second parameter. Whatever the procedure writes
                ' into kode or merkekode is not read.
                result = merktekst.Value
            End Using

            Return result
        End Function
    End Class

    ''' <summary>
    ''' The constructor adds four fixed entries. The first is a blank placeholder with Id 0 and a
    ''' single-space AppCode, which suits a "no choice" row at the top of a list.
    ''' </summary>
    Public Class WheelDriveList
        Inherits List(Of WheelDrive)


        Public Sub New()

            With Me
                .Add(New WheelDrive(" ", 0, " "))
                .Add(New WheelDrive("Forhjulsdrift", 1, "FO"))
                .Add(New WheelDrive("Bakhjulsdrift", 2, "BA"))
                .Add(New WheelDrive("4hjulsdrift", 2, "A"))
            End With
        End Sub
    End Class

    ''' <summary>
    ''' WheelDrive pairs display text with a numeric Id and a short AppCode. With the empty
    ''' constructor, the strings stay Nothing and Id stays 0.
    ''' </summary>
    Public Class WheelDrive
        Private _description As String
        Private _id As Integer
        Private _appcode As String

        Sub New()

        End Sub
        Public Sub New(ByVal wdDesc As String, ByVal wdId As Integer, ByVal wdAppcode As String)
            _description = wdDesc
            _id = wdId
            _appcode = wdAppcode
        End Sub

        Public Property Description() As String
            Get
                Return Me._description
            End Get
            Set(ByVal value As String)
                Me._description = value
            End Set
        End Property

        Public Property Id() As Integer
            Get
                Return Me._id
            End Get
            Set(ByVal value As Integer)
                Me._id = value
            End Set
        End Property

        Public Property AppCode() As String
            Get
                Return Me._appcode
            End Get
            Set(ByVal value As String)
                Me._appcode = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The fixed Ids here are 0, 1 and 3. HentGirKoder numbers its fixed Automat entry 2, so Ids
    ''' from the two sources do not line up.
    ''' </summary>
    Public Class TransmissionList
        Inherits List(Of Transmission)

        Public Sub New()

            With Me
                .Add(New Transmission(" ", 0, " "))
                .Add(New Transmission("Manuell", 1, "MANUELL"))
                .Add(New Transmission("Automat", 3, "AUT"))
            End With
        End Sub
    End Class

    Public Class GirKoder

        ''' <summary>
        ''' Henter girkoder fra BKOD (Girkoder)
        ''' </summary>
        ''' <param name="server"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HentGirKoder(ByVal server As Iseries.Server) As List(Of Transmission)
            ' The list starts with three fixed entries with Ids 0 to 2. Database rows are appended
            ' after them.
            Dim result As New List(Of Transmission)
            ' The literal appends .BKOD and then one double-quote character. The name only works
            ' as a quoted identifier if LibPath supplies the opening quote.
            Dim bkodLib = SystemSettings.LibPath & ".BKOD"""


            Dim trm As New Transmission
            ' The first entry is the unknown transmission, with an empty AppCode.
            trm.Description = "UKJENT"
            trm.AppCode = ""
            trm.Id = 0
            result.Add(trm)
            Dim man As New Transmission
            man.Description = "Manuell"
            man.AppCode = "MANUELL"
            man.Id = 1
            result.Add(man)
            Dim aut As New Transmission
            aut.Description = "Automat"
            aut.AppCode = "AUT"
            aut.Id = 2
            result.Add(aut)

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                ' The Kode and Tekst aliases let the loop read columns by name instead of by
                ' position.
                cmd.CommandText = "select XKEYFB Kode, XTXTFB Tekst from " + bkodLib + " where XTYPFB='G'"
                cmd.Connection = server.Connection


                Dim rdr As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
                ' Ids continue after the fixed entries. With two BKOD rows, they get Ids 3 and 4,
                ' and the list holds 5 items.
                Dim id As Integer = 3
                While rdr.Read
                    Dim trmKode As New Transmission
                    trmKode.Id = id

                    ' Char columns come back space-padded, so both values are trimmed.
                    trmKode.Description = rdr.Item("Tekst").ToString.Trim
                    trmKode.AppCode = rdr.Item("Kode").ToString.Trim

                    result.Add(trmKode)
                    id = id + 1
                End While
                rdr.Close()
                rdr = Nothing
            End Using
            Return result
        End Function


    End Class
    ''' <summary>
    ''' Transmission has the same shape as WheelDrive: description, numeric Id and AppCode. The
    ''' empty constructor leaves the strings Nothing.
    ''' </summary>
    Public Class Transmission

        Private _description As String
        Private _id As Integer
        Private _appcode As String

        Sub New()

        End Sub
        Public Sub New(ByVal desc As String, ByVal transid As Integer, ByVal transappcode As String)
            _description = desc
            _id = transid
            _appcode = transappcode
        End Sub

        Public Property Description() As String
            Get
                Return Me._description
            End Get
            Set(ByVal value As String)
                Me._description = value
            End Set
        End Property

        Public Property Id() As Integer
            Get
                Return Me._id
            End Get
            Set(ByVal value As Integer)
                Me._id = value
            End Set
        End Property

        Public Property AppCode() As String
            Get
                Return Me._appcode
            End Get
            Set(ByVal value As String)
                Me._appcode = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' CarCode is a plain description/code pair. The list below supplies its values.
    ''' </summary>
    Public Class CarCode
        Private _desc As String
        Private _code As String

        Public Sub New()

        End Sub
        Public Sub New(ByVal d As String, ByVal c As String)
            _desc = d
            _code = c
        End Sub

        Public Property Desc() As String
            Get
                Return Me._desc
            End Get
            Set(ByVal value As String)
                Me._desc = value
            End Set
        End Property

        Public Property Code() As String
            Get
                Return Me._code
            End Get
            Set(ByVal value As String)
                Me._code = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The constructor adds seven fixed entries with unique one-letter codes N, B, D, E, L, U and
    ''' V.
    ''' </summary>
    Public Class CarCodeList
        Inherits List(Of CarCode)

        Public Sub New()
            With Me
                .Add(New CarCode("Ny", "N"))
                .Add(New CarCode("Brukt", "B"))
                .Add(New CarCode("Demo", "D"))
                .Add(New CarCode("Eget eie", "E"))
                .Add(New CarCode("Leasing", "L"))
                .Add(New CarCode("Utleie", "U"))
                .Add(New CarCode("Vrak", "V"))
            End With

        End Sub

    End Class

    Public Class CarType
        Private _desc As String
        Private _code As String

        Public Sub New()

        End Sub
        Public Sub New(ByVal d As String, ByVal c As String)
            _desc = d
            _code = c
        End Sub

        Public Property Desc() As String
            Get
                Return Me._desc
            End Get
            Set(ByVal value As String)
                Me._desc = value
            End Set
        End Property

        Public Property Code() As String
            Get
                Return Me._code
            End Get
            Set(ByVal value As String)
                Me._code = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' The constructor adds eleven fixed entries. Each has a distinct one-letter code, and "Andre"
    ''' with code A is the catch-all.
    ''' </summary>
    Public Class CarTypeList
        Inherits List(Of CarType)

        Public Sub New()
            With Me
                .Add(New CarType("Buss", "B"))
                .Add(New CarType("Campingvogn", "C"))
                .Add(New CarType("Kombibil", "K"))
                .Add(New CarType("Lastebil", "L"))
                .Add(New CarType("Motorsykkel", "M"))
                .Add(New CarType("Personbil", "P"))
                .Add(New CarType("Truck", "R"))
                .Add(New CarType("Scooter", "S"))
                .Add(New CarType("Traktor", "T"))
                .Add(New CarType("Varebil", "V"))
                .Add(New CarType("Andre", "A"))
            End With

        End Sub

    End Class
    Public Class ClassCode
        Private _desc As String
        Private _code As String

        Public Sub New()

        End Sub
        Public Sub New(ByVal d As String, ByVal c As String)
            _desc = d
            _code = c
        End Sub

        ''' <summary>
        ''' CodeDesc joins the code and the description. For example, Code "08" and Desc
        ''' "Personbiler" give "08 - Personbiler". Nothing counts as empty under &amp;, so an unset
        ''' item yields " - ".
        ''' </summary>
        Public ReadOnly Property CodeDesc() As String
            Get
                Return Code & " - " & Desc
            End Get
        End Property
        Public Property Desc() As String
            Get
                Return Me._desc
            End Get
            Set(ByVal value As String)
                Me._desc = value
            End Set
        End Property

        Public Property Code() As String
            Get
                Return Me._code
            End Get
            Set(ByVal value As String)
                Me._code = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' The constructor adds nine fixed classes. The codes are two-digit strings so the leading
    ''' zeros survive, and "99" marks no classification.
    ''' </summary>
    Public Class ClassCodeList
        Inherits List(Of ClassCode)

        Public Sub New()
            With Me
                .Add(New ClassCode("Biler med totalvekt over 3.500 kg", "01"))
                .Add(New ClassCode("Biler registrert for 10 personer eller mer", "02"))
                .Add(New ClassCode("Taxi/ ambulanse/ leilighetsambulanse", "03"))
                .Add(New ClassCode("Varebil med totalvekt 3.500 kg eller mindre", "04"))
                .Add(New ClassCode("Kombinertbil med totalvekt 3.500 kg eller mindre", "05"))
                .Add(New ClassCode("Pick-up med totalvekt 3.500 kg eller mindre", "06"))
                .Add(New ClassCode("Totalvekt 3.500 kg eller mindre unntatt personbiler og taxi", "07"))
                .Add(New ClassCode("Personbiler", "08"))
                .Add(New ClassCode("Ingen klassifisering", "99"))
            End With

        End Sub

    End Class
End Namespace
