<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataTableView
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ViewTable1 = New Veltalix.UI.Table.ViewTable()
        Me.SuspendLayout()
        '
        'ViewTable1
        '
        Me.ViewTable1.HeadUnitHeight = 0
        Me.ViewTable1.Location = New System.Drawing.Point(2, 2)
        Me.ViewTable1.Name = "ViewTable1"
        Me.ViewTable1.Size = New System.Drawing.Size(456, 146)
        Me.ViewTable1.StatisticsVisible = True
        Me.ViewTable1.TabIndex = 0
        Me.ViewTable1.UnitHeight = 22
        '
        'DataTableView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ViewTable1)
        Me.Name = "DataTableView"
        Me.Size = New System.Drawing.Size(460, 150)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ViewTable1 As Veltalix.UI.Table.ViewTable

End Class
