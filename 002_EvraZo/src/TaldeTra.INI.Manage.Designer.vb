Partial Class ManageINI
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Friend WithEvents ofdReadINI As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tabEmail As System.Windows.Forms.TabPage
    Friend WithEvents tabList As System.Windows.Forms.TabPage
    Friend WithEvents dtgList As System.Windows.Forms.DataGrid
    Friend WithEvents ofdWriteINI As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtDSN As System.Windows.Forms.TextBox
    Friend WithEvents txtUID As System.Windows.Forms.TextBox
    Friend WithEvents txtDrawerID As System.Windows.Forms.TextBox
    Friend WithEvents txtQuery As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtListID As System.Windows.Forms.TextBox
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtInterval As System.Windows.Forms.TextBox
    Friend WithEvents txtEndTime As System.Windows.Forms.TextBox
    Friend WithEvents txtStartTime As System.Windows.Forms.TextBox
    Friend WithEvents txtMELBETIXPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtMELBETIXUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtDelimiter As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents txtCustEmailAdd As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cboLevel As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents btnZipFldBrowse As System.Windows.Forms.Button
    Friend WithEvents txtZipFolder As System.Windows.Forms.TextBox
    Friend WithEvents chkZip As System.Windows.Forms.CheckBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnPreview As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTempPath As System.Windows.Forms.TextBox
    Friend WithEvents btnTmpPath As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ofdReadINI = New System.Windows.Forms.OpenFileDialog
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabGeneral = New System.Windows.Forms.TabPage
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.btnTmpPath = New System.Windows.Forms.Button
        Me.txtTempPath = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnZipFldBrowse = New System.Windows.Forms.Button
        Me.txtZipFolder = New System.Windows.Forms.TextBox
        Me.chkZip = New System.Windows.Forms.CheckBox
        Me.txtInterval = New System.Windows.Forms.TextBox
        Me.txtEndTime = New System.Windows.Forms.TextBox
        Me.txtStartTime = New System.Windows.Forms.TextBox
        Me.txtMELBETIXPassword = New System.Windows.Forms.TextBox
        Me.txtMELBETIXUserID = New System.Windows.Forms.TextBox
        Me.txtDelimiter = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.tabEmail = New System.Windows.Forms.TabPage
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.txtCustEmailAdd = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.cboLevel = New System.Windows.Forms.ComboBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.tabList = New System.Windows.Forms.TabPage
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnPreview = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnUpdate = New System.Windows.Forms.Button
        Me.txtListID = New System.Windows.Forms.TextBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtQuery = New System.Windows.Forms.TextBox
        Me.txtDrawerID = New System.Windows.Forms.TextBox
        Me.txtUID = New System.Windows.Forms.TextBox
        Me.txtDSN = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.dtgList = New System.Windows.Forms.DataGrid
        Me.ofdWriteINI = New System.Windows.Forms.OpenFileDialog
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnApply = New System.Windows.Forms.Button
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.TabControl1.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.tabEmail.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.tabList.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.dtgList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ofdReadINI
        '
        Me.ofdReadINI.Multiselect = True
        Me.ofdReadINI.Title = "INI File to be read"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabGeneral)
        Me.TabControl1.Controls.Add(Me.tabEmail)
        Me.TabControl1.Controls.Add(Me.tabList)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(576, 352)
        Me.TabControl1.TabIndex = 0
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.GroupBox3)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(568, 326)
        Me.tabGeneral.TabIndex = 1
        Me.tabGeneral.Text = "General"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.btnTmpPath)
        Me.GroupBox3.Controls.Add(Me.txtTempPath)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.btnZipFldBrowse)
        Me.GroupBox3.Controls.Add(Me.txtZipFolder)
        Me.GroupBox3.Controls.Add(Me.chkZip)
        Me.GroupBox3.Controls.Add(Me.txtInterval)
        Me.GroupBox3.Controls.Add(Me.txtEndTime)
        Me.GroupBox3.Controls.Add(Me.txtStartTime)
        Me.GroupBox3.Controls.Add(Me.txtMELBETIXPassword)
        Me.GroupBox3.Controls.Add(Me.txtMELBETIXUserID)
        Me.GroupBox3.Controls.Add(Me.txtDelimiter)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(550, 288)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        '
        'btnTmpPath
        '
        Me.btnTmpPath.Location = New System.Drawing.Point(448, 192)
        Me.btnTmpPath.Name = "btnTmpPath"
        Me.btnTmpPath.TabIndex = 16
        Me.btnTmpPath.Text = "Browse"
        '
        'txtTempPath
        '
        Me.txtTempPath.Location = New System.Drawing.Point(128, 192)
        Me.txtTempPath.Name = "txtTempPath"
        Me.txtTempPath.Size = New System.Drawing.Size(312, 20)
        Me.txtTempPath.TabIndex = 15
        Me.txtTempPath.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 192)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 15)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Temp Path"
        '
        'btnZipFldBrowse
        '
        Me.btnZipFldBrowse.Enabled = False
        Me.btnZipFldBrowse.Location = New System.Drawing.Point(448, 224)
        Me.btnZipFldBrowse.Name = "btnZipFldBrowse"
        Me.btnZipFldBrowse.TabIndex = 19
        Me.btnZipFldBrowse.Text = "Browse"
        '
        'txtZipFolder
        '
        Me.txtZipFolder.Enabled = False
        Me.txtZipFolder.Location = New System.Drawing.Point(128, 224)
        Me.txtZipFolder.Name = "txtZipFolder"
        Me.txtZipFolder.Size = New System.Drawing.Size(312, 20)
        Me.txtZipFolder.TabIndex = 18
        Me.txtZipFolder.Text = ""
        '
        'chkZip
        '
        Me.chkZip.Location = New System.Drawing.Point(16, 224)
        Me.chkZip.Name = "chkZip"
        Me.chkZip.Size = New System.Drawing.Size(88, 15)
        Me.chkZip.TabIndex = 17
        Me.chkZip.Text = "Zip Folder"
        '
        'txtInterval
        '
        Me.txtInterval.Location = New System.Drawing.Point(128, 160)
        Me.txtInterval.MaxLength = 4
        Me.txtInterval.Name = "txtInterval"
        Me.txtInterval.Size = New System.Drawing.Size(50, 20)
        Me.txtInterval.TabIndex = 13
        Me.txtInterval.Text = ""
        '
        'txtEndTime
        '
        Me.txtEndTime.Location = New System.Drawing.Point(264, 128)
        Me.txtEndTime.MaxLength = 4
        Me.txtEndTime.Name = "txtEndTime"
        Me.txtEndTime.Size = New System.Drawing.Size(50, 20)
        Me.txtEndTime.TabIndex = 11
        Me.txtEndTime.Text = ""
        '
        'txtStartTime
        '
        Me.txtStartTime.Location = New System.Drawing.Point(128, 128)
        Me.txtStartTime.MaxLength = 4
        Me.txtStartTime.Name = "txtStartTime"
        Me.txtStartTime.Size = New System.Drawing.Size(50, 20)
        Me.txtStartTime.TabIndex = 9
        Me.txtStartTime.Text = ""
        '
        'txtMELBETIXPassword
        '
        Me.txtMELBETIXPassword.Location = New System.Drawing.Point(128, 96)
        Me.txtMELBETIXPassword.Name = "txtMELBETIXPassword"
        Me.txtMELBETIXPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtMELBETIXPassword.Size = New System.Drawing.Size(115, 20)
        Me.txtMELBETIXPassword.TabIndex = 5
        Me.txtMELBETIXPassword.Text = ""
        '
        'txtMELBETIXUserID
        '
        Me.txtMELBETIXUserID.Location = New System.Drawing.Point(128, 64)
        Me.txtMELBETIXUserID.Name = "txtMELBETIXUserID"
        Me.txtMELBETIXUserID.Size = New System.Drawing.Size(160, 20)
        Me.txtMELBETIXUserID.TabIndex = 3
        Me.txtMELBETIXUserID.Text = ""
        '
        'txtDelimiter
        '
        Me.txtDelimiter.Location = New System.Drawing.Point(128, 32)
        Me.txtDelimiter.MaxLength = 1
        Me.txtDelimiter.Name = "txtDelimiter"
        Me.txtDelimiter.Size = New System.Drawing.Size(40, 20)
        Me.txtDelimiter.TabIndex = 1
        Me.txtDelimiter.Text = "|"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(16, 96)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(100, 15)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "MELBETIX Password"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(16, 64)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(100, 15)
        Me.Label12.TabIndex = 2
        Me.Label12.Text = "MELBETIX User ID"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(16, 160)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(100, 15)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "Interval"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(216, 128)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(40, 15)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "End"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(16, 128)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 15)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Start"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(16, 32)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 15)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Delimiter"
        '
        'tabEmail
        '
        Me.tabEmail.Controls.Add(Me.GroupBox4)
        Me.tabEmail.Location = New System.Drawing.Point(4, 22)
        Me.tabEmail.Name = "tabEmail"
        Me.tabEmail.Size = New System.Drawing.Size(568, 326)
        Me.tabEmail.TabIndex = 2
        Me.tabEmail.Text = "eMail"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.txtCustEmailAdd)
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Controls.Add(Me.cboLevel)
        Me.GroupBox4.Controls.Add(Me.Label14)
        Me.GroupBox4.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(550, 248)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        '
        'txtCustEmailAdd
        '
        Me.txtCustEmailAdd.Location = New System.Drawing.Point(185, 58)
        Me.txtCustEmailAdd.Name = "txtCustEmailAdd"
        Me.txtCustEmailAdd.Size = New System.Drawing.Size(200, 20)
        Me.txtCustEmailAdd.TabIndex = 3
        Me.txtCustEmailAdd.Text = ""
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(72, 61)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(100, 15)
        Me.Label15.TabIndex = 2
        Me.Label15.Text = "Customer email"
        '
        'cboLevel
        '
        Me.cboLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLevel.Items.AddRange(New Object() {"Errors Only", "Success and errors"})
        Me.cboLevel.Location = New System.Drawing.Point(185, 24)
        Me.cboLevel.Name = "cboLevel"
        Me.cboLevel.Size = New System.Drawing.Size(121, 21)
        Me.cboLevel.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(72, 27)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(100, 15)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Level"
        '
        'tabList
        '
        Me.tabList.Controls.Add(Me.GroupBox1)
        Me.tabList.Controls.Add(Me.dtgList)
        Me.tabList.Location = New System.Drawing.Point(4, 22)
        Me.tabList.Name = "tabList"
        Me.tabList.Size = New System.Drawing.Size(568, 326)
        Me.tabList.TabIndex = 3
        Me.tabList.Text = "List"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnPreview)
        Me.GroupBox1.Controls.Add(Me.btnAdd)
        Me.GroupBox1.Controls.Add(Me.btnDelete)
        Me.GroupBox1.Controls.Add(Me.btnUpdate)
        Me.GroupBox1.Controls.Add(Me.txtListID)
        Me.GroupBox1.Controls.Add(Me.txtPassword)
        Me.GroupBox1.Controls.Add(Me.txtQuery)
        Me.GroupBox1.Controls.Add(Me.txtDrawerID)
        Me.GroupBox1.Controls.Add(Me.txtUID)
        Me.GroupBox1.Controls.Add(Me.txtDSN)
        Me.GroupBox1.Controls.Add(Me.Label22)
        Me.GroupBox1.Controls.Add(Me.Label21)
        Me.GroupBox1.Controls.Add(Me.Label20)
        Me.GroupBox1.Controls.Add(Me.Label19)
        Me.GroupBox1.Controls.Add(Me.Label18)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(550, 200)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'btnPreview
        '
        Me.btnPreview.Location = New System.Drawing.Point(192, 168)
        Me.btnPreview.Name = "btnPreview"
        Me.btnPreview.TabIndex = 12
        Me.btnPreview.Text = "Preview"
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(272, 168)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.TabIndex = 13
        Me.btnAdd.Text = "Add"
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(432, 168)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.TabIndex = 15
        Me.btnDelete.Text = "Delete"
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(352, 168)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.TabIndex = 14
        Me.btnUpdate.Text = "Update"
        '
        'txtListID
        '
        Me.txtListID.Location = New System.Drawing.Point(412, 85)
        Me.txtListID.Name = "txtListID"
        Me.txtListID.TabIndex = 9
        Me.txtListID.Text = ""
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(412, 53)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.TabIndex = 5
        Me.txtPassword.Text = ""
        '
        'txtQuery
        '
        Me.txtQuery.Location = New System.Drawing.Point(112, 117)
        Me.txtQuery.Multiline = True
        Me.txtQuery.Name = "txtQuery"
        Me.txtQuery.Size = New System.Drawing.Size(400, 43)
        Me.txtQuery.TabIndex = 11
        Me.txtQuery.Text = ""
        '
        'txtDrawerID
        '
        Me.txtDrawerID.Location = New System.Drawing.Point(112, 85)
        Me.txtDrawerID.Name = "txtDrawerID"
        Me.txtDrawerID.Size = New System.Drawing.Size(150, 20)
        Me.txtDrawerID.TabIndex = 7
        Me.txtDrawerID.Text = ""
        '
        'txtUID
        '
        Me.txtUID.Location = New System.Drawing.Point(112, 53)
        Me.txtUID.Name = "txtUID"
        Me.txtUID.Size = New System.Drawing.Size(150, 20)
        Me.txtUID.TabIndex = 3
        Me.txtUID.Text = ""
        '
        'txtDSN
        '
        Me.txtDSN.Location = New System.Drawing.Point(112, 21)
        Me.txtDSN.Name = "txtDSN"
        Me.txtDSN.Size = New System.Drawing.Size(150, 20)
        Me.txtDSN.TabIndex = 1
        Me.txtDSN.Text = ""
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(16, 117)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(75, 15)
        Me.Label22.TabIndex = 10
        Me.Label22.Text = "Query"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(328, 88)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(75, 15)
        Me.Label21.TabIndex = 8
        Me.Label21.Text = "List ID"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(16, 88)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(75, 15)
        Me.Label20.TabIndex = 6
        Me.Label20.Text = "Drawer ID"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(328, 56)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(75, 15)
        Me.Label19.TabIndex = 4
        Me.Label19.Text = "Password"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(16, 56)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(75, 15)
        Me.Label18.TabIndex = 2
        Me.Label18.Text = "User ID"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "DSN"
        '
        'dtgList
        '
        Me.dtgList.DataMember = ""
        Me.dtgList.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dtgList.Location = New System.Drawing.Point(8, 216)
        Me.dtgList.Name = "dtgList"
        Me.dtgList.Size = New System.Drawing.Size(550, 96)
        Me.dtgList.TabIndex = 1
        '
        'ofdWriteINI
        '
        Me.ofdWriteINI.Title = "INI File to be written"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(250, 360)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.TabIndex = 2
        Me.btnSave.Text = "OK"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(333, 360)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "Cancel"
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(167, 360)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.TabIndex = 1
        Me.btnApply.Text = "Apply"
        '
        'ManageINI
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(576, 389)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.TabControl1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ManageINI"
        Me.Text = "Manage Lookup List Sync INI"
        Me.TabControl1.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.tabEmail.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.tabList.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.dtgList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
