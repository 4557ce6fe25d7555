<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Cbo_Driver = New System.Windows.Forms.ComboBox()
        Me.Cbo_COM = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'Cbo_Driver
        '
        Me.Cbo_Driver.FormattingEnabled = True
        Me.Cbo_Driver.Location = New System.Drawing.Point(64, 12)
        Me.Cbo_Driver.Name = "Cbo_Driver"
        Me.Cbo_Driver.Size = New System.Drawing.Size(179, 21)
        Me.Cbo_Driver.TabIndex = 1
        Me.Cbo_Driver.Visible = False
        '
        'Cbo_COM
        '
        Me.Cbo_COM.FormattingEnabled = True
        Me.Cbo_COM.Location = New System.Drawing.Point(64, 39)
        Me.Cbo_COM.Name = "Cbo_COM"
        Me.Cbo_COM.Size = New System.Drawing.Size(179, 21)
        Me.Cbo_COM.TabIndex = 2
        Me.Cbo_COM.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(306, 77)
        Me.Controls.Add(Me.Cbo_COM)
        Me.Controls.Add(Me.Cbo_Driver)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GeneraEtiqueta"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Cbo_Driver As System.Windows.Forms.ComboBox
    Friend WithEvents Cbo_COM As System.Windows.Forms.ComboBox

End Class
