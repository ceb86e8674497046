Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

''' <summary>
''' Moves graph vertices step by step so that disks whose areas come from the attributes end up
''' touching. Edges pull their end disks together and every pair of disks pushes apart while they
''' overlap.
''' </summary>
Public Class CoinGraphDrawing
    Inherits GH_Component

    'set the VER-number for this currently running component
    Public Sub New()
        MyBase.New("ForceDirectedDrawing", "ForceDirectedDrawing",
                   "Finds locations of vertices for a kissing-disk/coin-drawing of a graph. Note that you need to connect the output vertices to a general graph drawing component to actually draw the graph",
                   "SpaceSyntax", "GraphDrawing")
        Message = "VER 2.6\JAN-18-2015"
    End Sub

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            Return New System.Guid("{cbf9f1b9-9e05-41f5-b014-b51d1d699b99}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24 As Drawing.Bitmap
        Get
            Return My.Resources.kissing_01
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        ' Each branch lists the neighbour indices of one vertex. Branch order must match the order
        ' of the vertex list, because branch position is used as the vertex index.
        pManager.AddIntegerParameter("Graph", "G", "A graph describing which node is connected to which other nodes", GH_ParamAccess.tree)
        pManager.AddPointParameter("Vertices", "GV", "Graph vertices (points representing nodes in space)", GH_ParamAccess.list)
        pManager.AddGenericParameter("Attributes", "Att", "A list of lists containing name, area and color attributes of the disks", GH_ParamAccess.list)
        pManager.AddNumberParameter("Attraction Strength", "St_Atr", "Strength of attraction forces. Do not change this unless you exactly know what you are doing!", GH_ParamAccess.item, 0.25)
        pManager.AddNumberParameter("Repulsion Strength", "St_Rep", "Strength of repulsion forces. Do not change this unless you exactly know what you are doing!", GH_ParamAccess.item, 1.4)
        pManager.AddNumberParameter("Convergence Tolearnce", "Tol", "How much error you would tolerate for considering a drawing converged/relaxed Do not change this unless you exactly know what you are doing!", GH_ParamAccess.item, 0.001)
        pManager.AddIntegerParameter("Maximum Iterations", "It_#", "Maximum number of iterations (recursions) you allow this algorithm to perform", GH_ParamAccess.item, 4000)
        pManager.AddBooleanParameter("Active", "Act", "Do you want this to perform any operation? If so, set it to true or false otherwise.", GH_ParamAccess.item, False)


        ' Inputs 3 to 6 fall back to their registered defaults when left unconnected.
        pManager(3).Optional = True
        pManager(4).Optional = True
        pManager(5).Optional = True
        pManager(6).Optional = True
    End Sub


    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddPointParameter("New Graph Vertices", "NGV", "A set of new vertices on which a neat coin/kissing disk drawing can be drawn", GH_ParamAccess.list)
        pManager.AddIntegerParameter("Iteration count", "Count", "How many iterations (recusrions) have happend?", GH_ParamAccess.item)
    End Sub


    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        ' initialize some variables 
        Dim Vertices As New List(Of Point3d) 'List of points represending all nodes
        Dim GraphTree As GH_Structure(Of GH_Integer) = Nothing 'Graph is a tree of edges running betweeen nodes
        Dim Attributes As New List(Of GH_ObjectWrapper) 'illustrates a list of lists with attributes on: code, area and color

        Dim NewVertices As List(Of Point3d)
        Dim AreaIn As New List(Of Double)
        Dim Repeat As Boolean


        'feeding data into the empty value vaiables by previously initialized get-data functions.
        If DA.GetDataTree(0, GraphTree) _
            And DA.GetDataList(1, Vertices) _
            And DA.GetDataList(2, Attributes) Then



            'Translating NetGHtree to graph
            Dim Graph As New List(Of List(Of Integer))
            ' Paths are taken in tree order, so an empty branch still keeps its slot as a vertex
            ' with no neighbours.
            For Each path As GH_Path In GraphTree.Paths
                Dim newlist As New List(Of Integer)
                For Each item As GH_Integer In GraphTree.Branch(path)
                    newlist.Add(item.Value)
                Next
                Graph.Add(newlist)
            Next


            Dim AttractionStrength As Double 'scales the pull of each link on its two disks.
            Dim RepulsionStrength As Double 'scales the push between overlapping disks.
            Dim ConvergenceTolerance As Double 'total movement below which the drawing counts as relaxed.
            Dim MaxIterations As Integer 'Picks out the number of iterations we desire the springs to reach equilibrium.

            'input values, or their registered defaults
            DA.GetData(3, AttractionStrength)
            DA.GetData(4, RepulsionStrength)
            DA.GetData(5, ConvergenceTolerance)
            DA.GetData(6, MaxIterations)

            'Activation value for deciding on result print
            Dim Active As Boolean = False 'by default, the activation is set to False mode.
            ' With Active False the loop below still runs one pass, but its result is dropped and
            ' the input vertices are passed through.
            DA.GetData(7, Active)

            'The vertex positions that the last pass started from.
            Dim PassVertices As New List(Of Point3d)

            'initializing collections for deeper evaluation
            AreaIn = Attributes.Item(1).Value
            ' AreaIn holds one area per vertex, so the area list must be at least as long as the
            ' graph.
            If Vertices.Count = 0 Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "something went wrong! there are no vertices to operate on!")
            Else
                'iterate forces

                NewVertices = Vertices
                ' The count output receives the zero-based index of the last pass. Three passes
                ' report 2.
                Dim i As Integer = 0
                ' The loop stops on convergence, on Active False, or once i passes MaxIterations.
                ' With the default of 4000 that allows up to 4001 passes.
                Do
                    ' Result_Force gives NewVertices a new list, so PassVertices keeps the positions
                    ' each pass starts from.
                    If Active Then PassVertices = NewVertices
                    DA.SetData(1, i)
                    ' Both force sets are built from the same positions before any vertex moves,
                    ' so the update does not depend on vertex order.
                    Result_Force(NewVertices, SpringForce(Graph, NewVertices, AreaIn, AttractionStrength), RepulsionForce(Graph, NewVertices, AreaIn, RepulsionStrength), ConvergenceTolerance, NewVertices, Repeat)
                    i += 1
                Loop Until Repeat = False Or Active = False Or i > MaxIterations

                If Active Then
                    DA.SetDataList(0, PassVertices)
                Else
                    DA.SetDataList(0, Vertices)
                End If

            End If

            'end of IF
        End If


    End Sub
    ''''''''''' FORCE DIRECTED ALGORITHM '''''''''''''''''
    'FORCE DIRECTED ALGORITHM : Sub-routine for forces- They are accurately codded as objects in order to increase the performance of error-detection.
    'Result_Force computing the summations of attractive forces and coult-mobile repulsion forces can be done here.     
    'Bear in mind that performance always depends on getting all vairable names be sectioned from one another. 
    'This is more important when we point to something in Grasshopper.
    Public Sub Result_Force(Vertices As List(Of Point3d), Att_Force As List(Of List(Of Vector3d)), Rep_Force As List(Of List(Of Vector3d)), Tolerance As Double, ByRef NewVertices As List(Of Point3d), ByRef Repeat As Boolean)
        ' On empty or missing force sets (a zero strength gives none) or zero tolerance,
        ' NewVertices and Repeat keep their values. On the first pass Repeat is still False, so
        ' the loop ends.
        If Vertices.Count = 0 OrElse Att_Force Is Nothing OrElse Rep_Force Is Nothing OrElse Att_Force.Count = 0 OrElse Rep_Force.Count = 0 OrElse Tolerance = 0 Then
            Exit Sub
        Else
            ' Both force matrices are read as square, with one row and one column per vertex.
            Dim FinalIndex As Integer = Vertices.Count - 1
            'we don't iterate inside the loop to not to reveal the interference between relaxing springs that takes place before the foces come to act
            Dim ForceMatched As New List(Of List(Of Vector3d))
            Dim ForcedVertices As New List(Of Point3d)
            Dim TotalLength_TotalForce As Double

            'first we match all attractive and repulsive forces by adding them algebraically.
            For index_Vertices As Integer = 0 To FinalIndex
                ForceMatched.Add(New List(Of Vector3d))
                For index_V_Targeted As Integer = 0 To FinalIndex
                    ' A pair contributes nothing only when neither force vector is valid.
                    If Not Att_Force(index_Vertices)(index_V_Targeted).IsValid And Not Rep_Force(index_Vertices)(index_V_Targeted).IsValid Then
                        ForceMatched(index_Vertices).Add(New Vector3d(0, 0, 0))
                    Else
                        ForceMatched(index_Vertices).Add(Vector3d.Add(Att_Force(index_Vertices)(index_V_Targeted), Rep_Force(index_Vertices)(index_V_Targeted)))
                    End If
                Next
            Next

            'then we add forces together in order to produce total force acting on each vertex.
            For index_Vertices As Integer = 0 To FinalIndex
                Dim TotalForce_VINDEXED As New Vector3d
                For index_V_Targeted As Integer = 0 To FinalIndex
                    ' The row sum is the net force on this vertex from all others.
                    TotalForce_VINDEXED = ForceMatched(index_Vertices)(index_V_Targeted) + TotalForce_VINDEXED
                Next

                'adding forces to the final set of vertices.
                ForcedVertices.Add(Vertices(index_Vertices) + TotalForce_VINDEXED)

                'computing the total resultant of the combined forces acting on the every vertex by adding them together.
                TotalLength_TotalForce += TotalForce_VINDEXED.Length
            Next

            ' The caller's input list is replaced, not modified.
            NewVertices = ForcedVertices

            'compared this value with the maximum tolerance passed to this method by the user.
            'In case the allowed range is exceeded, the new set of vertices must be fed into the sub-routine for another iteration.
            Repeat = TotalLength_TotalForce > Tolerance

        End If

    End Sub
    'this method describes the summation of inverse linear force involved if the edges that connect each and every pair of spaces to each other.
    'this method takes into account that in describing the linear forces, excesss areas as compared to requirements should not be calculated.
    Public Function SpringForce(G As List(Of List(Of Integer)), GV As List(Of Point3d), Area As List(Of Double), ByVal ST_Att As Double) As List(Of List(Of Vector3d))
        ' Returns Nothing when any input is empty or the strength is zero.
        If Not G.Count = 0 And Not Area.Count = 0 And Not GV.Count = 0 And Not ST_Att = 0 Then
            Dim RadiusOfBranches As New List(Of Double)
            Dim SpringF As New List(Of List(Of Vector3d))
            ' The graph count sets the size, so GV and Area need at least as many items as G.
            Dim FinalIndex As Integer = G.Count - 1
            'the first thing to do here is to make sure that eahc area uses its own radius for being compared with the length of edges,
            'calculating r from the given areas for each of them : = the start number of while below
            For index As Integer = 0 To FinalIndex
                ' This is the radius of a disk with the given area. An area of 100 gives about
                ' 5.64.
                RadiusOfBranches.Add(Math.Sqrt(Area(index) / Math.PI))
            Next

            For index_G As Integer = 0 To FinalIndex
                SpringF.Add(New List(Of Vector3d))
                'we go around the list of all vertices in G that have connections with some other nodes
                For V_Target As Integer = 0 To FinalIndex
                    'we are looking to find only one space at a time, so we should check that.
                    'no matter how many instances a index(graph) is containing, those entries which contain the desired graph are of interest to be picked up.
                    If G(index_G).Contains(V_Target) Then
                        'Item in an instance of a parent [list index_G] which contains the [connection to] desired graph index
                        Dim Element As New Line(GV(index_G), GV(V_Target)) 'makes the line instance 
                        Dim F_Spring As Double 'is assigned a number to pass the magnitude of the spring force 
                        ' The force is proportional to the gap between the disk edges. Centres 12
                        ' apart with radii 5.64 each leave a 0.72 gap, which times 0.25 gives
                        ' 0.18.
                        F_Spring = ST_Att * (Element.Length - (RadiusOfBranches(index_G) + RadiusOfBranches(V_Target)))
                        ' Springs only pull disks that are apart; overlap is left to
                        ' RepulsionForce. A positive force implies a nonzero length, so Unitize
                        ' has a direction to work with.
                        If F_Spring > 0 Then
                            ' Direction points from this vertex toward its neighbour, so a
                            ' positive force moves the vertex toward it.
                            Dim Direction As Vector3d = Element.Direction
                            Direction.Unitize()
                            SpringF(index_G).Add(F_Spring * Direction)
                        Else
                            SpringF(index_G).Add(New Vector3d(0, 0, 0))
                        End If
                    Else
                        SpringF(index_G).Add(New Vector3d(0, 0, 0))
                    End If
                Next
            Next
            Return SpringF
        Else
            Return Nothing
        End If
    End Function
    'directly like the sub-routine above, this method describes the summation of disk-retrictive repulsive force which takes place as a result of vertices approaching one another at distances less than
    'required by summation of their minimum areas.
    Public Function RepulsionForce(G As List(Of List(Of Integer)), GV As List(Of Point3d), Area As List(Of Double), ByVal St_Rep As Double) As List(Of List(Of Vector3d))
        If Not G.Count = 0 And Not Area.Count = 0 And Not GV.Count = 0 And Not St_Rep = 0 Then
            Dim RadiusOfBranches As New List(Of Double)
            Dim RepulsionF As New List(Of List(Of Vector3d))
            Dim FinalIndex As Integer = G.Count - 1
            'the first thing to do here is to make sure that eahc area uses its own radius for being compared with the length of edges,
            'calculating r from the given areas for each of them : = the start number of while below
            For index As Integer = 0 To FinalIndex
                RadiusOfBranches.Add(Math.Sqrt(Area(index) / Math.PI))
            Next

            For index_G As Integer = 0 To FinalIndex
                RepulsionF.Add(New List(Of Vector3d))
                'we go around the list of all vertices in G that have connections with some other nodes
                For V_Target As Integer = 0 To FinalIndex
                    'no matter how many instances a index(graph) is containing, those entries which contain the desired graph are of interest to be picked up.

                    'Item in an instance of a parent [list index_G] which contains the [connection to] desired graph index
                    Dim Element As New Line(GV(index_G), GV(V_Target)) 'makes the line instance 
                    Dim F_Repulsion As Double 'is assigned a number to pass the magnitude of the spring force 
                    ' This value is negative by the depth of overlap and zero when the disks just
                    ' touch.
                    F_Repulsion = Element.Length - (RadiusOfBranches(index_G) + RadiusOfBranches(V_Target))
                    If F_Repulsion <= 0 Then
                        Dim Direction As Vector3d = Element.Direction
                        Direction.Unitize()
                        ' Squaring drops the sign, and the negation points the push away from the
                        ' other vertex. An overlap of 1 with strength 1.4 moves the vertex back by
                        ' 1.4. Exact touching gives a zero push.
                        RepulsionF(index_G).Add(-(St_Rep * F_Repulsion ^ 2) * Direction)
                    Else
                        RepulsionF(index_G).Add(New Vector3d(0, 0, 0))
                    End If
                Next
            Next
            Return RepulsionF
        Else
            Return Nothing
        End If
    End Function


    Protected Overrides ReadOnly Property HelpDescription As String
        Get
            Return "This algorithm finds a ste of relax locations for the vertices by considering graph links as springs, applying attractive forces and repulsion between disks when they get closer than their boundaries. This is referred to as 'force-Directed graph drawing algorithm'. The two strength values correspond to attarctive forces and repulsive forces. The tolerance value is for stoping the recursion when the disks are not interfereing more than the tolerated amount of error. Do not tweak these parameters unless you exactly understand this phiscial simulation. you can consider them as advanced settings!"

        End Get
    End Property


    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)
    End Sub

End Class
