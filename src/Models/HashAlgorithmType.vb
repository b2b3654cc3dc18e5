Option Strict On
Option Explicit On
Option Infer On

Namespace Models

    ''' <summary>
    ''' Names the hash algorithms that the engine can compute.
    ''' </summary>
    Public Enum HashAlgorithmType

        MD5
        SHA1
        SHA256
        SHA384
        SHA512
        SHA3_256
        SHA3_384
        SHA3_512

    End Enum

End Namespace
