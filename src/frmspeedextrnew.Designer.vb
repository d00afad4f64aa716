<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmspeedextrnew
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmspeedextrnew))
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.cmdGoTo = New System.Windows.Forms.Button()
        Me.lstVehType = New System.Windows.Forms.ListBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtVehNo = New System.Windows.Forms.TextBox()
        Me.lblVehNo = New System.Windows.Forms.Label()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtTime = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFrameNo = New System.Windows.Forms.TextBox()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.txtTotFrames = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cmdPause = New System.Windows.Forms.Button()
        Me.cmdSlow = New System.Windows.Forms.Button()
        Me.cmdFast = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdExport
        '
        Me.cmdExport.Location = New System.Drawing.Point(1289, 359)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(62, 36)
        Me.cmdExport.TabIndex = 41
        Me.cmdExport.Text = "Export Data"
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'cmdGoTo
        '
        Me.cmdGoTo.Location = New System.Drawing.Point(1289, 318)
        Me.cmdGoTo.Name = "cmdGoTo"
        Me.cmdGoTo.Size = New System.Drawing.Size(63, 35)
        Me.cmdGoTo.TabIndex = 40
        Me.cmdGoTo.Text = "Go To (Time)"
        Me.cmdGoTo.UseVisualStyleBackColor = True
        '
        'lstVehType
        '
        Me.lstVehType.Enabled = False
        Me.lstVehType.FormattingEnabled = True
        Me.lstVehType.Items.AddRange(New Object() {"Bike" & Global.Microsoft.VisualBasic.ChrW(9) & "B", "Auto" & Global.Microsoft.VisualBasic.ChrW(9) & "A", "Car" & Global.Microsoft.VisualBasic.ChrW(9) & "C", "LCV" & Global.Microsoft.VisualBasic.ChrW(9) & "L", "Bus" & Global.Microsoft.VisualBasic.ChrW(9) & "U", "Heavy" & Global.Microsoft.VisualBasic.ChrW(9) & "H", "Multi Axle" & Global.Microsoft.VisualBasic.ChrW(9) & "M"})
        Me.lstVehType.Location = New System.Drawing.Point(1288, 204)
        Me.lstVehType.Name = "lstVehType"
        Me.lstVehType.Size = New System.Drawing.Size(63, 108)
        Me.lstVehType.TabIndex = 39
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(1286, 188)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 13)
        Me.Label4.TabIndex = 37
        Me.Label4.Text = "Vehicle Type"
        '
        'txtVehNo
        '
        Me.txtVehNo.Location = New System.Drawing.Point(1290, 61)
        Me.txtVehNo.Name = "txtVehNo"
        Me.txtVehNo.ReadOnly = True
        Me.txtVehNo.Size = New System.Drawing.Size(58, 20)
        Me.txtVehNo.TabIndex = 36
        '
        'lblVehNo
        '
        Me.lblVehNo.AutoSize = True
        Me.lblVehNo.Location = New System.Drawing.Point(1278, 45)
        Me.lblVehNo.Name = "lblVehNo"
        Me.lblVehNo.Size = New System.Drawing.Size(82, 13)
        Me.lblVehNo.TabIndex = 35
        Me.lblVehNo.Text = "Vehicle Number"
        '
        'cmdOpen
        '
        Me.cmdOpen.Location = New System.Drawing.Point(1289, 14)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(63, 28)
        Me.cmdOpen.TabIndex = 26
        Me.cmdOpen.Text = "Open"
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(1281, 598)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 13)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Time (Sec)"
        '
        'txtTime
        '
        Me.txtTime.Location = New System.Drawing.Point(1281, 614)
        Me.txtTime.Name = "txtTime"
        Me.txtTime.ReadOnly = True
        Me.txtTime.Size = New System.Drawing.Size(76, 20)
        Me.txtTime.TabIndex = 32
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(1281, 559)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "Total Frames"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(1281, 513)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 29
        Me.Label1.Text = "Frame Number"
        '
        'txtFrameNo
        '
        Me.txtFrameNo.Location = New System.Drawing.Point(1281, 535)
        Me.txtFrameNo.Name = "txtFrameNo"
        Me.txtFrameNo.ReadOnly = True
        Me.txtFrameNo.Size = New System.Drawing.Size(76, 20)
        Me.txtFrameNo.TabIndex = 28
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "csv"
        '
        'txtTotFrames
        '
        Me.txtTotFrames.Location = New System.Drawing.Point(1281, 575)
        Me.txtTotFrames.Name = "txtTotFrames"
        Me.txtTotFrames.ReadOnly = True
        Me.txtTotFrames.Size = New System.Drawing.Size(76, 20)
        Me.txtTotFrames.TabIndex = 31
        '
        'PictureBox1
        '
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Cross
        Me.PictureBox1.Location = New System.Drawing.Point(-2, 2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(1280, 720)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 24
        Me.PictureBox1.TabStop = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 16
        '
        'cmdPause
        '
        Me.cmdPause.Location = New System.Drawing.Point(1288, 158)
        Me.cmdPause.Name = "cmdPause"
        Me.cmdPause.Size = New System.Drawing.Size(62, 26)
        Me.cmdPause.TabIndex = 57
        Me.cmdPause.Text = "Play"
        Me.cmdPause.UseVisualStyleBackColor = True
        '
        'cmdSlow
        '
        Me.cmdSlow.Location = New System.Drawing.Point(1288, 90)
        Me.cmdSlow.Name = "cmdSlow"
        Me.cmdSlow.Size = New System.Drawing.Size(63, 28)
        Me.cmdSlow.TabIndex = 55
        Me.cmdSlow.Text = "Slow"
        Me.cmdSlow.UseVisualStyleBackColor = True
        '
        'cmdFast
        '
        Me.cmdFast.Location = New System.Drawing.Point(1288, 124)
        Me.cmdFast.Name = "cmdFast"
        Me.cmdFast.Size = New System.Drawing.Size(63, 28)
        Me.cmdFast.TabIndex = 56
        Me.cmdFast.Text = "Fast"
        Me.cmdFast.UseVisualStyleBackColor = True
        '
        'frmspeedextrnew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1365, 729)
        Me.Controls.Add(Me.cmdPause)
        Me.Controls.Add(Me.cmdSlow)
        Me.Controls.Add(Me.cmdFast)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.cmdGoTo)
        Me.Controls.Add(Me.lstVehType)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtVehNo)
        Me.Controls.Add(Me.lblVehNo)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtTime)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtFrameNo)
        Me.Controls.Add(Me.txtTotFrames)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmspeedextrnew"
        Me.RightToLeftLayout = True
        Me.Text = "Speed Extraction"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdExport As System.Windows.Forms.Button
    Friend WithEvents cmdGoTo As System.Windows.Forms.Button
    Friend WithEvents lstVehType As System.Windows.Forms.ListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtVehNo As System.Windows.Forms.TextBox
    Friend WithEvents lblVehNo As System.Windows.Forms.Label
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtTime As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFrameNo As System.Windows.Forms.TextBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents txtTotFrames As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cmdPause As System.Windows.Forms.Button
    Friend WithEvents cmdSlow As System.Windows.Forms.Button
    Friend WithEvents cmdFast As System.Windows.Forms.Button
End Class
