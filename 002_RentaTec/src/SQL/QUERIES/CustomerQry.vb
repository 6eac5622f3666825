' Looks up customers and vehicles in IBM i DB2 tables through iDB2Command on the connection of a
' caller-supplied Server. Each function builds its SQL from library names in SystemSettings and
' binds the search values as parameters. It opens a reader, copies columns into
' KundekortInfo/BilkortInfo objects, an AutoCompleteStringCollection or a Customer, then closes
' the reader. Calls share no state beyond SystemSettings and the passed connection, so they can be
' made in any order.
Imports RentaTec.SQL.QUERIES
Imports RentaTec.Iseries
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports IBM.Data.DB2.iSeries
Namespace SQL.QUERIES
    Public Class CustomerQry

        ''' <summary>
        ''' Holds one customer row as strings. Only KundeSokBreg fills DefaultBilkort; KundeSokResk
        ''' sets DefaultRegnr to "" and leaves DefaultBilkort as Nothing.
        ''' </summary>
        Public Class KundekortInfo
            Public Property Kundenr As String
            Public Property Navn As String
            Public Property Adresse1 As String
            Public Property Adresse2 As String
            Public Property Postadresse As String
            Public Property Telefon As String
            Public Property Mobil As String
            Public Property Epost As String
            Public Property DefaultRegnr As String
            Public Property DefaultBilkort As BilkortInfo

        End Class

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Holds one vehicle row as strings. KundeSokBreg trims every field, while
        ''' KundeSokRegnrListe trims only SistRegKm and leaves padding on several others.
        ''' </summary>
        Public Class BilkortInfo
            Public Property Regnr As String
            Public Property Chassisnr As String
            Public Property Merke As String
            Public Property Modell As String
            Public Property Aarsmodell As String
            Public Property Forsteregdato As String
            Public Property Beskrivelse As String
            Public Property SisteVerkstedbesok As String
            Public Property SistRegKm As String

        End Class

        ''' <summary>
        ''' Returns every vehicle row whose bbnrfb or benrfb equals the given number, skipping rows
        ''' with bkodfb 'U', ordered by bsvbfb descending. A Nothing number is sent as "", and no
        ''' matches give an empty list.
        ''' </summary>
        Public Shared Function KundeSokRegnrListe(ByVal kundenr As String, ByVal server As Server) As List(Of CustomerQry.BilkortInfo)

            Dim Kundebils As New List(Of BilkortInfo)
            ' Only a closing double quote is appended here, so the quoted identifier is balanced
            ' only if SystemSettings.LibPath supplies the opening quote.
            Dim bregName As String = SystemSettings.LibPath & ".BREG" & Chr(34)

            Using iseriestrans As New iDB2Command

                iseriestrans.Connection = server.Connection
                ' The same customer number is bound to two markers, so a vehicle is listed whether
                ' the customer appears in the first or the second number column.
                Dim a As String = "select bregfb regnr,bsvbfb sisteverkstedbesok,bchnfb chassis,bmkdfb modellkode,bmbtfb modellbetegnelse,bfrgfb forsteregdato,bmarfb aarsmodell,bmrkfb merkekode,bkmsfb kmstand from " & bregName & " where (bbnrfb=@kundenr1 or benrfb=@kundenr2) and bkodfb <> 'U' order by bsvbfb desc"
                iseriestrans.CommandText = a
                iseriestrans.Parameters.AddWithValue("@kundenr1", If(kundenr, ""))
                iseriestrans.Parameters.AddWithValue("@kundenr2", If(kundenr, ""))
                Dim iseriesReader As iDB2DataReader = iseriestrans.ExecuteReader

                While iseriesReader.Read

                    Dim bilkort As New BilkortInfo
                    ' These fields are assigned straight from the reader without ToString.Trim, so
                    ' any column padding is kept, unlike the ToString fields below.
                    bilkort.Regnr = iseriesReader("regnr")
                    bilkort.SisteVerkstedbesok = iseriesReader("sisteverkstedbesok").ToString
                    bilkort.Chassisnr = iseriesReader("chassis")
                    bilkort.Aarsmodell = iseriesReader("aarsmodell")
                    bilkort.Beskrivelse = iseriesReader("modellbetegnelse")
                    bilkort.Forsteregdato = iseriesReader("forsteregdato").ToString
                    bilkort.Merke = iseriesReader("merkekode")
                    bilkort.Modell = iseriesReader("modellkode")
                    bilkort.SistRegKm = iseriesReader("kmstand").ToString.Trim
                    Kundebils.Add(bilkort)

                End While

                ' The reader is closed inside the Using, before the command itself is disposed.
                iseriesReader.Close()
                iseriesReader = Nothing
            End Using
            Return Kundebils

        End Function
        ''' <summary>
        ''' Free-text customer search. Single and double quotes are stripped from the term first. A
        ''' row matches on a customer-number prefix, a case-insensitive name substring, or a phone
        ''' or mobile prefix.
        ''' </summary>
        Public Shared Function KundeSokResk(ByVal sokeord As String, ByVal server As Server) As List(Of CustomerQry.KundekortInfo)
            sokeord = sokeord.Replace("'", "")
            sokeord = sokeord.Replace(Chr(34), "")

            Dim outArr As New List(Of KundekortInfo)
            Dim kundeName As String = SystemSettings.LibPath & ".RESK" & Chr(34)
            ' The Z table is left-joined, so customers with no row there are still returned, with
            ' an empty epost.
            Dim resz_name As String = SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Okonomi_Lib & ".Z" & Chr(34)

            Using iseriestrans As New iDB2Command

                iseriestrans.Connection = server.Connection
                ' Spaces are removed only from the stored phone numbers, not from the term. Stored
                ' "22 33 44 55" becomes "22334455", so the term "2233" matches but "22 33" does
                ' not.
                Dim a As String = "select rktofr kundenr,rnvnfr navn,radrfr adr1,rad2fr adr2,rpadfr padr,rtlffr tlf,rtl3fr mobil,ztxtfr epost from " & kundeName & " left join " & resz_name & " e on zktofr=rktofr where rktofr like @sok1 " & " or UPPER(rnvnfr) like @sok2 " & " or REPLACE(rtlffr,' ','') like @sok3 " & " or REPLACE(rtl3fr,' ','') like @sok4"

                iseriestrans.CommandText = a
                iseriestrans.Parameters.AddWithValue("@sok1", sokeord & "%")
                ' Only the name condition gets a leading wildcard and upper-casing. For the term
                ' "ol" it becomes "%OL%", while the other three parameters become "ol%" and are
                ' matched as typed.
                iseriestrans.Parameters.AddWithValue("@sok2", "%" & sokeord.ToUpper & "%")
                iseriestrans.Parameters.AddWithValue("@sok3", sokeord & "%")
                iseriestrans.Parameters.AddWithValue("@sok4", sokeord & "%")
                Dim iseriesReader As iDB2DataReader = iseriestrans.ExecuteReader

                While iseriesReader.Read

                    Dim kundekort As New KundekortInfo()
                    kundekort.Kundenr = iseriesReader("kundenr").ToString.Trim
                    kundekort.Navn = iseriesReader("navn").ToString.Trim
                    kundekort.Adresse1 = iseriesReader("adr1").ToString.Trim
                    kundekort.Adresse2 = iseriesReader("adr2").ToString.Trim
                    kundekort.Postadresse = iseriesReader("padr").ToString.Trim
                    kundekort.Telefon = iseriesReader("tlf").ToString.Trim
                    kundekort.Mobil = iseriesReader("mobil").ToString.Trim
                    kundekort.Epost = iseriesReader("epost").ToString.Trim
                    ' This query reads no vehicle columns, so the default registration is left
                    ' empty.
                    kundekort.DefaultRegnr = ""

                    outArr.Add(kundekort)
                End While
                iseriesReader.Close()
                iseriesReader = Nothing
            End Using
            Return outArr

        End Function

        ''' <summary>
        ''' Finds a vehicle by registration or chassis number, both compared upper-cased, and
        ''' returns one customer tied to it. RESK is joined on either the user column or the owner
        ''' column, so one vehicle can yield one row for its user and one for its owner.
        ''' </summary>
        Public Shared Function KundeSokBreg(ByVal sokeord As String, ByVal server As Server) As KundekortInfo
            sokeord = sokeord.Replace("'", "")
            sokeord = sokeord.Replace(Chr(34), "")

            Dim kundeName As String = SystemSettings.LibPath & ".RESK" & Chr(34)
            Dim bregName As String = SystemSettings.LibPath & ".BREG" & Chr(34)
            Dim resz_name As String = SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Okonomi_Lib & ".Z" & Chr(34)
            ' Becomes True if any row has a bilbruker of "0" or blank, meaning no separate user is
            ' recorded; the owner card is then returned.
            Dim regEier As Boolean = False

            ' kundekort collects the row whose customer equals bilbruker, and brukersomeier
            ' collects any other row. With no rows, kundekort is returned with every property
            ' Nothing.
            Dim kundekort As New KundekortInfo()
            Dim brukersomeier As New KundekortInfo()

            Using iseriestrans As New iDB2Command

                iseriestrans.Connection = server.Connection
                Dim a As String = "select bregfb regnr,bchnfb chassis,bmarfb aarsmodell,bmrkfb merkekode,bmkdfb modellkode,bfrgfb forsteregdato,bmbtfb modellbetegnelse,bsvbfb sisteverkstedbesok, bkmsfb kmstand, bbnrfb bilbruker, benrfb bileier,rktofr kundenr,rnvnfr navn,radrfr adr1,rad2fr adr2,rpadfr padr,rtlffr tlf,rtl3fr mobil,ztxtfr epost from " & bregName & " inner join " & kundeName & " on rktofr=bbnrfb or rktofr=benrfb left join " & resz_name & " e on zktofr=rktofr where (bregfb=@regnr or bchnfb=@chassis) and bkodfb <> 'U'"

                iseriestrans.CommandText = a
                iseriestrans.Parameters.AddWithValue("@regnr", sokeord.ToUpper)
                iseriestrans.Parameters.AddWithValue("@chassis", sokeord.ToUpper)
                Dim iseriesReader As iDB2DataReader = iseriestrans.ExecuteReader

                While iseriesReader.Read

                    ' Trace: bilbruker "0", owner "1234". Only customer 1234 joins, and "1234"
                    ' differs from "0", so brukersomeier is filled, regEier is True and
                    ' brukersomeier is returned. With user "55" and owner "1234", row 55 fills
                    ' kundekort, regEier stays False, and kundekort is returned.
                    If iseriesReader("bilbruker").ToString.Trim = "0" Or iseriesReader("bilbruker").ToString.Trim = "" Then
                        regEier = True
                    End If

                    ' There is no ORDER BY, so when several rows fall into the same branch,
                    ' whichever row is read last overwrites the earlier values.
                    If iseriesReader("kundenr").ToString.Trim = iseriesReader("bilbruker").ToString.Trim Then
                        kundekort.Kundenr = iseriesReader("kundenr").ToString.Trim
                        kundekort.Navn = iseriesReader("navn").ToString.Trim
                        kundekort.Adresse1 = iseriesReader("adr1").ToString.Trim
                        kundekort.Adresse2 = iseriesReader("adr2").ToString.Trim
                        kundekort.Postadresse = iseriesReader("padr").ToString.Trim
                        kundekort.Telefon = iseriesReader("tlf").ToString.Trim
                        kundekort.Mobil = iseriesReader("mobil").ToString.Trim
                        kundekort.Epost = iseriesReader("epost").ToString.Trim
                        kundekort.DefaultRegnr = iseriesReader("regnr").ToString.Trim
                    Else
                        brukersomeier.Kundenr = iseriesReader("kundenr").ToString.Trim
                        brukersomeier.Navn = iseriesReader("navn").ToString.Trim
                        brukersomeier.Adresse1 = iseriesReader("adr1").ToString.Trim
                        brukersomeier.Adresse2 = iseriesReader("adr2").ToString.Trim
                        brukersomeier.Postadresse = iseriesReader("padr").ToString.Trim
                        brukersomeier.Telefon = iseriesReader("tlf").ToString.Trim
                        brukersomeier.Mobil = iseriesReader("mobil").ToString.Trim
                        brukersomeier.Epost = iseriesReader("epost").ToString.Trim
                        brukersomeier.DefaultRegnr = iseriesReader("regnr").ToString.Trim
                    End If

                    Dim bilkort As New BilkortInfo
                    bilkort.Regnr = iseriesReader("regnr").ToString.Trim
                    bilkort.Chassisnr = iseriesReader("chassis").ToString.Trim
                    bilkort.Aarsmodell = iseriesReader("aarsmodell").ToString.Trim
                    bilkort.Merke = iseriesReader("merkekode").ToString.Trim
                    bilkort.Modell = iseriesReader("modellkode").ToString.Trim
                    bilkort.Forsteregdato = iseriesReader("forsteregdato").ToString.Trim
                    bilkort.Beskrivelse = iseriesReader("modellbetegnelse").ToString.Trim
                    bilkort.SisteVerkstedbesok = iseriesReader("sisteverkstedbesok").ToString.Trim
                    bilkort.SistRegKm = iseriesReader("kmstand").ToString.Trim

                    ' Both cards get the same BilkortInfo instance, taken from the last row read.
                    kundekort.DefaultBilkort = bilkort
                    brukersomeier.DefaultBilkort = bilkort

                End While
                iseriesReader.Close()
                iseriesReader = Nothing
            End Using
            If regEier = True Then
                Return brukersomeier
            Else
                Return kundekort
            End If

        End Function

        ''' <summary>
        ''' Returns the trimmed name of every row in the RESK table under Sql_Read_Lib and
        ''' Sql_Read_Lib_Prefix, unfiltered, with duplicates added as they come. This path differs
        ''' from the LibPath-based table used by the search functions.
        ''' </summary>
        Public Shared Function HentKundeKomlpettListe(ByVal server As Server) As AutoCompleteStringCollection
            Dim strOutArr As New AutoCompleteStringCollection
            Dim itranscust As New iDB2Command
            Dim iseriesReader As iDB2DataReader

            itranscust.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".RESK" & Chr(34) & " "
            itranscust.Connection = server.Connection
            iseriesReader = itranscust.ExecuteReader()

            While iseriesReader.Read
                strOutArr.Add(iseriesReader("RNVNFR").ToString.Trim)
            End While

            iseriesReader.Close()
            iseriesReader = Nothing
            ' The command is not in a Using block, so it is disposed here by hand, after its
            ' reader is closed.
            itranscust.Dispose()
            itranscust = Nothing

            Return strOutArr

        End Function


        ''' <summary>
        ''' Returns names that start with the given text, ignoring case. The text "ol" becomes
        ''' "OL%", which matches "OLSEN" but not "KAROL".
        ''' </summary>
        Public Shared Function HentKundeAutocompleteListe(ByVal str As String, ByVal server As Server) As AutoCompleteStringCollection
            Dim strOutArr As New AutoCompleteStringCollection
            Dim itranscust As New iDB2Command
            Dim iseriesReader As iDB2DataReader

            itranscust.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".RESK" & Chr(34) & " where upper(RNVNFR) LIKE @sok"
            itranscust.Parameters.AddWithValue("@sok", str.ToUpper & "%")
            itranscust.Connection = server.Connection
            iseriesReader = itranscust.ExecuteReader()

            While iseriesReader.Read
                strOutArr.Add(iseriesReader("RNVNFR").ToString.Trim)
            End While

            iseriesReader.Close()
            iseriesReader = Nothing
            itranscust.Dispose()
            itranscust = Nothing

            Return strOutArr

        End Function

        ''' <summary>
        ''' Unlike the other lookups, this is an instance method, so the caller needs a CustomerQry
        ''' instance. In VB a Nothing string equals "", so both return Nothing, while an unknown KID
        ''' returns a Customer with default fields.
        ''' </summary>
        Public Function GetCustomerByKID(ByVal KID As String, ByVal server As Server) As RentaTec.Customer.Customer
            If KID = "" Then Return Nothing

            Dim outCust As New RentaTec.Customer.Customer
            Dim resz_name As String = SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Okonomi_Lib & ".Z" & Chr(34)


            Dim new_zip_city As Boolean = False

            ' SystemSettings.i5_wg_version must parse as an integer for CInt. At 1850 or above,
            ' the zip code is read from its own column; below that, it is split out of RPADFR.
            If CInt(SystemSettings.i5_wg_version) >= 1850 Then
                new_zip_city = True
            End If

            Dim itranscust As New iDB2Command
            Dim iseriesReader As iDB2DataReader

            itranscust.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".RESK" & Chr(34) & " left join " & resz_name & " e on zktofr=rktofr where RKTOFR=@kid"
            itranscust.Parameters.AddWithValue("@kid", KID)
            itranscust.Connection = server.Connection
            ' SingleRow makes the reader return at most one row, so the loop body runs once at
            ' most.
            iseriesReader = itranscust.ExecuteReader(CommandBehavior.SingleRow)

            While iseriesReader.Read
                outCust.ID = iseriesReader("RKTOFR").ToString.Trim
                outCust.Name = iseriesReader("RNVNFR").ToString.Trim
                outCust.Address1 = iseriesReader("RADRFR").ToString.Trim
                outCust.Address2 = iseriesReader("RAD2FR").ToString.Trim
                outCust.CellPhone = iseriesReader("RTL3FR").ToString.Trim

                If new_zip_city = True Then

                    outCust.ZipCode = iseriesReader("RPNRFR").ToString.Trim
                    outCust.City = iseriesReader("RPADFR").ToString.Trim

                    ' A three-digit zip gets one leading zero, so "150" becomes "0150". Values of
                    ' other lengths are left as they are.
                    If outCust.ZipCode.Trim.Length = 3 Then
                        outCust.ZipCode = "0" & outCust.ZipCode.Trim
                    End If


                Else

                    ' In the older layout RPADFR holds the zip and city in one field, split at
                    ' spaces. "0150 OSLO SENTRUM" gives zip "0150" and city "OSLO SENTRUM", and an
                    ' empty field gives "" for both.
                    Dim str As String
                    str = iseriesReader("RPADFR").ToString.Trim
                    Dim myarr As String() = str.Split(" "c)
                    Dim zipcode As String = ""
                    Dim city As String = ""
                    For i = 0 To myarr.Length - 1
                        If i = 0 Then
                            zipcode = myarr(i)
                        Else
                            city &= " " & myarr(i)
                        End If
                    Next

                    If zipcode.Trim.Length = 3 Then
                        zipcode = "0" & zipcode.Trim
                    End If


                    outCust.ZipCode = zipcode
                    ' The city is rebuilt with a space before each word, so TrimStart removes only
                    ' the leading one.
                    outCust.City = city.TrimStart


                End If

                ' E-mail comes from the left-joined Z table and is empty when that table has no
                ' row for the customer.
                outCust.Email = iseriesReader("ztxtfr").ToString.Trim

            End While

            iseriesReader.Close()
            iseriesReader = Nothing

            itranscust.Dispose()
            itranscust = Nothing

            Return outCust

        End Function

    End Class
End Namespace
