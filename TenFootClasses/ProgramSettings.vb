Option Explicit On
Option Strict On
Imports System.Xml

' One program's settings, read from three XML files that sit beside the program:
'   the main file (the program's own settings, shipped with it),
'   the Regional file (a translation or local variant of any main setting) and
'   the Personal file (the user's own settings, the only one ever written).
' Any of the three may be absent. A name is a path below the root element, e.g.
' "regionalisation/TFL4" or "keysAddress/key2Reg1". A read takes the first file that holds
' the name, in the order Personal, Regional, main, and otherwise the given default.
' Lists are written <name><item>text</item>...</name>, URL lists
' <name><site><url/><title/></site>...</name> and lookup tables
' <name><item key="F1">Help</item>...</name>.
Public Class ProgramSettings

    Private mSettingsDocument As XmlDocument
    Private mRegionalDocument As XmlDocument
    Private mUserDocument As XmlDocument
    Private mUserFile As String

    Public Sub New(ByVal mainFile As String, ByVal personalFile As String, ByVal regionalFile As String, ByVal programName As String)
        ' A new Personal file takes the program's name as its root element
        If programName = "" Then programName = "settings"
        mSettingsDocument = LoadDocument(mainFile, "settings")
        mRegionalDocument = LoadDocument(regionalFile, "settings")
        mUserDocument = LoadDocument(personalFile, XmlConvert.EncodeLocalName(programName))
        mUserFile = personalFile
    End Sub

    Private Shared Function LoadDocument(ByVal fileName As String, ByVal rootName As String) As XmlDocument
        Dim document As New XmlDocument
        If fileName <> "" AndAlso IO.File.Exists(fileName) Then
            document.Load(fileName)
        Else
            document.AppendChild(document.CreateElement(rootName))
        End If
        Return document
    End Function

    ' The main settings file
    Public ReadOnly Property SettingsDocument() As XmlDocument
        Get
            Return mSettingsDocument
        End Get
    End Property

    ' The user's own settings, as SaveUserSettings writes them
    Public ReadOnly Property UserDocument() As XmlDocument
        Get
            Return mUserDocument
        End Get
    End Property

    ' The first node of that name in the Personal, Regional and main files, in that order
    Private Function FindNode(ByVal name As String) As XmlNode
        For Each document As XmlDocument In New XmlDocument() {mUserDocument, mRegionalDocument, mSettingsDocument}
            Dim node As XmlNode = document.DocumentElement.SelectSingleNode(name)
            If node IsNot Nothing Then Return node
        Next
        Return Nothing
    End Function

    Public Function GetStringSetting(ByVal name As String, Optional ByVal defaultValue As String = "") As String
        Dim node As XmlNode = FindNode(name)
        If node Is Nothing Then Return defaultValue
        Return node.InnerText
    End Function

    Public Function GetIntegerSetting(ByVal name As String, Optional ByVal defaultValue As Integer = 0) As Integer
        Dim value As Integer
        If Integer.TryParse(GetStringSetting(name, "").Trim, value) Then Return value
        Return defaultValue
    End Function

    Public Function GetStringUserSetting(ByVal name As String, ByVal defaultValue As String) As String
        Return GetStringSetting(name, defaultValue)
    End Function

    Public Function GetIntegerUserSetting(ByVal name As String, ByVal defaultValue As Integer) As Integer
        Return GetIntegerSetting(name, defaultValue)
    End Function

    ' Creates or overwrites the user's own element of that name
    Public Sub SetUserSetting(ByVal name As String, ByVal value As String)
        Dim node As XmlNode = mUserDocument.DocumentElement.SelectSingleNode(name)
        If node Is Nothing Then node = mUserDocument.DocumentElement.AppendChild(mUserDocument.CreateElement(name))
        node.InnerText = value
    End Sub

    Public Sub SaveUserSettings()
        mUserDocument.Save(mUserFile)
    End Sub

    ' The value for the key in a lookup table, or "" when the table has no such key
    Public Function LookupValue(ByVal table As String, ByVal key As String) As String
        For Each document As XmlDocument In New XmlDocument() {mUserDocument, mRegionalDocument, mSettingsDocument}
            Dim tableNode As XmlNode = document.DocumentElement.SelectSingleNode(table)
            If tableNode IsNot Nothing Then
                For Each item As XmlNode In tableNode.SelectNodes("item")
                    If item.Attributes("key") IsNot Nothing AndAlso item.Attributes("key").Value = key Then Return item.InnerText
                Next
            End If
        Next
        Return ""
    End Function

    ' The items of a list, or Nothing when there is no such list or it is empty
    Public Function GetStringList(ByVal name As String) As String()
        Dim node As XmlNode = FindNode(name)
        If node Is Nothing Then Return Nothing
        Dim items As New List(Of String)
        For Each item As XmlNode In node.SelectNodes("item")
            items.Add(item.InnerText)
        Next
        If items.Count = 0 Then Return Nothing
        Return items.ToArray
    End Function

    Public Function GetUserStringList(ByVal name As String) As String()
        Return GetStringList(name)
    End Function

    Public Function GetUserURLList(ByVal name As String) As URLListEntry()
        Dim node As XmlNode = FindNode(name)
        If node Is Nothing Then Return Nothing
        Dim sites As New List(Of URLListEntry)
        For Each site As XmlNode In node.SelectNodes("site")
            Dim entry As New URLListEntry
            entry.URL = GetChildText(site, "url")
            entry.Title = GetChildText(site, "title")
            sites.Add(entry)
        Next
        If sites.Count = 0 Then Return Nothing
        Return sites.ToArray
    End Function

    Private Shared Function GetChildText(ByVal node As XmlNode, ByVal name As String) As String
        Dim child As XmlNode = node.SelectSingleNode(name)
        If child Is Nothing Then Return ""
        Return child.InnerText
    End Function

    ' Afterwards the user document holds its own element of that name, copied from the
    ' Regional or main file where one of them has it, otherwise empty.
    Public Sub Undefault(ByVal name As String)
        If mUserDocument.DocumentElement.SelectSingleNode(name) IsNot Nothing Then Exit Sub
        Dim source As XmlNode = FindNode(name)
        If source Is Nothing Then
            mUserDocument.DocumentElement.AppendChild(mUserDocument.CreateElement(name))
        Else
            mUserDocument.DocumentElement.AppendChild(mUserDocument.ImportNode(source, True))
        End If
    End Sub

    Public Sub AddToUserList(ByVal listName As String, ByVal value As String)
        Undefault(listName)
        Dim item As XmlNode = mUserDocument.CreateElement("item")
        item.InnerText = value
        mUserDocument.DocumentElement.SelectSingleNode(listName).AppendChild(item)
    End Sub

    ' Removes every item of the user's list that has that text; nothing when there is none
    Public Sub DeleteFromUserList(ByVal listName As String, ByVal value As String)
        Undefault(listName)
        Dim list As XmlNode = mUserDocument.DocumentElement.SelectSingleNode(listName)
        For Each item As XmlNode In list.SelectNodes("item").Cast(Of XmlNode).ToList
            If item.InnerText = value Then list.RemoveChild(item)
        Next
    End Sub

End Class
