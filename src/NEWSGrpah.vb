' This plug-in is part of "SPACE SYNTAX DESIGN" project.


Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms

Imports Rhino
Imports Rhino.Commands
Imports Rhino.Collections
Imports Rhino.Display
Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports Rhino.Input

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.GUI.Gradient
Imports GH_IO
Imports GH_IO.Serialization
Imports Grasshopper.Kernel.Parameters


''' <summary>
''' Turns a plan of points and links into an adjacency graph that also holds four nominal geographic
''' sides (N, E, W, S) as extra nodes. SolveInstance pads a square around the points, and
''' SketchBoxNEWS surrounds it with four trapezoidal side strips whose centers are appended as the
''' last four vertices. Links are then re-aimed into those strips by GeoOrientEdges and stripped of
''' duplicates by CleanLinesUD. Each link is matched to vertex indices and written out as a
''' neighbour tree, alongside labels, normalized areas and colours. The fields hold the labels,
''' strips and sizes that the two viewport draw overrides read after each solve.
''' </summary>
Public Class NEWSGrpah
    Inherits GH_Component

    Sub New()
        MyBase.New("GraphFromNodes&LinksWithNEWS", "NEWS_Graph", _
                   "Finds the graph representation of a set of nodes (points) and links (lines) betwwen them, describing which node is connected to which other nodes. This version also considers nominal geographic sides of a plan-graph, so you need to provide it with links to those sides as well", _
                   "SpaceSyntax", _
                   "SyntacticDesign")
        Me.Message = "VER 2.6\JAN-18-2015"
    End Sub
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.NEWS_G
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{e2093a6b-06d8-42e9-9a52-08113de31023}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        ' Only the points are required; links, labels, areas and total area are marked optional
        ' below, and SolveInstance substitutes defaults for each missing one.
        pManager.AddPointParameter("Points", "P", "Points representing convex spaces", GH_ParamAccess.list)
        pManager.AddLineParameter("Links", "L", "Links between points representing spatial connections", GH_ParamAccess.list)
        pManager.AddTextParameter("Labels", "T", "Names of spaces, if left empty, indices will be considered as names", GH_ParamAccess.list)
        pManager.AddNumberParameter("Areas", "A", "Areas of spaces, if left empty, an average area relative to the size of connectivity diagram will be assumed", GH_ParamAccess.list)
        pManager.AddNumberParameter("TotalArea", "S", "Total area of the whole configuration, area values will be normalized to satisfy this amount exactly", GH_ParamAccess.item)
        pManager.Param(1).Optional = True
        pManager.Param(2).Optional = True
        pManager.Param(3).Optional = True
        pManager.Param(4).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        ' One branch per vertex, including the four side nodes, listing neighbour indices ordered
        ' by link length.
        pManager.AddIntegerParameter("Graph", "G", "Graph representation of the connectivity diagram, describing which node is connected to which other node", GH_ParamAccess.tree)
        pManager.AddPointParameter("GraphVertices", "GV", "Vertices of the graph, in the order of their appearance in the graph representation", GH_ParamAccess.list)
        pManager.AddGenericParameter("Attributes", "Att", "Attributes of the graph including spaces' names, areas and a set of rainbow colors to make them distinguishable", GH_ParamAccess.list)
    End Sub
    ' Variables for showing the labels and names in viewwport
    Dim texts As New List(Of String)()
    ''' <summary>
    ''' Parallel to texts: DrawViewportMeshes draws nothing unless both lists have equal counts, so
    ''' every label list is padded with four empty strings for the side vertices.
    ''' </summary>
    Dim locations As New List(Of Point3d)()
    ''' <summary>
    ''' Label text height, set to a tenth of the radius of the sphere fitted to all vertices.
    ''' </summary>
    Dim Fontsize As Double
    ''' <summary>
    ''' Outlines of the four side strips in N, E, W, S order; DrawViewportWires draws one per entry
    ''' of NEWS_Tags.
    ''' </summary>
    Dim NEWS_Polygons As New List(Of Polyline)()
    Dim NEWS_Surfaces As New List(Of Brep)()
    Dim NEWS_Tags As New List(Of String)()
    Dim NEWS_Locations As New List(Of Point3d)()
    ''' <summary>
    ''' Text height for the side tags: the square root of the padded square's area divided by 16.
    ''' </summary>
    Dim NEWS_Size As Double
    ''' <summary>
    ''' Orientation plane for the side tags; SolveInstance assigns it WorldXY.
    ''' </summary>
    Dim BasePlane As Plane

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        ' Clears the previous preview and label data so a failed or early-returning solve does not
        ' keep showing stale text.
        Me.ExpirePreview(True)
        Me.texts.Clear()
        Me.locations.Clear()
        Dim NewVertices As New List(Of Point3d)
        Dim NewEdges As New List(Of Line)
        Dim Labels As New List(Of String)
        Dim Area As New List(Of Double)
        Dim BasePlane As Plane = Plane.WorldXY

        '--------------------------------------------------
        ' The part I added for NEWS
        Dim NEWS_Ply As New List(Of Polyline)
        Dim NEWS_Vertx As New List(Of Point3d)
        If DA.GetDataList(0, NewVertices) Then
            ' The padded square feeds SketchBoxNEWS, whose four strip centers become vertices
            ' Count-4 to Count-1 in N, E, W, S order.
            SketchBoxNEWS(PadSquare(NewVertices, Plane.WorldXY), NEWS_Ply, NEWS_Vertx)
            NewVertices.AddRange(NEWS_Vertx)
            ' Set pre-defined lables, if there is any
            If DA.GetDataList(2, Labels) Then
                ' The count is compared with Count - 4 because the four side vertices were
                ' appended just above, and labels describe only the user's points.
                If Not Labels.Count = NewVertices.Count - 4 Then
                    Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "number of points and labels must be the same!")
                    Return
                End If
            End If
            ' Set pre-defined area values, if there is any
            If DA.GetDataList(3, Area) Then
                If Not Area.Count = NewVertices.Count - 4 Then
                    Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "number of points and Areas must be the same!")
                    Return
                End If
            End If
        End If
        Dim boundingsphere As Sphere = Sphere.FitSphereToPoints(NewVertices)
        ' Example: a fitted radius of 20 gives label text 2 units high.
        Me.Fontsize = boundingsphere.Radius / 10
        ' Consider the area as a rectangle
        Dim Rectangles As New List(Of Brep)
        For i As Integer = 0 To 3
            ' Each closed strip outline becomes a planar surface for the shaded preview.
            Dim rectangle As Brep = Brep.CreatePlanarBreps(NEWS_Ply(i).ToNurbsCurve)(0)
            Rectangles.Add(rectangle)
        Next
        Me.NEWS_Polygons.Clear()
        Me.NEWS_Polygons.AddRange(NEWS_Ply)
        Me.NEWS_Tags.Clear()
        Me.NEWS_Tags.AddRange(New String() {"N", "E", "W", "S"})
        Me.NEWS_Size = 0
        ' Recomputed from all vertices, side centers included. For an outer square of side 32 the
        ' area is 1024, so the tag size is 32/16 = 2.
        Me.NEWS_Size = Math.Sqrt(PadSquare(NewVertices, BasePlane).Area) / 16
        Me.NEWS_Locations.Clear()
        Me.NEWS_Locations.AddRange(NEWS_Vertx)
        Me.BasePlane = Plane.WorldXY
        Me.BasePlane = BasePlane
        Me.NEWS_Surfaces.Clear()
        Me.NEWS_Surfaces.AddRange(Rectangles)
        ' --------------------------------------------------
        If Labels.Count = NewVertices.Count - 4 Then
            Me.texts.Clear()
            Me.texts.AddRange(Labels)
            ' Four empty strings keep texts as long as locations, so side vertices get no index
            ' label; their letters are drawn separately.
            Me.texts.AddRange(New String() {"", "", "", ""})
            Me.locations.Clear()
            Me.locations.AddRange(NewVertices)

        Else
            Dim TextList As New List(Of String)
            ' Default labels are the indices 0 to Count-5, covering only the user's points.
            For i As Integer = 0 To NewVertices.Count - 5
                TextList.Add(i.ToString)
            Next
            Me.texts.Clear()
            Me.texts.AddRange(TextList)
            Me.texts.AddRange(New String() {"", "", "", ""})
            Me.locations.Clear()
            Me.locations.AddRange(NewVertices)
        End If

        ' At least two links are needed; with fewer, none of the three outputs is set.
        If DA.GetDataList(1, NewEdges) And NewEdges.Count > 1 Then

            ' Re-aims links to end exactly on side centers and adds the four links joining the
            ' sides in a ring. CleanLinesUD then removes links duplicated in either direction.
            GeoOrientEdges(NewEdges, NEWS_Ply)
            NewEdges = CleanLinesUD(NewEdges)
            Dim TempPoint3dList As New Point3dList
            DA.SetDataList(1, NewVertices)
            Dim TempVerticeAndNeighs As New List(Of List(Of Integer))
            Dim AllDist As New List(Of List(Of Double))
            For iz As Integer = 0 To NewVertices.Count - 1
                TempVerticeAndNeighs.Add(New List(Of Integer))
                AllDist.Add(New List(Of Double))
            Next
            TempPoint3dList.Clear()
            TempPoint3dList.AddRange(NewVertices)
            Dim tolerance As Double = RhinoDoc.ActiveDoc.ModelAbsoluteTolerance
            For Each item As Line In NewEdges
                ' A link counts only if both ends lie within the model tolerance of some vertex on
                ' every axis; other links are silently skipped.
                If EpsilonContains(TempPoint3dList, item.From, tolerance) And EpsilonContains(TempPoint3dList, item.To, tolerance) Then
                    Dim FromIndex As Integer = TempPoint3dList.ClosestIndex(item.From)
                    Dim ToIndex As Integer = TempPoint3dList.ClosestIndex(item.To)
                    ' Self-loops and repeated pairs are rejected. AllDist stays index-aligned with
                    ' the neighbour list, so each stored length belongs to the neighbour added
                    ' beside it.
                    If Not TempVerticeAndNeighs(FromIndex).Contains(ToIndex) And Not FromIndex = ToIndex Then
                        TempVerticeAndNeighs(FromIndex).Add(ToIndex)
                        AllDist(FromIndex).Add(item.Length)
                    End If
                    If Not TempVerticeAndNeighs(ToIndex).Contains(FromIndex) And Not ToIndex = FromIndex Then
                        TempVerticeAndNeighs(ToIndex).Add(FromIndex)
                        AllDist(ToIndex).Add(item.Length)
                    End If
                End If
            Next
            Dim GraphTree As New Grasshopper.DataTree(Of Integer)
            For i As Integer = 0 To TempVerticeAndNeighs.Count - 1
                Dim SortedNeighbours As Integer() = TempVerticeAndNeighs(i).ToArray
                ' Sorts a copy of the lengths as keys and reorders the neighbours with them.
                ' Example: neighbours [5,2] with lengths [8,3] become [2,5].
                Array.Sort(AllDist(i).ToArray, SortedNeighbours)
                TempVerticeAndNeighs(i) = SortedNeighbours.ToList
            Next
            For i As Integer = 0 To TempVerticeAndNeighs.Count - 1
                GraphTree.EnsurePath(i)
                If TempVerticeAndNeighs(i).Count > 0 Then
                    GraphTree.Branch(i).AddRange(TempVerticeAndNeighs(i))
                Else
                    ' The message is raised but the loop continues, so the tree still gets an
                    ' empty branch for that vertex.
                    Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "There is an isolated point in your configuration. This might cause troubles later. This component is set to deliver only connected graphs. Consider connecting that point to someother point(s).")
                End If
            Next
            DA.SetDataTree(0, GraphTree)
            Dim OutPutData As New List(Of Object)
            Dim bsphere As Sphere = Sphere.FitSphereToPoints(NewVertices)
            Dim HueNumbers As New List(Of Double)
            For i As Integer = 1 To NewVertices.Count - 4
                ' Spreads hues evenly over the open range (0,1). Example: three points give 1/4,
                ' 2/4 and 3/4.
                HueNumbers.Add(i / (NewVertices.Count - 4 + 1))
            Next
            ' --------------------------------------------------
            If (Labels Is Nothing) Or Not Labels.Count = NewVertices.Count - 4 Then
                For i As Integer = 0 To NewVertices.Count - 5
                    ' Integer indices are converted to strings as they are added to the label
                    ' list.
                    Labels.Add(i)
                Next
            End If
            ' --------------------------------------------------
            If (Area Is Nothing) Or Not Area.Count = NewVertices.Count - 4 Then
                For i As Integer = 0 To NewVertices.Count - 5
                    ' Default area uses Count including the four side vertices. Example: radius 10
                    ' and 3 points give 100π/14 ≈ 22.4 for each space.
                    Area.Add((Math.PI * (bsphere.Radius ^ 2)) / (2 * NewVertices.Count))
                Next
            End If

            Dim ActualSpace As Double
            If Not DA.GetData(4, ActualSpace) Then
                ' Without a total area input, normalizing leaves the areas unchanged.
                ActualSpace = Total(Area)
            End If
            '---------------------------------------------
            Labels.AddRange(New String() {"N", "E", "W", "S"})
            '---------------------------------------------
            OutPutData.Add(Labels)
            '---------------------------------------------
            Dim AreaTotal As Double = Total(Area)
            Dim AreaPartial As New List(Of Double)
            For i As Integer = 0 To Area.Count - 1
                ' Scales each area so the user spaces sum to ActualSpace. Example: areas 2, 3, 5
                ' with total 100 become 20, 30, 50.
                AreaPartial.Add((Area(i) / AreaTotal) * ActualSpace)
            Next
            For i As Integer = 0 To 3
                ' Side nodes get a fixed area of πr²/(4·Count), added after normalization, so it
                ' is not part of the total.
                AreaPartial.Add(((Math.PI * (bsphere.Radius) ^ 2)) / (4 * NewVertices.Count))
            Next

            '---------------------------------------------
            Dim Colors As List(Of Color) = RainbowColors(HueNumbers)
            For i As Integer = 0 To 3
                ' Side nodes are coloured black, keeping the colour list the same length as labels
                ' and areas.
                Colors.Add(Color.Black)
            Next
            '---------------------------------------------
            OutPutData.Add(AreaPartial)
            ' The attribute output is three lists in order: labels, areas, colours, each with the
            ' side entries last.
            OutPutData.Add(Colors)
            '---------------------------------------------

            DA.SetDataList(2, OutPutData)
        End If
    End Sub


    ' Function for Padding a square around points, in case the set of nodes don't form a closed curve.
    Function PadSquare(ByVal P As List(Of Point3d), ByVal BP As Plane) As Rectangle3d
        ' With fewer than two points no square can be fitted, and the structure's default value is
        ' returned.
        If P Is Nothing Or P.Count <= 1 Then
            Return Nothing
        End If
        Dim BoundSphere As Sphere = Sphere.FitSphereToPoints(P)
        Dim BoundOrigin As Point3d = BoundSphere.Center
        BP.Origin = BoundSphere.Center
        ' The box spans the sphere's world-aligned bounds, so the rectangle below is a square of
        ' side 2r on WorldXY.
        Dim BB As New Box(BoundSphere.BoundingBox)
        Dim X As New Interval(BB.X.T0 * 2, BB.X.T1 * 2)
        Dim Y As New Interval(BB.Y.T0 * 2, BB.Y.T1 * 2)
        Dim B2 As New Rectangle3d(Plane.WorldXY, BB.X, BB.Y)
        ' Scales X and Y by 2 about the sphere center, taken from BP's origin. Example: a sphere
        ' of radius 5 at the origin gives a square from -10 to 10.
        Dim T As Transform = Transform.Scale(BP, 2, 2, 1)
        B2.Transform(T)
        Return B2
    End Function

    ' Function to provide the rectangle that shows NEWS sides of spaces
    ' it also provides the list of Points for index numbers to allow links connect to these points
    Sub SketchBoxNEWS(ByVal c As Rectangle3d, ByRef NEWS_Regions As List(Of Polyline), ByRef NEWS_Vertices As List(Of Point3d))
        Dim center As Point3d = c.Center
        Dim area As Double
        area = c.Area
        Dim ControlPoints As New List(Of Point3d)
        Dim SquareCornerPoints As New List(Of Point3d)
        ' Strip depth. Example: a square of side 20 has area 400, so leng = 5.
        Dim leng As Double = Math.Sqrt(area) / 4
        For i As Integer = 0 To 3
            Dim ControlPoint As Point3d = c.Corner(i)
            ControlPoints.Add(ControlPoint)
            Dim v1 As New Vector3d(ControlPoint.X - center.X, ControlPoint.Y - center.Y, ControlPoint.Z - center.Z)
            v1.Unitize()
            ' Moving a square's corner outward along its diagonal by leng·√2 shifts it leng in
            ' both X and Y. Side 20 becomes an outer square of side 30.
            v1 = v1 * leng * Math.Sqrt(2)
            Dim MovingTrans As Transform = Transform.Translation(v1)
            ControlPoint.Transform(MovingTrans)
            SquareCornerPoints.Add(ControlPoint)
        Next
        ' NEWS_Vertices
        Dim NewsVertices As New List(Of Point3d)
        Dim NorthS, EastS, WestS, SouthS As Polyline
        ' Rectangle3d corners run 0 = min X/min Y, 1 = max X/min Y, 2 = max/max, 3 = min X/max Y.
        ' North is thus the trapezoid on the max-Y edge.
        NorthS = New Polyline({ControlPoints(2), ControlPoints(3), SquareCornerPoints(3), SquareCornerPoints(2), ControlPoints(2)})
        NewsVertices.Add(NorthS.CenterPoint)
        EastS = New Polyline({SquareCornerPoints(2), ControlPoints(2), ControlPoints(1), SquareCornerPoints(1), SquareCornerPoints(2)})
        NewsVertices.Add(EastS.CenterPoint)
        WestS = New Polyline({ControlPoints(3), SquareCornerPoints(3), SquareCornerPoints(0), ControlPoints(0), ControlPoints(3)})
        NewsVertices.Add(WestS.CenterPoint)
        SouthS = New Polyline({ControlPoints(1), ControlPoints(0), SquareCornerPoints(0), SquareCornerPoints(1), ControlPoints(1)})
        NewsVertices.Add(SouthS.CenterPoint)

        ' This order fixes the N, E, W, S index convention (0, 1, 2, 3) used by GeoOrientEdges and
        ' the drawing code.
        Dim cs() As Polyline = {NorthS, EastS, WestS, SouthS}

        NEWS_Regions = cs.ToList
        NEWS_Vertices = NewsVertices
    End Sub
    ' Function to fix the orientation of links that are connected to nominal geographic sides
    ' it only work when nominal sides are connected by two end-points of a link and not anywhere else
    ' Link should be directed from IN-TO-the side.
    Sub GeoOrientEdges(ByRef E As List(Of Line), ByVal R As List(Of Polyline))
        ' Only a list of exactly four strips is treated as the side set; any other count leaves
        ' the links untouched.
        If Not R.Count = 4 Then
            ' Check to see if I actually gave it with nominal geographic sides, at all
            Return
        Else
            ' Now I'm sure I have provided four sides for the four locations
            If E Is Nothing Then
                Return
            End If
            Dim SideLink As Boolean
            For i As Integer = 0 To E.Count - 1
                SideLink = False
                For j As Integer = 0 To R.Count - 1
                    ' Convert the polygons to NURBS curves to use their Contains property
                    Dim NC As NurbsCurve = R(j).ToNurbsCurve
                    ' The To point of that link
                    Dim TempLine As Line = E(i)
                    ' Only strictly inside points count; an endpoint on a strip outline is not
                    ' matched. If several strips match, the last one wins.
                    If NC.Contains(TempLine.To) = PointContainment.Inside Then
                        ' Link's "To" point is inside a side.
                        ' Move the "To" point of the link to the center of that side
                        E(i) = New Line(TempLine.From, R(j).CenterPoint)
                        ' Set the boolean gate to True if things are done
                        SideLink = True
                    ElseIf NC.Contains(E(i).From) = PointContainment.Inside Then
                        ' Link's "From" point is inside a side.
                        ' the link should be orienred from any other side INTO the side.
                        ' To switch things, I should set the "From" point to "To" side
                        E(i) = New Line(TempLine.To, R(j).CenterPoint)
                        ' Set the boolean gate to True if things are done
                        SideLink = True
                    End If

                Next
                If Not SideLink Then
                    ' Leave the link as it is if it's not connected to any side
                    E(i) = E(i)
                End If
            Next
            ' Ring of side links N-E, E-S, S-W, W-N, using indices 0, 1, 3, 2, so each side joins
            ' its two neighbours.
            E.Add(New Line(R(0).CenterPoint, R(1).CenterPoint))
            E.Add(New Line(R(1).CenterPoint, R(3).CenterPoint))
            E.Add(New Line(R(3).CenterPoint, R(2).CenterPoint))
            E.Add(New Line(R(2).CenterPoint, R(0).CenterPoint))
        End If
    End Sub

    ' Following functions are taken from "Anemone".
    Function EpsilonContains(ByVal Vertices As Point3dList, ByVal testpoint As Point3d, ByVal Tolerance As Double) As Boolean
        ' Only the single closest vertex is tested.
        Dim vt As Point3d = Vertices(Vertices.ClosestIndex(testpoint))
        ' The tolerance applies per axis as a box, not as a distance.
        If Math.Abs(vt.X - testpoint.X) < Tolerance And Math.Abs(vt.Y - testpoint.Y) < Tolerance And Math.Abs(vt.Z - testpoint.Z) < Tolerance Then
            Return True
        Else
            Return False
        End If
    End Function

    Function CleanLinesUD(ByVal lines As List(Of Line)) As List(Of Line)
        Dim cleanedLines As RhinoList(Of Line) = New RhinoList(Of Line)()
        Dim tolerance As Double = RhinoDoc.ActiveDoc.ModelAbsoluteTolerance
        For Each currentLine As Line In lines
            Dim flippedLine As Line = currentLine
            flippedLine.Flip()
            Dim sameLine As Line = currentLine
            ' Keeps the first occurrence; a later line equal within tolerance in either direction
            ' is dropped. Each line is compared with all kept lines.
            If Not cleanedLines.Exists(Function(x) x.EpsilonEquals(sameLine, tolerance)) And Not cleanedLines.Exists(Function(x) x.EpsilonEquals(flippedLine, tolerance)) Then
                cleanedLines.Add(currentLine)
            End If
        Next
        Return cleanedLines.ToArray().ToList()
    End Function

    Function Total(ByVal Numbers As List(Of Double)) As Double
        Dim result As Double = 0.0
        For Each num As Double In Numbers
            result += num
        Next
        Return result
    End Function

    Function RainbowColors(ByVal x As List(Of Double)) As List(Of Color)
        Dim rs As GH_Gradient = GH_Gradient.Spectrum()
        rs.Linear = True
        ' One colour per input value, taken from a linear spectrum gradient.
        Dim cs(x.Count - 1) As Color
        For i As Integer = 0 To x.Count - 1
            cs(i) = rs.ColourAt(x(i))
        Next
        Return cs.ToList()
    End Function

    Public Overrides Sub DrawViewportMeshes(args As Grasshopper.Kernel.IGH_PreviewArgs)
        If Not (texts Is Nothing OrElse locations Is Nothing OrElse texts.Count <> locations.Count) Then
            For i As Integer = 0 To texts.Count - 1


                Dim p As Plane = Plane.WorldXY
                p.Origin = locations(i)
                args.Display.Draw3dText(texts(i), Color.Black, p, Fontsize, "Arial")
            Next
        End If

        '------------------------ for NEWS
        If NEWS_Tags.Count = 4 And NEWS_Locations.Count = 4 Then
            For j As Integer = 0 To NEWS_Tags.Count - 1
                ' Side letters are placed on the base plane at each strip's center, in white over
                ' the grey shaded strip.
                Dim SecondPlane As Plane = BasePlane
                SecondPlane.Origin = NEWS_Locations(j)
                args.Display.Draw3dText(NEWS_Tags(j), Color.White, SecondPlane, NEWS_Size, "Arial")
                args.Display.DrawBrepShaded(NEWS_Surfaces(j), New DisplayMaterial(Color.Gray))
            Next
        End If
    End Sub
    Public Overrides Sub DrawViewportWires(args As Grasshopper.Kernel.IGH_PreviewArgs)
        For i As Integer = 0 To NEWS_Tags.Count - 1
            ' The outline width is derived from the side tag size.
            args.Display.DrawCurve(NEWS_Polygons(i).ToNurbsCurve, Color.Black, NEWS_Size / 4)
        Next
    End Sub
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return Grasshopper.Kernel.GH_Exposure.primary
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
        Get
            Return "This component finds out which points are connected to which other points through the lines between them. In addition no the node-link graph component, this one considers nominal geographic sides as nodes. So you need to connect the nodes to these sides as well. If you don't provide labels, it considers the point indices as spaces names; if you don't provide it with area values, it assumes an area value relative to the size of your drawing; and if you don't provide it with a Total Area value, it considers the sum of areas as the Total area naturally."
        End Get
    End Property

    Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)
    End Sub


End Class
