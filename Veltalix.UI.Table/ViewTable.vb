' Routes keyboard input for the table through a hidden read-only TextBox. When the table gets
' focus or a mouse press, focus moves to that box. Arrow keys move the selected cell through
' ItemSelect, and every other key is passed on through the table's own KeyDown event. A left
' double-click on the body with a cell selected raises SelectConfirm with that cell.
Partial Public Class ViewTable

    Private _TextBox As New TextBox

    Public Sub New()
        With _TextBox
            ' Placed at a negative Y so it sits outside the visible area but stays Visible, which
            ' it must be to take focus and key events.
            .Location = New Point(0, -100)
            .Visible = True
            .ReadOnly = True
            AddHandler .KeyDown, AddressOf TextBox_KeyDown
            AddHandler .MouseWheel, AddressOf TextBox_MouseWheel
        End With
        Controls.Add(_TextBox)

        ' Labels the first statistics cell, rebuilds the columns and starts the table with two
        ' empty rows.
        Statistics(0).Value = "合计"
        UpdateColumns()
        Rows.Add()
        Rows.Add()
    End Sub
    Private Sub ViewTable_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        _TextBox.Focus()
    End Sub
    Private Sub ViewTable_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub ViewTable_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        _TextBox.Focus()
    End Sub

    Private Sub TextBox_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Private Sub TextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim RI As Integer = SelectedRowIndex
        Dim CI As Integer = SelectedColumnIndex
        Select Case e.KeyCode
            Case Keys.Up
                If RI > 0 Then
                    Me.ItemSelect(CI, RI - 1, TableEventArgs.EventFromType.KeyPress)
                    ' Suppressed only when the selection moved; at the top row the key is left to
                    ' the read-only text box.
                    e.SuppressKeyPress = True
                End If
            Case Keys.Down
                If RI < Me.Rows.Count - 1 Then
                    Me.ItemSelect(CI, RI + 1, TableEventArgs.EventFromType.KeyPress)
                    e.SuppressKeyPress = True
                End If
            Case Keys.Left
                Dim NI As Integer = GetBeforeColumnIndex(CI)
                ' Moves to that column only when GetBeforeColumnIndex reports a lower index.
                If NI < CI Then
                    Me.ItemSelect(NI, RI, TableEventArgs.EventFromType.KeyPress)
                    e.SuppressKeyPress = True
                End If
            Case Keys.Right
                Dim NI As Integer = GetNextColumnIndex(CI)

                ' At the last column no higher index comes back, so the selection stays put.
                If NI > CI Then
                    Me.ItemSelect(NI, RI, TableEventArgs.EventFromType.KeyPress)
                    e.SuppressKeyPress = True
                End If
            Case Else
                RaiseEvent KeyDown(sender, e)
        End Select
    End Sub

    Public Event KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    Public Event SelectConfirm(ByVal sender As Object, ByVal e As TableEventArgs)


    Private Sub ViewTable_Load_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub

    Private Sub ViewTable_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If Me.MouseObject = MouseOverObject.Body Then
                ' Both indexes must be non-negative, so a double-click with no current selection
                ' raises nothing.
                If Me.SelectedRowIndex >= 0 And Me.SelectedColumnIndex >= 0 Then
                    Dim EA As _
                        New TableEventArgs(Me.SelectedColumnIndex, Me.SelectedRowIndex, TableEventArgs.EventFromType.MouseLButton)
                    RaiseEvent SelectConfirm(Me, EA)
                End If
            End If
        End If

    End Sub
End Class
