' Draws a preview-only pie chart from an attribute list whose items 0, 1 and 2 are names, areas
' and colours, as GraphFromLinks produces. Each area's share of the total becomes a sector, made
' by revolving a radius line about the plane's normal. Each name is placed halfway out along the
' sector's bisector. SolveInstance fills the Geo, Mats, Texts, Locations and textsize fields, and
' DrawViewportMeshes reads them by shared index. The component has no outputs.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Grasshopper.Kernel.Types
Imports Rhino.Display
Imports Grasshopper.Kernel.Data
Imports Grasshopper.GUI.Gradient
Imports SpaceSyntaxDesign_GH.GraphConsiderations

Public Class PieChart
    Inherits GH_Component

#Region "Members"
    ''' <summary>
    ''' These lists are index-aligned: entry i of each holds sector i's brep, its material, its name
    ''' and its label plane.
    ''' </summary>
    Dim Geo As New List(Of Brep)
    Dim Mats As New List(Of DisplayMaterial)
    Dim Texts As New List(Of String)
    Dim Locations As New List(Of Plane)
    Dim textsize As Double
#End Region

#Region "Public methods"
    ' constructor
    Public Sub New()
        MyBase.New("PieChart", "Pie", _
                   "Draws a piechart on the given plane P (in Rhino) corresponding to the spaces' areas", _
                   "SpaceSyntax", "Utilities")

        Message = "VER 2.6\JAN-18-2015"
    End Sub
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{fb7a374c-bc13-422b-9916-0c86ba7ffd8b}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.pie_chart_01
        End Get
    End Property
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddPlaneParameter("Plane", "P", "A plane on which you want the piechart to be drawn", GH_ParamAccess.item, Plane.WorldXY)
        pManager.AddGenericParameter("Attributes", "Att", "A datatree of attributes of your graph (if any) containing spaces names, areas and labels", GH_ParamAccess.list)
        pManager.AddNumberParameter("Radius", "R", "A radius value for the piechart; if not specified or equal to 0, a value of 10 will be considered", GH_ParamAccess.item, 10.0)
        pManager(0).Optional = True
        pManager(2).Optional = True
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    End Sub
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim Att As New List(Of Types.GH_ObjectWrapper)
        ' The cached preview is only replaced when attributes arrive; otherwise the previous chart
        ' keeps being drawn.
        If DA.GetDataList(1, Att) Then
            Geo.Clear()
            Mats.Clear()
            Texts.Clear()
            Locations.Clear()


            Dim pl As New Plane
            If Not DA.GetData(0, pl) Then pl = Plane.WorldXY
            Dim r As Double
            ' A missing or zero radius becomes 10.
            If Not DA.GetData(2, r) Or r = 0 Then r = 10.0

            Dim Names As New List(Of String)
            ' The attribute items are cast by position, so the list must hold names, areas and
            ' colours in that order.
            Names = CType(Att(0).Value, List(Of String))


            Dim Areas As New List(Of Double)
            Areas = CType(Att(1).Value, List(Of Double))


            Dim Cols As New List(Of Color)
            Cols = CType(Att(2).Value, List(Of Color))

            Dim dispmats As New List(Of Rhino.Display.DisplayMaterial)
            For Each Col As Color In Cols
                dispmats.Add(New DisplayMaterial(Col))
            Next

            Dim Surfaces As New List(Of Rhino.Geometry.Surface)
            Dim actualBreps As New List(Of Brep)
            Dim labelPlanes As New List(Of Plane)
            Dim List_of_Textlocations As New List(Of Point3d)
            'make faces out of lines
            'And make the Brep's
            Dim c As New Circle(pl, r)
            Dim boundaryline As New Line(pl.Origin, pl.XAxis, r)
            Dim revaxis As New Line(pl.Origin, pl.ZAxis, 1)
            ' The first sector sweeps from angle 0 to its cumulative share times 2 pi. For
            ' example, areas 1 and 3 normalize to 0.25 and 0.75 and accumulate to 0.25 and 1, so
            ' the sectors span 0 to pi/2 and pi/2 to 2 pi.
            Dim surf As Surface = RevSurface.Create(boundaryline, revaxis, 0, Cumm(Normalize(Areas))(0) * 2 * Math.PI)
            Surfaces.Add(surf)
            Dim slice As Brep = Brep.CreateFromRevSurface(Surfaces(0), False, False)
            ' The brep from the revolved surface is flipped, which reverses its face orientation
            ' before shading.
            slice.Flip()
            actualBreps.Add(slice)
            ' The bisector ends on the circle at half the sector angle; its midpoint, r/2 from the
            ' centre, anchors the label.
            Dim middleline As New Line(pl.Origin, c.PointAt(Cumm(Normalize(Areas))(0) * 2 * Math.PI / 2))
            List_of_Textlocations.Add(middleline.PointAt(0.5))

            ' The text baseline points from the anchor outwards along the radius, in the chart plane.
            Dim xdirection As Vector3d = middleline.PointAt(1) - middleline.PointAt(0.5)
            ' The y axis is the plane normal crossed with the radial direction, so the text lies
            ' in the chart plane with its baseline pointing outward.
            Dim ydirection As Vector3d = Rhino.Geometry.Vector3d.CrossProduct(pl.ZAxis, xdirection)

            labelPlanes.Add(New Rhino.Geometry.Plane(List_of_Textlocations(0), xdirection, ydirection))


            For i As Integer = 1 To Areas.Count - 1

                ' Each later sector starts at the previous cumulative angle and ends at its own,
                ' so the sectors tile the circle without overlap.
                Surfaces.Add(RevSurface.Create(New Line(pl.Origin, pl.XAxis, r), New Line(pl.Origin, pl.ZAxis, 1), Cumm(Normalize(Areas))(i - 1) * 2 * Math.PI, Cumm(Normalize(Areas))(i) * 2 * Math.PI))
                Dim middlelinei As New Line(pl.Origin, c.PointAt((Cumm(Normalize(Areas))(i - 1) * 2 * Math.PI + Cumm(Normalize(Areas))(i) * 2 * Math.PI) / 2))
                List_of_Textlocations.Add(middlelinei.PointAt(0.5))
                Dim xdirectioni As Vector3d = middlelinei.PointAt(1) - middlelinei.PointAt(0.5)
                Dim ydirectioni As Vector3d = Rhino.Geometry.Vector3d.CrossProduct(pl.ZAxis, xdirectioni)

                labelPlanes.Add(New Rhino.Geometry.Plane(List_of_Textlocations(i), xdirectioni, ydirectioni))

                slice = Brep.CreateFromRevSurface(Surfaces(i), False, False)
                slice.Flip()
                actualBreps.Add(slice)

            Next

            Geo.Clear()
            Mats.Clear()
            Texts.Clear()
            Locations.Clear()
            Geo.AddRange(actualBreps)
            Mats.AddRange(dispmats)
            Texts.AddRange(Names)
            Locations.AddRange(labelPlanes)
            ' Label height is one tenth of the radius.
            textsize = r / 10

        End If

    End Sub
    ''' <summary>
    ''' Running totals, for example {0.25, 0.75} becomes {0.25, 1.0}. A null or empty list returns
    ''' Nothing.
    ''' </summary>
    Function Cumm(ByVal x As List(Of Double)) As List(Of Double)
        If x Is Nothing OrElse x.Count = 0 Then
            Return Nothing
        End If
        Dim cum As New List(Of Double)
        cum.Add(x(0))
        For i As Integer = 1 To x.Count - 1
            cum.Add(cum(i - 1) + x(i))
        Next
        Return cum
    End Function

    ''' <summary>
    ''' Divides each value by the list sum so the shares add to 1. If the sum is zero every share is
    ''' 0, and every sector then spans no angle.
    ''' </summary>
    Function Normalize(ByVal x As List(Of Double)) As List(Of Double)
        If x Is Nothing Or x.Count = 0 Then
            Return Nothing
        End If
        Dim normalized As New List(Of Double)
        If Not Sum(x) = 0 Then
            For Each number In x
                normalized.Add(number / Sum(x))
            Next
        Else
            For Each number In x
                normalized.Add(0.0)
            Next
        End If

        Return normalized
    End Function

    Private Function Sum(ByVal x As List(Of Double)) As Double
        Dim sum1 As Double
        For Each number In x
            sum1 += number
        Next
        Return sum1
    End Function

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary
        End Get
    End Property

    Public Overrides Sub DrawViewportMeshes(args As IGH_PreviewArgs)
        If Geo.Count = 0 Or Locations Is Nothing Or Texts Is Nothing Or Mats Is Nothing Then Exit Sub
        ' Sectors are looped by Geo's count, so Mats, Texts and Locations must each hold at least
        ' as many entries. Each sector is shaded with its colour and labelled in white Courier.
        For i As Integer = 0 To Geo.Count - 1
            Dim mat As DisplayMaterial = Mats(i)
            Dim geoi As Brep = Geo(i)
            args.Display.DrawBrepShaded(geoi, mat)
            Dim texti As String = Texts(i)
            Dim plnlocation As Plane = Locations(i)
            args.Display.Draw3dText(texti, Color.White, plnlocation, textsize, "Courier")
            args.Display.DisplayPipelineAttributes.ShadingEnabled = True
        Next

    End Sub
    Public Overrides Sub DrawViewportWires(args As IGH_PreviewArgs)
    End Sub
#End Region

#Region "Protected methods"
    ' override this property to add your own component description
    Protected Overrides ReadOnly Property HelpDescription() As String
        Get
            Return "This components draws a piechart in Rhino, on a plane you provide it with. If you don't specify a plane, it assumes WorldXY plane; and if you don't specify a radius, it assumes 10 as the radius."
        End Get
    End Property
    ' override this method if you want to add your own toolbar items.
    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As System.Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)
    End Sub

#End Region
End Class
