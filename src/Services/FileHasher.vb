' Computes cryptographic digests of a file in one streaming pass. ComputeHashes validates its
' input, creates one hash object per distinct algorithm through CreateHashAlgorithm, feeds each 1
' MiB chunk to all of them, finalizes them and returns uppercase hex digests keyed by the names
' from GetHashName. ComputeHash wraps it for a single algorithm.
Imports System.IO
Imports System.Security.Cryptography
Imports FileHashEngine.Models

Namespace Services

    ''' <summary>
    ''' Provides file hash calculation services.
    ''' </summary>
    Public NotInheritable Class FileHasher

        ''' <summary>
        ''' Defines the read buffer size used while streaming file content.
        ''' </summary>
        Private Const BufferSize As Integer = 1024 * 1024

        ''' <summary>
        ''' The private constructor keeps the class from being instantiated; every member is shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Calculates the hash of the specified file using the requested algorithm.
        ''' </summary>
        ''' <param name="filePath">The full path of the file to hash.</param>
        ''' <param name="algorithm">The hash algorithm to use.</param>
        ''' <returns>The uppercase hexadecimal hash value.</returns>
        Public Shared Function ComputeHash(
            filePath As String,
            algorithm As HashAlgorithmType
        ) As String

            ' Wraps the single algorithm in a one-element array so the full validation and
            ' streaming path is reused.
            Dim hashes = ComputeHashes(
                filePath,
                {algorithm}
            )

            Dim hashName = GetHashName(algorithm)

            ' The key comes from GetHashName, the same function that names the entries
            ' ComputeHashes adds, so the lookup matches.
            Return hashes(hashName)

        End Function

        ''' <summary>
        ''' Calculates one or more hashes of the specified file.
        ''' </summary>
        ''' <param name="filePath">The full path of the file to hash.</param>
        ''' <param name="algorithms">One or more hash algorithms to use.</param>
        ''' <returns>A dictionary containing uppercase hexadecimal hash values.</returns>
        Public Shared Function ComputeHashes(
            filePath As String,
            algorithms As IEnumerable(Of HashAlgorithmType)
        ) As Dictionary(Of String, String)

            ' Checks run path first, then existence, then algorithms, so a missing file is
            ' reported even when algorithms is also Nothing.
            If String.IsNullOrWhiteSpace(filePath) Then
                Throw New ArgumentException(
                    "A file path must be specified.",
                    NameOf(filePath)
                )
            End If

            ' File.Exists also returns False for a directory or a path the caller lacks permission
            ' to check, which then surfaces as FileNotFoundException.
            If Not File.Exists(filePath) Then
                Throw New FileNotFoundException(
                    "The specified file could not be found.",
                    filePath
                )
            End If

            If algorithms Is Nothing Then
                Throw New ArgumentNullException(NameOf(algorithms))
            End If

            ' Distinct drops repeats so hashers.Add cannot throw on a duplicate key; for example
            ' SHA256, MD5, SHA256 becomes SHA256, MD5, keeping first-appearance order.
            Dim requestedAlgorithms = algorithms.Distinct().ToList()

            If requestedAlgorithms.Count = 0 Then
                Throw New ArgumentException(
                    "At least one hash algorithm must be specified.",
                    NameOf(algorithms)
                )
            End If

            ' Declared before Try so the Finally block can dispose whatever hashers were created,
            ' even if creation stops partway.
            Dim hashers = New Dictionary(Of HashAlgorithmType, HashAlgorithm)()

            Try

                ' If creation fails for a later algorithm, such as an unsupported SHA3 variant,
                ' the hashers already added are still disposed in Finally.
                For Each algorithm In requestedAlgorithms
                    hashers.Add(
                        algorithm,
                        CreateHashAlgorithm(algorithm)
                    )
                Next

                Dim buffer = New Byte(BufferSize - 1) {}

                ' FileShare.Read lets other processes read but not write while hashing;
                ' SequentialScan hints forward-only access.
                Using stream = New FileStream(
                    filePath,
                    FileMode.Open,
                    FileAccess.Read,
                    FileShare.Read,
                    BufferSize,
                    FileOptions.SequentialScan
                    )

                    Do
                        ' Read may return fewer bytes than requested, so only bytesRead bytes are
                        ' hashed; a 2.5 MiB file reads 1 MiB, 1 MiB, 0.5 MiB, then 0.
                        Dim bytesRead = stream.Read(
                            buffer,
                            0,
                            buffer.Length
                        )

                        If bytesRead = 0 Then
                            Exit Do
                        End If

                        ' Each chunk goes to every hasher, so the file is read once however many
                        ' algorithms are requested.
                        For Each hasher In hashers.Values
                            hasher.TransformBlock(
                                buffer,
                                0,
                                bytesRead,
                                Nothing,
                                0
                            )
                        Next
                    Loop

                End Using

                ' Finalizing with an empty block is required before Hash is available; for an
                ' empty file this alone yields each algorithm's digest of zero bytes.
                For Each hasher In hashers.Values
                    hasher.TransformFinalBlock(
                        Array.Empty(Of Byte)(),
                        0,
                        0
                    )
                Next

                Dim hashes = New Dictionary(Of String, String)()

                For Each algorithm In requestedAlgorithms

                    Dim hasher = hashers(algorithm)

                    If hasher.Hash Is Nothing Then
                        Throw New CryptographicException(
                            $"Unable to calculate {GetHashName(algorithm)}."
                        )
                    End If

                    ' Convert.ToHexString yields uppercase hex, two characters per byte, so a
                    ' 32-byte SHA256 digest becomes 64 characters.
                    hashes.Add(
                        GetHashName(algorithm),
                        Convert.ToHexString(hasher.Hash)
                    )

                Next

                Return hashes

            Finally

                ' Runs on success and on any exception, releasing every hasher created.
                For Each hasher In hashers.Values
                    hasher.Dispose()
                Next

            End Try

        End Function

        ''' <summary>
        ''' Creates a new hash instance per enum value; SHA3 variants check IsSupported first since
        ''' the platform may lack them.
        ''' </summary>
        Private Shared Function CreateHashAlgorithm(
            algorithm As HashAlgorithmType
        ) As HashAlgorithm

            Select Case algorithm

                Case HashAlgorithmType.MD5
                    Return MD5.Create()

                Case HashAlgorithmType.SHA1
                    Return SHA1.Create()

                Case HashAlgorithmType.SHA256
                    Return SHA256.Create()

                Case HashAlgorithmType.SHA384
                    Return SHA384.Create()

                Case HashAlgorithmType.SHA512
                    Return SHA512.Create()

                Case HashAlgorithmType.SHA3_256
                    If Not SHA3_256.IsSupported Then
                        Throw New PlatformNotSupportedException(
                            "SHA3-256 is not supported on this platform."
                        )
                    End If

                    Return SHA3_256.Create()

                Case HashAlgorithmType.SHA3_384
                    If Not SHA3_384.IsSupported Then
                        Throw New PlatformNotSupportedException(
                            "SHA3-384 is not supported on this platform."
                        )
                    End If

                    Return SHA3_384.Create()

                Case HashAlgorithmType.SHA3_512
                    If Not SHA3_512.IsSupported Then
                        Throw New PlatformNotSupportedException(
                            "SHA3-512 is not supported on this platform."
                        )
                    End If

                    Return SHA3_512.Create()

                ' Reached for any value not listed, such as an integer cast to the enum.
                Case Else
                    Throw New ArgumentOutOfRangeException(
                        NameOf(algorithm),
                        algorithm,
                        "The specified hash algorithm is not supported."
                    )

            End Select

        End Function

        ''' <summary>
        ''' Returns the lowercase dictionary key for each algorithm; its cases mirror
        ''' CreateHashAlgorithm, so any algorithm that can be created also has a name.
        ''' </summary>
        Private Shared Function GetHashName(
            algorithm As HashAlgorithmType
        ) As String

            Select Case algorithm

                Case HashAlgorithmType.MD5
                    Return "md5"

                Case HashAlgorithmType.SHA1
                    Return "sha1"

                Case HashAlgorithmType.SHA256
                    Return "sha256"

                Case HashAlgorithmType.SHA384
                    Return "sha384"

                Case HashAlgorithmType.SHA512
                    Return "sha512"

                Case HashAlgorithmType.SHA3_256
                    Return "sha3_256"

                Case HashAlgorithmType.SHA3_384
                    Return "sha3_384"

                Case HashAlgorithmType.SHA3_512
                    Return "sha3_512"

                Case Else
                    Throw New ArgumentOutOfRangeException(NameOf(algorithm))

            End Select

        End Function

    End Class

End Namespace
