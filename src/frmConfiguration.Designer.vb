<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfiguration
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lnk2000 As System.Windows.Forms.LinkLabel
    Friend WithEvents lnk2005 As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkUpdate As System.Windows.Forms.LinkLabel
    Friend WithEvents gbLiveUpdate As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lkExit As System.Windows.Forms.LinkLabel

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfiguration))
        Me.lnk2000 = New System.Windows.Forms.LinkLabel()
        Me.lnk2005 = New System.Windows.Forms.LinkLabel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lnkUpdate = New System.Windows.Forms.LinkLabel()
        Me.lkExit = New System.Windows.Forms.LinkLabel()
        Me.gbLiveUpdate = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbLiveUpdate.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lnk2000
        '
        Me.lnk2000.Location = New System.Drawing.Point(22, 16)
        Me.lnk2000.Name = "lnk2000"
        Me.lnk2000.Size = New System.Drawing.Size(112, 24)
        Me.lnk2000.TabIndex = 3
        Me.lnk2000.TabStop = True
        Me.lnk2000.Text = "For SQL Server 2000"
        '
        'lnk2005
        '
        Me.lnk2005.Location = New System.Drawing.Point(22, 40)
        Me.lnk2005.Name = "lnk2005"
        Me.lnk2005.Size = New System.Drawing.Size(235, 24)
        Me.lnk2005.TabIndex = 4
        Me.lnk2005.TabStop = True
        Me.lnk2005.Text = "For SQL Server 2005 and up"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(16, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(344, 64)
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'lnkUpdate
        '
        Me.lnkUpdate.Location = New System.Drawing.Point(22, 26)
        Me.lnkUpdate.Name = "lnkUpdate"
        Me.lnkUpdate.Size = New System.Drawing.Size(144, 24)
        Me.lnkUpdate.TabIndex = 7
        Me.lnkUpdate.TabStop = True
        Me.lnkUpdate.Text = "Check for Update"
        '
        'lkExit
        '
        Me.lkExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lkExit.Location = New System.Drawing.Point(320, 264)
        Me.lkExit.Name = "lkExit"
        Me.lkExit.Size = New System.Drawing.Size(40, 24)
        Me.lkExit.TabIndex = 8
        Me.lkExit.TabStop = True
        Me.lkExit.Text = "Exit"
        '
        'gbLiveUpdate
        '
        Me.gbLiveUpdate.Controls.Add(Me.lnkUpdate)
        Me.gbLiveUpdate.Location = New System.Drawing.Point(16, 194)
        Me.gbLiveUpdate.Name = "gbLiveUpdate"
        Me.gbLiveUpdate.Size = New System.Drawing.Size(344, 67)
        Me.gbLiveUpdate.TabIndex = 9
        Me.gbLiveUpdate.TabStop = False
        Me.gbLiveUpdate.Text = "Live Update"
        Me.gbLiveUpdate.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lnk2005)
        Me.GroupBox1.Controls.Add(Me.lnk2000)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 78)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(344, 110)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GalriTra"
        '
        'frmConfiguration
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(376, 293)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbLiveUpdate)
        Me.Controls.Add(Me.lkExit)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmConfiguration"
        Me.Text = "Report Portal Setup"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbLiveUpdate.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
