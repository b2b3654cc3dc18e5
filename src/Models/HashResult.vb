' Groups schema version, engine and file details, a hash dictionary that starts empty, a success
' flag and an optional error.
Option Strict On
Option Explicit On
Option Infer On

Namespace Models

    Public Class HashResult

        Public Property SchemaVersion As String

        Public Property Engine As EngineResult

        Public Property File As FileResult

        Public Property Hashes As New Dictionary(Of String, String)

        Public Property Success As Boolean

        Public Property [Error] As ErrorResult

    End Class

End Namespace
