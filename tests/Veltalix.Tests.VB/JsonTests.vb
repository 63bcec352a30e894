' Tests the Json reader and writer of Veltalix.IO on a dialect with unquoted keys, and the
' JsonFile classes that create, save and reload settings files. The encrypted variant is checked
' at the byte level.
Imports System.IO
Imports System.Text
Imports Veltalix.IO

Public Class JsonTests

    <Fact>
    Public Sub ParsesTheSettingsDialectAndWritesItBack()
        Dim j As New Json
        ' Keys are unquoted. "\\" becomes one backslash, "\n" becomes CrLf, and the array is kept
        ' as its raw text "[1, 2]".
        j.LoadFromString("{Client:{Name:""Shop A"",Ver:2.5,Path:""C:\\Data\\x"",Note:""a\nb""},List:[1, 2]}")
        Assert.Equal("Shop A", j.Objects("Client").Items("Name").Value)
        Assert.Equal("C:\Data\x", j.Objects("Client").Items("Path").Value)
        Assert.Equal("a" & vbCrLf & "b", j.Objects("Client").Items("Note").Value)
        Assert.Equal("[1, 2]", j.Items("List").Value)

        ' Quotes, a trailing space and a comma must all survive ToString(0) and a second parse.
        j.Items("Title").Value = "say ""hi"" "
        j.Items("Count").Value = "1,000"
        Dim back As New Json
        back.LoadFromString(j.Object.ToString(0))
        Assert.Equal("say ""hi"" ", back.Items("Title").Value)
        Assert.Equal("1,000", back.Items("Count").Value)
        Assert.Equal("C:\Data\x", back.Objects("Client").Items("Path").Value)
        Assert.Equal("a" & vbCrLf & "b", back.Objects("Client").Items("Note").Value)
        Assert.Equal("2.5", back.Objects("Client").Items("Ver").Value)
    End Sub

    <Fact>
    Public Sub RefusesTextThatIsNotAnObjectOrABadEscape()
        ' Text without braces and the unknown escape "\q" must both throw.
        Assert.Throws(Of Exception)(Sub() Call New Json().LoadFromString("Name:1"))
        Assert.Throws(Of Exception)(Sub() Call New Json().LoadFromString("{Name:""a\qb""}"))
    End Sub

    <Fact>
    Public Sub JsonFileCreatesAMissingFileAndSavesAndLoads()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim p As String = Path.Combine(dir, "a.json")
        Dim f As New JsonFile(p, Encoding.UTF8)
        ' The constructor creates the missing folder and file with default content that holds
        ' Ver:1.0.
        Assert.Contains("Ver:1.0", File.ReadAllText(p))
        f.Objects("Server").Items("Host").Value = "localhost"
        f.SaveToFile()
        Assert.Equal("localhost", New JsonFile(p, Encoding.UTF8).Objects("Server").Items("Host").Value)
        Dim cwd As String = Environment.CurrentDirectory
        ' A relative name resolves against the current directory, which is restored in Finally.
        Environment.CurrentDirectory = dir
        Try
            Assert.NotNull(New JsonFile("b.json", Encoding.UTF8))
            Assert.True(File.Exists(Path.Combine(dir, "b.json")))
        Finally
            Environment.CurrentDirectory = cwd
        End Try
    End Sub

    <Fact>
    Public Sub JsonFileWithEncryptionStoresEveryByteXorOne()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim p As String = Path.Combine(dir, "Reg.json")
        Dim f As New JsonFileWithEncryption(p)
        f.Items("Name").Value = "ab"
        f.SaveToFile()
        Dim raw() As Byte = File.ReadAllBytes(p)
        ' Each stored byte is XORed with 1. Undoing that must give the plain dialect text.
        Dim plain() As Byte = raw.Select(Function(b) CByte(b Xor 1)).ToArray()
        Assert.Contains("Name:""ab""", Encoding.UTF8.GetString(plain))
        Assert.Contains("Ver:1.0", Encoding.UTF8.GetString(plain))
        Assert.Equal("ab", New JsonFileWithEncryption(p).Items("Name").Value)
    End Sub

End Class
