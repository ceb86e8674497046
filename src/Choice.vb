' Computes a betweenness-style choice count for every node of a graph given as a Grasshopper
' integer tree, where each branch lists the neighbour indices of one node in branch order.
' SolveInstance flattens that tree into an adjacency list and runs BFS from every node to record
' each node's shortest-path predecessors. It then hands the merged predecessor tree to AllWalks,
' which uses CompletePaths to expand it into every shortest walk as comma-separated node strings.
' NodeChoice counts, per node, how many of those walks contain it, and ChoiceReports turns the
' counts into labelled tags and greyscale colours through RemapInts and GreyColorGradient.
Imports System.Linq
Imports GH_IO.Serialization
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Gradient
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Geometry
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System
Imports System.Drawing
Imports System.Collections
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Math
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Collections

Public Class Choice
	Inherits GH_Component

	Sub New()
		MyBase.New("Choice Analysis",
				   "Choice",
				   "Performs Choice (Betweenness Centrality) analysis as described first in L. Freeman " +
	"'A set of measures of centrality based on betweenness' and later as a " +
	"'Global Dynamic' measure in 'Hiller, B, Burdett, R, Peponis, J and Penn, A 1987, Creating Life'. " +
	"Indicates how often a node (space) happens to be on a shortest path between other spaces; in other words," +
	" it measures 'the degree of choice each space represents (how likely it is to be passed through) on all shortest routes from all from all spaces to all other spaces in the system'.",
				   "SpaceSyntax",
				   "SpaceSyntaxMeasures")
		Message = "VER 2.6\JAN-18-2015"
	End Sub

	Public Overrides ReadOnly Property ComponentGuid() As Guid
		Get
			' Grasshopper identifies this component type in saved definitions by this GUID, so it
			' must stay unchanged.
			Return New Guid("{4d172a49-96a7-42a2-9eee-2b74214fe686}")
		End Get
	End Property

	Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
		Get
			Return My.Resources.Btw_01
		End Get
	End Property

	Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
		' Each branch of this tree is read as one node's neighbour list; node numbers are
		' positions in branch order, not the path indices themselves.
		pManager.AddIntegerParameter("Graph", "G", "A graph on which you want to perform this analysis", GH_ParamAccess.tree)
		pManager.AddGenericParameter("Attributes", "Att", "(Optional)Put labels, areas and colors" +
										" as an attribute LOL, if you want to get a legned for your analysis.", GH_ParamAccess.list)
		pManager(1).Optional = True
	End Sub

	Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
		pManager.AddTextParameter("ShortestPaths", "Paths", "Graph-Theoretical shortest paths between points (not related to their physical distance, but related to their depth or graph-theoretical distances. The paths are put in {Origin;Destination} branches.)", GH_ParamAccess.tree)
		pManager.AddNumberParameter("Choice/Betweenness", "Choice", "Indicates how often a node (space) happens to be on a shortest path between other spaces; in other words," +
			" it measures 'the degree of choice each space represents (how likely it is to be passed through) on all shortest routes from all from all spaces to all other spaces in the system'", GH_ParamAccess.list)
		pManager.AddColourParameter("ChoiceRelativeColors", "ChCol", "A list of relative colors linearly mapped from blue (little) to red (high) Control", GH_ParamAccess.list)
		pManager.AddTextParameter("ChoiceTags", "ChTag", "A list of tags (space names/indices) for making a legend using the legend component (a native GH component)", GH_ParamAccess.list)
	End Sub

	Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
		Dim G As New Grasshopper.Kernel.Data.GH_Structure(Of GH_Integer)
		' Without a graph the solve stops here and no outputs are set.
		If Not DA.GetDataTree(Of GH_Integer)(0, G) Then Return
		Dim ConnList As List(Of List(Of Integer)) = New List(Of List(Of Integer))
		Dim Att As New List(Of GH_ObjectWrapper)
		Dim TxtChoice As New List(Of String)
		Dim ChCol As List(Of System.Drawing.Color)
		Dim ChTag As List(Of String)
		Dim Choice As List(Of Integer)
		'create the graph list
		For Each p As GH_Path In G.Paths
			Dim pth As List(Of Integer) = New List(Of Integer)
			For Each o As GH_Integer In G.Branch(p)
				pth.Add(o.Value)
			Next
			ConnList.Add(pth)
		Next
		'Perform shortest path algorithm
		Dim Tpaths As Grasshopper.DataTree(Of Integer) = New Grasshopper.DataTree(Of Integer)
		' One BFS runs per node i, and each run writes only branches {i,j}, so merging into Tpaths
		' never mixes data from different origins.
		For i As Integer = 0 To ConnList.Count - 1
			Dim TrvrsOrdr As New List(Of Integer)
			Dim TrvrsGraph As New Grasshopper.DataTree(Of Integer)
			Dim TrvrsDepth As New List(Of Integer)
			BFS(ConnList, i, TrvrsOrdr, TrvrsGraph, TrvrsDepth)
			For Each p As GH_Path In TrvrsGraph.Paths
				Tpaths.EnsurePath(p)
				Tpaths.Branch(p).AddRange(TrvrsGraph.Branch(p))
			Next
		Next
		' WalkTree has one {origin,destination} branch per pair, holding every shortest walk as a
		' string such as "0,1,2".
		Dim WalkTree As Grasshopper.DataTree(Of String) = AllWalks(Tpaths)
		DA.SetDataTree(0, WalkTree)
		'Perform Event Node calculation and report
		Choice = NodeChoice(ConnList, WalkTree)
		DA.SetDataList(1, Choice)
		' When attributes are supplied, the first item's value is taken as the tag list; otherwise
		' the node indices themselves serve as tags.
		If DA.GetDataList(Of GH_ObjectWrapper)(1, Att) Then
			TxtChoice = Att(0).Value
		Else
			For i As Integer = 0 To ConnList.Count - 1
				TxtChoice.Add(i)
			Next
		End If
		ChCol = New List(Of Color)
		ChTag = New List(Of String)
		ChoiceReports(Choice, TxtChoice, ChCol, ChTag)
		DA.SetDataList(2, ChCol)
		DA.SetDataList(3, ChTag)
	End Sub

	Sub ChoiceReports(ByVal Choice As List(Of Integer), ByVal tags As List(Of String), ByRef ChCol As List(Of Color), ByRef ChTag As List(Of String))
		' With zero or one count there is nothing to compare, so the colour and tag outputs stay
		' as the empty lists the caller created.
		If Choice.Count <= 1 Then
			Exit Sub
		Else
			Dim Report As New List(Of String)
			Dim NmCh As New List(Of Double)
			For i As Integer = 0 To Choice.Count - 1
				' Each tag reads "label: value", where the value is the node's count rounded to
				' three decimals.
				NmCh.Add(0.001 * Math.Round(1000 * Choice(i)))
				Report.Add(String.Format("{0}: {1}", tags(i), NmCh(i)))
			Next
			ChTag = Report
			Dim NColr = New List(Of System.Drawing.Color)
			' Counts are stretched to 0..1 before colouring, so counts 2, 4 and 6 become 0, 0.5
			' and 1: the two ends and the middle of the greyscale gradient.
			NColr.AddRange(GreyColorGradient(RemapInts(Choice, New Interval(0, 1))))
			ChCol = NColr
		End If
	End Sub

	''' <summary>
	''' Breadth-first search from StartNode that records, for every node j, all predecessors lying
	''' on some shortest path from StartNode to j, in branch {StartNode,j}. The first visit to a
	''' node fixes its depth. A later edge from a node exactly one level shallower adds that node as
	''' a further predecessor, so nodes with several shortest routes keep several entries. Results
	''' reach the ByRef arguments only when StartNode is a valid index.
	''' </summary>
	Public Sub BFS(Graph As List(Of List(Of Integer)), StartNode As Integer, ByRef TraversalOrder As List(Of Integer), ByRef TraversalGraph As Grasshopper.DataTree(Of Integer), ByRef TraversalDepth As List(Of Integer))
		If Graph IsNot Nothing And StartNode < Graph.Count Then
			Dim TraversalList As List(Of Integer) = New List(Of Integer)
			Dim DepthList(Graph.Count - 1) As Integer
			Dim TraversalTree As Grasshopper.DataTree(Of Integer) = New Grasshopper.DataTree(Of Integer)
			For j As Integer = 0 To Graph.Count - 1
				' Every destination gets a branch, even an unreachable one, so unreachable pairs
				' later appear as empty branches.
				TraversalTree.EnsurePath(New GH_Path({StartNode, j}))
			Next
			' The origin's own branch holds itself, which AllWalks later turns into the one-node
			' walk "s,s".
			TraversalTree.Branch(New GH_Path({StartNode, StartNode})).Add(StartNode)
			Dim CurrentNode As Integer
			Dim bfsQ As Queue = New Queue
			CurrentNode = StartNode
			DepthList(CurrentNode) = 0
			TraversalList.Add(CurrentNode)
			bfsQ.Enqueue(CurrentNode)
			Do While bfsQ.Count > 0
				CurrentNode = bfsQ.Dequeue()
				For Each neighbor As Integer In Graph(CurrentNode)
					' TraversalList doubles as the visited set; DepthList keeps 0 for nodes that
					' are never reached.
					If Not TraversalList.Contains(neighbor) Then
						TraversalList.Add(neighbor)
						DepthList(neighbor) = DepthList(CurrentNode) + 1
						bfsQ.Enqueue(neighbor)
						TraversalTree.Branch(New GH_Path({StartNode, neighbor})).Add(CurrentNode)
					ElseIf DepthList(neighbor) = DepthList(CurrentNode) + 1 Then
						TraversalTree.Branch(New GH_Path({StartNode, neighbor})).Add(CurrentNode)
					End If
				Next
			Loop
			TraversalOrder = TraversalList
			TraversalDepth = DepthList.ToList
			TraversalGraph = TraversalTree
		End If
	End Sub
	''' <summary>
	''' Turns the predecessor tree into full shortest walks per {origin,destination} branch. Each
	''' predecessor p of destination i first becomes the two-step string "p,i", and CompletePaths
	''' prepends predecessors until the walks reach the origin. For the path graph 0-1-2 with origin
	''' 0, branch {0,2} holds 1, which gives "1,2" and is completed to "0,1,2".
	''' </summary>
	Public Function AllWalks(Previous As Grasshopper.DataTree(Of Integer)) As Grasshopper.DataTree(Of String)
		If Previous Is Nothing Then Return Nothing
		Dim LastSteps As Grasshopper.DataTree(Of String) = New Grasshopper.DataTree(Of String)
		Dim CompleteWalks As Grasshopper.DataTree(Of String) = New Grasshopper.DataTree(Of String)
		Dim Current As Integer = Nothing
		Dim i As Integer = Nothing
		Dim Num As Integer = 0
		' Num is the highest destination index; because BFS ensures a branch for every
		' destination, the loops below cover all node pairs.
		For Each q As GH_Path In Previous.Paths
			Dim r As Integer() = q.Indices
			Num = Math.Max(r(1), Num)
		Next
		For Current = 0 To Num
			For i = 0 To Num
				If Previous.PathExists({Current, i}) Then
					LastSteps.EnsurePath({Current, i})
					CompleteWalks.EnsurePath({Current, i})
					For Each node As Integer In Previous.Branch({Current, i})
						LastSteps.Branch({Current, i}).Add(String.Join(",", {node, i}.ToList))
					Next
					Dim g As List(Of String) = LastSteps.Branch({Current, i})
					Dim Completed As List(Of String) = CompletePaths(g, Current, i, Previous)
					Dim UniqueWalks As New List(Of String)
					For z As Integer = 0 To Completed.Count - 1
						' Completion can return the same walk several times as well as partial
						' walks, so only distinct strings that start at the origin are kept.
						If Not UniqueWalks.Contains(Completed(z)) And CInt(Completed(z).Split(",")(0)) = Current Then
							UniqueWalks.Add(Completed(z))
						End If
					Next
					CompleteWalks.Branch({Current, i}).AddRange(UniqueWalks)
				End If
			Next
		Next
		AllWalks = CompleteWalks
	End Function
	''' <summary>
	''' Extends walks backwards by recursion. If every walk already contains the origin, the list is
	''' returned as it is. Otherwise each walk not starting at the origin is replaced by one copy
	''' per predecessor of its first node, read from branch {Origin, firstNode}. The new list is
	''' then completed again and its result appended. In the 0-1-2 example, ["1,2"] becomes
	''' ["0,1,2"], the recursive call returns that list unchanged, and the output holds that walk
	''' twice.
	''' </summary>
	Public Function CompletePaths(ByVal inpaths As List(Of String), Origin As Integer, Destination As Integer, ByVal Previous As Grasshopper.DataTree(Of Integer)) As List(Of String)
		Dim outpaths As New List(Of String)
		Dim AllReachOrigin As Boolean
		AllReachOrigin = True
		For Each path As String In inpaths
			AllReachOrigin = path.Split(",").Contains(CStr(Origin)) And AllReachOrigin
		Next
		If AllReachOrigin = True Then
			Return inpaths
		Else
			For Each path As String In inpaths
				Dim W As New List(Of Integer)
				For Each po As String In path.Split(",")
					W.Add(CInt(po))
				Next
				Dim FirstNode As Integer = W(0)
				' A walk that already starts at the origin is copied, and the loop over the
				' remaining inputs ends.
				If FirstNode = Origin Then
					outpaths.Add(path)
					Exit For
				Else
					For Each p As Integer In Previous.Branch(New Integer() {Origin, FirstNode})
						Dim WW As New List(Of Integer)
						WW.AddRange(W)
						WW.Insert(0, p)
						outpaths.Add(String.Join(",", WW))
					Next
				End If
			Next
			outpaths.AddRange(CompletePaths(outpaths, Origin, Destination, Previous))
			Return outpaths
		End If
	End Function
	''' <summary>
	''' For each node i, counts the walks across all branches in which i appears as one of the
	''' comma-separated entries. Endpoints count too, so in the 0-1-2 example node 1 is counted in
	''' every walk that starts at it, ends at it or passes through it. Returns Nothing if either
	''' input is missing.
	''' </summary>
	Public Function NodeChoice(ByVal G As List(Of List(Of Integer)), ByVal Walks As Grasshopper.DataTree(Of String)) As List(Of Integer)
		If G Is Nothing Or Walks Is Nothing Then
			Return Nothing
		End If
		Dim walkList As List(Of String) = Walks.AllData
		Dim NC As New List(Of Integer)
		For i As Integer = 0 To G.Count - 1
			Dim SNC As Integer = 0
			For Each w As String In walkList
				' Splitting before comparing keeps node 1 from matching inside an entry such as
				' 12.
				If w.Split(",").ToList.Contains(CStr(i)) Then
					SNC = SNC + 1
				End If
			Next
			NC.Add(SNC)
		Next
		Return NC
	End Function
	''' <summary>
	''' Linearly maps the integers from their own min..max range onto TD. If all values are equal,
	''' the range has zero length and every value maps to the middle of TD, for example 0.5 for
	''' 0..1.
	''' </summary>
	Public Function RemapInts(x As List(Of Integer), TD As Interval) As List(Of Double)
		If x Is Nothing Or x.Count = 0 Then
			Return Nothing
		End If
		Dim R As New List(Of Double)
		Dim a As Integer() = x.ToArray
		Dim d As Interval = New Interval(a.Min, a.Max)
		If d.Length = 0 Then
			For Each o As Double In x
				R.Add(TD.Length / 2 + TD.T0)
			Next
		Else
			For Each o As Double In x
				R.Add(((o - d.T0) / d.Length) * TD.Length + TD.T0)
			Next
		End If
		Return R
	End Function
	''' <summary>
	''' Looks up each value, expected in 0..1, on Grasshopper's greyscale gradient, interpolating
	''' linearly between its stops.
	''' </summary>
	Public Function GreyColorGradient(ByVal x As List(Of Double)) As List(Of System.Drawing.Color)
		If x Is Nothing Then
			Return Nothing
		End If
		Dim g As GH_Gradient = GH_Gradient.GreyScale
		g.Linear = True
		Dim S As New List(Of System.Drawing.Color)
		For i As Integer = 0 To x.Count - 1
			S.Add(g.ColourAt(x(i)))
		Next
		Return S
	End Function

	Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure
		Get
			Return GH_Exposure.tertiary
		End Get
	End Property

	Protected Overrides ReadOnly Property HelpDescription As String
		Get
			Return "This component can work without any attributes."
		End Get
	End Property

	Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As ToolStripDropDown)
		MyBase.AppendAdditionalComponentMenuItems(menu)
	End Sub
	''' <summary>
	''' Plain holder of one directed link as an origin and destination index pair.
	''' </summary>
	Public Class GraphLink
		Private Link_From As Integer
		Private Link_To As Integer
		Public Sub New(ByVal Origin As Integer, ByVal Destination As Integer)
			Me.Link_From = Origin
			Me.Link_To = Destination
		End Sub
		Public Property Origin As Integer
			Get
				Return Me.Link_From
			End Get
			Set(ByVal value As Integer)
				Me.Link_From = value
			End Set
		End Property
		Public Property Destination As Integer
			Get
				Return Me.Link_To
			End Get
			Set(ByVal value As Integer)
				Me.Link_To = value
			End Set
		End Property
	End Class
End Class
