' Treats the input tree as an adjacency list and, for every node in turn, runs a breadth-first
' search from it. From each search it derives depth tables, total and mean depth, relative
' asymmetry, that value divided by a size-dependent factor, and integration as its reciprocal.
' SolveInstance drives the work: BFS_All_V returns each search's visit order, depth levels and
' per-node depths through ByRef arguments. IntegrationReports then turns the integration values
' into rounded text tags and gradient colours by way of Remap and ColorGradientRB.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Public Class Integration
    Inherits GH_Component


#Region "Inherited Constructor"
    Public Sub New()
        MyBase.New("Integration Analysis", "Integration", "Performs integration analysis as described in 'The Social Logic of Space'. Intuitively, the higher the integration value, the more likely for a space to be communal and the lower the integration value, the more pivate that space.", "SpaceSyntax", "SpaceSyntaxMeasures")
        Message = "VER 2.6\JAN-18-2015"
    End Sub
#End Region

#Region "Component Guids, Exposure and Icon"
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            ' Fixed identity of the component in saved definitions; changing it stops existing
            ' files from finding it.
            Return New Guid("{a8d56205-e7be-47d1-b16c-5fb3bb049a3f}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.itg_01
        End Get
    End Property

#End Region

#Region "I/O"
    Protected Overrides Sub RegisterInputParams(pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        pManager.AddIntegerParameter("Graph", "G", "A graph on which you want to perform this analysis", GH_ParamAccess.tree)
        pManager.AddGenericParameter("Attributes", "Att", "(Optional)Put labels, areas and colors as an attribute LOL, if you want to get a legned for your analysis.", GH_ParamAccess.list)
        ' When no attributes are supplied, node indices are used as tags instead.
        pManager.Param(1).Optional = True
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddIntegerParameter("DepthTable", "DT", "A table (tree) of depth values corresponding to differnt points of views as branch-path indices", GH_ParamAccess.tree)
        pManager.AddIntegerParameter("DepthMap", "DM", "A table (tree), with the {Node,DepthLevel} structure, describing which nodes are at which depths from which nodes as points of views", GH_ParamAccess.tree)
        pManager.AddNumberParameter("RelativeASymetry", "RA", "A list of values of relative asymetry as defined in 'The Social Logic of Space' for a configuration", GH_ParamAccess.list)
        pManager.AddNumberParameter("Integration", "Itg", "integration values as described in 'The Social Logic of Space'. Intuitively, the higher the integration value, the more likely for a space to be communal and the lower the integration value, the more pivate that space.", GH_ParamAccess.list)
        pManager.AddColourParameter("IntegrationRelativeColors", "ICol", "A list of relative colors linearly mapped from blue (little) to red (high) integration", GH_ParamAccess.list)
        pManager.AddTextParameter("IntegrationTags", "ITag", "A list of tags (space names/indices) for making a legend using the legend component (a native GH component)", GH_ParamAccess.list)
    End Sub
#End Region

#Region "Solution Instance"
    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The IGH_DataAccess interface can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        '[START][I/0 VARIABLES]
        'INPUTS
        Dim G As GH_Structure(Of GH_Integer) = Nothing
        Dim Att As New List(Of GH_ObjectWrapper)
        Dim Tags As New List(Of String)
        'OUTPUTS

        '[END][I/0 VARIABLES]
        '[START][I/0 ASSIGNMENT]
        If DA.GetDataTree(0, G) Then

            'CONVERTING INPUT TO A READABLE FORMAT FOR DATASTRUCTURES
            Dim GGraph As New List(Of List(Of Integer))
            ' Each branch becomes one node, numbered by its position in G.Paths rather than by its
            ' path value, so the integers inside branches must refer to that position.
            For Each path As GH_Path In G.Paths
                Dim InnerList As New List(Of Integer)
                For Each item As GH_Integer In G.Branch(path)
                    InnerList.Add(item.Value)
                Next
                GGraph.Add(InnerList)
            Next

            'FETCHING IMPORTANT INFO ABOUT THE GRAPH 
            Dim SpacesCount As Integer = GGraph.Count
            ' Factor that depends only on the node count. For n = 5: log2(7/3) = 1.222, so 2 * (5
            ' * 0.222 + 1) / (4 * 3) = 0.352. With one or two nodes the denominator is zero, and
            ' the Double division gives an infinity or NaN rather than an exception.
            Dim Dk As Double = (2 * (SpacesCount * (Math.Log((SpacesCount + 2) / 3, 2) - 1) + 1)) / ((SpacesCount - 1) * (SpacesCount - 2))

            '[START][Making a tree of depth values] as a branch path (branch#,depth) 
            Dim DepthValues As New DataTree(Of Integer)
            Dim DepthRecord As New DataTree(Of Integer)
            Dim DepthLevelsBFS As New DataTree(Of Integer)
            Dim TotalDepths As New List(Of Integer)
            Dim MD As New List(Of Double)
            Dim RA As New List(Of Double)
            Dim RRA As New List(Of Double)
            Dim ITGLV As New List(Of Double)


            ' Every node is used once as the root, so every list below gets exactly one entry per
            ' node, in node order, and index root reads back the value just added.
            For root As Integer = 0 To GGraph.Count - 1
                DepthValues.EnsurePath(root)
                DepthLevelsBFS.EnsurePath(root)

                Dim Ord As List(Of Integer) = Nothing
                Dim Levels As DataTree(Of Integer) = Nothing
                Dim Depths As List(Of Integer) = Nothing
                ' Ord receives the visit order, Levels the nodes grouped by depth, and Depths the
                ' depth of each node from this root.
                BFS_All_V(GGraph, root, Ord, Levels, Depths)
                DepthLevelsBFS.Branch(root).AddRange(Ord)
                DepthValues.Branch(root).AddRange(Depths)
                ' Nodes the search never reaches keep depth 0, so they add nothing to the total.
                TotalDepths.Add(Depths.Sum)
                ' Mean depth over the other n - 1 nodes; with n = 5 and a total depth of 7 it is
                ' 1.75.
                MD.Add(TotalDepths(root) / (SpacesCount - 1))
                ' Relative asymmetry 2(MD-1)/(n-2): 2*0.75/3 = 0.5.
                RA.Add(2 * (MD(root) - 1) / (SpacesCount - 2))
                ' Continuing the example: 0.5 / 0.352 gives 1.42.
                RRA.Add(RA(root) / Dk)
                ' Gives 1 / 1.42 = 0.704 in the example. A root joined directly to every other
                ' node has MD = 1 and RA = 0, so its integration is positive infinity, which
                ' IntegrationReports checks for.
                ITGLV.Add(1 / RRA(root))

                ' Levels has one branch per depth, copied to path {root, depth} so that each
                ' root's levels stay separate.
                For depth As Integer = 0 To Levels.BranchCount - 1
                    DepthRecord.EnsurePath(root, depth)
                    DepthRecord.Branch(root, depth).AddRange(Levels.Branch(depth))
                Next
            Next
            ' The numeric outputs are set before the tag handling, so they are produced even when
            ' no colours or tags are.
            DA.SetDataTree(0, DepthValues)
            DA.SetDataTree(1, DepthRecord)
            DA.SetDataList(2, RA)
            DA.SetDataList(3, ITGLV)

            '[START] [TAG AND COLOR DECISION] 
            If DA.GetDataList(1, Att) Then
                ' Only the first attribute item is used; its wrapped value is taken as the whole
                ' tag list.
                Tags = Att(0).Value
            Else
                For i As Integer = 0 To GGraph.Count - 1
                    ' The index is converted to text, so the default tags read "0", "1", "2" and
                    ' so on.
                    Tags.Add(i)
                Next
                '[END] [TAG AND COLOR DECISION] 

            End If

            '[START] [REPORTING AND OUTPUT]
            Dim ItgCol As New List(Of Color)
            Dim ItgTag As New List(Of String)
            ' ItgCol and ItgTag stay empty if IntegrationReports skips its work.
            IntegrationReports(ITGLV, Tags, ItgCol, ItgTag)

            DA.SetDataList(4, ItgCol)
            DA.SetDataList(5, ItgTag)

            '[END] [REPORTING AND OUTPUT]

        End If
        '[END][I/0 ASSIGNMENT]

    End Sub
#End Region

#Region "Additional Methods"
    ''' <summary>
    ''' Breadth-first search from StartPointIndex over an adjacency list, giving hop counts to the
    ''' other nodes. Whether a node has been visited is checked with a linear search of the visit
    ''' order. The ByRef outputs are assigned only when StartPointIndex is below Graph.Count;
    ''' otherwise the caller's variables keep what they held.
    ''' </summary>
    Public Sub BFS_All_V(Graph As List(Of List(Of Integer)), _
                         StartPointIndex As Integer, _
                         ByRef TraversalOrder As List(Of Integer), _
                         ByRef TraversalGraph As Grasshopper.DataTree(Of Integer), _
                         ByRef TraversalDepth As List(Of Integer))

        If Graph Is Nothing = False And StartPointIndex < Graph.Count Then

            Dim traversal_order As New List(Of Integer)
            Dim traversal_graph As New DataTree(Of Integer)
            traversal_graph.EnsurePath(0)
            traversal_graph.Branch(0).Add(StartPointIndex)
            ' Every depth starts at 0, which is also what unreached nodes keep.
            Dim traversal_depth() As Integer = New Integer(0 To Graph.Count - 1) {}

            Dim nodes_queue As New Queue
            Dim node As Integer = StartPointIndex 'sets as the the current node as the start
            traversal_depth(node) = 0
            traversal_order.Add(node)
            nodes_queue.Enqueue(node) 'adds the current node to the queue as the loop starts

            While nodes_queue.Count > 0
                node = CInt(nodes_queue.Dequeue())
                For Each node_option As Integer In Graph(node)
                    ' Nodes leave the queue in nondecreasing depth order, so the first visit fixes
                    ' the shortest hop count and later visits are ignored.
                    If Not (traversal_order.Contains(node_option)) Then
                        traversal_graph.EnsurePath(traversal_depth(node) + 1)
                        traversal_graph.Add(node_option, _
                                            New Grasshopper.Kernel.Data.GH_Path(traversal_depth(node) + 1))
                        traversal_order.Add(node_option)
                        traversal_depth(node_option) = traversal_depth(node) + 1
                        nodes_queue.Enqueue(node_option)
                    End If

                Next
            End While

            TraversalOrder = traversal_order
            TraversalGraph = traversal_graph
            TraversalDepth = traversal_depth.ToList
        End If

    End Sub
    ''' <summary>
    ''' Builds a "tag: value" label and a colour for each integration value. Tags is read at every
    ''' index of Integration, so it must be at least as long. If any value is positive infinity, or
    ''' Tags is Nothing, nothing is assigned.
    ''' </summary>
    Public Sub IntegrationReports(Integration As List(Of Double), _
              Tags As List(Of String), _
              ByRef ITGCol As List(Of Color), _
              ByRef ITGTag As List(Of String))

        If Integration.ToArray.Max = Double.PositiveInfinity Or Tags Is Nothing Then

        Else
            Dim bitTags As New List(Of String)
            Dim ScaledNumbers As New List(Of Double)
            For k As Integer = 0 To Integration.Count - 1
                ' Rounds to three decimals; for example, 0.70396 becomes 0.704.
                ScaledNumbers.Add(0.001 * Math.Round(1000 * Integration(k)))
                bitTags.Add(String.Format("{0}: {1}", Tags(k), ScaledNumbers(k)))
            Next
            ITGTag = bitTags


            Dim ItgColors As New List(Of Color)
            ' The interval runs from 1 to 0, so its length is -1: the highest integration maps to
            ' 0 and the lowest to 1 before the gradient lookup.
            ItgColors.AddRange(ColorGradientRB(Remap(Integration, New Interval(1, 0))))
            ITGCol = ItgColors
        End If
    End Sub

    ''' <summary>
    ''' Maps values linearly from their own minimum–maximum range onto TD. It returns Nothing for an
    ''' empty list, or when the last element of x as given is positive infinity.
    ''' </summary>
    Public Function Remap(x As List(Of Double), TD As Interval) As List(Of Double)
        If x Is Nothing Or x.Count = 0 Then
            Return Nothing
        Else

            Dim y As New List(Of Double)
            Dim sorted As New List(Of Double)
            sorted.AddRange(x)
            sorted.Sort()

            If x(x.Count - 1) = Double.PositiveInfinity Then
                Return Nothing
            Else
                Dim SD As New Interval(sorted(0), sorted(sorted.Count - 1))

                ' When all values are equal, the range has zero length, so every value goes to the
                ' middle of TD, such as 0.5 for the interval 1 to 0.
                If SD.Length = 0 Then
                    For Each it As Double In x

                        y.Add((((TD.Length) / 2) + TD.T0))

                    Next
                Else
                    For Each it As Double In x

                        ' Example: with a range of 0.5 to 0.9, a TD running from 1 to 0 and a
                        ' value of 0.7, the result is (0.2 / 0.4) * (-1) + 1 = 0.5.
                        y.Add((it - SD.T0) / SD.Length * TD.Length + TD.T0)

                    Next
                End If

                Return y
            End If

        End If
    End Function

    ''' <summary>
    ''' Samples Grasshopper's Heat gradient at each parameter, one colour per value in the same
    ''' order; a Nothing input is returned as Nothing.
    ''' </summary>
    Public Function ColorGradientRB(x As List(Of Double)) As List(Of System.Drawing.Color)
        If x Is Nothing Then
            Return Nothing
        Else
            Dim LinearGradientComponent As Grasshopper.GUI.Gradient.GH_Gradient = Grasshopper.GUI.Gradient.GH_Gradient.Heat
            Dim OutputCols As New List(Of Color)
            For j As Integer = 0 To x.Count - 1
                OutputCols.Add(LinearGradientComponent.ColourAt(x(j)))
            Next
            Return OutputCols
        End If

    End Function
#End Region

#Region "Component Metadata"
    ''' <summary>
    ''' Help text shown for the component, noting that the attributes input may be left empty.
    ''' </summary>
    Protected Overrides ReadOnly Property HelpDescription As String
        Get
            Return "This component can work without any attributes. Performs integration analysis as described in 'The Social Logic of Space'. Intuitively, the higher the integration value, the more likely for a space to be communal and the lower the integration value, the more pivate that space."
        End Get
    End Property
#End Region

#Region "Menu Items"
    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As System.Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)

    End Sub
#End Region


End Class
