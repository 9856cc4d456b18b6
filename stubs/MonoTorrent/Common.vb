' Stand-in for MonoTorrent.Common (the old MonoTorrent library, which no registry serves here): the
' torrent metadata, read from a bencoded .torrent file, and the two enumerations the client compares.
Option Strict On
Imports System.IO
Imports System.Text

Namespace MonoTorrent.Common

    Public Enum TorrentState
        Stopped
        Paused
        Downloading
        Seeding
        Hashing
        Stopping
    End Enum

    Public Enum Direction
        None
        Incoming
        Outgoing
    End Enum

    Public Class TorrentException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ' One file of a torrent: its path below the torrent's folder (multi-file torrents) and its size
    Public Class TorrentFile
        Public ReadOnly Property Path As String
        Public ReadOnly Property Length As Long

        Friend Sub New(ByVal path As String, ByVal length As Long)
            Me.Path = path
            Me.Length = length
        End Sub
    End Class

    ' The metadata of a .torrent file: the "info" dictionary's name, files, piece length and
    ' SHA1 piece hashes, and the announce URLs
    Public Class Torrent
        Public ReadOnly Property Name As String
        Public ReadOnly Property Files As TorrentFile()
        Public ReadOnly Property PieceLength As Integer
        Public ReadOnly Property Pieces As New List(Of Byte())
        Public ReadOnly Property Size As Long
        Friend ReadOnly Property IsMultiFile As Boolean
        Friend ReadOnly Property AnnounceUrls As New List(Of String)

        Private Sub New(ByVal root As Dictionary(Of String, Object))
            If root.ContainsKey("announce") Then AnnounceUrls.Add(Text(root("announce")))
            If root.ContainsKey("announce-list") Then
                For Each tier As Object In List(root("announce-list"))
                    For Each url As Object In List(tier)
                        If Not AnnounceUrls.Contains(Text(url)) Then AnnounceUrls.Add(Text(url))
                    Next
                Next
            End If
            If Not root.ContainsKey("info") Then Throw New TorrentException("The torrent has no info dictionary")
            Dim info As Dictionary(Of String, Object) = Dict(root("info"))
            Name = Text(Item(info, "name"))
            PieceLength = CInt(Number(Item(info, "piece length")))
            If PieceLength <= 0 Then Throw New TorrentException("The piece length is not positive")
            Dim hashes As Byte() = Bytes(Item(info, "pieces"))
            If hashes.Length Mod 20 <> 0 Then Throw New TorrentException("The piece hashes are not a multiple of 20 bytes")
            For i As Integer = 0 To hashes.Length - 1 Step 20
                Dim hash(19) As Byte
                Array.Copy(hashes, i, hash, 0, 20)
                Pieces.Add(hash)
            Next
            Dim found As New List(Of TorrentFile)
            If info.ContainsKey("files") Then
                IsMultiFile = True
                For Each entry As Object In List(info("files"))
                    Dim file As Dictionary(Of String, Object) = Dict(entry)
                    Dim parts As New List(Of String)
                    For Each part As Object In List(Item(file, "path"))
                        parts.Add(Text(part))
                    Next
                    found.Add(New TorrentFile(IO.Path.Combine(parts.ToArray), Number(Item(file, "length"))))
                Next
            Else
                found.Add(New TorrentFile(Name, Number(Item(info, "length"))))
            End If
            Files = found.ToArray
            For Each file As TorrentFile In Files
                Size += file.Length
            Next
            If Pieces.Count <> CInt((Size + PieceLength - 1) \ PieceLength) Then
                Throw New TorrentException("The torrent has " & Pieces.Count & " piece hashes for " & Size & " bytes")
            End If
        End Sub

        ' Reads and parses a .torrent file; throws when it is missing or not a valid torrent
        Public Shared Function Load(ByVal path As String) As Torrent
            Dim data As Byte() = File.ReadAllBytes(path)
            Dim position As Integer = 0
            Dim root As Object = Decode(data, position)
            If position <> data.Length Then Throw New TorrentException("Unexpected data after the torrent's dictionary")
            Return New Torrent(Dict(root))
        End Function

        ' Bencoding: i<number>e, <length>:<bytes>, l<items>e, d<key><value>...e
        Private Shared Function Decode(ByVal data As Byte(), ByRef position As Integer) As Object
            If position >= data.Length Then Throw New TorrentException("The torrent file ends too early")
            Select Case ChrW(data(position))
                Case "i"c
                    position += 1
                    Return Long.Parse(ReadUntil(data, position, AscW("e"c)))
                Case "l"c
                    position += 1
                    Dim items As New List(Of Object)
                    While Peek(data, position) <> AscW("e"c)
                        items.Add(Decode(data, position))
                    End While
                    position += 1
                    Return items
                Case "d"c
                    position += 1
                    Dim entries As New Dictionary(Of String, Object)
                    While Peek(data, position) <> AscW("e"c)
                        Dim key As String = Text(Decode(data, position))
                        entries(key) = Decode(data, position)
                    End While
                    position += 1
                    Return entries
                Case "0"c To "9"c
                    Dim length As Integer = Integer.Parse(ReadUntil(data, position, AscW(":"c)))
                    If position + length > data.Length Then Throw New TorrentException("The torrent file ends too early")
                    Dim value(length - 1) As Byte
                    Array.Copy(data, position, value, 0, length)
                    position += length
                    Return value
                Case Else
                    Throw New TorrentException("Invalid bencoded data at byte " & position)
            End Select
        End Function

        Private Shared Function Peek(ByVal data As Byte(), ByVal position As Integer) As Integer
            If position >= data.Length Then Throw New TorrentException("The torrent file ends too early")
            Return data(position)
        End Function

        Private Shared Function ReadUntil(ByVal data As Byte(), ByRef position As Integer, ByVal terminator As Integer) As String
            Dim start As Integer = position
            While Peek(data, position) <> terminator
                position += 1
            End While
            position += 1
            Return Encoding.ASCII.GetString(data, start, position - 1 - start)
        End Function

        Private Shared Function Item(ByVal dictionary As Dictionary(Of String, Object), ByVal key As String) As Object
            If Not dictionary.ContainsKey(key) Then Throw New TorrentException("The torrent has no '" & key & "' entry")
            Return dictionary(key)
        End Function

        Private Shared Function Dict(ByVal value As Object) As Dictionary(Of String, Object)
            If TypeOf value Is Dictionary(Of String, Object) Then Return DirectCast(value, Dictionary(Of String, Object))
            Throw New TorrentException("A dictionary was expected in the torrent")
        End Function

        Private Shared Function List(ByVal value As Object) As List(Of Object)
            If TypeOf value Is List(Of Object) Then Return DirectCast(value, List(Of Object))
            Throw New TorrentException("A list was expected in the torrent")
        End Function

        Private Shared Function Number(ByVal value As Object) As Long
            If TypeOf value Is Long Then Return DirectCast(value, Long)
            Throw New TorrentException("A number was expected in the torrent")
        End Function

        Private Shared Function Bytes(ByVal value As Object) As Byte()
            If TypeOf value Is Byte() Then Return DirectCast(value, Byte())
            Throw New TorrentException("A string was expected in the torrent")
        End Function

        Private Shared Function Text(ByVal value As Object) As String
            Return Encoding.UTF8.GetString(Bytes(value))
        End Function
    End Class

End Namespace
