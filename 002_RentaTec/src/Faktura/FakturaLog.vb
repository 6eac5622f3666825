Imports IBM.Data.DB2.iSeries

Namespace Faktura
    ''' <summary>
    ''' Holds one invoice log entry and moves it to and from the IBM i program dap208r. Save and
    ''' Load use the same 22-slot parameter layout. They differ only in the values sent and in the
    ''' opening value of the last slot.
    ''' </summary>
    Public Class FakturaLog

        ''' <summary>
        ''' Avdeling is sent in the first slot, systemkode, by both calls. Load uses it as a lookup
        ''' value and then overwrites it with what the program returns in that slot.
        ''' </summary>
        Private _Avdeling As String
        ''' <summary>
        ''' Lagernr is sent in slot 2 by both calls, and Load overwrites it from that slot after the
        ''' call.
        ''' </summary>
        Private _Lagernr As String
        ''' <summary>
        ''' Fakturanr is sent in slot 3 by both calls, and Load overwrites it from that slot after
        ''' the call.
        ''' </summary>
        Private _Fakturanr As String
        ''' <summary>
        ''' Kundenr goes out in slot 4 only on Save. Load sends that slot empty and fills this field
        ''' from it.
        ''' </summary>
        Private _Kundenr As String
        ''' <summary>
        ''' Save never sends Dato, so setting it before Save has no effect on the call. Only Load
        ''' assigns it, from slot 6, fakturadato.
        ''' </summary>
        Private _Dato As String
        ''' <summary>
        ''' EpostAdresse is sent in slot 13 by Save. Load sends slot 13 empty and fills this field
        ''' from it.
        ''' </summary>
        Private _EpostAdresse As String
        ''' <summary>
        ''' Type is carried in slot 15, statuskode02, in both directions.
        ''' </summary>
        Private _Type As String

        ''' <summary>
        ''' The properties are plain get and set over the fields, with no checks or trimming. A
        ''' value set here reaches dap208r only when Save or Load reads it while building its
        ''' parameters.
        ''' </summary>
        Property Avdeling(
        ) As String
            Get
                Return _Avdeling
            End Get
            Set(ByVal Value As String)
                _Avdeling = Value
            End Set
        End Property

        Property Lagernr(
        ) As String
            Get
                Return _Lagernr
            End Get
            Set(ByVal Value As String)
                _Lagernr = Value
            End Set
        End Property

        Property Fakturanr(
        ) As String
            Get
                Return _Fakturanr
            End Get
            Set(ByVal Value As String)
                _Fakturanr = Value
            End Set
        End Property

        Property Kundenr(
        ) As String
            Get
                Return _Kundenr
            End Get
            Set(ByVal Value As String)
                _Kundenr = Value
            End Set
        End Property

        Property Dato(
        ) As String
            Get
                Return _Dato
            End Get
            Set(ByVal Value As String)
                _Dato = Value
            End Set
        End Property

        Property EpostAdresse(
        ) As String
            Get
                Return _EpostAdresse
            End Get
            Set(ByVal Value As String)
                _EpostAdresse = Value
            End Set
        End Property

        Property [Type](
        ) As String
            Get
                Return _Type
            End Get
            Set(ByVal Value As String)
                _Type = Value
            End Set
        End Property

        ''' <summary>
        ''' Writes this entry through dap208r. The values sent are Avdeling, Lagernr, Fakturanr,
        ''' Kundenr, EpostAdresse and Type, and every other slot goes out empty. Nothing is read
        ''' back after the call, so a failure is seen only as an exception from ExecuteNonQuery.
        ''' </summary>
        Public Sub Save( _
          ByVal server As Iseries.Server)

            ' Disposing the command does not close the connection, which belongs to the server
            ' object.
            Using command As New iDB2Command
                ' Inside the With block every leading dot refers to this command, so the
                ' parameters are added to this call only.
                With command
                    ' The connection is used as given: Save neither opens nor closes it, so the
                    ' caller must have it in a usable state before calling.
                    .Connection = server.Connection
                    ' The markers bind by position, not by parameter name. These 22 markers must
                    ' match the 22 Parameters.Add calls below and the parameter order of dap208r.
                    .CommandText = "Call ixnera.dap208r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"


                    ' Every slot is InputOutput so the program can write into any of them. Load
                    ' relies on this to read the record back from the same slots.
                    Dim systemkode As New IBM.Data.DB2.iSeries.iDB2Parameter("systemkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    systemkode.Direction = ParameterDirection.InputOutput
                    ' Avdeling travels in the slot named systemkode.
                    systemkode.Value = Avdeling

                    ' Slot 2. Lagernr is sent here and is also one of the lookup values in Load.
                    Dim lagernrParam As New IBM.Data.DB2.iSeries.iDB2Parameter("lagernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    lagernrParam.Direction = ParameterDirection.InputOutput
                    lagernrParam.Value = Lagernr

                    ' Slot 3. Fakturanr is sent here and is also one of the lookup values in Load.
                    Dim fakturanrParam As New IBM.Data.DB2.iSeries.iDB2Parameter("fakturanr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    fakturanrParam.Direction = ParameterDirection.InputOutput
                    fakturanrParam.Value = Fakturanr

                    ' Slot 4. Kundenr is sent only by Save. Load sends this slot empty.
                    Dim kundenrParam As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    kundenrParam.Direction = ParameterDirection.InputOutput
                    kundenrParam.Value = Kundenr

                    ' Slot 5 goes out empty from both calls. Load does not read it back, so a
                    ' customer name written here by the program is dropped.
                    Dim kundenavn As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    kundenavn.Direction = ParameterDirection.InputOutput
                    kundenavn.Value = ""

                    ' Slot 6 goes out empty even when Dato is set. Dato is only read from this
                    ' slot, in Load.
                    Dim fakturadato As New IBM.Data.DB2.iSeries.iDB2Parameter("fakturadato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    fakturadato.Direction = ParameterDirection.InputOutput
                    fakturadato.Value = ""

                    ' Slots 7 to 12, from opprettetdato through filnavn, go out empty from both
                    ' calls. Neither method reads them back afterwards.
                    Dim opprettetdato As New IBM.Data.DB2.iSeries.iDB2Parameter("opprettetdato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    opprettetdato.Direction = ParameterDirection.InputOutput
                    opprettetdato.Value = ""

                    Dim opprettetklokken As New IBM.Data.DB2.iSeries.iDB2Parameter("opprettetklokken", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    opprettetklokken.Direction = ParameterDirection.InputOutput
                    opprettetklokken.Value = ""

                    Dim kopi_dato As New IBM.Data.DB2.iSeries.iDB2Parameter("kopi_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    kopi_dato.Direction = ParameterDirection.InputOutput
                    kopi_dato.Value = ""


                    Dim kopi_klokken As New IBM.Data.DB2.iSeries.iDB2Parameter("kopi_klokken", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    kopi_klokken.Direction = ParameterDirection.InputOutput
                    kopi_klokken.Value = ""

                    Dim lagret_bane As New IBM.Data.DB2.iSeries.iDB2Parameter("lagret_bane", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    lagret_bane.Direction = ParameterDirection.InputOutput
                    lagret_bane.Value = ""

                    Dim filnavn As New IBM.Data.DB2.iSeries.iDB2Parameter("filnavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    filnavn.Direction = ParameterDirection.InputOutput
                    filnavn.Value = ""

                    ' Slot 13. This is the only slot in Save that carries EpostAdresse.
                    Dim epostadresseParam As New IBM.Data.DB2.iSeries.iDB2Parameter("epostadresse", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    epostadresseParam.Direction = ParameterDirection.InputOutput
                    epostadresseParam.Value = EpostAdresse

                    ' Slot 14 goes out empty from both calls and is not read back. Only slot 15 of
                    ' the six status code slots is used.
                    Dim statuskode01 As New IBM.Data.DB2.iSeries.iDB2Parameter("statuskode01", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    statuskode01.Direction = ParameterDirection.InputOutput
                    statuskode01.Value = ""

                    Dim statuskode02 As New IBM.Data.DB2.iSeries.iDB2Parameter("statuskode02", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    statuskode02.Direction = ParameterDirection.InputOutput
                    ' Type travels in the second status code slot, and Load reads it back from
                    ' that same slot.
                    statuskode02.Value = [Type]

                    ' Slots 16 to 19, statuskode03 through statuskode06, go out empty from both
                    ' calls and are never read back.
                    Dim statuskode03 As New IBM.Data.DB2.iSeries.iDB2Parameter("statuskode03", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    statuskode03.Direction = ParameterDirection.InputOutput
                    statuskode03.Value = ""


                    Dim statuskode04 As New IBM.Data.DB2.iSeries.iDB2Parameter("statuskode04", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    statuskode04.Direction = ParameterDirection.InputOutput
                    statuskode04.Value = ""

                    Dim statuskode05 As New IBM.Data.DB2.iSeries.iDB2Parameter("statuskode05", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    statuskode05.Direction = ParameterDirection.InputOutput
                    statuskode05.Value = ""

                    Dim statuskode06 As New IBM.Data.DB2.iSeries.iDB2Parameter("statuskode06", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    statuskode06.Direction = ParameterDirection.InputOutput
                    statuskode06.Value = ""


                    ' Slots 20 and 21, the two remark slots, go out empty from both calls and are
                    ' never read back.
                    Dim anmerkning As New IBM.Data.DB2.iSeries.iDB2Parameter("anmerkning", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    anmerkning.Direction = ParameterDirection.InputOutput
                    anmerkning.Value = ""

                    Dim automatisk_anmerkning As New IBM.Data.DB2.iSeries.iDB2Parameter("automatisk_anmerkning", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    automatisk_anmerkning.Direction = ParameterDirection.InputOutput
                    automatisk_anmerkning.Value = ""


                    ' Slot 22, the last, carries the return code. It is the only slot that holds a
                    ' fixed value instead of a property or an empty string.
                    Dim retur As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    retur.Direction = ParameterDirection.InputOutput
                    ' The return code slot goes in pre-filled. Save sends "30" and Load sends "01"
                    ' to the same program, and besides the fields sent this is what tells the two
                    ' calls apart.
                    retur.Value = "30"

                    ' The Add order is the binding order. Inserting, removing or swapping a line
                    ' shifts every later value into the wrong slot of dap208r.
                    .Parameters.Add(systemkode)
                    ' Position numbers follow this list: systemkode is 1, lagernr 2, fakturanr 3,
                    ' and so on down to returkode, which is 22.
                    .Parameters.Add(lagernrParam)
                    .Parameters.Add(fakturanrParam)
                    .Parameters.Add(kundenrParam)
                    .Parameters.Add(kundenavn)
                    .Parameters.Add(fakturadato)
                    .Parameters.Add(opprettetdato)
                    .Parameters.Add(opprettetklokken)
                    .Parameters.Add(kopi_dato)
                    .Parameters.Add(kopi_klokken)
                    .Parameters.Add(lagret_bane)
                    .Parameters.Add(filnavn)
                    ' epostadresse is slot 13 here. Shifting any line above this one would send
                    ' the address into slot 12 or 14 instead.
                    .Parameters.Add(epostadresseParam)
                    .Parameters.Add(statuskode01)
                    ' statuskode02 is slot 15. Load adds it at the same position so that Type
                    ' reads back from where Save wrote it.
                    .Parameters.Add(statuskode02)
                    .Parameters.Add(statuskode03)
                    .Parameters.Add(statuskode04)
                    .Parameters.Add(statuskode05)
                    .Parameters.Add(statuskode06)
                    .Parameters.Add(anmerkning)
                    .Parameters.Add(automatisk_anmerkning)
                    ' retur is the 22nd Add, which matches the 22nd marker in CommandText. An
                    ' extra or missing Add leaves the marker and parameter counts unequal.
                    .Parameters.Add(retur)
                    ' The row count returned by ExecuteNonQuery is ignored. If the call throws,
                    ' the exception leaves Save, and the Using block still disposes the command.
                    .ExecuteNonQuery()
                End With
            End Using
        End Sub

        ''' <summary>
        ''' Reads one entry. Avdeling, Lagernr and Fakturanr go in as the lookup values, and every
        ''' other slot goes in empty. The properties are then filled from what dap208r writes back.
        ''' </summary>
        Public Sub Load( _
          ByVal server As Iseries.Server)

            ' Load builds its own 22 parameters instead of sharing code with Save. A change to the
            ' slot layout has to be made in both methods in the same way.
            Using command As New iDB2Command
                With command
                    .Connection = server.Connection
                    ' The command text is identical to Save's, so the same program and the same
                    ' 22-marker positional layout serve both directions.
                    .CommandText = "Call ixnera.dap208r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"


                    Dim systemkode As New IBM.Data.DB2.iSeries.iDB2Parameter("systemkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    systemkode.Direction = ParameterDirection.InputOutput
                    ' Slot 1. Avdeling is the first of the three lookup values sent in.
                    systemkode.Value = Avdeling

                    Dim lagernrParam As New IBM.Data.DB2.iSeries.iDB2Parameter("lagernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    lagernrParam.Direction = ParameterDirection.InputOutput
                    ' Slot 2. Lagernr is the second lookup value.
                    lagernrParam.Value = Lagernr

                    Dim fakturanrParam As New IBM.Data.DB2.iSeries.iDB2Parameter("fakturanr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    fakturanrParam.Direction = ParameterDirection.InputOutput
                    ' Slot 3. Fakturanr is the third lookup value.
                    fakturanrParam.Value = Fakturanr

                    Dim kundenrParam As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    kundenrParam.Direction = ParameterDirection.InputOutput
                    ' Kundenr is sent empty even if it is set, so after Load it holds whatever the
                    ' program returns.
                    kundenrParam.Value = ""

                    Dim kundenavn As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    kundenavn.Direction = ParameterDirection.InputOutput
                    kundenavn.Value = ""

                    Dim fakturadato As New IBM.Data.DB2.iSeries.iDB2Parameter("fakturadato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    fakturadato.Direction = ParameterDirection.InputOutput
                    ' Slot 6 goes out empty. After the call it is the source of Dato.
                    fakturadato.Value = ""

                    Dim opprettetdato As New IBM.Data.DB2.iSeries.iDB2Parameter("opprettetdato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    opprettetdato.Direction = ParameterDirection.InputOutput
                    opprettetdato.Value = ""

                    Dim opprettetklokken As New IBM.Data.DB2.iSeries.iDB2Parameter("opprettetklokken", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    opprettetklokken.Direction = ParameterDirection.InputOutput
                    opprettetklokken.Value = ""

                    Dim kopi_dato As New IBM.Data.DB2.iSeries.iDB2Parameter("kopi_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    kopi_dato.Direction = ParameterDirection.InputOutput
                    kopi_dato.Value = ""


                    Dim kopi_klokken As New IBM.Data.DB2.iSeries.iDB2Parameter("kopi_klokken", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    kopi_klokken.Direction = ParameterDirection.InputOutput
                    kopi_klokken.Value = ""

                    Dim lagret_bane As New IBM.Data.DB2.iSeries.iDB2Parameter("lagret_bane", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    lagret_bane.Direction = ParameterDirection.InputOutput
                    lagret_bane.Value = ""

                    Dim filnavn As New IBM.Data.DB2.iSeries.iDB2Parameter("filnavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    filnavn.Direction = ParameterDirection.InputOutput
                    filnavn.Value = ""

                    Dim epostadresseParam As New IBM.Data.DB2.iSeries.iDB2Parameter("epostadresse", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    epostadresseParam.Direction = ParameterDirection.InputOutput
                    ' EpostAdresse is sent empty even when it is set, so after Load the property
                    ' holds only what the program writes back to slot 13.
                    epostadresseParam.Value = ""

                    Dim statuskode01 As New IBM.Data.DB2.iSeries.iDB2Parameter("statuskode01", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    statuskode01.Direction = ParameterDirection.InputOutput
                    statuskode01.Value = ""

                    Dim statuskode02 As New IBM.Data.DB2.iSeries.iDB2Parameter("statuskode02", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    statuskode02.Direction = ParameterDirection.InputOutput
                    ' Slot 15 goes out empty and is read back into Type after the call.
                    statuskode02.Value = ""

                    Dim statuskode03 As New IBM.Data.DB2.iSeries.iDB2Parameter("statuskode03", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    statuskode03.Direction = ParameterDirection.InputOutput
                    statuskode03.Value = ""


                    Dim statuskode04 As New IBM.Data.DB2.iSeries.iDB2Parameter("statuskode04", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    statuskode04.Direction = ParameterDirection.InputOutput
                    statuskode04.Value = ""

                    Dim statuskode05 As New IBM.Data.DB2.iSeries.iDB2Parameter("statuskode05", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    statuskode05.Direction = ParameterDirection.InputOutput
                    statuskode05.Value = ""

                    Dim statuskode06 As New IBM.Data.DB2.iSeries.iDB2Parameter("statuskode06", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    statuskode06.Direction = ParameterDirection.InputOutput
                    statuskode06.Value = ""


                    Dim anmerkning As New IBM.Data.DB2.iSeries.iDB2Parameter("anmerkning", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    anmerkning.Direction = ParameterDirection.InputOutput
                    anmerkning.Value = ""

                    Dim automatisk_anmerkning As New IBM.Data.DB2.iSeries.iDB2Parameter("automatisk_anmerkning", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    automatisk_anmerkning.Direction = ParameterDirection.InputOutput
                    automatisk_anmerkning.Value = ""


                    Dim retur As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    retur.Direction = ParameterDirection.InputOutput
                    ' The opening code here is "01", where Save sends "30".
                    retur.Value = "01"

                    ' The Add order here must stay identical to Save's. Both methods rely on the
                    ' same slot positions in dap208r.
                    .Parameters.Add(systemkode)
                    .Parameters.Add(lagernrParam)
                    .Parameters.Add(fakturanrParam)
                    .Parameters.Add(kundenrParam)
                    .Parameters.Add(kundenavn)
                    .Parameters.Add(fakturadato)
                    .Parameters.Add(opprettetdato)
                    .Parameters.Add(opprettetklokken)
                    .Parameters.Add(kopi_dato)
                    .Parameters.Add(kopi_klokken)
                    .Parameters.Add(lagret_bane)
                    .Parameters.Add(filnavn)
                    .Parameters.Add(epostadresseParam)
                    .Parameters.Add(statuskode01)
                    .Parameters.Add(statuskode02)
                    .Parameters.Add(statuskode03)
                    .Parameters.Add(statuskode04)
                    .Parameters.Add(statuskode05)
                    .Parameters.Add(statuskode06)
                    .Parameters.Add(anmerkning)
                    .Parameters.Add(automatisk_anmerkning)
                    .Parameters.Add(retur)
                    ' After ExecuteNonQuery, each InputOutput parameter's Value holds what the
                    ' program left in that slot. If the call throws, none of the property
                    ' assignments below run, so the object keeps its earlier values.
                    .ExecuteNonQuery()

                    ' Values are taken straight from the output parameters by implicit conversion
                    ' from Object. No trimming is done, so any padding the program returns stays
                    ' in the properties.
                    Avdeling = systemkode.Value
                    ' Dato is filled from the invoice date slot, not from the creation date slot.
                    Dato = fakturadato.Value
                    ' Each assignment reads a different parameter, so their order does not matter.
                    ' Only seven of the 22 slots are copied back; the rest are discarded with the
                    ' command.
                    EpostAdresse = epostadresseParam.Value
                    ' Fakturanr, like Avdeling and Lagernr, is overwritten with the returned
                    ' value. If the program leaves the slot unchanged, the property ends with the
                    ' value that was sent in.
                    Fakturanr = fakturanrParam.Value
                    ' Kundenr went in empty, so it ends up holding exactly what the program wrote
                    ' to slot 4.
                    Kundenr = kundenrParam.Value
                    ' Lagernr is overwritten from slot 2 after the call, just like the other two
                    ' lookup values.
                    Lagernr = lagernrParam.Value
                    ' Type is read from slot 15, the same position Save writes it to, so a value
                    ' that Save stores can be read back here.
                    [Type] = statuskode02.Value

                End With
            End Using
        End Sub
    End Class
End Namespace
