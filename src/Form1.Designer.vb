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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.cmdRefreshApps = New System.Windows.Forms.Button()
        Me.txtConnServer = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdconnectvc = New System.Windows.Forms.Button()
        Me.txtvc = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TV_IC = New System.Windows.Forms.TreeView()
        Me.cm = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyValueToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ICImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdPopTree = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.chkExpandAll = New System.Windows.Forms.CheckBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewByMasterVMSnapshotToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.lblstatus = New System.Windows.Forms.Label()
        Me.pblock = New System.Windows.Forms.PictureBox()
        Me.pbvdis = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.pbvgood = New System.Windows.Forms.PictureBox()
        Me.pbverror = New System.Windows.Forms.PictureBox()
        Me.pbvcerror = New System.Windows.Forms.PictureBox()
        Me.pbvcconn = New System.Windows.Forms.PictureBox()
        Me.pbvcdc = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cm.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.pblock, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbvdis, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbvgood, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbverror, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbvcerror, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbvcconn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbvcdc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdRefreshApps
        '
        Me.cmdRefreshApps.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRefreshApps.Location = New System.Drawing.Point(380, 25)
        Me.cmdRefreshApps.Name = "cmdRefreshApps"
        Me.cmdRefreshApps.Size = New System.Drawing.Size(179, 24)
        Me.cmdRefreshApps.TabIndex = 15
        Me.cmdRefreshApps.Text = "Connect to Server"
        Me.cmdRefreshApps.UseVisualStyleBackColor = True
        '
        'txtConnServer
        '
        Me.txtConnServer.Location = New System.Drawing.Point(172, 27)
        Me.txtConnServer.Name = "txtConnServer"
        Me.txtConnServer.Size = New System.Drawing.Size(202, 22)
        Me.txtConnServer.TabIndex = 14
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(160, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Horizon Connection Server:"
        '
        'cmdconnectvc
        '
        Me.cmdconnectvc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdconnectvc.Location = New System.Drawing.Point(380, 54)
        Me.cmdconnectvc.Name = "cmdconnectvc"
        Me.cmdconnectvc.Size = New System.Drawing.Size(179, 24)
        Me.cmdconnectvc.TabIndex = 21
        Me.cmdconnectvc.Text = "Connect to Server"
        Me.cmdconnectvc.UseVisualStyleBackColor = True
        '
        'txtvc
        '
        Me.txtvc.Location = New System.Drawing.Point(172, 55)
        Me.txtvc.Name = "txtvc"
        Me.txtvc.Size = New System.Drawing.Size(202, 22)
        Me.txtvc.TabIndex = 20
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(80, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 13)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Virtual Center:"
        '
        'TV_IC
        '
        Me.TV_IC.ContextMenuStrip = Me.cm
        Me.TV_IC.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TV_IC.ImageIndex = 0
        Me.TV_IC.ImageList = Me.ICImageList
        Me.TV_IC.Location = New System.Drawing.Point(9, 85)
        Me.TV_IC.Name = "TV_IC"
        Me.TV_IC.SelectedImageIndex = 0
        Me.TV_IC.Size = New System.Drawing.Size(857, 288)
        Me.TV_IC.TabIndex = 26
        '
        'cm
        '
        Me.cm.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cm.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyValueToolStripMenuItem})
        Me.cm.Name = "ContextMenuStrip1"
        Me.cm.Size = New System.Drawing.Size(129, 26)
        '
        'CopyValueToolStripMenuItem
        '
        Me.CopyValueToolStripMenuItem.Name = "CopyValueToolStripMenuItem"
        Me.CopyValueToolStripMenuItem.Size = New System.Drawing.Size(128, 22)
        Me.CopyValueToolStripMenuItem.Text = "Copy Value"
        '
        'ICImageList
        '
        Me.ICImageList.ImageStream = CType(resources.GetObject("ICImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ICImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ICImageList.Images.SetKeyName(0, "VIClient_1_32512.ico")
        Me.ICImageList.Images.SetKeyName(1, "vmapputil_12220.ico")
        Me.ICImageList.Images.SetKeyName(2, "vmapputil_11662.ico")
        Me.ICImageList.Images.SetKeyName(3, "vmapputil_11804.ico")
        Me.ICImageList.Images.SetKeyName(4, "vmapputil_11807.ico")
        Me.ICImageList.Images.SetKeyName(5, "vmapputil_11805.ico")
        Me.ICImageList.Images.SetKeyName(6, "SETUPAPI_31.ico")
        Me.ICImageList.Images.SetKeyName(7, "SHELL32_1001.ico")
        Me.ICImageList.Images.SetKeyName(8, "vmware-vmrc_17.ico")
        Me.ICImageList.Images.SetKeyName(9, "wssm_114.ico")
        '
        'cmdPopTree
        '
        Me.cmdPopTree.Enabled = False
        Me.cmdPopTree.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPopTree.Location = New System.Drawing.Point(696, 37)
        Me.cmdPopTree.Name = "cmdPopTree"
        Me.cmdPopTree.Size = New System.Drawing.Size(109, 33)
        Me.cmdPopTree.TabIndex = 3
        Me.cmdPopTree.Text = "Populate Data"
        Me.cmdPopTree.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'chkExpandAll
        '
        Me.chkExpandAll.AutoSize = True
        Me.chkExpandAll.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkExpandAll.Location = New System.Drawing.Point(12, 376)
        Me.chkExpandAll.Name = "chkExpandAll"
        Me.chkExpandAll.Size = New System.Drawing.Size(82, 18)
        Me.chkExpandAll.TabIndex = 34
        Me.chkExpandAll.Text = "Expand All"
        Me.chkExpandAll.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.OptionsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(879, 24)
        Me.MenuStrip1.TabIndex = 35
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(115, 22)
        Me.AboutToolStripMenuItem.Text = "About..."
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(115, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem, Me.ViewByMasterVMSnapshotToolStripMenuItem})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(56, 20)
        Me.OptionsToolStripMenuItem.Text = "Options"
        '
        'ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem
        '
        Me.ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.Checked = True
        Me.ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.CheckOnClick = True
        Me.ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.Name = "ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem"
        Me.ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.Text = "Show Datacenters"
        '
        'ViewByMasterVMSnapshotToolStripMenuItem
        '
        Me.ViewByMasterVMSnapshotToolStripMenuItem.CheckOnClick = True
        Me.ViewByMasterVMSnapshotToolStripMenuItem.Name = "ViewByMasterVMSnapshotToolStripMenuItem"
        Me.ViewByMasterVMSnapshotToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.ViewByMasterVMSnapshotToolStripMenuItem.Text = "View By Master VM / Snapshot"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'cmdExport
        '
        Me.cmdExport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExport.Location = New System.Drawing.Point(745, 374)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(122, 23)
        Me.cmdExport.TabIndex = 36
        Me.cmdExport.Text = "Export to XML"
        Me.cmdExport.UseVisualStyleBackColor = True
        Me.cmdExport.Visible = False
        '
        'lblstatus
        '
        Me.lblstatus.Location = New System.Drawing.Point(100, 378)
        Me.lblstatus.Name = "lblstatus"
        Me.lblstatus.Size = New System.Drawing.Size(639, 14)
        Me.lblstatus.TabIndex = 37
        Me.lblstatus.Text = "Status"
        Me.lblstatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pblock
        '
        Me.pblock.Image = My.Resources.Resources.lock_icon__1_
        Me.pblock.Location = New System.Drawing.Point(595, 55)
        Me.pblock.Name = "pblock"
        Me.pblock.Size = New System.Drawing.Size(24, 24)
        Me.pblock.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pblock.TabIndex = 38
        Me.pblock.TabStop = False
        Me.pblock.Visible = False
        '
        'pbvdis
        '
        Me.pbvdis.Image = My.Resources.Resources.vmapputil_11678
        Me.pbvdis.Location = New System.Drawing.Point(565, 55)
        Me.pbvdis.Name = "pbvdis"
        Me.pbvdis.Size = New System.Drawing.Size(24, 24)
        Me.pbvdis.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbvdis.TabIndex = 28
        Me.pbvdis.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Image = My.Resources.Resources.gif_load
        Me.PictureBox1.Location = New System.Drawing.Point(364, 155)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(136, 139)
        Me.PictureBox1.TabIndex = 33
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'pbvgood
        '
        Me.pbvgood.Image = My.Resources.Resources.vmapputil_11670
        Me.pbvgood.Location = New System.Drawing.Point(565, 55)
        Me.pbvgood.Name = "pbvgood"
        Me.pbvgood.Size = New System.Drawing.Size(24, 24)
        Me.pbvgood.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbvgood.TabIndex = 30
        Me.pbvgood.TabStop = False
        '
        'pbverror
        '
        Me.pbverror.Image = My.Resources.Resources.vmapputil_11671
        Me.pbverror.Location = New System.Drawing.Point(565, 54)
        Me.pbverror.Name = "pbverror"
        Me.pbverror.Size = New System.Drawing.Size(24, 24)
        Me.pbverror.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbverror.TabIndex = 32
        Me.pbverror.TabStop = False
        '
        'pbvcerror
        '
        Me.pbvcerror.Image = My.Resources.Resources.vmapputil_11671
        Me.pbvcerror.Location = New System.Drawing.Point(565, 26)
        Me.pbvcerror.Name = "pbvcerror"
        Me.pbvcerror.Size = New System.Drawing.Size(24, 24)
        Me.pbvcerror.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbvcerror.TabIndex = 31
        Me.pbvcerror.TabStop = False
        Me.pbvcerror.Visible = False
        '
        'pbvcconn
        '
        Me.pbvcconn.Image = My.Resources.Resources.vmapputil_11670
        Me.pbvcconn.Location = New System.Drawing.Point(565, 25)
        Me.pbvcconn.Name = "pbvcconn"
        Me.pbvcconn.Size = New System.Drawing.Size(24, 24)
        Me.pbvcconn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbvcconn.TabIndex = 29
        Me.pbvcconn.TabStop = False
        Me.pbvcconn.Visible = False
        '
        'pbvcdc
        '
        Me.pbvcdc.Image = My.Resources.Resources.vmapputil_11678
        Me.pbvcdc.Location = New System.Drawing.Point(565, 25)
        Me.pbvcdc.Name = "pbvcdc"
        Me.pbvcdc.Size = New System.Drawing.Size(24, 24)
        Me.pbvcdc.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbvcdc.TabIndex = 27
        Me.pbvcdc.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.lock_icon__1_
        Me.PictureBox2.Location = New System.Drawing.Point(595, 26)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 39
        Me.PictureBox2.TabStop = False
        Me.PictureBox2.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(794, 378)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 16)
        Me.Label1.TabIndex = 40
        Me.Label1.Text = "Beta Build"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(879, 399)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.pblock)
        Me.Controls.Add(Me.lblstatus)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.pbvdis)
        Me.Controls.Add(Me.chkExpandAll)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.pbvgood)
        Me.Controls.Add(Me.pbverror)
        Me.Controls.Add(Me.pbvcerror)
        Me.Controls.Add(Me.pbvcconn)
        Me.Controls.Add(Me.pbvcdc)
        Me.Controls.Add(Me.cmdPopTree)
        Me.Controls.Add(Me.TV_IC)
        Me.Controls.Add(Me.cmdconnectvc)
        Me.Controls.Add(Me.txtvc)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdRefreshApps)
        Me.Controls.Add(Me.txtConnServer)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VMware Horizon Instant Clone Lookup Utility"
        Me.cm.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.pblock, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbvdis, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbvgood, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbverror, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbvcerror, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbvcconn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbvcdc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdRefreshApps As Button
    Friend WithEvents txtConnServer As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents cmdconnectvc As Button
    Friend WithEvents txtvc As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TV_IC As TreeView
    Friend WithEvents cmdPopTree As Button
    Friend WithEvents ICImageList As ImageList
    Friend WithEvents pbvcdc As PictureBox
    Friend WithEvents pbvdis As PictureBox
    Friend WithEvents pbvcconn As PictureBox
    Friend WithEvents pbvgood As PictureBox
    Friend WithEvents pbverror As PictureBox
    Friend WithEvents pbvcerror As PictureBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents chkExpandAll As CheckBox
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents FileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Timer1 As Timer
    Friend WithEvents cmdExport As Button
    Friend WithEvents ViewByMasterVMSnapshotToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents lblstatus As Label
    Friend WithEvents cm As ContextMenuStrip
    Friend WithEvents CopyValueToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents pblock As PictureBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents Label1 As Label
End Class
