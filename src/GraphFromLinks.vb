' Turns a set of points and the lines between them into an adjacency graph. Each point's
' neighbours are listed in order of link length. The component also emits the points and an
' attribute list of labels, scaled areas and colours, in that fixed order, which PieChart reads by
' position. SolveInstance fills the texts, locations and Fontsize fields, and DrawViewportMeshes
' later reads them to show each point's label in the viewport. The graph and attribute outputs are
' only set when the link input delivers more than one line.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports Grasshopper
Imports Grasshopper.GUI.Gradient
Imports Grasshopper.Kernel
Imports Rhino
Imports Rhino.Collections
Imports Rhino.Geometry
Imports Grasshopper.Kernel.Data
Imports SpaceSyntaxDesign_GH.Plotting
Imports Grasshopper.Kernel.Types

Public Class GraphFromLinks
    Inherits GH_Component

#Region "Public methods"
    ' constructor
    Public Sub New()
        MyBase.New("GraphFromNodes&Links", "NodeLinkGraph", _
                   "Finds the graph representation of a set of nodes (points) and links (lines) betwwen them, describing which node is connected to which other nodes", _
                   "SpaceSyntax", "GRep")
        Message = "VER 2.6\JAN-18-2015"

    End Sub
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{a78844b0-b485-4417-a2ea-596e8a914fdb}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.ndl_01
        End Get
    End Property
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddPointParameter("Points", "P", "Points representing convex spaces", GH_ParamAccess.list)
        pManager.AddLineParameter("Links", "L", "Links between points representing spatial connections", GH_ParamAccess.list)
        pManager.AddTextParameter("Labels", "T", "Names of spaces, if left empty, indices will be considered as names", GH_ParamAccess.list)
        pManager.AddNumberParameter("Areas", "A", "Areas of spaces, if left empty, an average area relative to the size of connectivity diagram will be assumed", GH_ParamAccess.list)
        pManager.AddNumberParameter("TotalArea", "S", "Total area of the whole configuration, area values will be normalized to satisfy this amount exactly", GH_ParamAccess.item)
        pManager(1).Optional = True
        pManager(2).Optional = True
        pManager(3).Optional = True
        pManager(4).Optional = True
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddIntegerParameter("Graph", "G", "Graph representation of the connectivity diagram, describing which node is connected to which other node", GH_ParamAccess.tree)
        pManager.AddPointParameter("GraphVertices", "GV", "Vertices of the graph, in the order of their appearance in the graph representation", GH_ParamAccess.list)
        pManager.AddGenericParameter("Attributes", "Att", "Attributes of the graph including spaces' names, areas and a set of rainbow colors to make them distinguishable", GH_ParamAccess.list)
    End Sub
    ''' <summary>
    ''' Each solve first clears the preview text fields, so labels from an earlier solve never stay
    ''' mixed with new ones.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        texts.Clear()
        locations.Clear()
        Dim vertices As New List(Of Point3d)
        Dim links As New List(Of Line)
        Dim labels As New List(Of String)
        Dim areas As New List(Of Double)
        ' Labels and areas are only checked when points arrived; a count mismatch reports an error
        ' and leaves every output unset.
        If DA.GetDataList(0, vertices) Then
            If DA.GetDataList(2, labels) Then
                If Not labels.Count = vertices.Count Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "number of points and labels must be the same!")
                    Exit Sub
                End If
            End If
            If DA.GetDataList(3, areas) Then
                If Not areas.Count = vertices.Count Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "number of points and Areas must be the same!")
                    Exit Sub
                End If
            End If
        End If

        ' Text height is one tenth of the radius of the sphere fitted to the points; for example,
        ' radius 50 gives height 5.
        Dim boundingsphere As Sphere = Sphere.FitSphereToPoints(vertices)
        Fontsize = boundingsphere.Radius / 10
        ' Without matching labels each point is labelled by its index, so with three points the
        ' texts are "0", "1" and "2".
        If labels.Count = vertices.Count Then
            texts.Clear()
            texts.AddRange(labels)
            locations.Clear()
            locations.AddRange(vertices)
        Else
            Dim list_of_indices As New List(Of String)
            For i As Integer = 0 To vertices.Count - 1
                list_of_indices.Add(i.ToString)
            Next

            texts.Clear()
            texts.AddRange(list_of_indices)
            locations.Clear()
            locations.AddRange(vertices)

        End If
        ' A link count of zero or one skips the whole block, so none of the outputs below is
        ' written.
        If DA.GetDataList(1, links) And links.Count > 1 Then
            ' Lines that repeat an earlier one within tolerance, in either direction, are dropped
            ' before the adjacency is built.
            links = CleanLinesUD(links)

            Dim VertexList As New Point3dList
            DA.SetDataList(1, vertices)
            Dim NeighbourageLists As New List(Of List(Of Integer))
            Dim distancesList As New List(Of List(Of Double))
            ' Neighbour and distance lists are parallel and aligned with the vertex indices: entry
            ' k of distancesList(i) is the length of the link to NeighbourageLists(i)(k).
            For i As Integer = 0 To vertices.Count - 1
                NeighbourageLists.Add(New List(Of Integer))
                distancesList.Add(New List(Of Double))
            Next
            VertexList.Clear()
            VertexList.AddRange(vertices)

            Dim tolerance As Double = RhinoDoc.ActiveDoc.ModelAbsoluteTolerance
            For Each Link As Line In links
                ' A link is used only when both ends lie within tolerance of some point;
                ' ClosestIndex then snaps each end to that point's index, and other links are
                ' ignored.
                If EpsilonContains(VertexList, Link.From, tolerance) And EpsilonContains(VertexList, Link.To, tolerance) Then
                    Dim neighbour1 As Integer = VertexList.ClosestIndex(Link.From)
                    Dim neighbour2 As Integer = VertexList.ClosestIndex(Link.To)
                    ' Each link is stored in both directions, with its length added beside it.
                    ' Self-loops are skipped, and a repeated pair keeps the length of the first
                    ' link seen.
                    If Not NeighbourageLists(neighbour1).Contains(neighbour2) And neighbour1 <> neighbour2 Then
                        NeighbourageLists(neighbour1).Add(neighbour2)
                        distancesList(neighbour1).Add(Link.Length)
                    End If
                    If Not NeighbourageLists(neighbour2).Contains(neighbour1) And neighbour2 <> neighbour1 Then
                        NeighbourageLists(neighbour2).Add(neighbour1)
                        distancesList(neighbour2).Add(Link.Length)
                    End If
                End If
            Next
            Dim tree1 As New DataTree(Of Integer)

            For i As Integer = 0 To NeighbourageLists.Count - 1
                Dim sortedNeighbours As Integer() = NeighbourageLists(i).ToArray
                ' The copied distance array serves as the sort keys and reorders the neighbour
                ' array with it. For example, neighbours {3, 5} with lengths {4.0, 2.0} become {5,
                ' 3}.
                Array.Sort(distancesList(i).ToArray, sortedNeighbours, System.Collections.Comparer.Default)
                NeighbourageLists(i) = sortedNeighbours.ToList
            Next
            For i As Integer = 0 To NeighbourageLists.Count - 1
                ' Every point gets a branch {i}, even when it has no neighbours, so branch index
                ' always equals point index in the tree.
                tree1.EnsurePath(New Integer() {i})
                If NeighbourageLists(i).Count > 0 Then
                    tree1.Branch(i).AddRange(NeighbourageLists(i))
                Else
                    ' An isolated point leaves its branch empty; solving still continues and all
                    ' outputs are still written.
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "There is an isolated point in your configuration. This might cause troubles later. This component is set to deliver only connected graphs. Consider connecting that point to someother point(s).")
                End If
            Next

            DA.SetDataTree(0, tree1)
            Dim out As New List(Of Object)
            Dim boundingsphereout As Sphere = Sphere.FitSphereToPoints(vertices)
            Dim HueNumbers As New List(Of Double)
            ' Hues run from 1/(n+1) to n/(n+1), stepping evenly inside the open range 0 to 1; n =
            ' 3 gives 0.25, 0.5 and 0.75.
            For i As Integer = 1 To vertices.Count
                HueNumbers.Add(i / (vertices.Count + 1))
            Next
            If labels Is Nothing Or Not labels.Count = vertices.Count Then
                For i As Integer = 0 To vertices.Count - 1
                    labels.Add(i)
                Next
            End If

            If areas Is Nothing Or Not areas.Count = vertices.Count Then
                For i As Integer = 0 To vertices.Count - 1
                    ' Each default area is pi r squared divided by 2n, so the defaults sum to half
                    ' the disc of the fitted sphere's radius. For example, r = 10 and n = 5 gives
                    ' 10 pi each.
                    areas.Add(Math.PI * boundingsphereout.Radius ^ 2 / (2 * vertices.Count))
                Next
            End If
            Dim s As Double
            ' With no total given, s equals the sum of the areas, so the scaling below leaves them
            ' unchanged.
            If Not DA.GetData(4, s) Then
                s = Total(areas)
            End If
            ' Item order in out (labels, areas, colours) is what consumers rely on when they index
            ' the attribute list.
            out.Add(labels)
            Dim TotalAr As Double = Total(areas)
            Dim normalizedAreas(areas.Count - 1) As Double

            For i As Integer = 0 To areas.Count - 1

                ' Each area is scaled by s / TotalAr so the results sum to s; for example, areas 2
                ' and 6 with s = 16 become 4 and 12.
                normalizedAreas(i) = areas(i) / TotalAr * s

            Next
            out.Add(normalizedAreas.ToList)
            out.Add(RainbowColors(HueNumbers))
            DA.SetDataList(2, out)
        End If
    End Sub
    ''' <summary>
    ''' Tests only the nearest point, and checks each axis separately with a strict less-than, so
    ''' the accepted region is a box around that point.
    ''' </summary>
    Public Function EpsilonContains(ByVal Vertices As Point3dList, ByVal testpoint As Point3d, ByVal Tolerance As Double) As Boolean
        Dim RefPt As Point3d = Vertices(Vertices.ClosestIndex(testpoint))
        If Math.Abs(RefPt.X - testpoint.X) < Tolerance And Math.Abs(RefPt.Y - testpoint.Y) < Tolerance And Math.Abs(RefPt.Z - testpoint.Z) < Tolerance Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Keeps the first occurrence of each line and treats a reversed copy as the same line; each
    ''' new line is compared with all lines kept so far.
    ''' </summary>
    Public Function CleanLinesUD(lines As List(Of Line)) As List(Of Line)

        Dim clean As New RhinoList(Of Line)
        Dim tolerance As Double = RhinoDoc.ActiveDoc.ModelAbsoluteTolerance
        For Each ln As Line In lines
            ' Line is a structure, so flipping this copy leaves ln unchanged for the first
            ' comparison.
            Dim flipped As Line = ln
            flipped.Flip()
            If Not clean.Exists(Function(x As Line) x.EpsilonEquals(ln, tolerance)) And Not clean.Exists(Function(x As Line) x.EpsilonEquals(flipped, tolerance)) Then
                clean.Add(ln)
            End If
        Next

        Return clean.ToArray.ToList

    End Function
    Public Function Total(ByVal Numbers As List(Of Double)) As Double
        ' Nothing assigned to a Double is 0, so an empty list totals 0.
        Total = Nothing
        For Each number In Numbers
            Total += number
        Next
    End Function
    ''' <summary>
    ''' Maps each value in the range 0 to 1 onto the spectrum gradient with linear interpolation,
    ''' giving one colour per value in the same order.
    ''' </summary>
    Public Function RainbowColors(ByVal x As List(Of Double)) As List(Of Color)
        Dim Gradient As GH_Gradient = GH_Gradient.Spectrum
        Gradient.Linear = True
        Dim Colors(x.Count - 1) As System.Drawing.Color

        For i As Integer = 0 To x.Count - 1
            Colors(i) = Gradient.ColourAt(x(i))
        Next
        Return Colors.ToList


    End Function
    Public Overrides Sub DrawViewportMeshes(ByVal args As IGH_PreviewArgs)
        ' Drawing is skipped unless texts and locations line up one to one.
        If texts Is Nothing OrElse locations Is Nothing OrElse texts.Count <> locations.Count Then Exit Sub
        For i As Integer = 0 To texts.Count - 1
            ' Each label lies on a plane parallel to world XY, with its origin at its point.
            Dim plan As Plane = Plane.WorldXY
            plan.Origin = locations(i)
            args.Display.Draw3dText(texts.Item(i), System.Drawing.Color.Black, plan, Fontsize, "Arial")
        Next
    End Sub
    Public Overrides Sub DrawViewportWires(ByVal args As IGH_PreviewArgs)

    End Sub
#End Region

#Region "Protected methods"
    Protected Overrides ReadOnly Property HelpDescription() As String
        Get
            Return "This component finds out which points are connected to which other points through the lines between them. If you don't provide labels, it considers the point indices as spaces names; if you don't provide it with area values, it assumes an area value relative to the size of your drawing; and if you don't provide it with a Total Area value, it considers the sum of areas as the Total area naturally."
        End Get
    End Property
    ' override this method if you want to add your own toolbar items.
    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As System.Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)
    End Sub
#End Region

#Region "Members"

    ''' <summary>
    ''' These fields are written by SolveInstance and read by DrawViewportMeshes to draw the preview
    ''' labels.
    ''' </summary>
    Dim texts As New List(Of String)
    Dim locations As New List(Of Point3d)
    Dim Fontsize As Double
#End Region
End Class
