''' <summary>
''' Checks that constructing MAIN_Class registers itself in G, derives the root from the program
''' folder, and creates temp and ENQUETES under that root.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub MAIN_Class_TakesTheRootFromTheProgramFolderAndCreatesItsFolders()
        Dim PROGDIR = My.Application.Info.DirectoryPath
        ' The root is the program folder minus its last 11 characters, so a 30-character path
        ' gives its first 19.
        Dim ROOT = PROGDIR.Substring(0, PROGDIR.Length - 11)
        Using D As New DIALOGS()
            Dim M As New LANLETEC.MAIN_Class
            Assert.Same(M, LANLETEC.G.MAIN)
            Assert.Equal(ROOT, LANLETEC.G.MYROOTMAP)
            Assert.Equal(ROOT, CU.G.ROOTDIR)
            Assert.Contains(PROGDIR, D.TEXTS)
        End Using
        ' These checks run after D is disposed, so the folders must still exist then.
        For Each SUB_ In {"temp", "ENQUETES"}
            Assert.True(Directory.Exists(Path.Combine(ROOT, SUB_)), SUB_)
        Next
    End Sub
End Class
