Imports MonoTorrent.Client

''' <summary>
''' The client's own globals: the settings read in Main_Activated, the folders, the engine and
''' the list of torrents. tfbSettings, versionNumber and the Regionalise/Scale/Help helpers are in the
''' shared Module1.
''' </summary>
Module Globals

    Public currentHelpContext As String = ""

    ' User settings (see Main_Activated and Tuning)
    Public maximumDownloadRate As Integer
    Public maximumUploadRate As Integer
    Public portNumber As Integer
    Public useUPnP As Boolean
    Public removeUPnP As Boolean
    Public stayAwakeWhileDownloading As Boolean
    Public stayAwakeWhileSeeding As Boolean
    Public stopSeedingAtRatio As Integer
    Public stopSeedingAfterLowULRate As Integer
    Public lowUploadRate As Double
    Public resuscitateAfterLowDLRate As Integer
    Public lowDownloadRate As Double
    Public maximumConcurrentDownloads As Integer
    Public displayUpdateInterval As Integer
    Public saveProgressInterval As Integer
    Public isLogging As Boolean
    Public logProgressInterval As Integer
    Public numberOfUploadSlots As Integer
    Public maximumConnections As Integer
    Public bandwidthShareFactor1 As Double
    Public bandwidthShareFactor2 As Double
    Public bandwidthShareFactor3 As Double

    Public torrentFolder As String
    Public completedTorrentFolder As String
    ' torrentFolder\Torrents, the folder scanned for .torrent files
    Public btFolder As IO.DirectoryInfo

    Public engineSettings As EngineSettings
    Public engine As ClientEngine
    ' Connected peers of every torrent
    Public myPeers As New List(Of PeerId)

    ' Entries 0 to numberOfTorrents - 1 are in use
    Public myTorrents() As TorrentDetails
    Public numberOfTorrents As Integer = 0
    Public showingTorrent As Integer = 0

    Public stopTheClient As Boolean = False
    Public processingTorrents As Boolean = False
    Public updatingScreen As Boolean = False
    Public noNewTorrents As Boolean = False
    Public displayUpdatesSinceLastLog As Integer = 0
    Public displayUpdatesSinceLastSave As Integer = 0

    ''' <summary>
    ''' One .torrent file's entry. Dates left as Nothing are unset; elapsedtime is in milliseconds,
    ''' the two elapsedTo... values in seconds.
    ''' </summary>
    Public Structure TorrentDetails
        Dim torrentFileName As String
        Dim downloadName As String
        Dim status As String
        Dim problemFound As String
        Dim lastTorrentStatus As String
        Dim torrentManager As TorrentManager
        Dim numberOfFiles As Integer
        Dim showingPage As Integer
        Dim ticksToDate As Integer
        Dim ticksOfLowUploadRate As Integer
        Dim ticksOfLowDownloadrate As Integer
        Dim messageCount As Integer
        Dim elapsedtime As Long
        Dim elapsedToFinishDownloading As Integer
        Dim elapsedToFinishSeeding As Integer
        Dim startTime As Date
        Dim finishTime As Date
        Dim firstStarted As Date
        Dim seedingFinishTime As Date
        Dim timeOfLastTick As Date
        Dim completionAtStart As Double
        Dim averageDownloadRateToDate As Double
        Dim averageUploadRateToDate As Double
        Dim latestUploadRate As Double
        Dim latestDownloadRate As Double
        Dim progressForSpread As Double
        Dim downloadedBytes As Long
        Dim uploadedBytes As Long
        Dim downloadedBytesAtStart As Long
        Dim uploadedBytesAtStart As Long
        Dim forceSettingsSave As Boolean
        Dim logStream As IO.FileStream
        Dim logStreamWriter As IO.StreamWriter
    End Structure

End Module
