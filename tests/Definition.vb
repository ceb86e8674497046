Imports System.IO

''' <summary>Runs a definition through Canvas, as its start command does, and returns what it prints.</summary>
Public Module Definition
    Public Function Run(ParamArray lines As String()) As List(Of String)
        Dim out As New StringWriter
        Dim code As Integer = Canvas.Run(lines, out)
        Dim printed As List(Of String) = out.ToString.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).ToList
        If code <> 0 Then printed.Add("exit " & code)
        Return printed
    End Function
End Module
