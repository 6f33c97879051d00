''' <summary>
''' Sends one email through Chilkat MailMan using values read with MailHelpers.GetSettingValue, and
''' reports progress and the outcome to a form through a callback. The constructor stores the form
''' and wraps the caller's handler in the private StatusUpdateHandler delegate, so Form.Invoke can
''' run it on the form's thread. Every report reuses the single objCrosData instance. SendMail
''' unlocks MailMan, picks the SMTP host either from settings or by MX lookup, builds the message,
''' sends it, and on every path that does not throw ends at SendComplete with a final report. While
''' a send runs, the MailMan event handlers pass percent-done text, prefixed by msgPrefix, through
''' the same callback.
''' </summary>
Public Class SmtpMailer
    Dim formCrosTgt As Windows.Forms.Form

    ''' <summary>
    ''' One shared status object. Each report overwrites its fields before invoking the callback, so
    ''' a handler that keeps the reference sees later changes.
    ''' </summary>
    Dim objCrosData As MailHelpers.StatusInfo
    Dim errmsg As String
    ''' <summary>
    ''' Built in the constructor. It must match StatusUpdateHandler's signature so Form.Invoke can
    ''' marshal the call with objCrosData as its single argument.
    ''' </summary>
    Dim statusCallback As StatusUpdateHandler

    ''' <summary>
    ''' Declared WithEvents so the OnAbortCheck and OnPercentDone handlers below are attached
    ''' whenever SendMail assigns a new MailMan. Setting it to Nothing detaches them.
    ''' </summary>
    Private WithEvents objMailMan As Chilkat.MailMan
    Private msgPrefix As String

    Public Sub New(ByVal target As Windows.Forms.Form, ByVal handler As Action(Of MailHelpers.StatusInfo))
        formCrosTgt = target
        ' Adapts the Action to the private delegate type. Form.Invoke needs a Delegate whose
        ' parameters match the arguments it is given.
        statusCallback = New StatusUpdateHandler(AddressOf handler.Invoke)
        objCrosData = New MailHelpers.StatusInfo
    End Sub

    Public Sub SendMail()
        objMailMan = New Chilkat.MailMan
        ' A new MailMan is created on each call. The unlock result decides whether any further
        ' setup happens.
        Dim success As Boolean = objMailMan.UnlockComponent(Strings.GetString(182))
        Dim smtpMode As Integer
        Dim errType As Integer
        Dim messageSource As Integer
        Dim msg As Chilkat.Email
        Dim objMime As Chilkat.Mht
        Dim error_text As String
        Dim smtpHost As String
        Dim mimeSource As String
        Dim resultText As String
        Dim bodyFormat As String

        ' On unlock failure no settings are read. The method builds an error text with the current
        ' time, drops the MailMan, and falls through to the final report.
        If success = False Then
            resultText = Strings.GetString(231) & Environment.NewLine & Strings.GetString(306) & DateTime.Now.ToString
            errType = EmbeddedBlobReader.ReadInt32(128)
            objMailMan = Nothing
        Else
            ' In Chilkat, HeartbeatMs sets how often OnAbortCheck fires during long calls, here
            ' every 1000 ms.
            objMailMan.HeartbeatMs = 1000
            objMailMan.ConnectTimeout = 3600
            ' The mode read here selects the host source. One pair of values loads host, port, SSL
            ' and credentials from settings, and another value triggers the MX lookup further
            ' down.
            smtpMode = CInt(MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(140), MailHelpers.SettingRef), Strings.GetString(351), Strings.GetString(364), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(144) <> 0, EmbeddedBlobReader.ReadInt32(148) <> 0, "", errmsg))
            ' Host, port, SSL and credentials are read only for these two smtpMode values. Otherwise
            ' they keep the MailMan defaults unless the MX lookup below sets the host.
            If smtpMode = EmbeddedBlobReader.ReadInt32(152) Or smtpMode = EmbeddedBlobReader.ReadInt32(156) Then
                objMailMan.SmtpHost = MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(160), MailHelpers.SettingRef), Strings.GetString(351), Strings.GetString(386), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(164) <> 0, EmbeddedBlobReader.ReadInt32(168) <> 0, "", errmsg)
                ' CInt and CBool throw if the stored setting text cannot be converted, so a
                ' malformed port or SSL value ends SendMail with an exception instead of a report.
                objMailMan.SmtpPort = CInt(MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(172), MailHelpers.SettingRef), Strings.GetString(351), Strings.GetString(403), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(176) <> 0, EmbeddedBlobReader.ReadInt32(180) <> 0, "", errmsg))
                objMailMan.SmtpSsl = CBool(MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(184), MailHelpers.SettingRef), Strings.GetString(351), Strings.GetString(420), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(188) <> 0, EmbeddedBlobReader.ReadInt32(192) <> 0, "", errmsg))
                objMailMan.SmtpUsername = MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(196), MailHelpers.SettingRef), Strings.GetString(351), Strings.GetString(435), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(200) <> 0, EmbeddedBlobReader.ReadInt32(204) <> 0, "", errmsg)
                objMailMan.SmtpPassword = MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(208), MailHelpers.SettingRef), Strings.GetString(351), Strings.GetString(460), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(212) <> 0, EmbeddedBlobReader.ReadInt32(216) <> 0, "", errmsg)
            End If

            ' VerboseLogging is checked at three points: before the MX lookup, before the message
            ' is built, and after the send. Whenever it is set, the method reports a fixed
            ' message, drops the MailMan and skips the remaining steps.
            If MailHelpers.VerboseLogging Then
                resultText = Strings.GetString(485)
                errType = EmbeddedBlobReader.ReadInt32(220)
                objCrosData.statusMessage = Strings.GetString(485)
                formCrosTgt.Invoke(statusCallback, objCrosData)
                ' DoEvents lets the form handle pending messages, such as repainting the status,
                ' before the next blocking call.
                Windows.Forms.Application.DoEvents()
                objMailMan = Nothing
            Else
                ' In this mode the host is resolved from DNS MX records for the address held in
                ' settings, replacing any host loaded above.
                If smtpMode = EmbeddedBlobReader.ReadInt32(232) Then
                    objCrosData.statusMessage = Strings.GetString(518)
                    formCrosTgt.Invoke(statusCallback, objCrosData)
                    Windows.Forms.Application.DoEvents()
                    smtpHost = objMailMan.MxLookup(MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(244), MailHelpers.SettingRef), Strings.GetString(351), Strings.GetString(555), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(248) <> 0, EmbeddedBlobReader.ReadInt32(252) <> 0, "", errmsg))
                    ' A VB String compared with Nothing using = also matches an empty string, so
                    ' both a failed and an empty lookup take this error path and jump to the
                    ' report.
                    If smtpHost = Nothing Then
                        resultText = Strings.GetString(572) & MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(264), MailHelpers.SettingRef), Strings.GetString(351), Strings.GetString(555), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(268) <> 0, EmbeddedBlobReader.ReadInt32(272) <> 0, "", errmsg) & Strings.GetString(657) & DateTime.Now.ToString
                        errType = EmbeddedBlobReader.ReadInt32(276)
                        objMailMan = Nothing
                        GoTo SendComplete
                    End If
                    objMailMan.SmtpHost = smtpHost
                End If

                If MailHelpers.VerboseLogging Then
                    resultText = Strings.GetString(485)
                    errType = EmbeddedBlobReader.ReadInt32(280)
                    objCrosData.statusMessage = Strings.GetString(485)
                    formCrosTgt.Invoke(statusCallback, objCrosData)
                    Windows.Forms.Application.DoEvents()
                    objMailMan = Nothing
                Else
                    ' The message source setting picks between a body text stored directly in
                    ' settings and a file-based source handled in the Else branch.
                    messageSource = CInt(MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(292), MailHelpers.SettingRef), Strings.GetString(666), Strings.GetString(677), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(296) <> 0, EmbeddedBlobReader.ReadInt32(300) <> 0, "", errmsg))
                    If messageSource = EmbeddedBlobReader.ReadInt32(304) Then
                        msg = New Chilkat.Email
                        ' A new Email gets only the stored body here. No plain-text alternative is
                        ' added on this path.
                        msg.Body = MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(308), MailHelpers.SettingRef), Strings.GetString(666), Strings.GetString(686), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(312) <> 0, EmbeddedBlobReader.ReadInt32(316) <> 0, Strings.GetString(695), errmsg)
                    Else
                        objCrosData.statusMessage = Strings.GetString(714)
                        formCrosTgt.Invoke(statusCallback, objCrosData)
                        Windows.Forms.Application.DoEvents()
                        bodyFormat = MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(328), MailHelpers.SettingRef), Strings.GetString(666), Strings.GetString(761), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(332) <> 0, EmbeddedBlobReader.ReadInt32(336) <> 0, "", errmsg)
                        ' When the format setting matches this value, the source is run through
                        ' Chilkat.Mht to produce MIME text. Otherwise it is loaded as an existing
                        ' EML file.
                        If bodyFormat = Strings.GetString(778) Then
                            '*** Convert to Multipart Alternative Mail Message*****************
                            '*** Use this code to Convert HTML MSG to MIME Message - Solves Outlook Warnings.
                            objMime = New Chilkat.Mht
                            success = objMime.UnlockComponent(Strings.GetString(787))
                            ' A failed Mht unlock abandons the send before any message exists.
                            ' Both components are dropped and control jumps to the final report.
                            If success = False Then
                                resultText = Strings.GetString(832) & Environment.NewLine & Strings.GetString(306) & DateTime.Now.ToString
                                errType = EmbeddedBlobReader.ReadInt32(352)
                                objMailMan = Nothing
                                objMime = Nothing
                                GoTo SendComplete
                            End If

                            'Explicitly state that cids should be used for embedded images.
                            objMime.UseCids = 1
                            ' GetEML renders the source named in settings into MIME text. Because
                            ' UseCids is set, embedded images are referenced by content IDs inside
                            ' that text.
                            mimeSource = objMime.GetEML(MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(360), MailHelpers.SettingRef), Strings.GetString(666), Strings.GetString(907), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(364) <> 0, EmbeddedBlobReader.ReadInt32(368) <> 0, "", errmsg))
                            msg = New Chilkat.Email
                            ' SetFromMimeText parses the generated MIME into the Email object,
                            ' after which the Mht instance is no longer needed.
                            msg.SetFromMimeText(mimeSource)
                            objMime = Nothing
                        Else
                            msg = New Chilkat.Email
                            msg.LoadEml(MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(372), MailHelpers.SettingRef), Strings.GetString(666), Strings.GetString(907), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(376) <> 0, EmbeddedBlobReader.ReadInt32(380) <> 0, "", errmsg))
                        End If

                        ' Adds a plain-text alternative only when this setting equals the expected
                        ' value, and only for file-based messages.
                        If CInt(MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(384), MailHelpers.SettingRef), Strings.GetString(666), Strings.GetString(926), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(388) <> 0, EmbeddedBlobReader.ReadInt32(392) <> 0, "", errmsg)) = EmbeddedBlobReader.ReadInt32(396) Then
                            msg.AddPlainTextAlternativeBody(MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(400), MailHelpers.SettingRef), Strings.GetString(666), Strings.GetString(951), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(404) <> 0, EmbeddedBlobReader.ReadInt32(408) <> 0, Strings.GetString(695), errmsg))
                        End If
                    End If

                    msg.Subject = MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(412), MailHelpers.SettingRef), Strings.GetString(666), Strings.GetString(1006), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(416) <> 0, EmbeddedBlobReader.ReadInt32(420) <> 0, Strings.GetString(695), errmsg)
                    msg.From = MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(424), MailHelpers.SettingRef), Strings.GetString(666), Strings.GetString(1021), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(428) <> 0, EmbeddedBlobReader.ReadInt32(432) <> 0, "", errmsg)
                    ' Adds exactly one To recipient with an empty display name. The address comes
                    ' from the same setting reused in the result text below.
                    msg.AddTo("", MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(436), MailHelpers.SettingRef), Strings.GetString(666), Strings.GetString(1030), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(440) <> 0, EmbeddedBlobReader.ReadInt32(444) <> 0, "", errmsg))

                    ' Set just before sending so OnPercentDone builds its text with this prefix.
                    ' Before this point msgPrefix is Nothing, which VB concatenates as an empty
                    ' string.
                    msgPrefix = Strings.GetString(1074)
                    objCrosData.statusMessage = Strings.GetString(1041)
                    formCrosTgt.Invoke(statusCallback, objCrosData)
                    Windows.Forms.Application.DoEvents()

                    ' SendEmail blocks until done and raises OnPercentDone and OnAbortCheck while
                    ' it runs.
                    success = objMailMan.SendEmail(msg)
                    ' LastErrorText is read right after the send, before CloseSmtpConnection can
                    ' replace it.
                    error_text = objMailMan.LastErrorText
                    msg = Nothing

                    ' The connection is closed whether or not the send succeeded.
                    objMailMan.CloseSmtpConnection()

                    If MailHelpers.VerboseLogging Then
                        resultText = Strings.GetString(485)
                        errType = EmbeddedBlobReader.ReadInt32(456)
                        objCrosData.statusMessage = Strings.GetString(485)
                        formCrosTgt.Invoke(statusCallback, objCrosData)
                        Windows.Forms.Application.DoEvents()
                        objMailMan = Nothing
                    Else
                        If success = True Then
                            ' The result names the SMTP username. If the host came from MX lookup,
                            ' no username was loaded from settings, so this part shows the MailMan
                            ' default.
                            resultText = Strings.GetString(1105) & objMailMan.SmtpUsername & Strings.GetString(1172) & MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(472), MailHelpers.SettingRef), Strings.GetString(666), Strings.GetString(1030), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(476) <> 0, EmbeddedBlobReader.ReadInt32(480) <> 0, "", errmsg)
                            errType = EmbeddedBlobReader.ReadInt32(484)
                        Else
                            ' The failure text adds the captured LastErrorText after a line break,
                            ' so the form can show the library's detail.
                            resultText = Strings.GetString(1181) & objMailMan.SmtpUsername & Strings.GetString(1172) & MailHelpers.GetSettingValue(CType(EmbeddedBlobReader.ReadInt32(488), MailHelpers.SettingRef), Strings.GetString(666), Strings.GetString(1030), Strings.GetString(373), "", EmbeddedBlobReader.ReadInt32(492) <> 0, EmbeddedBlobReader.ReadInt32(496) <> 0, "", errmsg) & Environment.NewLine & error_text
                            errType = EmbeddedBlobReader.ReadInt32(500)
                        End If
                        objMailMan = Nothing
                    End If
                End If
            End If
        End If

' Common exit for the early GoTo jumps and for every branch above. Only this report carries
' errType and resultText, set by whichever path ran.
SendComplete:
        objCrosData.statusMessage = Strings.GetString(1240)
        objCrosData.errType = errType
        objCrosData.strResults = resultText
        formCrosTgt.Invoke(statusCallback, objCrosData)

    End Sub

    ''' <summary>
    ''' OnAbortCheck fires on the HeartbeatMs interval during blocking MailMan calls. It writes 0
    ''' only when VerboseLogging is set, and otherwise leaves Abort as the library passed it.
    ''' </summary>
    Private Sub objMailMan_OnAbortCheck(ByVal sender As Object, ByVal v As Chilkat.AbortCheckEventArgs) Handles objMailMan.OnAbortCheck
        'Called periodically during a method call to see if the application wants to abort the method.
        If MailHelpers.VerboseLogging Then
            v.Abort = 0
        End If
    End Sub

    ''' <summary>
    ''' Reports progress in a form such as prefix, then 40, then the trailing text, through the
    ''' shared status object. DoEvents keeps the form responsive during the blocking send.
    ''' </summary>
    Private Sub objMailMan_OnPercentDone(sender As Object, v As Chilkat.PercentDoneEventArgs) Handles objMailMan.OnPercentDone
        objCrosData.statusMessage = msgPrefix & CStr(v.PercentDone) & Strings.GetString(1513)
        formCrosTgt.Invoke(statusCallback, objCrosData)
        Windows.Forms.Application.DoEvents()
        If MailHelpers.VerboseLogging Then
            v.Abort = 0 'Specifies whether to abort the current method.  If set to 1 upon return, the method is aborted.
            Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Private delegate type whose single StatusInfo parameter matches the constructor's Action. It
    ''' gives Form.Invoke a concrete delegate to marshal.
    ''' </summary>
    Private Delegate Sub StatusUpdateHandler(ByVal objCrosData As MailHelpers.StatusInfo)

End Class
