' Stand-in for the NATUPnP 1.0 Type Library (Windows' hnetcfg.dll, used through its interop
' assembly NATUPNPLib): the Internet gateway is a device, so this plain stand-in is one whose static
' port mapping table is kept in memory for the life of the process. Only the members 009 calls.
Option Strict On

Namespace NATUPNPLib

    Public Interface UPnPNAT
        ReadOnly Property StaticPortMappingCollection As IStaticPortMappingCollection
    End Interface

    Public Interface IStaticPortMappingCollection
        Inherits IEnumerable
        Function Add(ByVal lExternalPort As Integer, ByVal bstrProtocol As String, ByVal lInternalPort As Integer, ByVal bstrInternalClient As String, ByVal bEnabled As Boolean, ByVal bstrDescription As String) As IStaticPortMapping
        Sub Remove(ByVal lExternalPort As Integer, ByVal bstrProtocol As String)
    End Interface

    Public Interface IStaticPortMapping
        ReadOnly Property ExternalPort As Integer
        ReadOnly Property Protocol As String
        ReadOnly Property InternalClient As String
        ReadOnly Property Description As String
    End Interface

    ' The gateway: every instance sees the same mapping table
    Public Class UPnPNATClass
        Implements UPnPNAT

        Private Shared ReadOnly mMappings As New StaticPortMappingCollection

        Public ReadOnly Property StaticPortMappingCollection As IStaticPortMappingCollection Implements UPnPNAT.StaticPortMappingCollection
            Get
                Return mMappings
            End Get
        End Property
    End Class

    Friend Class StaticPortMapping
        Implements IStaticPortMapping

        Public Property ExternalPort As Integer Implements IStaticPortMapping.ExternalPort
        Public Property Protocol As String Implements IStaticPortMapping.Protocol
        Public Property InternalClient As String Implements IStaticPortMapping.InternalClient
        Public Property Description As String Implements IStaticPortMapping.Description
    End Class

    Friend Class StaticPortMappingCollection
        Implements IStaticPortMappingCollection

        Private ReadOnly mItems As New List(Of IStaticPortMapping)

        ' A mapping for the same external port and protocol is replaced
        Public Function Add(ByVal lExternalPort As Integer, ByVal bstrProtocol As String, ByVal lInternalPort As Integer, ByVal bstrInternalClient As String, ByVal bEnabled As Boolean, ByVal bstrDescription As String) As IStaticPortMapping Implements IStaticPortMappingCollection.Add
            SyncLock mItems
                mItems.RemoveAll(Function(m) m.ExternalPort = lExternalPort AndAlso m.Protocol = bstrProtocol)
                Dim mapping As New StaticPortMapping With {.ExternalPort = lExternalPort, .Protocol = bstrProtocol,
                    .InternalClient = bstrInternalClient, .Description = bstrDescription}
                mItems.Add(mapping)
                Return mapping
            End SyncLock
        End Function

        Public Sub Remove(ByVal lExternalPort As Integer, ByVal bstrProtocol As String) Implements IStaticPortMappingCollection.Remove
            SyncLock mItems
                If mItems.RemoveAll(Function(m) m.ExternalPort = lExternalPort AndAlso m.Protocol = bstrProtocol) = 0 Then
                    Throw New ArgumentException("No " & bstrProtocol & " mapping for port " & lExternalPort)
                End If
            End SyncLock
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            SyncLock mItems
                Return mItems.ToArray.GetEnumerator
            End SyncLock
        End Function
    End Class

End Namespace
