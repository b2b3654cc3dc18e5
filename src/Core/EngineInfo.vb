' Exposes a constant engine name and schema version, plus a version read from assembly metadata;
' the private constructor blocks instantiation.
Option Strict On
Option Explicit On
Option Infer On

Namespace Core

    ''' <summary>
    ''' Provides metadata information about the File Hash Engine.
    ''' </summary>
    Public NotInheritable Class EngineInfo

        Private Sub New()
        End Sub

        Public Const Name As String = "File Hash Engine"
        Public Const SchemaVersion As String = "1.0"

        Public Shared ReadOnly Property Version As String
            Get
                ' Returns Nothing if the assembly name carries no version.
                Return GetType(EngineInfo).Assembly.GetName().Version?.ToString()
            End Get
        End Property

    End Class

End Namespace
