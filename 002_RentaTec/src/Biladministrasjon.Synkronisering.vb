' Defines plain data holders for synchronising car registration data with Autosys, with no logic
' beyond property storage. BilregInfo holds six technical values in explicit private fields behind
' getters and setters. SynkBilInfo holds the same six values as auto-properties, together with the
' registration, brand, model, chassis, year, colour and type data of one car.
Partial Public Class Biladministrasjon

    Partial Public Class Admin

        Partial Public Class AutosysSynkronisering
            Partial Public Class BilregInfo
                ''' <summary>
                ''' Backing fields have no initial value, so each property returns Nothing until it
                ''' is assigned.
                ''' </summary>
                Private _Vekt As String
                Private _Typegodkjenningskode As String
                Private _Motorvolum As String
                Private _Dekkdimensjon As String
                Private _Girkode As String
                Private _Drivhjul As String

                Public Property Vekt() As String
                    Get
                        Return _Vekt
                    End Get
                    Set(ByVal value As String)
                        _Vekt = value
                    End Set
                End Property

                Public Property Typegodkjenningskode() As String
                    Get
                        Return _Typegodkjenningskode
                    End Get
                    Set(ByVal value As String)
                        _Typegodkjenningskode = value
                    End Set
                End Property

                Public Property Motorvolum() As String
                    Get
                        Return _Motorvolum
                    End Get
                    Set(ByVal value As String)
                        _Motorvolum = value
                    End Set
                End Property

                Public Property Dekkdimensjon() As String
                    Get
                        Return _Dekkdimensjon
                    End Get
                    Set(ByVal value As String)
                        _Dekkdimensjon = value
                    End Set
                End Property

                Public Property Girkode() As String
                    Get
                        Return _Girkode
                    End Get
                    Set(ByVal value As String)
                        _Girkode = value
                    End Set
                End Property

                Public Property Drivhjul() As String
                    Get
                        Return _Drivhjul
                    End Get
                    Set(ByVal value As String)
                        _Drivhjul = value
                    End Set
                End Property

            End Class

            ''' <summary>
            ''' Flat record of one car's data; every value, dates and years included, is kept as a
            ''' String.
            ''' </summary>
            Public Class SynkBilInfo
                Public Property Regnr As String
                Public Property Merke As String
                Public Property Modell As String
                Public Property Modellbeskrivelse As String
                Public Property Chassisnr As String
                Public Property Aarsmodell As String
                Public Property ForsteGangRegistrert As String
                Public Property UtvendigFarge As String
                Public Property Biltype As String
                ''' <summary>
                ''' These six properties share their names with the ones in BilregInfo, so values
                ''' can be copied across one to one.
                ''' </summary>
                Public Property Vekt As String
                Public Property Typegodkjenningskode As String
                Public Property Motorvolum As String
                Public Property Dekkdimensjon As String
                Public Property Girkode As String
                Public Property Drivhjul As String
            End Class

        End Class

    End Class


End Class
