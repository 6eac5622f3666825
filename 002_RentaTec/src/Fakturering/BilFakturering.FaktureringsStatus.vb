' Defines, nested inside BilFakturering.BilOrdre, a plain data holder for an order's invoicing
' status, plus three enums of return results. FaktureringsStatus only stores and hands back
' strings through get/set pairs. No member checks, parses or links the values, so any format rules
' live with whatever code fills or reads the object. The enums give each outcome a named member
' whose trailing digits mirror a code, but each member's integer value comes from its position in
' the list. Importing the enclosing class lets this file name the nested types without the outer
' class prefix.
Imports RentaTec.Fakturering.BilFakturering

Namespace Fakturering

    Partial Public Class BilFakturering


        Partial Public Class BilOrdre

            ''' <summary>
            ''' Each property passes straight through to exactly one backing field, so a value read
            ''' back is always the value last set. No property depends on another, and no state is
            ''' shared between instances. The object groups order data, invoice and print settings,
            ''' dates, vehicle registration, payer details and KID.
            ''' </summary>
            Public Class FaktureringsStatus
                ''' <summary>
                ''' All nineteen fields are String, even the amount, the dates, the time and the
                ''' copy count. Each stays Nothing until it is set, except _KID.
                ''' </summary>
                Private _ordrenr As String
                Private _ordredato As String
                Private _belop As String
                Private _ordrestatus As String
                Private _ordretype As String
                Private _fakturaFormular As String
                Private _kopierAntall As String
                Private _kopierFormular As String
                Private _skriverId As String
                Private _fakturadato As String
                Private _forfallsdato As String
                Private _forfallstid As String
                Private _regnr As String
                Private _regnrbeskrivelse As String
                Private _betalerskundenr As String
                Private _betalersnavn As String
                Private _fakturanr As String
                Private _returstatus As String
                Private _KID As String

                Public Sub New()
                    ' KID is the only field given a start value. A new instance therefore returns
                    ' an empty string for KID but Nothing for every other property until that
                    ' property is assigned.
                    _KID = ""
                End Sub
#Region "Properties"
                Public Property Fakturanr() As String
                    Get
                        Return _fakturanr
                    End Get
                    Set(ByVal value As String)
                        _fakturanr = value
                    End Set
                End Property
                Public Property Ordrenr() As String
                    Get
                        Return _ordrenr
                    End Get
                    Set(ByVal value As String)
                        _ordrenr = value
                    End Set
                End Property
                Public Property Ordredato() As String
                    Get
                        Return _ordredato
                    End Get
                    Set(ByVal value As String)
                        _ordredato = value
                    End Set
                End Property
                ''' <summary>
                ''' The amount is kept as text, not as a number. Arithmetic or numeric comparison
                ''' needs an explicit parse, whose outcome depends on the format the setter
                ''' received.
                ''' </summary>
                Public Property Belop() As String
                    Get
                        Return _belop
                    End Get
                    Set(ByVal value As String)
                        _belop = value
                    End Set
                End Property
                Public Property Ordrestatus() As String
                    Get
                        Return _ordrestatus
                    End Get
                    Set(ByVal value As String)
                        _ordrestatus = value
                    End Set
                End Property
                Public Property Ordretype() As String
                    Get
                        Return _ordretype
                    End Get
                    Set(ByVal value As String)
                        _ordretype = value
                    End Set
                End Property
                Public Property FakturaFormular() As String
                    Get
                        Return _fakturaFormular
                    End Get
                    Set(ByVal value As String)
                        _fakturaFormular = value
                    End Set
                End Property
                ''' <summary>
                ''' The copy count is also text. A caller that needs a number must convert it and
                ''' deal with Nothing or non-numeric input itself.
                ''' </summary>
                Public Property KopierAntall() As String
                    Get
                        Return _kopierAntall
                    End Get
                    Set(ByVal value As String)
                        _kopierAntall = value
                    End Set
                End Property
                Public Property KopierFormular() As String
                    Get
                        Return _kopierFormular
                    End Get
                    Set(ByVal value As String)
                        _kopierFormular = value
                    End Set
                End Property
                Public Property SkriverId() As String
                    Get
                        Return _skriverId
                    End Get
                    Set(ByVal value As String)
                        _skriverId = value
                    End Set
                End Property
                ''' <summary>
                ''' Dates are strings too, so comparing two of them compares text. That ordering
                ''' matches chronological order only if the stored format puts the year first.
                ''' </summary>
                Public Property Fakturadato() As String
                    Get
                        Return _fakturadato
                    End Get
                    Set(ByVal value As String)
                        _fakturadato = value
                    End Set
                End Property
                Public Property Forfallsdato() As String
                    Get
                        Return _forfallsdato
                    End Get
                    Set(ByVal value As String)
                        _forfallsdato = value
                    End Set
                End Property
                Public Property Forfallstid() As String
                    Get
                        Return _forfallstid
                    End Get
                    Set(ByVal value As String)
                        _forfallstid = value
                    End Set
                End Property

                Public Property Regnr() As String
                    Get
                        Return _regnr
                    End Get
                    Set(ByVal value As String)
                        _regnr = value
                    End Set
                End Property
                Public Property Regnrbeskrivelse() As String
                    Get
                        Return _regnrbeskrivelse
                    End Get
                    Set(ByVal value As String)
                        _regnrbeskrivelse = value
                    End Set
                End Property
                Public Property BetalersKundenr() As String
                    Get
                        Return _betalerskundenr
                    End Get
                    Set(ByVal value As String)
                        _betalerskundenr = value
                    End Set
                End Property
                Public Property BetalersNavn() As String
                    Get
                        Return _betalersnavn
                    End Get
                    Set(ByVal value As String)
                        _betalersnavn = value
                    End Set
                End Property
                Public Property Returstatus() As String
                    Get
                        Return _returstatus
                    End Get
                    Set(ByVal value As String)
                        _returstatus = value
                    End Set
                End Property
                ''' <summary>
                ''' KID starts as an empty string from the constructor. As with every other
                ''' property, the setter stores whatever it is given, Nothing included.
                ''' </summary>
                Public Property KID() As String
                    Get
                        Return _KID
                    End Get
                    Set(ByVal value As String)
                        _KID = value
                    End Set
                End Property
#End Region
            End Class

            ''' <summary>
            ''' No member has an explicit value, so each takes its position counting from zero.
            ''' OK_00 is 0, Ikke_funnet_51 is 1, Tidligere_slettet_56 is 5 and Generell_feil_99 is
            ''' 11. Casting a received number such as 51 to this type gives an unnamed value, not
            ''' Ikke_funnet_51, so turning a code into a member has to go by the name or by a
            ''' lookup.
            ''' </summary>
            Public Enum BelopslinjeReturMelding
                OK_00
                Ikke_funnet_51
                Finnes_52
                Ikke_tillatt_53
                Ugyldig_linjetype_54
                Tidligere_slettet_56
                Feil_i_antall_61
                Feil_i_mvakode_62
                Feil_i_pris_63
                Feil_i_tekst_64
                Feil_i_salgskanal_65
                Generell_feil_99
            End Enum


            ''' <summary>
            ''' Positions again count from zero. OK_00 is 0, Ordrenr_ikke_angitt_01 is 1, Slettet_55
            ''' is 4 and Generell_feil_99 is 5, whatever the digits in the names say.
            ''' </summary>
            Public Enum BilOrdreHentReturMelding
                OK_00
                Ordrenr_ikke_angitt_01
                Ikke_funnet_51
                Ikke_tillatt_52
                Slettet_55
                Generell_feil_99
            End Enum

            ''' <summary>
            ''' Here OK_00 comes last, so it is 5 while Ordre_ikke_funnet_51 is 0. A default or
            ''' zero-initialized SluttmeldReturMelding therefore reads as Ordre_ikke_funnet_51, not
            ''' OK_00, unlike the other two enums, where zero is OK_00.
            ''' </summary>
            Public Enum SluttmeldReturMelding
                Ordre_ikke_funnet_51
                Ikke_tillatt_53
                Ordre_er_fakturert_54
                Ordre_har_feil_status_61
                Generell_feil_99
                OK_00

            End Enum

        End Class

    End Class
End Namespace
