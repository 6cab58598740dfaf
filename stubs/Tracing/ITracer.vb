' Replacement of the outside assembly MIDETRA.DTM.Global.Tracing, written from its callers in src/:
' only the severity names they use. Each spelling in the files is an alias of one of four levels.
Namespace Global.MIDETRA.DTM.[Global].Tracing

    Public Class ITracer

        Public Enum RTSeverity
            cstrDEBUG = 0
            RTDebug = 0
            cstrINFO = 1
            Info = 1
            Information = 1
            cstrWARNING = 2
            Warning = 2
            RTWarning = 2
            cstrERROR = 3
            [Error] = 3
        End Enum

    End Class

End Namespace
