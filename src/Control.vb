' Computes a Control value for every vertex of an adjacency graph and publishes it with grey
' colours and text tags for a legend. SolveInstance rebuilds the graph as a list of neighbour
' lists and, for each vertex, sums the reciprocal neighbour counts of its neighbours. It then
' passes the values and labels to ControlReports. ControlReports rounds each value into a tag and
' gets colours by chaining Remap, which stretches the values onto 0 to 1, with ColorGradientGrey,
' which samples a greyscale gradient. Outputs are values, colours and tags, in that order.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Drawing
Imports Rhino.Geometry
Imports System.Linq
Imports Grasshopper.GUI.Gradient
Public Class Control
    Inherits GH_Component

    Public Sub New()
        MyBase.New("Control Analysis", "Control" _
                   , "Performs Control analysis as described in 'Hiller, B, Hanson, J and Peponis, J, 1987, The syntactic analysis of settlements'. " _
                   & "Intuitively, indicates how strongly a vertex in a graph (a space in a configuration) is linked to other points in a superior manner." _
                   , "SpaceSyntax", "SpaceSyntaxMeasures")
        Me.Message = "VER 2.6\JAN-18-2015"
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{86ec882c-a4ec-4a45-b6d4-0a20b3765768}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.ctrl_01
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        ' Each branch of the graph tree holds the neighbour indices of one vertex, and a neighbour
        ' index is read as the position of that neighbour's branch, so branch order defines vertex
        ' numbering.
        pManager.AddIntegerParameter("Graph", "G", "A graph on which you want to perform this analysis", GH_ParamAccess.tree)
        pManager.AddGenericParameter("Attributes", "Att", "(Optional)Put labels, areas and colors as an attribute LOL, if you want to get a legned for your analysis.", GH_ParamAccess.list)

        pManager.Param(1).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("Control", "Ctrl", "Control values as described in 'Creating Life', Hillier et al.. It is defined as a local dynamic measure, describing 'what degree of choice does each space represent for its immediate neighbors as a space to move to'", GH_ParamAccess.list)
        pManager.AddColourParameter("ControlRelativeColors", "CCol", "A list of relative colors linearly mapped from blue (little) to red (high) Control", GH_ParamAccess.list)
        pManager.AddTextParameter("ControlTags", "CTag", "A list of tags (space names/indices) for making a legend using the legend component (a native GH component)", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)

        Dim GraphTree As New GH_Structure(Of GH_Integer)
        Dim Attribute As New List(Of GH_ObjectWrapper)
        Dim Lbl As New List(Of String)

        If (DA.GetDataTree(0, GraphTree)) Then
            Dim g As New List(Of List(Of Integer))
            For Each p As GH_Path In GraphTree.Paths
                Dim Neighbours As New List(Of Integer)
                For Each item As GH_Integer In GraphTree.Branch(p)
                    Neighbours.Add(item.Value)
                Next

                g.Add(Neighbours)
            Next

            Dim CT As New List(Of Double)
            ' Control of vertex i is the sum, over its neighbours, of one divided by that
            ' neighbour's own neighbour count; e.g. two neighbours with 2 and 4 neighbours give
            ' 0.5 + 0.25 = 0.75.
            For i = 0 To g.Count - 1
                Dim h As Double = 0
                For j = 0 To g(i).Count - 1
                    ' The / operator yields a Double, so a listed neighbour with an empty branch
                    ' contributes positive infinity instead of raising an error, and
                    ' ControlReports checks for that value.
                    h += 1 / g(g(i)(j)).Count
                Next
                CT.Add(h)
            Next

            DA.SetDataList(0, CT)

            ' With attributes, the first item's value becomes the label list; without them, each
            ' vertex is labelled by its index converted to text.
            If DA.GetDataList(1, Attribute) Then
                Lbl = Attribute(0).Value
            Else
                For j = 0 To g.Count - 1
                    Lbl.Add(j)
                Next

                Attribute = New List(Of GH_ObjectWrapper)
            End If
            Dim CCol As New List(Of System.Drawing.Color)
            Dim CTag As New List(Of String)
            ControlReports(CT, Lbl, CCol, CTag)
            DA.SetDataList(1, CCol)
            DA.SetDataList(2, CTag)
        End If
    End Sub

    ''' <summary>
    ''' Both output lists are ByRef and get replaced with new lists, so they stay as the caller's
    ''' empty lists when the largest value is positive infinity.
    ''' </summary>
    Sub ControlReports(Ctrl As List(Of Double), tags As List(Of String), ByRef CCol As List(Of System.Drawing.Color), ByRef ControlTag As List(Of String))

        If Ctrl.ToArray.Max = System.Double.PositiveInfinity Then Exit Sub
        Dim conCondText As New List(Of String)
        Dim conVal As New List(Of Double)
        For i = 0 To Ctrl.Count - 1
            ' Tags show values rounded to three decimals: 1.23456 becomes Math.Round(1234.56) =
            ' 1235, times 0.001 = 1.235. Tags(i) is paired with Ctrl(i), so tags needs an entry
            ' for every value.
            conVal.Add(0.001 * Math.Round(1000 * Ctrl(i)))
            conCondText.Add(String.Format("{0}: {1}", tags(i), conVal(i)))
        Next
        ControlTag = conCondText

        Dim RGB As New List(Of System.Drawing.Color)
        ' Colours use the unrounded values.
        RGB.AddRange(ColorGradientGrey(Remap(Ctrl, New Interval(0, 1))))
        CCol = RGB
    End Sub

    ''' <summary>
    ''' Maps the values linearly from their own minimum-to-maximum span onto TD, keeping input
    ''' order; e.g. values 2, 3, 6 onto 0 to 1 give a span of length 4, so 3 maps to (3 - 2) / 4 =
    ''' 0.25. Returns Nothing for a missing or empty list.
    ''' </summary>
    Public Function Remap(x As List(Of Double), TD As Interval) As List(Of Double)
        If ((x Is Nothing) Or (x.Count = 0)) Then Return Nothing
        Dim F As New List(Of Double)
        Dim Temp As New List(Of Double)
        Temp.AddRange(x)
        Temp.Sort()
        If x.Item(x.Count - 1) = System.Double.PositiveInfinity Then Return Nothing

        Dim SD As New Interval(Temp(0), Temp(Temp.Count - 1))
        ' When every value is equal the span has zero length, so each value goes to the middle of
        ' TD, 0.5 for 0 to 1, which avoids dividing by zero.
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
    ''' Samples Grasshopper's greyscale gradient at each value, which is expected in 0 to 1. Linear
    ''' switches the gradient to straight-line interpolation between its stops, and a Nothing list
    ''' passes through as Nothing.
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
            Return "This component can work without any attributes."
        End Get
    End Property

    Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)
    End Sub
End Class
