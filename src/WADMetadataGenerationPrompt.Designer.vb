Imports com.sap.bi.et.wad.ui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WADMetaDataGenerationPrompt
    Inherits com.sap.bi.et.wad.ui.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblDownload As com.sap.bi.et.wad.ui.Forms.Label
    Friend WithEvents btnCancel As com.sap.bi.et.wad.ui.Forms.Button
    Friend WithEvents btnLogon As com.sap.bi.et.wad.ui.Forms.Button
    Friend WithEvents txtTask As com.sap.bi.et.wad.ui.Forms.Label
    Friend WithEvents txtSubTask As com.sap.bi.et.wad.ui.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(WADMetaDataGenerationPrompt))
        Me.lblDownload = New com.sap.bi.et.wad.ui.Forms.Label()
        Me.btnLogon = New com.sap.bi.et.wad.ui.Forms.Button()
        Me.btnCancel = New com.sap.bi.et.wad.ui.Forms.Button()
        Me.txtTask = New com.sap.bi.et.wad.ui.Forms.Label()
        Me.txtSubTask = New com.sap.bi.et.wad.ui.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Timer1 = New System.Timers.Timer()
        Me.ctlDidyouKnow = New com.sap.bi.et.common.BExDidYouKnow.BExDidYouKnowControl()
        Me.pnlBottom = New com.sap.bi.et.wad.ui.Forms.Panel()
        Me.PictureBox1 = New com.sap.bi.et.wad.ui.Forms.PictureBox()
        Me.Panel2 = New com.sap.bi.et.wad.ui.Forms.Panel()
        Me.PictureBox2 = New com.sap.bi.et.wad.ui.Forms.PictureBox()
        Me.Panel3 = New com.sap.bi.et.wad.ui.Forms.Panel()
        Me.Panel1 = New com.sap.bi.et.wad.ui.Forms.Panel()
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDownload
        '
        Me.lblDownload.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDownload.BackColor = System.Drawing.Color.Transparent
        Me.lblDownload.Font = New System.Drawing.Font(com.sap.bi.et.wad.wadconst.GlobalConst.Fonts.EnhancedFontFamily, 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDownload.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDownload.Location = New System.Drawing.Point(5, 5)
        Me.lblDownload.Name = "lblDownload"
        Me.lblDownload.Size = New System.Drawing.Size(445, 65)
        Me.lblDownload.TabIndex = 30010
        Me.lblDownload.Text = "BI metadata for system &1 in language &2 is outdated or not yet installed. BI met" & _
            "adata for system &1 in language &2 is outdated or not yet installed. BI metadata " & _
            "for system &1 in language &2 is outdated or not yet installed. BI metadata for sy" & _
            "stem &1 in language &2 is outdated or not yet installed."
        Me.lblDownload.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnLogon
        '
        Me.btnLogon.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLogon.Appearance = Syncfusion.Windows.Forms.ButtonAppearance.Office2003
        Me.btnLogon.ComboEditBackColor = System.Drawing.Color.Empty
        Me.btnLogon.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnLogon.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnLogon.Location = New System.Drawing.Point(165, 10)
        Me.btnLogon.Name = "btnLogon"
        Me.btnLogon.Size = New System.Drawing.Size(140, 22)
        Me.btnLogon.TabIndex = 90010
        Me.btnLogon.Text = "Start Download"
        Me.btnLogon.UseVisualStyle = True
        Me.btnLogon.Visible = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Appearance = Syncfusion.Windows.Forms.ButtonAppearance.Office2003
        Me.btnCancel.ComboEditBackColor = System.Drawing.Color.Empty
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancel.Location = New System.Drawing.Point(320, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(140, 22)
        Me.btnCancel.TabIndex = 90020
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyle = True
        '
        'txtTask
        '
        Me.txtTask.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTask.BackColor = System.Drawing.Color.Transparent
        Me.txtTask.Font = New System.Drawing.Font(com.sap.bi.et.wad.wadconst.GlobalConst.Fonts.EnhancedFontFamily, 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTask.Location = New System.Drawing.Point(5, 5)
        Me.txtTask.Name = "txtTask"
        Me.txtTask.Size = New System.Drawing.Size(445, 16)
        Me.txtTask.TabIndex = 30020
        Me.txtTask.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSubTask
        '
        Me.txtSubTask.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSubTask.BackColor = System.Drawing.Color.Transparent
        Me.txtSubTask.Font = New System.Drawing.Font(com.sap.bi.et.wad.wadconst.GlobalConst.Fonts.EnhancedFontFamily, 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSubTask.Location = New System.Drawing.Point(5, 30)
        Me.txtSubTask.Name = "txtSubTask"
        Me.txtSubTask.Size = New System.Drawing.Size(445, 16)
        Me.txtSubTask.TabIndex = 4
        Me.txtSubTask.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.txtSubTask.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(5, 25)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(445, 14)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.TabIndex = 30030
        '
        'Timer1
        '
        Me.Timer1.SynchronizingObject = Me
        '
        'ctlDidyouKnow
        '
        Me.ctlDidyouKnow.BackColor = System.Drawing.SystemColors.Info
        Me.ctlDidyouKnow.Location = New System.Drawing.Point(10, 340)
        Me.ctlDidyouKnow.Name = "ctlDidyouKnow"
        Me.ctlDidyouKnow.Size = New System.Drawing.Size(480, 112)
        Me.ctlDidyouKnow.TabIndex = 6
        Me.ctlDidyouKnow.Visible = False
        '
        'pnlBottom
        '
        Me.pnlBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBottom.BackColor = System.Drawing.Color.White
        Me.pnlBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBottom.Controls.Add(Me.btnLogon)
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        Me.pnlBottom.Location = New System.Drawing.Point(-1, 180)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(481, 50)
        Me.pnlBottom.TabIndex = 7
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(80, 10)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(380, 40)
        Me.PictureBox1.TabIndex = 13
        Me.PictureBox1.TabStop = True
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.ProgressBar1)
        Me.Panel2.Controls.Add(Me.txtSubTask)
        Me.Panel2.Controls.Add(Me.txtTask)
        Me.Panel2.Location = New System.Drawing.Point(10, 135)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(455, 45)
        Me.Panel2.TabIndex = 16
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.White
        Me.PictureBox2.BackgroundImage = CType(resources.GetObject("PictureBox2.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(10, 10)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(65, 35)
        Me.PictureBox2.TabIndex = 15
        Me.PictureBox2.TabStop = True
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Transparent
        Me.Panel3.Controls.Add(Me.lblDownload)
        Me.Panel3.Location = New System.Drawing.Point(10, 60)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(455, 75)
        Me.Panel3.TabIndex = 16
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.PictureBox2)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Location = New System.Drawing.Point(-1, -1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(481, 56)
        Me.Panel1.TabIndex = 17
        '
        'WADMetaDataGenerationPrompt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(474, 223)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.ctlDidyouKnow)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "WADMetaDataGenerationPrompt"
        Me.Text = "WADMetaDataGenerationPrompt"
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Timer1 As System.Timers.Timer
    Friend WithEvents ctlDidyouKnow As com.sap.bi.et.common.BExDidYouKnow.BExDidYouKnowControl
    Friend WithEvents pnlBottom As com.sap.bi.et.wad.ui.Forms.Panel
    Friend WithEvents PictureBox1 As com.sap.bi.et.wad.ui.Forms.PictureBox
    Friend WithEvents PictureBox2 As com.sap.bi.et.wad.ui.Forms.PictureBox
    Friend WithEvents Panel2 As com.sap.bi.et.wad.ui.Forms.Panel
    Friend WithEvents Panel3 As com.sap.bi.et.wad.ui.Forms.Panel
    Friend WithEvents Panel1 As com.sap.bi.et.wad.ui.Forms.Panel
End Class
