' Holds fixed uppercase string codes for failure kinds such as missing files, denied access, bad
' arguments or algorithms, read failures and internal errors; the private constructor blocks
' instantiation.
Option Strict On
Option Explicit On
Option Infer On

Namespace Core

    ''' <summary>
    ''' Defines the standard error codes used by the engine.
    ''' </summary>
    Public NotInheritable Class ErrorCodes

        Private Sub New()
        End Sub

        Public Const FileNotFound As String = "FILE_NOT_FOUND"
        Public Const AccessDenied As String = "ACCESS_DENIED"
        Public Const InvalidArgument As String = "INVALID_ARGUMENT"
        Public Const InvalidAlgorithm As String = "INVALID_ALGORITHM"
        Public Const FileReadError As String = "FILE_READ_ERROR"
        Public Const InternalError As String = "INTERNAL_ERROR"

    End Class

End Namespace
