Imports System.IO
Imports TenFootClasses
Imports Xunit

' TenFootClasses (001): ProgramSettings on settings files each test writes into a temp folder,
' URLSort, and the remote control's WM_APPCOMMAND path.
Public Class SettingsTests
    Implements IDisposable

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath, "tfsettings" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ' Writes the files given (main, Personal, Regional; Nothing leaves one out) and opens them
    Private Function Open(ByVal main As String, Optional ByVal personal As String = Nothing, Optional ByVal regional As String = Nothing) As ProgramSettings
        If main IsNot Nothing Then File.WriteAllText(Path.Combine(folder, "Main.xml"), "<settings>" & main & "</settings>")
        If personal IsNot Nothing Then File.WriteAllText(Path.Combine(folder, "Personal.xml"), "<settings>" & personal & "</settings>")
        If regional IsNot Nothing Then File.WriteAllText(Path.Combine(folder, "Regional.xml"), "<settings>" & regional & "</settings>")
        Return New ProgramSettings(Path.Combine(folder, "Main.xml"), Path.Combine(folder, "Personal.xml"), Path.Combine(folder, "Regional.xml"), "Test")
    End Function

    <Fact>
    Public Sub ReadsTakeThePersonalThenRegionalThenMainValueThenTheDefault()
        Dim settings As ProgramSettings = Open(
            "<a>main</a><b>main</b><c>main</c><regionalisation><TFL4>Close</TFL4></regionalisation>",
            "<a>personal</a>",
            "<a>regional</a><b>regional</b>")
        Assert.Equal("personal", settings.GetStringSetting("a"))
        Assert.Equal("regional", settings.GetStringSetting("b", "default"))
        Assert.Equal("main", settings.GetStringUserSetting("c", "default"))
        Assert.Equal("Close", settings.GetStringSetting("regionalisation/TFL4", ""))
        Assert.Equal("default", settings.GetStringSetting("missing", "default"))
        Assert.Equal("", settings.GetStringSetting("missing"))
    End Sub

    <Fact>
    Public Sub AbsentFilesGiveTheDefaults()
        Dim settings As ProgramSettings = Open(Nothing)
        Assert.Equal("x", settings.GetStringSetting("a", "x"))
        Assert.Equal(7, settings.GetIntegerUserSetting("a", 7))
        Assert.Null(settings.GetStringList("a"))
    End Sub

    <Fact>
    Public Sub IntegerReadsOfAMissingOrNonNumericValueGiveTheDefault()
        Dim settings As ProgramSettings = Open("<n> 1500 </n><word>abc</word>")
        Assert.Equal(1500, settings.GetIntegerSetting("n", 3))
        Assert.Equal(3, settings.GetIntegerSetting("word", 3))
        Assert.Equal(3, settings.GetIntegerUserSetting("missing", 3))
        Assert.Equal(0, settings.GetIntegerSetting("missing"))
    End Sub

    <Fact>
    Public Sub LookupFindsAKeyThatIsNoElementNameAndGivesEmptyForAMiss()
        Dim settings As ProgramSettings = Open("<completedDownLoadLocations><item key=""7z"">/archives</item></completedDownLoadLocations>",
                                               "<actionToTake><item key=""F1"">Help</item></actionToTake>")
        Assert.Equal("/archives", settings.LookupValue("completedDownLoadLocations", "7z"))
        Assert.Equal("Help", settings.LookupValue("actionToTake", "F1"))
        Assert.Equal("", settings.LookupValue("actionToTake", "F2"))
        Assert.Equal("", settings.LookupValue("noSuchTable", "F1"))
    End Sub

    <Fact>
    Public Sub ListsArePresentOrNothing()
        Dim settings As ProgramSettings = Open(
            "<hotButtons><item>Green</item><item>eHome</item></hotButtons><empty></empty>" &
            "<favourites><site><url>http://b/</url><title>B</title></site><site><url>http://a/</url><title>A</title></site></favourites>")
        Assert.Equal({"Green", "eHome"}, settings.GetStringList("hotButtons"))
        Assert.Null(settings.GetStringList("empty"))
        Assert.Null(settings.GetUserStringList("fragments"))
        Dim sites As URLListEntry() = settings.GetUserURLList("favourites")
        Assert.Equal({"http://b/", "http://a/"}, sites.Select(Function(s) s.URL))
        Assert.Equal("A", sites(1).Title)
        Assert.Null(settings.GetUserURLList("homePage"))
    End Sub

    <Fact>
    Public Sub UndefaultGivesTheUserDocumentItsOwnCopyOfTheMainSection()
        Dim settings As ProgramSettings = Open("<pop3><account><title>Work</title></account></pop3>")
        Assert.Null(settings.UserDocument.DocumentElement.SelectSingleNode("pop3"))
        settings.Undefault("pop3")
        settings.Undefault("homePage")
        Assert.Equal("Work", settings.UserDocument.DocumentElement.SelectSingleNode("pop3/account/title").InnerText)
        Assert.NotNull(settings.UserDocument.DocumentElement.SelectSingleNode("homePage"))
        ' The copy is the user's: changing it leaves the main file's section as it was
        settings.UserDocument.DocumentElement.SelectSingleNode("pop3/account/title").InnerText = "Home"
        Assert.Equal("Work", settings.SettingsDocument.DocumentElement.SelectSingleNode("pop3/account/title").InnerText)
    End Sub

    <Fact>
    Public Sub SavedUserSettingsAreReadBackByANewInstance()
        Dim settings As ProgramSettings = Open("<portNumber>58261</portNumber>")
        settings.SetUserSetting("portNumber", "6881")
        settings.SetUserSetting("portNumber", "6882")
        settings.SetUserSetting("useUPnP", "Yes")
        settings.SaveUserSettings()
        Dim again As New ProgramSettings(Path.Combine(folder, "Main.xml"), Path.Combine(folder, "Personal.xml"), Path.Combine(folder, "Regional.xml"), "Other")
        Assert.Equal(6882, again.GetIntegerUserSetting("portNumber", 0))
        Assert.Equal("Yes", again.GetStringUserSetting("useUPnP", ""))
        Assert.Equal(1, again.UserDocument.DocumentElement.SelectNodes("portNumber").Count)
    End Sub

    <Fact>
    Public Sub UserListsGainAndLoseItemsOverTheMainList()
        Dim settings As ProgramSettings = Open("<denyPopupSites><item>ads.example</item></denyPopupSites>")
        settings.AddToUserList("denyPopupSites", "pop.example")
        settings.AddToUserList("allowPopupSites", "ok.example")
        Assert.Equal({"ads.example", "pop.example"}, settings.GetUserStringList("denyPopupSites"))
        settings.DeleteFromUserList("denyPopupSites", "ads.example")
        settings.DeleteFromUserList("denyPopupSites", "never.example")
        settings.DeleteFromUserList("allowPopupSites", "ok.example")
        Assert.Equal({"pop.example"}, settings.GetUserStringList("denyPopupSites"))
        Assert.Null(settings.GetUserStringList("allowPopupSites"))
        Assert.Equal({"ads.example"}, settings.SettingsDocument.DocumentElement.SelectNodes("denyPopupSites/item").Cast(Of Xml.XmlNode).Select(Function(n) n.InnerText))
    End Sub

    <Fact>
    Public Sub URLSortOrdersByTitleOrByURL()
        Dim list As URLListEntry() = {New URLListEntry With {.URL = "http://c/", .Title = "alpha"},
                                      New URLListEntry With {.URL = "http://A/", .Title = "Charlie"},
                                      New URLListEntry With {.URL = "http://b/", .Title = "bravo"}}
        URLSort(list, True)
        Assert.Equal({"alpha", "bravo", "Charlie"}, list.Select(Function(e) e.Title))
        URLSort(list, False)
        Assert.Equal({"http://A/", "http://b/", "http://c/"}, list.Select(Function(e) e.URL))
    End Sub

    <Fact>
    Public Sub ARemoteAppCommandIsMappedToItsActionOrLeftUnhandled()
        Dim settings As ProgramSettings = Open(
            "<remoteCommandButtons><item key=""C917504"">Green</item><item key=""C1"">Unused</item></remoteCommandButtons>" &
            "<actionToTake><item key=""Green"">GreenButton</item></actionToTake>")
        Dim remote As New TFComponents.MCERemote
        Dim actions As New List(Of String)
        AddHandler remote.ButtonPressed, Sub(action) actions.Add(action)
        Assert.True(remote.WndProcHandler(&H319, New IntPtr(917504), settings, ""))
        Assert.False(remote.WndProcHandler(&H319, New IntPtr(1), settings, ""))
        Assert.False(remote.WndProcHandler(&H319, New IntPtr(2), settings, ""))
        Assert.False(remote.WndProcHandler(&H100, New IntPtr(917504), settings, ""))
        Assert.Equal({"GreenButton"}, actions)
    End Sub

End Class
