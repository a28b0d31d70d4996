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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.lvRestorePoints = New System.Windows.Forms.ListView()
        Me.btnListSystemRestore = New System.Windows.Forms.Button()
        Me.btnMountSystemRestore = New System.Windows.Forms.Button()
        Me.btnUnmountSystemRestore = New System.Windows.Forms.Button()
        Me.btnDeleteSystemRestore = New System.Windows.Forms.Button()
        Me.btnLaunchSystemProtection = New System.Windows.Forms.Button()
        Me.lblSystemRestoreEnabledDisabled = New System.Windows.Forms.Label()
        Me.lblSystemRestoreEnabledDisabledTitle = New System.Windows.Forms.Label()
        Me.lblDiskSpaceUsedBySystemRestore = New System.Windows.Forms.Label()
        Me.lblDiskSpaceTitle = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btnCreateSystemRestore = New System.Windows.Forms.Button()
        Me.btnEnableSystemRestore = New System.Windows.Forms.Button()
        Me.btnDisableSystemRestore = New System.Windows.Forms.Button()
        Me.btnRestoreSystemRestore = New System.Windows.Forms.Button()
        Me.tbStatusSystemRestore = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnListShadowCopy = New System.Windows.Forms.Button()
        Me.lblMaxSpaceAvailableToSystemRestoreTitle = New System.Windows.Forms.Label()
        Me.lblMaxSpaceAvailableToSystemRestore = New System.Windows.Forms.Label()
        Me.lblOSName = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lvRestorePoints
        '
        Me.lvRestorePoints.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvRestorePoints.HideSelection = False
        Me.lvRestorePoints.Location = New System.Drawing.Point(12, 147)
        Me.lvRestorePoints.Name = "lvRestorePoints"
        Me.lvRestorePoints.Size = New System.Drawing.Size(746, 265)
        Me.lvRestorePoints.TabIndex = 0
        Me.lvRestorePoints.UseCompatibleStateImageBehavior = False
        Me.lvRestorePoints.View = System.Windows.Forms.View.Details
        '
        'btnListSystemRestore
        '
        Me.btnListSystemRestore.Location = New System.Drawing.Point(12, 12)
        Me.btnListSystemRestore.Name = "btnListSystemRestore"
        Me.btnListSystemRestore.Size = New System.Drawing.Size(75, 23)
        Me.btnListSystemRestore.TabIndex = 1
        Me.btnListSystemRestore.Text = "List"
        Me.btnListSystemRestore.UseVisualStyleBackColor = True
        '
        'btnMountSystemRestore
        '
        Me.btnMountSystemRestore.Location = New System.Drawing.Point(412, 12)
        Me.btnMountSystemRestore.Name = "btnMountSystemRestore"
        Me.btnMountSystemRestore.Size = New System.Drawing.Size(75, 23)
        Me.btnMountSystemRestore.TabIndex = 2
        Me.btnMountSystemRestore.Text = "Mount"
        Me.btnMountSystemRestore.UseVisualStyleBackColor = True
        '
        'btnUnmountSystemRestore
        '
        Me.btnUnmountSystemRestore.Location = New System.Drawing.Point(412, 41)
        Me.btnUnmountSystemRestore.Name = "btnUnmountSystemRestore"
        Me.btnUnmountSystemRestore.Size = New System.Drawing.Size(75, 23)
        Me.btnUnmountSystemRestore.TabIndex = 3
        Me.btnUnmountSystemRestore.Text = "Unmount"
        Me.btnUnmountSystemRestore.UseVisualStyleBackColor = True
        '
        'btnDeleteSystemRestore
        '
        Me.btnDeleteSystemRestore.Location = New System.Drawing.Point(512, 12)
        Me.btnDeleteSystemRestore.Name = "btnDeleteSystemRestore"
        Me.btnDeleteSystemRestore.Size = New System.Drawing.Size(75, 23)
        Me.btnDeleteSystemRestore.TabIndex = 4
        Me.btnDeleteSystemRestore.Text = "Delete"
        Me.btnDeleteSystemRestore.UseVisualStyleBackColor = True
        '
        'btnLaunchSystemProtection
        '
        Me.btnLaunchSystemProtection.Location = New System.Drawing.Point(112, 12)
        Me.btnLaunchSystemProtection.Name = "btnLaunchSystemProtection"
        Me.btnLaunchSystemProtection.Size = New System.Drawing.Size(75, 58)
        Me.btnLaunchSystemProtection.TabIndex = 5
        Me.btnLaunchSystemProtection.Text = "Launch System Protection"
        Me.btnLaunchSystemProtection.UseVisualStyleBackColor = True
        '
        'lblSystemRestoreEnabledDisabled
        '
        Me.lblSystemRestoreEnabledDisabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSystemRestoreEnabledDisabled.Location = New System.Drawing.Point(138, 118)
        Me.lblSystemRestoreEnabledDisabled.Name = "lblSystemRestoreEnabledDisabled"
        Me.lblSystemRestoreEnabledDisabled.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSystemRestoreEnabledDisabled.Size = New System.Drawing.Size(68, 13)
        Me.lblSystemRestoreEnabledDisabled.TabIndex = 33
        '
        'lblSystemRestoreEnabledDisabledTitle
        '
        Me.lblSystemRestoreEnabledDisabledTitle.AutoSize = True
        Me.lblSystemRestoreEnabledDisabledTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSystemRestoreEnabledDisabledTitle.Location = New System.Drawing.Point(12, 118)
        Me.lblSystemRestoreEnabledDisabledTitle.Name = "lblSystemRestoreEnabledDisabledTitle"
        Me.lblSystemRestoreEnabledDisabledTitle.Size = New System.Drawing.Size(101, 13)
        Me.lblSystemRestoreEnabledDisabledTitle.TabIndex = 32
        Me.lblSystemRestoreEnabledDisabledTitle.Text = "System Restore:"
        '
        'lblDiskSpaceUsedBySystemRestore
        '
        Me.lblDiskSpaceUsedBySystemRestore.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDiskSpaceUsedBySystemRestore.Location = New System.Drawing.Point(680, 94)
        Me.lblDiskSpaceUsedBySystemRestore.Name = "lblDiskSpaceUsedBySystemRestore"
        Me.lblDiskSpaceUsedBySystemRestore.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDiskSpaceUsedBySystemRestore.Size = New System.Drawing.Size(65, 13)
        Me.lblDiskSpaceUsedBySystemRestore.TabIndex = 31
        Me.lblDiskSpaceUsedBySystemRestore.Text = "-"
        '
        'lblDiskSpaceTitle
        '
        Me.lblDiskSpaceTitle.AutoSize = True
        Me.lblDiskSpaceTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDiskSpaceTitle.Location = New System.Drawing.Point(410, 94)
        Me.lblDiskSpaceTitle.Name = "lblDiskSpaceTitle"
        Me.lblDiskSpaceTitle.Size = New System.Drawing.Size(195, 13)
        Me.lblDiskSpaceTitle.TabIndex = 30
        Me.lblDiskSpaceTitle.Text = "Disk space used by Shadow Copy:"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(701, 28)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(57, 57)
        Me.PictureBox1.TabIndex = 34
        Me.PictureBox1.TabStop = False
        '
        'btnCreateSystemRestore
        '
        Me.btnCreateSystemRestore.Location = New System.Drawing.Point(212, 12)
        Me.btnCreateSystemRestore.Name = "btnCreateSystemRestore"
        Me.btnCreateSystemRestore.Size = New System.Drawing.Size(75, 23)
        Me.btnCreateSystemRestore.TabIndex = 35
        Me.btnCreateSystemRestore.Text = "Create"
        Me.btnCreateSystemRestore.UseVisualStyleBackColor = True
        '
        'btnEnableSystemRestore
        '
        Me.btnEnableSystemRestore.Location = New System.Drawing.Point(312, 12)
        Me.btnEnableSystemRestore.Name = "btnEnableSystemRestore"
        Me.btnEnableSystemRestore.Size = New System.Drawing.Size(75, 23)
        Me.btnEnableSystemRestore.TabIndex = 36
        Me.btnEnableSystemRestore.Text = "Enable"
        Me.btnEnableSystemRestore.UseVisualStyleBackColor = True
        '
        'btnDisableSystemRestore
        '
        Me.btnDisableSystemRestore.Location = New System.Drawing.Point(312, 41)
        Me.btnDisableSystemRestore.Name = "btnDisableSystemRestore"
        Me.btnDisableSystemRestore.Size = New System.Drawing.Size(75, 23)
        Me.btnDisableSystemRestore.TabIndex = 37
        Me.btnDisableSystemRestore.Text = "Disable"
        Me.btnDisableSystemRestore.UseVisualStyleBackColor = True
        '
        'btnRestoreSystemRestore
        '
        Me.btnRestoreSystemRestore.Location = New System.Drawing.Point(612, 12)
        Me.btnRestoreSystemRestore.Name = "btnRestoreSystemRestore"
        Me.btnRestoreSystemRestore.Size = New System.Drawing.Size(75, 23)
        Me.btnRestoreSystemRestore.TabIndex = 38
        Me.btnRestoreSystemRestore.Text = "Restore"
        Me.btnRestoreSystemRestore.UseVisualStyleBackColor = True
        '
        'tbStatusSystemRestore
        '
        Me.tbStatusSystemRestore.Location = New System.Drawing.Point(60, 435)
        Me.tbStatusSystemRestore.Name = "tbStatusSystemRestore"
        Me.tbStatusSystemRestore.Size = New System.Drawing.Size(681, 20)
        Me.tbStatusSystemRestore.TabIndex = 39
        Me.tbStatusSystemRestore.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 438)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(42, 13)
        Me.Label2.TabIndex = 40
        Me.Label2.Text = "Status:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 94)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(112, 13)
        Me.Label3.TabIndex = 41
        Me.Label3.Text = "Operating System:"
        '
        'btnListShadowCopy
        '
        Me.btnListShadowCopy.Location = New System.Drawing.Point(12, 41)
        Me.btnListShadowCopy.Name = "btnListShadowCopy"
        Me.btnListShadowCopy.Size = New System.Drawing.Size(75, 23)
        Me.btnListShadowCopy.TabIndex = 43
        Me.btnListShadowCopy.Text = "List"
        Me.btnListShadowCopy.UseVisualStyleBackColor = True
        '
        'lblMaxSpaceAvailableToSystemRestoreTitle
        '
        Me.lblMaxSpaceAvailableToSystemRestoreTitle.AutoSize = True
        Me.lblMaxSpaceAvailableToSystemRestoreTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxSpaceAvailableToSystemRestoreTitle.Location = New System.Drawing.Point(410, 118)
        Me.lblMaxSpaceAvailableToSystemRestoreTitle.Name = "lblMaxSpaceAvailableToSystemRestoreTitle"
        Me.lblMaxSpaceAvailableToSystemRestoreTitle.Size = New System.Drawing.Size(217, 13)
        Me.lblMaxSpaceAvailableToSystemRestoreTitle.TabIndex = 44
        Me.lblMaxSpaceAvailableToSystemRestoreTitle.Text = "Max space available to Shadow Copy:"
        '
        'lblMaxSpaceAvailableToSystemRestore
        '
        Me.lblMaxSpaceAvailableToSystemRestore.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxSpaceAvailableToSystemRestore.Location = New System.Drawing.Point(680, 118)
        Me.lblMaxSpaceAvailableToSystemRestore.Name = "lblMaxSpaceAvailableToSystemRestore"
        Me.lblMaxSpaceAvailableToSystemRestore.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMaxSpaceAvailableToSystemRestore.Size = New System.Drawing.Size(65, 13)
        Me.lblMaxSpaceAvailableToSystemRestore.TabIndex = 45
        Me.lblMaxSpaceAvailableToSystemRestore.Text = "-"
        '
        'lblOSName
        '
        Me.lblOSName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOSName.Location = New System.Drawing.Point(138, 94)
        Me.lblOSName.Name = "lblOSName"
        Me.lblOSName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOSName.Size = New System.Drawing.Size(249, 13)
        Me.lblOSName.TabIndex = 46
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(770, 471)
        Me.Controls.Add(Me.lblOSName)
        Me.Controls.Add(Me.lblMaxSpaceAvailableToSystemRestore)
        Me.Controls.Add(Me.lblMaxSpaceAvailableToSystemRestoreTitle)
        Me.Controls.Add(Me.btnListShadowCopy)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbStatusSystemRestore)
        Me.Controls.Add(Me.btnRestoreSystemRestore)
        Me.Controls.Add(Me.btnDisableSystemRestore)
        Me.Controls.Add(Me.btnEnableSystemRestore)
        Me.Controls.Add(Me.btnCreateSystemRestore)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblSystemRestoreEnabledDisabled)
        Me.Controls.Add(Me.lblSystemRestoreEnabledDisabledTitle)
        Me.Controls.Add(Me.lblDiskSpaceUsedBySystemRestore)
        Me.Controls.Add(Me.lblDiskSpaceTitle)
        Me.Controls.Add(Me.btnLaunchSystemProtection)
        Me.Controls.Add(Me.btnDeleteSystemRestore)
        Me.Controls.Add(Me.btnUnmountSystemRestore)
        Me.Controls.Add(Me.btnMountSystemRestore)
        Me.Controls.Add(Me.btnListSystemRestore)
        Me.Controls.Add(Me.lvRestorePoints)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Shadow Copy Explorer - 19/12/25"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lvRestorePoints As ListView
    Friend WithEvents btnListSystemRestore As Button
    Friend WithEvents btnMountSystemRestore As Button
    Friend WithEvents btnUnmountSystemRestore As Button
    Friend WithEvents btnDeleteSystemRestore As Button
    Friend WithEvents btnLaunchSystemProtection As Button
    Private WithEvents lblSystemRestoreEnabledDisabled As Label
    Private WithEvents lblSystemRestoreEnabledDisabledTitle As Label
    Private WithEvents lblDiskSpaceUsedBySystemRestore As Label
    Private WithEvents lblDiskSpaceTitle As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents btnCreateSystemRestore As Button
    Friend WithEvents btnEnableSystemRestore As Button
    Friend WithEvents btnDisableSystemRestore As Button
    Friend WithEvents btnRestoreSystemRestore As Button
    Friend WithEvents tbStatusSystemRestore As TextBox
    Private WithEvents Label2 As Label
    Private WithEvents Label3 As Label
    Friend WithEvents btnListShadowCopy As Button
    Private WithEvents lblMaxSpaceAvailableToSystemRestoreTitle As Label
    Private WithEvents lblMaxSpaceAvailableToSystemRestore As Label
    Private WithEvents lblOSName As Label
End Class
