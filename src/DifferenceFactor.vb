' Reads a list of relative asymmetry values and outputs a single difference factor for the
' configuration. The maximum, mean and minimum of the sorted list are turned into three
' proportions of their sum. Their entropy is taken with natural logarithms and then rescaled so
' that ln 2 maps to 0 and ln 3 maps to 1.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Public Class DifferenceFactor
    Inherits GH_Component


#Region "Inherited Constructor"
    Public Sub New()
        MyBase.New("DifferenceFactor", "Diff", "Finds the (cpnfigurational) difference factor of a configuration as defined in 'Decoding Homes & Houses' (julienne Hanson, 1998), the closer to zero, the more structured/differntiated (yes, it is defined like this!), the closer to one, the more hemogenized the spaces in terms of their integration.", "SpaceSyntax", "SpaceSyntaxMeasures")
        Message = "VER 2.6\JAN-18-2015"
    End Sub
#End Region

#Region "Component Guids, Exposure and Icon"
    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            ' This GUID identifies the component in saved definitions, so changing it stops
            ' existing files from finding it.
            Return New Guid("{6655bdf3-3a85-469f-9f90-57b8e6e47b00}")
        End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Diff_01
        End Get
    End Property

#End Region

#Region "I/O"
    Protected Overrides Sub RegisterInputParams(pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        pManager.AddNumberParameter("RelativeAsymetries", "RA", "A list of relative asymetry values for the configuration", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        pManager.AddNumberParameter("DifferenceFactor", "DF", "Difference Factor of input configuration.", GH_ParamAccess.item)
    End Sub
#End Region

#Region "Solution Instance"
    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The IGH_DataAccess interface can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        '[START][I/0 VARIABLES]
        'INPUTS
        Dim RA As New List(Of Double)
        'OUTPUTS

        '[END][I/0 VARIABLES]
        '[START][I/0 ASSIGNMENT]
        If DA.GetDataList(0, RA) Then
            ' Sorting puts the minimum at index 0 and the maximum at the end; at least one value
            ' is needed because index Count - 1 is read.
            RA.Sort()
            Dim RAMax As Double = RA(RA.Count - 1)
            Dim RAMean As Double = RA.ToArray.Sum / RA.Count
            Dim RAMin As Double = RA(0)
            ' Sum of the three values; dividing each by it gives a proportion, and the three
            ' proportions add to 1.
            Dim shw As Double = (RAMax + RAMean + RAMin)
            ' Entropy of the three proportions; a zero value gives 0 times negative infinity,
            ' which is NaN in Double arithmetic and carries into the result.
            Dim dfe As Double = -((RAMax / (shw) * Math.Log(RAMax / shw, Math.E) + _
                                   RAMean / (shw) * Math.Log(RAMean / shw, Math.E) + _
                                   RAMin / (shw) * Math.Log(RAMin / shw, Math.E)))

            ' Example: max 0.6, mean 0.3 and min 0.1 give entropy 0.898, so Df = (0.898 - 0.693) /
            ' (1.099 - 0.693) = 0.505; three equal values give entropy ln 3 and Df = 1.
            Dim Df As Double = (dfe - Math.Log(2, Math.E)) / (Math.Log(3, Math.E) - Math.Log(2, Math.E))
            DA.SetData(0, Df)
        End If
        '[END][I/0 ASSIGNMENT]


    End Sub
#End Region

#Region "Additional Methods"

#End Region

#Region "Component Metadata"

#End Region

#Region "Menu Items"
    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As System.Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)
    End Sub
#End Region

End Class
