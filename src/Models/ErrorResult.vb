' Pairs an error code string with a readable message.
Option Strict On
Option Explicit On
Option Infer On

Namespace Models

    Public Class ErrorResult

        Public Property Code As String
        Public Property Message As String

    End Class

End Namespace
