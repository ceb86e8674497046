Imports Grasshopper
Imports Rhino.Geometry
Imports SpaceSyntaxDesign_GH
Imports Xunit

''' <summary>The graph measures and the attribute lists: Integration, Entropy, Control, Choice, Diff, LOL, PRGM.</summary>
Public Class AnalysisTests
    ''' <summary>
    ''' Each {i} starts the neighbour list of space i, and every link is listed from both ends.
    ''' Spaces 0, 1, 3 and 2 form a ring, and space 4 hangs off space 3, so the depths from space 0
    ''' run 0 1 1 2 3.
    ''' </summary>
    Const House As String = "{0} 1 2 {1} 0 3 {2} 0 3 {3} 1 2 4 {4} 3"

    <Fact>
    Public Sub EveryComponentLoadsWithItsIcon()
        Dim nickNames As String() = {"NodeLinkGraph", "NEWS_Graph", "ALG", "Integration", "Entropy", "Control", "Choice", "Diff",
                                     "ForceDirectedDrawing", "JustifiedGraph", "Dimensionless", "Relocate", "LOL", "PRGM", "Pie"}
        ' Each line creates a component under the name ck. The printout then holds one line per
        ' component, ending with its category and icon size.
        Dim printed = Run(nickNames.Select(Function(nick, k) $"c{k} = {nick}").ToArray)
        Assert.Equal(15, printed.Where(Function(l) l.EndsWith(") icon 24x24")).Count)
        ' The nickname NodeLinkGraph yields a component that prints itself as GraphFromNodes&Links
        ' under SpaceSyntax > GRep.
        Assert.Contains("c0 = GraphFromNodes&Links (SpaceSyntax > GRep) icon 24x24", printed)
    End Sub

    <Fact>
    Public Sub IntegrationGivesAsymmetryIntegrationColoursAndTags()
        Dim printed = Run("i = Integration", "i.G = " & House)
        ' Row i holds the fewest steps from space i. Row 0 totals 7, so the mean depth is 7/4 =
        ' 1.75 and RA = 2(1.75 - 1)/(5 - 2) = 0.5.
        Assert.Contains("i.DT = {0} 0 1 1 2 3 {1} 1 0 2 1 2 {2} 1 2 0 1 2 {3} 2 1 1 0 1 {4} 3 2 2 1 0", printed)
        Assert.Contains("i.RA = 0.5 0.3333 0.3333 0.1667 0.6667", printed)
        ' Itg times RA is 0.352 for every space here. Space 3 has the lowest RA, 0.1667, so it
        ' gets the highest Itg, 0.352/0.1667 = 2.112.
        Assert.Contains("i.Itg = 0.704 1.056 1.056 2.112 0.528", printed)
        ' The highest Itg is drawn pure red and the lowest white, and the rest fall between, so
        ' 1.056 comes out yellow.
        Assert.Contains("i.ICol = #FFFFDF #FFFF42 #FFFF42 #FF0000 #FFFFFF", printed)
        ' Each tag is the space index and its Itg rounded to three decimals.
        Assert.Contains("i.ITag = ""0: 0.704"" ""1: 1.056"" ""2: 1.056"" ""3: 2.112"" ""4: 0.528""", printed)
    End Sub

    <Fact>
    Public Sub AStarCentreHasInfiniteIntegrationAndNoColoursOrTags()
        ' The centre's depths 0 1 1 1 give a mean depth of 1 and an RA of 0, so its Itg divides by
        ' zero. Each leaf has RA 2/3 and Itg 0.5.
        Dim printed = Run("i = Integration", "i.G = {0} 1 2 3 {1} 0 {2} 0 {3} 0")
        Assert.Contains("i.Itg = Infinity 0.5 0.5 0.5", printed)
        ' With an infinite value among the results, colours and tags come out empty while Itg is
        ' still printed.
        Assert.Contains("i.ICol =", printed)
        Assert.Contains("i.ITag =", printed)
    End Sub

    <Fact>
    Public Sub EntropyReadsTheDepthsOfIntegration()
        ' Entropy is fed the graph together with the depth table and depth map that Integration
        ' prints for it.
        Dim printed = Run("i = Integration", "i.G = " & House, "e = Entropy", "e.G = " & House, "e.DT = i.DT", "e.DM = i.DM")
        Assert.Contains("e.En = 1.4575 1.0575 1.0575 0.9066 1.4575", printed)
        Assert.Contains("e.ETag = ""0: 1.458"" ""1: 1.058"" ""2: 1.058"" ""3: 0.907"" ""4: 1.458""", printed)
    End Sub

    <Fact>
    Public Sub EntropyOfASingleRowOrOfADepthTableShorterThanTheGraphIsAnError()
        ' e has one space linked to itself and a bare 0 as its depth table. s gives only two depth
        ' rows for the five-space House.
        Dim printed = Run("e = Entropy", "e.G = {0} 0", "e.DT = 0", "e.DM = 0",
                          "i = Integration", "i.G = " & House, "s = Entropy", "s.G = " & House, "s.DT = {0} 0 1 {1} 1 0", "s.DM = i.DM")
        ' When the inputs don't agree, the output is printed empty and the error is reported under
        ' the component's name.
        Assert.Contains("e.En =", printed)
        Assert.Contains(printed, Function(l) l.StartsWith("e: Error: The combination of the input graph, the depth table and depth-map does not make sense."))
        Assert.Contains(printed, Function(l) l.StartsWith("s: Error: The combination of the input graph, the depth table and depth-map does not make sense."))
    End Sub

    <Fact>
    Public Sub ControlSumsTheShareOfEachNeighbour()
        ' Each space sums 1/degree over its neighbours. Space 1 has neighbours 0 (degree 2) and 3
        ' (degree 3), so 1/2 + 1/3 = 0.8333.
        Dim printed = Run("c = Control", "c.G = " & House)
        Assert.Contains("c.Ctrl = 1 0.8333 0.8333 2 0.3333", printed)
        ' Grey runs from black at the lowest Control (0.3333) to white at the highest (2). A value
        ' of 1 lies 0.4 of the way, and 0.4*255 = 102 = #66.
        Assert.Contains("c.CCol = #666666 #4C4C4C #4C4C4C #FFFFFF #000000", printed)
    End Sub

    <Fact>
    Public Sub ChoiceCountsTheShortestPathsThroughEachSpace()
        Dim printed = Run("ch = Choice", "ch.G = " & House)
        ' Every ordered pair, including a space with itself, lists all of its shortest walks. From
        ' 0 to 3 there are two, one through 1 and one through 2.
        Assert.Contains(printed, Function(l) l.StartsWith("ch.Paths = {0;0} 0,0 {0;1} 0,1 {0;2} 0,2 {0;3} 0,1,3 0,2,3 {0;4} 0,1,3,4 0,2,3,4 {1;0} 1,0"))
        ' Choice counts the listed walks a space lies on. Space 4 lies on the 4 walks between 0
        ' and 4, the 6 walks to and from 1, 2 and 3, and the walk 4,4: 11 in all.
        Assert.Contains("ch.Choice = 15 15 15 21 11", printed)
        Assert.Contains("ch.ChTag = ""0: 15"" ""1: 15"" ""2: 15"" ""3: 21"" ""4: 11""", printed)
    End Sub

    <Fact>
    Public Sub DifferenceFactorOfTheRelativeAsymmetries()
        ' Diff reduces the five RA values that Integration gives for House to a single factor.
        Assert.Contains("d.DF = 0.6784", Run("i = Integration", "i.G = " & House, "d = Diff", "d.RA = i.RA"))
    End Sub

    <Fact>
    Public Sub TheProgrammeListsEachSpaceOfTheAttributes()
        ' LOL gathers labels, areas and colours into the three branches of Att. PRGM reads that
        ' list back as colours and per-space tags.
        Dim printed = Run("l = LOL", "l.T = Hall Kitchen", "l.A = 37.4 13", "l.C = Red Blue", "p = PRGM", "p.Att = l.Att")
        Assert.Contains("l.Att = [Hall Kitchen] [37.4 13] [Red Blue]", printed)
        Assert.Contains("p.C = Red Blue", printed)
        Assert.Contains("p.T = ""0: Hall, 38sqm"" ""1: Kitchen, 12sqm""", printed)
    End Sub

    <Fact>
    Public Sub BreadthFirstSearchGivesFewestStepDepths()
        ' 0-1-2 in a row with 1 listing 0 twice and itself; 3 is unreached.
        Dim graph As New List(Of List(Of Integer)) From {New List(Of Integer) From {1}, New List(Of Integer) From {0, 0, 1, 2},
                                                       New List(Of Integer) From {1}, New List(Of Integer)}
        Dim order As List(Of Integer) = Nothing, levels As DataTree(Of Integer) = Nothing, depths As List(Of Integer) = Nothing
        ' BFS_All_V fills order, levels and depths through its arguments, which start as Nothing.
        Call New Integration().BFS_All_V(graph, 0, order, levels, depths)
        ' Repeated and self entries in space 1's list add no extra visit, so each reached space
        ' appears once.
        Assert.Equal({0, 1, 2}, order)
        ' Unreached space 3 keeps depth 0, the same as the origin, so a 0 alone does not show that
        ' a space was reached.
        Assert.Equal({0, 1, 2, 0}, depths)
        Assert.Equal(3, levels.BranchCount)
        Assert.Equal({2}, levels.Branch(2))
    End Sub

    <Fact>
    Public Sub EqualValuesRemapToTheMiddleOfTheTarget()
        Dim equal As New List(Of Double) From {2, 2, 2}
        ' Equal values have no spread to scale, so each maps to the interval's midpoint, whichever
        ' way the interval runs.
        Assert.Equal({0.5, 0.5, 0.5}, New Integration().Remap(equal, New Interval(1, 0)))
        Assert.Equal({0.5, 0.5, 0.5}, New Entropy().Remap(equal, New Interval(0, 1)))
        Assert.Equal({0.5, 0.5, 0.5}, New Control().Remap(equal, New Interval(0, 1)))
        Assert.Equal({0.5, 0.5, 0.5}, New Choice().RemapInts(New List(Of Integer) From {2, 2, 2}, New Interval(0, 1)))
        ' On the reversed interval (1,0), the smallest value goes to 1 and the largest to 0.
        Assert.Equal({1, 0.5, 0}, New Integration().Remap(New List(Of Double) From {0.7, 1.0, 1.3}, New Interval(1, 0)))
    End Sub

    <Fact>
    Public Sub CompletePathsExtendWalksBackToTheOrigin()
        Dim choice As New Choice()
        Dim graph As New List(Of List(Of Integer)) From {New List(Of Integer) From {1, 2}, New List(Of Integer) From {0, 3},
                                                       New List(Of Integer) From {0, 3}, New List(Of Integer) From {1, 2}}
        Dim previous As New DataTree(Of Integer)
        ' BFS from space 0 on the ring 0-1-3-2 fills previous, which CompletePaths then takes with
        ' origin 0 and target 3.
        choice.BFS(graph, 0, Nothing, previous, Nothing)
        ' Each partial walk is extended back to the origin, so 1,3 becomes 0,1,3.
        Dim walks As List(Of String) = choice.CompletePaths(New List(Of String) From {"1,3", "2,3"}, 0, 3, previous)
        Assert.Contains("0,1,3", walks)
        Assert.Contains("0,2,3", walks)
        Assert.DoesNotContain(walks, Function(w) Not w.EndsWith(",3"))
    End Sub
End Class
