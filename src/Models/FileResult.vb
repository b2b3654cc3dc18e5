' Describes a file by name, path and an optional size in bytes.
Option Strict On
Option Explicit On
Option Infer On

Namespace Models

    Public Class FileResult

        Public Property Name As String
        Public Property Path As String
        Public Property SizeBytes As Long?

    End Class

End Namespace
