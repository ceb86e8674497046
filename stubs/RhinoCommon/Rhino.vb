' Stand-in for Rhino's SDK (RhinoCommon): the document's tolerance, Rhino.Collections and
' Rhino.Display. The renderer is not rebuilt: the display pipeline reports each draw call.
Imports System.Drawing
Imports Rhino.Geometry

Namespace Global.Rhino

    Public Class RhinoDoc
        Public Shared ReadOnly Property ActiveDoc As New RhinoDoc
        Public Property ModelAbsoluteTolerance As Double = 0.001
    End Class

End Namespace

Namespace Global.Rhino.Collections

    Public Class RhinoList(Of T)
        Inherits List(Of T)
    End Class

    Public Class Point3dList
        Inherits RhinoList(Of Point3d)
        Public Function ClosestIndex(testPoint As Point3d) As Integer
            Dim best As Integer = -1
            For i As Integer = 0 To Count - 1
                If best < 0 OrElse Item(i).DistanceTo(testPoint) < Item(best).DistanceTo(testPoint) Then best = i
            Next
            Return best
        End Function
    End Class

End Namespace

Namespace Global.Rhino.Display

    Public Class DisplayMaterial
        Public Property Diffuse As Color
        Public Sub New(diffuse As Color)
            Me.Diffuse = diffuse
        End Sub
    End Class

    Public Class DisplayPipelineAttributes
        Public Property ShadingEnabled As Boolean
    End Class

    ''' <summary>Hands each draw call, by name and with what it draws, to the host that prints it.</summary>
    Public Class DisplayPipeline
        Private ReadOnly Report As Action(Of String, Object())
        Public ReadOnly Property DisplayPipelineAttributes As New DisplayPipelineAttributes

        Public Sub New(report As Action(Of String, Object()))
            Me.Report = report
        End Sub

        Public Sub Draw3dText(text As String, color As Color, textPlane As Plane, height As Double, fontface As String)
            Report("Draw3dText", {text, color, textPlane.Origin, height})
        End Sub

        Public Sub DrawPoint(point As Point3d, color As Color)
            Report("DrawPoint", {point, color})
        End Sub

        Public Sub DrawLines(lines As IEnumerable(Of Line), color As Color, thickness As Integer)
            Report("DrawLines", {lines.ToList, color, thickness})
        End Sub

        Public Sub DrawCurve(curve As Curve, color As Color)
            DrawCurve(curve, color, 1)
        End Sub

        Public Sub DrawCurve(curve As Curve, color As Color, thickness As Integer)
            Report("DrawCurve", {curve, color, thickness})
        End Sub

        ''' <summary>Reported with the material's colour and the area the Brep covers.</summary>
        Public Sub DrawBrepShaded(brep As Brep, material As DisplayMaterial)
            Report("DrawBrepShaded", {material.Diffuse, brep.Outline.Area})
        End Sub
    End Class

End Namespace
