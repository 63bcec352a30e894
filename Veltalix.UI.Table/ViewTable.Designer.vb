Partial Class ViewTable
    Inherits Table

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'ViewTable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.Name = "ViewTable"
        Me.ResumeLayout(False)

    End Sub

End Class
