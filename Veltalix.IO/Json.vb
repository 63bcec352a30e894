''' <summary>
''' Veltalix.IO.Json对象
''' </summary>
Public Class Json
    Implements IDisposable

    ''' <summary>
    ''' Object对象
    ''' </summary>
    Private MyObject As New ObjectIntegrated
    ''' <summary>
    ''' Object对象
    ''' </summary>
    Public ReadOnly Property [Object]() As ObjectIntegrated
        Get
            ' The root node is created with the instance and never reassigned. LoadFromString adds
            ' into it, so loading twice accumulates pairs in the same tree.
            Return MyObject
        End Get
    End Property
    ''' <summary>
    ''' 根对象的数据菜单
    ''' </summary>
    Public ReadOnly Property Items As ObjectCollection
        Get
            ' Shortcut to the root's pairs; this is the same collection object as [Object].Items.
            Return MyObject.Items
        End Get
    End Property
    ''' <summary>
    ''' 根对象的子对象
    ''' </summary>
    Public ReadOnly Property Objects As ObjectIntegratedCollection
        Get
            Return MyObject.Objects
        End Get
    End Property

    ''' <summary>
    ''' 字符串缓存
    ''' </summary>
    Private MyStrings As New List(Of StringCache)
    ''' <summary>
    ''' 字符串缓存
    ''' </summary>
    Private Structure StringCache
        Dim Name As String
        Dim [String] As String
    End Structure

    ''' <summary>
    ''' 将转义字符还原
    ''' </summary>
    ''' <param name="str">字符串值</param>
    ''' <returns>召回后的值</returns>
    ''' <exception cref="System.Exception">无效的'\'指代,如只需输入'\'字符,请使用'\\'</exception>
    Private Function getValueStr(ByVal str As String) As Object
        ' Undoes the escapes written by ObjectItem.ToString in one pass, with escaping marking a
        ' pending backslash. For example, a\\b becomes a\b, a\nb becomes a, a line break and b,
        ' and a\tb throws because t follows a pending backslash. A lone backslash at the very end
        ' is dropped without error.
        Dim value As String = ""
        Dim escaping As Boolean = False
        For i As Integer = 0 To str.Length - 1
            Select Case str(i)
                Case "\"c
                    If escaping = True Then
                        value += "\"
                        escaping = False
                    Else
                        escaping = True
                    End If
                Case """"c
                    ' Only an escaped quote reaches here.
                    value += str(i)
                    escaping = False
                Case "n"c
                    ' n is special only right after a backslash; otherwise it is an ordinary
                    ' letter.
                    If escaping Then
                        value += vbNewLine
                        escaping = False
                    Else
                        value += str(i)
                    End If
                Case Else
                    If escaping Then Throw New Exception("无效的'\'指代,如只需输入'\'字符,请使用'\\'")
                    value += str(i)
            End Select
        Next
        Return value
    End Function
    ''' <summary>
    ''' 从字符串加载
    ''' </summary>
    ''' <param name="str">字符串文本</param>
    ''' <exception cref="System.Exception">语法不正确</exception>
    Public Sub LoadFromString(ByVal str As String)
        ' Parses with one left-to-right character scan and no recursion. Text accumulates in
        ' TmpKeyValue, a colon outside quotes and brackets turns it into the pending key, and a
        ' comma or closing brace commits that key with the unescaped text as a pair on the current
        ' node. Quote characters only toggle InQuotes and are not stored, so keys and string
        ' values lose their quotes, while numbers stay as text.
        Dim lineNumber As Integer = 1
        str = str.Trim
        ' After trimming, the text must start with { and end with }, or the method throws; blank
        ' input therefore throws too.
        If str.StartsWith("{") And str.EndsWith("}") Then
            Dim JsonStr As String = str
            ' nowObject is the node receiving pairs. It starts at the root, moves down on { and
            ' moves back up on }.
            Dim nowObject As ObjectIntegrated = MyObject
            Dim TmpKeyName As String = ""
            Dim UnescapedValue As String = ""
            Dim TmpKeyValue As String = ""
            Dim InQuotes As Boolean = False
            Dim InArray As Boolean = False
            ' Indices 1 to length-2 skip the outer braces, which stand for the root already held
            ' in MyObject. For {} the loop does not run at all.
            For tmpI As Integer = 1 To Len(JsonStr) - 2
                Dim Character As String = JsonStr.Substring(tmpI, 1)
                Select Case Character
                    Case ":"
                        ' Outside quotes and brackets, the collected text becomes the trimmed key.
                        ' Inside them, the colon is data, as in a time string or an array.
                        If InQuotes = False And InArray = False Then
                            TmpKeyName = TmpKeyValue.Trim
                            TmpKeyValue = ""
                        Else
                            TmpKeyValue += Character
                        End If

                    Case ","
                        If InQuotes = False And InArray = False Then
                            ' An empty key name means nothing is pending, as right after a child's
                            ' closing brace, so the comma is only a separator.
                            If TmpKeyName <> "" Then
                                UnescapedValue = getValueStr(TmpKeyValue)

                                Dim tmpItem As New ObjectItem
                                tmpItem.Name = TmpKeyName
                                tmpItem.Value = UnescapedValue
                                nowObject.Items.Add(tmpItem)
                                TmpKeyName = ""
                                TmpKeyValue = ""
                            End If
                        Else
                            TmpKeyValue += Character
                        End If
                    Case """"
                        ' A quote after an odd run of '\' inside a quoted value is part of it.
                        If InQuotes And (TmpKeyValue.Length - TmpKeyValue.TrimEnd("\"c).Length) Mod 2 = 1 Then
                            TmpKeyValue += Character
                        Else
                            ' Otherwise the quote opens or closes a string and is discarded. For
                            ' example, after collecting x\\ the run of backslashes is even, so a
                            ' following quote closes the string.
                            InQuotes = Not InQuotes
                        End If
                    Case " "
                        ' Spaces outside strings and arrays are dropped, so layout whitespace
                        ' around keys and values vanishes.
                        If InQuotes = True Or InArray Then
                            TmpKeyValue += " "
                        End If
                    Case "["
                        ' Brackets are kept in the value so ObjectItem.ToString writes it back
                        ' raw. Until the closing ], commas and colons count as data.
                        InArray = True
                        TmpKeyValue += Character
                    Case "]"
                        InArray = False
                        TmpKeyValue += Character
                    Case "{"
                        ' The pending key names the new child, which becomes the current node; its
                        ' Parent link is how } returns here.
                        Dim TmpObj As New ObjectIntegrated(nowObject)
                        TmpObj.Name = TmpKeyName
                        nowObject.Objects.Add(TmpObj)
                        nowObject = TmpObj
                        TmpKeyName = ""
                    Case "}"
                        ' A pair still pending before } (one with no trailing comma) is committed
                        ' to the child before climbing back to the parent.
                        If TmpKeyName <> "" Then
                            UnescapedValue = getValueStr(TmpKeyValue)

                            Dim TmpItem As New ObjectItem
                            TmpItem.Name = TmpKeyName
                            TmpItem.Value = UnescapedValue
                            nowObject.Items.Add(TmpItem)
                            TmpKeyValue = ""
                            TmpKeyName = ""
                        End If
                        nowObject = nowObject.Parent
                    Case vbNewLine, vbLf
                        ' Line breaks are discarded from the collected text, and each line feed
                        ' increments lineNumber.
                        TmpKeyValue += ""
                        lineNumber += 1
                    Case vbCr
                        TmpKeyValue += ""
                    Case Else
                        TmpKeyValue += Character
                End Select
            Next
            ' The root's last pair is followed only by the outer }, which the loop skipped, so it
            ' is committed here.
            If TmpKeyName <> "" Then
                UnescapedValue = getValueStr(TmpKeyValue)

                Dim TmpItem As New ObjectItem
                TmpItem.Name = TmpKeyName
                TmpItem.Value = UnescapedValue
                nowObject.Items.Add(TmpItem)
                TmpKeyValue = ""
            End If
        Else
            Throw New Exception("语法不正确")
        End If
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then

            End If

        End If
        disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
