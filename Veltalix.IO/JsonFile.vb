' Binds the Json tree to a file. The constructor records the path and text encoding and
' immediately calls LoadFromFile, which either parses the existing file or creates a new one
' holding Ver=1.0. SaveToFile serialises the root with indentation and rewrites the whole file.
' Both steps are Overridable, so a subclass can change the byte handling while reusing the path
' kept here.
Imports System.IO
Imports System.Text

''' <summary>
''' Json文件
''' </summary>
Public Class JsonFile
    Inherits Json

    Private MyPath As String = ""
    Private MyEncoder As Encoding

    ''' <summary>
    ''' Json文件
    ''' </summary>
    ''' <param name="Path">文件路径</param>
    ''' <param name="Encoder">编码器</param>
    Public Sub New(ByVal Path As String, ByVal Encoder As Encoding)
        ' MyPath and MyEncoder must be set before LoadFromFile runs, because an override called
        ' from this constructor reads Path.
        MyPath = Path
        MyEncoder = Encoder
        LoadFromFile()
    End Sub
    ''' <summary>
    ''' 文件路径
    ''' </summary>
    Protected ReadOnly Property Path As String
        Get
            Return MyPath
        End Get
    End Property

    ''' <summary>
    ''' 从文件加载
    ''' </summary>
    Protected Overridable Sub LoadFromFile()
        If File.Exists(MyPath) = True Then
            Using FS As FileStream = File.OpenRead(MyPath)
                ' VB array bounds are inclusive, so the buffer matches the file length. For an
                ' empty file the buffer is empty, and LoadFromString throws on the blank text.
                Dim FileBytes(FS.Length - 1) As Byte
                FS.Read(FileBytes, 0, FS.Length)


                Dim FileText As String = MyEncoder.GetString(FileBytes).Trim
                FS.Close()
                Me.LoadFromString(FileText)
            End Using
        Else
            ' GetFullPath comes first so that a bare file name resolves against the current
            ' directory and GetDirectoryName returns a real folder.
            Dim TmpDirectory As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(MyPath))
            If Directory.Exists(TmpDirectory) = False Then Directory.CreateDirectory(TmpDirectory)
            ' The name indexer adds Ver on first access, and SaveToFile then writes the file, so
            ' constructing with a missing path creates it.
            MyBase.Object.Items("Ver").Value = "1.0"
            Me.SaveToFile()
        End If
    End Sub

    ''' <summary>
    ''' 保存到文件
    ''' </summary>
    Public Overridable Sub SaveToFile()
        If File.Exists(MyPath) = True Then
            ' The file is deleted first because File.OpenWrite does not truncate; without this,
            ' shorter text would leave old bytes at the end.
            File.Delete(MyPath)
        End If
        Using FS As FileStream = File.OpenWrite(MyPath)
            Dim FileBytes() As Byte = MyEncoder.GetBytes(MyBase.Object.ToString(0))

            FS.Write(FileBytes, 0, FileBytes.Length)
            FS.Close()
        End Using
    End Sub

End Class
