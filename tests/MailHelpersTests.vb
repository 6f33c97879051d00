''' <summary>
''' Writes a two-section INI file into the program folder and checks that GetSettingValue reads a
''' key only under its own section, and otherwise returns the default with a message naming the
''' missing key or file.
''' </summary>
Public Class MailHelpersTests

    <Fact>
    Public Sub GetSettingValueReadsKeyUnderItsOwnSectionElseGivesDefault()
        Dim fileName As String = "settings-test.ini"
        ' Both sections hold host, so reading it under message proves a section's keys stop at the
        ' next header; the spaces around = in the first host line are trimmed away.
        IO.File.WriteAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName),
                              {"[mail]", "host = smtp.example.test", "[message]", "host=other"})
        Dim errmsg As String = Nothing

        Assert.Equal("smtp.example.test", MailHelpers.GetSettingValue(MailHelpers.SettingRef.Setting, "mail", "host", fileName, "", False, False, "", errmsg))
        Assert.Equal("", errmsg)
        Assert.Equal("other", MailHelpers.GetSettingValue(MailHelpers.SettingRef.Setting, "message", "host", fileName, "", False, False, "", errmsg))

        Assert.Equal("fallback", MailHelpers.GetSettingValue(MailHelpers.SettingRef.Setting, "mail", "port", fileName, "fallback", False, False, "", errmsg))
        Assert.Contains("port", errmsg)
        Assert.Equal("fallback", MailHelpers.GetSettingValue(MailHelpers.SettingRef.Setting, "mail", "host", "missing.ini", "fallback", False, False, "", errmsg))
        Assert.Contains("missing.ini", errmsg)
    End Sub

End Class
