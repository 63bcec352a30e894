' Stores the same Json tree in a UTF-8 file whose bytes are each altered by Encryption before
' writing and altered the same way after reading. It reuses JsonFile's path handling and
' constructor flow, overriding only LoadFromFile and SaveToFile to insert the byte step.
Imports System.IO
Imports System.Text

''' <summary>
''' 已加密的Json文件
''' </summary>
Public Class JsonFileWithEncryption
    Inherits JsonFile

    ''' <summary>
    ''' Veltalix.IO.Json对象
    ''' </summary>
    ''' <param name="Path">文件路径</param>
    Public Sub New(ByVal Path As String)
        MyBase.New(Path, Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' 编码
    ''' </summary>
    ''' <param name="theBytes">原始Utf8&lt;Byte&gt; 数组</param>
    Private Sub Encryption(ByRef theBytes() As Byte)
        ' Flips the lowest bit of each byte: even values go up one and odd values go down one. So
        ' 122 becomes 123, 123 becomes 122, 0 becomes 1 and 255 becomes 254, never leaving the
        ' byte range. Applying it twice restores the input, which is why one routine serves both
        ' load and save.
        For i As Integer = 0 To theBytes.Length - 1
            If theBytes(i) Mod 2 = 0 Then
                theBytes(i) += 1
            Else
                theBytes(i) -= 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' 从文件加载
    ''' </summary>
    Protected Overrides Sub LoadFromFile()
        If File.Exists(MyBase.Path) = True Then
            Using FS As FileStream = File.OpenRead(MyBase.Path)
                Dim FileBytes(FS.Length - 1) As Byte
                FS.Read(FileBytes, 0, FS.Length)

                ' Bytes are restored before UTF-8 decoding, because decoding the altered bytes
                ' would give different text.
                Call Encryption(FileBytes)
                Dim FileText As String = Encoding.UTF8.GetString(FileBytes).Trim
                FS.Close()
                Me.LoadFromString(FileText)
            End Using
        Else
            Dim TmpDirectory As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(MyBase.Path))
            If Directory.Exists(TmpDirectory) = False Then Directory.CreateDirectory(TmpDirectory)
            MyBase.Object.Items("Ver").Value = "1.0"
            Me.SaveToFile()
        End If
    End Sub

    ''' <summary>
    ''' 保存到文件
    ''' </summary>
    Public Overrides Sub SaveToFile()
        If File.Exists(MyBase.Path) = True Then
            File.Delete(MyBase.Path)
        End If
        Using FS As FileStream = File.OpenWrite(MyBase.Path)
            Dim FileBytes() As Byte = Encoding.UTF8.GetBytes(MyBase.Object.ToString(0))
            ' Applied after encoding the text to bytes, the exact reverse of the load order.
            Call Encryption(FileBytes)
            FS.Write(FileBytes, 0, FileBytes.Length)
            FS.Close()
        End Using
    End Sub

End Class
