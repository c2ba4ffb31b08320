''' <summary>
''' Shared settings and helpers of the add-in.
''' </summary>
Public Class Utils

    ''' <summary>While set, a drilling shape whose box does not meet the part to drill is passed over.</summary>
    Public Shared EvaluateOverlapping As Boolean
    Public Shared EvSection As Boolean

    ''' <summary>The folder of the add-in's assembly, without a trailing separator.</summary>
    Public Shared Function GetAppFolder() As String
        Return System.IO.Path.GetDirectoryName(GetType(Utils).Assembly.Location)
    End Function

End Class
