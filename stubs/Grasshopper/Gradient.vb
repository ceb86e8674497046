' Stand-in for Grasshopper's SDK: colour gradients of Grasshopper.GUI.Gradient, with presets of
' this stand-in's own choosing.
Imports System.Drawing

Namespace Global.Grasshopper.GUI.Gradient

    Public Class GH_Gradient
        Private ReadOnly Colours As Color()

        ''' <summary>The colours lie evenly spaced from 0 to 1.</summary>
        Public Sub New(ParamArray colours As Color())
            Me.Colours = colours
        End Sub

        ''' <summary>Linear blends straight between neighbouring colours; otherwise the blend eases in and out.</summary>
        Public Property Linear As Boolean

        Public Shared Function GreyScale() As GH_Gradient
            Return New GH_Gradient(Color.Black, Color.White)
        End Function

        Public Shared Function Spectrum() As GH_Gradient
            Return New GH_Gradient(Color.Red, Color.Yellow, Color.Lime, Color.Cyan, Color.Blue, Color.Magenta)
        End Function

        Public Shared Function Heat() As GH_Gradient
            Return New GH_Gradient(Color.Red, Color.Yellow, Color.White)
        End Function

        Public Function ColourAt(t As Double) As Color
            Dim at As Double = Math.Max(0, Math.Min(1, t)) * (Colours.Length - 1)
            Dim i As Integer = Math.Min(CInt(Math.Floor(at)), Colours.Length - 2)
            Dim f As Double = at - i
            If Not Linear Then f = f * f * (3 - 2 * f)
            Dim a As Color = Colours(i), b As Color = Colours(i + 1)
            Return Color.FromArgb(CInt(a.R + f * (CInt(b.R) - a.R)), CInt(a.G + f * (CInt(b.G) - a.G)), CInt(a.B + f * (CInt(b.B) - a.B)))
        End Function
    End Class

End Namespace
