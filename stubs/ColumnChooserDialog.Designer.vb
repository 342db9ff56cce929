' Stand-in for the grid control library's column chooser window: its designer part.
Namespace Infragistics.Win.UltraWinGrid

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ColumnChooserDialog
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

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.ColumnChooserControl = New Infragistics.Win.UltraWinGrid.UltraGridColumnChooser()
            Me.SuspendLayout()
            '
            'ColumnChooserControl
            '
            Me.ColumnChooserControl.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ColumnChooserControl.Name = "ColumnChooserControl"
            '
            'ColumnChooserDialog
            '
            Me.ClientSize = New System.Drawing.Size(180, 260)
            Me.Controls.Add(Me.ColumnChooserControl)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
            Me.Name = "ColumnChooserDialog"
            Me.ShowInTaskbar = False
            Me.Text = "Column Chooser"
            Me.ResumeLayout(False)

        End Sub
        Public WithEvents ColumnChooserControl As Infragistics.Win.UltraWinGrid.UltraGridColumnChooser

    End Class

End Namespace
