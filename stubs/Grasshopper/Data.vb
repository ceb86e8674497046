' Stand-in for Grasshopper's SDK: data trees (Grasshopper, Grasshopper.Kernel.Data) and the
' goo wrappers of Grasshopper.Kernel.Types. Paths are kept sorted.
Imports Grasshopper.Kernel.Data

Namespace Global.Grasshopper.Kernel.Data

    ''' <summary>
    ''' Tree branches sit in a SortedList keyed by GH_Path. Paths compare index by index, and where
    ''' one path is a prefix of the other the shorter comes first, so {0} precedes {0;1}.
    ''' </summary>
    Public Class GH_Path
        Implements IComparable(Of GH_Path)
        Public ReadOnly Property Indices As Integer()
        Public Sub New(ParamArray indices As Integer())
            Me.Indices = indices
        End Sub
        Public Function CompareTo(other As GH_Path) As Integer Implements IComparable(Of GH_Path).CompareTo
            For i As Integer = 0 To Math.Min(Indices.Length, other.Indices.Length) - 1
                If Indices(i) <> other.Indices(i) Then Return Indices(i).CompareTo(other.Indices(i))
            Next
            Return Indices.Length.CompareTo(other.Indices.Length)
        End Function
        Public Overrides Function ToString() As String
            Return "{" & String.Join(";", Indices) & "}"
        End Function
    End Class

    ''' <summary>A tree seen without its item type, as the host reads it.</summary>
    Public Interface IGH_DataTree
        ReadOnly Property Paths As IList(Of GH_Path)
        Function Branch(path As GH_Path) As IList
    End Interface

    ''' <summary>
    ''' Here GH_Structure is only a DataTree subclass with no item constraint, whereas Grasshopper's
    ''' is a separate class whose items must be goo.
    ''' </summary>
    Public Class GH_Structure(Of T)
        Inherits DataTree(Of T)
    End Class

End Namespace

Namespace Global.Grasshopper

    Public Class DataTree(Of T)
        Implements Kernel.Data.IGH_DataTree
        Private ReadOnly Branches As New SortedList(Of GH_Path, List(Of T))

        Public ReadOnly Property Paths As IList(Of GH_Path) Implements Kernel.Data.IGH_DataTree.Paths
            Get
                Return Branches.Keys.ToList
            End Get
        End Property

        ''' <summary>Nothing for a path the tree lacks.</summary>
        Public Function Branch(path As GH_Path) As List(Of T)
            Dim items As List(Of T) = Nothing
            Branches.TryGetValue(path, items)
            Return items
        End Function

        Public Function Branch(ParamArray path As Integer()) As List(Of T)
            Return Branch(New GH_Path(path))
        End Function

        Private Function AnyBranch(path As GH_Path) As IList Implements Kernel.Data.IGH_DataTree.Branch
            Return Branch(path)
        End Function

        Public Function EnsurePath(path As GH_Path) As List(Of T)
            If Not Branches.ContainsKey(path) Then Branches.Add(path, New List(Of T))
            Return Branches(path)
        End Function

        Public Function EnsurePath(ParamArray path As Integer()) As List(Of T)
            Return EnsurePath(New GH_Path(path))
        End Function

        Public Function PathExists(path As GH_Path) As Boolean
            Return Branches.ContainsKey(path)
        End Function

        Public Function PathExists(ParamArray path As Integer()) As Boolean
            Return PathExists(New GH_Path(path))
        End Function

        Public Sub Add(data As T, path As GH_Path)
            EnsurePath(path).Add(data)
        End Sub

        Public ReadOnly Property AllData As List(Of T)
            Get
                Return Branches.Values.SelectMany(Function(b) b).ToList
            End Get
        End Property

        Public ReadOnly Property BranchCount As Integer
            Get
                Return Branches.Count
            End Get
        End Property

        Public ReadOnly Property DataCount As Integer
            Get
                Return Branches.Values.Sum(Function(b) b.Count)
            End Get
        End Property
    End Class

End Namespace

Namespace Global.Grasshopper.Kernel.Types

    Public Class GH_Integer
        Public Property Value As Integer
        Public Sub New(value As Integer)
            Me.Value = value
        End Sub
    End Class

    Public Class GH_ObjectWrapper
        Public Property Value As Object
        Public Sub New(value As Object)
            Me.Value = value
        End Sub
    End Class

End Namespace
