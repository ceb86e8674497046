' Grasshopper component that re-centres a list of points on a chosen plane. It averages the
' points, then applies a plane-to-plane transform from a WorldXY-oriented plane at that average
' onto the base plane. The result is that the points' centroid lands on the base plane's origin,
' with world X/Y axes mapped to the plane's axes.
Imports Grasshopper.Kernel
Imports Rhino.Geometry


Public Class Relocate
    Inherits GH_Component

    Public Sub New()
        MyBase.New("Relocate Vertices", "Relocate", "Diagram generators of SYNTACTIC make digarams centered at the average of vertices; this component can be used to re-orient vertices if necessary", "SpaceSyntax", "utilities")
        Message = "VER 2.6\JAN-18-2015"
    End Sub

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            Return New Guid("{f970bdef-466a-418d-88e4-b658b89f7ec5}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24 As System.Drawing.Bitmap
        Get
            Return My.Resources.Relocate
        End Get
    End Property
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)

        pManager.AddPlaneParameter("BasePLane", "BP", "The plane on which the diagram is to be drawn", GH_ParamAccess.item)    'index 0
        pManager.AddPointParameter("Vertices", "V", "vertices to be reoriented with reference to their average location", GH_ParamAccess.list)     'index 1


        ' When the base plane is left unwired, GetData fails and basePlane keeps the WorldXY
        ' default set in SolveInstance.
        pManager(0).Optional = True

    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)

        pManager.AddPointParameter("RelocatedVertices", "ReloV", "Relocated vertices", GH_ParamAccess.list) '0

    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim basePlane As Rhino.Geometry.Plane
        Dim Vertices As New List(Of Point3d)
        Dim RelocatedVerts As New List(Of Point3d)
        basePlane = Rhino.Geometry.Plane.WorldXY

        ' Nothing is output unless the vertex list is retrieved.
        If DA.GetDataList(1, Vertices) Then

            DA.GetData(0, basePlane)
            DA.SetDataList(0, Relocate(Vertices, Rhino.Geometry.Plane.WorldXY, basePlane))

        End If

    End Sub
    Public Function Relocate(ByVal p As List(Of Point3d), ByVal location1 As Plane, ByVal Location2 As Plane) As List(Of Point3d)

        Dim averageLocation As New Point3d(0, 0, 0)
        Dim newpts As New List(Of Point3d)

        For Each pt As Point3d In p
            averageLocation += pt
        Next
        ' For (0,0,0) and (2,4,0) the average is (1,2,0).
        averageLocation /= p.Count

        ' Plane is a structure passed ByVal, so moving this origin leaves the caller's plane
        ' untouched and keeps the WorldXY axes.
        location1.Origin = (averageLocation)
        For Each pt As Point3d In p
            ' pt is the loop's copy, transformed and then added. With a WorldXY target, (0,0,0)
            ' and (2,4,0) become (-1,-2,0) and (1,2,0).
            pt.Transform(Transform.PlaneToPlane(location1, Location2))
            newpts.Add(pt)
        Next
        Return newpts
    End Function


End Class
