Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TreeViewList = New System.Windows.Forms.TreeView
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker
        Me.DateTimePicker2 = New System.Windows.Forms.DateTimePicker
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.TreeView1 = New System.Windows.Forms.TreeView
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.ProgressBar5 = New System.Windows.Forms.ProgressBar
        Me.ProgressBar4 = New System.Windows.Forms.ProgressBar
        Me.ProgressBar3 = New System.Windows.Forms.ProgressBar
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.LabelStatus5 = New System.Windows.Forms.Label
        Me.LabelStatus4 = New System.Windows.Forms.Label
        Me.LabelStatus3 = New System.Windows.Forms.Label
        Me.LabelStatus2 = New System.Windows.Forms.Label
        Me.LabelStatus1 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtData3 = New System.Windows.Forms.TextBox
        Me.txtData2 = New System.Windows.Forms.TextBox
        Me.txtData1 = New System.Windows.Forms.TextBox
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.grpExtendedAttributes = New System.Windows.Forms.GroupBox
        Me.txtExtendedAttributesCfgFile = New System.Windows.Forms.TextBox
        Me.btnSelectExtendedAttributeCfgFile = New System.Windows.Forms.Button
        Me.chkCreateExtendedAttributesFile = New System.Windows.Forms.CheckBox
        Me.chkEnablePublicFolders = New System.Windows.Forms.CheckBox
        Me.txtMaxSubjectLen = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Command4 = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.CommandButton2 = New System.Windows.Forms.Button
        Me.chkIncludeSenderName2 = New System.Windows.Forms.CheckBox
        Me.chkIncludeSenderName1 = New System.Windows.Forms.CheckBox
        Me.chkExtractAttachments = New System.Windows.Forms.CheckBox
        Me.chkRecurseFolders = New System.Windows.Forms.CheckBox
        Me.chkDeleteMsg2 = New System.Windows.Forms.CheckBox
        Me.chkDeleteMsg1 = New System.Windows.Forms.CheckBox
        Me.chkDeleteAttachments = New System.Windows.Forms.CheckBox
        Me.chkVCardCal = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.optExistingFiles1 = New System.Windows.Forms.RadioButton
        Me.optExistingFiles3 = New System.Windows.Forms.RadioButton
        Me.optExistingFiles2 = New System.Windows.Forms.RadioButton
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.btnClear = New System.Windows.Forms.Button
        Me.txtVerifications = New System.Windows.Forms.TextBox
        Me.btnVerifyCode = New System.Windows.Forms.Button
        Me.txtAuthorizationCode = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Text1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Text2ToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeSelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.RefreshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CommandButton3 = New System.Windows.Forms.Button
        Me.CommandButton1 = New System.Windows.Forms.Button
        Me.Command2 = New System.Windows.Forms.Button
        Me.Command1 = New System.Windows.Forms.Button
        Me.Command5 = New System.Windows.Forms.Button
        Me.Command3 = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.grpExtendedAttributes.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl1.ImageList = Me.ImageList2
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(613, 317)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TreeViewList)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.TreeView1)
        Me.TabPage1.ImageIndex = 0
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(605, 290)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Selection"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TreeViewList
        '
        Me.TreeViewList.Location = New System.Drawing.Point(216, 159)
        Me.TreeViewList.Name = "TreeViewList"
        Me.TreeViewList.Size = New System.Drawing.Size(121, 97)
        Me.TreeViewList.TabIndex = 8
        Me.TreeViewList.TabStop = False
        Me.TreeViewList.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.DateTimePicker1)
        Me.GroupBox2.Controls.Add(Me.DateTimePicker2)
        Me.GroupBox2.Location = New System.Drawing.Point(343, 22)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(250, 248)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Date Selection"
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.Location = New System.Drawing.Point(24, 19)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(219, 20)
        Me.DateTimePicker1.TabIndex = 5
        '
        'DateTimePicker2
        '
        Me.DateTimePicker2.Location = New System.Drawing.Point(24, 127)
        Me.DateTimePicker2.Name = "DateTimePicker2"
        Me.DateTimePicker2.Size = New System.Drawing.Size(219, 20)
        Me.DateTimePicker2.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(323, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Label2"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "&Folders"
        '
        'TreeView1
        '
        Me.TreeView1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TreeView1.CheckBoxes = True
        Me.TreeView1.ImageIndex = 0
        Me.TreeView1.ImageList = Me.ImageList1
        Me.TreeView1.Location = New System.Drawing.Point(6, 25)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.SelectedImageIndex = 0
        Me.TreeView1.Size = New System.Drawing.Size(270, 225)
        Me.TreeView1.TabIndex = 2
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Teal
        Me.ImageList1.Images.SetKeyName(0, "01.Calendar.bmp")
        Me.ImageList1.Images.SetKeyName(1, "02.Contacts.bmp")
        Me.ImageList1.Images.SetKeyName(2, "03.Tasks.bmp")
        Me.ImageList1.Images.SetKeyName(3, "04.Journal.bmp")
        Me.ImageList1.Images.SetKeyName(4, "05.Notes.bmp")
        Me.ImageList1.Images.SetKeyName(5, "06.DeletedItems.bmp")
        Me.ImageList1.Images.SetKeyName(6, "07.Inbox.bmp")
        Me.ImageList1.Images.SetKeyName(7, "08.Outbox.bmp")
        Me.ImageList1.Images.SetKeyName(8, "09.SentItems.bmp")
        Me.ImageList1.Images.SetKeyName(9, "10.Posts.bmp")
        Me.ImageList1.Images.SetKeyName(10, "11.PersonalFolders.bmp")
        Me.ImageList1.Images.SetKeyName(11, "12.Folders.bmp")
        Me.ImageList1.Images.SetKeyName(12, "13.Outlook.bmp")
        Me.ImageList1.Images.SetKeyName(13, "14.Outlook.bmp")
        Me.ImageList1.Images.SetKeyName(14, "15.Drafts.bmp")
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox4)
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.ImageIndex = 1
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(605, 290)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Status"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.ProgressBar5)
        Me.GroupBox4.Controls.Add(Me.ProgressBar4)
        Me.GroupBox4.Controls.Add(Me.ProgressBar3)
        Me.GroupBox4.Controls.Add(Me.ProgressBar2)
        Me.GroupBox4.Controls.Add(Me.ProgressBar1)
        Me.GroupBox4.Controls.Add(Me.LabelStatus5)
        Me.GroupBox4.Controls.Add(Me.LabelStatus4)
        Me.GroupBox4.Controls.Add(Me.LabelStatus3)
        Me.GroupBox4.Controls.Add(Me.LabelStatus2)
        Me.GroupBox4.Controls.Add(Me.LabelStatus1)
        Me.GroupBox4.Location = New System.Drawing.Point(2, 109)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(602, 138)
        Me.GroupBox4.TabIndex = 8
        Me.GroupBox4.TabStop = False
        '
        'ProgressBar5
        '
        Me.ProgressBar5.Location = New System.Drawing.Point(132, 111)
        Me.ProgressBar5.Name = "ProgressBar5"
        Me.ProgressBar5.Size = New System.Drawing.Size(461, 17)
        Me.ProgressBar5.TabIndex = 18
        '
        'ProgressBar4
        '
        Me.ProgressBar4.Location = New System.Drawing.Point(131, 86)
        Me.ProgressBar4.Name = "ProgressBar4"
        Me.ProgressBar4.Size = New System.Drawing.Size(461, 17)
        Me.ProgressBar4.TabIndex = 16
        '
        'ProgressBar3
        '
        Me.ProgressBar3.Location = New System.Drawing.Point(131, 61)
        Me.ProgressBar3.Name = "ProgressBar3"
        Me.ProgressBar3.Size = New System.Drawing.Size(461, 17)
        Me.ProgressBar3.TabIndex = 14
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Location = New System.Drawing.Point(131, 36)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(461, 17)
        Me.ProgressBar2.TabIndex = 12
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(131, 11)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(461, 17)
        Me.ProgressBar1.TabIndex = 10
        '
        'LabelStatus5
        '
        Me.LabelStatus5.AutoSize = True
        Me.LabelStatus5.Location = New System.Drawing.Point(8, 115)
        Me.LabelStatus5.Name = "LabelStatus5"
        Me.LabelStatus5.Size = New System.Drawing.Size(39, 13)
        Me.LabelStatus5.TabIndex = 17
        Me.LabelStatus5.Text = "Label5"
        '
        'LabelStatus4
        '
        Me.LabelStatus4.AutoSize = True
        Me.LabelStatus4.Location = New System.Drawing.Point(8, 90)
        Me.LabelStatus4.Name = "LabelStatus4"
        Me.LabelStatus4.Size = New System.Drawing.Size(39, 13)
        Me.LabelStatus4.TabIndex = 15
        Me.LabelStatus4.Text = "Label4"
        '
        'LabelStatus3
        '
        Me.LabelStatus3.AutoSize = True
        Me.LabelStatus3.Location = New System.Drawing.Point(8, 65)
        Me.LabelStatus3.Name = "LabelStatus3"
        Me.LabelStatus3.Size = New System.Drawing.Size(39, 13)
        Me.LabelStatus3.TabIndex = 13
        Me.LabelStatus3.Text = "Label3"
        '
        'LabelStatus2
        '
        Me.LabelStatus2.AutoSize = True
        Me.LabelStatus2.Location = New System.Drawing.Point(8, 40)
        Me.LabelStatus2.Name = "LabelStatus2"
        Me.LabelStatus2.Size = New System.Drawing.Size(39, 13)
        Me.LabelStatus2.TabIndex = 11
        Me.LabelStatus2.Text = "Label2"
        '
        'LabelStatus1
        '
        Me.LabelStatus1.AutoSize = True
        Me.LabelStatus1.Location = New System.Drawing.Point(8, 15)
        Me.LabelStatus1.Name = "LabelStatus1"
        Me.LabelStatus1.Size = New System.Drawing.Size(39, 13)
        Me.LabelStatus1.TabIndex = 9
        Me.LabelStatus1.Text = "Label1"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.txtData3)
        Me.GroupBox3.Controls.Add(Me.txtData2)
        Me.GroupBox3.Controls.Add(Me.txtData1)
        Me.GroupBox3.Location = New System.Drawing.Point(2, 6)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(596, 97)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 71)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(64, 13)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "&Attachment:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 45)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(30, 13)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "&Item:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 18)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(39, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "&Folder:"
        '
        'txtData3
        '
        Me.txtData3.Location = New System.Drawing.Point(131, 64)
        Me.txtData3.Name = "txtData3"
        Me.txtData3.Size = New System.Drawing.Size(461, 20)
        Me.txtData3.TabIndex = 7
        '
        'txtData2
        '
        Me.txtData2.Location = New System.Drawing.Point(131, 38)
        Me.txtData2.Name = "txtData2"
        Me.txtData2.Size = New System.Drawing.Size(461, 20)
        Me.txtData2.TabIndex = 5
        '
        'txtData1
        '
        Me.txtData1.Location = New System.Drawing.Point(131, 12)
        Me.txtData1.Name = "txtData1"
        Me.txtData1.Size = New System.Drawing.Size(461, 20)
        Me.txtData1.TabIndex = 3
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.grpExtendedAttributes)
        Me.TabPage3.Controls.Add(Me.chkCreateExtendedAttributesFile)
        Me.TabPage3.Controls.Add(Me.chkEnablePublicFolders)
        Me.TabPage3.Controls.Add(Me.txtMaxSubjectLen)
        Me.TabPage3.Controls.Add(Me.Label6)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Controls.Add(Me.ComboBox1)
        Me.TabPage3.Controls.Add(Me.Label3)
        Me.TabPage3.Controls.Add(Me.Command4)
        Me.TabPage3.Controls.Add(Me.TextBox1)
        Me.TabPage3.Controls.Add(Me.CommandButton2)
        Me.TabPage3.Controls.Add(Me.chkIncludeSenderName2)
        Me.TabPage3.Controls.Add(Me.chkIncludeSenderName1)
        Me.TabPage3.Controls.Add(Me.chkExtractAttachments)
        Me.TabPage3.Controls.Add(Me.chkRecurseFolders)
        Me.TabPage3.Controls.Add(Me.chkDeleteMsg2)
        Me.TabPage3.Controls.Add(Me.chkDeleteMsg1)
        Me.TabPage3.Controls.Add(Me.chkDeleteAttachments)
        Me.TabPage3.Controls.Add(Me.chkVCardCal)
        Me.TabPage3.Controls.Add(Me.GroupBox1)
        Me.TabPage3.ImageIndex = 2
        Me.TabPage3.Location = New System.Drawing.Point(4, 23)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(605, 290)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Settings"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'grpExtendedAttributes
        '
        Me.grpExtendedAttributes.Controls.Add(Me.txtExtendedAttributesCfgFile)
        Me.grpExtendedAttributes.Controls.Add(Me.btnSelectExtendedAttributeCfgFile)
        Me.grpExtendedAttributes.Enabled = False
        Me.grpExtendedAttributes.Location = New System.Drawing.Point(26, 244)
        Me.grpExtendedAttributes.Name = "grpExtendedAttributes"
        Me.grpExtendedAttributes.Size = New System.Drawing.Size(565, 41)
        Me.grpExtendedAttributes.TabIndex = 14
        Me.grpExtendedAttributes.TabStop = False
        Me.grpExtendedAttributes.Text = "Ex&tended Attribute Configuration File"
        '
        'txtExtendedAttributesCfgFile
        '
        Me.txtExtendedAttributesCfgFile.Location = New System.Drawing.Point(72, 17)
        Me.txtExtendedAttributesCfgFile.Name = "txtExtendedAttributesCfgFile"
        Me.txtExtendedAttributesCfgFile.Size = New System.Drawing.Size(485, 20)
        Me.txtExtendedAttributesCfgFile.TabIndex = 16
        '
        'btnSelectExtendedAttributeCfgFile
        '
        Me.btnSelectExtendedAttributeCfgFile.Location = New System.Drawing.Point(7, 17)
        Me.btnSelectExtendedAttributeCfgFile.Name = "btnSelectExtendedAttributeCfgFile"
        Me.btnSelectExtendedAttributeCfgFile.Size = New System.Drawing.Size(63, 19)
        Me.btnSelectExtendedAttributeCfgFile.TabIndex = 15
        Me.btnSelectExtendedAttributeCfgFile.Text = "&Select ..."
        Me.btnSelectExtendedAttributeCfgFile.UseVisualStyleBackColor = True
        '
        'chkCreateExtendedAttributesFile
        '
        Me.chkCreateExtendedAttributesFile.AutoSize = True
        Me.chkCreateExtendedAttributesFile.Location = New System.Drawing.Point(6, 227)
        Me.chkCreateExtendedAttributesFile.Name = "chkCreateExtendedAttributesFile"
        Me.chkCreateExtendedAttributesFile.Size = New System.Drawing.Size(171, 17)
        Me.chkCreateExtendedAttributesFile.TabIndex = 13
        Me.chkCreateExtendedAttributesFile.Text = "&Create Extended Attributes File"
        Me.chkCreateExtendedAttributesFile.UseVisualStyleBackColor = True
        '
        'chkEnablePublicFolders
        '
        Me.chkEnablePublicFolders.AutoSize = True
        Me.chkEnablePublicFolders.Location = New System.Drawing.Point(6, 206)
        Me.chkEnablePublicFolders.Name = "chkEnablePublicFolders"
        Me.chkEnablePublicFolders.Size = New System.Drawing.Size(166, 17)
        Me.chkEnablePublicFolders.TabIndex = 12
        Me.chkEnablePublicFolders.Text = "&Enable Public Folders Access"
        Me.chkEnablePublicFolders.UseVisualStyleBackColor = True
        '
        'txtMaxSubjectLen
        '
        Me.txtMaxSubjectLen.Location = New System.Drawing.Point(431, 78)
        Me.txtMaxSubjectLen.Name = "txtMaxSubjectLen"
        Me.txtMaxSubjectLen.Size = New System.Drawing.Size(60, 20)
        Me.txtMaxSubjectLen.TabIndex = 20
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(296, 81)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(129, 13)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Maximum Subject Length:"
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label5.Location = New System.Drawing.Point(296, 52)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(295, 21)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "Sample Subject"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(296, 34)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 13)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Sample File Name ..."
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(6, 52)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(159, 21)
        Me.ComboBox1.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 34)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Default Storage &Format ..."
        '
        'Command4
        '
        Me.Command4.Location = New System.Drawing.Point(516, 8)
        Me.Command4.Name = "Command4"
        Me.Command4.Size = New System.Drawing.Size(75, 23)
        Me.Command4.TabIndex = 3
        Me.Command4.Text = "&Explore ..."
        Me.Command4.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(96, 10)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(399, 20)
        Me.TextBox1.TabIndex = 2
        '
        'CommandButton2
        '
        Me.CommandButton2.Location = New System.Drawing.Point(6, 8)
        Me.CommandButton2.Name = "CommandButton2"
        Me.CommandButton2.Size = New System.Drawing.Size(76, 23)
        Me.CommandButton2.TabIndex = 1
        Me.CommandButton2.Text = "Archive &To"
        Me.CommandButton2.UseVisualStyleBackColor = True
        '
        'chkIncludeSenderName2
        '
        Me.chkIncludeSenderName2.AutoSize = True
        Me.chkIncludeSenderName2.Location = New System.Drawing.Point(330, 122)
        Me.chkIncludeSenderName2.Name = "chkIncludeSenderName2"
        Me.chkIncludeSenderName2.Size = New System.Drawing.Size(150, 17)
        Me.chkIncludeSenderName2.TabIndex = 22
        Me.chkIncludeSenderName2.Text = "&Pre-Fixed to the File Name"
        Me.chkIncludeSenderName2.UseVisualStyleBackColor = True
        '
        'chkIncludeSenderName1
        '
        Me.chkIncludeSenderName1.AutoSize = True
        Me.chkIncludeSenderName1.Location = New System.Drawing.Point(296, 101)
        Me.chkIncludeSenderName1.Name = "chkIncludeSenderName1"
        Me.chkIncludeSenderName1.Size = New System.Drawing.Size(190, 17)
        Me.chkIncludeSenderName1.TabIndex = 21
        Me.chkIncludeSenderName1.Text = "&Include Sender Name in File Name"
        Me.chkIncludeSenderName1.UseVisualStyleBackColor = True
        '
        'chkExtractAttachments
        '
        Me.chkExtractAttachments.AutoSize = True
        Me.chkExtractAttachments.Location = New System.Drawing.Point(6, 185)
        Me.chkExtractAttachments.Name = "chkExtractAttachments"
        Me.chkExtractAttachments.Size = New System.Drawing.Size(121, 17)
        Me.chkExtractAttachments.TabIndex = 11
        Me.chkExtractAttachments.Text = "&Extract Attachments"
        Me.chkExtractAttachments.UseVisualStyleBackColor = True
        '
        'chkRecurseFolders
        '
        Me.chkRecurseFolders.AutoSize = True
        Me.chkRecurseFolders.Location = New System.Drawing.Point(6, 164)
        Me.chkRecurseFolders.Name = "chkRecurseFolders"
        Me.chkRecurseFolders.Size = New System.Drawing.Size(163, 17)
        Me.chkRecurseFolders.TabIndex = 10
        Me.chkRecurseFolders.Text = "Auto &Recurse/Select Folders"
        Me.chkRecurseFolders.UseVisualStyleBackColor = True
        '
        'chkDeleteMsg2
        '
        Me.chkDeleteMsg2.AutoSize = True
        Me.chkDeleteMsg2.Location = New System.Drawing.Point(6, 143)
        Me.chkDeleteMsg2.Name = "chkDeleteMsg2"
        Me.chkDeleteMsg2.Size = New System.Drawing.Size(177, 17)
        Me.chkDeleteMsg2.TabIndex = 9
        Me.chkDeleteMsg2.Text = "De&lete Empty Archived Folder(s)"
        Me.chkDeleteMsg2.UseVisualStyleBackColor = True
        '
        'chkDeleteMsg1
        '
        Me.chkDeleteMsg1.AutoSize = True
        Me.chkDeleteMsg1.Location = New System.Drawing.Point(6, 122)
        Me.chkDeleteMsg1.Name = "chkDeleteMsg1"
        Me.chkDeleteMsg1.Size = New System.Drawing.Size(139, 17)
        Me.chkDeleteMsg1.TabIndex = 8
        Me.chkDeleteMsg1.Text = "Delete Archived &Source"
        Me.chkDeleteMsg1.UseVisualStyleBackColor = True
        '
        'chkDeleteAttachments
        '
        Me.chkDeleteAttachments.AutoSize = True
        Me.chkDeleteAttachments.Location = New System.Drawing.Point(6, 101)
        Me.chkDeleteAttachments.Name = "chkDeleteAttachments"
        Me.chkDeleteAttachments.Size = New System.Drawing.Size(119, 17)
        Me.chkDeleteAttachments.TabIndex = 7
        Me.chkDeleteAttachments.Text = "&Delete Attachments"
        Me.chkDeleteAttachments.UseVisualStyleBackColor = True
        '
        'chkVCardCal
        '
        Me.chkVCardCal.AutoSize = True
        Me.chkVCardCal.Location = New System.Drawing.Point(6, 80)
        Me.chkVCardCal.Name = "chkVCardCal"
        Me.chkVCardCal.Size = New System.Drawing.Size(175, 17)
        Me.chkVCardCal.TabIndex = 6
        Me.chkVCardCal.Text = "Save Cont./Cal. as &VCard/VCal"
        Me.chkVCardCal.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optExistingFiles1)
        Me.GroupBox1.Controls.Add(Me.optExistingFiles3)
        Me.GroupBox1.Controls.Add(Me.optExistingFiles2)
        Me.GroupBox1.Location = New System.Drawing.Point(296, 143)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(295, 84)
        Me.GroupBox1.TabIndex = 23
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Existing Files?"
        '
        'optExistingFiles1
        '
        Me.optExistingFiles1.AutoSize = True
        Me.optExistingFiles1.Location = New System.Drawing.Point(6, 17)
        Me.optExistingFiles1.Name = "optExistingFiles1"
        Me.optExistingFiles1.Size = New System.Drawing.Size(70, 17)
        Me.optExistingFiles1.TabIndex = 24
        Me.optExistingFiles1.TabStop = True
        Me.optExistingFiles1.Text = "&Overwrite"
        Me.optExistingFiles1.UseVisualStyleBackColor = True
        '
        'optExistingFiles3
        '
        Me.optExistingFiles3.AutoSize = True
        Me.optExistingFiles3.Location = New System.Drawing.Point(6, 59)
        Me.optExistingFiles3.Name = "optExistingFiles3"
        Me.optExistingFiles3.Size = New System.Drawing.Size(112, 17)
        Me.optExistingFiles3.TabIndex = 26
        Me.optExistingFiles3.TabStop = True
        Me.optExistingFiles3.Text = "In&crement Counter"
        Me.optExistingFiles3.UseVisualStyleBackColor = True
        '
        'optExistingFiles2
        '
        Me.optExistingFiles2.AutoSize = True
        Me.optExistingFiles2.Location = New System.Drawing.Point(6, 38)
        Me.optExistingFiles2.Name = "optExistingFiles2"
        Me.optExistingFiles2.Size = New System.Drawing.Size(87, 17)
        Me.optExistingFiles2.TabIndex = 25
        Me.optExistingFiles2.TabStop = True
        Me.optExistingFiles2.Text = "&Keep Current"
        Me.optExistingFiles2.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.btnClear)
        Me.TabPage4.Controls.Add(Me.txtVerifications)
        Me.TabPage4.Controls.Add(Me.btnVerifyCode)
        Me.TabPage4.Controls.Add(Me.txtAuthorizationCode)
        Me.TabPage4.Controls.Add(Me.Label10)
        Me.TabPage4.ImageIndex = 4
        Me.TabPage4.Location = New System.Drawing.Point(4, 23)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(605, 290)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Authorization"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(395, 6)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(98, 25)
        Me.btnClear.TabIndex = 1
        Me.btnClear.Text = "&Clear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'txtVerifications
        '
        Me.txtVerifications.Location = New System.Drawing.Point(9, 118)
        Me.txtVerifications.Multiline = True
        Me.txtVerifications.Name = "txtVerifications"
        Me.txtVerifications.ReadOnly = True
        Me.txtVerifications.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtVerifications.Size = New System.Drawing.Size(585, 189)
        Me.txtVerifications.TabIndex = 4
        '
        'btnVerifyCode
        '
        Me.btnVerifyCode.Location = New System.Drawing.Point(499, 6)
        Me.btnVerifyCode.Name = "btnVerifyCode"
        Me.btnVerifyCode.Size = New System.Drawing.Size(98, 25)
        Me.btnVerifyCode.TabIndex = 2
        Me.btnVerifyCode.Text = "&Verify"
        Me.btnVerifyCode.UseVisualStyleBackColor = True
        '
        'txtAuthorizationCode
        '
        Me.txtAuthorizationCode.Location = New System.Drawing.Point(9, 34)
        Me.txtAuthorizationCode.Multiline = True
        Me.txtAuthorizationCode.Name = "txtAuthorizationCode"
        Me.txtAuthorizationCode.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAuthorizationCode.Size = New System.Drawing.Size(585, 77)
        Me.txtAuthorizationCode.TabIndex = 3
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 12)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(99, 13)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "&Authorziation Code:"
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "Folder8.ico")
        Me.ImageList2.Images.SetKeyName(1, "Search02.ico")
        Me.ImageList2.Images.SetKeyName(2, "MSMailCfg.ico")
        Me.ImageList2.Images.SetKeyName(3, "Keys02.ico")
        Me.ImageList2.Images.SetKeyName(4, "Keys03.ico")
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1, Me.ToolStripStatusLabel3})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 344)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(613, 22)
        Me.StatusStrip1.TabIndex = 10
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(111, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 16)
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(385, 17)
        Me.ToolStripStatusLabel3.Spring = True
        Me.ToolStripStatusLabel3.Text = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Text1ToolStripMenuItem, Me.Text2ToolStripMenuItem, Me.SelectAllToolStripMenuItem, Me.DeSelectAllToolStripMenuItem, Me.ToolStripMenuItem1, Me.RefreshToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(146, 104)
        '
        'Text1ToolStripMenuItem
        '
        Me.Text1ToolStripMenuItem.Name = "Text1ToolStripMenuItem"
        Me.Text1ToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.Text1ToolStripMenuItem.Text = "&Expand All"
        '
        'Text2ToolStripMenuItem
        '
        Me.Text2ToolStripMenuItem.Name = "Text2ToolStripMenuItem"
        Me.Text2ToolStripMenuItem.Size = New System.Drawing.Size(142, 6)
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.SelectAllToolStripMenuItem.Text = "&Select All"
        '
        'DeSelectAllToolStripMenuItem
        '
        Me.DeSelectAllToolStripMenuItem.Name = "DeSelectAllToolStripMenuItem"
        Me.DeSelectAllToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.DeSelectAllToolStripMenuItem.Text = "&De-Select All"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(142, 6)
        '
        'RefreshToolStripMenuItem
        '
        Me.RefreshToolStripMenuItem.Name = "RefreshToolStripMenuItem"
        Me.RefreshToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.RefreshToolStripMenuItem.Text = "&Refresh"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CommandButton3)
        Me.Panel1.Controls.Add(Me.CommandButton1)
        Me.Panel1.Controls.Add(Me.Command2)
        Me.Panel1.Controls.Add(Me.Command1)
        Me.Panel1.Controls.Add(Me.Command5)
        Me.Panel1.Controls.Add(Me.Command3)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 314)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(613, 30)
        Me.Panel1.TabIndex = 7
        '
        'CommandButton3
        '
        Me.CommandButton3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CommandButton3.Location = New System.Drawing.Point(510, 3)
        Me.CommandButton3.Name = "CommandButton3"
        Me.CommandButton3.Size = New System.Drawing.Size(77, 22)
        Me.CommandButton3.TabIndex = 13
        Me.CommandButton3.Text = "&Close"
        Me.CommandButton3.UseVisualStyleBackColor = True
        '
        'CommandButton1
        '
        Me.CommandButton1.Location = New System.Drawing.Point(407, 3)
        Me.CommandButton1.Name = "CommandButton1"
        Me.CommandButton1.Size = New System.Drawing.Size(77, 22)
        Me.CommandButton1.TabIndex = 12
        Me.CommandButton1.Text = "&Archive"
        Me.CommandButton1.UseVisualStyleBackColor = True
        '
        'Command2
        '
        Me.Command2.Location = New System.Drawing.Point(308, 2)
        Me.Command2.Name = "Command2"
        Me.Command2.Size = New System.Drawing.Size(77, 22)
        Me.Command2.TabIndex = 11
        Me.Command2.Text = "A&nalyze"
        Me.Command2.UseVisualStyleBackColor = True
        '
        'Command1
        '
        Me.Command1.Location = New System.Drawing.Point(205, 3)
        Me.Command1.Name = "Command1"
        Me.Command1.Size = New System.Drawing.Size(77, 22)
        Me.Command1.TabIndex = 10
        Me.Command1.Text = "&Refresh"
        Me.Command1.UseVisualStyleBackColor = True
        '
        'Command5
        '
        Me.Command5.Location = New System.Drawing.Point(102, 3)
        Me.Command5.Name = "Command5"
        Me.Command5.Size = New System.Drawing.Size(77, 22)
        Me.Command5.TabIndex = 9
        Me.Command5.Text = "&Help"
        Me.Command5.UseVisualStyleBackColor = True
        '
        'Command3
        '
        Me.Command3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Command3.Location = New System.Drawing.Point(5, 3)
        Me.Command3.Name = "Command3"
        Me.Command3.Size = New System.Drawing.Size(77, 22)
        Me.Command3.TabIndex = 8
        Me.Command3.Text = "Ab&out ..."
        Me.Command3.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CommandButton3
        Me.ClientSize = New System.Drawing.Size(613, 366)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(621, 400)
        Me.Name = "frmMain"
        Me.Text = "CALLEMEX ArchivER"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.grpExtendedAttributes.ResumeLayout(False)
        Me.grpExtendedAttributes.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
