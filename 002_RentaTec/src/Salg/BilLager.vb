Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports IBM.Data.DB2.iSeries

Namespace Salg

''' <summary>
''' Each method builds its SQL against tables under SystemSettings.LibPath and runs it on
''' server.Connection. No method opens or closes that connection, so it must already be open, and
''' each Using disposes only the command. Database nulls from outer joins become "" because
''' DBNull.ToString returns an empty string.
''' </summary>
Public Class BilLager

#Region " Subklasser "
    ''' <summary>
    ''' SelgerId and SelgerNavn start as Nothing and AntallSolgt as 0.
    ''' </summary>
    Public Class SolgtSelger
        Private _selgerid As String
        Private _selgernavn As String
        Private _antallsolgt As Integer
        ''' <summary>
        ''' The properties pass values straight through to the private fields, with no trimming or
        ''' checks. Whatever a caller stores is exactly what it reads back, and no method in
        ''' BilLager builds or fills a SolgtSelger.
        ''' </summary>
        Public Property SelgerId() As String
            Get
                Return _selgerid
            End Get
            Set(ByVal value As String)
                _selgerid = value
            End Set
        End Property
        Public Property SelgerNavn() As String
            Get
                Return _selgernavn
            End Get
            Set(ByVal value As String)
                _selgernavn = value
            End Set
        End Property
        Public Property AntallSolgt() As Integer
            Get
                Return _antallsolgt
            End Get
            Set(ByVal value As Integer)
                _antallsolgt = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Every string starts as "" except KundeEpost and FakturaDato, which stay Nothing until set.
    ''' </summary>
    Public Class SolgtEnhet

        ''' <summary>
        ''' Each list method below fills only some of these fields. Any field a method skips keeps
        ''' its "" start value, so a caller can Trim or compare it without a null check. KundeEpost
        ''' and FakturaDato are the exceptions, because they start as Nothing.
        ''' </summary>
        Private m_regnr As String = ""
        Private m_merke As String = ""
        Private m_modell As String = ""
        Private m_aarsmodell As String = ""
        Private m_solgtdato As String = ""
        Private m_chassisnr As String = ""
        Private m_kundenr As String = ""
        Private m_innbytte As String = ""

        ''' <summary>
        ''' The SolgtTil fields describe the buyer. The column that feeds KundenrSolgtTil depends on
        ''' the method. HentSolgtListe uses SFAKFB, SolgtSiste10 and HentSolgteBiler use RKTOFR, and
        ''' SokPaaSolgte and HentSolgteBilerSiste use PKNRFB. Which columns survive a missing RESK
        ''' row therefore differs between methods.
        ''' </summary>
        Private m_kundenrSolgtTil As String = ""
        Private m_kundenavnSolgtTil As String = ""
        Private m_kundepostadrSolgtTil As String = ""
        Private m_kundepostadr2SolgtTil As String = ""
        Private m_kundepoststedSolgtTil As String = ""
        Private m_kundeMobilnummer As String = ""
        ''' <summary>
        ''' HentSolgteBiler is the only method that assigns KundeEpost. It takes the ztxtfr column
        ''' of the Z table, joined on the customer number with ZSEQFR '1'. Every other method
        ''' returns KundeEpost as Nothing.
        ''' </summary>
        Private m_kundeEpost As String

        ''' <summary>
        ''' The two betegnelse fields hold BKOD texts. The brand text comes from type 'J' rows keyed
        ''' by BMRKFB, and the model text from type 'A' rows keyed by BMKDFB. SolgtSiste10 and
        ''' HentSolgteBiler fall back to the codes when a text is blank. SokPaaSolgte and
        ''' HentSolgteBilerSiste leave a blank text as "".
        ''' </summary>
        Private m_merkebetegnelse As String = ""
        Private m_modellbetegnelse As String = ""

        Private m_modellkode As String = ""

        Private m_fakturanr As String = ""
        Private m_lagernr As String = ""

        Private m_solgtav As String = ""
        Private m_solgtavId As String = ""

        Private m_biltype As String = ""
        Private m_salgskanal As String = ""
        Private m_fakturatype As String = ""
        Private m_fakturakode As String = ""

        Private m_modellbeskrivelse As String = ""

        ''' <summary>
        ''' Lagersekvens and Solgtsekvens are set only by HentSolgteBiler, from f.pslsfb and
        ''' s.SSEQFB.
        ''' </summary>
        Private m_lagersekvens As String = ""
        Private m_solgtsekvens As String = ""


        ''' <summary>
        ''' OmregDato is set only in HentSolgteBiler, from BSLG's SRGDFB through the sregdato alias.
        ''' Every other method leaves it "".
        ''' </summary>
        Public Property OmregDato As String = ""


        ''' <summary>
        ''' FakturaDato has no initialiser. HentSolgteBiler fills it from SEDTFB, the column that
        ''' method filters its date range on. Everywhere else it stays Nothing, so calling Trim or
        ''' Length on it throws.
        ''' </summary>
        Public Property FakturaDato As String


        ''' <summary>
        ''' HentSolgteBiler fills this property through an implicit conversion from the reader's
        ''' object, without Trim. It therefore holds that conversion's text of f.pslsfb exactly.
        ''' </summary>
        Public Property Lagersekvens As String
            Get
                Return m_lagersekvens
            End Get
            Set(ByVal value As String)
                m_lagersekvens = value
            End Set
        End Property

        Public Property Solgtsekvens As String
            Get
                Return m_solgtsekvens
            End Get
            Set(ByVal value As String)
                m_solgtsekvens = value
            End Set
        End Property


        ''' <summary>
        ''' KundeMobilnr comes from RESK's rtl3fr column in HentSolgteBiler. It is "" when the sale
        ''' has no RESK row.
        ''' </summary>
        Public Property KundeMobilnr As String
            Get
                Return m_kundeMobilnummer
            End Get
            Set(ByVal value As String)
                m_kundeMobilnummer = value
            End Set
        End Property

        Public Property KundeEpost As String
            Get
                Return m_kundeEpost
            End Get
            Set(ByVal value As String)
                m_kundeEpost = value
            End Set
        End Property

        ''' <summary>
        ''' In HentSolgteBiler, radrfr goes into KundepostadrSolgtTil, rad2fr goes here, and rpadfr
        ''' goes into KundepoststedSolgtTil. HentSolgtListe, SokPaaSolgte and HentSolgteBilerSiste
        ''' put RPADFR into KundepostadrSolgtTil instead. The same property can therefore hold
        ''' different address parts depending on the producer.
        ''' </summary>
        Public Property Kundepostadr2SolgtTil As String
            Get
                Return m_kundepostadr2SolgtTil
            End Get
            Set(ByVal value As String)
                m_kundepostadr2SolgtTil = value
            End Set
        End Property

        Public Property KundepoststedSolgtTil As String
            Get
                Return m_kundepoststedSolgtTil
            End Get
            Set(ByVal value As String)
                m_kundepoststedSolgtTil = value
            End Set
        End Property


        ''' <summary>
        ''' Modellbeskrivelse holds BMBTFB in HentSolgteBiler, where Modell holds the code BMKDFB.
        ''' Methods that put BMBTFB directly into Modell leave this property "".
        ''' </summary>
        Public Property Modellbeskrivelse As String
            Get
                Return m_modellbeskrivelse
            End Get
            Set(ByVal value As String)
                m_modellbeskrivelse = value
            End Set
        End Property

        ''' <summary>
        ''' HentSolgteBiler fills Fakturakode and Fakturatype from BHHD's ptypfb and pftpfb. Its
        ''' join admits only ptypfb 'F' and pftpfb 'NB', 'BB' or 'EB', so those are the only
        ''' non-empty values it can return. A row without an invoice gives "".
        ''' </summary>
        Public Property Fakturakode As String
            Get
                Return m_fakturakode
            End Get
            Set(ByVal value As String)
                m_fakturakode = value
            End Set
        End Property

        Public Property Fakturatype As String
            Get
                Return m_fakturatype
            End Get
            Set(ByVal value As String)
                m_fakturatype = value
            End Set
        End Property

        ''' <summary>
        ''' Salgskanal is filled from f.psknfb through the salgskanal alias in HentSolgteBiler.
        ''' </summary>
        Public Property Salgskanal As String
            Get
                Return m_salgskanal
            End Get
            Set(ByVal value As String)
                m_salgskanal = value
            End Set
        End Property

        ''' <summary>
        ''' SolgtAvId holds SSASFB as stored. SolgtAv holds the matching BKOD type 'AA' text,
        ''' shortened with substr in SQL, or "" when no such BKOD row exists.
        ''' </summary>
        Public Property SolgtAvId As String
            Get
                Return m_solgtavId
            End Get
            Set(ByVal value As String)
                m_solgtavId = value
            End Set
        End Property

        ''' <summary>
        ''' BilType takes BBKDFB in SolgtSiste10. HentSolgteBiler overwrites it with a BHHD column.
        ''' </summary>
        Public Property BilType As String
            Get
                Return m_biltype
            End Get
            Set(ByVal value As String)
                m_biltype = value
            End Set
        End Property

        Public Property SolgtAv As String
            Get
                Return m_solgtav
            End Get
            Set(ByVal value As String)
                m_solgtav = value
            End Set
        End Property

        ''' <summary>
        ''' Lagernr holds BHHD's PLNRFB, read either directly or through the lagernr alias.
        ''' </summary>
        Public Property Lagernr As String
            Get
                Return m_lagernr
            End Get
            Set(ByVal value As String)
                m_lagernr = value
            End Set
        End Property

        ''' <summary>
        ''' SokPaaSolgte and HentSolgteBilerSiste fill Fakturanr from PFNRFB, and SolgtSiste10
        ''' through its fakturanr alias. HentSolgteBiler fills it from SEFNFB. Each join equates
        ''' PFNRFB with SEFNFB, so on matched rows the two sources agree.
        ''' </summary>
        Public Property Fakturanr As String
            Get
                Return m_fakturanr
            End Get
            Set(ByVal value As String)
                m_fakturanr = value
            End Set
        End Property

        ''' <summary>
        ''' Modellkode is BMKDFB and is filled only by SokPaaSolgte and HentSolgteBilerSiste. In
        ''' those two methods Modell holds BMBTFB instead.
        ''' </summary>
        Public Property Modellkode As String
            Get
                Return m_modellkode
            End Get
            Set(ByVal value As String)
                m_modellkode = value
            End Set
        End Property

        Public Property Merkebetegnelse As String
            Get
                Return m_merkebetegnelse
            End Get
            Set(ByVal value As String)
                m_merkebetegnelse = value
            End Set
        End Property

        Public Property Modellbetegnelse As String
            Get
                Return m_modellbetegnelse
            End Get
            Set(ByVal value As String)
                m_modellbetegnelse = value
            End Set
        End Property

        ''' <summary>
        ''' Chassisnr is BCHNFB, filled by HentSolgtListe, SokPaaSolgte and HentSolgteBilerSiste.
        ''' </summary>
        Public Property Chassisnr As String
            Get
                Return m_chassisnr
            End Get
            Set(ByVal value As String)
                m_chassisnr = value
            End Set
        End Property

        Public Property KundenavnSolgtTil As String
            Get
                Return m_kundenavnSolgtTil
            End Get
            Set(ByVal value As String)
                m_kundenavnSolgtTil = value
            End Set
        End Property

        Public Property KundepostadrSolgtTil As String
            Get
                Return m_kundepostadrSolgtTil
            End Get
            Set(ByVal value As String)
                m_kundepostadrSolgtTil = value
            End Set
        End Property

        Public Property KundenrSolgtTil As String
            Get
                Return m_kundenrSolgtTil
            End Get
            Set(ByVal value As String)
                m_kundenrSolgtTil = value
            End Set
        End Property

        ''' <summary>
        ''' Most methods trim Regnr. SolgtSiste10 and HentSolgteBiler store BREGFB without Trim, so
        ''' there Regnr keeps whatever trailing blanks the column returns.
        ''' </summary>
        Public Property Regnr As String
            Get
                Return m_regnr
            End Get
            Set(ByVal value As String)
                m_regnr = value
            End Set
        End Property

        Public Property Merke As String
            Get
                Return m_merke
            End Get
            Set(ByVal value As String)
                m_merke = value
            End Set
        End Property

        Public Property Modell As String
            Get
                Return m_modell
            End Get
            Set(ByVal value As String)
                m_modell = value
            End Set
        End Property

        Public Property Aarsmodell As String
            Get
                Return m_aarsmodell
            End Get
            Set(ByVal value As String)
                m_aarsmodell = value
            End Set
        End Property

        ''' <summary>
        ''' Solgtdato is the date column as text, SSDTFB or PFDTFB depending on the method. It is
        ''' never converted to a Date here.
        ''' </summary>
        Public Property Solgtdato As String
            Get
                Return m_solgtdato
            End Get
            Set(ByVal value As String)
                m_solgtdato = value
            End Set
        End Property

        Public Property Kundenr As String
            Get
                Return m_kundenr
            End Get
            Set(ByVal value As String)
                m_kundenr = value
            End Set
        End Property

        Public Property Innbytte As String
            Get
                Return m_innbytte
            End Get
            Set(ByVal value As String)
                m_innbytte = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Every backing field starts as "". The auto-properties FargeKodeUtvendig to ForsteRegDato
    ''' start as Nothing. Prices, mileage and dates are all held as strings, as the reader produced
    ''' them.
    ''' </summary>
    Public Class LagerListeEnhet

        ''' <summary>
        ''' Most list methods fill only some of these fields, and several store values untrimmed.
        ''' The same property can therefore come back padded from one method and trimmed from
        ''' another. For example, HentAlleLager keeps Regnr untrimmed while both HentLagerListeNye
        ''' overloads trim it.
        ''' </summary>
        Private m_regnr As String = ""
        Private m_merke As String = ""
        Private m_modell As String = ""
        Private m_modellbeskrivelse As String = ""
        Private m_aarsmodell As String = ""
        ''' <summary>
        ''' Every method that fills Forventetsalgspris, Ankommet and Forventet maps them to BLAG's
        ''' LFPRFB, LIDTFB and LFLIFB.
        ''' </summary>
        Private m_forventetsalgspris As String = ""
        Private m_ankommet As String = ""
        Private m_forventet As String = ""
        Private m_bilkode As String = ""
        Private m_lagerstatus As String = ""
        Private m_lagersted As String = ""
        Private m_chassis As String = ""
        Private m_kmstand As String = ""
        Private m_sisteeier As String = ""
        Private m_sisteeierkundenr As String = ""
        Private m_merkebetegnelse As String = ""
        Private m_modellbetegnelse As String = ""
        Private m_ankommetstatus As String = ""
        Private m_lstatuskode As String = ""
        Private m_reserverav As String = ""
        Private m_reserverttil As String = ""
        Private m_innpris As String = ""
        Private m_engangsavgift As String = ""
        ''' <summary>
        ''' GjeldendeSekvens is LSEQFB of the BLAG row a method read. Reserver does not consult it
        ''' and looks the current sequence up again from BREG's BSLSFB.
        ''' </summary>
        Private m_gjeldendeSekvens As String = ""


        ''' <summary>
        ''' The colour codes are BFKUFB and BFKIFB. HentLagerListeBrukteBil, HentLagerListeBrukte
        ''' and the parameterless HentLagerListeNye fill them, and otherwise they stay Nothing.
        ''' </summary>
        Public Property FargeKodeUtvendig As String


        Public Property FargeKodeInnvendig As String


        Public Property Paakost As String


        Public Property Omreg As String


        Public Property Kostnad As String


        Public Property Pris As String


        ''' <summary>
        ''' Nokkelnr and ForsteRegDato are BNNRFB and BFRGFB, filled only by HentLagerListeBrukte.
        ''' </summary>
        Public Property Nokkelnr As String


        Public Property ForsteRegDato As String

        ''' <summary>
        ''' Sets the salesperson and the reserved-until value on the one BLAG row that matches the
        ''' car's current sequence. Returns True when the update statement runs without error, even
        ''' if no row matched. Returns False when BREG has no row for Regnr, when its sequence is
        ''' blank, or when the update throws. Errors while reading the sequence are not caught here
        ''' and reach the caller.
        ''' </summary>
        Public Function Reserver(ByVal selgernr As String, ByVal reservertil As String, ByVal server As Iseries.Server) As Boolean
            ' Every path that does not reach the assignment after ExecuteNonQuery leaves this
            ' False.
            Dim success As Boolean = False

            Using cmd As New iDB2Command
                ' LagerSekvens stays "" when BREG returns no row. That empty value is what sends
                ' control to the False branch below.
                Dim LagerSekvens As String = ""
                ' The appended text holds a single double quote. It has to pair with a quote
                ' carried in SystemSettings.LibPath for the table name to parse, and every table
                ' name in this class is built the same way.
                Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
                Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""


                ' The command borrows the server's connection. ExecuteReader below fails unless
                ' that connection is already open.
                cmd.Connection = server.Connection


                Dim dataReader As iDB2DataReader
                'Hente gjeldende lagersekvens
                cmd.CommandText = "select bslsfb from " & Breg_Lib & " where bregfb=@regnr"
                ' A Nothing Regnr is sent as an empty string, not as a null parameter.
                cmd.Parameters.AddWithValue("@regnr", If(Regnr, ""))
                dataReader = cmd.ExecuteReader
                If dataReader.Read Then
                    ' Only the first BREG row read is used if several share the registration
                    ' number.
                    LagerSekvens = DirectCast(dataReader("bslsfb"), Object).ToString.Trim
                End If
                ' Closing the reader first ends the lookup before the same command gets new text
                ' and parameters for the update.
                dataReader.Close()
                dataReader = Nothing

                ' With a blank sequence nothing is written, because the update would then have no
                ' sequence to narrow it.
                If LagerSekvens <> "" Then
                    Try

                        ' The same command is reused, so the @regnr parameter from the lookup has
                        ' to be cleared first. Otherwise the update would carry an extra
                        ' parameter.
                        cmd.Parameters.Clear()
                        ' The update is narrowed by both lregfb and lseqfb. Only the car's current
                        ' BLAG row changes, and rows for older sequences keep their reservation
                        ' values.
                        cmd.CommandText = "update " & Blag_Lib & " set lrtdfb=@reservertil, lrasfb=@selgernr where lregfb=@regnr and lseqfb=@lagersekvens"
                        ' Nothing arguments are written as empty strings. Reserver(Nothing,
                        ' Nothing, server) therefore blanks the salesperson and reserved-until
                        ' columns rather than leaving them as they were.
                        cmd.Parameters.AddWithValue("@reservertil", If(reservertil, ""))
                        cmd.Parameters.AddWithValue("@selgernr", If(selgernr, ""))
                        cmd.Parameters.AddWithValue("@regnr", If(Regnr, ""))
                        ' LagerSekvens is the trimmed text of BSLSFB, sent as a string parameter.
                        cmd.Parameters.AddWithValue("@lagersekvens", LagerSekvens)
                        cmd.ExecuteNonQuery()
                        ' This only says the statement executed. The row count from
                        ' ExecuteNonQuery is not checked.
                        success = True

                    Catch ex As Exception
                        ' The exception is discarded, so the caller sees only False and gets no
                        ' error detail.
                        success = False
                    End Try
                Else
                    success = False
                End If
            End Using

            Return success
        End Function

        Public Property GjeldendeSekvens As String
            Get
                Return m_gjeldendeSekvens
            End Get
            Set(ByVal value As String)
                m_gjeldendeSekvens = value
            End Set
        End Property

        ''' <summary>
        ''' Engangsavgift and Innpris hold LB01FB and LINPFB. HentLagerListeNyeBil assigns them by
        ''' implicit conversion from the reader's object, while the list methods assign the trimmed
        ''' text.
        ''' </summary>
        Public Property Engangsavgift As String
            Get
                Return m_engangsavgift
            End Get
            Set(ByVal value As String)
                m_engangsavgift = value
            End Set
        End Property

        Public Property Innpris As String
            Get
                Return m_innpris
            End Get
            Set(ByVal value As String)
                m_innpris = value
            End Set
        End Property

        ''' <summary>
        ''' ReserverAv and ReservertTil are read from LRASFB and LRTDFB, the two columns Reserver
        ''' writes. Reserver does not update these properties on its own instance. After a
        ''' successful Reserver, the object still shows the old values until it is read again.
        ''' </summary>
        Public Property ReserverAv As String
            Get
                Return m_reserverav
            End Get
            Set(ByVal value As String)
                m_reserverav = value
            End Set
        End Property

        Public Property ReservertTil As String
            Get
                Return m_reserverttil
            End Get
            Set(ByVal value As String)
                m_reserverttil = value
            End Set
        End Property

        ''' <summary>
        ''' Lstatuskode holds BSKDFB, the status the inventory queries limit to 'L' or 'F'.
        ''' </summary>
        Public Property Lstatuskode As String
            Get
                Return m_lstatuskode
            End Get
            Set(ByVal value As String)
                m_lstatuskode = value
            End Set
        End Property

        Public Property Modellbeskrivelse As String
            Get
                Return m_modellbeskrivelse
            End Get
            Set(ByVal value As String)
                m_modellbeskrivelse = value
            End Set
        End Property

        ''' <summary>
        ''' HentAlleLager, PaaLagerSiste10 and BilerPaaLager set Ankommetstatus to "På lager",
        ''' "Forventet" or "-". HentLagerListeBrukte stores the raw BSKDFB code in it instead.
        ''' </summary>
        Public Property Ankommetstatus As String
            Get
                Return m_ankommetstatus
            End Get
            Set(ByVal value As String)
                m_ankommetstatus = value
            End Set
        End Property

        Public Property Modellbetegnelse As String
            Get
                Return m_modellbetegnelse
            End Get
            Set(ByVal value As String)
                m_modellbetegnelse = value
            End Set
        End Property

        Public Property Merkebetegnelse As String
            Get
                Return m_merkebetegnelse
            End Get
            Set(ByVal value As String)
                m_merkebetegnelse = value
            End Set
        End Property

        ''' <summary>
        ''' Kmstand is BKMSFB, stored without Trim wherever it is filled.
        ''' </summary>
        Public Property Kmstand As String
            Get
                Return m_kmstand
            End Get
            Set(ByVal value As String)
                m_kmstand = value
            End Set
        End Property

        Public Property Chassis As String
            Get
                Return m_chassis
            End Get
            Set(ByVal value As String)
                m_chassis = value
            End Set
        End Property

        ''' <summary>
        ''' Lagersted is LLSTFB, filled by HentLagerListeNyeBil and by both HentLagerListeNye
        ''' overloads.
        ''' </summary>
        Public Property Lagersted As String
            Get
                Return m_lagersted
            End Get
            Set(ByVal value As String)
                m_lagersted = value
            End Set
        End Property

        ''' <summary>
        ''' HentLagerListe has an optional parameter that is also named LagerStatus. That parameter
        ''' is compared with BSKDFB in SQL and is never stored in this property.
        ''' </summary>
        Public Property LagerStatus As String
            Get
                Return m_lagerstatus
            End Get
            Set(ByVal value As String)
                m_lagerstatus = value
            End Set
        End Property

        ''' <summary>
        ''' Reserver, HentLagerListeNyeBil and HentLagerListeBrukteBil look the car up by Regnr.
        ''' Each of them sends a Nothing value as an empty string.
        ''' </summary>
        Public Property Regnr As String
            Get
                Return m_regnr
            End Get
            Set(ByVal value As String)
                m_regnr = value
            End Set
        End Property

        Public Property Merke As String
            Get
                Return m_merke
            End Get
            Set(ByVal value As String)
                m_merke = value
            End Set
        End Property

        Public Property Modell As String
            Get
                Return m_modell
            End Get
            Set(ByVal value As String)
                m_modell = value
            End Set
        End Property

        Public Property Aarsmodell As String
            Get
                Return m_aarsmodell
            End Get
            Set(ByVal value As String)
                m_aarsmodell = value
            End Set
        End Property

        Public Property Forventetsalgspris As String
            Get
                Return m_forventetsalgspris
            End Get
            Set(ByVal value As String)
                m_forventetsalgspris = value
            End Set
        End Property

        Public Property Ankommet As String
            Get
                Return m_ankommet
            End Get
            Set(ByVal value As String)
                m_ankommet = value
            End Set
        End Property

        Public Property Forventet As String
            Get
                Return m_forventet
            End Get
            Set(ByVal value As String)
                m_forventet = value
            End Set
        End Property

        ''' <summary>
        ''' Bilkode is BBKDFB, the code the queries use to separate 'N' and 'B' cars from the other
        ''' kinds.
        ''' </summary>
        Public Property Bilkode As String
            Get
                Return m_bilkode
            End Get
            Set(ByVal value As String)
                m_bilkode = value
            End Set
        End Property

        ''' <summary>
        ''' SisteEier and SisteEierKundenr come from RESK joined on BENRFB. Queries that use ifnull
        ''' give "" and "0" when RESK has no row, because the single space is trimmed. BilerPaaLager
        ''' has no ifnull, so it gives "" for both.
        ''' </summary>
        Public Property SisteEier As String
            Get
                Return m_sisteeier
            End Get
            Set(ByVal value As String)
                m_sisteeier = value
            End Set
        End Property

        Public Property SisteEierKundenr As String
            Get
                Return m_sisteeierkundenr
            End Get
            Set(ByVal value As String)
                m_sisteeierkundenr = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Lager pairs a code with its text. LagerSolgteBiler fills it from BKOD keys and texts.
    ''' </summary>
    Public Class Lager
        Private m_lagernr As String
        Private m_lagernavn As String

        ''' <summary>
        ''' For Lagernr "12" and Lagernavn "Name", DisplayMember gives "12 Name" while ValueMemeber
        ''' returns only "12".
        ''' </summary>
        Public ReadOnly Property DisplayMember As String
            Get
                ' Nothing fields concatenate as empty strings, so an empty Lager shows a single
                ' space here and "[] " from ToString.
                Return m_lagernr & " " & m_lagernavn
            End Get
        End Property
        Public ReadOnly Property ValueMemeber As String
            Get
                Return m_lagernr
            End Get
        End Property

        Public Property Lagernr As String
            Get
                Return m_lagernr
            End Get
            Set(ByVal value As String)
                m_lagernr = value
            End Set
        End Property

        Public Property Lagernavn As String
            Get
                Return m_lagernavn
            End Get
            Set(ByVal value As String)
                m_lagernavn = value
            End Set
        End Property

        ''' <summary>
        ''' ToString puts the number in brackets, so Lagernr "12" and Lagernavn "Name" give "[12]
        ''' Name".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "[" & Lagernr & "] " & Lagernavn
        End Function

    End Class
    ''' <summary>
    ''' BilmerkeListeItem carries a brand and a count, as produced by the grouped queries in
    ''' HentLagerListeMerker and HentAlleSolgtMerker.
    ''' </summary>
    Public Class BilmerkeListeItem
        Private m_merke As String
        Private m_antallet As Integer
        Public Property Merke As String
            Get
                Return m_merke
            End Get
            Set(ByVal value As String)
                m_merke = value
            End Set
        End Property

        Public Property Antallet As Integer
            Get
                Return m_antallet
            End Get
            Set(ByVal value As Integer)
                m_antallet = value
            End Set
        End Property
        ''' <summary>
        ''' Two spaces go before the count, as in "MERKE  (12)".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Merke & "  (" & Antallet.ToString & ")"
        End Function
    End Class
    ''' <summary>
    ''' HentAlleSolgtModeller is the only method that builds BilmodellListeItem. It sets both texts
    ''' to the same BMBTFB value and leaves Modellkode as Nothing and Antallet as 0.
    ''' </summary>
    Public Class BilmodellListeItem
        Private m_modelltekst As String
        Private m_modellkorttekst As String
        Private m_modellkode As String
        Private m_antallet As Integer

        Public Property Modelltekst As String
            Get
                Return m_modelltekst
            End Get
            Set(ByVal value As String)
                m_modelltekst = value
            End Set
        End Property

        Public Property Modellkorttekst As String
            Get
                Return m_modellkorttekst
            End Get
            Set(ByVal value As String)
                m_modellkorttekst = value
            End Set
        End Property

        Public Property Modellkode As String
            Get
                Return m_modellkode
            End Get
            Set(ByVal value As String)
                m_modellkode = value
            End Set
        End Property

        Public Property Antallet As Integer
            Get
                Return m_antallet
            End Get
            Set(ByVal value As Integer)
                m_antallet = value
            End Set
        End Property
        ''' <summary>
        ''' The short model text is shown, not Modelltekst, followed by two spaces and the count.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Modellkorttekst & "  (" & Antallet.ToString & ")"
        End Function
    End Class

#End Region

#Region " LAGER "
    ''' <summary>
    ''' BKOD type 'BA' entries whose key appears as PLNRFB in BHHD, ordered by key. DISTINCT keeps
    ''' one item per key and text.
    ''' </summary>
    Public Function LagerSolgteBiler(server As Iseries.Server) As List(Of Lager)
        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Bslg_Lib As String = SystemSettings.LibPath & ".BSLG"""
        Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""
        Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""
        Dim Bhhd_Lib As String = SystemSettings.LibPath & ".BHHD"""

        Dim toreturn As New List(Of Lager)

        Using cmd As New iDB2Command
            ' The comma join with PLNRFB=XKEYFB in the WHERE acts as an inner join. A BKOD key
            ' with no matching BHHD row is left out of the list.
            cmd.CommandText = "select distinct XKEYFB,XTXTFB from " & Bkod_Lib & ", " & Bhhd_Lib & " where XTYPFB='BA' and PLNRFB=XKEYFB order by XKEYFB"
            cmd.Connection = server.Connection
            Dim dataReader As iDB2DataReader = cmd.ExecuteReader
            While dataReader.read
                Dim item As New Lager
                item.Lagernavn = DirectCast(dataReader("XTXTFB"), Object).ToString.Trim
                ' Both values are trimmed after the database has sorted by XKEYFB. The list keeps
                ' the database's key order but returns the keys without padding.
                item.Lagernr = DirectCast(dataReader("XKEYFB"), Object).ToString.Trim
                toreturn.Add(item)
            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function
    ''' <summary>
    ''' Sales of cars with BSKDFB 'S' and BBKDFB 'N'. Only registration, brand, model and year are
    ''' filled.
    ''' </summary>
    Public Function HentSolgtListeNye(server As Iseries.Server) As List(Of SolgtEnhet)
        Dim toreturn As New List(Of SolgtEnhet)
        Using cmd As New iDB2Command
            Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
            Dim Bslg_Lib As String = SystemSettings.LibPath & ".BSLG"""

            ' The comma join with SREGFB=BREGFB in the WHERE acts as an inner join. A car appears
            ' once for each BSLG row with its registration number, and not at all if it has none.
            cmd.CommandText = "select BREGFB,BMRKFB,BMBTFB,BMARFB from " & Breg_Lib & ", " & Bslg_Lib & " where (BSKDFB='S') AND (SREGFB=BREGFB and BBKDFB='N') "
            cmd.Connection = server.Connection
            Dim dataReader As iDB2DataReader = cmd.ExecuteReader
            While dataReader.read
                Dim item As New SolgtEnhet
                ' Each value is trimmed of column padding before it is stored.
                item.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString.Trim
                item.Merke = DirectCast(dataReader("BMRKFB"), Object).ToString.Trim
                item.Modell = DirectCast(dataReader("BMBTFB"), Object).ToString.Trim
                item.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString.Trim
                toreturn.Add(item)
            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function
    ''' <summary>
    ''' Same as HentSolgtListeNye for BBKDFB 'B'.
    ''' </summary>
    Public Function HentSolgtListeBrukte(server As Iseries.Server) As List(Of SolgtEnhet)
        Dim toreturn As New List(Of SolgtEnhet)
        Using cmd As New iDB2Command
            Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
            Dim Bslg_Lib As String = SystemSettings.LibPath & ".BSLG"""

            ' Only the BBKDFB literal differs from HentSolgtListeNye, and the mapping below is
            ' identical.
            cmd.CommandText = "select BREGFB,BMRKFB,BMBTFB,BMARFB from " & Breg_Lib & ", " & Bslg_Lib & " where (BSKDFB='S') AND (SREGFB=BREGFB and BBKDFB='B') "
            cmd.Connection = server.Connection
            Dim dataReader As iDB2DataReader = cmd.ExecuteReader
            While dataReader.read
                Dim item As New SolgtEnhet
                item.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString.Trim
                item.Merke = DirectCast(dataReader("BMRKFB"), Object).ToString.Trim
                item.Modell = DirectCast(dataReader("BMBTFB"), Object).ToString.Trim
                item.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString.Trim
                toreturn.Add(item)
            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function
    ''' <summary>
    ''' Every BSLG sale whose car has BSKDFB 'S'. Customer name and address come from RESK by SFAKFB
    ''' and are "" when RESK has no row. KundenrSolgtTil still holds SFAKFB.
    ''' </summary>
    Public Function HentSolgtListe(server As Iseries.Server) As List(Of SolgtEnhet)
        Dim toreturn As New List(Of SolgtEnhet)
        Using cmd As New iDB2Command
            Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
            Dim Bslg_Lib As String = SystemSettings.LibPath & ".BSLG"""
            Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""
            ' The LEFT OUTER JOIN attaches RESK to BSLG, and the WHERE then pairs BSLG with BREG.
            ' Every sale of an 'S' car is kept, even when no customer row exists.
            cmd.CommandText = "select BREGFB,BMRKFB,BMBTFB,BMARFB,BCHNFB,SFAKFB,RKTOFR,RNVNFR,RPADFR from " & Breg_Lib & ", " & Bslg_Lib & " LEFT OUTER JOIN " & Resk_Lib & " ON RKTOFR=SFAKFB where BSKDFB='S' AND SREGFB=BREGFB"
            cmd.Connection = server.Connection
            Dim dataReader As iDB2DataReader = cmd.ExecuteReader
            While dataReader.read
                Dim item As New SolgtEnhet
                item.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString.Trim
                item.Merke = DirectCast(dataReader("BMRKFB"), Object).ToString.Trim
                item.Modell = DirectCast(dataReader("BMBTFB"), Object).ToString.Trim
                item.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString.Trim
                item.Chassisnr = DirectCast(dataReader("BCHNFB"), Object).ToString.Trim
                item.KundenrSolgtTil = DirectCast(dataReader("SFAKFB"), Object).ToString.Trim
                item.KundenavnSolgtTil = DirectCast(dataReader("RNVNFR"), Object).ToString.Trim
                item.KundepostadrSolgtTil = DirectCast(dataReader("RPADFR"), Object).ToString.Trim
                toreturn.Add(item)
            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function

    ''' <summary>
    ''' Distinct brands of cars with BBKDFB 'N' and BSKDFB 'L' or 'F'. The join ignores the
    ''' sequence, but DISTINCT keeps each brand once.
    ''' </summary>
    Public Function HentAlleNyMerker(server As Iseries.Server) As List(Of String)

        Dim toreturn As New List(Of String)

        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""

        Using cmd As New iDB2Command

            ' There is no ORDER BY, so the brands come back in whatever order the database returns
            ' them.
            cmd.CommandText = "select distinct BMRKFB from " & Blag_Lib & "," & Breg_Lib & " where LREGFB=BREGFB and BBKDFB='N' and (BSKDFB='L' or BSKDFB='F')"
            cmd.Connection = server.Connection


            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader

            While dataReader.read
                toreturn.Add(DirectCast(dataReader("BMRKFB"), Object).ToString.Trim)
            End While

            dataReader.close()
            dataReader = Nothing

        End Using

        Return toreturn
    End Function
    ''' <summary>
    ''' Distinct BMBTFB over the same set as HentAlleNyMerker. When merkekodeliste has entries, only
    ''' those brands are included. An empty list means all brands, and Nothing throws.
    ''' </summary>
    Public Function HentAlleNyModeller(ByVal merkekodeliste As List(Of String), server As Iseries.Server) As List(Of String)

        Dim toreturn As New List(Of String)

        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""

        Using cmd As New iDB2Command

            ' The base statement is built first and any brand filter is appended after it. That is
            ' why each appended piece starts with "and" or "or".
            cmd.CommandText = "select distinct BMBTFB from " & Blag_Lib & "," & Breg_Lib & " where LREGFB=BREGFB and BBKDFB='N' and (BSKDFB='L' or BSKDFB='F')"

            ' For example, a list holding "A" and "B" appends " and (BMRKFB=@merke0 or
            ' BMRKFB=@merke1)" and adds two parameters with those values.
            If merkekodeliste.Count > 0 Then
                Dim i As Integer = 0
                For Each m As String In merkekodeliste
                    If i = 0 Then
                        ' Parameters are named @merke0, @merke1 and so on in list order. Nothing
                        ' entries are sent as empty strings.
                        cmd.CommandText = cmd.CommandText & " and (BMRKFB=@merke" & i
                    Else
                        cmd.CommandText = cmd.CommandText & " or BMRKFB=@merke" & i
                    End If
                    cmd.Parameters.AddWithValue("@merke" & i, If(m, ""))
                    i += 1
                Next
                ' The closing parenthesis is added only inside this branch, matching the one the
                ' first entry opened.
                cmd.CommandText = cmd.CommandText & ")"
            End If

            cmd.Connection = server.Connection


            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader

            While dataReader.read
                toreturn.Add(DirectCast(dataReader("BMBTFB"), Object).ToString.Trim)
            End While

            dataReader.close
            dataReader = Nothing

        End Using

        Return toreturn
    End Function

    ''' <summary>
    ''' Returns distinct BMBTFB values of cars with BSKDFB 'S' that have at least one BSLG row.
    ''' Modelltekst and Modellkorttekst get the same trimmed text, and Antallet stays 0, so an item
    ''' for model X prints as "X  (0)". The query has no ORDER BY, so the list has no defined order.
    ''' </summary>
    Public Function HentAlleSolgtModeller(server As Iseries.Server) As List(Of BilmodellListeItem)
        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Bslg_Lib As String = SystemSettings.LibPath & ".BSLG"""
        Dim toreturn As New List(Of BilmodellListeItem)
        Using cmd As New iDB2Command
            cmd.CommandText = "select distinct BMBTFB from " & Breg_Lib & ", " & Bslg_Lib & " where BSKDFB='S' AND SREGFB=BREGFB"
            cmd.Connection = server.Connection
            Dim dataReader As iDB2DataReader = cmd.ExecuteReader
            While dataReader.read
                Dim item As New BilmodellListeItem
                item.Modelltekst = DirectCast(dataReader("BMBTFB"), Object).ToString.Trim
                item.Modellkorttekst = item.Modelltekst
                toreturn.Add(item)
            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function
    ''' <summary>
    ''' Distinct RPADFR values of the customers on sales. A sale with no RESK row adds one empty
    ''' string.
    ''' </summary>
    Public Function HentAlleSolgtPostnr(server As Iseries.Server) As List(Of String)

        Dim toreturn As New List(Of String)
        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Bslg_Lib As String = SystemSettings.LibPath & ".BSLG"""
        Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""

        Using cmd As New iDB2Command


            ' Uses the same FROM and WHERE as HentSolgtListe, reduced to distinct RPADFR values.
            ' There is no ORDER BY.
            cmd.CommandText = "select distinct RPADFR from " & Breg_Lib & ", " & Bslg_Lib & " LEFT OUTER JOIN " & Resk_Lib & " ON RKTOFR=SFAKFB where BSKDFB='S' AND SREGFB=BREGFB"
            cmd.Connection = server.Connection


            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader

            While dataReader.read
                toreturn.Add(DirectCast(dataReader("RPADFR"), Object).ToString.Trim)
            End While

            dataReader.close
            dataReader = Nothing

        End Using

        Return toreturn
    End Function
    ''' <summary>
    ''' Distinct RNVNFR values, with the same empty entry for sales that have no RESK row.
    ''' </summary>
    Public Function HentAlleSolgtKundenavn(server As Iseries.Server) As List(Of String)

        Dim toreturn As New List(Of String)
        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Bslg_Lib As String = SystemSettings.LibPath & ".BSLG"""
        Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""

        Using cmd As New iDB2Command


            ' Uses the same joins as HentAlleSolgtPostnr, selecting RNVNFR instead.
            cmd.CommandText = "select distinct RNVNFR from " & Breg_Lib & ", " & Bslg_Lib & " LEFT OUTER JOIN " & Resk_Lib & " ON RKTOFR=SFAKFB where BSKDFB='S' AND SREGFB=BREGFB"
            cmd.Connection = server.Connection


            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader

            While dataReader.read
                toreturn.Add(DirectCast(dataReader("RNVNFR"), Object).ToString.Trim)
            End While

            dataReader.close
            dataReader = Nothing

        End Using

        Return toreturn
    End Function
    ''' <summary>
    ''' Returns display strings "[number] name" for BKOD type 'AA' rows whose XKODFB is not 'U'.
    ''' </summary>
    Public Shared Function HentSelgere(server As Iseries.Server) As List(Of String)

        ' The function is Shared, so it needs no BilLager instance, only an open connection on the
        ' server.
        Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""
        Dim toreturn As New List(Of String)
        Using cmd As New iDB2Command

            cmd.Connection = server.Connection
            ' The aliases selgernr and selgernavn are the names the reader looks up below. The
            ' rows have no ORDER BY, so the list keeps the database's order.
            cmd.CommandText = "select xkeyfb selgernr,xtxtfb selgernavn from " & Bkod_Lib & " where xtypfb='AA' and xkodfb <> 'U'"

            Dim dataReader As iDB2DataReader = cmd.ExecuteReader
            While dataReader.read
                Dim selgernr, selgernavn As String
                selgernr = DirectCast(dataReader("selgernr"), Object).ToString.Trim
                selgernavn = DirectCast(dataReader("selgernavn"), Object).ToString.Trim
                ' Names longer than 24 characters are cut to 24.
                If selgernavn.Length > 24 Then selgernavn = selgernavn.Substring(0, 24)
                ' CInt drops leading zeros, so key "007" shows as "[7] ...". A non-numeric key
                ' throws and ends the whole list.
                toreturn.Add("[" & CInt(selgernr) & "] " & selgernavn)
            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function


    ''' <summary>
    ''' Lists cars whose BSKDFB equals LagerStatus, which defaults to "L", and sends Nothing as an
    ''' empty string. The join is on registration number only, so a car gives one item per BLAG row.
    ''' Merke is set to a single space, and the other values keep column padding.
    ''' </summary>
    Public Function HentLagerListe(server As Iseries.Server, Optional LagerStatus As String = "L") As List(Of LagerListeEnhet)
        Dim toreturn As New List(Of LagerListeEnhet)
        Using cmd As New iDB2Command
            Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
            Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""
            ' The status is sent as a parameter, so HentLagerListe(server, "F") lists cars whose
            ' BSKDFB is 'F'.
            cmd.CommandText = "select BREGFB,BMBTFB,BMARFB,LFPRFB from " & Breg_Lib & ", " & Blag_Lib & " where BSKDFB=@lagerstatus AND LREGFB=BREGFB"
            cmd.Parameters.AddWithValue("@lagerstatus", If(LagerStatus, ""))
            cmd.Connection = server.Connection
            Dim dataReader As iDB2DataReader = cmd.ExecuteReader
            While dataReader.read
                Dim item As New LagerListeEnhet
                ' Values are stored untrimmed, and only four properties get values from the row.
                ' All other properties keep their defaults.
                item.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString
                item.Merke = " "
                item.Modell = DirectCast(dataReader("BMBTFB"), Object).ToString
                item.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString
                item.Forventetsalgspris = DirectCast(dataReader("LFPRFB"), Object).ToString
                toreturn.Add(item)
            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function

    ''' <summary>
    ''' Calls HentSolgtListe and keeps each KundenavnSolgtTil in the same order, one entry per sale.
    ''' Names repeat for customers with several sales. Sales without a RESK row contribute "". The
    ''' open-connection requirement of HentSolgtListe applies here too.
    ''' </summary>
    Public Function HentSolgtNavneliste(server As Iseries.Server) As List(Of String)
        Dim toreturn As New List(Of String)
        For Each solgt As SolgtEnhet In HentSolgtListe(server)
            toreturn.Add(solgt.KundenavnSolgtTil)
        Next
        Return toreturn
    End Function
    ''' <summary>
    ''' Lists cars with BSKDFB 'L' or 'F', BBKDFB B, N, U or L, and BKODFB not 'U'. Each car is
    ''' paired with the BLAG row whose sequence equals BSLSFB. The WHERE on BREG columns drops BLAG
    ''' rows without a BREG match, so the right join keeps no BLAG-only rows.
    ''' </summary>
    Public Shared Function HentAlleLager(server As Iseries.Server) As List(Of LagerListeEnhet)
        ' HentAlleLager is Shared like HentSelgere, so callers need no BilLager instance.
        Dim toreturn As New List(Of LagerListeEnhet)

        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""
        Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""
        Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""

        Dim cmdtext As String = ""


        ' sortcolumn takes LIDTFB for 'L' rows and LFLIFB for 'F' rows, so both kinds sort
        ' together on one value, highest first. ifnull gives 0 or a single space where the outer
        ' joins find no RESK or BKOD row.
        cmdtext = "select case when BSKDFB='L' then L.LIDTFB when BSKDFB='F' then L.LFLIFB end sortcolumn,BSKDFB,BREGFB,BENRFB,BMRKFB,BMKDFB,BMBTFB,BMARFB,BKMSFB,BBKDFB,L.LFPRFB,L.LIDTFB,L.LFLIFB,L.LSKIFB,L.LKKDFB,ifnull(RKTOFR,0) kundenr,ifnull(RNVNFR,' ') kundenavn,ifnull(B.XTXTFB,' ') merkbet, ifnull(C.XTXTFB,' ') modbet from " & Breg_Lib & " RIGHT OUTER JOIN " & Blag_Lib & " L ON L.LREGFB=BREGFB and L.LSEQFB=BSLSFB LEFT OUTER JOIN " & Resk_Lib & " ON RKTOFR=BENRFB LEFT OUTER JOIN " & Bkod_Lib & " B ON B.XKEYFB=BMRKFB and B.XTYPFB='J' LEFT OUTER JOIN " & Bkod_Lib & " C ON C.XKEYFB=BMKDFB and C.XTYPFB='A' where (BSKDFB='L' or BSKDFB='F') AND (BBKDFB='B' or BBKDFB='N' or BBKDFB='U' or BBKDFB='L') and BKODFB <> 'U' order by sortcolumn desc"

        ' Using disposes cmd2, but the connection stays open for the caller and later calls.
        Using cmd2 As New iDB2Command
            cmd2.CommandText = cmdtext
            cmd2.Connection = server.Connection
            Dim dataReader2 As iDB2DataReader = cmd2.ExecuteReader
            While dataReader2.read
                Dim item As New LagerListeEnhet
                ' Regnr, Merke, Modell, Aarsmodell, the price, the two dates, Bilkode and Kmstand
                ' are kept untrimmed. The joined texts and codes further down are trimmed.
                item.Regnr = DirectCast(dataReader2("BREGFB"), Object).ToString
                item.Merke = DirectCast(dataReader2("BMRKFB"), Object).ToString
                ' Here Modell takes the code BMKDFB, not BMBTFB. This is the value
                ' Modellbetegnelse falls back to below.
                item.Modell = DirectCast(dataReader2("BMKDFB"), Object).ToString
                item.Aarsmodell = DirectCast(dataReader2("BMARFB"), Object).ToString
                item.Forventetsalgspris = DirectCast(dataReader2("LFPRFB"), Object).ToString
                item.Ankommet = DirectCast(dataReader2("LIDTFB"), Object).ToString
                item.Forventet = DirectCast(dataReader2("LFLIFB"), Object).ToString
                item.Bilkode = DirectCast(dataReader2("BBKDFB"), Object).ToString
                item.Kmstand = DirectCast(dataReader2("BKMSFB"), Object).ToString
                item.SisteEier = DirectCast(dataReader2("kundenavn"), Object).ToString.Trim
                ' kundenr is RKTOFR, or 0 from ifnull, so a car without a RESK row gets "0".
                item.SisteEierKundenr = DirectCast(dataReader2("kundenr"), Object).ToString.Trim
                ' LagerStatus holds BLAG's LKKDFB, while Lstatuskode holds BREG's BSKDFB.
                item.LagerStatus = DirectCast(dataReader2("LKKDFB"), Object).ToString.Trim
                item.Lstatuskode = DirectCast(dataReader2("BSKDFB"), Object).ToString.Trim
                item.Merkebetegnelse = DirectCast(dataReader2("merkbet"), Object).ToString.Trim
                item.Modellbetegnelse = DirectCast(dataReader2("modbet"), Object).ToString.Trim
                ' A missing BKOD text arrives as a single space, which Trim turns into "". The
                ' code itself is shown instead.
                If item.Merkebetegnelse.Trim = "" Then item.Merkebetegnelse = item.Merke.Trim
                If item.Modellbetegnelse.Trim = "" Then item.Modellbetegnelse = item.Modell.Trim

                ' BSKDFB 'L' is shown as "På lager" and 'F' as "Forventet".
                If DirectCast(dataReader2("BSKDFB"), Object).ToString.Trim = "L" Then
                    item.Ankommetstatus = "På lager"
                ElseIf DirectCast(dataReader2("BSKDFB"), Object).ToString.Trim = "F" Then
                    item.Ankommetstatus = "Forventet"
                Else
                    item.Ankommetstatus = "-"
                End If


                toreturn.Add(item)
            End While
            dataReader2.close
            dataReader2 = Nothing
        End Using

        Return toreturn
    End Function

    ''' <summary>
    ''' Same query and mapping as HentAlleLager, limited to BBKDFB 'B' or 'N' and to the first six
    ''' rows in descending sortcolumn order.
    ''' </summary>
    Public Shared Function PaaLagerSiste10(server As Iseries.Server) As List(Of LagerListeEnhet)
        Dim toreturn As New List(Of LagerListeEnhet)

        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""
        Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""
        Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""

        Dim cmdtext As String = ""


        ' This is the HentAlleLager statement with a narrower BBKDFB list and a FETCH FIRST
        ' clause. The clause follows ORDER BY, so it keeps the top of the sorted rows.
        cmdtext = "select case when BSKDFB='L' then L.LIDTFB when BSKDFB='F' then L.LFLIFB end sortcolumn,BSKDFB,BREGFB,BENRFB,BMRKFB,BMKDFB,BMBTFB,BMARFB,BKMSFB,BBKDFB,L.LFPRFB,L.LIDTFB,L.LFLIFB,L.LSKIFB,L.LKKDFB,ifnull(RKTOFR,0) kundenr,ifnull(RNVNFR,' ') kundenavn,ifnull(B.XTXTFB,' ') merkbet, ifnull(C.XTXTFB,' ') modbet from " & Breg_Lib & " RIGHT OUTER JOIN " & Blag_Lib & " L ON L.LREGFB=BREGFB and L.LSEQFB=BSLSFB LEFT OUTER JOIN " & Resk_Lib & " ON RKTOFR=BENRFB LEFT OUTER JOIN " & Bkod_Lib & " B ON B.XKEYFB=BMRKFB and B.XTYPFB='J' LEFT OUTER JOIN " & Bkod_Lib & " C ON C.XKEYFB=BMKDFB and C.XTYPFB='A' where (BSKDFB='L' or BSKDFB='F') AND (BBKDFB='B' or BBKDFB='N') and BKODFB <> 'U' order by sortcolumn desc FETCH FIRST 6 ROWS ONLY "

        Using cmd2 As New iDB2Command
            cmd2.CommandText = cmdtext
            cmd2.Connection = server.Connection
            Dim dataReader2 As iDB2DataReader = cmd2.ExecuteReader
            While dataReader2.read
                Dim item As New LagerListeEnhet
                ' The mapping matches HentAlleLager, including the untrimmed Regnr and BMKDFB in
                ' Modell.
                item.Regnr = DirectCast(dataReader2("BREGFB"), Object).ToString
                item.Merke = DirectCast(dataReader2("BMRKFB"), Object).ToString
                item.Modell = DirectCast(dataReader2("BMKDFB"), Object).ToString
                item.Aarsmodell = DirectCast(dataReader2("BMARFB"), Object).ToString
                item.Forventetsalgspris = DirectCast(dataReader2("LFPRFB"), Object).ToString
                item.Ankommet = DirectCast(dataReader2("LIDTFB"), Object).ToString
                item.Forventet = DirectCast(dataReader2("LFLIFB"), Object).ToString
                item.Bilkode = DirectCast(dataReader2("BBKDFB"), Object).ToString
                item.Kmstand = DirectCast(dataReader2("BKMSFB"), Object).ToString
                item.SisteEier = DirectCast(dataReader2("kundenavn"), Object).ToString.Trim
                item.SisteEierKundenr = DirectCast(dataReader2("kundenr"), Object).ToString.Trim
                item.LagerStatus = DirectCast(dataReader2("LKKDFB"), Object).ToString.Trim
                item.Lstatuskode = DirectCast(dataReader2("BSKDFB"), Object).ToString.Trim
                item.Merkebetegnelse = DirectCast(dataReader2("merkbet"), Object).ToString.Trim
                item.Modellbetegnelse = DirectCast(dataReader2("modbet"), Object).ToString.Trim
                If item.Merkebetegnelse.Trim = "" Then item.Merkebetegnelse = item.Merke.Trim
                If item.Modellbetegnelse.Trim = "" Then item.Modellbetegnelse = item.Modell.Trim

                If DirectCast(dataReader2("BSKDFB"), Object).ToString.Trim = "L" Then
                    item.Ankommetstatus = "På lager"
                ElseIf DirectCast(dataReader2("BSKDFB"), Object).ToString.Trim = "F" Then
                    item.Ankommetstatus = "Forventet"
                Else
                    item.Ankommetstatus = "-"
                End If


                toreturn.Add(item)
            End While
            dataReader2.close
            dataReader2 = Nothing
        End Using

        Return toreturn
    End Function
    ''' <summary>
    ''' Returns the five sales with the highest SSDTFB. The filter on s.skodfb drops cars with no
    ''' BSLG row. Because the BREG conditions sit in the ON clause, only sales whose car has BBKDFB
    ''' 'N' or 'B' and BKODFB not 'U' remain.
    ''' </summary>
    Public Shared Function SolgtSiste10(server As Iseries.Server) As List(Of SolgtEnhet)

        Dim toreturn As New List(Of SolgtEnhet)

        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Bslg_Lib As String = SystemSettings.LibPath & ".BSLG"""
        Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""
        Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""
        Dim Bhhd_Lib As String = SystemSettings.LibPath & ".BHHD"""


        Dim cmdtext As String = ""


        ' The BHHD join is a left join limited to ptypfb 'F'. A sale without such an invoice row
        ' stays in the result, and its fakturanr reads as "". ifnull turns missing BKOD texts into
        ' '' for mbet and modbet, which triggers the fallbacks below.
        cmdtext = "select f.plnrfb lagernr, f.pfnrfb fakturanr,f.ptypfb fakturakode, f.pftpfb fakturatype, f.pbkdfb bilkode, substr(D.XTXTFB,0,24) solgtav, s.SSASFB solgtav_id, s.SSDTFB solgtdato, b.bregfb, b.bmrkfb, b.bmkdfb, b.bmbtfb, b.bmarfb, b.bbkdfb, k.rktofr, k.rnvnfr, s.ssdtfb, s.sfakfb, s.sefnfb, f.psknfb salgskanal, ifnull(m.XTXTFB,'') mbet,ifnull(mm.XTXTFB,'') modbet from " & Bslg_Lib & " s right join " & Breg_Lib & " b on b.bregfb=s.sregfb and b.bkodfb <> 'U' and (b.bbkdfb = 'N' or b.bbkdfb = 'B') left join " & Bhhd_Lib & " f on f.pfnrfb=s.sefnfb and f.ptypfb = 'F'left join " & Resk_Lib & " k on k.rktofr=s.sfakfb left join " & Bkod_Lib & " m ON m.XKEYFB=b.BMRKFB and m.XTYPFB='J' left join " & Bkod_Lib & " mm ON mm.XKEYFB=b.BMKDFB and mm.XTYPFB='A' LEFT OUTER JOIN " & Bkod_Lib & " D ON D.XKEYFB=S.SSASFB and D.XTYPFB='AA' where s.skodfb <> 'U' order by s.ssdtfb desc FETCH FIRST 5 ROWS ONLY"
        Using cmd2 As New iDB2Command


            cmd2.CommandText = cmdtext
            cmd2.Connection = server.Connection

            Dim dataReader2 As iDB2DataReader
            dataReader2 = cmd2.ExecuteReader

            While dataReader2.read
                Dim item As New SolgtEnhet


                ' Regnr, Merkebetegnelse, Modellbetegnelse and Aarsmodell are not trimmed, while
                ' Merke and Modell are.
                item.Regnr = DirectCast(dataReader2("BREGFB"), Object).ToString
                item.Merke = DirectCast(dataReader2("BMRKFB"), Object).ToString.Trim
                item.Modell = DirectCast(dataReader2("BMKDFB"), Object).ToString.Trim
                item.Merkebetegnelse = DirectCast(dataReader2("mbet"), Object).ToString
                item.Modellbetegnelse = DirectCast(dataReader2("modbet"), Object).ToString

                ' A blank text falls back to the trimmed code read above. A brand with no BKOD
                ' type 'J' text therefore shows its BMRKFB code.
                If item.Merkebetegnelse.Trim = "" Then
                    item.Merkebetegnelse = item.Merke
                End If
                If item.Modellbetegnelse.Trim = "" Then
                    item.Modellbetegnelse = item.Modell
                End If

                item.Aarsmodell = DirectCast(dataReader2("BMARFB"), Object).ToString

                item.KundenavnSolgtTil = DirectCast(dataReader2("RNVNFR"), Object).ToString.Trim
                ' KundenrSolgtTil comes from RKTOFR, so it is "" when RESK has no row.
                ' HentSolgtListe uses SFAKFB here instead.
                item.KundenrSolgtTil = DirectCast(dataReader2("RKTOFR"), Object).ToString.Trim
                ' solgtdato is the alias for s.SSDTFB, the same column the result is ordered by.
                item.Solgtdato = DirectCast(dataReader2("solgtdato"), Object).ToString.Trim
                item.SolgtAv = DirectCast(dataReader2("solgtav"), Object).ToString.Trim
                item.SolgtAvId = DirectCast(dataReader2("solgtav_id"), Object).ToString.Trim
                item.BilType = DirectCast(dataReader2("BBKDFB"), Object).ToString.Trim
                item.Fakturanr = DirectCast(dataReader2("fakturanr"), Object).ToString.Trim

                toreturn.Add(item)
            End While
            dataReader2.close
            dataReader2 = Nothing
        End Using

        Return toreturn


    End Function
    ''' <summary>
    ''' Cars with BSKDFB 'L' or 'F', joined on registration number only, so one item per BLAG row of
    ''' a car. Values keep column padding.
    ''' </summary>
    Public Function HentLagerListeAlle(server As Iseries.Server) As List(Of LagerListeEnhet)
        Dim toreturn As New List(Of LagerListeEnhet)
        Using cmd As New iDB2Command
            Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
            Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""
            ' This matches HentLagerListe with the status fixed to 'L' or 'F', but it also selects
            ' BMRKFB and the two BLAG dates.
            cmd.CommandText = "select BREGFB,BMRKFB,BMBTFB,BMARFB,LFPRFB,LIDTFB,LFLIFB from " & Breg_Lib & ", " & Blag_Lib & " where (BSKDFB='L' or BSKDFB='F') AND LREGFB=BREGFB"
            cmd.Connection = server.Connection
            Dim dataReader As iDB2DataReader = cmd.ExecuteReader
            While dataReader.read
                Dim item As New LagerListeEnhet
                ' All values are stored untrimmed.
                item.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString
                item.Merke = DirectCast(dataReader("BMRKFB"), Object).ToString
                item.Modell = DirectCast(dataReader("BMBTFB"), Object).ToString
                item.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString
                item.Forventetsalgspris = DirectCast(dataReader("LFPRFB"), Object).ToString
                item.Ankommet = DirectCast(dataReader("LIDTFB"), Object).ToString
                item.Forventet = DirectCast(dataReader("LFLIFB"), Object).ToString
                toreturn.Add(item)
            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function

    ''' <summary>
    ''' One item per car, using the BLAG row of its current sequence, with BBKDFB 'B' or 'N',
    ''' ordered by brand. There is no fallback for missing BKOD texts, so Merkebetegnelse and
    ''' Modellbetegnelse are "" when BKOD has no row.
    ''' </summary>
    Public Function BilerPaaLager(server As Iseries.Server) As List(Of LagerListeEnhet)

        Dim toreturn As New List(Of LagerListeEnhet)

        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""
        Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""
        Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""

        Dim cmdtext As String = ""

        ' BREG and BLAG are comma-joined with LREGFB=BREGFB and LSEQFB=BSLSFB in the WHERE, which
        ' is an inner join on the current sequence. There is no BKODFB condition, unlike
        ' HentAlleLager. Within each brand, rows are ordered by sequence, highest first.
        cmdtext = "select BSKDFB,BREGFB,BENRFB,BMRKFB,BMBTFB,BMARFB,BKMSFB,BBKDFB,LFPRFB,LIDTFB,LFLIFB,LSKIFB,LKKDFB,RKTOFR,RNVNFR,B.XTXTFB merkbet, C.XTXTFB modbet from " & Breg_Lib & ", " & Blag_Lib & " LEFT OUTER JOIN " & Resk_Lib & " ON RKTOFR=BENRFB LEFT OUTER JOIN " & Bkod_Lib & " B ON B.XKEYFB=BMRKFB and B.XTYPFB='J' LEFT OUTER JOIN " & Bkod_Lib & " C ON C.XKEYFB=BMKDFB and C.XTYPFB='A' where (BSKDFB='L' or BSKDFB='F') AND (LREGFB=BREGFB and LSEQFB=BSLSFB and (BBKDFB='B' or BBKDFB='N')) order by BMRKFB asc, LSEQFB desc "

        Using cmd As New iDB2Command
            cmd.CommandText = cmdtext
            cmd.Connection = server.Connection

            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader

            While dataReader.read
                Dim item As New LagerListeEnhet


                item.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString
                item.Merke = DirectCast(dataReader("BMRKFB"), Object).ToString
                item.Modell = DirectCast(dataReader("BMBTFB"), Object).ToString
                item.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString
                item.Forventetsalgspris = DirectCast(dataReader("LFPRFB"), Object).ToString
                item.Ankommet = DirectCast(dataReader("LIDTFB"), Object).ToString
                item.Forventet = DirectCast(dataReader("LFLIFB"), Object).ToString
                item.Bilkode = DirectCast(dataReader("BBKDFB"), Object).ToString
                item.Kmstand = DirectCast(dataReader("BKMSFB"), Object).ToString
                ' RNVNFR and RKTOFR are read without ifnull, so both are "" when RESK has no row.
                item.SisteEier = DirectCast(dataReader("RNVNFR"), Object).ToString.Trim
                item.SisteEierKundenr = DirectCast(dataReader("RKTOFR"), Object).ToString.Trim
                item.LagerStatus = DirectCast(dataReader("LKKDFB"), Object).ToString.Trim
                item.Merkebetegnelse = DirectCast(dataReader("merkbet"), Object).ToString.Trim
                item.Modellbetegnelse = DirectCast(dataReader("modbet"), Object).ToString.Trim

                ' BSKDFB is mapped to display text the same way as in HentAlleLager.
                If DirectCast(dataReader("BSKDFB"), Object).ToString.Trim = "L" Then
                    item.Ankommetstatus = "På lager"
                ElseIf DirectCast(dataReader("BSKDFB"), Object).ToString.Trim = "F" Then
                    item.Ankommetstatus = "Forventet"
                Else
                    item.Ankommetstatus = "-"
                End If


                toreturn.Add(item)
            End While
            dataReader.close
            dataReader = Nothing
        End Using

        Return toreturn
    End Function

    ''' <summary>
    ''' Fills the passed LagerListeEnhet from the current BLAG row of the car with lle.Regnr and
    ''' returns that same instance. With no matching row the object comes back unchanged. With
    ''' several rows each one overwrites the fields, and the last read wins. A Nothing lle throws.
    ''' </summary>
    Public Function HentLagerListeNyeBil(lle As LagerListeEnhet, server As Iseries.Server) As LagerListeEnhet
        Using cmd As New iDB2Command
            Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
            Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""
            Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""
            Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""
            ' The filter BREGFB=@regnr keeps only the requested car. Together with the
            ' current-sequence join and BBKDFB 'N', it normally yields one row. When there are
            ' more, the ORDER BY decides which row is read last and therefore wins.
            cmd.CommandText = "select ifnull(BREGFB,'') BREGFB,BENRFB,BMRKFB,BMKDFB,BMBTFB,BMARFB,BKMSFB,BBKDFB,BSKDFB,BCHNFB,L.LLSTFB,L.LFPRFB,L.LIDTFB,L.LFLIFB,L.LSKIFB,L.LKKDFB,L.LRASFB,L.LRTDFB,L.LINPFB,LB01FB,ifnull(RKTOFR,0) RKTOFR,ifnull(RNVNFR,' ') RNVNFR,ifnull(B.XTXTFB,' ') merkbet,  ifnull(C.XTXTFB,' ') modbet from " & Breg_Lib & " RIGHT OUTER JOIN " & Blag_Lib & " L ON L.LREGFB=BREGFB AND L.LSEQFB=BSLSFB LEFT OUTER JOIN " & Resk_Lib & " ON RKTOFR=BENRFB LEFT OUTER JOIN " & Bkod_Lib & " B ON B.XKEYFB=BMRKFB and B.XTYPFB='J' LEFT OUTER JOIN " & Bkod_Lib & " C ON C.XKEYFB=BMKDFB and C.XTYPFB='A' where (BSKDFB='L' or BSKDFB='F') AND (BBKDFB='N') and BKODFB <> 'U' and BREGFB=@regnr order by BMRKFB asc, L.LSEQFB desc "
            ' A Nothing Regnr is sent as "".
            cmd.Parameters.AddWithValue("@regnr", If(lle.Regnr, ""))
            cmd.Connection = server.Connection

            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader

            While dataReader.read
                ' Regnr is replaced by the trimmed BREGFB, so a padded value passed in comes back
                ' without trailing blanks.
                lle.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString.Trim
                lle.Merke = DirectCast(dataReader("BMRKFB"), Object).ToString.Trim
                lle.Modell = DirectCast(dataReader("BMBTFB"), Object).ToString.Trim
                lle.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString.Trim
                lle.Forventetsalgspris = DirectCast(dataReader("LFPRFB"), Object).ToString.Trim
                lle.Ankommet = DirectCast(dataReader("LIDTFB"), Object).ToString.Trim
                lle.Forventet = DirectCast(dataReader("LFLIFB"), Object).ToString.Trim
                lle.Bilkode = DirectCast(dataReader("BBKDFB"), Object).ToString.Trim
                lle.LagerStatus = DirectCast(dataReader("LKKDFB"), Object).ToString.Trim
                lle.Lstatuskode = DirectCast(dataReader("BSKDFB"), Object).ToString.Trim
                ' Lagersted and Chassis are filled here. SisteEier and Kmstand are not assigned,
                ' although the query selects RNVNFR and BKMSFB.
                lle.Lagersted = DirectCast(dataReader("LLSTFB"), Object).ToString.Trim
                lle.Chassis = DirectCast(dataReader("BCHNFB"), Object).ToString.Trim
                lle.Merkebetegnelse = DirectCast(dataReader("merkbet"), Object).ToString.Trim
                lle.Modellbetegnelse = DirectCast(dataReader("modbet"), Object).ToString.Trim
                ' Only Modellbetegnelse falls back to the model. An empty Merkebetegnelse stays
                ' empty.
                If lle.Modellbetegnelse = "" Then
                    lle.Modellbetegnelse = lle.Modell
                End If
                lle.ReserverAv = DirectCast(dataReader("LRASFB"), Object).ToString.Trim
                lle.ReservertTil = DirectCast(dataReader("LRTDFB"), Object).ToString.Trim
                ' Innpris and Engangsavgift take the reader's object through an implicit
                ' conversion, which a database null cannot pass.
                lle.Innpris = DirectCast(dataReader("LINPFB"), Object)
                lle.Engangsavgift = DirectCast(dataReader("LB01FB"), Object)

            End While
            dataReader.close
            dataReader = Nothing
        End Using
        ' The same instance is returned, so the caller's own reference already carries the new
        ' values.
        Return lle
    End Function
    ''' <summary>
    ''' Same lookup for BBKDFB 'B', also filling GjeldendeSekvens, colour codes and Innpris. Modell
    ''' takes BMKDFB and Modellbeskrivelse takes BMBTFB. Fields read without Trim keep the column
    ''' padding.
    ''' </summary>
    Public Function HentLagerListeBrukteBil(lle As LagerListeEnhet, server As Iseries.Server) As LagerListeEnhet


        Using cmd As New iDB2Command
            Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
            Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""
            Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""
            Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""
            ' Besides the BBKDFB 'B' filter, this statement adds LSEQFB and the colour columns.
            ' Compared with HentLagerListeNyeBil it drops LLSTFB, LRASFB, LRTDFB and LB01FB.
            cmd.CommandText = "select ifnull(BREGFB,'') BREGFB,BENRFB,BMRKFB,BMKDFB,BMBTFB,BMARFB,BFKUFB,BFKIFB,BKMSFB,BBKDFB,BSKDFB,L.LSEQFB,L.LFPRFB,L.LIDTFB,L.LFLIFB,L.LSKIFB,L.LKKDFB,L.LINPFB,ifnull(RKTOFR,0) RKTOFR,ifnull(RNVNFR,' ') RNVNFR,ifnull(B.XTXTFB,' ') merkbet, ifnull(C.XTXTFB,' ') modbet from " & Breg_Lib & " RIGHT OUTER JOIN " & Blag_Lib & " L ON L.LREGFB=BREGFB AND L.LSEQFB=BSLSFB LEFT OUTER JOIN " & Resk_Lib & " ON RKTOFR=BENRFB LEFT OUTER JOIN " & Bkod_Lib & " B ON B.XKEYFB=BMRKFB and B.XTYPFB='J' LEFT OUTER JOIN " & Bkod_Lib & " C ON C.XKEYFB=BMKDFB and C.XTYPFB='A' where (BSKDFB='L' or BSKDFB='F') AND (BBKDFB='B') and BKODFB <> 'U' and BREGFB=@regnr order by BMRKFB asc, L.LSEQFB desc "
            ' A Nothing Regnr is sent as "", as in the 'N' lookup.
            cmd.Parameters.AddWithValue("@regnr", If(lle.Regnr, ""))

            cmd.Connection = server.Connection

            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader

            While dataReader.read
                ' Regnr, Merke, Modellbeskrivelse, Aarsmodell, the price, the dates, Bilkode and
                ' Kmstand stay untrimmed here, whereas HentLagerListeNyeBil trims them.
                lle.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString
                lle.Merke = DirectCast(dataReader("BMRKFB"), Object).ToString
                ' Modell takes the trimmed code BMKDFB, because it is the fallback for
                ' Modellbetegnelse below.
                lle.Modell = DirectCast(dataReader("BMKDFB"), Object).ToString.Trim
                lle.Modellbeskrivelse = DirectCast(dataReader("BMBTFB"), Object).ToString
                lle.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString
                lle.Forventetsalgspris = DirectCast(dataReader("LFPRFB"), Object).ToString
                lle.Ankommet = DirectCast(dataReader("LIDTFB"), Object).ToString
                lle.Forventet = DirectCast(dataReader("LFLIFB"), Object).ToString
                lle.Bilkode = DirectCast(dataReader("BBKDFB"), Object).ToString
                lle.Kmstand = DirectCast(dataReader("BKMSFB"), Object).ToString
                lle.SisteEier = DirectCast(dataReader("RNVNFR"), Object).ToString.Trim
                lle.SisteEierKundenr = DirectCast(dataReader("RKTOFR"), Object).ToString.Trim
                lle.LagerStatus = DirectCast(dataReader("LKKDFB"), Object).ToString.Trim
                lle.Merkebetegnelse = DirectCast(dataReader("merkbet"), Object).ToString.Trim
                lle.Modellbetegnelse = DirectCast(dataReader("modbet"), Object).ToString.Trim
                lle.Lstatuskode = DirectCast(dataReader("BSKDFB"), Object).ToString.Trim
                lle.Innpris = DirectCast(dataReader("LINPFB"), Object).ToString.Trim
                lle.GjeldendeSekvens = DirectCast(dataReader("LSEQFB"), Object).ToString.Trim
                lle.FargeKodeUtvendig = DirectCast(dataReader("BFKUFB"), Object).ToString.Trim
                lle.FargeKodeInnvendig = DirectCast(dataReader("BFKIFB"), Object).ToString.Trim
                ' A car without a BKOD type 'A' text gets its model code as Modellbetegnelse.
                If lle.Modellbetegnelse = "" Then
                    lle.Modellbetegnelse = lle.Modell
                End If
            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return lle
    End Function
    ''' <summary>
    ''' Lists cars with BSKDFB 'L' or 'F', BBKDFB B, U, D or E, and BKODFB not 'U', each with the
    ''' BLAG row of its current sequence, ordered by brand.
    ''' </summary>
    Public Function HentLagerListeBrukte(server As Iseries.Server) As List(Of LagerListeEnhet)
        Dim toreturn As New List(Of LagerListeEnhet)
        Using cmd As New iDB2Command
            Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
            Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""
            Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""
            Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""
            Dim Bhst_Lib As String = SystemSettings.LibPath & ".BHST"""
            ' The right join keeps BLAG rows, but the WHERE on BSKDFB, BBKDFB and BKODFB drops
            ' those without a BREG match. What remains is one row per car, for its current
            ' sequence.
            cmd.CommandText = "select ifnull(BREGFB,'') BREGFB,BENRFB,BCHNFB,BMRKFB,BMKDFB,BMBTFB,BMARFB,BNNRFB,BFRGFB, BKMSFB,BBKDFB,BSKDFB, BFKUFB fargeutv, BFKIFB fargeinnv, L.LSEQFB,L.LRTDFB,L.LRASFB,L.LFPRFB,L.LIDTFB,L.LFLIFB, L.LSKIFB,L.LKKDFB,L.LINPFB, L.LB01FB, ifnull(RKTOFR,0) RKTOFR,ifnull(RNVNFR,' ') RNVNFR,ifnull(B.XTXTFB,' ') merkbet,  ifnull(C.XTXTFB,' ') modbet from " & Breg_Lib & " RIGHT OUTER JOIN " & Blag_Lib & " L ON L.LREGFB=BREGFB AND BSLSFB=L.LSEQFB LEFT OUTER JOIN " & Resk_Lib & " ON RKTOFR=BENRFB LEFT OUTER JOIN " & Bkod_Lib & " B ON B.XKEYFB=BMRKFB and B.XTYPFB='J' LEFT OUTER JOIN " & Bkod_Lib & " C ON C.XKEYFB=BMKDFB and C.XTYPFB='A' where (BSKDFB='L' or BSKDFB='F') AND (BBKDFB='B' OR BBKDFB='U' OR BBKDFB='D' OR BBKDFB='E') and BKODFB <> 'U' order by BMRKFB asc, L.LSEQFB desc "

            cmd.Connection = server.Connection

            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader

            While dataReader.read
                Dim l As New LagerListeEnhet
                ' Regnr, Merke, Modellbeskrivelse, Aarsmodell, the price, the dates, Bilkode and
                ' Kmstand stay untrimmed. The other fields below are trimmed.
                l.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString
                l.Merke = DirectCast(dataReader("BMRKFB"), Object).ToString
                l.Modell = DirectCast(dataReader("BMKDFB"), Object).ToString.Trim
                l.Modellbeskrivelse = DirectCast(dataReader("BMBTFB"), Object).ToString
                l.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString
                l.Forventetsalgspris = DirectCast(dataReader("LFPRFB"), Object).ToString
                l.Ankommet = DirectCast(dataReader("LIDTFB"), Object).ToString
                l.Forventet = DirectCast(dataReader("LFLIFB"), Object).ToString
                l.Bilkode = DirectCast(dataReader("BBKDFB"), Object).ToString
                l.Kmstand = DirectCast(dataReader("BKMSFB"), Object).ToString
                l.SisteEier = DirectCast(dataReader("RNVNFR"), Object).ToString.Trim
                l.SisteEierKundenr = DirectCast(dataReader("RKTOFR"), Object).ToString.Trim
                l.LagerStatus = DirectCast(dataReader("LKKDFB"), Object).ToString.Trim
                l.Merkebetegnelse = DirectCast(dataReader("merkbet"), Object).ToString.Trim
                l.Modellbetegnelse = DirectCast(dataReader("modbet"), Object).ToString.Trim
                l.Lstatuskode = DirectCast(dataReader("BSKDFB"), Object).ToString.Trim
                l.Chassis = DirectCast(dataReader("BCHNFB"), Object).ToString.Trim
                ' Ankommetstatus gets the raw BSKDFB code here, not the text HentAlleLager maps it
                ' to.
                l.Ankommetstatus = DirectCast(dataReader("BSKDFB"), Object).ToString.Trim

                If l.Modellbetegnelse = "" Then
                    l.Modellbetegnelse = l.Modell
                End If

                ' This mapping fills reservation, sequence, colours, fee, key number, first
                ' registration and purchase price, more fields than any other list method.
                l.ReserverAv = DirectCast(dataReader("LRASFB"), Object).ToString.Trim
                l.ReservertTil = DirectCast(dataReader("LRTDFB"), Object).ToString.Trim
                l.GjeldendeSekvens = DirectCast(dataReader("LSEQFB"), Object).ToString.Trim
                l.FargeKodeInnvendig = DirectCast(dataReader("fargeinnv"), Object).ToString.Trim
                l.FargeKodeUtvendig = DirectCast(dataReader("fargeutv"), Object).ToString.Trim
                l.Engangsavgift = DirectCast(dataReader("LB01FB"), Object).ToString.Trim
                l.Nokkelnr = DirectCast(dataReader("BNNRFB"), Object).ToString.Trim
                l.ForsteRegDato = DirectCast(dataReader("BFRGFB"), Object).ToString.Trim
                l.Innpris = DirectCast(dataReader("LINPFB"), Object).ToString.Trim

                toreturn.Add(l)

            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function
    ''' <summary>
    ''' Counts cars with BSKDFB 'L' or 'F' per brand, for the comma-separated BBKDFB codes in
    ''' biltype, largest count first.
    ''' </summary>
    Public Function HentLagerListeMerker(biltype As String, server As Iseries.Server) As List(Of BilmerkeListeItem)


        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""
        Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""
        Dim Bhhd_Lib As String = SystemSettings.LibPath & ".BHHD"""


        ' Pieces are not trimmed. "N,B" gives (BBKDFB=@biltype0 or BBKDFB=@biltype1), while "N, B"
        ' compares against " B". An empty biltype still yields one empty piece and one parameter,
        ' and Nothing throws.
        Dim biltypearray As String() = biltype.Split(","c)
        ' datotekst collects the OR group for the BBKDFB codes. For example, "N,B,U" gives
        ' "(BBKDFB=@biltype0 or BBKDFB=@biltype1 or BBKDFB=@biltype2)".
        Dim datotekst As String = "("

        Dim n As Integer = 0
        For Each dato As String In biltypearray
            ' The group equals "(" only before the first code is added. That check is how the
            ' first piece is told apart from the rest.
            If datotekst = "(" Then
                datotekst = datotekst & "BBKDFB=@biltype" & n
            Else

                datotekst = datotekst & " or BBKDFB=@biltype" & n
            End If
            n += 1
        Next
        ' The closing parenthesis makes the group a single condition, so its ORs cannot bind to
        ' the surrounding ANDs.
        datotekst = datotekst & ")"


        Dim toreturn As New List(Of BilmerkeListeItem)

        Using cmd2 As New iDB2Command
            ' The brand code and the BKOD key are compared in upper case, and grouping uses the
            ' upper-case name, so codes that differ only by case count together. The right join
            ' keeps only the BLAG row whose sequence equals BSLSFB.
            cmd2.CommandText = "select case when ifnull(UPPER(K.XTXTFB),'') = '' then UPPER(B.BMRKFB) else UPPER(K.XTXTFB) end merke, count(*) as n from " & Breg_Lib & " B right outer join " & Blag_Lib & " L on L.LREGFB=B.BREGFB and L.LSEQFB=B.BSLSFB left outer join " & Bkod_Lib & " K on UPPER(XKEYFB)=UPPER(B.BMRKFB) and K.XTYPFB='J' where (BSKDFB='L' or BSKDFB='F') and " & datotekst & " and BKODFB <> 'U' group by case when ifnull(UPPER(K.XTXTFB),'') = '' then UPPER(B.BMRKFB) else UPPER(K.XTXTFB) end order by n desc"
            ' n is reused. Parameters are added with the same names and in the same order as the
            ' placeholders built above.
            For n = 0 To biltypearray.Length - 1
                cmd2.Parameters.AddWithValue("@biltype" & n, biltypearray(n))
            Next

            cmd2.Connection = server.Connection


            ' Each grouped row gives one BilmerkeListeItem, in the count order the SQL returns.
            Dim dataReader As iDB2DataReader = cmd2.ExecuteReader
            While dataReader.Read
                Using cmd3 As New iDB2Command
                    Dim item As New BilmerkeListeItem
                    ' The count reaches the Integer property through an implicit conversion from
                    ' the reader's object.
                    item.Antallet = DirectCast(dataReader("n"), Object)
                    ' Merke is trimmed and upper-cased again, matching the upper-case grouping, so
                    ' a brand text "Abc" ends up as "ABC".
                    item.Merke = DirectCast(dataReader("merke"), Object).ToString.Trim.ToUpper
                    toreturn.Add(item)
                End Using
            End While
            dataReader.Close()
            dataReader = Nothing
        End Using

        Return toreturn
    End Function
    ''' <summary>
    ''' Lists cars with BSKDFB 'L' or 'F', BBKDFB 'N' and BKODFB not 'U', each with the BLAG row of
    ''' its current sequence. Modellbetegnelse falls back to BMKDFB when BKOD has no type 'A' text.
    ''' </summary>
    Public Function HentLagerListeNye(server As Iseries.Server) As List(Of LagerListeEnhet)
        Dim toreturn As New List(Of LagerListeEnhet)
        Using cmd As New iDB2Command
            Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
            Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""
            Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""
            ' The right join on BSLSFB=L.LSEQFB keeps the BLAG row of each car's current sequence.
            ' Repeating LREGFB=BREGFB in the WHERE, together with the BREG filters, drops BLAG
            ' rows that have no car. There is no ORDER BY.
            cmd.CommandText = "select BREGFB,BMRKFB,BMKDFB,BMBTFB,BMARFB,BBKDFB,BSKDFB,BCHNFB, BFKUFB futvkode, BFKIFB finnvkode, LSEQFB,LFPRFB,LIDTFB,LFLIFB,LLSTFB,LKKDFB,LRASFB,LRTDFB,LINPFB,LB01FB,B.XTXTFB merkbet, C.XTXTFB modbet from " & Breg_Lib & " RIGHT OUTER JOIN " & Blag_Lib & " L ON L.LREGFB=BREGFB AND BSLSFB=L.LSEQFB  LEFT OUTER JOIN " & Bkod_Lib & " B ON B.XKEYFB=BMRKFB and B.XTYPFB='J'  LEFT OUTER JOIN " & Bkod_Lib & " C ON C.XKEYFB=BMKDFB and C.XTYPFB='A' where (BSKDFB='L' or BSKDFB='F') AND (LREGFB=BREGFB and BBKDFB='N') and BKODFB <> 'U' "
            cmd.Connection = server.Connection

            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader
            While dataReader.read
                Dim item As New LagerListeEnhet
                ' Every value in this mapping is trimmed.
                item.GjeldendeSekvens = DirectCast(dataReader("LSEQFB"), Object).ToString.Trim
                item.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString.Trim
                item.Merke = DirectCast(dataReader("BMRKFB"), Object).ToString.Trim
                item.Modell = DirectCast(dataReader("BMKDFB"), Object).ToString.Trim
                item.Modellbetegnelse = DirectCast(dataReader("modbet"), Object).ToString.Trim
                If item.Modellbetegnelse.Trim = "" Then
                    item.Modellbetegnelse = item.Modell
                End If
                ' Modell holds the code BMKDFB and Modellbeskrivelse holds BMBTFB.
                item.Modellbeskrivelse = DirectCast(dataReader("BMBTFB"), Object).ToString.Trim
                item.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString.Trim
                item.Forventetsalgspris = DirectCast(dataReader("LFPRFB"), Object).ToString.Trim
                item.Ankommet = DirectCast(dataReader("LIDTFB"), Object).ToString.Trim
                item.Forventet = DirectCast(dataReader("LFLIFB"), Object).ToString.Trim
                item.Bilkode = DirectCast(dataReader("BBKDFB"), Object).ToString.Trim
                item.LagerStatus = DirectCast(dataReader("LKKDFB"), Object).ToString.Trim
                item.Lstatuskode = DirectCast(dataReader("BSKDFB"), Object).ToString.Trim
                item.Lagersted = DirectCast(dataReader("LLSTFB"), Object).ToString.Trim
                item.Chassis = DirectCast(dataReader("BCHNFB"), Object).ToString.Trim
                item.Merkebetegnelse = DirectCast(dataReader("merkbet"), Object).ToString.Trim
                item.FargeKodeInnvendig = DirectCast(dataReader("finnvkode"), Object).ToString.Trim
                item.FargeKodeUtvendig = DirectCast(dataReader("futvkode"), Object).ToString.Trim
                item.ReserverAv = DirectCast(dataReader("LRASFB"), Object).ToString.Trim
                item.ReservertTil = DirectCast(dataReader("LRTDFB"), Object).ToString.Trim
                item.Innpris = DirectCast(dataReader("LINPFB"), Object).ToString.Trim
                item.Engangsavgift = DirectCast(dataReader("LB01FB"), Object).ToString.Trim
                toreturn.Add(item)
            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function
    ''' <summary>
    ''' Lists cars with BBKDFB 'N' and BKODFB not 'U'. An empty or Nothing lagerstatus allows BSKDFB
    ''' 'L' and 'F'. Any other value is upper-cased and trimmed and must match exactly. An empty
    ''' merkekoder list applies no brand filter, and Nothing for it throws.
    ''' </summary>
    Public Function HentLagerListeNye(merkekoder As List(Of String), server As Iseries.Server, Optional lagerstatus As String = "") As List(Of LagerListeEnhet)
        Dim toreturn As New List(Of LagerListeEnhet)
        Using cmd As New iDB2Command
            Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
            Dim Blag_Lib As String = SystemSettings.LibPath & ".BLAG"""
            Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""

            ' A Nothing lagerstatus compares equal to "" in Visual Basic. It therefore takes this
            ' branch, and ToUpper is never called on Nothing.
            If lagerstatus = "" Then
                ' BREG and BLAG are joined on registration number only, so a car appears once for
                ' each of its BLAG rows.
                cmd.CommandText = "select BREGFB,BMRKFB,BMBTFB,BMARFB,BBKDFB,BSKDFB,BCHNFB,LSEQFB,LFPRFB,LIDTFB,LFLIFB,LLSTFB,LINPFB,LB01FB,B.XTXTFB merkbet, C.XTXTFB modbet from " & Breg_Lib & ", " & Blag_Lib & " LEFT OUTER JOIN " & Bkod_Lib & " B ON B.XKEYFB=BMRKFB and B.XTYPFB='J' LEFT OUTER JOIN " & Bkod_Lib & " C ON C.XKEYFB=BMKDFB and C.XTYPFB='A' where (BSKDFB='L' or BSKDFB='F') AND (LREGFB=BREGFB and BBKDFB='N') and BKODFB <> 'U' "
            Else
                cmd.CommandText = "select BREGFB,BMRKFB,BMBTFB,BMARFB,BBKDFB,BSKDFB,BCHNFB,LSEQFB,LFPRFB,LIDTFB,LFLIFB,LLSTFB,LINPFB,LB01FB,B.XTXTFB merkbet, C.XTXTFB modbet from " & Breg_Lib & ", " & Blag_Lib & " LEFT OUTER JOIN " & Bkod_Lib & " B ON B.XKEYFB=BMRKFB and B.XTYPFB='J' LEFT OUTER JOIN " & Bkod_Lib & " C ON C.XKEYFB=BMKDFB and C.XTYPFB='A' where (BSKDFB=@lagerstatus) AND (LREGFB=BREGFB and BBKDFB='N') and BKODFB <> 'U' "
                ' The value is upper-cased and then trimmed before it is sent, so " l" becomes
                ' "L".
                cmd.Parameters.AddWithValue("@lagerstatus", lagerstatus.ToUpper.Trim)
            End If
            ' For example, a list holding only "A" appends "AND (BMRKFB=@merke0)" and one
            ' parameter.
            If merkekoder.Count > 0 Then
                ' No leading space is added here. Both base statements end in a space, which keeps
                ' the tokens apart.
                cmd.CommandText = cmd.CommandText & "AND ("
                Dim i As Integer = 0
                For Each m As String In merkekoder
                    If i = 0 Then
                        cmd.CommandText = cmd.CommandText & "BMRKFB=@merke" & i
                    Else
                        cmd.CommandText = cmd.CommandText & " OR BMRKFB=@merke" & i
                    End If
                    cmd.Parameters.AddWithValue("@merke" & i, If(m, ""))
                    i += 1
                Next
                cmd.CommandText = cmd.CommandText & ")"
            End If
            cmd.Connection = server.Connection

            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader
            While dataReader.read
                Dim item As New LagerListeEnhet
                item.GjeldendeSekvens = DirectCast(dataReader("LSEQFB"), Object).ToString.Trim
                item.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString.Trim
                item.Merke = DirectCast(dataReader("BMRKFB"), Object).ToString.Trim
                ' This overload puts BMBTFB into Modell. The parameterless overload puts BMKDFB
                ' into Modell and BMBTFB into Modellbeskrivelse.
                item.Modell = DirectCast(dataReader("BMBTFB"), Object).ToString.Trim
                item.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString.Trim
                item.Forventetsalgspris = DirectCast(dataReader("LFPRFB"), Object).ToString.Trim
                item.Ankommet = DirectCast(dataReader("LIDTFB"), Object).ToString.Trim
                item.Forventet = DirectCast(dataReader("LFLIFB"), Object).ToString.Trim
                item.Bilkode = DirectCast(dataReader("BBKDFB"), Object).ToString.Trim
                ' LagerStatus holds BSKDFB here, while the other list methods put LKKDFB in it.
                item.LagerStatus = DirectCast(dataReader("BSKDFB"), Object).ToString.Trim
                item.Lagersted = DirectCast(dataReader("LLSTFB"), Object).ToString.Trim
                item.Chassis = DirectCast(dataReader("BCHNFB"), Object).ToString.Trim
                item.Merkebetegnelse = DirectCast(dataReader("merkbet"), Object).ToString.Trim
                ' There is no fallback here, so Modellbetegnelse is "" when BKOD has no type 'A'
                ' text.
                item.Modellbetegnelse = DirectCast(dataReader("modbet"), Object).ToString.Trim
                item.Innpris = DirectCast(dataReader("LINPFB"), Object).ToString.Trim
                toreturn.Add(item)
            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function

    ''' <summary>
    ''' Searches invoice rows with PTYPFB 'F' and a blank PKODFB, joined to BREG by registration
    ''' number, newest PFDTFB first. Each filter is added only when its argument is given, so an
    ''' empty merkeliste, bilkode or year bound leaves that condition out. In Visual Basic a Nothing
    ''' string compares equal to "", so Nothing counts as empty for the string arguments. A Nothing
    ''' merkeliste throws.
    ''' </summary>
    Public Function SokPaaSolgte(merkeliste As List(Of String), bilkode As String, arsmodellFra As String, arsmodellTil As String, salgsdatoFra As String, salgsdatoTil As String, server As Iseries.Server) As List(Of SolgtEnhet)
        Dim selgere As New List(Of String)
        ' merkekoder receives each given entry and then every BKOD key whose type 'J' text matches
        ' one of them. Duplicates can occur, and they only repeat a condition inside the OR group.
        Dim merkekoder As New List(Of String)

        Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""
        Dim toreturn As New List(Of SolgtEnhet)

        ' Each entry is kept as given and also looked up as BKOD type 'J' text. So a brand can be
        ' passed either as code or as text: a text whose key is "Y" adds "Y" to the codes.
        If merkeliste.Count > 0 Then
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                ' The OR group is opened here and closed after the loop. The loop runs at least
                ' once because the list is known not to be empty.
                cmd.CommandText = "select distinct XKEYFB merkekode from " & Bkod_Lib & " where XTYPFB='J' AND ("
                Dim i As Integer = 0
                For Each merke As String In merkeliste
                    merkekoder.Add(merke)
                    If i = 0 Then
                        cmd.CommandText = cmd.CommandText & " XTXTFB=@merke" & i
                    Else
                        cmd.CommandText = cmd.CommandText & " OR XTXTFB=@merke" & i
                    End If
                    cmd.Parameters.AddWithValue("@merke" & i, If(merke, ""))
                    i += 1
                Next
                cmd.CommandText = cmd.CommandText & ")"
                ' Keys are appended after all given entries, so in the main query the given
                ' entries take the lowest parameter numbers.
                Dim dataReader As iDB2DataReader = cmd.ExecuteReader
                While dataReader.read
                    merkekoder.Add(DirectCast(dataReader("merkekode"), Object).ToString.Trim)
                End While
                dataReader.close
                dataReader = Nothing
            End Using
        End If


        Using cmd As New iDB2Command
            Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
            Dim Bslg_Lib As String = SystemSettings.LibPath & ".BSLG"""
            Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""
            Dim Bhhd_Lib As String = SystemSettings.LibPath & ".BHHD"""

            ' The statement ends with a space after PREGFB=BREGFB, which the following "and"
            ' relies on.
            cmd.CommandText = "select PLNRFB,PFNRFB,PKNRFB,PSSSFB, K.RNVNFR kundenavn,K.RPADFR kundeadresse,PFDTFB,BREGFB,BMRKFB,BMKDFB,BMBTFB,BMARFB,BCHNFB,B.XTXTFB mbet,C.XTXTFB modbet from " & Breg_Lib & ", " & Bhhd_Lib & " LEFT OUTER JOIN " & Bkod_Lib & " B ON B.XKEYFB=BMRKFB and B.XTYPFB='J' LEFT OUTER JOIN " & Bkod_Lib & " C ON C.XKEYFB=BMKDFB and C.XTYPFB='A' LEFT OUTER JOIN " & Resk_Lib & " K ON K.RKTOFR=PKNRFB WHERE PREGFB=BREGFB "
            Dim i As Integer = 0
            ' Parameters are named @merke0, @merke1 and so on in list order. The first one opens a
            ' parenthesis, which the check below closes only when at least one was added.
            For Each merke As String In merkekoder
                If i = 0 Then
                    cmd.CommandText = cmd.CommandText & "and (BMRKFB=@merke" & i
                Else
                    cmd.CommandText = cmd.CommandText & " or BMRKFB=@merke" & i
                End If
                cmd.Parameters.AddWithValue("@merke" & i, If(merke, ""))
                i += 1
            Next

            If i > 0 Then
                cmd.CommandText = cmd.CommandText & ") "
            End If

            ' bilkode is sent exactly as given, without trimming or upper-casing.
            If bilkode <> "" Then
                cmd.CommandText = cmd.CommandText & " and BBKDFB=@bilkode"
                cmd.Parameters.AddWithValue("@bilkode", bilkode)
            End If
            If arsmodellFra <> "" Then
                ' The year bounds are inlined after CInt, so a non-numeric value throws
                ' InvalidCastException before the query runs.
                cmd.CommandText = cmd.CommandText & " and BMARFB >= " & CInt(arsmodellFra)
            End If
            ' Both year bounds are inclusive. "2015" and "2018" add " and BMARFB >= 2015 and
            ' BMARFB <= 2018".
            If arsmodellTil <> "" Then
                cmd.CommandText = cmd.CommandText & " and BMARFB <= " & CInt(arsmodellTil)
            End If


            Dim aar As String
            Dim maaned As String
            Dim dag As String
            Dim dato As Integer

            ' IsDate and CDate parse with the current culture. The date is rebuilt as a yyyymmdd
            ' integer with padded month and day, so the third of February 2024 gives 20240203.
            If IsDate(salgsdatoFra) Then
                aar = CDate(salgsdatoFra).Year.ToString
                maaned = CDate(salgsdatoFra).Month.ToString
                If maaned.Length = 1 Then
                    maaned = "0" & maaned
                End If
                dag = CDate(salgsdatoFra).Day.ToString
                If dag.Length = 1 Then
                    dag = "0" & dag
                End If
                dato = CInt(aar & maaned & dag)
                ' The integer is inlined into the text rather than sent as a parameter, and the
                ' bound is inclusive.
                cmd.CommandText = cmd.CommandText & " and PFDTFB >= " & dato
            End If
            ' The upper bound is built the same way and is also inclusive. A date of 31 December
            ' 2022 adds " and PFDTFB <= 20221231". A value IsDate rejects adds no bound, and that
            ' includes "" and Nothing.
            If IsDate(salgsdatoTil) Then
                Dim aarsmodell, manedsmodell, dagsmodell As String
                Dim datomodell As Integer
                aarsmodell = CDate(salgsdatoTil).Year.ToString
                manedsmodell = CDate(salgsdatoTil).Month.ToString
                If manedsmodell.Length = 1 Then
                    manedsmodell = "0" & manedsmodell
                End If
                dagsmodell = CDate(salgsdatoTil).Day.ToString
                If dagsmodell.Length = 1 Then
                    dagsmodell = "0" & dagsmodell
                End If
                datomodell = CInt(aarsmodell & manedsmodell & dagsmodell)

                cmd.CommandText = cmd.CommandText & " and PFDTFB <= " & datomodell
            End If

            ' This tail ends every variant of the statement. Every filter above must therefore
            ' start with "and", and ORDER BY has to stay last.
            cmd.CommandText = cmd.CommandText & " and PKODFB='' and PTYPFB='F' ORDER BY PFDTFB DESC"



            cmd.Connection = server.Connection


            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader

            While dataReader.read
                Dim item As New SolgtEnhet
                ' All fields are trimmed. KundenrSolgtTil is BHHD's PKNRFB, so it keeps its value
                ' even when RESK has no row.
                item.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString.Trim
                item.Merke = DirectCast(dataReader("BMRKFB"), Object).ToString.Trim
                item.Modell = DirectCast(dataReader("BMBTFB"), Object).ToString.Trim
                item.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString.Trim
                item.Chassisnr = DirectCast(dataReader("BCHNFB"), Object).ToString.Trim
                item.KundenrSolgtTil = DirectCast(dataReader("PKNRFB"), Object).ToString.Trim
                item.KundenavnSolgtTil = DirectCast(dataReader("kundenavn"), Object).ToString.Trim
                item.KundepostadrSolgtTil = DirectCast(dataReader("kundeadresse"), Object).ToString.Trim
                item.Merkebetegnelse = DirectCast(dataReader("mbet"), Object).ToString.Trim
                item.Modellbetegnelse = DirectCast(dataReader("modbet"), Object).ToString.Trim
                ' Solgtdato is PFDTFB, the invoice date that the filters and the ordering both
                ' use.
                item.Solgtdato = DirectCast(dataReader("PFDTFB"), Object).ToString.Trim
                item.Modellkode = DirectCast(dataReader("BMKDFB"), Object).ToString.Trim
                item.Fakturanr = DirectCast(dataReader("PFNRFB"), Object).ToString.Trim
                item.Lagernr = DirectCast(dataReader("PLNRFB"), Object).ToString.Trim
                toreturn.Add(item)

            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function

    ''' <summary>
    ''' Counts sales per brand between two dates given as dd.mm.yyyy, largest count first,
    ''' optionally only the top four. The dates become yyyymmdd integers that are compared with
    ''' SSDTFB. A Nothing datofra or datotil throws when Split or Trim is called on it.
    ''' </summary>
    Public Function HentAlleSolgtMerker(server As Iseries.Server, datofra As String, datotil As String, Optional onlyTop4 As Boolean = False) As List(Of BilmerkeListeItem)
        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Bslg_Lib As String = SystemSettings.LibPath & ".BSLG"""
        Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""
        Dim Bhhd_Lib As String = SystemSettings.LibPath & ".BHHD"""


        Dim datoFraFelt As Integer = 0
        Dim datoTilNaa As Integer = 0
        Dim toreturn As New List(Of BilmerkeListeItem)

        ' Splits on dots and reorders the parts to yyyymmdd, so "05.03.2021" becomes 20210305. Day
        ' and month are not padded, so "5.3.2021" becomes 202135. Fewer than three parts throws
        ' IndexOutOfRangeException, and non-digits make CInt throw.
        datoFraFelt = CInt(datofra.Split(".")(2) & datofra.Split(".")(1) & datofra.Split(".")(0))


        ' An empty datotil means today. Day and month are padded so the value compares as
        ' yyyymmdd: day 4 of month 7 in 2023 gives 20230704.
        If datotil.Trim = "" Then
            Dim dagTekst As String = CStr(Date.Now.Day)
            Dim maanedTekst As String = CStr(Date.Now.Month)
            Dim aarTekst As String = CStr(Date.Now.Year)
            If dagTekst.Length = 1 Then dagTekst = "0" & dagTekst
            If maanedTekst.Length = 1 Then maanedTekst = "0" & maanedTekst
            datoTilNaa = CInt(aarTekst & maanedTekst & dagTekst)
        Else
            ' A given datotil is converted like datofra, so "31.12.2023" gives 20231231.
            datoTilNaa = CInt(datotil.Split(".")(2) & datotil.Split(".")(1) & datotil.Split(".")(0))
        End If

        Using cmd As New iDB2Command
            ' Both bounds are inlined as the integers built above, and BETWEEN includes both ends.
            ' Sales are left out when SEFNFB is missing or not above zero, when SFAKFB is null, or
            ' when SKODFB is 'U'. The brand is the BKOD type 'J' text when there is one, otherwise
            ' BMRKFB.
            cmd.CommandText = "select case when ifnull(K.XTXTFB,'') = '' then B.BMRKFB else K.XTXTFB end merke, count(*) as n from " & Bslg_Lib & " s right join " & Breg_Lib & " B on b.bregfb=S.sregfb and b.bkodfb <> 'U' and (b.bbkdfb = 'N' or b.bbkdfb = 'B') right join " & Bhhd_Lib & " f on f.pfnrfb=s.sefnfb and f.ptypfb = 'F'left outer join " & Bkod_Lib & " K on XKEYFB=B.BMRKFB and K.XTYPFB='J' where s.sefnfb is not null and s.sefnfb > 0 and s.sfakfb is not null and s.skodfb <> 'U' and s.ssdtfb between " & datoFraFelt & " and " & datoTilNaa & " group by case when ifnull(K.XTXTFB,'') = '' then B.BMRKFB else K.XTXTFB end order by n desc"

            ' FETCH FIRST has to follow ORDER BY, so it is added only after the statement is
            ' complete. With the descending order it keeps the four largest counts.
            If onlyTop4 = True Then
                cmd.CommandText = cmd.CommandText & " FETCH FIRST 4 ROWS ONLY"
            End If

            cmd.Connection = server.Connection


            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader

            While dataReader.read
                Using cmd2 As New iDB2Command
                    Dim item As New BilmerkeListeItem
                    ' Antallet is an Integer, so the count is converted implicitly from the
                    ' reader's object.
                    item.Antallet = DirectCast(dataReader("n"), Object)
                    ' Merke is trimmed but not upper-cased, unlike in HentLagerListeMerker, so
                    ' brand texts keep their case.
                    item.Merke = DirectCast(dataReader("merke"), Object).ToString.Trim
                    toreturn.Add(item)
                End Using

            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function

    ''' <summary>
    ''' Lists sales whose SEDTFB falls between two dd.mm.yyyy dates, both inclusive, with car,
    ''' buyer, salesperson, invoice and stock details. The right joins run from BSLG through BREG
    ''' and BHHD to BHDT, so a sale repeats once for each BHDT row matching its invoice on both
    ''' keys. This is the only method that fills KundeEpost, Lagersekvens, Solgtsekvens, FakturaDato
    ''' and OmregDato.
    ''' </summary>
    Public Function HentSolgteBiler(datofra As String, datotil As String, server As Iseries.Server) As List(Of SolgtEnhet)

        Dim datoFraFelt As Integer = 0
        Dim datoTilFelt As Integer = 0


        ' Same conversion as in HentAlleSolgtMerker, so "31.12.2022" gives 20221231, with no
        ' padding. Here an empty datotil is not replaced by today and makes the Split indexing
        ' throw.
        datoFraFelt = CInt(datofra.Split(".")(2) & datofra.Split(".")(1) & datofra.Split(".")(0))

        datoTilFelt = CInt(datotil.Split(".")(2) & datotil.Split(".")(1) & datotil.Split(".")(0))


        Dim toreturn As New List(Of SolgtEnhet)
        Dim Bhhd_Lib As String = SystemSettings.LibPath & ".BHHD"""
        Dim Bhdt_Lib As String = SystemSettings.LibPath & ".BHDT"""
        Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
        Dim Bslg_Lib As String = SystemSettings.LibPath & ".BSLG"""
        Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""
        Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""
        Dim Bhst_Lib As String = SystemSettings.LibPath & ".BHST"""
        ' This table is under Sql_Read_Lib and Okonomi_Lib, not LibPath. Both of its quotes are
        ' inside this expression.
        Dim Okoz_Lib As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Okonomi_Lib & ".Z"""
        Dim cmdtext As String = ""

        ' The condition on s.skodfb drops rows where the right joins found no BSLG row, since a
        ' null never satisfies <>. The D join compares characters 13 to 15 of XKEYFB with SSASFB
        ' cast to three characters. The e join is limited to rows whose ZSEQFR is '1'. Dates
        ' filter on SEDTFB, but rows are ordered by SSDTFB.
        cmdtext = "select f.plnrfb lagernr, f.ptypfb fakturakode, f.pftpfb fakturatype, f.pbkdfb bilkode, f.pslsfb lagersekvens, substr(D.XTXTFB,0,24) solgtav,s.SSEQFB solgtsekvens, s.sedtfb fakturadato, s.SSASFB solgtav_id, s.SSDTFB solgtdato, s.SRGDFB sregdato, b.bregfb, b.bmrkfb, b.bmkdfb, b.bmbtfb, b.bmarfb, b.bbkdfb, k.rktofr, k.rnvnfr,k.radrfr adresse1,k.rad2fr adresse2,k.rpadfr postadresse, k.rtl3fr mobilnummer, e.ztxtfr, s.ssdtfb, s.sfakfb, s.sefnfb, f.psknfb salgskanal, ifnull(m.XTXTFB,'') mbet,ifnull(mm.XTXTFB,'') modbet from " & Bslg_Lib & " s right join " & Breg_Lib & " b on b.bregfb=s.sregfb and b.bkodfb <> 'U' and (b.bbkdfb='B' or b.bbkdfb='N' or b.bbkdfb='D') right join " & Bhhd_Lib & " f on f.ptypfb = 'F' and (f.pftpfb='NB' or f.pftpfb='BB' or f.pftpfb='EB') and f.pfnrfb=s.sefnfb right join " & Bhdt_Lib & " sl on sl.qseqfb=f.psqtfb and sl.qtotfb >= 0 and sl.qonrfb=f.ponrfb left join " & Resk_Lib & " k on k.rktofr=s.sfakfb left join " & Bkod_Lib & " m ON m.XKEYFB=b.BMRKFB and m.XTYPFB='J' left join " & Bkod_Lib & " mm ON mm.XKEYFB=b.BMKDFB and mm.XTYPFB='A' left join " & Okoz_Lib & " e on e.zktofr=k.rktofr and e.zseqfr='1' LEFT OUTER JOIN " & Bkod_Lib & " D ON cast(substr(D.XKEYFB,13, 3)as char(3)) =cast(S.SSASFB as char(3)) and D.XTYPFB='AA' where s.skodfb <> 'U' and s.sedtfb between " & datoFraFelt & " and " & datoTilFelt & " order by s.ssdtfb desc"

        Using cmd2 As New iDB2Command
            cmd2.CommandText = cmdtext
            cmd2.Connection = server.Connection

            Dim dataReader2 As iDB2DataReader
            dataReader2 = cmd2.ExecuteReader

            While dataReader2.read
                Dim item As New SolgtEnhet

                ' These two rely on an implicit conversion from the reader's object to String,
                ' which a database null cannot pass.
                item.Lagersekvens = DirectCast(dataReader2("lagersekvens"), Object)
                item.Solgtsekvens = DirectCast(dataReader2("solgtsekvens"), Object)

                ' Regnr, Merkebetegnelse, Modellbetegnelse and Aarsmodell stay untrimmed. A blank
                ' text falls back to the trimmed code.
                item.Regnr = DirectCast(dataReader2("BREGFB"), Object).ToString
                item.Merke = DirectCast(dataReader2("BMRKFB"), Object).ToString.Trim
                item.Modell = DirectCast(dataReader2("BMKDFB"), Object).ToString.Trim
                item.Merkebetegnelse = DirectCast(dataReader2("mbet"), Object).ToString
                item.Modellbetegnelse = DirectCast(dataReader2("modbet"), Object).ToString
                If item.Merkebetegnelse.Trim = "" Then
                    item.Merkebetegnelse = item.Merke
                End If
                If item.Modellbetegnelse.Trim = "" Then
                    item.Modellbetegnelse = item.Modell
                End If

                ' Modellbeskrivelse takes BMBTFB, because Modell above holds the code BMKDFB.
                item.Modellbeskrivelse = DirectCast(dataReader2("bmbtfb"), Object).ToString.Trim
                item.Aarsmodell = DirectCast(dataReader2("BMARFB"), Object).ToString
                item.KundenavnSolgtTil = DirectCast(dataReader2("RNVNFR"), Object).ToString.Trim
                item.KundenrSolgtTil = DirectCast(dataReader2("RKTOFR"), Object).ToString.Trim
                item.KundepostadrSolgtTil = DirectCast(dataReader2("adresse1"), Object).ToString.Trim
                item.Kundepostadr2SolgtTil = DirectCast(dataReader2("adresse2"), Object).ToString.Trim
                item.KundepoststedSolgtTil = DirectCast(dataReader2("postadresse"), Object).ToString.Trim
                item.KundeMobilnr = DirectCast(dataReader2("mobilnummer"), Object).ToString.Trim
                ' KundeEpost is "" when no Z row with ZSEQFR '1' matches the customer.
                item.KundeEpost = DirectCast(dataReader2("ztxtfr"), Object).ToString.Trim


                ' Solgtdato holds SSDTFB. The SEDTFB used in the date filter is returned as
                ' FakturaDato.
                item.Solgtdato = DirectCast(dataReader2("ssdtfb"), Object).ToString.Trim
                item.SolgtAv = DirectCast(dataReader2("solgtav"), Object).ToString.Trim
                item.FakturaDato = DirectCast(dataReader2("fakturadato"), Object).ToString.Trim
                item.SolgtAvId = DirectCast(dataReader2("solgtav_id"), Object).ToString.Trim

                item.BilType = DirectCast(dataReader2("BBKDFB"), Object).ToString.Trim
                item.Salgskanal = DirectCast(dataReader2("salgskanal"), Object).ToString.Trim
                ' Fakturanr is BSLG's SEFNFB, the key the f join matches on PFNRFB.
                item.Fakturanr = DirectCast(dataReader2("sefnfb"), Object).ToString.Trim
                ' BilType was set from BBKDFB above and is now replaced by the bilkode alias,
                ' f.pbkdfb, so the item keeps the BHHD value.
                item.BilType = DirectCast(dataReader2("bilkode"), Object).ToString.Trim
                item.Fakturatype = DirectCast(dataReader2("fakturatype"), Object).ToString.Trim
                item.Fakturakode = DirectCast(dataReader2("fakturakode"), Object).ToString.Trim
                item.Lagernr = DirectCast(dataReader2("lagernr"), Object).ToString.Trim
                ' OmregDato takes SRGDFB through the sregdato alias.
                item.OmregDato = DirectCast(dataReader2("sregdato"), Object).ToString.Trim
                toreturn.Add(item)
            End While
            dataReader2.close
            dataReader2 = Nothing
        End Using
        Return toreturn
    End Function

    ''' <summary>
    ''' Up to 100 invoice rows with PTYPFB 'F' and a blank PKODFB, each with its car, newest PFDTFB
    ''' first.
    ''' </summary>
    Public Function HentSolgteBilerSiste(server As Iseries.Server) As List(Of SolgtEnhet)
        Dim toreturn As New List(Of SolgtEnhet)
        Using cmd As New iDB2Command
            Dim Breg_Lib As String = SystemSettings.LibPath & ".BREG"""
            Dim Bslg_Lib As String = SystemSettings.LibPath & ".BSLG"""
            Dim Resk_Lib As String = SystemSettings.LibPath & ".RESK"""
            Dim Bkod_Lib As String = SystemSettings.LibPath & ".BKOD"""
            Dim Bhhd_Lib As String = SystemSettings.LibPath & ".BHHD"""

            ' This is SokPaaSolgte's statement without the optional filters, plus FETCH FIRST 100
            ' ROWS ONLY after the ORDER BY. The clause keeps the 100 rows with the highest PFDTFB.
            cmd.CommandText = "select PLNRFB,PFNRFB,PKNRFB,PSSSFB, K.RNVNFR kundenavn,K.RPADFR kundeadresse,PFDTFB,BREGFB,BMRKFB,BMKDFB,BMBTFB,BMARFB,BCHNFB,B.XTXTFB mbet,C.XTXTFB modbet from " & Breg_Lib & ", " & Bhhd_Lib & " LEFT OUTER JOIN " & Bkod_Lib & " B ON B.XKEYFB=BMRKFB and B.XTYPFB='J' LEFT OUTER JOIN " & Bkod_Lib & " C ON C.XKEYFB=BMKDFB and C.XTYPFB='A' LEFT OUTER JOIN " & Resk_Lib & " K ON K.RKTOFR=PKNRFB WHERE PREGFB=BREGFB and PKODFB='' and PTYPFB='F' ORDER BY PFDTFB DESC FETCH FIRST 100 ROWS ONLY"
            cmd.Connection = server.Connection


            Dim dataReader As iDB2DataReader
            dataReader = cmd.ExecuteReader

            While dataReader.read
                Dim item As New SolgtEnhet
                ' The mapping matches SokPaaSolgte and trims every value, with Modell from BMBTFB
                ' and Modellkode from BMKDFB.
                item.Regnr = DirectCast(dataReader("BREGFB"), Object).ToString.Trim
                item.Merke = DirectCast(dataReader("BMRKFB"), Object).ToString.Trim
                item.Modell = DirectCast(dataReader("BMBTFB"), Object).ToString.Trim
                item.Aarsmodell = DirectCast(dataReader("BMARFB"), Object).ToString.Trim
                item.Chassisnr = DirectCast(dataReader("BCHNFB"), Object).ToString.Trim
                item.KundenrSolgtTil = DirectCast(dataReader("PKNRFB"), Object).ToString.Trim
                item.KundenavnSolgtTil = DirectCast(dataReader("kundenavn"), Object).ToString.Trim
                item.KundepostadrSolgtTil = DirectCast(dataReader("kundeadresse"), Object).ToString.Trim
                item.Merkebetegnelse = DirectCast(dataReader("mbet"), Object).ToString.Trim
                item.Modellbetegnelse = DirectCast(dataReader("modbet"), Object).ToString.Trim
                item.Solgtdato = DirectCast(dataReader("PFDTFB"), Object).ToString.Trim
                item.Modellkode = DirectCast(dataReader("BMKDFB"), Object).ToString.Trim
                item.Fakturanr = DirectCast(dataReader("PFNRFB"), Object).ToString.Trim
                item.Lagernr = DirectCast(dataReader("PLNRFB"), Object).ToString.Trim
                toreturn.Add(item)

            End While
            dataReader.close
            dataReader = Nothing
        End Using
        Return toreturn
    End Function

#End Region

End Class

End Namespace
