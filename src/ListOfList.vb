' Grasshopper component that reads a text list, a number list and a colour list and outputs one
' list holding those three lists as its items, in that order. Output is set only when all three
' inputs are read.
Imports System.Drawing
Imports Grasshopper.Kernel

''' <summary>
''' <para>Combine 3 lists creating a list of lists</para>
''' </summary>
Public Class ListOfList
    Inherits GH_Component

#Region "CONSTRUCTORS"
    ''' <summary>
    ''' The base constructor takes name, nickname, description, category and subcategory, so the
    ''' component appears under the SpaceSyntax tab, Utilities panel.
    ''' </summary>
    Public Sub New()
        MyBase.New( _
            "LOL", _
            "LOL", _
            "LOFL", _
            "SpaceSyntax", _
            "Utilities")

        Message = "VER 2.6" & "\" & "JAN-18-2015"
    End Sub
#End Region

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            ' Grasshopper uses this GUID to find the component in saved definitions, so changing
            ' it breaks existing files.
            Return New Guid("{1d66d562-e371-488b-ae15-7cb9f386d7c0}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.lol_01
        End Get
    End Property

#Region "Component Parameters"
    ''' <summary>
    ''' SolveInstance reads inputs by index, so indices 0, 1 and 2 follow this registration order.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)

        pManager.AddTextParameter("tags", "T", "something", GH_ParamAccess.list) ' names
        pManager.AddNumberParameter("numbers", "A", "whatever", GH_ParamAccess.list) ''potentially attractability
        pManager.AddColourParameter("Colors", "C", "nice", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)

        pManager.AddGenericParameter("LOL", "Att", "A list of lists, which can be used for attributes", GH_ParamAccess.list)
    End Sub
#End Region

#Region "Main Solution"
    ''' <summary>
    ''' Main Solution
    ''' </summary>
    ''' <param name="DA">Data retrieved from grasshopper canvas</param>
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)

        Dim _tag As New List(Of String)
        Dim _attractiveness As New List(Of Double)
        Dim _color As New List(Of Color)

        ' Plain And evaluates all three GetDataList calls, even after one fails. If any input has
        ' no data, the output stays unset.
        If DA.GetDataList(0, _tag) And DA.GetDataList(1, _attractiveness) And DA.GetDataList(2, _color) Then
            ' The three lists keep their own lengths. For example, 4 tags, 2 numbers and 3 colours
            ' still give one three-item list.
            Dim _temp As New List(Of Object)
            _temp.Add(_tag)
            _temp.Add(_attractiveness)
            _temp.Add(_color)

            DA.SetDataList(0, _temp)
        End If

    End Sub
    Protected Overrides ReadOnly Property HelpDescription As String
        Get
            Return "If for some reason you want to form the group of attributes differently, you may use this component."
        End Get
    End Property
#End Region

    ''' <summary>
    ''' gets called when a user attempts to right click the component
    ''' </summary>
    ''' <param name="menu">The dropdown menu that should appear after right click is performed</param>
    Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
        ' Only the base menu items are added.
        MyBase.AppendAdditionalComponentMenuItems(menu)

    End Sub

End Class
