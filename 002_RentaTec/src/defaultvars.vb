Imports Microsoft.VisualBasic

Module defaultvars

    ''' <summary>
    ''' Connection string for LordeVanFelles; its timeout of 1 makes an unreachable server fail within
    ''' a second. The appSetting flexifellesconnstr, where given, takes its place.
    ''' </summary>
    Public flexifellesconnstr As String = If(Configuration.ConfigurationManager.AppSettings("flexifellesconnstr"), "Server=203.0.113.10;Database=LordeVanFelles;Uid=flexifelles;Pwd=YOUR_PASSWORD;Connection Timeout=1;")

End Module
