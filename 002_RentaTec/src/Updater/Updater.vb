Namespace Updater
    ''' <summary>
    ''' Declares no members, so instances carry no state or behaviour.
    ''' </summary>
    Public Class Updater

    End Class

End Namespace
