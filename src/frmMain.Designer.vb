<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.pgbDownload = New System.Windows.Forms.ProgressBar
        Me.lblTrfStat = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.bwDownload = New System.ComponentModel.BackgroundWorker
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblPercent = New System.Windows.Forms.Label
        Me.tmrLoad = New System.Windows.Forms.Timer(Me.components)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pgbDownload
        '
        Me.pgbDownload.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pgbDownload.Location = New System.Drawing.Point(0, 229)
        Me.pgbDownload.Name = "pgbDownload"
        Me.pgbDownload.Size = New System.Drawing.Size(261, 23)
        Me.pgbDownload.Step = 1
        Me.pgbDownload.TabIndex = 1
        '
        'lblTrfStat
        '
        Me.lblTrfStat.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblTrfStat.ForeColor = System.Drawing.Color.Blue
        Me.lblTrfStat.Location = New System.Drawing.Point(0, 213)
        Me.lblTrfStat.Name = "lblTrfStat"
        Me.lblTrfStat.Size = New System.Drawing.Size(261, 16)
        Me.lblTrfStat.TabIndex = 3
        Me.lblTrfStat.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'lblStatus
        '
        Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStatus.Location = New System.Drawing.Point(0, 252)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(261, 15)
        Me.lblStatus.TabIndex = 4
        Me.lblStatus.Text = "Status..."
        '
        'bwDownload
        '
        Me.bwDownload.WorkerReportsProgress = True
        Me.bwDownload.WorkerSupportsCancellation = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(261, 192)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'lblPercent
        '
        Me.lblPercent.BackColor = System.Drawing.Color.DarkGray
        Me.lblPercent.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblPercent.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPercent.ForeColor = System.Drawing.Color.Black
        Me.lblPercent.Location = New System.Drawing.Point(0, 192)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(261, 21)
        Me.lblPercent.TabIndex = 6
        Me.lblPercent.Text = "0 %"
        Me.lblPercent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tmrLoad
        '
        Me.tmrLoad.Enabled = True
        Me.tmrLoad.Interval = 3000
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(261, 267)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblPercent)
        Me.Controls.Add(Me.lblTrfStat)
        Me.Controls.Add(Me.pgbDownload)
        Me.Controls.Add(Me.lblStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "E-Wallet System Updater"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pgbDownload As System.Windows.Forms.ProgressBar
    Friend WithEvents lblTrfStat As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents bwDownload As System.ComponentModel.BackgroundWorker
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents tmrLoad As System.Windows.Forms.Timer
End Class
