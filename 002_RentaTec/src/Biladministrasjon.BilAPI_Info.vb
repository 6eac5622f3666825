' Declares plain data holders for vehicle administration, nested inside the partial class
' Biladministrasjon and its partial Bil class; none of these types reads a database or parses
' JSON. Nearly every value is kept as a String, so dates, amounts and counts go in and come out as
' text, and any parsing or arithmetic is left to the code that fills or reads them. The only logic
' sits in three read-only properties: two turn year-month-day registry dates into day/month/year
' text, and one joins a number and a date into a single label. The types form a chain:
' LagerSekvens holds a Bil.SolgtRapport, which pairs a SolgtSekvens with a FakturaInfo made of one
' Head, a list of FakturaLinje rows and a separate sum line. The Feilkoder and Feilstatuser
' classes largely repeat the fields of Opplysninger, SolgtSekvens and LagerSekvens and add a
' FeilFinnes flag.
Imports IBM.Data.DB2.iSeries
Imports Newtonsoft.Json

Partial Public Class Biladministrasjon

    Partial Public Class Bil
        ''' <summary>
        ''' Registry facts for one vehicle, stored as raw text. The settable properties have no
        ''' initializers, so each is Nothing until assigned; the two date properties at the end read
        ''' Neste_pkk and Sist_pkk_godkjent and depend on that.
        ''' </summary>
        Public Class BilAPI_Info
            Public Property Reg_aar As String
            Public Property Reg_forsteg_norge As String
            Public Property Siste_reg_dato As String
            Public Property Vrakpant_utbetalt As String
            Public Property Understellsnr As String
            Public Property Bruktimportert As String
            Public Property Neste_pkk As String
            Public Property Sist_pkk_godkjent As String
            Public Property Typegodkjenningsnr As String
            Public Property Farge As String
            Public Property Avreg_dato As String
            Public Property Reg1g As String
            ''' <summary>
            ''' Starts False, so an instance that was never filled says it has no data; whoever
            ''' fills the object must set it to True.
            ''' </summary>
            Public Property HarData As Boolean = False
            Public Property Modellbetegnelse As String
            ''' <summary>
            ''' Computed again on every read from Neste_pkk, with nothing cached, so changing
            ''' Neste_pkk changes the result at once. There are three outcomes: Nothing gives an
            ''' empty string, a value with exactly three dash-separated parts gives day/month/year,
            ''' and any other value gives "Ingen data".
            ''' </summary>
            Public ReadOnly Property NestePkkDato As String
                Get
                    ' This check has to come before the Split call, because calling Split on
                    ' Nothing would throw.
                    If Neste_pkk Is Nothing Then Return ""
                    ' The value is split at every dash. "2021-03-15" gives three parts, while
                    ' "2021-03" gives two and "2021-03-15-x" gives four, and both of those fall
                    ' through to "Ingen data".
                    Dim split() As String = Neste_pkk.Split("-")
                    ' Only the number of parts is checked. The parts are not validated as numbers
                    ' and no zero padding is added or removed, so "2014-5-1" becomes "1/5/2014"
                    ' and "2014-05-01" becomes "01/05/2014".
                    If split.Length = 3 Then
                        Dim aar, dag, maaned As String
                        'PKK-TO: 1-5-2014
                        aar = split(0)
                        maaned = split(1)
                        dag = split(2)
                        ' The parts are reordered from the stored year, month, day into
                        ' day/month/year with slashes. For example, "2021-03-15" becomes
                        ' "15/03/2021".
                        Return dag & "/" & maaned & "/" & aar
                    Else
                        ' This branch yields a fixed display text rather than an empty string.
                        ' Callers can therefore tell "no value at all" (empty) apart from "value
                        ' present but not in three parts".
                        Return "Ingen data"
                    End If
                End Get
            End Property
            ''' <summary>
            ''' Uses the same algorithm as NestePkkDato, applied to Sist_pkk_godkjent. Nothing gives
            ''' "", three dash-separated parts are reordered to day/month/year (so "2019-11-02"
            ''' gives "02/11/2019"), and anything else gives "Ingen data". If the format rule
            ''' changes, both properties must be changed together.
            ''' </summary>
            Public ReadOnly Property PkkGodkjentDato As String
                Get
                    If Sist_pkk_godkjent Is Nothing Then Return ""
                    Dim split() As String = Sist_pkk_godkjent.Split("-")
                    If split.Length = 3 Then
                        Dim aar, dag, maaned As String
                        'PKK-EG: 1-5-2014
                        aar = split(0)
                        maaned = split(1)
                        dag = split(2)
                        Return dag & "/" & maaned & "/" & aar
                    Else
                        Return "Ingen data"
                    End If
                End Get
            End Property
        End Class

        ''' <summary>
        ''' A flat record of vehicle details. Every text field starts as an empty string, not
        ''' Nothing, so it can be read or concatenated before it is filled without a null check.
        ''' </summary>
        Public Class BilWebInfo
            ''' <summary>
            ''' Starts False, which means a freshly created instance counts as "not found" until the
            ''' code that fills it sets it.
            ''' </summary>
            Public funnet As Boolean = False
            Public regnr As String = ""
            Public merkeogmodell As String = ""     'bilType
            Public kjgrp As String = ""     'subModel+''+kjgrp2
            Public regaar As String = ""
            Public antallseter As String = ""
            Public farge As String = ""
            Public drivstoff As String = ""
            Public understellsnummer As String = ""
            Public regforstegangnorge As String = ""
            Public regforstegangeier As String = ""
            Public regdistrikt As String = ""
            Public sistEuKontrollert As String = ""     'euControl dager
            Public eukontrollFrist As String = ""       'nextEuControl dager
            Public lengde As String = ""
            Public bredde As String = ""
            Public egenvekt As String = ""
            Public egenvektmedforer As String = ""
            Public tillatt_totalvekt As String = ""
            Public maks_nyttelast As String = ""
            Public maksvekt_tilhenger_brems As String = ""
            Public maksvekt_tilhenger_utenbrems As String = ""
            Public maksvekt_tilhengerkobling As String = ""
            Public maks_vogntogvekt As String = ""
            Public maks_taklast As String = ""
            Public maks_aksellast_foran As String = ""
            Public maks_aksellast_bak As String = ""
            Public slagvolum As String = ""
            Public motorytelse As String = ""
            Public antall_aksler As String = ""
            Public antall_aksler_med_drift As String = ""
            Public dekk_foran As String = ""
            Public dekk_bak As String = ""
            Public hastighetsindeks_foran As String = ""
            Public hastighetsindeks_bak As String = ""
            Public lastindeks_foran As String = ""
            Public lastindeks_bak As String = ""
            Public innpress_foran As String = ""
            Public innpress_bak As String = ""
            ''' <summary>
            ''' Like the other fields, this is free text with an empty default. No member of this
            ''' class reads it.
            ''' </summary>
            Public source As String = ""
        End Class

        ''' <summary>
        ''' Service history and calculated next-service values for one registration number. Every
        ''' property is an uninitialised String, so anything not filled stays Nothing rather than
        ''' empty.
        ''' </summary>
        Public Class Servicedata
            Public Property Regnr As String
            Public Property Siste_servicekode_gjeldende_servicetabell As String
            Public Property Tekst_servicekode_gjeldende_servicetabell As String
            Public Property Dato_siste_service_gjeldende_servicetabell As String
            Public Property Siste_servicekode_alle_servicetabeller As String
            Public Property Tekst_servicekode_alle_servicetabeller As String
            Public Property Dato_siste_service_alle_servicetabeller As String
            Public Property Beregnet_neste_servicekode As String
            Public Property Beregnet_neste_servicetekst As String
            Public Property Beregnet_neste_service_dato As String
            Public Property Servicetabell As String
            Public Property Aarsakskode As String
            Public Property Faktisk_kmstand As String
            Public Property Dato_faktisk_kmstand As String
            Public Property Beregnet_kmstand As String
            Public Property Aarservice_tekst As String
            Public Property Aarservice_dato As String
        End Class

        ''' <summary>
        ''' Pairs a number with a stock date so the two can be shown as one line of text.
        ''' </summary>
        Public Class LagerPeriode
            Public Property Nr As String
            Public Property Lagerdato As String
            ''' <summary>
            ''' Builds the label each time it is read from Nr, a fixed " - " separator and
            ''' Lagerdato. For example, Nr "3" and Lagerdato "2016-07-19" give "3 - 2016-07-19".
            ''' VB's &amp; operator treats Nothing as empty text, so if Lagerdato is unset the
            ''' result is "3 - ".
            ''' </summary>
            Public ReadOnly Property DisplayMember As String
                Get
                    Return Nr & " - " & Lagerdato
                End Get
            End Property
        End Class

        ''' <summary>
        ''' One summary row per invoice, with every column kept as text, so Belop cannot be summed
        ''' without converting it first.
        ''' </summary>
        Public Class FakturaListInfo
            Public Property BetalerKundenr As String                         'Registrert 19.07.2016
            Public Property Dato As String
            Public Property Fakturanr As String
            Public Property Belop As String
            Public Property Selger As String
            Public Property Lagersekvens As String
            Public Property Fakturatype As String
        End Class

        ''' <summary>
        ''' A complete invoice: one header, its detail lines and a sum line. None of the three
        ''' properties has an initializer, so they are all Nothing until assigned.
        ''' </summary>
        Public Class FakturaInfo
            ''' <summary>
            ''' The invoice header. All of its members are public String fields with no defaults, so
            ''' unset fields read as Nothing.
            ''' </summary>
            Public Class Head
                Public Kode As String
                Public Type As String
                Public Ordrenr As String
                Public Regnr As String
                Public Kundenr As String
                Public Vareadressekode As String
                Public Selgernr As String
                Public Momskode As String
                Public Rekvnr As String
                Public Fakturadato As String
                Public Fakturanr As String
                Public Salgskanal As String
                Public Telefonnr As String
                Public Status As String
                Public Pslqfb As String
                Public Pqutfb As String
                Public Lagernr As String
                Public Internkode As String
                Public Lagersekvens As String
                Public Solgtsekvens As String
                Public Ordredato As String
                Public Psqsfb As String
                Public Sumlinjenr As String
                Public Fakturatype As String
                Public Hovedordrenr As String
                Public Betalingsmaatekode As String
                Public Salgstedkode As String
                Public Innbytteregnr As String
                Public Bilkode As String
                Public Forfallsdato As String
                Public Bilpris As String
                Public Engangsavgift As String
                ''' <summary>
                ''' The numbered amount fields Belop3 to Belop10 are separate text fields, not an
                ''' array, so code that handles all of them has to name each one.
                ''' </summary>
                Public Belop3 As String
                Public Belop4 As String
                Public Belop5 As String
                Public Belop6 As String
                Public Belop7 As String
                Public Belop8 As String
                Public Belop9 As String
                Public Belop10 As String
            End Class
            ''' <summary>
            ''' A single invoice line. The same shape is used both for ordinary rows in Linjer and
            ''' for the separate Sumlinje, so total-related fields such as Totalbelop and Mvabelop
            ''' can be filled on either.
            ''' </summary>
            Public Class FakturaLinje
                Public Kode As String
                Public Ordrenr As String
                Public Sekvensnr As String
                Public Linjenr As String
                Public Linjetypekode As String
                Public Recordtype As String
                Public Fritekst As String
                Public MvaLinje As String
                Public Netto As String
                Public Mvabelop As String
                Public Totalbelop As String
                Public Mvagrunnlag As String
                Public Oresavrunding As String
                Public FaktiskMvagrunnlag As String
                Public Beloptekst As String
                Public Varenr As String
                Public Antall As String
                Public Enhetspris As String
                Public Rabattprosent As String
                Public Linjesum As String
                Public Momskode As String
                Public Varegrnr As String
                Public Skaffekode As String
                Public Nettopris As String
                Public Enhet As String
                Public Salgskanal As String
                Public Lagernr As String
                Public Transdato As String
                Public Tilbudskode As String
                Public Selgernr As String
                Public AntallSumlinjer As String
                Public DatafeltkodeLayout As String
            End Class
            ''' <summary>
            ''' Holds the single header for the invoice. It must be assigned before its fields are
            ''' read.
            ''' </summary>
            Public Property Heading As Head
            ''' <summary>
            ''' Starts as Nothing, not as an empty list, so code has to create the List before
            ''' calling Add, or check for Nothing before looping over it.
            ''' </summary>
            Public Property Linjer As List(Of FakturaLinje)
            ''' <summary>
            ''' Kept apart from Linjer, so looping over the line list does not include the summary
            ''' row.
            ''' </summary>
            Public Property Sumlinje As FakturaLinje
        End Class

        ''' <summary>
        ''' Connects a sale record to its invoice. LagerSekvens.Solgtrapport holds one of these,
        ''' which lets a stock entry reach both the sale data and the invoice lines.
        ''' </summary>
        Public Class SolgtRapport
            Public Property SolgtSekvens As SolgtSekvens
            Public Property Faktura As FakturaInfo
        End Class
    End Class
    ''' <summary>
    ''' Has the same field names as the matching fields of Opplysninger, plus a FeilFinnes flag.
    ''' Fields added to one class are not added to the other automatically.
    ''' </summary>
    Public Class BilOpplysningerFeilkoder           'Finnes ikke lenger i bruk - erstattet av iSeries.Bil.BilOpplysninger
        Public FeilFinnes As Boolean = False            'Mangler feilsjekk
        ''' <summary>
        ''' Regnr has no initializer, unlike the fields around it, so it is Nothing rather than an
        ''' empty string until it is set.
        ''' </summary>
        Public Regnr As String
        Public Kundenr_eier As String = ""
        Public Kundenr_leaser As String = ""             'Erstattet med LeasingKundenr
        Public Kundenr_bruker As String = ""
        Public Kundenr_betaler As String = ""
        Public Motorvolum As String = ""
        Public Motornr As String = ""
        Public Geartype As String = ""
        Public Drivhjulskode As String = ""
        Public Biltype As String = ""
        Public Bilkode As String = ""
        Public utstyr_fra_imp As String = ""
        Public Chassisnr As String = ""
        Public Modellkode As String = ""
        Public Teknisk_modellkode As String = ""
        Public Modellbetegnelse As String = ""
        Public Teknisk_modellbetegnelse As String = ""
        Public Siste_kmstand As String = ""
        Public Dekkdimensjon As String = ""
        Public Forste_regdato As String = ""
        Public Aarsmodell As String = ""
        Public Nokkelnr As String = ""
        Public Siste_verkstedbesok As String = ""
        Public Serviceavtalekode As String = ""
        Public Leasingkode As String = ""
        Public Serviceavtale_til_dato As String = ""
        Public Internnr As String = ""
        Public Utv_farge As String = ""
        Public Innv_farge As String = ""
        Public Typegodkjennelse As String = ""
        Public Bilmerke As String = ""
        Public Forsikringsselskap As String = ""
        Public Brukerkode_1 As String = ""
        Public Brukerkode_2 As String = ""
        Public Brukerkode_3 As String = ""
        Public Brukerkode_4 As String = ""
        Public Brukerkode_5 As String = ""
        Public Vekt As String = ""
        Public Servicetabellkode As String = ""
        Public Leasing_utlopsdato As String = ""
        Public Gjenjkopsverdi As String = ""
        Public PrisKmOverkjort As String = ""
        Public PrisKmUnderkjort As String = ""
        Public Klassifiseringskode_EU As String = ""
        Public Innkallingskode As String = ""
    End Class
    ''' <summary>
    ''' A flat set of vehicle details. Most fields start as empty strings, so they can be read
    ''' before they are filled, and the two Booleans start False. Each Kundenr field is paired with
    ''' a Kundenavn field, and each colour code is paired with a text field, so number and name are
    ''' carried together.
    ''' </summary>
    Public Class Opplysninger
        Public Finnes As Boolean = False                            'Denne properties'ene trengs muligens ikke om man sjekker om datatable'en er tom eller ikke
        Public Utmeldt As Boolean = False                           'Denne properties'ene trengs muligens ikke om man sjekker om datatable'en er tom eller ikke
        ''' <summary>
        ''' This is the one text field here with no initializer, so it stays Nothing until set, even
        ''' though every other String field starts empty.
        ''' </summary>
        Public Regnr As String          '0
        Public Kundenr_eier As String = ""          'OK               '1
        Public Kundenavn_eier As String = ""                         '2
        Public Kundenr_leaser As String = ""          'OK               '3
        Public Kundenavn_leaser As String = ""                         '4
        Public Kundenr_bruker As String = ""          'OK               '5
        Public Kundenavn_bruker As String = ""                         '6
        Public Kundenr_betaler As String = ""          'OK               '7
        Public Kundenavn_betaler As String = ""                         '8
        Public Motorvolum As String = ""            'OK               '10
        Public Motornr As String = ""               'OK                 '11
        Public Geartype As String = ""              'kun alfa             '12
        Public Drivhjulskode As String = ""         'kun alfa             '13
        Public Biltype As String = ""               'OK               '15
        Public Bilkode As String = ""                'OK               (BILP in QTEMP/JBBILG1)----'16
        Public utstyr_fra_imp As String = ""        'OK                (BFJ in QTEMP/JBBILG)---                 '17
        Public Chassisnr As String = ""               'OK               '20
        Public Modellkode As String = ""            'OK               EMP/JBBILG8---                '21
        Public Modellkodetekst As String = ""       'OK               '(Header modellkode, tekst) - Modellkodetekst...         '22
        Public Modellbetegnelse As String = ""                         '22
        Public Teknisk_modellkode As String = ""    'OK                (KMOD in QTEMP/JBBILB1)---            '31
        Public Teknisk_modellbetegnelse As String = ""  'OK             '(TMBET in QTEMP/JBBILB1)---            '32
        Public Siste_kmstand As String = ""         '?              '     EMP/JBBILG3---            '36
        Public Dekkdimensjon As String = ""         'kun siffer           '37
        Public Forste_regdato As String = ""        'kun alfa           '46
        Public Siste_regdato As String = ""        'kun alfa           '46
        Public Aarsmodell As String = ""            '%%           '51
        Public Nokkelnr As String = ""              'sjekket dokumentasjon...ikke tosifret...       '52
        Public Siste_verkstedbesok As String = ""   'kun alfa         '53
        Public Serviceavtalekode As String = ""      'ok                   '54
        Public Leasingkode As String = ""            'ok                   '55
        Public Serviceavtale_til_dato As String = ""        'kun alfa     '56
        Public Internnr As String = ""          'kun alfa         '62
        Public Utv_farge As String = ""             'kan være alfa         '63
        ''' <summary>
        ''' Holds text looked up from the colour code in Utv_farge. Both fields default to empty,
        ''' and nothing in this class keeps them in step.
        ''' </summary>
        Public Utv_farge_tekstFraKode As String = ""             'kan være alfa         '63
        Public Innv_farge As String = ""                'kan være alfa       '64
        Public Innv_farge_tekstFraKode As String = ""                'kan være alfa       '64
        Public Typegodkjennelse As String = ""      '65
        Public Bilmerke As String = ""         '?               '81
        Public Forsikringsselskap As String = ""                'kan være alfa       '82
        Public Brukerkode_1 As String = ""          '172
        Public Brukerkode_2 As String = ""                 '173
        Public Brukerkode_3 As String = ""              '174
        Public Brukerkode_4 As String = ""         '175
        Public Brukerkode_5 As String = ""              '176
        Public Vekt As String = ""
        Public Servicetabellkode As String = ""     '?          'kun alfa
        Public Leasing_utlopsdato As String = ""
        Public Gjenjkopsverdi As String = ""            '?
        Public PrisKmOverkjort As String = ""   '?          'kun alfa
        Public PrisKmUnderkjort As String = ""
        Public Klassifiseringskode_EU As String = ""
        Public Innkallingskode As String = ""
        Public LeasingVerdikode As String = ""
        Public LagerSekvensGjeldende As String = "" 'sjekket helhet dokumentasjon
        Public SolgtSekvensGjeldende As String = "" 'sjekket helhet dokumentasjon
        Public PKKGjort As String = ""                                          'Ikke sjekk dokumentasjon
        Public Statuskode As String = "" 'sjekket dokumentasjon...ikke tosifret...       '49              'OK
        ''' <summary>
        ''' An explicit parameterless constructor. The field initializers above run as part of it,
        ''' so every new instance starts with the empty and False defaults.
        ''' </summary>
        Sub New()
        End Sub
    End Class
    ''' <summary>
    ''' Holds one text field per sale-record field plus a FeilFinnes flag. The field names largely
    ''' match SolgtSekvens but not always exactly (for example Betalingsmatekode here and
    ''' BetalingsBetingelse there), so mapping between the two must be done name by name.
    ''' </summary>
    Public Class SolgtSekvensFeilstatuser
        ''' <summary>
        ''' Starts False. This class does not set it from the other fields; whoever fills the object
        ''' decides its value.
        ''' </summary>
        Public FeilFinnes As Boolean = False
        Public Kode As String = ""
        Public Regnr As String = ""
        Public Sekvens As String = ""
        Public SolgtAvSelgernr As String = ""
        Public SolgtDato As String = ""
        Public InnbytteRegnr As String = ""
        Public RegistreringsDato As String = ""
        Public Kjoperkode As String = ""
        Public Betalingsmatekode As String = ""
        Public Forsikringselskapkode As String = ""
        Public LovetLevertDato As String = ""
        Public Ekstrautstyr As String = ""
        Public Fakturakode As String = ""
        Public Kontraktnr As String = ""
        Public KontraktDato As String = ""
        Public KontraktKundenr As String = ""
        Public KommisjonNr As String = ""
        Public KommisjonDato As String = ""
        Public KommisjonKundenr As String = ""
        Public FakturaNr As String = ""
        Public FakturaDato As String = ""
        Public FakturaKundenr As String = ""
        Public KreditnotaNr As String = ""
        Public KreditnotaDato As String = ""
        Public KreditnotaKundenr As String = ""
        Public Innbyttekode As String = ""
        Public Statuskode As String = ""
        Public SisteForfallDato As String = ""
        Public KmstandVedLevering As String = ""
        Public FakturaLayoutKode As String = ""
        Public Salgsted As String = ""
    End Class
    ''' <summary>
    ''' Mirrors the leading fields of LagerSekvens, one to one, with a FeilFinnes flag added. The
    ''' price and Ekstra fields of LagerSekvens have no counterpart here.
    ''' </summary>
    Public Class LagerSekvensFeilstatuser
        Public FeilFinnes As Boolean = False
        Public Kode As String = ""
        Public Regnr As String = ""
        Public Sekvens As String = ""
        Public Lagersted As String = ""
        Public Ansvarlig_selger As String = ""                  '1
        Public BestNrImportor As String = ""                    '2
        Public ForventetProduksjonsuke As String = ""             '3
        Public FakturanrImportor As String = ""         '6
        Public Tollnotatnr As String = ""              '8  Sjekket dokumentasjon og iSeries
        Public ReservertAv As String = ""                       '9  Sjekket dokumentasjon og iSeries
        Public Status As String = ""              '10  Sjekket dokumentasjon og iSeries
        Public Klargjoringskode As String = ""          '11  Sjekket dokumentasjon og iSeries
        Public Lokalisering As String = ""      '  12  Sjekket dokumentasjon og iSeries
        Public ForventetSalgspris As String = ""              '13  Sjekket dokumentasjon og iSeries
        Public AvgittTilForhandlernr As String = ""        '14  Sjekket dokumentasjon og iSeries
        Public AvbestiltDato As String = ""
        Public ProdusertDato As String = ""                       '16  Sjekket dokumentasjon og iSeries
        Public AvgittDato As String = ""
        Public SalgsmeldingSendDato As String = ""     '28  Sjekket dokumentasjon og iSeries
        Public ReservertTilDato As String = ""        '29  Sjekket dokumentasjon og iSeries
        ''' <summary>
        ''' Declared without As, so the field's type is Object rather than String. It starts out
        ''' holding an empty String, but it will accept any value, and reads of it are late-bound.
        ''' </summary>
        Public InngaendeFakturaDato = ""    '31  Sjekket dokumentasjon og iSeries
        Public AnkommetLagerDato As String = ""         '34  Sjekket dokumentasjon og iSeries
        Public FortolletDato As String = ""            '35  Sjekket dokumentasjon og iSeries
        Public ForventetLevertDato As String = ""    '37  Sjekket dokumentasjon og iSeries
        Public BestiltDato As String = ""          '42  Sjekket dokumentasjon og iSeries
    End Class
    ''' <summary>
    ''' One stock entry for a vehicle. The text fields default to empty strings; the Solgtrapport
    ''' property has no default, so it stays Nothing until a sale report is attached.
    ''' </summary>
    Public Class LagerSekvens
        Public Kode As String = ""
        Public Regnr As String = ""
        Public Sekvens As String = ""
        Public Lagersted As String = ""
        Public Ansvarlig_selger As String = ""                  '1
        ''' <summary>
        ''' Unlike Ansvarlig_selger, this name is not part of the raw stock data and stays empty
        ''' until it is filled in separately.
        ''' </summary>
        Public Ansvarlig_selger_navn As String = ""             'Hentes etter høytlagring
        Public BestNrImportor As String = ""                    '2
        Public ForventetProduksjonsuke As String = ""             '3
        Public FakturanrImportor As String = ""         '6
        Public Tollnotatnr As String = ""              '8  Sjekket dokumentasjon og iSeries
        Public ReservertAv As String = ""                       '9  Sjekket dokumentasjon og iSeries
        Public Status As String = ""              '10  Sjekket dokumentasjon og iSeries
        Public Klargjoringskode As String = ""          '11  Sjekket dokumentasjon og iSeries
        Public Lokalisering As String = ""      '  12  Sjekket dokumentasjon og iSeries
        Public ForventetSalgspris As String = ""              '13  Sjekket dokumentasjon og iSeries
        Public AvgittTilForhandlernr As String = ""        '14  Sjekket dokumentasjon og iSeries
        Public AvbestiltDato As String = ""
        Public ProdusertDato As String = ""                       '16  Sjekket dokumentasjon og iSeries
        Public AvgittDato As String = ""
        Public SalgsmeldingSendDato As String = ""     '28  Sjekket dokumentasjon og iSeries
        Public ReservertTilDato As String = ""        '29  Sjekket dokumentasjon og iSeries
        Public InngaendeFakturaDato = ""    '31  Sjekket dokumentasjon og iSeries
        Public AnkommetLagerDato As String = ""         '34  Sjekket dokumentasjon og iSeries
        Public FortolletDato As String = ""            '35  Sjekket dokumentasjon og iSeries
        Public ForventetLevertDato As String = ""    '37  Sjekket dokumentasjon og iSeries
        Public BestiltDato As String = ""          '42  Sjekket dokumentasjon og iSeries
        ''' <summary>
        ''' Price and fee amounts are stored as text like every other field here, so they must be
        ''' converted before any arithmetic or comparison.
        ''' </summary>
        Public Innpris As String = ""
        Public BonusFraImportor As String = ""
        Public Engangsavgift As String = ""
        Public Ekstra1 As String = ""
        Public Ekstra2 As String = ""
        Public Ekstra3 As String = ""
        Public Ekstra4 As String = ""
        Public Ekstra5 As String = ""
        Public Ekstra6 As String = ""
        Public Ekstra7 As String = ""
        Public Ekstra8 As String = ""
        ''' <summary>
        ''' Nothing for a stock entry that has no attached sale. Check it before reading
        ''' SolgtSekvens or Faktura through it.
        ''' </summary>
        Public Property Solgtrapport As Bil.SolgtRapport
    End Class
    ''' <summary>
    ''' One sale entry for a vehicle, keyed by Kode, Regnr and Sekvens. It is the type held by
    ''' Bil.SolgtRapport.SolgtSekvens.
    ''' </summary>
    Public Class SolgtSekvens
        Public Kode As String = ""
        Public Regnr As String = ""
        Public Sekvens As String = ""
        Public SolgtAv As String = ""                 '1
        Public SolgtDato As String = ""               '12
        Public InnbytteRegnr As String = ""           '13
        Public RegistrertDato As String = ""          '14
        Public KjoperKode As String = ""              '15
        Public BetalingsBetingelse As String = ""     '16
        Public Forsikringselskap As String = ""       '22
        Public LovetLevertDato As String = ""         '31
        Public EkstrautstyrLevert As String = ""      '32
        Public FakturaKode As String = ""             '37
        Public Kontraktnr As String = ""             '38
        Public KontraktDato As String = ""            '39
        Public KontraktKundenr As String = ""         '40
        Public KommisjonFakturanr As String = ""      '44
        Public KommisjonDato As String = ""           '45
        Public KommisjonFakturaKundenr As String = "" '46
        ''' <summary>
        ''' Has no initializer, unlike its neighbours, so it is Nothing until assigned. Check for
        ''' Nothing before calling any String method on it.
        ''' </summary>
        Public Fakturanr As String                    '50
        Public FakturaDato As String = ""             '51
        Public FakturaKundenr As String = ""         '52
        Public Kreditnotanr As String = ""            '53
        Public KreditnotaDato As String = ""          '54
        Public KreditnotaKundenr As String = ""       '55
        Public Innbyttkode As String = ""             '56
        Public Status As String = ""                  '57
        Public SisteForfall As String = ""          '58
        Public KmstandVedLevering As String = ""                   '4
        Public Fakturatype As String = ""
        Public Salgsted As String = ""
        ''' <summary>
        ''' Empty by default. Nothing in this class links it to InnbytteRegnr, so the two must be
        ''' filled together by the caller.
        ''' </summary>
        Public InnbytteRegnrSekvens As String = ""      '13
    End Class
End Class
