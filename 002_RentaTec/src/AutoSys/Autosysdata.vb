' A plain data holder for one vehicle record: seventy-odd public String fields, each initialised
' to an empty string, plus one Boolean flag. It has no methods, so code outside this class fills
' the fields and reads them back. Because every string starts as "" rather than Nothing, a reader
' can compare or concatenate any field without a null check, even when the field was never set.
Namespace AutoSys


    ''' <summary>
    ''' Every value is held as text, including ones that look numeric or date-like. Any parsing,
    ''' unit handling or validation is left to the code that reads the fields.
    ''' </summary>
    Public Class AutosysData

        Public FraSystem As String = ""
        Public Regnr As String = ""
        Public Understellsnr As String = ""
        Public Aarsmodell As String = ""
        Public ForsteRegdatoNorge As String = ""
        Public Farge As String = ""
        Public Merkekode As String = ""
        Public Merketekst As String = ""
        Public Modellbetegnelse As String = ""
        Public Biltype As String = ""
        Public Typebetegnelse As String = ""
        Public Kjoretoygruppe As String = ""
        Public Motorytelse As String = ""
        Public Slagvolum As String = ""
        Public Drivstoffkode As String = ""
        Public Drivstoff As String = ""
        Public Lengde As String = ""
        Public Bredde As String = ""
        Public DekkdimensjonForan As String = ""
        Public DekkdimensjonBak As String = ""
        Public FelgdimensjonForan As String = ""
        Public FelgdimensjonBak As String = ""
        Public LiForan As String = ""
        Public liBak As String = ""
        Public MinHastForan As String = ""
        Public MinHastBak As String = ""
        Public MinInnpressForan As String = ""
        Public MinInnpressBak As String = ""
        Public MaksSporvForan As String = ""
        Public MaksSporvBak As String = ""
        Public Totalvekt As String = ""
        Public Egenvekt As String = ""
        Public TillattForakselLast As String = ""
        Public TillattBakakselLast As String = ""
        ''' <summary>
        ''' The trailing underscore is needed because Variant is a reserved keyword in Visual Basic.
        ''' Without the underscore the name would have to be written in brackets.
        ''' </summary>
        Public Variant_ As String = ""
        Public Versjon As String = ""
        ''' <summary>
        ''' Bruktimportert and Bruktimportert2, like FabmontertPartikkelfilter and its "2" twin, are
        ''' two independent fields. Nothing in this class links their values.
        ''' </summary>
        Public Bruktimportert As String = ""
        Public Bruktimportert2 As String = ""
        Public AvregDato As String = ""
        Public AntallAksler As String = ""
        Public AntallAkslerMedDrift As String = ""
        Public TilhengerVektMedBrems As String = ""
        Public TilhengerVektUtenBrems As String = ""
        Public LengdeTilTilhengerkobling As String = ""
        Public MaksBelastningTilhenger As String = ""
        Public MaksTaklast As String = ""
        Public VogntogVekt As String = ""
        Public YtelsesmaalKode As String = ""
        Public YtelsesmaalTekst As String = ""
        Public PKKDatoSistGodkjent As String = ""
        Public PKKDatoNesteFrist As String = ""
        Public SistRegdato As String = ""
        Public Reg1GmndDag As String = ""
        Public Co2Utslipp As String = ""
        Public EuroNorm As String = ""
        Public SitteplasserTotalt As String = ""
        Public FabmontertPartikkelfilter As String = ""
        Public FabmontertPartikkelfilter2 As String = ""
        Public Typegodkjenningsnr As String = ""
        Public EuHovednr As String = ""
        Public Rammekarosseri As String = ""
        Public Motormerking As String = ""
        Public Girkasse As String = ""
        Public StanddBa As String = ""
        Public Omdreininger As String = ""
        Public GyldigFraUnr As String = ""
        Public DrivendeHjul As String = ""
        Public VognkortAnm As String = ""
        Public IdentitetAnm As String = ""

        ''' <summary>
        ''' This is the only non-string member. It starts False, so a new instance reads as unset
        ''' until some other code assigns True.
        ''' </summary>
        Public Funnet As Boolean = False

    End Class
End Namespace
