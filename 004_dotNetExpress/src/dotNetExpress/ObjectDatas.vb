Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace dotNetExpress
    ''' <summary>
    ''' One reference (image, plot configuration, font, shape or xref) of one host drawing, a row of
    ''' the reference manager's list. Rows sort by type, then file name, then host drawing.
    ''' </summary>
    Public Class ObjectDatas
        Implements INotifyPropertyChanged, IComparable(Of ObjectDatas)

        ''' <summary>
        ''' The backing fields start as empty strings, so CompareTo and bindings never meet Nothing
        ''' unless a setter passes it.
        ''' </summary>
        Private m_Type As String = ""
        Private m_status As String = ""
        Private m_FileName As String = ""
        Private m_ReferenceName As String = ""
        Private m_SavedPath As String = ""
        Private m_FoundPath As String = ""
        Private m_HostDrawing As String = ""
        Private m_HostVersion As String = ""

        ''' <summary>
        ''' Raised by the setters of the eight string properties only; IsBigFont, IsLoaded and CFlag
        ''' are auto-properties and raise nothing, so bound views do not refresh when they change.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Type As String
            Get
                Return m_Type
            End Get
            Set(ByVal value As String)
                m_Type = value
                ' The event is raised on every assignment, even when the value is the same.
                OnPropertyChanged("Type")
            End Set
        End Property

        Public Property status As String
            Get
                Return m_status
            End Get
            Set(ByVal value As String)
                m_status = value
                ' The event name matches the lowercase property name, so bindings must use
                ' "status" exactly as written.
                OnPropertyChanged("status")
            End Set
        End Property

        Public Property FileName As String
            Get
                Return m_FileName
            End Get
            Set(ByVal value As String)
                m_FileName = value
                OnPropertyChanged("FileName")
            End Set
        End Property

        Public Property ReferenceName As String
            Get
                Return m_ReferenceName
            End Get
            Set(ByVal value As String)
                m_ReferenceName = value
                OnPropertyChanged("ReferenceName")
            End Set
        End Property

        Public Property SavedPath As String
            Get
                Return m_SavedPath
            End Get
            Set(ByVal value As String)
                m_SavedPath = value
                OnPropertyChanged("SavedPath")
            End Set
        End Property

        Public Property FoundPath As String
            Get
                Return m_FoundPath
            End Get
            Set(ByVal value As String)
                m_FoundPath = value
                OnPropertyChanged("FoundPath")
            End Set
        End Property

        Public Property HostDrawing As String
            Get
                Return m_HostDrawing
            End Get
            Set(ByVal value As String)
                m_HostDrawing = value
                OnPropertyChanged("HostDrawing")
            End Set
        End Property

        Public Property HostVersion As String
            Get
                Return m_HostVersion
            End Get
            Set(ByVal value As String)
                m_HostVersion = value
                OnPropertyChanged("HostVersion")
            End Set
        End Property

        ''' <summary>
        ''' These flags are plain auto-properties without change notification and take no part in
        ''' sorting.
        ''' </summary>
        Public Property IsBigFont As Boolean
        Public Property IsLoaded As Boolean
        Public Property CFlag As Boolean

        Private Sub OnPropertyChanged(ByVal name As String)
            ' The name must equal the property's name exactly, or bindings listening for that
            ' property are not refreshed.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        End Sub

        Public Function CompareTo(ByVal other As ObjectDatas) As Integer Implements IComparable(Of ObjectDatas).CompareTo
            ' Nothing sorts before any row.
            If other Is Nothing Then
                Return 1
            End If
            Dim r As Integer = String.Compare(Type, other.Type, StringComparison.OrdinalIgnoreCase)
            If r = 0 Then
                ' The file name breaks ties of the type, and the host drawing breaks ties of both.
                r = String.Compare(FileName, other.FileName, StringComparison.OrdinalIgnoreCase)
            End If
            If r = 0 Then
                r = String.Compare(HostDrawing, other.HostDrawing, StringComparison.OrdinalIgnoreCase)
            End If
            ' Rows that differ only in reference name, paths, status or version compare as 0, so a
            ' sort can leave them in either order.
            Return r
        End Function
    End Class

    ''' <summary>
    ''' A node of the reference manager's drawing tree.
    ''' </summary>
    Public Class PropertyNodeItem
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' IsExpanded has its own backing field because it is the only property of the node that
        ''' raises PropertyChanged.
        ''' </summary>
        Private m_IsExpanded As Boolean

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property DisplayName As String
        Public Property ID As Integer
        Public Property ParentID As Integer
        Public Property FullPathStr As String
        ''' <summary>
        ''' Each node starts with its own empty child collection; the collection is never shared
        ''' between nodes.
        ''' </summary>
        Public Property Children As New ObservableCollection(Of PropertyNodeItem)

        Public Property IsExpanded As Boolean
            Get
                Return m_IsExpanded
            End Get
            Set(ByVal value As Boolean)
                m_IsExpanded = value
                ' Raised on every assignment, so a bound tree view item expands or collapses as
                ' the value changes.
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsExpanded"))
            End Set
        End Property

        ''' <summary>
        ''' Takes over what the node shows; the caller sets ID and ParentID afterwards.
        ''' </summary>
        Public Sub CopyFrom(ByVal other As PropertyNodeItem)
            ' ID and ParentID are copied too, so a caller that does not overwrite them keeps the
            ' source's values; Children is not copied, and the node keeps its own.
            DisplayName = other.DisplayName
            ID = other.ID
            ParentID = other.ParentID
            FullPathStr = other.FullPathStr
            ' Assigning through the property raises PropertyChanged, so a bound node takes over
            ' the expanded state.
            IsExpanded = other.IsExpanded
        End Sub
    End Class

    ''' <summary>
    ''' A block name of the super hatch block list; equal names are the same entry.
    ''' </summary>
    Public Class BlockObjectDatas
        Public Property BlockName As String

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As BlockObjectDatas = TryCast(obj, BlockObjectDatas)
            ' Names are compared ordinally, ignoring case, so Contains or IndexOf on a list finds
            ' an entry whatever the case of its name.
            Return other IsNot Nothing AndAlso String.Equals(BlockName, other.BlockName, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Hashing the upper-cased name keeps names that are equal ignoring case on the same
            ' hash; a Nothing name hashes like an empty one.
            Return If(BlockName, "").ToUpperInvariant().GetHashCode()
        End Function
    End Class

    ''' <summary>
    ''' An xref of the super hatch xref list with its file and preview; equal names are the same entry.
    ''' </summary>
    Public Class XrefObjectDatas
        Public Property XrefName As String
        Public Property FullName As String
        ''' <summary>
        ''' FullName and BitMap take no part in equality.
        ''' </summary>
        Public Property BitMap As System.Windows.Media.Imaging.BitmapImage

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As XrefObjectDatas = TryCast(obj, XrefObjectDatas)
            ' Only the name counts, so two rows with the same xref name but different files are
            ' the same entry.
            Return other IsNot Nothing AndAlso String.Equals(XrefName, other.XrefName, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Consistent with Equals: the upper-cased name, with Nothing treated as empty.
            Return If(XrefName, "").ToUpperInvariant().GetHashCode()
        End Function
    End Class

    ''' <summary>
    ''' An image of the super hatch image list with its file and picture; equal names are the same entry.
    ''' </summary>
    Public Class ImageObjectDatas
        Public Property ImageName As String
        Public Property FullName As String
        ''' <summary>
        ''' FullName and BitMap take no part in equality.
        ''' </summary>
        Public Property BitMap As System.Windows.Media.Imaging.BitmapImage

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As ImageObjectDatas = TryCast(obj, ImageObjectDatas)
            ' Only the dictionary name counts, so rows pointing to different files under the same
            ' name are the same entry.
            Return other IsNot Nothing AndAlso String.Equals(ImageName, other.ImageName, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Consistent with Equals: the upper-cased name, with Nothing treated as empty.
            Return If(ImageName, "").ToUpperInvariant().GetHashCode()
        End Function
    End Class
End Namespace
