' Builds the connectivity graph of an axial-line map as a Grasshopper component. Each input line
' is tested against every other line in the world XY plane, and the indices of the lines it
' touches go into tree branch {i}. Lines that touch nothing are also listed on output I, with a
' remark. Each solve also refills the label and midpoint fields and sets the text size, which the
' preview overrides then use to draw each line's index at its midpoint.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Grasshopper.Kernel
Imports Rhino
Imports Rhino.Geometry

Public Class AxialGraph
    Inherits GH_Component


    Sub New()
        MyBase.New("AxialLineGraph", "ALG", "Finds the graph representation of an axial-line map", "SpaceSyntax", "GRep")
        Message = "VER 2.6\JAN-18-2015"
    End Sub
#Region "Component Identity"
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{4365af68-f4dc-439b-b3c1-bfca823498cb}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.AXIAL_01
        End Get
    End Property
#End Region

#Region "Input and output"
    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddLineParameter("Axial Lines", "AL", "Axial-Lines representing convex spaces", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddIntegerParameter("Graph", "G", "Graph representation of the axial-line map, describing which line is connected to which other lines", GH_ParamAccess.tree)
        pManager.AddIntegerParameter("IsolatedAxialLines", "I", "Puts out the indices of isolated axial lines (if any).", GH_ParamAccess.list)
    End Sub
#End Region

#Region "Main body"

    Private fontsize As Double
    Private locations As New List(Of Point3d)
    Private labels As New List(Of String)
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

        '//Collect input readings into a list of type 'Line'.
        Dim edges As New List(Of Line)
        ' With fewer than two lines nothing runs: the outputs stay unset and the preview keeps
        ' whatever labels the last solve left.
        If (DA.GetDataList(0, edges) And edges.Count > 1) Then

            ' Both lists are cleared and then filled in the same index order, so labels(i) always
            ' belongs with locations(i) when drawn.
            labels.Clear()
            locations.Clear()

            Dim dist(edges.Count - 1) As Double
            Dim tempList As List(Of String) = New List(Of String)
            Dim midPunti As List(Of Point3d) = New List(Of Point3d)

            For i = 0 To edges.Count - 1
                tempList.Add(i.ToString())
                midPunti.Add(edges(i).PointAt(0.5))
                dist(i) = edges(i).Length
            Next

            ' Text height is one tenth of the mean line length, so lines of length 10, 20 and 30
            ' give a mean of 20 and a height of 2.
            fontsize = (dist.Sum) / (edges.Count) / 10

            labels.AddRange(tempList)
            locations.AddRange(midPunti)

            '//decalre the data tree.
            Dim Tree As New Grasshopper.DataTree(Of Integer)

            '//lists of intersecting lines.
            Dim intersectingLines As New List(Of List(Of Integer))
            ' Collision tolerance is 1% of the document's absolute tolerance, so a document
            ' tolerance of 0.01 gives 0.0001.
            Dim tol As Double = 0.01 * RhinoDoc.ActiveDoc.ModelAbsoluteTolerance
            Dim anyIsolated As Boolean = False
            Dim isolatedLines As New List(Of Integer)

            '//calculate the intersections.
            For i = 0 To edges.Count - 1

                intersectingLines.Add(New List(Of Integer))
                ' The branch is created even if it stays empty, so branch {i} always lines up with
                ' input line i, isolated lines included.
                Tree.EnsurePath(i)

                ' Every ordered pair is tested, so a touching pair shows up in both branches and
                ' the graph comes out symmetric, at a cost of n² curve conversions.
                For j = 0 To edges.Count - 1

                    '//check the collision of all lines with the ith line and add them to the sub list.
                    If (Curve.PlanarCurveCollision(edges(i).ToNurbsCurve(), edges(j).ToNurbsCurve(), Plane.WorldXY, tol) And i <> j) Then

                        intersectingLines(i).Add(j)

                    End If

                Next

                ' A line with no collisions gets an empty branch and is recorded as isolated
                ' instead.
                If (intersectingLines(i).Count > 0) Then

                    Tree.Branch(i).AddRange(intersectingLines(i))

                Else

                    anyIsolated = True
                    isolatedLines.Add(i)

                End If

            Next

            If (anyIsolated) Then

                DA.SetDataList(1, isolatedLines)
                AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "There are isolated axial line in your configuration with the indices mentioned in output I")

            End If

            '//set the data tree in the output.
            DA.SetDataTree(0, Tree)

        End If

    End Sub

    Public Overrides ReadOnly Property ClippingBox() As BoundingBox

        Get
            ' An empty box means the drawn labels and points add nothing to the component's
            ' preview bounds.
            Return Rhino.Geometry.BoundingBox.Empty
        End Get

    End Property


    Public Overrides Sub DrawViewportMeshes(args As IGH_PreviewArgs)

        For i = 0 To locations.Count - 1
            ' Labels lie flat in the world XY plane, moved to each line's midpoint.
            Dim DrawLocation As Plane = Plane.WorldXY
            DrawLocation.Origin = locations(i)
            args.Display.Draw3dText(labels(i), Drawing.Color.CadetBlue, DrawLocation, fontsize, "Arial")
        Next

    End Sub

    Public Overrides Sub DrawViewportWires(args As IGH_PreviewArgs)

        For i = 0 To locations.Count - 1
            args.Display.DrawPoint(locations(i), Drawing.Color.Blue)
        Next

    End Sub

    Protected Overrides ReadOnly Property HelpDescription As String
        Get
            Return "This component finds a graph representation of an axial map, describing which axial line is connected to which other axial line(s). Each axial line is a simplified model of a convex space. Axial line models are suitable for urban analyses; if it is an architectural analysis, we advise you to model the configuration either by our NodeLink Graph component or SpiderWeb's 'graph from cells' component."
        End Get
    End Property
#End Region


#Region "Additional UI"
    Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
        ' Only the base menu items are added.
        MyBase.AppendAdditionalComponentMenuItems(menu)
    End Sub
#End Region
End Class
