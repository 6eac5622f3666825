' Asks the service-campaign endpoint, asynchronously, for the campaigns of one vehicle
' identification number and hands the result to subscribers of CampaignesReturned. GetCampaignes
' records the requested filter in a field, gets a WebClient from APIConnector and starts the
' download, and CampaignesLoaded runs when it completes. On success that handler parses the JSON
' list and, unless the filter is RECALL_ALL, keeps only campaigns whose statusVin equals the
' filter's name. On failure it tries to read the error body as a KampanjeResponse and records the
' HTTP status. The filter field is shared per instance, so overlapping calls all use the filter of
' the latest call.
Imports Newtonsoft.Json
Imports System.Net
Namespace Lorvitra

Public Class LorvitraKampanje

    ''' <summary>
    ''' Member names are compared as text with each campaign's statusVin, so they must match the
    ''' service's values exactly, while RECALL_ALL turns filtering off.
    ''' </summary>
    Public Enum FilterStatus
        RECALL_ALL
        RECALL_NOT_SERVICED_YET
        RECALL_ALREADY_SERVICED
        RECALL_SCRAPPED
        RECALL_SOLD_ABROAD
        RECALL_REASSIGNED
        RECALL_VISITING_OWNER
        RECALL_VEHICLE_TOO_OLD
    End Enum

    ''' <summary>
    ''' Carries the campaign list plus http_resp_code, which is "200" on success and the status name
    ''' on an HTTP error.
    ''' </summary>
    Public Class KampanjeResponse : Inherits ApiResponse
        Public Property Kampanjer As List(Of Kampanje)
    End Class

    Public Class Kampanje


        Public Class KampanjeBeskrivelser
            Public Property description As String
            Public Property locale As String
        End Class


        Public Class KampanjeVarianter

            Public Class KampanjeOperasjoner
                Public Property description As String
                Public Property groupId As String
                Public Property operationCode As String
                Public Property operationHours As String
                ''' <summary>
                ''' The JSON field "optional" is a Visual Basic keyword, so it is mapped onto
                ''' isOptional by attribute.
                ''' </summary>
                <JsonProperty("optional")> Public Property isOptional As Boolean
                Public Property orderId As String
            End Class


            Public Class Kampanjedeler
                Public Property description As String
                Public Property groupId As String
                Public Property maxQuantity As String
                Public Property orderId As String
                Public Property partNumber As String
                Public Property quantity As String
            End Class


            Public Class KampanjeSublets
                Public Property amount As String
                Public Property groupId As String
                Public Property maxAmount As String
                Public Property orderId As String
                Public Property subletCode As String
            End Class

            Public Class KampanjeVariantBeskrivelser
                Public Property description As String
                Public Property fullDescription As String
                Public Property locale As String
            End Class

            Public Property assemblyGroupCode As String
            Public Property campaignOperations As List(Of KampanjeOperasjoner)
            Public Property campaignParts As List(Of Kampanjedeler)
            Public Property campaignSublets As List(Of KampanjeSublets)
            Public Property campaignVariantDescriptions As List(Of KampanjeVariantBeskrivelser)
            Public Property campaignVariantNumber As String
            Public Property casualPartNumber As String
            Public Property damageCode As String
            Public Property description As String
            Public Property diagnosticTroubleCode As String
            Public Property locationCode As String
            Public Property mileageInWarranty As String
            Public Property mileageUnit As String
            Public Property monthInWarranty As String
            Public Property processNumber As String
            Public Property subAssemblyGroupCode As String
            Public Property symptomCode As String
            Public Property technicalServiceCampaignType As String
            Public Property validToDate As String

        End Class

        Public Property campaignDescriptions As KampanjeBeskrivelser
        Public Property campaignNumber As String
        Public Property campaignType As String
        Public Property campaignVariants As List(Of KampanjeVarianter)
        Public Property description As String
        Public Property endDate As String
        Public Property startDate As String
        Public Property statusVin As String

    End Class

    Private Property ApiProperties As ApiProperties

    Private settings As Settings
    Private _currentFilterStatus As FilterStatus = FilterStatus.RECALL_ALL

    ''' <summary>
    ''' Raised exactly once per completed request, on success, error or cancellation.
    ''' </summary>
    Public Event CampaignesReturned(sender As Object, data As KampanjeResponse)

    Sub New(props As ApiProperties)
        Me.ApiProperties = props
        Me.settings = New Settings
    End Sub

    ''' <summary>
    ''' Always returns True right away, and the outcome arrives only through CampaignesReturned. The
    ''' VIN is placed into the URL path as given.
    ''' </summary>
    Public Function GetCampaignes(vin As String,
                                  Optional filter_status As FilterStatus = FilterStatus.RECALL_ALL) As Boolean
        _currentFilterStatus = filter_status
        Dim requestClient As WebClient = APIConnector.getClient(Me.ApiProperties)
        ' Each call gets a new client and its own handler subscription, and CampaignesLoaded
        ' disposes that client when done.
        AddHandler requestClient.DownloadStringCompleted, AddressOf CampaignesLoaded

        Dim uri As New Uri(settings.base_url & "/vehicles/vins/" & vin & "/servicecampaigns")
        requestClient.DownloadStringAsync(uri)


        Return True
    End Function

    ''' <summary>
    ''' Handles both branches, and on every path subscribers receive a KampanjeResponse rather than
    ''' an exception.
    ''' </summary>
    Private Sub CampaignesLoaded(sender As WebClient, e As DownloadStringCompletedEventArgs)
        Dim kampList As New KampanjeResponse
        ' A cancellation without an error leaves the WebException and response as Nothing, so
        ' subscribers get an empty KampanjeResponse with no status code and no campaign list.
        If e.Error IsNot Nothing OrElse e.Cancelled Then
            Dim exception As WebException = TryCast(e.Error, WebException)
            Dim resp As HttpWebResponse = If(exception IsNot Nothing, TryCast(exception.Response, HttpWebResponse), Nothing)
            If resp IsNot Nothing Then
                Try
                    Using errorReader As New IO.StreamReader(resp.GetResponseStream())
                        ' A body that is not JSON raises JsonException, which is ignored, leaving
                        ' the empty default response in place.
                        Dim errorResponse As KampanjeResponse = JsonConvert.DeserializeObject(Of KampanjeResponse)(errorReader.ReadToEnd())
                        If errorResponse IsNot Nothing Then kampList = errorResponse
                    End Using
                Catch ex As JsonException
                End Try
                ' StatusCode.ToString gives the enumeration name, so a 404 is recorded as
                ' "NotFound", not as a number.
                kampList.http_resp_code = resp.StatusCode.ToString
            End If
            RaiseEvent CampaignesReturned(Me, kampList)
        Else
            kampList.http_resp_code = "200"
            kampList.Kampanjer = JsonConvert.DeserializeObject(Of List(Of Kampanje))(e.Result)
            If _currentFilterStatus <> FilterStatus.RECALL_ALL Then
                Dim filteredList As New List(Of Kampanje)
                For Each kamp As Kampanje In kampList.Kampanjer
                    ' With RECALL_SCRAPPED, only campaigns whose statusVin is exactly
                    ' "RECALL_SCRAPPED" are kept.
                    If kamp.statusVin = _currentFilterStatus.ToString Then
                        filteredList.Add(kamp)
                    End If
                Next
                kampList.Kampanjer = filteredList
            End If
            RaiseEvent CampaignesReturned(Me, kampList)
        End If

        ' Disposal comes after the event, so subscribers run while the client is still open.
        sender.Dispose()

    End Sub

End Class
End Namespace
