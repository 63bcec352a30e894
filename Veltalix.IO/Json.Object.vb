' Holds a JSON-like document as a tree and writes it back out as text. Each ObjectIntegrated node
' owns an ObjectCollection of name/value pairs (ObjectItem, with every value kept as a plain
' string) and an ObjectIntegratedCollection of named child nodes, plus an optional link to its
' parent. Serialisation runs top-down: a node renders its pairs first, then its children, and each
' ObjectItem decides per value whether to write it bare or quoted. The string indexers on both
' collections look up by name and append a new empty entry when none matches, so reading an
' unknown name grows the tree. Dispose cascades from a node through both collections to every pair
' and child.
Imports System.Collections.ObjectModel

Partial Public Class Json
    ''' <summary>
    ''' 键值对
    ''' </summary>
    Public Class ObjectItem
        Implements IDisposable

        ''' <summary>
        ''' Both fields start empty, so a pair with nothing assigned renders as :"" (empty name,
        ''' quoted empty value).
        ''' </summary>
        Private MyName As String = ""
        Private MyValue As String = ""

        ''' <summary>
        ''' 键值对
        ''' </summary>
        Public Sub New()
            Me.MyName = ""
            Me.MyValue = ""
        End Sub
        ''' <summary>
        ''' 键
        ''' </summary>
        Public Property Name As String
            Get
                Return MyName
            End Get
            Set(ByVal value As String)
                MyName = value
            End Set
        End Property
        ''' <summary>
        ''' 值
        ''' </summary>
        Public Property Value As String
            Get
                Return MyValue
            End Get
            Set(ByVal value As String)
                MyValue = value
            End Set
        End Property

        ''' <summary>
        ''' 到字符串
        ''' </summary>
        ''' <returns>字符串文本</returns>
        Public Shadows Function ToString() As String
            ' Shadows hides Object.ToString only for calls made through an ObjectItem-typed
            ' reference, which is how the collections call it. Names are written without quotes.
            Dim str As String = ""
            Dim value As String = Me.Value
            ' Backslashes are doubled before CrLf becomes \n, so the backslash introduced by \n is
            ' not doubled again. This matches getValueStr in Json, which turns \\ back into one
            ' backslash and \n back into a line break.
            value = value.Replace("\", "\\")
            value = value.Replace(vbCrLf, "\n")
            ' Text wrapped in square brackets is written as-is, matching how LoadFromString keeps
            ' the brackets inside the value.
            If value.StartsWith("[") And value.EndsWith("]") Then
                str = Me.Name + ":" + value
            Else
                Dim num As Double = 0
                ' Values that parse as a double under invariant culture are written bare, since
                ' Float allows a sign, a decimal point and an exponent. For example, "1.0" gives
                ' Ver:1.0, while "1,5" fails to parse and is quoted.
                If Double.TryParse(value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, num) = True Then
                    str = Me.Name + ":" + value
                Else
                    ' Everything else is quoted, and inner quotes are escaped after the backslash
                    ' pass so their new backslashes are not doubled. For example, the value say
                    ' "hi" becomes name:"say \"hi\"".
                    str = Me.Name + ":" + """" + value.Replace("""", "\""") + """"
                End If
            End If
            Return str
        End Function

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

    ''' <summary>
    ''' 数据菜单
    ''' </summary>
    Public Class ObjectCollection
        Inherits Collection(Of ObjectItem)
        Implements IDisposable

        ''' <summary>
        ''' 数据菜单
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' 检索对象
        ''' </summary>
        ''' <param name="Name">键名</param>
        ''' <returns>键值对</returns>
        Default Public Overloads ReadOnly Property Item(ByVal Name As String) As ObjectItem
            Get
                ' Linear scan comparing Name with =. The first match wins, so a later pair with
                ' the same name, which LoadFromString can append, is never returned here.
                Dim x As ObjectItem = Nothing
                For Each y In Me
                    If y.Name = Name Then
                        x = y
                        Exit For
                    End If
                Next
                ' With no match, a pair with that name and an empty value is appended and
                ' returned. Even a read such as Items("Ver").Value therefore adds Ver if it is
                ' absent, and JsonFile relies on this to assign Ver.
                If x Is Nothing Then
                    x = New ObjectItem
                    x.Name = Name
                    x.Value = ""
                    Me.Add(x)
                End If
                Return x
            End Get
        End Property

        ''' <summary>
        ''' 到字符串
        ''' </summary>
        ''' <param name="SpaceLen">空格数</param>
        ''' <returns>字符串文本</returns>
        Public Overloads Function ToString(ByVal SpaceLen As Integer) As String
            ' Pairs are joined with a comma and CrLf, and each line is prefixed by SpaceLen
            ' spaces. With SpaceLen 4 and pairs a=1 and b=x, the lines are "    a:1," and "
            ' b:"x"". An empty collection yields an empty string, which ObjectIntegrated tests
            ' for.
            Dim str As String = ""
            For Each x In Me
                If str = "" Then
                    str = Space(SpaceLen) + x.ToString
                Else
                    str += "," + vbCrLf + Space(SpaceLen) + x.ToString
                End If
            Next
            Return str
        End Function

        ''' <summary>
        ''' 到字符串
        ''' </summary>
        ''' <returns>字符串文本</returns>
        Public Overloads Function ToString() As String
            ' Compact form: same order, joined by commas with no whitespace or line breaks.
            Dim str As String = ""
            For Each x In Me
                If str = "" Then
                    str = x.ToString()
                Else
                    str += "," + x.ToString()
                End If
            Next
            Return str
        End Function


#Region "IDisposable Support"
        Private disposedValue As Boolean
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not disposedValue Then
                If disposing Then

                End If

            End If

            ' Each contained pair is disposed on every call, outside the disposedValue check.
            For Each x In Me
                x.Dispose()
            Next
            disposedValue = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' 数据集合
    ''' </summary>
    Public Class ObjectIntegrated
        Implements IDisposable

        ''' <summary>
        ''' MyParent is the upward link that LoadFromString follows on a closing brace. It is set
        ''' only by the constructor and has no setter.
        ''' </summary>
        Private MyParent As ObjectIntegrated
        Private MyName As String = ""
        ''' <summary>
        ''' Both collections are created in each constructor, so Items and Objects are never
        ''' Nothing.
        ''' </summary>
        Private MyItems As ObjectCollection
        Private MyObjects As ObjectIntegratedCollection

        ''' <summary>
        ''' 数据项名称
        ''' </summary>
        Public Property Name As String
            Get
                Return MyName
            End Get
            Set(ByVal value As String)
                MyName = value
            End Set
        End Property
        ''' <summary>
        ''' 数据集合
        ''' </summary>
        Public Sub New()
            MyName = ""
            MyParent = Nothing
            MyItems = New ObjectCollection
            MyObjects = New ObjectIntegratedCollection
        End Sub
        ''' <summary>
        ''' 数据集合
        ''' </summary>
        ''' <param name="Parent">父对象</param>
        Public Sub New(ByVal Parent As ObjectIntegrated)
            ' LoadFromString uses this form so that closing a child returns to this parent. The
            ' parameterless form, used for the root and by the name indexer, leaves Parent as
            ' Nothing.
            MyName = ""
            MyParent = Parent
            MyItems = New ObjectCollection
            MyObjects = New ObjectIntegratedCollection
        End Sub
        ''' <summary>
        ''' 父对象
        ''' </summary>
        Public ReadOnly Property Parent As ObjectIntegrated
            Get
                Return MyParent
            End Get
        End Property
        ''' <summary>
        ''' 数据菜单
        ''' </summary>
        Public ReadOnly Property Items As ObjectCollection
            Get
                Return MyItems
            End Get
        End Property
        ''' <summary>
        ''' 子对象
        ''' </summary>
        Public ReadOnly Property Objects As ObjectIntegratedCollection
            Get
                Return MyObjects
            End Get
        End Property

        ''' <summary>
        ''' 到字符串
        ''' </summary>
        ''' <returns>字符串文本</returns>
        Public Overloads Function ToString() As String
            ' Pairs come before child objects, and the comma between the two groups is added only
            ' when both are non-empty. For example, a node named cfg with pair a=1 and an empty
            ' child sub gives cfg:{a:1,sub:{}}.
            Dim BackStr As String = ""
            BackStr = Me.MyItems.ToString
            If BackStr = "" Then
                BackStr = Me.MyObjects.ToString
            Else
                Dim objstr As String = Me.MyObjects.ToString
                If objstr <> "" Then BackStr += "," + objstr
            End If
            ' An unnamed node, such as the root, renders as bare braces; a named one is prefixed
            ' with its name and a colon.
            If Me.Name = "" Then
                BackStr = "{" + BackStr + "}"
            Else
                BackStr = Me.Name + ":{" + BackStr + "}"
            End If
            Return BackStr
        End Function

        ''' <summary>
        ''' 到字符串
        ''' </summary>
        ''' <param name="SpaceLen">空格数</param>
        ''' <returns>字符串文本</returns>
        Public Overloads Function ToString(ByVal SpaceLen As Integer) As String
            Dim BackStr As String = ""
            ' Contents are rendered four spaces deeper than this node's braces, with CrLf between
            ' braces and contents. SaveToFile calls this with 0 on the root, so a root holding
            ' only Ver=1.0 becomes {, then "    Ver:1.0", then }. An empty node still gets an
            ' empty line between its braces.
            BackStr = Me.MyItems.ToString(SpaceLen + 4)
            If BackStr = "" Then
                BackStr = Me.MyObjects.ToString(SpaceLen + 4)
            Else
                Dim objstr As String = Me.MyObjects.ToString(SpaceLen + 4)
                If objstr <> "" Then BackStr += "," + vbCrLf + Space(SpaceLen) + objstr
            End If
            If Me.Name = "" Then
                BackStr = Space(SpaceLen) + "{" + vbCrLf + BackStr + vbCrLf + Space(SpaceLen) + "}"
            Else
                BackStr = Space(SpaceLen) + Me.Name + ":{" + vbCrLf + BackStr + vbCrLf + Space(SpaceLen) + "}"
            End If
            Return BackStr
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not disposedValue Then
                If disposing Then

                End If

            End If
            ' Disposes its pairs and then the whole child subtree, outside the disposedValue
            ' check.
            MyItems.Dispose()
            MyObjects.Dispose()
            disposedValue = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' 数据集合
    ''' </summary>
    Public Class ObjectIntegratedCollection
        Inherits Collection(Of ObjectIntegrated)
        Implements IDisposable

        ''' <summary>
        ''' 数据集合
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' 查找或添加指定名称的集合
        ''' </summary>
        ''' <param name="Name">名称</param>
        ''' <returns>集合对象</returns>
        Default Public Overloads ReadOnly Property Item(ByVal Name As String) As ObjectIntegrated
            Get
                ' Same find-or-create lookup as ObjectCollection.Item: the first node with an
                ' equal name is returned, otherwise a new empty node with that name is appended.
                Dim x As ObjectIntegrated = Nothing
                For Each y In Me
                    If y.Name = Name Then
                        x = y
                        Exit For
                    End If
                Next
                If x Is Nothing Then
                    x = New ObjectIntegrated
                    x.Name = Name
                    Me.Add(x)
                End If
                Return x
            End Get
        End Property

        ''' <summary>
        ''' 到字符串
        ''' </summary>
        ''' <returns>字符串文本</returns>
        Public Overloads Function ToString() As String
            Dim str As String = ""
            For Each x In Me
                If str = "" Then
                    str = x.ToString
                Else
                    str += "," + x.ToString
                End If
            Next
            Return str
        End Function

        ''' <summary>
        ''' 到字符串
        ''' </summary>
        ''' <returns>字符串文本</returns>
        Public Overloads Function ToString(ByVal SpaceLen As Integer) As String
            ' Each child already indents itself by SpaceLen, so only a comma and CrLf are inserted
            ' between children.
            Dim str As String = ""
            For Each x In Me
                If str = "" Then
                    str = x.ToString(SpaceLen)
                Else
                    str += "," + vbCrLf + x.ToString(SpaceLen)
                End If
            Next
            Return str
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not disposedValue Then
                If disposing Then

                End If

            End If

            ' Disposing the collection disposes every child node, which in turn disposes its own
            ' subtree.
            For Each x In Me
                x.Dispose()
            Next
            disposedValue = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Class
