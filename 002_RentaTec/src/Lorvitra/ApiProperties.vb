Option Strict On
Option Explicit On
Option Infer Off

Imports Newtonsoft.Json

Namespace Lorvitra

    ''' <summary>
    ''' Values sent as headers on every client built by getClient; Token is placed after "Bearer "
    ''' unchanged.
    ''' </summary>
    Public Class ApiProperties
        Property Token As String
        Property Organisation As String

        Public Sub New(ByVal token As String, ByVal organisation As String)
            Me.Token = token
            Me.Organisation = organisation
        End Sub

    End Class

    ''' <summary>
    ''' Handle the connection to the API, be sure that all
    ''' actions go through this class instead of making a direct
    ''' call to the API.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class APIConnector

        ''' <summary>
        ''' Returns a WebClient typed as Object, so callers must cast it back. It carries Norwegian
        ''' language, organisation and bearer-token headers but no base address.
        ''' </summary>
        Public Shared Function getClient(ByVal props As ApiProperties) As Object
            Dim Settings As New Settings

            Dim APIClient As New Net.WebClient

            APIClient.Headers.Add("Accept-Language", "no-NO")
            APIClient.Headers.Add("x-mme-organisation", props.Organisation)
            APIClient.Headers.Add("Authorization", "Bearer " & props.Token)

            Return APIClient
        End Function

    End Class

End Namespace
