' Draws a justified graph preview in Rhino viewports, placing each node on a horizontal level by
' its depth from a chosen viewpoint node. SolveInstance turns the graph and depth trees into lists
' of lists. It calls OfDepth, which delegates to WhichOfDepth, to group the nodes by depth. It
' then lays out one dashed line per level, spaces the nodes evenly along it, and has JAtt build
' the labels and disks and GraphVis build the edge lines. The results go into private fields that
' persist between solutions and are read by DrawViewportMeshes and DrawViewportWires; the
' component registers no outputs.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Rhino.Display
Imports Grasshopper.Kernel.Types
Imports System.Windows.Forms
Imports Grasshopper
Imports System.Linq
Imports Grasshopper.Kernel.Data
Imports System.Drawing


Public Class JustifiedGraph

    Inherits GH_Component

    Public Sub New()
        MyBase.New("JustifiedGraphDrawing", "JustifiedGraph", _
                   "Draws a justifiedgraph drawing, in which vertices are put in their depth levels, according to the point of view that is identified by its index at the first input", _
                   "SpaceSyntax", "GraphDrawing")
        Message = "VER 2.6\JAN-18-2015"
    End Sub

    ''' <summary>
    ''' Preview state written at the end of SolveInstance and read by the draw overrides. The
    ''' per-vertex lists texts, Vlocations, TSize, Bubbles and Mats share one order, level by level,
    ''' not node index order.
    ''' </summary>
    Private thickness As Integer
    Private edges As New List(Of Line)
    Private Dashes As New List(Of Curve)
    Private Bubbles As New List(Of Brep)
    Private Mats As New List(Of DisplayMaterial)
    Private vertices As New PointCloud
    Private texts As New List(Of String)
    Private Vlocations As New List(Of Plane)
    ''' <summary>
    ''' Parallel to dTags, one plane per depth level.
    ''' </summary>
    Private Dplocations As New List(Of Plane)
    Private TSize As New List(Of Double)
    Private dTags As New List(Of String)
    Private fontsize As Double

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{78c518dd-0d9f-45d9-9638-62fa08c3c71e}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.justified_gaph_01
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddIntegerParameter("ViewPoint Index", "VPI", "Index of your point of view", GH_ParamAccess.item, 0)
        pManager.AddPlaneParameter("Plane", "P", "A plane for placing the disk-graph drawing", GH_ParamAccess.item, Plane.WorldXY)
        pManager.AddNumberParameter("Size", "S", "A size value specifing the distance between depth levels in the diagram and the relative sizes of texts, etc.", GH_ParamAccess.item, 10)
        pManager.AddIntegerParameter("Thickness", "Th", "Thickness of graph links in the diagram", GH_ParamAccess.item, 1)
        ' Branch order defines node indices: the k-th branch lists the neighbours of node k.
        pManager.AddIntegerParameter("Graph", "G", "A graph describing which node is connected to which other nodes", GH_ParamAccess.tree)
        pManager.AddGenericParameter("Attributes", "Att", " A list of lists containing name, area and color attributes of the disks", GH_ParamAccess.list)
        ' Branch k holds the depth of every node as seen from node k; only the viewpoint's branch
        ' is read.
        pManager.AddIntegerParameter("Depth Table", "DT", "A datatree containing depth values, in branches corresponding to every node as a point of view", GH_ParamAccess.tree)

        ' Attributes are optional; with fewer than three items JAtt falls back to index labels, a
        ' fixed area and one colour.
        pManager.Param(5).Optional = True

    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)

    End Sub

    Protected Overrides Sub SolveInstance(DA As Grasshopper.Kernel.IGH_DataAccess)

        Dim GraphTree As GH_Structure(Of GH_Integer) = Nothing
        ' Returning here leaves the previous preview fields in place.
        If (Not DA.GetDataTree(4, GraphTree)) Then Return
        Dim Att As New List(Of Grasshopper.Kernel.Types.GH_ObjectWrapper)
        DA.GetDataList(5, Att)

        Dim ID As Integer = 0
        DA.GetData(0, ID)
        Dim P As Plane
        DA.GetData(1, P)
        Dim T As Integer
        DA.GetData(3, T)

        Dim G As New List(Of List(Of Integer))
        For Each path As GH_Path In GraphTree.Paths
            Dim i As New List(Of Integer)
            For Each l As GH_Integer In GraphTree.Branch(path)
                i.Add(l.Value)
            Next
            G.Add(i)
        Next
        If (Not P.IsValid) Then P = Plane.WorldXY

        Dim D As GH_Structure(Of GH_Integer) = Nothing
        If (Not DA.GetDataTree(6, D)) Then Return
        Dim DMap As New List(Of List(Of Integer))
        For Each path As GH_Path In D.Paths
            Dim i As New List(Of Integer)
            For Each l As GH_Integer In D.Branch(path)
                i.Add(l.Value)
            Next
            DMap.Add(i)
        Next

        Dim DSize As Double = 10
        DA.GetData(2, DSize)

        Dim DList As List(Of Integer) = Nothing
        Dim WDp As List(Of List(Of Integer)) = Nothing
        ' OfDepth leaves both outputs Nothing when its guards fail, which is what the check below
        ' detects.
        OfDepth(G, DMap, ID, DList, WDp)
        If DList Is Nothing Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "The viewpoint index must be a node of the graph, and the depth table must have one branch per node.")
            Return
        End If
        Dim DTexts As New List(Of String)
        For Each l As Integer In DList
            DTexts.Add("Depth" & ": " & l)
        Next

        ' Indexed by depth value, so this relies on the distinct depths being exactly 0 to
        ' Count-1.
        Dim RecLs(DList.Count - 1) As Curve

        ' Two lines of length 2*DSize on either side of the origin are joined into a level
        ' template 4*DSize long; with DSize 10 it spans -20 to +20 along the plane X axis.
        Dim ldl As New Line(P.Origin, P.XAxis, 2 * DSize)
        Dim CVd As Curve = ldl.ToNurbsCurve
        ldl = New Line(P.Origin, (-P.XAxis), 2 * DSize)
        Dim CVg As Curve = ldl.ToNurbsCurve
        Dim NCs(1) As Curve
        NCs(0) = CVd
        NCs(1) = CVg

        Dim Levels As Curve = Curve.JoinCurves(NCs)(0)

        Dim V As New List(Of Plane)
        For Each dpt As Integer In DList
            ' Level dpt is shifted dpt*DSize along the plane Y axis, so with DSize 10, depth 3
            ' sits 30 units from depth 0.
            Dim mv As Transform = Transform.Translation(dpt * DSize * P.YAxis)
            Dim z As Curve = Levels.Duplicate
            z.Transform(mv)
            RecLs(dpt) = z
            Dim v1 As Plane = Plane.WorldXY
            ' The depth tag plane is world-aligned rather than aligned to P, and sits at parameter
            ' 1 of the level curve.
            v1.Origin = z.PointAt(1)
            V.Add(v1)
        Next

        Dim DashTree As New DataTree(Of Curve)
        For n As Integer = 0 To DList.Count - 1
            DashTree.EnsurePath(n)
            ' Dividing the 4*DSize level by DSize/20 gives 80 pieces for any DSize (DSize 10: 0.5
            ' each). Keeping the even pieces 0 to 78 gives 40 dashes per level.
            Dim Ds() As Curve = RecLs(n).Split(RecLs(n).DivideByLength(DSize / 20, True))
            For k As Integer = 0 To 79 Step 2
                DashTree.Branch(n).Add(Ds(k))
            Next
        Next

        Dim Vrtx As New List(Of Point3d)
        Dim Ls As New List(Of List(Of Plane))
        For n As Integer = 0 To DList.Count - 1
            Ls.Add(New List(Of Plane))
            ' With ends included, DivideByCount returns count+1 parameters, so splitting gives one
            ' piece per node at this depth. Each node sits at the middle of its piece; two nodes
            ' on a 40-long level land 10 units either side of the centre.
            Dim PtsND As Double() = RecLs(n).DivideByCount(WDp(n).Count, True)
            Dim Ds() As Curve = RecLs(n).Split(PtsND)
            For k As Integer = 0 To Ds.Length - 1
                Dim D1 As Curve = Ds(k)
                ' Reparametrising to 0..1 makes PointAt(0.5) the parameter midpoint of the piece.
                D1.Domain = New Interval(0, 1)
                Vrtx.Add(D1.PointAt(0.5))
                Dim v1 As Plane = Plane.WorldXY
                v1.Origin = D1.PointAt(0.5)
                Ls(n).Add(v1)
            Next
        Next

        Dim Vc As New List(Of Point3d)
        Dim pReg As New List(Of Integer)
        For Each L1 As List(Of Integer) In WDp
            pReg.AddRange(L1)
        Next
        Dim WP As Point3d() = Vrtx.ToArray
        ' pReg lists node indices in the same level-by-level order as Vrtx, and each index of the
        ' viewpoint's branch appears once. Sorting it as keys therefore reorders the points so
        ' that WP(k) is node k's position, which GraphVis needs.
        Array.Sort(pReg.ToArray, WP)
        Vc.AddRange(WP)

        Dim Vlocs As New List(Of Plane)
        ' Vlocs stays in level order to match the labels and disks that JAtt returns.
        For Each l1 As List(Of Plane) In Ls
            Vlocs.AddRange(l1)
        Next

        Dim Labels As New List(Of String)
        Dim Bubs As New List(Of Brep)
        Dim Mts As New List(Of DisplayMaterial)
        Dim ActualAreas As New List(Of Double)
        JAtt(G, DSize, Att, WDp, Ls, Labels, Bubs, Mts, ActualAreas)

        Dim TSizes As New List(Of Double)
        For n As Integer = 0 To G.Count - 1
            ' Text height is half the disk radius sqrt(area/pi). With the fallback area pi*10/9
            ' for DSize 10, the radius is about 1.05 and the text about 0.53.
            TSizes.Add((0.25 * ActualAreas(n) / Math.PI) ^ (0.5))
        Next

        edges.Clear()
        Dashes.Clear()
        ' For an Integer this sets 0.
        thickness = Nothing
        Bubbles.Clear()
        Mats.Clear()
        Vlocations.Clear()
        TSize.Clear()
        texts.Clear()


        ' Vc is in node order, as GraphVis indexes points by node number.
        edges.AddRange(GraphVis(G, Vc))
        thickness = T
        Dashes.AddRange(DashTree.AllData)
        dTags.Clear()
        dTags.AddRange(DTexts)
        Dplocations.Clear()
        Dplocations.AddRange(V)
        Bubbles.AddRange(Bubs)
        Mats.AddRange(Mts)
        Vlocations.AddRange(Vlocs)
        texts.AddRange(Labels)
        TSize.AddRange(TSizes)
        ' Depth tags use a tenth of the level spacing.
        fontsize = DSize / 10


    End Sub

    ''' <summary>
    ''' Adds one line from node i to each neighbour in its branch, so an edge listed under both
    ''' endpoints yields two coincident lines. Needs one point per node, indexed by node.
    ''' </summary>
    Public Function GraphVis(ByVal G As List(Of List(Of Integer)), ByVal GV As List(Of Point3d)) As List(Of Line)

        If G Is Nothing Or G.Count = 0 Or GV Is Nothing Or (Not G.Count = GV.Count) Then Return Nothing

        Dim RC As New List(Of Line)

        For i As Integer = 0 To GV.Count - 1
            For j As Integer = 0 To G(i).Count - 1

                RC.Add(New Line(GV(i), GV(G(i)(j))))

            Next
        Next

        Return RC

    End Function

    ''' <summary>
    ''' Builds areas, labels, disks and materials in the level order of WD and L: entry j of level i
    ''' describes node WD(i)(j) on plane L(i)(j). When given, Att must hold a string list, a double
    ''' list and a colour list, each indexed by node number.
    ''' </summary>
    Public Sub JAtt(ByVal G As List(Of List(Of Integer)), ByVal DSize As Double, ByVal Att As List(Of GH_ObjectWrapper), ByVal WD As List(Of List(Of Integer)), ByVal L As List(Of List(Of Plane)), ByRef A As List(Of String), ByRef B As List(Of Brep), ByRef C As List(Of DisplayMaterial), ByRef LAreas As List(Of Double))

        ' On mismatch it returns without assigning, so the caller keeps its empty lists.
        If Not L.Count = WD.Count Then Return

        Dim Tex As New List(Of String)
        Dim Ar As New List(Of Double)
        Dim Cols As New List(Of System.Drawing.Color)

        If (Att Is Nothing Or Att.Count <= 2) Then
            Dim T1 As New List(Of String)
            Dim Ar1 As New List(Of Double)
            Dim C1 As New List(Of System.Drawing.Color)

            For i As Integer = 0 To G.Count - 1
                T1.Add(i.ToString)
                ' The fallback area pi*DSize/9 gives a disk radius of sqrt(DSize/9).
                Ar1.Add((System.Math.PI * DSize / 9))
                C1.Add(System.Drawing.Color.DarkSalmon)
            Next
            Tex = T1
            Ar = Ar1
            Cols = C1

        Else

            Tex = DirectCast(Att(0).Value, List(Of String))
            Ar = DirectCast(Att(1).Value, List(Of Double))
            Cols = DirectCast(Att(2).Value, List(Of System.Drawing.Color))

        End If


        Dim LAs As New List(Of Double)
        Dim txts As New List(Of String)
        Dim Bubs As New List(Of Brep)
        Dim Mats As New List(Of DisplayMaterial)


        For i As Integer = 0 To WD.Count - 1
            For j As Integer = 0 To WD(i).Count - 1
                LAs.Add(Ar(WD(i)(j)))
                txts.Add(Tex(WD(i)(j)))
                ' A radius of sqrt(area/pi) makes the disk's area equal the attribute area.
                Dim bub As New Circle(L(i)(j), Math.Sqrt(Ar(WD(i)(j)) / Math.PI))
                Dim crb As NurbsCurve = bub.ToNurbsCurve

                ' Extruding the circle to its own centre gives a flat cone, i.e. a filled disk in
                ' the plane; Flip reverses its orientation.
                Dim bSrf As Brep = Brep.CreateFromSurface(Surface.CreateExtrusionToPoint(crb, L(i)(j).Origin))
                bSrf.Flip()
                Bubs.Add(bSrf)
                Mats.Add(New DisplayMaterial(Cols(WD(i)(j))))
            Next
        Next
        LAreas = LAs
        A = txts
        B = Bubs
        C = Mats

    End Sub


    ''' <summary>
    ''' Checks the viewpoint index against the node count and requires one depth branch per node
    ''' before delegating; on failure the ByRef outputs are left untouched.
    ''' </summary>
    Public Sub OfDepth(ByVal G As List(Of List(Of Integer)), ByVal D As List(Of List(Of Integer)), ByVal id As Integer, ByRef DpL As List(Of Integer), ByRef WDp As List(Of List(Of Integer)))

        If (G Is Nothing Or D Is Nothing Or id >= G.Count Or (Not G.Count = D.Count)) Then Return

        Dim DL As New List(Of Integer)
        Dim WDps As New List(Of List(Of Integer))
        WhichOfDepth(D, id, DL, WDps)
        DpL = DL
        WDp = WDps

    End Sub

    ''' <summary>
    ''' Returns the sorted distinct depths in the viewpoint's branch and, for each depth, the node
    ''' indices at it. Depth values double as positions in wDPs, so sorting first creates list k
    ''' before depth k is filled. Example: branch {0,1,1,2} gives levels {0,1,2} and groups
    ''' {{0},{1,2},{3}}.
    ''' </summary>
    Public Sub WhichOfDepth(ByVal DepthMap As List(Of List(Of Integer)), ByVal index As Integer, ByRef DepthLevels As List(Of Integer), ByRef WhichOf As List(Of List(Of Integer)))

        If (DepthMap Is Nothing Or index > DepthMap.Count) Then Return

        Dim IndexMap As List(Of Integer) = DepthMap(index)
        Dim DepL As New List(Of Integer)
        Dim wDPs As New List(Of List(Of Integer))
        For Each Depth As Integer In IndexMap
            If (Not DepL.Contains(Depth)) Then DepL.Add(Depth)
        Next
        DepL.Sort()
        DepthLevels = DepL

        For Each Dp As Integer In DepL
            wDPs.Add(New List(Of Integer))
            For i As Integer = 0 To IndexMap.Count - 1
                If (IndexMap(i) = Dp) Then
                    wDPs(Dp).Add(i)
                End If
            Next
        Next
        WhichOf = wDPs

    End Sub

    ''' <summary>
    ''' Depth tags are drawn in black; node labels are drawn in white with their disks, one per
    ''' entry of Vlocations, using the matching entries of texts, TSize, Bubbles and Mats.
    ''' </summary>
    Public Overrides Sub DrawViewportMeshes(args As IGH_PreviewArgs)
        For i As Integer = 0 To dTags.Count - 1
            args.Display.Draw3dText(dTags(i), Color.Black, Dplocations(i), fontsize, "Arial")
        Next
        For n As Integer = 0 To Vlocations.Count - 1
            args.Display.Draw3dText(texts(n), Color.White, Vlocations(n), TSize(n), "Arial")
            args.Display.DrawBrepShaded(Bubbles(n), Mats(n))
        Next
    End Sub

    Public Overrides Sub DrawViewportWires(args As IGH_PreviewArgs)

        ' Edges use the Th input as line thickness; dashes are drawn one curve at a time.
        args.Display.DrawLines(edges, Color.Black, thickness)

        For i As Integer = 0 To Dashes.Count - 1
            args.Display.DrawCurve(Dashes(i), Color.Black)
        Next

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.secondary
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription() As String
        Get
            Return "This component embeds a graph on a plane, considering a bunch of vertices as representatives of graph nodes. " & _
                   "Note that a graph can be drawn anywhere given a set of vertices corresponding to the graph definition. " & _
                   "A graph itself is not a geometric entity per se; so this drawing is not the same as the graph itself."
        End Get
    End Property

    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As System.Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)
    End Sub

End Class
