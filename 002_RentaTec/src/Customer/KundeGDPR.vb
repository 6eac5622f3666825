' Reads and writes one customer's contact consents and their audit stamps through a single IBM i
' stored procedure, ixneRa.dtp319r, which takes nineteen in/out parameters. HentKontaktValg sends
' only the customer number and builds a new KontaktValg from what the procedure returns.
' OppdaterKontaktValg sends the consent fields of an existing KontaktValg and then overwrites that
' same object with the output. The two higher-level routines fetch first, change fields, then
' write. OppdaterSendtForesporsel marks the request as sent, and OppdaterFraWeb turns a web
' consent form into the record's J-or-empty flags.
Namespace Customer
Public Class KundeGDPR


#Region "Classes"
    ''' <summary>
    ''' Holds one customer's record as nineteen strings, one per procedure parameter and in the same
    ''' order. The eight request and consent fields start as empty strings, while KundeNr and the
    ''' audit and return fields start as Nothing until a call fills them.
    ''' </summary>
    Public Class KontaktValg

        Public Property KundeNr As String
        ''' <summary>
        ''' Within this class only OppdaterSendtForesporsel assigns it directly ("J"). Otherwise its
        ''' value comes from the procedure output.
        ''' </summary>
        Public Property ForesporSendt As String = ""
        ''' <summary>
        ''' OppdaterFraWeb fills it only while it is empty, so the first web answer that grants
        ''' anything fixes it at "J" and later answers leave it as it is.
        ''' </summary>
        Public Property ForesporSvart As String = ""
        ''' <summary>
        ''' As OppdaterFraWeb maps it: S for SMS only, E for email only, B for both, and empty for
        ''' neither or any other combination of form values.
        ''' </summary>
        Public Property Mediatype As String = ""
        ''' <summary>
        ''' When set from the web form, this flag and the next four hold "J" if granted and ""
        ''' otherwise. Values read back from the procedure are stored trimmed, as returned.
        ''' </summary>
        Public Property ReklameTillatt As String = ""
        Public Property PKKInnkallingTillatt As String = ""
        Public Property ServiceInnkallingTillatt As String = ""
        Public Property DekkhotellInnkallingTillatt As String = ""
        Public Property SosialeMedierTillatt As String = ""
        ''' <summary>
        ''' The creation and change stamps come only from the procedure's output.
        ''' OppdaterKontaktValg sends them empty and overwrites them after the call.
        ''' </summary>
        Public Property OpprettetDato As String
        Public Property OpprettetKl As String
        Public Property OpprettetAvBruker As String
        Public Property EndretDato As String
        Public Property EndretKl As String
        Public Property EndretAvBruker As String
        ''' <summary>
        ''' OppdaterFraWeb fills this pair from the local clock in the current culture's short date
        ''' and time formats. OppdaterSendtForesporsel resends whatever pair the fetch returned.
        ''' </summary>
        Public Property HentetFraWebDato As String
        Public Property HentetFraWebKl As String
        Public Property ForrigeEndretAvBruker As String
        ''' <summary>
        ''' Holds whatever the procedure leaves in its last parameter. No method here branches on
        ''' it, so callers that care must read it themselves.
        ''' </summary>
        Public Property Returkode As String

    End Class
#End Region

#Region "Procedures"
    ''' <summary>
    ''' Fetches the record, sets ForesporSendt to "J" and writes every other consent field back as
    ''' fetched. The write relies on the fetch for the current flags, because a fresh KontaktValg
    ''' would send empty flags and no customer number.
    ''' </summary>
    Public Shared Sub OppdaterSendtForesporsel(kundenr As String, server As RentaTec.Iseries.Server)
        Dim kv = HentKontaktValg(kundenr, server)
        kv.ForesporSendt = "J"
        ' The refreshed instance is the same object, and it is not passed back to the caller.
        kv = OppdaterKontaktValg(kv, server)
    End Sub

    ''' <summary>
    ''' Applies a web consent form to the stored record. It fetches the record for co.CustomerID,
    ''' replaces Mediatype and the five consent flags from the form, stamps the web fetch time,
    ''' writes the record back and returns the refreshed instance. A form value counts only when it
    ''' is exactly "1" (or "0" for the media pair). VB string equality treats Nothing as empty, so a
    ''' missing value simply counts as not granted.
    ''' </summary>
    Public Shared Function OppdaterFraWeb(co As RestAPI.Consent.ConsentOptions, server As RentaTec.Iseries.Server) As KontaktValg
        Dim kv As KontaktValg = HentKontaktValg(co.CustomerID, server)
        With kv
            ' Becomes "J" as soon as any channel or consent is granted and stays "" when none is.
            ' It is used only to fill an unanswered ForesporSvart.
            Dim svartimelding = ""
            ' Example: SMS "1" with Email "0" gives S. SMS "1" with Email "" matches no branch and
            ' clears Mediatype.
            If co.SMS = "1" And co.Email = "0" Then
                .Mediatype = "S"
                svartimelding = "J"
            ElseIf co.SMS = "0" And co.Email = "1" Then
                .Mediatype = "E"
                svartimelding = "J"
            ElseIf co.SMS = "1" And co.Email = "1" Then
                .Mediatype = "B"
                svartimelding = "J"
            Else
                ' Clearing here leaves svartimelding untouched, so a form that grants nothing at
                ' all leaves it empty.
                .Mediatype = ""
            End If

            If co.Marketing = "1" Then
                .ReklameTillatt = "J"
                svartimelding = "J"
            Else
                .ReklameTillatt = ""
            End If

            If co.DigitalMarketing = "1" Then
                .SosialeMedierTillatt = "J"
                svartimelding = "J"
            Else
                .SosialeMedierTillatt = ""
            End If

            If co.PKK_Notification = "1" Then
                .PKKInnkallingTillatt = "J"
                svartimelding = "J"
            Else
                .PKKInnkallingTillatt = ""
            End If

            If co.Service_Notification = "1" Then
                .ServiceInnkallingTillatt = "J"
                svartimelding = "J"
            Else
                .ServiceInnkallingTillatt = ""
            End If

            If co.Tier_Notification = "1" Then
                .DekkhotellInnkallingTillatt = "J"
                svartimelding = "J"
            Else
                .DekkhotellInnkallingTillatt = ""
            End If

            ' Stored as text in the current culture's short date and time formats.
            ' OppdaterKontaktValg sends this pair to the procedure as held.
            .HentetFraWebDato = DateTime.Now.ToShortDateString
            .HentetFraWebKl = DateTime.Now.ToShortTimeString

            ' A recorded answer is never overwritten. A stored "J" stays "J" even if this form
            ' grants nothing, while an empty value becomes "J" only if the form granted something.
            If .ForesporSvart = "" Then
                .ForesporSvart = svartimelding
            End If

        End With

        ' Replaces kv's content with what the procedure returns, including Returkode. The caller
        ' therefore sees the stored state rather than only the form values.
        kv = OppdaterKontaktValg(kv, server)

        Return kv
    End Function

    ''' <summary>
    ''' Sends the nine consent fields and the web fetch date and time of kv for kv.KundeNr and
    ''' refreshes kv in place from the procedure's output. The same instance is returned.
    ''' server.Connection is not opened here, so it must already be open. Errors from the call are not caught.
    ''' </summary>
    Public Shared Function OppdaterKontaktValg(kv As KontaktValg, server As RentaTec.Iseries.Server) As KontaktValg
        With kv
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                ' The nineteen markers are bound by position, so the Add order below must match
                ' the procedure's parameter list. The parameter names do not decide the binding.
                cmd.CommandText = "call ixneRa.dtp319r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

                'Kunde
                Dim pKundenr As New IBM.Data.DB2.iSeries.iDB2Parameter("KundeNr", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = kv.KundeNr
                   }
                Dim pForesporSendt As New IBM.Data.DB2.iSeries.iDB2Parameter("ForesporSendt", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = kv.ForesporSendt
                   }
                Dim pForesporSvart As New IBM.Data.DB2.iSeries.iDB2Parameter("ForesporSvart", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = kv.ForesporSvart
                   }

                Dim pMediatype As New IBM.Data.DB2.iSeries.iDB2Parameter("Mediatype", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = kv.Mediatype
                   }
                Dim pReklameTillatt As New IBM.Data.DB2.iSeries.iDB2Parameter("ReklameTillatt", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = kv.ReklameTillatt
                   }
                Dim pPKKInnkallingTillatt As New IBM.Data.DB2.iSeries.iDB2Parameter("PKKInnkallingTillatt", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = kv.PKKInnkallingTillatt
                   }

                Dim pServiceInnkallingTillatt As New IBM.Data.DB2.iSeries.iDB2Parameter("ServiceInnkallingTillatt", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = kv.ServiceInnkallingTillatt
                   }
                Dim pDekkhotellInnkallingTillatt As New IBM.Data.DB2.iSeries.iDB2Parameter("DekkhotellInnkallingTillatt", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = kv.DekkhotellInnkallingTillatt
                   }
                Dim pSosialeMedierTillatt As New IBM.Data.DB2.iSeries.iDB2Parameter("SosialeMedierTillatt", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = kv.SosialeMedierTillatt
                   }
                ' The audit fields from here on are sent empty, whatever kv holds, except the web
                ' fetch date and time. They are then overwritten from the procedure's output.
                Dim pOpprettetDato As New IBM.Data.DB2.iSeries.iDB2Parameter("OpprettetDato", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = ""
                   }
                Dim pOpprettetKl As New IBM.Data.DB2.iSeries.iDB2Parameter("OpprettetKl", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = ""
                   }
                Dim pOpprettetAvBruker As New IBM.Data.DB2.iSeries.iDB2Parameter("OpprettetAvBruker", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = ""
                   }
                Dim pEndretDato As New IBM.Data.DB2.iSeries.iDB2Parameter("EndretDato", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = ""
                   }
                Dim pEndretKl As New IBM.Data.DB2.iSeries.iDB2Parameter("EndretKl", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = ""
                   }
                Dim pEndretAvBruker As New IBM.Data.DB2.iSeries.iDB2Parameter("EndretAvBruker", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = ""
                   }
                Dim pHentetFraWebDato As New IBM.Data.DB2.iSeries.iDB2Parameter("HentetFraWebDato", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = kv.HentetFraWebDato
                   }
                Dim pHentetFraWebKl As New IBM.Data.DB2.iSeries.iDB2Parameter("HentetFraWebKl", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = kv.HentetFraWebKl
                   }
                Dim pForrigeEndretAvBruker As New IBM.Data.DB2.iSeries.iDB2Parameter("ForrigeEndretAvBruker", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = ""
                   }
                ' HentKontaktValg calls the same procedure with "01" here instead. In both methods
                ' the value coming back replaces Returkode.
                Dim pReturkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", 7) With {
                   .Direction = ParameterDirection.InputOutput,
                   .Value = "21"
                   }

                With cmd.Parameters
                    .Add(pKundenr)
                    .Add(pForesporSendt)
                    .Add(pForesporSvart)
                    .Add(pMediatype)
                    .Add(pReklameTillatt)
                    .Add(pPKKInnkallingTillatt)
                    .Add(pServiceInnkallingTillatt)
                    .Add(pDekkhotellInnkallingTillatt)
                    .Add(pSosialeMedierTillatt)

                    .Add(pOpprettetDato)
                    .Add(pOpprettetKl)
                    .Add(pOpprettetAvBruker)
                    .Add(pEndretDato)
                    .Add(pEndretKl)
                    .Add(pEndretAvBruker)
                    .Add(pHentetFraWebDato)
                    .Add(pHentetFraWebKl)
                    .Add(pForrigeEndretAvBruker)
                    .Add(pReturkode)

                End With
                ' All nineteen parameters are in/out, so once this returns their Value properties
                ' hold the procedure's results.
                cmd.ExecuteNonQuery()

                With kv
                    ' Every field is overwritten from the output, including KundeNr and the
                    ' consent flags just sent, and each is trimmed of surrounding blanks.
                    .KundeNr = pKundenr.Value.ToString.Trim
                    .ForesporSendt = pForesporSendt.Value.ToString.Trim
                    .ForesporSvart = pForesporSvart.Value.ToString.Trim
                    .Mediatype = pMediatype.Value.ToString.Trim
                    .ReklameTillatt = pReklameTillatt.Value.ToString.Trim
                    .PKKInnkallingTillatt = pPKKInnkallingTillatt.Value.ToString.Trim
                    .ServiceInnkallingTillatt = pServiceInnkallingTillatt.Value.ToString.Trim
                    .DekkhotellInnkallingTillatt = pDekkhotellInnkallingTillatt.Value.ToString.Trim
                    .SosialeMedierTillatt = pSosialeMedierTillatt.Value.ToString.Trim
                    .OpprettetDato = pOpprettetDato.Value.ToString.Trim
                    .OpprettetKl = pOpprettetKl.Value.ToString.Trim
                    .OpprettetAvBruker = pOpprettetAvBruker.Value.ToString.Trim
                    .EndretDato = pEndretDato.Value.ToString.Trim
                    .EndretKl = pEndretKl.Value.ToString.Trim
                    .EndretAvBruker = pEndretAvBruker.Value.ToString.Trim
                    .HentetFraWebDato = pHentetFraWebDato.Value.ToString.Trim
                    .HentetFraWebKl = pHentetFraWebKl.Value.ToString.Trim
                    .ForrigeEndretAvBruker = pForrigeEndretAvBruker.Value.ToString.Trim
                    .Returkode = pReturkode.Value.ToString.Trim
                End With
            End Using
        End With
        Return kv
    End Function

    ''' <summary>
    ''' Reads a customer's record by sending only the customer number, with every other field empty
    ''' and Returkode "01", then builds a new KontaktValg from the output. server.Connection is only
    ''' assigned to the command, never opened, so it must be open already. Errors from the call
    ''' reach the caller.
    ''' </summary>
    Public Shared Function HentKontaktValg(kundenr As String, server As RentaTec.Iseries.Server) As KontaktValg
        ' A new instance on each call, so nothing the caller held earlier carries over.
        Dim kv As New KontaktValg

        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dtp319r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

            'Kunde
            Dim pKundenr As New IBM.Data.DB2.iSeries.iDB2Parameter("KundeNr", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = kundenr
                }
            ' The remaining inputs are sent empty; only their output values are used.
            Dim pForesporSendt As New IBM.Data.DB2.iSeries.iDB2Parameter("ForesporSendt", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pForesporSvart As New IBM.Data.DB2.iSeries.iDB2Parameter("ForesporSvart", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }

            Dim pMediatype As New IBM.Data.DB2.iSeries.iDB2Parameter("Mediatype", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pReklameTillatt As New IBM.Data.DB2.iSeries.iDB2Parameter("ReklameTillatt", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pPKKInnkallingTillatt As New IBM.Data.DB2.iSeries.iDB2Parameter("PKKInnkallingTillatt", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }

            Dim pServiceInnkallingTillatt As New IBM.Data.DB2.iSeries.iDB2Parameter("ServiceInnkallingTillatt", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pDekkhotellInnkallingTillatt As New IBM.Data.DB2.iSeries.iDB2Parameter("DekkhotellInnkallingTillatt", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pSosialeMedierTillatt As New IBM.Data.DB2.iSeries.iDB2Parameter("SosialeMedierTillatt", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pOpprettetDato As New IBM.Data.DB2.iSeries.iDB2Parameter("OpprettetDato", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pOpprettetKl As New IBM.Data.DB2.iSeries.iDB2Parameter("OpprettetKl", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pOpprettetAvBruker As New IBM.Data.DB2.iSeries.iDB2Parameter("OpprettetAvBruker", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pEndretDato As New IBM.Data.DB2.iSeries.iDB2Parameter("EndretDato", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pEndretKl As New IBM.Data.DB2.iSeries.iDB2Parameter("EndretKl", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pEndretAvBruker As New IBM.Data.DB2.iSeries.iDB2Parameter("EndretAvBruker", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pHentetFraWebDato As New IBM.Data.DB2.iSeries.iDB2Parameter("HentetFraWebDato", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pHentetFraWebKl As New IBM.Data.DB2.iSeries.iDB2Parameter("HentetFraWebKl", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pForrigeEndretAvBruker As New IBM.Data.DB2.iSeries.iDB2Parameter("ForrigeEndretAvBruker", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""
                }
            Dim pReturkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", 7) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = "01"
                }

            ' Same positional order as in OppdaterKontaktValg. Both lists must stay in step with
            ' the procedure's parameter list.
            With cmd.Parameters
                .Add(pKundenr)
                .Add(pForesporSendt)
                .Add(pForesporSvart)
                .Add(pMediatype)
                .Add(pReklameTillatt)
                .Add(pPKKInnkallingTillatt)
                .Add(pServiceInnkallingTillatt)
                .Add(pDekkhotellInnkallingTillatt)
                .Add(pSosialeMedierTillatt)

                .Add(pOpprettetDato)
                .Add(pOpprettetKl)
                .Add(pOpprettetAvBruker)
                .Add(pEndretDato)
                .Add(pEndretKl)
                .Add(pEndretAvBruker)
                .Add(pHentetFraWebDato)
                .Add(pHentetFraWebKl)
                .Add(pForrigeEndretAvBruker)
                .Add(pReturkode)

            End With
            cmd.ExecuteNonQuery()

            With kv
                ' KundeNr is taken from the output rather than from the argument, so the returned
                ' record carries whatever number the procedure hands back, trimmed.
                .KundeNr = pKundenr.Value.ToString.Trim
                .ForesporSendt = pForesporSendt.Value.ToString.Trim
                .ForesporSvart = pForesporSvart.Value.ToString.Trim
                .Mediatype = pMediatype.Value.ToString.Trim
                .ReklameTillatt = pReklameTillatt.Value.ToString.Trim
                .PKKInnkallingTillatt = pPKKInnkallingTillatt.Value.ToString.Trim
                .ServiceInnkallingTillatt = pServiceInnkallingTillatt.Value.ToString.Trim
                .DekkhotellInnkallingTillatt = pDekkhotellInnkallingTillatt.Value.ToString.Trim
                .SosialeMedierTillatt = pSosialeMedierTillatt.Value.ToString.Trim
                .OpprettetDato = pOpprettetDato.Value.ToString.Trim
                .OpprettetKl = pOpprettetKl.Value.ToString.Trim
                .OpprettetAvBruker = pOpprettetAvBruker.Value.ToString.Trim
                .EndretDato = pEndretDato.Value.ToString.Trim
                .EndretKl = pEndretKl.Value.ToString.Trim
                .EndretAvBruker = pEndretAvBruker.Value.ToString.Trim
                .HentetFraWebDato = pHentetFraWebDato.Value.ToString.Trim
                .HentetFraWebKl = pHentetFraWebKl.Value.ToString.Trim
                .ForrigeEndretAvBruker = pForrigeEndretAvBruker.Value.ToString.Trim
                .Returkode = pReturkode.Value.ToString.Trim
            End With
        End Using

        Return kv
    End Function
#End Region


End Class
End Namespace
