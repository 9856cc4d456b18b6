' Stand-in for MonoTorrent.Client (the old MonoTorrent library, which no registry serves here): the
' engine, its settings and the torrent managers, with only the members the client calls. A manager
' hashes the data already in its save folder against the torrent's piece hashes, which gives its
' state and progress; no peer or tracker traffic is made, so speeds, byte counts and peers stay zero.
Option Strict On
Imports System.IO
Imports System.Security.Cryptography
Imports System.Threading
Imports MonoTorrent.Client.PeerMessages
Imports MonoTorrent.Common

Namespace MonoTorrent.Client

    Public Class EngineSettings
        Public Sub New(ByVal savePath As String, ByVal listenPort As Integer)
        End Sub
    End Class

    Public Class ClientEngine
        Implements IDisposable

        Private ReadOnly mManagers As New List(Of TorrentManager)

        Public ReadOnly Property ConnectionManager As New ConnectionManager

        Public Sub New(ByVal settings As EngineSettings)
        End Sub

        Public Sub Register(ByVal manager As TorrentManager)
            If mManagers.Contains(manager) Then Throw New TorrentException("This manager is already registered")
            mManagers.Add(manager)
        End Sub

        Public Sub Unregister(ByVal manager As TorrentManager)
            If manager.State <> TorrentState.Stopped Then Throw New TorrentException("The manager must be stopped before it can be unregistered")
            mManagers.Remove(manager)
        End Sub

        ' Stops every registered manager
        Public Sub Dispose() Implements IDisposable.Dispose
            For Each manager As TorrentManager In mManagers
                manager.Stop().WaitOne()
            Next
            mManagers.Clear()
        End Sub
    End Class

    ' Raises the peer events; with no peer traffic here, no peer ever connects
    Public Class ConnectionManager
        Public Event PeerConnected As EventHandler(Of PeerConnectionEventArgs)
        Public Event PeerDisconnected As EventHandler(Of PeerConnectionEventArgs)
        Public Event PeerMessageTransferred As EventHandler(Of PeerMessageEventArgs)
    End Class

    Public Class PeerConnectionEventArgs
        Inherits EventArgs
        Public ReadOnly Property PeerID As PeerId
    End Class

    Public Class PeerMessageEventArgs
        Inherits EventArgs
        Public ReadOnly Property Message As PeerMessage
        Public ReadOnly Property Direction As Direction
        Public ReadOnly Property ID As PeerId
    End Class

    Public Class BitField
        Public ReadOnly Property PercentComplete As Double
    End Class

    ' A connected peer
    Public Class PeerId
        Public ReadOnly Property IsValid As Boolean
        Public ReadOnly Property IsSeeder As Boolean
        Public ReadOnly Property AmInterested As Boolean
        Public ReadOnly Property AmChoking As Boolean
        Public ReadOnly Property IsInterested As Boolean
        Public ReadOnly Property IsChoking As Boolean
        Public ReadOnly Property AmRequestingPiecesCount As Integer
        Public ReadOnly Property IsRequestingPiecesCount As Integer
        Public ReadOnly Property TorrentManager As TorrentManager
        Public ReadOnly Property Bitfield As New BitField
    End Class

    ' Limits in kB/s
    Public Class TorrentSettings
        Public Property MaxDownloadSpeed As Integer
        Public Property MaxUploadSpeed As Integer

        Public Sub New(ByVal uploadSlots As Integer, ByVal maxConnections As Integer, ByVal maxDownloadSpeed As Integer, ByVal maxUploadSpeed As Integer, ByVal fastResumeEnabled As Boolean)
            Me.MaxDownloadSpeed = maxDownloadSpeed
            Me.MaxUploadSpeed = maxUploadSpeed
        End Sub
    End Class

    ' Transfer figures since the manager started (kB/s and bytes)
    Public Class ConnectionMonitor
        Public ReadOnly Property DownloadSpeed As Double
        Public ReadOnly Property UploadSpeed As Double
        Public ReadOnly Property DataBytesDownloaded As Long
        Public ReadOnly Property DataBytesUploaded As Long
    End Class

    Public Class PeerManager
        Public ReadOnly Property Available As Integer
    End Class

    ' The seed (Complete) and leecher (Incomplete) counts a tracker last reported
    Public Class Tracker
        Public ReadOnly Property Complete As Integer
        Public ReadOnly Property Incomplete As Integer
    End Class

    Public Class TrackerManager
        Public ReadOnly Property CurrentTracker As Tracker

        Friend Sub New(ByVal torrent As Torrent)
            If torrent.AnnounceUrls.Count > 0 Then CurrentTracker = New Tracker
        End Sub
    End Class

    ' One torrent's transfer. Start hashes the data in the save folder on a background thread
    ' (Hashing), then the state is Seeding when every piece matches, otherwise Downloading. Started
    ' again, a manager hashed before goes on at once as Downloading or Seeding by its progress, as the
    ' library does, while the data is hashed again: data put there meanwhile stands for what peers sent.
    Public Class TorrentManager
        Private ReadOnly mLock As New Object
        Private mState As TorrentState = TorrentState.Stopped
        Private mStateBeforePause As TorrentState
        Private mHashing As Boolean
        Private mStopRequested As Boolean
        Private mStopped As New ManualResetEvent(True)
        Private ReadOnly mResume As New ManualResetEvent(True)
        Private mHashThread As Thread
        Private mGoodPieces As Integer

        Public ReadOnly Property Torrent As Torrent
        Public ReadOnly Property SavePath As String
        Public ReadOnly Property Settings As TorrentSettings
        Public ReadOnly Property Monitor As New ConnectionMonitor
        Public ReadOnly Property Peers As New PeerManager
        Public ReadOnly Property TrackerManager As TrackerManager
        Public ReadOnly Property HashFails As Integer

        Public Sub New(ByVal torrent As Torrent, ByVal savePath As String, ByVal settings As TorrentSettings)
            Me.Torrent = torrent
            Me.SavePath = savePath
            Me.Settings = settings
            TrackerManager = New TrackerManager(torrent)
        End Sub

        Public ReadOnly Property State As TorrentState
            Get
                SyncLock mLock
                    Return mState
                End SyncLock
            End Get
        End Property

        ' Percentage of the pieces whose data matched its hash
        Public ReadOnly Property Progress As Double
            Get
                Return Thread.VolatileRead(mGoodPieces) * 100.0 / Torrent.Pieces.Count
            End Get
        End Property

        Public Sub Start()
            Dim previous As Thread
            SyncLock mLock
                If mState = TorrentState.Paused Then
                    mState = mStateBeforePause
                    mResume.Set()
                    Return
                End If
                If mState <> TorrentState.Stopped AndAlso mState <> TorrentState.Stopping Then Return
                previous = mHashThread
            End SyncLock
            If previous IsNot Nothing Then previous.Join()
            SyncLock mLock
                mStopRequested = False
                mStopped = New ManualResetEvent(False)
                mResume.Set()
                mState = If(previous Is Nothing, TorrentState.Hashing, If(mGoodPieces = Torrent.Pieces.Count, TorrentState.Seeding, TorrentState.Downloading))
                mGoodPieces = 0
                mHashing = True
                mHashThread = New Thread(AddressOf HashCheck)
                mHashThread.IsBackground = True
                mHashThread.Start()
            End SyncLock
        End Sub

        ' The handle is set once the manager has stopped
        Public Function [Stop]() As WaitHandle
            SyncLock mLock
                If mHashing Then
                    mStopRequested = True
                    mState = TorrentState.Stopping
                    mResume.Set()
                Else
                    mState = TorrentState.Stopped
                    mStopped.Set()
                End If
                Return mStopped
            End SyncLock
        End Function

        Public Sub Pause()
            SyncLock mLock
                If mState = TorrentState.Hashing OrElse mState = TorrentState.Downloading OrElse mState = TorrentState.Seeding Then
                    mStateBeforePause = mState
                    mState = TorrentState.Paused
                    mResume.Reset()
                End If
            End SyncLock
        End Sub

        ' Reads the files in torrent order, piece by piece; a missing or short file reads as zeros
        Private Sub HashCheck()
            Dim sha As SHA1 = SHA1.Create()
            Dim buffer(Torrent.PieceLength - 1) As Byte
            Dim filled As Integer = 0
            Dim piece As Integer = 0
            For Each file As TorrentFile In Torrent.Files
                Dim fullPath As String = If(Torrent.IsMultiFile, Path.Combine(SavePath, Torrent.Name, file.Path), Path.Combine(SavePath, file.Path))
                Dim stream As Stream = Nothing
                If IO.File.Exists(fullPath) Then stream = IO.File.OpenRead(fullPath)
                Try
                    Dim remaining As Long = file.Length
                    While remaining > 0
                        Dim count As Integer = CInt(Math.Min(buffer.Length - filled, remaining))
                        Dim read As Integer = 0
                        If stream IsNot Nothing Then
                            Dim n As Integer
                            Do
                                n = stream.Read(buffer, filled + read, count - read)
                                read += n
                            Loop While n > 0 AndAlso read < count
                        End If
                        Array.Clear(buffer, filled + read, count - read)
                        filled += count
                        remaining -= count
                        If filled = buffer.Length Then
                            If Not CheckPiece(sha, buffer, filled, piece) Then Exit For
                            piece += 1
                            filled = 0
                        End If
                    End While
                Finally
                    If stream IsNot Nothing Then stream.Dispose()
                End Try
            Next
            If filled > 0 Then CheckPiece(sha, buffer, filled, piece)
            SyncLock mLock
                mHashing = False
                If mStopRequested Then
                    mState = TorrentState.Stopped
                    mStopped.Set()
                Else
                    Dim hashed As TorrentState = If(mGoodPieces = Torrent.Pieces.Count, TorrentState.Seeding, TorrentState.Downloading)
                    If mState = TorrentState.Paused Then mStateBeforePause = hashed Else mState = hashed
                End If
            End SyncLock
        End Sub

        ' Counts the piece when its hash matches; False when a stop was asked for
        Private Function CheckPiece(ByVal sha As SHA1, ByVal buffer As Byte(), ByVal length As Integer, ByVal piece As Integer) As Boolean
            mResume.WaitOne()
            If mStopRequested Then Return False
            Dim hash As Byte() = sha.ComputeHash(buffer, 0, length)
            If StructuralComparisons.StructuralEqualityComparer.Equals(hash, Torrent.Pieces(piece)) Then Interlocked.Increment(mGoodPieces)
            Return True
        End Function
    End Class

End Namespace

' The peer wire messages the client tells apart
Namespace MonoTorrent.Client.PeerMessages

    Public MustInherit Class PeerMessage
    End Class

    Public Class RequestMessage
        Inherits PeerMessage
    End Class

    Public Class ChokeMessage
        Inherits PeerMessage
    End Class

    Public Class CancelMessage
        Inherits PeerMessage
    End Class

End Namespace
