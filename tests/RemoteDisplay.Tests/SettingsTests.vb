Imports System.IO

''' <summary>
''' vmSettings works on the program's own Settings.txt, so these tests run one after another in
''' this class.
''' </summary>
Public Class SettingsTests
    ''' <summary>
    ''' Every test writes and reads this one file under the common application data folder, so a
    ''' test replaces whatever the one before it left there.
    ''' </summary>
    Private Shared ReadOnly SettingsFile As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\pelviRiaWizRemoteDisplayV2\Settings.txt"

    ''' <summary>
    ''' The given lines become the whole file, and the test then builds a new vmSettings, whose
    ''' values the assertions take as read from that file.
    ''' </summary>
    Private Shared Function LoadFrom(ParamArray lines As String()) As vmSettings
        Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile))
        File.WriteAllLines(SettingsFile, lines)
        Return New vmSettings(Nothing)
    End Function

    <Fact>
    Public Sub LoadSettingsReadsStreamAddressPortAndPreParse()
        ' The leading apostrophe line is a comment, and the address's trailing space is expected
        ' to be trimmed away.
        Dim settings = LoadFrom("'comment", "LivestreamIP, timing.example ", "LivestreamPort,12345", "PreParseCategory,true")
        Assert.Equal("timing.example", settings.LivestreamIP)
        Assert.Equal(12345, settings.LivestreamPort)
        Assert.True(settings.PreParseCategory)

        ' Local mode points the stream elsewhere for the session; a save keeps the file's address.
        settings.LivestreamIP = "timing-local"
        settings.SaveSettings()
        ' A fresh instance rereads the file, so this checks what SaveSettings wrote, not the
        ' in-memory value.
        Assert.Equal("timing.example", New vmSettings(Nothing).LivestreamIP)

        ' With "abc" as the port, the value falls back to 11111, and "no" reads as false.
        settings = LoadFrom("LivestreamPort,abc", "PreParseCategory,no")
        Assert.Equal(11111, settings.LivestreamPort)
        Assert.False(settings.PreParseCategory)
    End Sub

    <Fact>
    Public Sub ManualHostsAreSavedAsTheActiveHostsLineAndListedAgainOnLoad()
        Dim settings = LoadFrom("LivestreamPort,11111")
        For Each host In {"Finish line", "Announced"}
            ' Only "Finish line" is marked manual, so "Announced" should not be written.
            Dim oHost As New mConnectionHostObject(Nothing) With {.HostName = host, .isManualHost = (host = "Finish line")}
            For Each address In {"timing-a", "timing-b"}
                oHost.IPs.Add(New mConnectionIPAdresses(oHost, host) With {.IPAddress = address})
            Next
            settings.ActiveHosts.Add(oHost)
        Next
        settings.SaveSettings()
        ' The expected line holds the key, then the host name and its addresses joined by
        ' semicolons, in insertion order.
        Assert.Contains("ActiveHosts,Finish line;timing-a;timing-b", File.ReadAllLines(SettingsFile))
        Assert.DoesNotContain("Announced", File.ReadAllText(SettingsFile))

        Dim reloaded = New vmSettings(Nothing)
        ' Assert.Single fails unless exactly one host was loaded, and it returns that host.
        Dim saved = Assert.Single(reloaded.ActiveHosts)
        Assert.Equal("Finish line", saved.HostName)
        Assert.True(saved.isManualHost)
        Assert.Equal({"timing-a", "timing-b"}, saved.IPs.Select(Function(ip) ip.IPAddress))
    End Sub
End Class
