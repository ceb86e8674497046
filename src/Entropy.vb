' Computes an entropy value for each vertex of a graph from how the other vertices spread over
' depth levels, and publishes it with grey colours and legend tags. SolveInstance reads the graph,
' a depth table and a depth map, checks that their sizes agree, and hands them to
' PointDepthEntropy. EntropyReports then rounds the values into tags and feeds them through Remap
' and ColorGradientGrey to get colours. Outputs are values, colours and tags, in that order.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Drawing
Imports Rhino.Geometry
Imports System.Linq
Imports Grasshopper.GUI.Gradient
Public Class Entropy
    Inherits GH_Component

    Public Sub New()
        MyBase.New("Entropy Analysis", "Entropy" _
                   , "Performs Entropy analysis as described in 'Hiller, B, Hanson, J and Peponis, J, 1987, The syntactic analysis of settlements'. " _
                   & "Intuitively, the higher the entropy value, the more difficult it is to reach other spaces from that space and vice-versa" _
                   , "SpaceSyntax", "SpaceSyntaxMeasures")
        Me.Message = "VER 2.6\JAN-18-2015"
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{1e671e3c-b68c-41da-8055-2bc5aa1f4641}")
        End Get
    End Property


    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.entr_01
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        pManager.AddIntegerParameter("Graph", "G", "A graph on which you want to perform this analysis", GH_ParamAccess.tree)
        pManager.AddGenericParameter("Attributes", "Att", "(Optional)Put labels, areas and colors as an attribute LOL, if you want to get a legned for your analysis.", GH_ParamAccess.list)
        ' DT and DM both use {node, depth level} paths. DT branches are read in order as one list
        ' per vertex, while DM is looked up by exact path.
        pManager.AddIntegerParameter("DepthTable", "DT", "A table (tree), with the {Node,DepthLevel} structure, describing which nodes are at which depths from which nodes as points of views", GH_ParamAccess.tree)
        pManager.AddIntegerParameter("DepthMap", "DM", "A table (tree), with the {Node,DepthLevel} structure, describing which nodes are at which depths from which nodes as points of views", GH_ParamAccess.tree)

        pManager.Param(1).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("Entropy", "En", "Entropy values as described in 'The Social Logic of Space'. " _
                                    & "Intuitively, the higher the entropy value, the more difficult it is to reach other spaces from that space and vice-versa", GH_ParamAccess.list)
        pManager.AddColourParameter("EntropyRelativeColors", "ECol" _
                                    , "A list of relative colors linearly mapped from blue (little) to red (high) Entropy", GH_ParamAccess.list)
        pManager.AddTextParameter("EntropyTags", "ETag" _
                                   , "A list of tags (space names/indices) for making a legend using the legend component (a native GH component)", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)

        Dim GraphTree As New Grasshopper.Kernel.Data.GH_Structure(Of GH_Integer)
        Dim Attribute As New List(Of GH_ObjectWrapper)
        Dim Lbl As New List(Of String)

        Dim DepthTable As New GH_Structure(Of GH_Integer)
        Dim DepthMap As New GH_Structure(Of GH_Integer)

        ' And evaluates all three reads, and the solve continues only if the graph, depth table
        ' and depth map were all obtained.
        If ((DA.GetDataTree(0, GraphTree)) And (DA.GetDataTree(2, DepthTable)) And (DA.GetDataTree(3, DepthMap))) Then
            Dim g As New List(Of List(Of Integer))
            For Each p As GH_Path In GraphTree.Paths
                Dim Neighbours As New List(Of Integer)
                For Each item As GH_Integer In GraphTree.Branch(p)
                    Neighbours.Add(item.Value)
                Next

                g.Add(Neighbours)
            Next

            ' Dp keeps only branch order, so its branch i must belong to vertex i.
            ' PointDepthEntropy reads just the largest value in each branch, as the deepest level
            ' to visit.
            Dim Dp As New List(Of List(Of Integer))
            For Each p As GH_Path In DepthTable.Paths
                Dim Depths As New List(Of Integer)
                For Each item As GH_Integer In DepthTable.Branch(p)
                    Depths.Add(item.Value)
                Next

                Dp.Add(Depths)
            Next

            ' The depth map keeps its paths so that the branch for vertex i at depth k can be
            ' fetched later by the path {i, k}.
            Dim Mp As New Grasshopper.DataTree(Of Integer)
            For Each p As GH_Path In DepthMap.Paths
                Mp.EnsurePath(p)
                For Each item As GH_Integer In DepthMap.Branch(p)
                    Mp.Branch(p).Add(item.Value)
                Next
            Next

            ' Rejects a graph of one vertex or fewer, a depth map with at most one item, and a
            ' depth table whose branch count differs from the vertex count, since each table
            ' branch is matched to a vertex by position.
            If ((g Is Nothing) Or (Mp Is Nothing) Or (Dp Is Nothing) Or (g.Count <= 1) Or (Mp.DataCount <= 1) Or (Dp.Count <= 1) Or (Dp.Count <> g.Count)) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "The combination of the input graph, the depth table and depth-map does not make sense. Make sure you are taking the right inputs from an integration analysis component and you have not changed the data structures")
                Exit Sub
            End If

            Dim Entropy As New List(Of Double)
            Entropy = PointDepthEntropy(g, Dp, Mp)
            DA.SetDataList(0, Entropy)
            ' Without attributes, each vertex is labelled by its index as text; otherwise the
            ' first attribute item's value is used as the label list.
            If DA.GetDataList(1, Attribute) Then
                Lbl = Attribute(0).Value
            Else
                For j = 0 To g.Count - 1
                    Lbl.Add(j)
                Next

                Attribute = New List(Of GH_ObjectWrapper)
            End If
            Dim EnColor As New List(Of System.Drawing.Color)
            Dim EnTag As New List(Of String)
            EntropyReports(Entropy, Lbl, EnColor, EnTag)

            DA.SetDataList(1, EnColor)
            DA.SetDataList(2, EnTag)
        End If
    End Sub

    ''' <summary>
    ''' Shannon entropy, in bits, of how vertices spread over depth levels as seen from each vertex.
    ''' For vertex i and each level k from 1 to the largest value in Depths(i), P is the item count
    ''' of depth-map branch {i, k} over the total vertex count. The result is minus the sum of P
    ''' log2 P.
    ''' </summary>
    Function PointDepthEntropy(G As List(Of List(Of Integer)), Depths As List(Of List(Of Integer)), DepthMap As Grasshopper.DataTree(Of Integer)) As List(Of Double)
        If ((G Is Nothing) Or (Depths Is Nothing) Or (Depths.Count <> G.Count) Or (DepthMap Is Nothing)) Then Return Nothing

        Dim EntropyArray(G.Count - 1) As Double
        Dim Count As Integer
        For i = 0 To G.Count - 1
            Count = 0
            Dim probab As Double = 0
            ' Level 0 is not visited, while the denominator G.Count still includes every vertex.
            For k = 1 To Depths(i).ToArray.Max
                Count = DepthMap.Branch(New GH_Path({i, k})).Count
                ' The / operator gives a Double, so integer counts are not truncated. Example with
                ' 5 vertices: two at depth 1 and two at depth 2 give P = 0.4 twice, each adding
                ' -0.4 * log2(0.4) ≈ 0.529, for about 1.058.
                Dim P As Double = Count / (G.Count)
                probab -= P * Math.Log(P, 2)
            Next
            EntropyArray(i) = probab
        Next

        Return EntropyArray.ToList
    End Function

    ''' <summary>
    ''' Both output lists are ByRef and get replaced, so they stay as the caller's empty lists when
    ''' the largest entropy is positive infinity.
    ''' </summary>
    Sub EntropyReports(Entropy As List(Of Double), Tags As List(Of String), ByRef EnCol As List(Of System.Drawing.Color), ByRef EnTag As List(Of String))

        If Entropy.ToArray.Max = System.Double.PositiveInfinity Then Exit Sub
        Dim EnCondText As New List(Of String)
        Dim EnVal As New List(Of Double)
        For i = 0 To Entropy.Count - 1
            ' Tags show values rounded to three decimals, e.g. 1.0578 becomes Math.Round(1057.8) =
            ' 1058, times 0.001 = 1.058; Tags(i) is paired with Entropy(i).
            EnVal.Add(0.001 * Math.Round(1000 * Entropy(i)))
            EnCondText.Add(String.Format("{0}: {1}", Tags(i), EnVal(i)))
        Next
        EnTag = EnCondText

        Dim RGB As New List(Of System.Drawing.Color)
        ' Colours come from the unrounded values stretched onto 0 to 1.
        RGB.AddRange(ColorGradientGrey(Remap(Entropy, New Interval(0, 1))))
        EnCol = RGB
    End Sub

    ''' <summary>
    ''' Linear min-to-max remapping onto TD. Values 1, 1.5, 2 onto 0 to 1 give 0, 0.5, 1, and if all
    ''' values are equal, each goes to the middle of TD.
    ''' </summary>
    Public Function Remap(x As List(Of Double), TD As Interval) As List(Of Double)
        If ((x Is Nothing) Or (x.Count = 0)) Then Return Nothing
        Dim F As New List(Of Double)
        Dim Temp As New List(Of Double)
        Temp.AddRange(x)
        Temp.Sort()
        If x.Item(x.Count - 1) = System.Double.PositiveInfinity Then Return Nothing

        Dim SD As New Interval(Temp(0), Temp(Temp.Count - 1))
        If SD.Length = 0 Then
            For Each value In x
                F.Add(TD.Length / 2 + TD.T0)
            Next
        Else
            For Each value In x
                F.Add((value - SD.T0) / SD.Length * TD.Length + TD.T0)
            Next
        End If
        Return F
    End Function

    ''' <summary>
    ''' Samples Grasshopper's greyscale gradient, with straight-line interpolation, at each value in
    ''' 0 to 1; Nothing in gives Nothing out.
    ''' </summary>
    Function ColorGradientGrey(x As List(Of Double)) As List(Of Color)
        If x Is Nothing Then Return Nothing
        Dim Cg = GH_Gradient.GreyScale()
        Cg.Linear = True
        Dim C As New List(Of Color)
        For i = 0 To x.Count - 1
            C.Add(Cg.ColourAt(x(i)))
        Next

        Return C
    End Function


    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.secondary
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription() As String
        Get
            Return "This component can work without any attributes. Performs integration analysis as described in 'The Social Logic of Space'. " & _
                    "Intuitively, the higher the integration value, the more likely for a space to be communal and the lower the integration value, " & _
                    "the more pivate that space."
        End Get
    End Property

    Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)
    End Sub

End Class
