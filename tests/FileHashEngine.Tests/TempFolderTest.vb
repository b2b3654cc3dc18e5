''' <summary>
''' Gives each test a folder of its own for the file it writes, deleted after the test.
''' </summary>
Public MustInherit Class TempFolderTest
    Implements IDisposable

    Protected ReadOnly Folder As String = Directory.CreateTempSubdirectory().FullName

    Protected Function WriteFile(content As Byte()) As String
        Dim filePath = Path.Combine(Folder, "input.bin")
        File.WriteAllBytes(filePath, content)
        Return filePath
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

End Class
