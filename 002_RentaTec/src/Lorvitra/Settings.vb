Imports System.Configuration

Namespace Lorvitra
    ''' <summary>
    ''' The dealer service's addresses and client credentials, from the program's appSettings
    ''' (Lorvitra.root_url, Lorvitra.base_url, Lorvitra.client_id, Lorvitra.secret).
    ''' </summary>
    Public Class Settings
        Public ReadOnly Property root_url As String = ConfigurationManager.AppSettings("Lorvitra.root_url")
        Public ReadOnly Property base_url As String = ConfigurationManager.AppSettings("Lorvitra.base_url")
        Public ReadOnly Property client_id As String = ConfigurationManager.AppSettings("Lorvitra.client_id")
        Public ReadOnly Property secret As String = ConfigurationManager.AppSettings("Lorvitra.secret")
    End Class
End Namespace
