Imports System.IO
Imports Xunit
Imports TenFootFileManager

' The file manager (006), through its own Main form: each test makes a folder of its own, which the
' settings it writes name as the favourite "Tests", goes there through the favourites and presses the
' form's keys and buttons; the Rename and SelectAction dialogs are answered as a user would.
Public Class FileManagerTests
    Implements IDisposable

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath, "FileManagerTests" & Guid.NewGuid.ToString("N"))
    Private ReadOnly form As Main
    Private ReadOnly slash As String = Path.DirectorySeparatorChar

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(folder, "Music"))
        Directory.CreateDirectory(Path.Combine(folder, "zeta"))
        File.WriteAllText(Path.Combine(folder, "my notes.txt"), "hello")
        ' A harmless action that ends by itself: gzip keeps the file and writes a .gz beside it
        WriteSettings("TenFootFileManagerSettings.xml", "<settings><favourites><item>" & folder & "|Tests</item></favourites>" &
                      "<extensions><extension><ext>txt</ext><description>Nothing</description><action>true</action></extension>" &
                      "<extension><ext>TXT</ext><description>Compress</description><action>gzip -k</action></extension>" &
                      "<extension><ext>log</ext><description>Other</description><action>true</action></extension></extensions>" &
                      "<keysRename><registerCount>1</registerCount><key1Reg1>-</key1Reg1><key2Reg1>ab</key2Reg1></keysRename>" &
                      "<mainHelp>How to</mainHelp></settings>")
        DeleteSettings("Personal.TenFootFileManagerSettings.xml")
        form = New Main
        form.Show()
        Application.DoEvents()
        Press(Keys.Left)
        form.listFavourites.SelectedIndex = 0
        Press(Keys.Enter)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not form.IsDisposed Then form.Close()
        DeleteSettings("TenFootFileManagerSettings.xml", "Personal.TenFootFileManagerSettings.xml")
        Directory.Delete(folder, True)
    End Sub

    Private Sub Press(ByVal key As Keys)
        CallMember(form, "Main_KeyDown", form, New KeyEventArgs(key))
    End Sub

    Private Function Lines() As String()
        Return form.listFiles.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray
    End Function

    Private Sub SelectLine(ByVal line As String)
        form.listFiles.Focus()
        form.listFiles.SelectedIndex = Array.IndexOf(Lines, line)
    End Sub

    ' The name typed into the Rename dialog, and the dialog's start text and green caption
    Private Function AnswerName(ByVal action As Action, ByVal typed As String, Optional ByVal confirm As Boolean = True) As String
        Dim seen As String = ""
        WithDialog(Of Rename)(action, Sub(r)
                                          seen = r.txtDataEntry.Text & "|" & r.btnGreen.Text
                                          r.txtDataEntry.Text = typed
                                          If confirm Then r.btnGreen.PerformClick() Else r.btnRed.PerformClick()
                                      End Sub)
        Return seen
    End Function

    <Fact>
    Public Sub BrowsesIntoAndOutOfFolders()
        ' The favourite led here: the way up, then the folders, then the files
        Assert.Equal(folder, form.labFolder.Text)
        Assert.Equal({"..", "Music" & slash, "zeta" & slash, "my notes.txt"}, Lines)
        SelectLine("Music" & slash)
        Press(Keys.Enter)
        Assert.Equal(Path.Combine(folder, "Music"), form.labFolder.Text)
        Assert.Equal({".."}, Lines)
        Press(Keys.Back)
        Assert.Equal(folder, form.labFolder.Text)
        SelectLine("..")
        Press(Keys.Enter)
        Assert.Equal(Path.GetDirectoryName(folder), form.labFolder.Text)
        Assert.Contains(Path.GetFileName(folder) & slash, Lines)
    End Sub

    <Fact>
    Public Sub RunsTheChosenActionOnTheFile()
        Dim offered() As String = Nothing
        SelectLine("my notes.txt")
        ' Only the actions set for .txt (in any case) are offered, in the settings' order
        WithDialog(Of SelectAction)(Sub() Press(Keys.Enter), Sub(s)
                                                                 offered = s.listActions.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray
                                                                 s.listActions.SelectedIndex = 1
                                                                 s.btnGreen.PerformClick()
                                                             End Sub)
        Assert.Equal({"Nothing", "Compress"}, offered)
        Assert.True(PumpUntil(Function() File.Exists(Path.Combine(folder, "my notes.txt.gz"))))
    End Sub

    <Fact>
    Public Sub AFileWithNoActionSetOpensNothing()
        File.WriteAllText(Path.Combine(folder, "data.bin"), "")
        ShowFolderAgain()
        SelectLine("data.bin")
        Assert.Empty(AnswerDialogs(Sub() form.btnGreen.PerformClick()))
        Assert.Equal("No action is set for this type of file", form.labStatus.Text)
    End Sub

    Private Sub ShowFolderAgain()
        SelectLine("zeta" & slash)
        Press(Keys.Enter)
        Press(Keys.Back)
    End Sub

    <Fact>
    Public Sub RenamesTheSelectedFileOrFolder()
        SelectLine("my notes.txt")
        Assert.Equal("my notes.txt|Rename", AnswerName(Sub() form.btnYellow.PerformClick(), "letter.txt"))
        Assert.True(File.Exists(Path.Combine(folder, "letter.txt")))
        Assert.False(File.Exists(Path.Combine(folder, "my notes.txt")))
        Assert.Equal("letter.txt", form.listFiles.SelectedItem)
        Assert.Equal("Renamed", form.labStatus.Text)

        SelectLine("Music" & slash)
        AnswerName(Sub() form.btnYellow.PerformClick(), "Songs")
        Assert.True(Directory.Exists(Path.Combine(folder, "Songs")))
        Assert.Equal({"..", "Songs" & slash, "zeta" & slash, "letter.txt"}, Lines)
    End Sub

    <Fact>
    Public Sub ARenameThatCannotBeDoneChangesNothing()
        Dim before() As String = Lines()
        ' Cancelled, unchanged, the name of another item; and ".." is not renamed
        SelectLine("my notes.txt")
        AnswerName(Sub() form.btnYellow.PerformClick(), "letter.txt", False)
        AnswerName(Sub() form.btnYellow.PerformClick(), "my notes.txt")
        SelectLine("Music" & slash)
        AnswerName(Sub() form.btnYellow.PerformClick(), "zeta")
        Assert.StartsWith("Unable to rename", form.labStatus.Text)
        SelectLine("..")
        Assert.Empty(AnswerDialogs(Sub() form.btnYellow.PerformClick()))
        ShowFolderAgain()
        Assert.Equal(before, Lines)
    End Sub

    <Fact>
    Public Sub CreatesANewFolderHere()
        Assert.Equal("|Create new", AnswerName(Sub() form.btnBlue.PerformClick(), "Photos"))
        Assert.True(Directory.Exists(Path.Combine(folder, "Photos")))
        Assert.Equal("Photos" & slash, form.listFiles.SelectedItem)
        Assert.Equal("Folder created", form.labStatus.Text)

        ' Cancelled, an empty name: nothing changes
        Dim before() As String = Directory.GetFileSystemEntries(folder)
        AnswerName(Sub() form.btnBlue.PerformClick(), "Other", False)
        Assert.Equal("No folder created", form.labStatus.Text)
        AnswerName(Sub() form.btnBlue.PerformClick(), "  ")
        Assert.Equal("No folder created", form.labStatus.Text)
        Assert.Equal(before, Directory.GetFileSystemEntries(folder))

        ' A name typed on the number keys: 2 opens a cycle, the one-character key 1 types at each press
        WithDialog(Of Rename)(Sub() form.btnBlue.PerformClick(), Sub(r)
                                                                     For Each key As Keys In {Keys.D2, Keys.D1, Keys.D1}
                                                                         CallMember(r, "Rename_KeyDown", r, New KeyEventArgs(key))
                                                                     Next
                                                                     r.btnGreen.PerformClick()
                                                                 End Sub)
        Assert.True(Directory.Exists(Path.Combine(folder, "a--")))
    End Sub

    <Fact>
    Public Sub ShowsUsesAndAddsFavourites()
        Assert.Equal({"Tests", "Add this folder"}, form.listFavourites.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray)
        SelectLine("Music" & slash)
        Press(Keys.Enter)
        ' The last line adds the folder shown, kept in the Personal settings
        Press(Keys.Left)
        form.listFavourites.SelectedIndex = form.listFavourites.Items.Count - 1
        Press(Keys.Enter)
        Dim music As String = Path.Combine(folder, "Music")
        Assert.Equal({"Tests", music, "Add this folder"}, form.listFavourites.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray)
        Assert.Contains("<item>" & music & "</item>", File.ReadAllText(Path.Combine(ProgramFolder, "Personal.TenFootFileManagerSettings.xml")))
        form.listFavourites.SelectedIndex = 0
        Press(Keys.Enter)
        Assert.Equal(folder, form.labFolder.Text)
        Press(Keys.Left)
        form.listFavourites.SelectedIndex = 1
        Press(Keys.Enter)
        Assert.Equal(music, form.labFolder.Text)
    End Sub

    <Fact>
    Public Sub F1ShowsTheHelpPage()
        Assert.Equal({"Help"}, AnswerDialogs(Sub() Press(Keys.F1)))
    End Sub

    <Fact>
    Public Sub ExitsOnlyOnceConfirmed()
        form.btnRed.PerformClick()
        Assert.Equal("Press OK or Enter to confirm shut down", form.labStatus.Text)
        Assert.True(form.labStatus.Visible)
        ' Any other key withdraws the request
        Press(Keys.Down)
        Assert.False(form.labStatus.Visible)
        Press(Keys.Enter)
        Assert.True(form.Visible)
        form.btnRed.PerformClick()
        Press(Keys.Enter)
        Assert.True(form.IsDisposed)
    End Sub

End Class
