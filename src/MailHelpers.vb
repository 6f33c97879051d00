Public Module MailHelpers

    ''' <summary>
    ''' Set by the start when the command line holds /verbose.
    ''' </summary>
    Public VerboseLogging As Boolean

    Public Enum SettingRef
        Setting
    End Enum

    Public Class StatusInfo
        Public statusMessage As String
        Public errType As Integer
        Public strResults As String
    End Class

    ''' <summary>
    ''' Returns the value of key under [section] in the INI-style file fileName in the program's
    ''' folder. Where the file, the section or the key is missing, returns defaultValue and puts a
    ''' message naming what is missing into errmsg. ref, option1, option2 and option3 carry meanings
    ''' that are hidden with the constants; they are taken and not acted on.
    ''' </summary>
    Public Function GetSettingValue(ByVal ref As SettingRef, ByVal section As String, ByVal key As String, ByVal fileName As String, ByVal defaultValue As String, ByVal option1 As Boolean, ByVal option2 As Boolean, ByVal option3 As String, ByRef errmsg As String) As String
        Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName)
        Dim inSection As Boolean = False
        Dim sectionFound As Boolean = False
        errmsg = ""

        If Not IO.File.Exists(path) Then
            errmsg = "Settings file not found: " & path
            Return defaultValue
        End If

        For Each line As String In IO.File.ReadAllLines(path)
            line = line.Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                inSection = (line.Substring(1, line.Length - 2).Trim() = section)
                sectionFound = sectionFound Or inSection
            ElseIf inSection AndAlso line.Contains("=") Then
                Dim separator As Integer = line.IndexOf("="c)
                If line.Substring(0, separator).Trim() = key Then
                    Return line.Substring(separator + 1).Trim()
                End If
            End If
        Next

        If sectionFound Then
            errmsg = "Key " & key & " not found in section [" & section & "] of " & path
        Else
            errmsg = "Section [" & section & "] not found in " & path
        End If
        Return defaultValue
    End Function

End Module
