<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Board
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
        Me.components = New System.ComponentModel.Container
        Me.OpenDlg = New System.Windows.Forms.OpenFileDialog
        Me.PoPTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Frame = New System.Windows.Forms.PictureBox
        Me.Caption = New System.Windows.Forms.Label
        Me.CloseButton = New System.Windows.Forms.Button
        Me.Minimize = New System.Windows.Forms.Button
        Me.AboutButton = New System.Windows.Forms.Button
        CType(Me.Frame, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OpenDlg
        '
        Me.OpenDlg.FileName = "Prince.exe"
        Me.OpenDlg.Filter = "Prince.exe|*.exe"
        Me.OpenDlg.Title = "Select executable Prince.exe to run the game"
        '
        'PoPTimer
        '
        Me.PoPTimer.Interval = 25
        '
        'Frame
        '
        Me.Frame.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.Frame.BackColor = System.Drawing.Color.Transparent
        Me.Frame.Location = New System.Drawing.Point(2, 32)
        Me.Frame.Margin = New System.Windows.Forms.Padding(0)
        Me.Frame.Name = "Frame"
        Me.Frame.Size = New System.Drawing.Size(416, 142)
        Me.Frame.TabIndex = 0
        Me.Frame.TabStop = False
        '
        'Caption
        '
        Me.Caption.BackColor = System.Drawing.Color.DodgerBlue
        Me.Caption.Cursor = System.Windows.Forms.Cursors.Default
        Me.Caption.Dock = System.Windows.Forms.DockStyle.Top
        Me.Caption.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption.ForeColor = System.Drawing.Color.White
        Me.Caption.Image = Global.PoP_Overall.My.Resources.Resources.xLogo
        Me.Caption.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Caption.Location = New System.Drawing.Point(0, 0)
        Me.Caption.Margin = New System.Windows.Forms.Padding(0)
        Me.Caption.Name = "Caption"
        Me.Caption.Size = New System.Drawing.Size(420, 32)
        Me.Caption.TabIndex = 5
        Me.Caption.Text = "      PoP OverAll - Version 1.0"
        Me.Caption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CloseButton.ForeColor = System.Drawing.Color.DodgerBlue
        Me.CloseButton.Location = New System.Drawing.Point(387, 1)
        Me.CloseButton.Margin = New System.Windows.Forms.Padding(0)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(32, 32)
        Me.CloseButton.TabIndex = 6
        Me.CloseButton.TabStop = False
        Me.CloseButton.Text = "X"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'Minimize
        '
        Me.Minimize.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Minimize.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Minimize.ForeColor = System.Drawing.Color.DodgerBlue
        Me.Minimize.Location = New System.Drawing.Point(356, 1)
        Me.Minimize.Margin = New System.Windows.Forms.Padding(0)
        Me.Minimize.Name = "Minimize"
        Me.Minimize.Size = New System.Drawing.Size(32, 32)
        Me.Minimize.TabIndex = 7
        Me.Minimize.TabStop = False
        Me.Minimize.Text = "-"
        Me.Minimize.UseVisualStyleBackColor = True
        '
        'AboutButton
        '
        Me.AboutButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AboutButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AboutButton.ForeColor = System.Drawing.Color.DodgerBlue
        Me.AboutButton.Location = New System.Drawing.Point(325, 1)
        Me.AboutButton.Margin = New System.Windows.Forms.Padding(0)
        Me.AboutButton.Name = "AboutButton"
        Me.AboutButton.Size = New System.Drawing.Size(32, 32)
        Me.AboutButton.TabIndex = 8
        Me.AboutButton.TabStop = False
        Me.AboutButton.Text = "i"
        Me.AboutButton.UseVisualStyleBackColor = True
        '
        'Board
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DodgerBlue
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(420, 176)
        Me.Controls.Add(Me.AboutButton)
        Me.Controls.Add(Me.Minimize)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.Frame)
        Me.Controls.Add(Me.Caption)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.Name = "Board"
        Me.ShowInTaskbar = False
        Me.Text = "PoP Overall 1.0"
        CType(Me.Frame, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Frame As System.Windows.Forms.PictureBox
    Friend WithEvents OpenDlg As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PoPTimer As System.Windows.Forms.Timer
    Friend WithEvents Caption As System.Windows.Forms.Label
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents Minimize As System.Windows.Forms.Button
    Friend WithEvents AboutButton As System.Windows.Forms.Button

End Class
