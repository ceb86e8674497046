' Stand-in for Grasshopper's SDK: the component model of Grasshopper.Kernel. A component
' registers its parameters when constructed; the host fills the inputs, calls ComputeData and
' reads the outputs, the runtime messages and the preview.
Imports System.Drawing
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino.Display
Imports Rhino.Geometry

Namespace Global.Grasshopper.Kernel

    ''' <summary>
    ''' The component's constructor registers its parameters through the param managers. ComputeData
    ''' copies each input's wired or persistent data into VolatileData, clears the outputs and calls
    ''' SolveInstance once. GH_DataAccess then reads and writes those trees.
    ''' </summary>
    Public Enum GH_ParamAccess
        item
        list
        tree
    End Enum

    ''' <summary>
    ''' Only three exposure levels exist here; Grasshopper's enum also has hidden, obscure and
    ''' further levels after tertiary.
    ''' </summary>
    Public Enum GH_Exposure
        primary = 2
        secondary = 4
        tertiary = 8
    End Enum

    Public Enum GH_RuntimeMessageLevel
        Blank
        Remark
        Warning
        [Error]
    End Enum

    Public Interface IGH_PreviewArgs
        ReadOnly Property Display As DisplayPipeline
    End Interface

    Public Class GH_Param
        Public Property Name As String
        Public Property NickName As String
        Public Property Description As String
        ''' <summary>The kind of data: Integer, Number, Boolean, Text, Colour, Point, Line, Plane, Curve or Generic.</summary>
        Public Property TypeName As String
        Public Property Access As GH_ParamAccess
        Public Property [Optional] As Boolean
        Public ReadOnly Property Sources As New List(Of GH_Param)
        ''' <summary>Data set on the parameter itself: its default, or what the user typed.</summary>
        Public Property PersistentData As New DataTree(Of Object)
        Public Property VolatileData As New DataTree(Of Object)

        ''' <summary>The sources' data where the input is wired, else its own.</summary>
        Public Sub CollectData()
            If Sources.Count = 0 Then
                VolatileData = PersistentData
                Return
            End If
            VolatileData = New DataTree(Of Object)
            For Each source As GH_Param In Sources
                For Each path As GH_Path In source.VolatileData.Paths
                    VolatileData.EnsurePath(path).AddRange(source.VolatileData.Branch(path))
                Next
            Next
        End Sub
    End Class

    Public Class GH_ComponentParamServer
        Public ReadOnly Property Input As New List(Of GH_Param)
        Public ReadOnly Property Output As New List(Of GH_Param)
    End Class

    Public Interface IGH_DataAccess
        Function GetData(Of T)(index As Integer, ByRef destination As T) As Boolean
        Function GetDataList(Of T)(index As Integer, list As List(Of T)) As Boolean
        Function GetDataTree(Of T)(index As Integer, ByRef tree As GH_Structure(Of T)) As Boolean
        Function SetData(index As Integer, data As Object) As Boolean
        Function SetDataList(index As Integer, data As IEnumerable) As Boolean
        Function SetDataTree(index As Integer, tree As IGH_DataTree) As Boolean
    End Interface

    ''' <summary>Reads a component's inputs as the types its code asks for, and fills its outputs.</summary>
    Friend Class GH_DataAccess
        Implements IGH_DataAccess
        Private ReadOnly Owner As GH_Component

        Public Sub New(owner As GH_Component)
            Me.Owner = owner
        End Sub

        ''' <summary>Integers wrap as GH_Integer, anything as GH_ObjectWrapper; numbers convert.</summary>
        Private Shared Function Cast(Of T)(item As Object, ByRef target As T) As Boolean
            If item Is Nothing Then Return False
            If GetType(T) Is GetType(GH_ObjectWrapper) Then item = New GH_ObjectWrapper(item)
            If GetType(T) Is GetType(GH_Integer) Then item = New GH_Integer(CInt(item))
            If TypeOf item Is T Then
                target = DirectCast(item, T)
                Return True
            End If
            Try
                target = CTypeDynamic(Of T)(item)
                Return True
            Catch ex As InvalidCastException
                Return False
            End Try
        End Function

        Private Function Input(index As Integer) As DataTree(Of Object)
            Return Owner.Params.Input(index).VolatileData
        End Function

        Public Function GetData(Of T)(index As Integer, ByRef destination As T) As Boolean Implements IGH_DataAccess.GetData
            Dim items As List(Of Object) = Input(index).AllData
            ' Takes the first item of the whole tree because SolveInstance runs only once here;
            ' Grasshopper calls SolveInstance once per item of an item-access input and hands each
            ' call its matching item.
            Return items.Count > 0 AndAlso Cast(items(0), destination)
        End Function

        Public Function GetDataList(Of T)(index As Integer, list As List(Of T)) As Boolean Implements IGH_DataAccess.GetDataList
            Dim items As List(Of Object) = Input(index).AllData
            For Each item As Object In items
                Dim value As T
                If Cast(item, value) Then list.Add(value)
            Next
            Return items.Count > 0
        End Function

        Public Function GetDataTree(Of T)(index As Integer, ByRef tree As GH_Structure(Of T)) As Boolean Implements IGH_DataAccess.GetDataTree
            If Input(index).BranchCount = 0 Then Return False
            tree = New GH_Structure(Of T)
            For Each path As GH_Path In Input(index).Paths
                Dim branch As List(Of T) = tree.EnsurePath(path)
                For Each item As Object In Input(index).Branch(path)
                    Dim value As T
                    If Cast(item, value) Then branch.Add(value)
                Next
            Next
            Return True
        End Function

        Public Function SetData(index As Integer, data As Object) As Boolean Implements IGH_DataAccess.SetData
            Return SetDataList(index, {data})
        End Function

        ''' <summary>Each item of data becomes one output item.</summary>
        Public Function SetDataList(index As Integer, data As IEnumerable) As Boolean Implements IGH_DataAccess.SetDataList
            Dim tree As New DataTree(Of Object)
            ' Output always lands on path {0} and replaces whatever the index held, while
            ' Grasshopper writes to the path of the current iteration.
            tree.EnsurePath(0).AddRange(data.Cast(Of Object))
            Owner.Params.Output(index).VolatileData = tree
            Return True
        End Function

        Public Function SetDataTree(index As Integer, tree As IGH_DataTree) As Boolean Implements IGH_DataAccess.SetDataTree
            Dim copy As New DataTree(Of Object)
            For Each path As GH_Path In tree.Paths
                copy.EnsurePath(path).AddRange(tree.Branch(path).Cast(Of Object))
            Next
            Owner.Params.Output(index).VolatileData = copy
            Return True
        End Function
    End Class

    Public MustInherit Class GH_Component
        Public Property Name As String
        Public Property NickName As String
        Public Property Description As String
        Public Property Category As String
        Public Property SubCategory As String
        Public Property Message As String
        Public ReadOnly Property Params As New GH_ComponentParamServer
        Private ReadOnly Messages As New List(Of KeyValuePair(Of GH_RuntimeMessageLevel, String))

        Protected Sub New(name As String, nickname As String, description As String, category As String, subCategory As String)
            Me.Name = name
            Me.NickName = nickname
            Me.Description = description
            Me.Category = category
            Me.SubCategory = subCategory
            RegisterInputParams(New GH_InputParamManager(Params.Input))
            RegisterOutputParams(New GH_OutputParamManager(Params.Output))
        End Sub

        Public MustOverride ReadOnly Property ComponentGuid As Guid
        Protected MustOverride Sub RegisterInputParams(pManager As GH_InputParamManager)
        Protected MustOverride Sub RegisterOutputParams(pManager As GH_OutputParamManager)
        Protected MustOverride Sub SolveInstance(DA As IGH_DataAccess)

        Protected Overridable ReadOnly Property Internal_Icon_24x24 As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Icon_24x24 As Bitmap
            Get
                Return Internal_Icon_24x24
            End Get
        End Property

        Public Overridable ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Protected Overridable ReadOnly Property HelpDescription As String
            Get
                Return Description
            End Get
        End Property

        ''' <summary>
        ''' Always empty here, whereas Grasshopper's default bounds the component's preview
        ''' geometry.
        ''' </summary>
        Public Overridable ReadOnly Property ClippingBox As BoundingBox
            Get
                Return BoundingBox.Empty
            End Get
        End Property

        ''' <summary>
        ''' Both draw methods draw nothing here; Grasshopper's defaults draw the previewable data of
        ''' the component's parameters.
        ''' </summary>
        Public Overridable Sub DrawViewportMeshes(args As IGH_PreviewArgs)
        End Sub

        Public Overridable Sub DrawViewportWires(args As IGH_PreviewArgs)
        End Sub

        Protected Overridable Sub AppendAdditionalComponentMenuItems(menu As System.Windows.Forms.ToolStripDropDown)
        End Sub

        ''' <summary>
        ''' Does nothing here; in Grasshopper it expires the preview cache and redraws when redraw
        ''' is True.
        ''' </summary>
        Public Sub ExpirePreview(redraw As Boolean)
        End Sub

        Public Sub AddRuntimeMessage(level As GH_RuntimeMessageLevel, text As String)
            Messages.Add(New KeyValuePair(Of GH_RuntimeMessageLevel, String)(level, text))
        End Sub

        Public Function RuntimeMessages(level As GH_RuntimeMessageLevel) As IList(Of String)
            Return Messages.Where(Function(m) m.Key = level).Select(Function(m) m.Value).ToList
        End Function

        ''' <summary>Collects the inputs and solves; an exception becomes an error message.</summary>
        Public Sub ComputeData()
            Messages.Clear()
            For Each p As GH_Param In Params.Input
                p.CollectData()
            Next
            For Each p As GH_Param In Params.Output
                p.VolatileData = New DataTree(Of Object)
            Next
            ' SolveInstance runs even when a non-optional input is empty; Grasshopper would skip
            ' solving and warn that the input failed to collect data.
            Try
                SolveInstance(New GH_DataAccess(Me))
            Catch ex As Exception
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Solution exception: " & ex.Message)
            End Try
        End Sub

        Public MustInherit Class GH_ParamManager
            Private ReadOnly Target As List(Of GH_Param)

            Protected Sub New(target As List(Of GH_Param))
                Me.Target = target
            End Sub

            Default Public ReadOnly Property Item(index As Integer) As GH_Param
                Get
                    Return Target(index)
                End Get
            End Property

            Public Function Param(index As Integer) As GH_Param
                Return Target(index)
            End Function

            ''' <summary>A default value, when given, is the parameter's data until the host sets other data.</summary>
            Private Function Add(typeName As String, name As String, nickname As String, description As String, access As GH_ParamAccess, value As Object) As Integer
                Dim p As New GH_Param With {.TypeName = typeName, .Name = name, .NickName = nickname, .Description = description, .Access = access}
                If value IsNot Nothing Then p.PersistentData.Add(value, New GH_Path(0))
                Target.Add(p)
                Return Target.Count - 1
            End Function

            Public Function AddIntegerParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, Optional value As Object = Nothing) As Integer
                Return Add("Integer", name, nickname, description, access, value)
            End Function

            Public Function AddNumberParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, Optional value As Object = Nothing) As Integer
                Return Add("Number", name, nickname, description, access, value)
            End Function

            Public Function AddBooleanParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, Optional value As Object = Nothing) As Integer
                Return Add("Boolean", name, nickname, description, access, value)
            End Function

            Public Function AddTextParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, Optional value As Object = Nothing) As Integer
                Return Add("Text", name, nickname, description, access, value)
            End Function

            Public Function AddColourParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, Optional value As Object = Nothing) As Integer
                Return Add("Colour", name, nickname, description, access, value)
            End Function

            Public Function AddPointParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, Optional value As Object = Nothing) As Integer
                Return Add("Point", name, nickname, description, access, value)
            End Function

            Public Function AddLineParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, Optional value As Object = Nothing) As Integer
                Return Add("Line", name, nickname, description, access, value)
            End Function

            Public Function AddPlaneParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, Optional value As Object = Nothing) As Integer
                Return Add("Plane", name, nickname, description, access, value)
            End Function

            Public Function AddCurveParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, Optional value As Object = Nothing) As Integer
                Return Add("Curve", name, nickname, description, access, value)
            End Function

            Public Function AddGenericParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, Optional value As Object = Nothing) As Integer
                Return Add("Generic", name, nickname, description, access, value)
            End Function
        End Class

        Public Class GH_InputParamManager
            Inherits GH_ParamManager
            Friend Sub New(target As List(Of GH_Param))
                MyBase.New(target)
            End Sub
        End Class

        Public Class GH_OutputParamManager
            Inherits GH_ParamManager
            Friend Sub New(target As List(Of GH_Param))
                MyBase.New(target)
            End Sub
        End Class
    End Class

End Namespace
