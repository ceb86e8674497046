Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Public Class DimensionLess
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the DimensionLess class.
    ''' </summary>
    Public Sub New()
        MyBase.New("DimensionLessDissection", "Dimensionless", _
                   "A dimensionless graph drawing of a rectangular dissection, after March & Steadman", _
                   "SpaceSyntax", "SyntacticDesign")
        Me.Message = "VER 2.6\JAN-18-2015"
    End Sub

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    ''' <param name="pManager"></param>
    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddPlaneParameter("BasePolane", "BP", "The plane onwhich the diagram is to be drawn", GH_ParamAccess.item)
        pManager.AddPointParameter("Rectangular Vertices", "recV", "The corner vertices of a rectangular cell grpah diagram", GH_ParamAccess.list)
        pManager.AddCurveParameter("RectangularFaceBorders", "RFB", "rectangular face borders as curves [rectangles]", GH_ParamAccess.list)
        pManager.AddNumberParameter("CellGridSize", "S", "an arbitrary size for the smallest square grid of the diagram", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    ''' <param name="pManager"></param>
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddCurveParameter("PureCells", "DCells", "Dimensionless cells whose adjacencies are just the same as the input cell graph", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim BP As Plane
        Dim RV As New List(Of Point3d)
        Dim RFB As New List(Of Curve)
        Dim S As Double = 1.0
        ' And does not short-circuit, so all four inputs are read; output is set only when every
        ' read succeeds.
        If DA.GetData(0, BP) = True And DA.GetDataList(1, RV) = True And DA.GetDataList(2, RFB) = True And DA.GetData(3, S) = True Then
            DA.SetDataList(0, DimensionlessRectG(BP, RV, RFB, S))
        End If
    End Sub

    Public Function DimensionlessRectG(ByVal BP As Plane, ByVal RV As List(Of Point3d), ByVal RFB As List(Of Curve), ByVal S As Double) As List(Of Curve)
        Dim bRec As Rectangle3d
        Dim rPlane As Plane
        bRec = Me.BoundingRec(RV, BP, rPlane)
        Dim recVLine As New Rhino.Geometry.Line(rPlane.Origin, rPlane.XAxis, bRec.Width)
        Dim recHLine As New Rhino.Geometry.Line(rPlane.Origin, rPlane.YAxis, bRec.Height)
        ' get the segments of the cell graph
        Dim Segs As List(Of List(Of Rhino.Geometry.Line))
        Segs = Me.GetSegments(RFB)
        ' recVLine runs along the X axis, so HVer holds the column midpoints and VVer the row
        ' midpoints.
        Dim HVer As List(Of Point3d) = Me.AxialVertices(recVLine, Segs)
        Dim VVer As List(Of Point3d) = Me.AxialVertices(recHLine, Segs)
        Dim VLambda As New List(Of Vector3d)
        For Each pt In VVer
            ' ClosestParameter is normalized, so multiplying by Height turns it into a distance
            ' along the Y axis, e.g. 0.25 on a 12-unit height gives a 3-unit offset.
            Dim T As Double = recHLine.ClosestParameter(pt)
            T = T * bRec.Height
            Dim resVec As Vector3d = New Vector3d(rPlane.YAxis)
            resVec = resVec * T
            VLambda.Add(resVec)
        Next
        ' Nx and Ny must equal the midpoint counts, or the indexes of squares and sample points no
        ' longer line up.
        Dim sqCells As List(Of Curve) = Me.SquareGrid(BP, S, HVer.Count, VVer.Count)
        ' Row-major order (rows outer, columns inner) matches SquareGrid, so sample point k always
        ' lies in the same grid interval that square k stands for.
        Dim InGVertices As List(Of Point3d) = Me.InGrid(HVer, VLambda)
        Dim dimLCurves As List(Of Curve) = Me.InCellPattern(RFB, InGVertices, BP, sqCells)
        Return dimLCurves
    End Function


    Public Function InCellPattern(ByVal RFB As List(Of Curve), ByVal InGRid As List(Of Point3d), ByVal BP As Plane, ByVal InCells As List(Of Curve)) As List(Of Curve)
        Dim Result As New List(Of Curve) ' the resulting dimension less cells

        For iBound = 0 To RFB.Count - 1
            Dim cellsList As New List(Of Curve)
            For ins = 0 To InGRid.Count - 1
                ' Sample points are interval midpoints, so each lies strictly inside exactly one
                ' cell rather than on a shared edge.
                If RFB(iBound).Contains(InGRid(ins)) = PointContainment.Inside Then
                    cellsList.Add(InCells(ins))
                End If
            Next
            Dim C As Curve = Nothing
            If cellsList.Count = 1 Then
                C = cellsList(0)
            ElseIf cellsList.Count > 1 Then
                ' use boolean union
                C = (Curve.CreateBooleanUnion(cellsList))(0)
            Else
            End If
            ' Nothing is still added when no sample point falls inside, keeping the output
            ' index-aligned with RFB.
            Result.Add(C)
        Next
        Return Result
    End Function

    Public Function InGrid(ByVal HorizontalVertices As List(Of Point3d), ByVal AxisVectors As List(Of Vector3d)) As List(Of Point3d)
        Dim Result As New List(Of Point3d)
        For Each vec As Vector3d In AxisVectors
            For Each HorV As Point3d In HorizontalVertices
                Result.Add(HorV + vec)
            Next
        Next
        Return Result
    End Function

    Public Function GetSegments(ByVal RFB As List(Of Curve)) As List(Of List(Of Rhino.Geometry.Line))
        ' for each curve divide the curve into line segments
        ' then save each axis
        Dim Segments As New List(Of List(Of Rhino.Geometry.Line))

        For icrv = 0 To RFB.Count - 1
            Segments.Add(New List(Of Rhino.Geometry.Line))
            Dim crv() As Curve = RFB(icrv).DuplicateSegments
            For iseg = 0 To crv.Count - 1
                ' Each segment is reduced to a straight line between its endpoints, which holds
                ' only for polyline cell borders.
                Dim AxisSegment As New Rhino.Geometry.Line(crv(iseg).PointAtStart, crv(iseg).PointAtEnd)
                Segments(icrv).Add(AxisSegment)
            Next
        Next
        Return Segments
    End Function


    Public Function BoundingRec(ByVal RV As List(Of Point3d), ByVal BP As Plane, ByRef NBP As Plane) As Rectangle3d
        ' find the bounding box of the cell graph
        ' find the left-bottom and the right-top corners of the bounding box
        ' center the plane accordingly
        Dim bbx As New BoundingBox(RV)
        ' Corner(True, True, True) is the minimum corner of the world-aligned box and
        ' Corner(False, False, True) the maximum.
        Dim Rec As New Rectangle3d(BP, bbx.Corner(True, True, True), bbx.Corner(False, False, True))
        NBP = BP
        ' The axis lines start from this corner, so cut parameters run from the bottom-left of the
        ' plan.
        NBP.Origin = bbx.Corner(True, True, True)
        Return Rec
    End Function


#Region "MainDeal_FindingAxialVertices"
    Public Function AxialVertices(ByVal Rec As Rhino.Geometry.Line, ByVal Segs As List(Of List(Of Rhino.Geometry.Line))) As List(Of Point3d)
        ' for each segment in the segments list calculate the intersection with the rectange
        Dim Vertices As New List(Of Point3d)
        Dim Ts As New List(Of Double)

        For i = 0 To Segs.Count - 1
            For j = 0 To Segs(i).Count - 1
                ' Infinite-line intersection, so every cell edge crossing the axis's span yields a
                ' cut; edges parallel to the axis give no intersection.
                Dim T1, T2 As Double
                Dim ptsCase As Boolean = Intersection.LineLine(Segs(i)(j), Rec, T1, T2, 0.001, False)
                ' make sure points are not so close, as the thickness of the faces can create double points
                If Ts.FindAll(Function(lambda) (Math.Abs(lambda - T2) < 0.01)).Count = 0 Then
                    Ts.Add(T2)
                End If
            Next
        Next

        ' find all the vertices
        ' LineLine's parameters are normalized, so the axis curve is cut on a 0..1 domain.
        Dim Axis As Curve = Rec.ToNurbsCurve
        Axis.Domain = New Interval(0, 1)
        Dim SegmentedSegments As Curve() = Axis.Split(Ts.ToArray)
        ' find midpoints
        Dim ResultV As New List(Of Point3d)
        ' One midpoint per interval between cuts, so the count equals the number of grid columns
        ' (or rows). For cuts at 0, 0.4 and 1 on a 10-unit axis, midpoints fall at 2 and 7.
        For Each vSeg In SegmentedSegments
            ResultV.Add(vSeg.PointAtNormalizedLength(0.5))
        Next
        Return ResultV
    End Function
#End Region

#Region "HelperFuntions"
    Public Function CleanSetOfNumbers(ByVal numbers As List(Of Double), ByVal tol As Double) As List(Of Double)
        Dim Result As List(Of Double) = New List(Of Double)
        For Each num In numbers
            ' The first value seen is kept and later ones within tol are dropped, e.g. {1.0,
            ' 1.005, 2.0} with tol 0.01 gives {1.0, 2.0}.
            If Result.FindAll(Function(lambda) (Math.Abs(lambda - num) < tol)).Count = 0 Then
                Result.Add(num)
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Creates a Square Grid on a layer. A single unit generated ressembles a typology, a faded grid unit
    ''' </summary>
    ''' <param name="P">Active Plane</param>
    ''' <param name="S">Size of a square unit</param>
    ''' <param name="Nx">Number of units along the X axis</param>
    ''' <param name="Ny">Number of units along the Y axis</param>
    ''' <returns>An even Grid of Square Units</returns>
    ''' <remarks></remarks>
    Public Function SquareGrid(ByVal P As Plane, ByVal S As Double, ByVal Nx As Integer, ByVal Ny As Integer) As List(Of Curve)
        Dim SGrid As List(Of Curve) = New List(Of Curve)
        Dim sp As Point3d = P.Origin

        For i = 0 To Ny - 1 ' LENGTH
            For j = 0 To Nx - 1 ' WIDTH 
                ' Square (i, j) has its corner at i*S along Y and j*S along X; with Nx = 3, index
                ' 4 is row 1, column 1.
                Dim pt As Point3d = sp + S * i * P.YAxis + S * j * P.XAxis
                Dim nPlane As Plane = P
                nPlane.Origin = pt
                SGrid.Add(New Rectangle3d(nPlane, S, S).ToNurbsCurve)

            Next
        Next
        Return SGrid
    End Function
#End Region

#Region "GH_COMPONENT_DETAILS"
    ''' <summary>
    ''' Provides an Icon for every component that will be visible in the User Interface.
    ''' Icons need to be 24x24 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            ' You can add image files to your project resources and access them like this:
            Return My.Resources.Dimensionless
        End Get
    End Property

    ''' <summary>
    ''' Each component must have a unique Guid to identify it. 
    ''' It is vital this Guid doesn't change otherwise old ghx files 
    ''' that use the old ID will partially fail during loading.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{AB2DFCF6-7C32-4D95-AC92-B371BB118113}")
        End Get
    End Property
#End Region

End Class
