''' <summary>
''' Starts the engine: hashes one file and writes the result as JSON to standard output.
''' </summary>
Public Module Program

    ''' <summary>
    ''' The camel-case policy turns properties such as SchemaVersion into schemaVersion, which are
    ''' the keys the tests read back.
    ''' </summary>
    Private ReadOnly JsonOptions As New JsonSerializerOptions With {
        .WriteIndented = True,
        .PropertyNamingPolicy = JsonNamingPolicy.CamelCase
    }

    ''' <summary>
    ''' Usage: FileHashEngine &lt;file&gt; &lt;algorithm&gt; [&lt;algorithm&gt; ...]
    ''' </summary>
    ''' <returns>0 on success, 1 on failure.</returns>
    Public Function Main(args As String()) As Integer

        ' The result is built before the Try, so even a failure writes the schema version and
        ' engine name. Success stays False unless the Try finishes.
        Dim result = New HashResult With {
            .SchemaVersion = EngineInfo.SchemaVersion,
            .Engine = New EngineResult With {
                .Name = EngineInfo.Name,
                .Version = EngineInfo.Version
            }
        }

        Try

            ' Passing only a path gives a Length of 1, and this check turns that into an
            ' ArgumentException, which is reported as InvalidArgument.
            If args.Length < 2 OrElse String.IsNullOrWhiteSpace(args(0)) Then
                Throw New ArgumentException(
                    "A file and at least one hash algorithm must be specified."
                )
            End If

            Dim info = New FileInfo(args(0))

            ' The file details are filled in before hashing, so a missing file still reports its
            ' name and full path. SizeBytes is Nothing when the file does not exist, and it is
            ' written as JSON null.
            result.File = New FileResult With {
                .Name = info.Name,
                .Path = info.FullName,
                .SizeBytes = If(info.Exists, info.Length, New Long?())
            }

            ' ToList parses every name before any hashing starts, so an unknown name fails before
            ' the file is read. Duplicate names are passed on to ComputeHashes unchanged.
            Dim algorithms = args.Skip(1).Select(AddressOf ParseAlgorithm).ToList()

            result.Hashes = FileHasher.ComputeHashes(
                info.FullName,
                algorithms
            )
            ' This line is reached only after every hash has been computed. Any exception skips
            ' it, which leaves the exit code at 1.
            result.Success = True

        Catch ex As Exception

            result.Error = New ErrorResult With {
                .Code = GetErrorCode(ex),
                .Message = ex.Message
            }

        End Try

        ' The output is written on both the success and failure paths, so each run prints exactly
        ' one JSON document.
        Console.WriteLine(JsonSerializer.Serialize(result, JsonOptions))

        Return If(result.Success, 0, 1)

    End Function

    ''' <summary>
    ''' Takes an algorithm by its result key, such as sha3_256, case ignored.
    ''' </summary>
    Private Function ParseAlgorithm(name As String) As HashAlgorithmType

        ' This checks against the declared names because Enum.Parse would also accept a numeric
        ' string such as "1". For example, "sha3_256" matches SHA3_256 when case is ignored.
        If Not [Enum].GetNames(Of HashAlgorithmType)().Contains(name, StringComparer.OrdinalIgnoreCase) Then
            Throw New NotSupportedException(
                $"Unknown hash algorithm: {name}."
            )
        End If

        Return [Enum].Parse(Of HashAlgorithmType)(name, True)

    End Function

    ''' <summary>
    ''' NotSupportedException covers both an unknown name and PlatformNotSupportedException.
    ''' </summary>
    Private Function GetErrorCode(ex As Exception) As String

        ' The first true Case wins, so the order matters. FileNotFoundException derives from
        ' IOException and must be tested first. ArgumentNullException and
        ' ArgumentOutOfRangeException fall under ArgumentException.
        Select Case True

            Case TypeOf ex Is NotSupportedException
                Return ErrorCodes.InvalidAlgorithm

            Case TypeOf ex Is ArgumentException
                Return ErrorCodes.InvalidArgument

            Case TypeOf ex Is FileNotFoundException
                Return ErrorCodes.FileNotFound

            Case TypeOf ex Is UnauthorizedAccessException
                Return ErrorCodes.AccessDenied

            Case TypeOf ex Is IOException
                Return ErrorCodes.FileReadError

            Case Else
                Return ErrorCodes.InternalError

        End Select

    End Function

End Module
