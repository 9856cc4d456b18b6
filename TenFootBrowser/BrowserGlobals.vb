' The browser's own globals: the popup (new window) rules that Main applies and ManagePopups
' shows and changes.
Module BrowserGlobals

    ' True when a popup is denied unless its site is in allowPopupSites
    Public defaultNewWindowDenyAction As Boolean = True
    ' Sites (host names) whose popups are always denied or always allowed; Nothing when none
    Public denyPopupSites As String()
    Public allowPopupSites As String()
    ' The address of the last popup denied, which ManagePopups offers to open
    Public lastDeniedPopup As String = ""

    ' Reads the popup rules from the user settings
    Public Sub LoadPopupSettings()
        defaultNewWindowDenyAction = (tfbSettings.GetStringSetting("defaultNewWindowAction", "deny").ToLower <> "allow")
        denyPopupSites = tfbSettings.GetUserStringList("denyPopupSites")
        allowPopupSites = tfbSettings.GetUserStringList("allowPopupSites")
    End Sub

    ' Whether the list holds the site (host names ignore case); a list of Nothing holds none
    Public Function InList(ByVal list As String(), ByVal site As String) As Boolean
        If list Is Nothing Then Return False
        For Each item As String In list
            If String.Compare(item, site, True) = 0 Then Return True
        Next
        Return False
    End Function

End Module
