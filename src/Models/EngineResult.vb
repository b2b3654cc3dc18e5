' Carries an engine name and version as two plain settable strings.
Option Strict On
Option Explicit On
Option Infer On

Namespace Models

    Public Class EngineResult

        Public Property Name As String
        Public Property Version As String

    End Class

End Namespace
