' Stand-in for Grasshopper's canvas: the host that loads the plug-in, places its components,
' feeds their inputs, solves them and prints their outputs, runtime messages and preview draw
' calls. A definition holds one statement a line (../shared/canvas.md).
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Rhino.Display
Imports Rhino.Geometry

''' <summary>
''' Loads every concrete component type from the plug-in assembly, then reads the definition line by
''' line, either placing a component or setting an input from a wire or typed values, and returns 1
''' at the first bad line. After that it solves each component and prints its outputs, its runtime
''' messages by level and its preview draw calls.
''' </summary>
Public Module Canvas

    Public Function Main(args As String()) As Integer
        Return Run(File.ReadAllLines(args(0)), Console.Out)
    End Function

    Private Class PreviewArgs
        Implements IGH_PreviewArgs
        Public Property Display As DisplayPipeline Implements IGH_PreviewArgs.Display
    End Class

    ''' <summary>Reads the whole definition, then solves and prints each component in the order placed.</summary>
    Public Function Run(lines As String(), out As TextWriter) As Integer
        Dim kinds As List(Of GH_Component) = Assembly.Load("SpaceSyntaxDesignGH").GetTypes.Where(Function(t) t.IsSubclassOf(GetType(GH_Component)) And Not t.IsAbstract).Select(Function(t) CType(Activator.CreateInstance(t), GH_Component)).ToList
        Dim placed As New Dictionary(Of String, GH_Component)
        For n As Integer = 0 To lines.Length - 1
            Dim line As String = Regex.Replace(lines(n), "(^|\s)#(\s.*)?$", "").Trim
            If line = "" Then Continue For
            Try
                Dim m As Match = Regex.Match(line, "^(\w+)(?:\.(\S+))?\s*=\s*(.*)$")
                If Not m.Success Then Throw New FormatException("not a statement: " & line)
                If Not m.Groups(2).Success Then
                    Dim kind As GH_Component = kinds.FirstOrDefault(Function(c) c.NickName = m.Groups(3).Value Or c.Name = m.Groups(3).Value)
                    If kind Is Nothing Then Throw New FormatException("unknown component " & m.Groups(3).Value)
                    Dim placing As GH_Component = CType(Activator.CreateInstance(kind.GetType), GH_Component)
                    placed(m.Groups(1).Value) = placing
                    out.WriteLine($"{m.Groups(1).Value} = {placing.Name} ({placing.Category} > {placing.SubCategory}) icon {placing.Icon_24x24.Width}x{placing.Icon_24x24.Height}")
                Else
                    Dim target As GH_Param = Param(placed, m.Groups(1).Value, m.Groups(2).Value, True)
                    Dim wire As Match = Regex.Match(m.Groups(3).Value, "^(\w+)\.(\S+)$")
                    target.Sources.Clear()
                    If wire.Success AndAlso placed.ContainsKey(wire.Groups(1).Value) Then
                        target.Sources.Add(Param(placed, wire.Groups(1).Value, wire.Groups(2).Value, False))
                    Else
                        target.PersistentData = Values(target.TypeName, m.Groups(3).Value)
                    End If
                End If
            Catch ex As Exception
                out.WriteLine($"line {n + 1}: {ex.Message}")
                Return 1
            End Try
        Next
        ' Components solve in the order their lines placed them, so an input wired to a component
        ' placed later reads that output while it is still empty; Grasshopper solves upstream
        ' objects first.
        For Each pair As KeyValuePair(Of String, GH_Component) In placed
            pair.Value.ComputeData()
            For Each p As GH_Param In pair.Value.Params.Output
                out.WriteLine($"{pair.Key}.{p.NickName} = {TreeText(p.VolatileData)}".TrimEnd)
            Next
            For Each level As GH_RuntimeMessageLevel In {GH_RuntimeMessageLevel.Error, GH_RuntimeMessageLevel.Warning, GH_RuntimeMessageLevel.Remark}
                For Each message As String In pair.Value.RuntimeMessages(level)
                    out.WriteLine($"{pair.Key}: {level}: {message}")
                Next
            Next
            Dim args As New PreviewArgs With {.Display = New DisplayPipeline(Sub(name, values) out.WriteLine($"{pair.Key}: {name} {String.Join(" ", values.Select(AddressOf Text))}"))}
            pair.Value.DrawViewportMeshes(args)
            pair.Value.DrawViewportWires(args)
        Next
        Return 0
    End Function

    Private Function Param(placed As Dictionary(Of String, GH_Component), id As String, nickName As String, input As Boolean) As GH_Param
        If Not placed.ContainsKey(id) Then Throw New FormatException("unknown component " & id)
        Dim found As GH_Param = If(input, placed(id).Params.Input, placed(id).Params.Output).FirstOrDefault(Function(p) p.NickName = nickName)
        If found Is Nothing Then Throw New FormatException($"unknown {If(input, "input", "output")} {id}.{nickName}")
        Return found
    End Function

    ''' <summary>Items separated by spaces; {a;b} starts the branch with that path, else branch {0}.</summary>
    Private Function Values(typeName As String, text As String) As DataTree(Of Object)
        Dim tree As New DataTree(Of Object)
        Dim path As New GH_Path(0)
        For Each token As String In text.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim braces As Match = Regex.Match(token, "^\{(-?\d+(;-?\d+)*)\}$")
            If braces.Success Then
                path = New GH_Path(braces.Groups(1).Value.Split(";"c).Select(AddressOf Integer.Parse).ToArray)
                tree.EnsurePath(path)
            Else
                Try
                    tree.Add(Value(typeName, token), path)
                Catch ex As Exception
                    Throw New FormatException($"cannot read {token} as {typeName}")
                End Try
            End If
        Next
        Return tree
    End Function

    ''' <summary>One item, read by the input's kind; points written together form one line, polyline or plane.</summary>
    Private Function Value(typeName As String, token As String) As Object
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Select Case typeName
            Case "Integer" : Return Integer.Parse(token, inv)
            Case "Number" : Return Double.Parse(token, inv)
            Case "Boolean" : Return Boolean.Parse(token)
            Case "Colour" : Return ColorTranslator.FromHtml(token)
            Case "Point", "Line", "Plane", "Curve"
                Dim groups As List(Of Match) = Regex.Matches(token, "\(([^(),]+),([^(),]+),([^(),]+)\)").Cast(Of Match).ToList
                Dim pts As List(Of Point3d) = groups.Select(Function(g) New Point3d(Double.Parse(g.Groups(1).Value, inv), Double.Parse(g.Groups(2).Value, inv), Double.Parse(g.Groups(3).Value, inv))).ToList
                If String.Concat(groups.Select(Function(g) g.Value)) = token Then
                    Select Case typeName & pts.Count
                        Case "Point1" : Return pts(0)
                        Case "Line2" : Return New Line(pts(0), pts(1))
                        Case "Plane1"
                            Dim origin As Plane = Plane.WorldXY
                            origin.Origin = pts(0)
                            Return origin
                        Case "Plane3" : Return New Plane(pts(0), pts(1) - New Point3d(0, 0, 0), pts(2) - New Point3d(0, 0, 0))
                    End Select
                    If typeName = "Curve" And pts.Count > 1 Then Return New Polyline(pts).ToNurbsCurve
                End If
                Throw New FormatException()
            Case Else : Return token
        End Select
    End Function

    ''' <summary>A single-branch tree prints its items alone; otherwise each branch follows its path.</summary>
    Private Function TreeText(tree As DataTree(Of Object)) As String
        Return String.Join(" ", tree.Paths.Select(Function(p) (If(tree.BranchCount = 1, "", p.ToString & " ") & String.Join(" ", tree.Branch(p).Select(AddressOf Text))).Trim))
    End Function

    ''' <summary>A value in the definition's syntax; numbers with at most four decimals.</summary>
    Public Function Text(value As Object) As String
        Select Case True
            Case TypeOf value Is Double : Return (Math.Round(CDbl(value), 4) + 0.0).ToString("0.####", CultureInfo.InvariantCulture)
            Case TypeOf value Is Boolean : Return value.ToString.ToLowerInvariant
            Case TypeOf value Is String : Return If(CStr(value) = "" Or CStr(value).Contains(" "), """" & CStr(value) & """", CStr(value))
            Case TypeOf value Is Color
                Dim c As Color = CType(value, Color)
                Return If(c.IsNamedColor, c.Name, $"#{c.R:X2}{c.G:X2}{c.B:X2}")
            Case TypeOf value Is Point3d
                Dim p As Point3d = CType(value, Point3d)
                Return $"({Text(p.X)},{Text(p.Y)},{Text(p.Z)})"
            Case TypeOf value Is Vector3d
                Dim v As Vector3d = CType(value, Vector3d)
                Return Text(New Point3d(v.X, v.Y, v.Z))
            Case TypeOf value Is Line : Return Text(CType(value, Line).From) & Text(CType(value, Line).To)
            Case TypeOf value Is Plane : Return Text(CType(value, Plane).Origin) & Text(CType(value, Plane).XAxis) & Text(CType(value, Plane).YAxis)
            Case TypeOf value Is Curve : Return String.Concat(CType(value, Curve).Points.Select(Function(p) Text(p)))
            Case TypeOf value Is IEnumerable : Return "[" & String.Join(" ", CType(value, IEnumerable).Cast(Of Object).Select(AddressOf Text)) & "]"
            Case Else : Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Select
    End Function

End Module
