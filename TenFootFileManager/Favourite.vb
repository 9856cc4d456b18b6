''' <summary>
''' Holds a display name and a location for a favourite entry; the one-argument constructor uses the
''' location as the name too. ToString shows only the name, while Description shows the location
''' alone when both match ignoring case, or joins them with a bar.
''' </summary>
Public Class Favourite
#Region "Properties"
    Private mName As String = ""

    Private mLocation As String = ""

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property Location() As String
        Get
            Return mLocation
        End Get
        Set(ByVal Value As String)
            mLocation = Value
        End Set
    End Property

    Public ReadOnly Property Description() As String
        Get
            ' For example, name "Docs" and location "C:\Docs" give "C:\Docs|Docs".
            If mName.ToLower = mLocation.ToLower Then
                Return mLocation
            Else
                Return mLocation & "|" & mName
            End If
        End Get
    End Property

#End Region

    Public Sub New(ByVal Name As String, ByVal Location As String)
        mName = Name
        mLocation = Location
    End Sub

    Public Sub New(ByVal Location As String)
        mName = Location
        mLocation = Location
    End Sub

    Public Overrides Function ToString() As String
        Return mName
    End Function

End Class
