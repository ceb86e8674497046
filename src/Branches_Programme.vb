' A Grasshopper component that splits a list of three wrapped attribute lists into separate
' outputs for names, areas and colors. It also builds one numbered legend line per space. Item 0
' holds names, item 1 areas and item 2 colors. The legend loop runs over the area count and reads
' names by the same index, so there must be at least as many names as areas.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Public Class Branches_Programme
    Inherits GH_Component

    'set the VER-number for this currently running component
    Public Sub New()
        MyBase.New("Programme", "PRGM", "Show the programme in terms of names, areas and colors of spaces. You may use this component in combination with a Legend (GH native component) to check the program of spatial requirements",
                              "SpaceSyntax", "Utilities")
        Message = "VER 2.6\JAN-18-2015"
    End Sub

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            ' Grasshopper uses this fixed GUID to find the component in saved definitions, so
            ' changing it breaks documents that already contain it.
            Return New System.Guid("{abf32e07-9bdb-4892-8092-88652517a050}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24 As Drawing.Bitmap
        Get
            Return My.Resources.programme_01
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        ' List access passes the whole attribute list into a single SolveInstance call, which the
        ' fixed item positions below depend on.
        pManager.AddGenericParameter("Attributes", "Att", "Puts labels, areas and colors ", GH_ParamAccess.list)

    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddTextParameter("Tags", "L", "SpaceTags", GH_ParamAccess.list)
        pManager.AddNumberParameter("Areas", "A", "Areas", GH_ParamAccess.list)
        pManager.AddColourParameter("Colors", "C", "RainbowColors", GH_ParamAccess.list)
        pManager.AddTextParameter("Legends", "T", "Legend texts to e used with a Legend component in GH", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim Attributes As New List(Of GH_ObjectWrapper)
        Dim NamesOfSpaces As New List(Of String)
        Dim AreasOfSpaces As New List(Of Double)
        Dim ColorsOfSpaces As New List(Of Color)
        'Feeding parameters into the variables
        If DA.GetDataList(0, Attributes) Then
            ' Each wrapped value is converted to the declared list type at runtime, so the input
            ' needs at least three items of matching types, or the conversion throws.
            NamesOfSpaces = Attributes.Item(0).Value
            AreasOfSpaces = Attributes.Item(1).Value
            ColorsOfSpaces = Attributes.Item(2).Value

            Dim Legends As New List(Of String)
            For index As Integer = 0 To AreasOfSpaces.Count - 1
                ' Areas are rounded to the nearest even number using Math.Round's
                ' round-half-to-even default: 37 gives 18.5, which rounds to 18, giving "…36sqm";
                ' 39 gives 19.5, which rounds to 20, giving 40.
                Legends.Add(String.Format("{2}: {0}, {1}sqm", NamesOfSpaces(index), 2 * Math.Round(AreasOfSpaces(index) / 2), index))
            Next
            DA.SetDataList(0, NamesOfSpaces)
            DA.SetDataList(1, AreasOfSpaces)
            DA.SetDataList(2, ColorsOfSpaces)
            DA.SetDataList(3, Legends)
        End If


    End Sub
    Protected Overrides ReadOnly Property HelpDescription As String
        Get
            Return "Works like Bang Component in GH. It opens the table of attributes and puts every single list of attributes in a list"

        End Get
    End Property

    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)
    End Sub

End Class
