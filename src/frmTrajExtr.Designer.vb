<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTrajExtr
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTrajExtr))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.cmdPrev = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.txtFrameNo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtTotFrames = New System.Windows.Forms.TextBox()
        Me.txtTime = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.lblVehNo = New System.Windows.Forms.Label()
        Me.txtVehNo = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmdDel = New System.Windows.Forms.Button()
        Me.lstVehType = New System.Windows.Forms.ListBox()
        Me.cmdGoTo = New System.Windows.Forms.Button()
        Me.cmdExport = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Cross
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(1280, 720)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "csv"
        '
        'cmdPrev
        '
        Me.cmdPrev.Location = New System.Drawing.Point(1291, 116)
        Me.cmdPrev.Name = "cmdPrev"
        Me.cmdPrev.Size = New System.Drawing.Size(63, 28)
        Me.cmdPrev.TabIndex = 1
        Me.cmdPrev.Text = "Previous"
        Me.cmdPrev.UseVisualStyleBackColor = True
        '
        'cmdNext
        '
        Me.cmdNext.Location = New System.Drawing.Point(1291, 82)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(63, 28)
        Me.cmdNext.TabIndex = 0
        Me.cmdNext.Text = "Next"
        Me.cmdNext.UseVisualStyleBackColor = True
        '
        'txtFrameNo
        '
        Me.txtFrameNo.Location = New System.Drawing.Point(1283, 533)
        Me.txtFrameNo.Name = "txtFrameNo"
        Me.txtFrameNo.ReadOnly = True
        Me.txtFrameNo.Size = New System.Drawing.Size(76, 20)
        Me.txtFrameNo.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(1283, 511)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Frame Number"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(1283, 557)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Total Frames"
        '
        'txtTotFrames
        '
        Me.txtTotFrames.Location = New System.Drawing.Point(1283, 573)
        Me.txtTotFrames.Name = "txtTotFrames"
        Me.txtTotFrames.ReadOnly = True
        Me.txtTotFrames.Size = New System.Drawing.Size(76, 20)
        Me.txtTotFrames.TabIndex = 8
        '
        'txtTime
        '
        Me.txtTime.Location = New System.Drawing.Point(1286, 59)
        Me.txtTime.Name = "txtTime"
        Me.txtTime.ReadOnly = True
        Me.txtTime.Size = New System.Drawing.Size(76, 20)
        Me.txtTime.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(1288, 43)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Time (Sec)"
        '
        'cmdOpen
        '
        Me.cmdOpen.Location = New System.Drawing.Point(1291, 12)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(63, 28)
        Me.cmdOpen.TabIndex = 0
        Me.cmdOpen.Text = "Open"
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(1291, 357)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(62, 36)
        Me.cmdSave.TabIndex = 13
        Me.cmdSave.Text = "Save Vehicle"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'lblVehNo
        '
        Me.lblVehNo.AutoSize = True
        Me.lblVehNo.Location = New System.Drawing.Point(1283, 147)
        Me.lblVehNo.Name = "lblVehNo"
        Me.lblVehNo.Size = New System.Drawing.Size(82, 13)
        Me.lblVehNo.TabIndex = 14
        Me.lblVehNo.Text = "Vehicle Number"
        '
        'txtVehNo
        '
        Me.txtVehNo.Location = New System.Drawing.Point(1295, 163)
        Me.txtVehNo.Name = "txtVehNo"
        Me.txtVehNo.ReadOnly = True
        Me.txtVehNo.Size = New System.Drawing.Size(58, 20)
        Me.txtVehNo.TabIndex = 15
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(1288, 186)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Vehicle Type"
        '
        'cmdDel
        '
        Me.cmdDel.Location = New System.Drawing.Point(1291, 399)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(62, 36)
        Me.cmdDel.TabIndex = 20
        Me.cmdDel.Text = "Delete Last Entry"
        Me.cmdDel.UseVisualStyleBackColor = True
        '
        'lstVehType
        '
        Me.lstVehType.FormattingEnabled = True
        Me.lstVehType.Items.AddRange(New Object() {"Bike", "Auto", "Car", "LCV", "Bus", "Heavy", "Multi Axle"})
        Me.lstVehType.Location = New System.Drawing.Point(1290, 202)
        Me.lstVehType.Name = "lstVehType"
        Me.lstVehType.Size = New System.Drawing.Size(63, 108)
        Me.lstVehType.TabIndex = 21
        '
        'cmdGoTo
        '
        Me.cmdGoTo.Location = New System.Drawing.Point(1291, 316)
        Me.cmdGoTo.Name = "cmdGoTo"
        Me.cmdGoTo.Size = New System.Drawing.Size(63, 35)
        Me.cmdGoTo.TabIndex = 22
        Me.cmdGoTo.Text = "Go To (Time)"
        Me.cmdGoTo.UseVisualStyleBackColor = True
        '
        'cmdExport
        '
        Me.cmdExport.Location = New System.Drawing.Point(1291, 441)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(62, 36)
        Me.cmdExport.TabIndex = 23
        Me.cmdExport.Text = "Export Data"
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'frmTrajExtr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(1362, 691)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.cmdGoTo)
        Me.Controls.Add(Me.lstVehType)
        Me.Controls.Add(Me.cmdDel)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtVehNo)
        Me.Controls.Add(Me.lblVehNo)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtTime)
        Me.Controls.Add(Me.txtTotFrames)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtFrameNo)
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.cmdPrev)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmTrajExtr"
        Me.Text = "Vehicle Trajectory Extractor"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents cmdPrev As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents txtFrameNo As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTotFrames As System.Windows.Forms.TextBox
    Friend WithEvents txtTime As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents lblVehNo As System.Windows.Forms.Label
    Friend WithEvents txtVehNo As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents lstVehType As System.Windows.Forms.ListBox
    Friend WithEvents cmdGoTo As System.Windows.Forms.Button
    Friend WithEvents cmdExport As System.Windows.Forms.Button
End Class
