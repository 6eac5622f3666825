Option Explicit On
Option Strict On
Imports Integrations.Integrations.Shops.Valretro

Namespace Integrations.Shops.Valretro
    ''' <summary>
    ''' Holds the session state shared by every method. LogIn fills the token and the default
    ''' warehouse, and LogOut, GetDirectShopUrl and GetBasket all send them to the remote services,
    ''' so LogIn has to succeed first.
    ''' </summary>
    Public Class ValretroShop
        Dim SecurityToken As Guid
        Dim WarehouseCode As String
        Dim WarehouseName As String

        Public Sub LogIn(ByVal loginName As String, ByVal password As String)
            Dim externalAccessService As New ValretroWs.ExternalAccessService.ExternalAccessService()
            ' Any exception from the remote login call reaches callers as CouldNotLogInException,
            ' not as the service's own exception type.
            Try
                SecurityToken = externalAccessService.Login(loginName, password, "", "")
            Catch e As Exception
                Throw New CouldNotLogInException()
            End Try
            ' For a Guid, Nothing means Guid.Empty, so a login call that returns the empty Guid
            ' also counts as a failed login.
            If (SecurityToken = Nothing) Then
                Throw New CouldNotLogInException()
            End If
            Dim ss As New ValretroWs.ShoppingService.ShoppingService()
            ' If several warehouses are flagged as default, the last one listed wins. If none is
            ' flagged, WarehouseCode and WarehouseName keep their earlier values, which are
            ' Nothing on a new instance.
            For Each wareHouse As ValretroWs.ShoppingService.WareHouse In ss.GetWareHouses(SecurityToken).WareHouses
                If (wareHouse.IsDefault) Then
                    WarehouseCode = wareHouse.WareHouseCode
                    WarehouseName = wareHouse.WareHouseName
                End If
            Next
        End Sub

        Public Sub LogOut()
            Dim externalAccessService As New ValretroWs.ExternalAccessService.ExternalAccessService()
            externalAccessService.Logout(SecurityToken)
        End Sub

        Public Function GetDirectShopUrl(ByVal regnr As String) As String
            Dim url As String = ""
            Dim bs As New ValretroWs.BasketService.BasketService()
            ' Only the trimmed registration number carries a search value. The two empty strings
            ' and -1 fill the TecDoc, Category_ID and CategoryName parameters of GetUrl.
            url = bs.GetUrl(SecurityToken, regnr.Trim(), "", CInt("-1"), "")
            Return url
        End Function
        Public Function GetBasket(ByVal regnr As String) As ValretroWs.BasketService.ShoppingBasketReply
            Dim bs As New ValretroWs.BasketService.BasketService()
            ' Queries the default warehouse chosen in LogIn. Unlike GetDirectShopUrl, this sends
            ' the registration number untrimmed.
            Return bs.GetBasketByRegNr(SecurityToken, WarehouseCode, regnr)
        End Function
    End Class
    ''' <summary>
    ''' Thrown by LogIn. Its Message is the same fixed text whatever caused the failure.
    ''' </summary>
    Public Class CouldNotLogInException
        Inherits Exception
        Public Overrides ReadOnly Property Message() As String
            Get
                Return "Could not log in to Valretro Webshop."
            End Get
        End Property
    End Class
End Namespace
