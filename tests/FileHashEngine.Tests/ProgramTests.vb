''' <summary>
''' Runs Program.Main in-process and reads back the JSON it prints. A successful run is checked for
''' engine fields, file details and hashes in request order. Three failure runs are checked for exit
''' code 1 and the error code matching each exception type. Console output is captured and restored
''' around every call.
''' </summary>
Public Class ProgramTests
    Inherits TempFolderTest

    ''' <summary>
    ''' Console.Out is swapped for a StringWriter so the printed JSON can be parsed. The Finally
    ''' block restores it even if Main throws, so later tests do not keep writing into this writer.
    ''' </summary>
    Private Shared Function Run(ParamArray args As String()) As (ExitCode As Integer, Result As JsonElement)
        Dim original = Console.Out
        Dim output = New StringWriter()
        Console.SetOut(output)
        Try
            Dim exitCode = Program.Main(args)
            Return (exitCode, JsonDocument.Parse(output.ToString()).RootElement)
        Finally
            Console.SetOut(original)
        End Try
    End Function

    <Fact>
    Public Sub Main_WritesTheHashResultOfTheFile()
        Dim filePath = WriteFile(Encoding.ASCII.GetBytes("abc"))

        ' The mixed-case names show that parsing ignores case, while the result keys come out
        ' lowercase.
        Dim success = Run(filePath, "SHA256", "md5")

        Assert.Equal(0, success.ExitCode)
        Assert.True(success.Result.GetProperty("success").GetBoolean())
        Assert.Equal(EngineInfo.SchemaVersion, success.Result.GetProperty("schemaVersion").GetString())
        Assert.Equal(EngineInfo.Name, success.Result.GetProperty("engine").GetProperty("name").GetString())
        ' WriteFile always names its file input.bin.
        Assert.Equal("input.bin", success.Result.GetProperty("file").GetProperty("name").GetString())
        Assert.Equal(3, success.Result.GetProperty("file").GetProperty("sizeBytes").GetInt64())
        Dim hashes = success.Result.GetProperty("hashes")
        Assert.Equal({"sha256", "md5"}, hashes.EnumerateObject().Select(Function(p) p.Name).ToArray())
        Assert.Equal("BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD", hashes.GetProperty("sha256").GetString())
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", hashes.GetProperty("md5").GetString())
    End Sub

    <Fact>
    Public Sub Main_ReportsEachFailureWithItsCodeAndExitCodeOne()
        Dim filePath = WriteFile({1, 2, 3})

        Dim missing = Run(Path.Combine(Folder, "missing.bin"), "md5")
        Assert.Equal(1, missing.ExitCode)
        Assert.False(missing.Result.GetProperty("success").GetBoolean())
        Assert.Equal(ErrorCodes.FileNotFound, missing.Result.GetProperty("error").GetProperty("code").GetString())
        ' sizeBytes is present but null, because the file details are recorded before hashing
        ' fails.
        Assert.Equal(JsonValueKind.Null, missing.Result.GetProperty("file").GetProperty("sizeBytes").ValueKind)

        ' "crc32" is not a member name, so ParseAlgorithm throws NotSupportedException, which maps
        ' to InvalidAlgorithm.
        Dim unknown = Run(filePath, "crc32")
        Assert.Equal(1, unknown.ExitCode)
        Assert.Equal(ErrorCodes.InvalidAlgorithm, unknown.Result.GetProperty("error").GetProperty("code").GetString())

        ' With only the path, args.Length is 1, so Main's argument check raises ArgumentException.
        Dim noAlgorithm = Run(filePath)
        Assert.Equal(1, noAlgorithm.ExitCode)
        Assert.Equal(ErrorCodes.InvalidArgument, noAlgorithm.Result.GetProperty("error").GetProperty("code").GetString())
    End Sub

End Class
