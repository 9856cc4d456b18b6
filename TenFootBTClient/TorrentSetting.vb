' Keeps one torrent's progress and timing figures and persists them in the user settings XML
' document held by ProgramSettings, under a "torrents" element with one "torrent" child per
' torrent file name. The constructor finds the entry whose fileName matches and copies its child
' texts into the fields, relying on Visual Basic's implicit conversion from text; if none matches,
' the fields keep their defaults. Callers change values through the properties and then call Save.
' Save prunes entries by lastUsed age, finds or creates the matching entry, and rewrites each of
' its child elements. This class only edits the in-memory document and never writes it to disk
' itself.
Imports System.Xml
Imports TenFootClasses
Public Class TorrentSetting
   'configuration class

    Private mFileName As String = ""

    ''' <summary>
    ''' Byte counts are Long, as the totals they are saved from, so counts past 2 GB are kept.
    ''' </summary>
    Private mUploadedBytes As Long = 0
    Private mDownloadedBytes As Long = 0
    ''' <summary>
    ''' A Date set to Nothing is Date.MinValue and marks "not set"; Save writes empty text for it,
    ''' and the constructor leaves it unset when the saved text is empty.
    ''' </summary>
    Private mFirstStarted As Date = Nothing
    Private mStartTime As Date = Nothing
    ''' <summary>
    ''' "Unknown" remains the status when no saved entry matches the file name.
    ''' </summary>
    Private mStatus As String = "Unknown"
    Private mFinishTime As Date = Nothing


    Private mProblemFound As String = ""

    Private mNumberOfFiles As Integer
    Private mDownloadName As String
    ''' <summary>
    ''' Save formats this Long with "#0.0000", so 125 is stored as "125.0000", and the constructor
    ''' converts that text back to a Long.
    ''' </summary>
    Private mElapsedTime As Long
    Private mSeedingFinishTime As Date = Nothing


    Private mElapsedToFinishDownloading As Integer = 0
    Private mElapsedToFinishSeeding As Integer = 0

    ''' <summary>
    ''' The same ProgramSettings instance is used by the constructor for reading and by Save and
    ''' UpdateTorrentNode for writing, so all torrents share one UserDocument.
    ''' </summary>
    Private mSettings As ProgramSettings

    ''' <summary>
    ''' Loads saved state by matching the fileName text exactly against TorrentFileName. Once a
    ''' match is found, uploadedBytes, downloadedBytes, startTime, finishTime, elapsedTime, status,
    ''' problemFound, downloadName, numberOfFiles and both elapsedToFinish children are read without
    ''' a null check. Save always writes all of them.
    ''' </summary>
    Public Sub New(ByVal TorrentFileName As String, ByRef Settings As ProgramSettings)

        mSettings = Settings

        mFileName = TorrentFileName


        ' Is there a nodeset for saved torrents?
        If Settings.UserDocument.DocumentElement.SelectSingleNode("torrents") IsNot Nothing Then
            ' for each saved torrent node
            For Each entry As XmlNode In Settings.UserDocument.DocumentElement.SelectSingleNode("torrents").ChildNodes
                'does this entry has a node with the same filename?
                If entry.SelectSingleNode("fileName") IsNot Nothing Then
                    If entry.SelectSingleNode("fileName").InnerText = TorrentFileName Then
                        ' load data
                        mUploadedBytes = entry.SelectSingleNode("uploadedBytes").InnerText
                        mDownloadedBytes = entry.SelectSingleNode("downloadedBytes").InnerText

                        ' firstStarted and seedingFinishTime are tested for existence first, so
                        ' entries that lack those elements still load. Empty text leaves the field
                        ' as Nothing.
                        If entry.SelectSingleNode("firstStarted") IsNot Nothing Then
                            If entry.SelectSingleNode("firstStarted").InnerText <> "" Then
                                ' The text was written with the "s" format (yyyy-MM-ddTHH:mm:ss)
                                ' and is converted back to a Date implicitly.
                                mFirstStarted = entry.SelectSingleNode("firstStarted").InnerText
                            End If
                        End If
                        If entry.SelectSingleNode("startTime").InnerText <> "" Then
                            mStartTime = entry.SelectSingleNode("startTime").InnerText
                        End If
                        If entry.SelectSingleNode("finishTime").InnerText <> "" Then
                            mFinishTime = entry.SelectSingleNode("finishTime").InnerText
                        End If
                        If entry.SelectSingleNode("seedingFinishTime") IsNot Nothing Then
                            If entry.SelectSingleNode("seedingFinishTime").InnerText <> "" Then
                                mSeedingFinishTime = entry.SelectSingleNode("seedingFinishTime").InnerText
                            End If
                        End If
                        mElapsedTime = entry.SelectSingleNode("elapsedTime").InnerText
                        mStatus = entry.SelectSingleNode("status").InnerText
                        mProblemFound = entry.SelectSingleNode("problemFound").InnerText
                        mDownloadName = entry.SelectSingleNode("downloadName").InnerText
                        mNumberOfFiles = entry.SelectSingleNode("numberOfFiles").InnerText
                        mElapsedToFinishDownloading = entry.SelectSingleNode("elapsedToFinishDownloading").InnerText
                        mElapsedToFinishSeeding = entry.SelectSingleNode("elapsedToFinishSeeding").InnerText
                        ' Only the first entry with this file name is used; any later duplicates
                        ' are ignored.
                        Return
                    End If

                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Saving an object built for a file name with no entry creates a new entry from the default
    ''' field values.
    ''' </summary>
    Public Sub Save()
        'get the "torrents" node
        Dim TorrentsNode As XmlNode = Nothing
        If mSettings.UserDocument.DocumentElement.SelectSingleNode("torrents") Is Nothing Then
            TorrentsNode = mSettings.UserDocument.CreateElement("torrents")
            mSettings.UserDocument.DocumentElement.AppendChild(TorrentsNode)
        Else
            TorrentsNode = mSettings.UserDocument.DocumentElement.SelectSingleNode("torrents")
        End If

        'delete torrent entries that are older than deleteTorrentsAfterDays
        '(this is done to keep the settings document from growing over the life of the program)
        Dim deleteTorrentsAfterDays As Integer = mSettings.GetIntegerSetting("deleteTorrentsAfterDays", 14)
        ' Removing a child while a For Each is still enumerating ChildNodes is not allowed to
        ' continue, so each pass removes at most one stale entry and then starts over. The loop
        ' ends after a full pass removes nothing.
        Dim scanAgain As Boolean = True
        While scanAgain
            scanAgain = False
            For Each childNode As XmlNode In mSettings.UserDocument.DocumentElement.SelectSingleNode("torrents").ChildNodes
                ' Entries without a lastUsed element are never pruned.
                If childNode.SelectSingleNode("lastUsed") IsNot Nothing Then
                    Dim lastUsedDate As Date = childNode.SelectSingleNode("lastUsed").InnerText()
                    ' For example, with 14 days and lastUsed 20 days ago, AddDays(14) gives a time
                    ' 6 days ago, which is earlier than Now, so the entry is removed.
                    If lastUsedDate.AddDays(deleteTorrentsAfterDays) < Now() Then
                        TorrentsNode.RemoveChild(childNode)
                        ' the list is changed...exit for
                        scanAgain = True
                        Exit For
                    End If
                End If
            Next
        End While

        'get or create node matching fileName
        Dim torrentNode As XmlNode = Nothing

        ' The current torrent's own entry may just have been pruned if its lastUsed was old. In
        ' that case it is recreated below.
        For Each entry As XmlNode In mSettings.UserDocument.DocumentElement.SelectSingleNode("torrents").ChildNodes
            'does this entry has a node with the same filename?
            If entry.SelectSingleNode("fileName") IsNot Nothing Then
                If entry.SelectSingleNode("fileName").InnerText = mFileName Then
                    torrentNode = entry
                    Exit For
                End If
            End If
        Next
        'if not found, create it
        If torrentNode Is Nothing Then
            torrentNode = mSettings.UserDocument.CreateElement("torrent")
            TorrentsNode.AppendChild(torrentNode)
        End If
        'check that there is a filename node, create it if necessary
        If torrentNode.SelectSingleNode("fileName") Is Nothing Then
            Dim filenameNode As XmlNode = mSettings.UserDocument.CreateElement("fileName")
            torrentNode.AppendChild(filenameNode)
            ' fileName is written only when the element is created, so the key of an existing
            ' entry is never rewritten.
            filenameNode.InnerText = mFileName
        End If

        ' Refreshing lastUsed on every save keeps this entry out of pruning for another
        ' deleteTorrentsAfterDays days.
        UpdateTorrentNode(torrentNode, "lastUsed", Now().ToString("s"))
        ' An unset date is saved as empty text, which the constructor's empty-text checks turn
        ' back into Nothing.
        If mFirstStarted = Nothing Then
            UpdateTorrentNode(torrentNode, "firstStarted", "")
        Else
            UpdateTorrentNode(torrentNode, "firstStarted", mFirstStarted.ToString("s"))
        End If

        If mStartTime = Nothing Then
            UpdateTorrentNode(torrentNode, "startTime", "")
        Else
            UpdateTorrentNode(torrentNode, "startTime", mStartTime.ToString("s"))
        End If

        If mFinishTime = Nothing Then
            UpdateTorrentNode(torrentNode, "finishTime", "")
        Else
            UpdateTorrentNode(torrentNode, "finishTime", mFinishTime.ToString("s"))
        End If


        If mSeedingFinishTime = Nothing Then
            UpdateTorrentNode(torrentNode, "seedingFinishTime", "")
        Else
            UpdateTorrentNode(torrentNode, "seedingFinishTime", mSeedingFinishTime.ToString("s"))
        End If

        ' Counts and text fields are written on every save whether or not they changed, so the
        ' entry always has the full set of elements the constructor expects.
        UpdateTorrentNode(torrentNode, "uploadedBytes", mUploadedBytes.ToString())
        UpdateTorrentNode(torrentNode, "downloadedBytes", mDownloadedBytes.ToString())
        UpdateTorrentNode(torrentNode, "status", mStatus)
        UpdateTorrentNode(torrentNode, "numberOfFiles", mNumberOfFiles.ToString())
        UpdateTorrentNode(torrentNode, "downloadName", mDownloadName)

        UpdateTorrentNode(torrentNode, "problemFound", mProblemFound)
        UpdateTorrentNode(torrentNode, "elapsedTime", mElapsedTime.ToString("#0.0000"))
        UpdateTorrentNode(torrentNode, "elapsedToFinishDownloading", mElapsedToFinishDownloading.ToString())
        UpdateTorrentNode(torrentNode, "elapsedToFinishSeeding", mElapsedToFinishSeeding.ToString())

    End Sub





    ''' <summary>
    ''' Creates the named child element when it is missing, then sets its text. If several children
    ''' share the name, only the first one is updated.
    ''' </summary>
    Private Sub UpdateTorrentNode(ByVal TorrentNode As XmlNode, ByVal NodeName As String, ByVal NewValue As String)
        If TorrentNode.SelectSingleNode(NodeName) Is Nothing Then
            Dim mNode As XmlNode = mSettings.UserDocument.CreateElement(NodeName)
            TorrentNode.AppendChild(mNode)
        End If

        TorrentNode.SelectSingleNode(NodeName).InnerText = NewValue
    End Sub


    ''' <summary>
    ''' These setters only change fields. Nothing reaches the settings document until Save is
    ''' called.
    ''' </summary>
    Public Property Status() As String
        Get
            Return mStatus
        End Get
        Set(ByVal Value As String)

            mStatus = Value

        End Set
    End Property


    Public Property UploadedBytes() As Long
        Get
            Return mUploadedBytes
        End Get
        Set(ByVal value As Long)
            mUploadedBytes = value
        End Set
    End Property


    Public Property DownloadedBytes() As Long
        Get
            Return mDownloadedBytes
        End Get
        Set(ByVal Value As Long)
            mDownloadedBytes = Value
        End Set
    End Property
    ''' <summary>
    ''' A value of Nothing here means "not set" and is saved as empty text.
    ''' </summary>
    Public Property FirstStarted() As Date
        Get
            Return mFirstStarted
        End Get
        Set(ByVal Value As Date)
            mFirstStarted = Value
        End Set
    End Property
    Public Property StartTime() As Date
        Get
            Return mStartTime
        End Get
        Set(ByVal Value As Date)
            mStartTime = Value
        End Set
    End Property


    Public Property FinishTime() As Date
        Get
            Return mFinishTime
        End Get
        Set(ByVal Value As Date)
            mFinishTime = Value
        End Set
    End Property


    Public Property SeedingFinishTime() As Date
        Get
            Return mSeedingFinishTime
        End Get
        Set(ByVal Value As Date)
            mSeedingFinishTime = Value
        End Set
    End Property


    ''' <summary>
    ''' An empty string is the default and is saved as-is.
    ''' </summary>
    Public Property ProblemFound() As String
        Get
            Return mProblemFound
        End Get
        Set(ByVal Value As String)
            mProblemFound = Value
        End Set
    End Property
    Public Property NumberOfFiles() As Integer
        Get
            Return mNumberOfFiles
        End Get
        Set(ByVal value As Integer)
            mNumberOfFiles = value
        End Set
    End Property
    Public Property DownloadName() As String
        Get
            Return mDownloadName
        End Get
        Set(ByVal value As String)
            mDownloadName = value
        End Set
    End Property
    ''' <summary>
    ''' This value is stored as a whole number, and the four decimal places that Save writes are
    ''' always zero.
    ''' </summary>
    Public Property ElapsedTime() As Long
        Get
            Return mElapsedTime
        End Get
        Set(ByVal value As Long)
            mElapsedTime = value
        End Set
    End Property
    Public Property ElapsedToFinishDownloading() As Integer
        Get
            Return mElapsedToFinishDownloading
        End Get
        Set(ByVal Value As Integer)
            mElapsedToFinishDownloading = Value
        End Set
    End Property
    Public Property ElapsedToFinishSeeding() As Integer
        Get
            Return mElapsedToFinishSeeding
        End Get
        Set(ByVal Value As Integer)
            mElapsedToFinishSeeding = Value
        End Set
    End Property

End Class
