''' <summary>
''' Checks FileHasher against the framework's own hash functions on files written to a temporary
''' folder. The tests cover the hex format, key naming and order, files of zero size and over 2 MiB,
''' and which exception each kind of bad path or algorithm input raises. Each test writes its single
''' input file through WriteFile.
''' </summary>
Public Class FileHasherTests
    Inherits TempFolderTest

    <Fact>
    Public Sub ComputeHash_GivesUppercaseHexOfTheFile()
        Dim filePath = WriteFile(Encoding.ASCII.GetBytes("abc"))

        ' The expected value is uppercase hex with no separators, the same format
        ' Convert.ToHexString produces.
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", FileHasher.ComputeHash(filePath, HashAlgorithmType.MD5))
    End Sub

    <Fact>
    Public Sub ComputeHashes_GivesOneHashPerAlgorithmInRequestOrder()
        Dim content = Encoding.UTF8.GetBytes("The quick brown fox jumps over the lazy dog")
        Dim filePath = WriteFile(content)

        Dim hashes = FileHasher.ComputeHashes(
            filePath,
            {HashAlgorithmType.SHA256, HashAlgorithmType.MD5, HashAlgorithmType.SHA3_256, HashAlgorithmType.MD5})

        ' MD5 is requested twice but appears once, in the position of its first request. The keys
        ' are the lowercase enum names.
        Assert.Equal({"sha256", "md5", "sha3_256"}, hashes.Keys.ToArray())
        Assert.Equal(Convert.ToHexString(SHA256.HashData(content)), hashes("sha256"))
        Assert.Equal(Convert.ToHexString(MD5.HashData(content)), hashes("md5"))
        Assert.Equal(Convert.ToHexString(SHA3_256.HashData(content)), hashes("sha3_256"))
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(2 * 1024 * 1024 + 5)>
    Public Sub ComputeHash_HashesEmptyFilesAndFilesLargerThanTheBuffer(size As Integer)
        ' A size of 0 covers an empty file. The other size is 2,097,157 bytes, five past 2 MiB.
        ' Using i Mod 251 cycles the bytes through 0 to 250.
        Dim content = Enumerable.Range(0, size).Select(Function(i) CByte(i Mod 251)).ToArray()
        Dim filePath = WriteFile(content)

        Assert.Equal(Convert.ToHexString(SHA512.HashData(content)), FileHasher.ComputeHash(filePath, HashAlgorithmType.SHA512))
    End Sub

    <Fact>
    Public Sub ComputeHashes_RejectsABlankOrMissingPath()
        Dim missingPath = Path.Combine(Folder, "missing.bin")

        Assert.Throws(Of ArgumentException)(Function() FileHasher.ComputeHashes(" ", {HashAlgorithmType.MD5}))
        Assert.Throws(Of FileNotFoundException)(Function() FileHasher.ComputeHashes(missingPath, {HashAlgorithmType.MD5}))
        ' This call uses a missing path with Nothing for the algorithms and still gets
        ' FileNotFoundException, so the path is checked before the algorithm list.
        Assert.Throws(Of FileNotFoundException)(Function() FileHasher.ComputeHashes(missingPath, Nothing))
    End Sub

    <Fact>
    Public Sub ComputeHashes_RejectsNoneEmptyOrUnknownAlgorithms()
        Dim filePath = WriteFile({1, 2, 3})

        Assert.Throws(Of ArgumentNullException)(Function() FileHasher.ComputeHashes(filePath, Nothing))
        Assert.Throws(Of ArgumentException)(Function() FileHasher.ComputeHashes(filePath, Array.Empty(Of HashAlgorithmType)()))
        ' 99 is not a declared member. All three of these exception types derive from
        ' ArgumentException, so Program would report them as InvalidArgument.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() FileHasher.ComputeHash(filePath, CType(99, HashAlgorithmType)))
    End Sub

End Class
