Partial Class mainform
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtDBlocation As System.Windows.Forms.TextBox
    Friend WithEvents lblProcess As System.Windows.Forms.Label
    Friend WithEvents BtnDisplay As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DataGrid1 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents lblinfo As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LblProcessed As System.Windows.Forms.Label
    Friend WithEvents BtnSubmittedApps As System.Windows.Forms.Button
    Friend WithEvents BtnSelect As System.Windows.Forms.Button
    Friend WithEvents Process1 As System.Diagnostics.Process
    Friend WithEvents lblAppConfigDate As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents LblNotProcessed As System.Windows.Forms.Label
    Friend WithEvents LblProcessedVal As System.Windows.Forms.Label
    Friend WithEvents BtnProcess As System.Windows.Forms.Button
    Friend WithEvents LblNotProcessedVal As System.Windows.Forms.Label
    Friend WithEvents lblRecordsToProcess As System.Windows.Forms.Label
    Friend WithEvents lblRecordstoProcessVal As System.Windows.Forms.Label
    Friend WithEvents BtnChooseDB As System.Windows.Forms.Button
    Friend WithEvents BtnLaunchCapturePro As System.Windows.Forms.Button
    Friend WithEvents lblDBlocation As System.Windows.Forms.Label
    Friend WithEvents toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents DataGrid2 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PleaseWait As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.BtnDisplay = New System.Windows.Forms.Button
        Me.txtDBlocation = New System.Windows.Forms.TextBox
        Me.lblProcess = New System.Windows.Forms.Label
        Me.BtnProcess = New System.Windows.Forms.Button
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.BtnSubmittedApps = New System.Windows.Forms.Button
        Me.lblRecordsToProcess = New System.Windows.Forms.Label
        Me.DataGrid1 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblinfo = New System.Windows.Forms.Label
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.BtnChooseDB = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.BtnLaunchCapturePro = New System.Windows.Forms.Button
        Me.BtnSelect = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.LblNotProcessedVal = New System.Windows.Forms.Label
        Me.lblRecordstoProcessVal = New System.Windows.Forms.Label
        Me.LblNotProcessed = New System.Windows.Forms.Label
        Me.LblProcessed = New System.Windows.Forms.Label
        Me.LblProcessedVal = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.lblDBlocation = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblAppConfigDate = New System.Windows.Forms.Label
        Me.Process1 = New System.Diagnostics.Process
        Me.toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.DataGrid2 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PleaseWait = New System.Windows.Forms.Label
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.DataGrid2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnDisplay
        '
        Me.BtnDisplay.BackColor = System.Drawing.Color.SkyBlue
        Me.BtnDisplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnDisplay.Location = New System.Drawing.Point(96, 24)
        Me.BtnDisplay.Name = "BtnDisplay"
        Me.BtnDisplay.Size = New System.Drawing.Size(72, 32)
        Me.BtnDisplay.TabIndex = 4
        Me.BtnDisplay.Text = "Display"
        '
        'txtDBlocation
        '
        Me.txtDBlocation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDBlocation.Location = New System.Drawing.Point(8, 32)
        Me.txtDBlocation.Name = "txtDBlocation"
        Me.txtDBlocation.Size = New System.Drawing.Size(568, 20)
        Me.txtDBlocation.TabIndex = 1
        Me.txtDBlocation.Text = "c:\"
        '
        'lblProcess
        '
        Me.lblProcess.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProcess.Location = New System.Drawing.Point(96, 8)
        Me.lblProcess.Name = "lblProcess"
        Me.lblProcess.Size = New System.Drawing.Size(184, 16)
        Me.lblProcess.TabIndex = 2
        Me.lblProcess.Text = "Location of Database to process"
        Me.lblProcess.Visible = False
        '
        'BtnProcess
        '
        Me.BtnProcess.BackColor = System.Drawing.Color.SkyBlue
        Me.BtnProcess.Enabled = False
        Me.BtnProcess.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnProcess.Location = New System.Drawing.Point(176, 24)
        Me.BtnProcess.Name = "BtnProcess"
        Me.BtnProcess.Size = New System.Drawing.Size(72, 32)
        Me.BtnProcess.TabIndex = 5
        Me.BtnProcess.Text = "Process"
        '
        'CheckBox1
        '
        Me.CheckBox1.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox1.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.Location = New System.Drawing.Point(-1, 66)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(224, 24)
        Me.CheckBox1.TabIndex = 5
        Me.CheckBox1.Text = "Remove records upon succesful import"
        Me.CheckBox1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckBox1.Visible = False
        '
        'BtnSubmittedApps
        '
        Me.BtnSubmittedApps.BackColor = System.Drawing.Color.SkyBlue
        Me.BtnSubmittedApps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSubmittedApps.Location = New System.Drawing.Point(256, 24)
        Me.BtnSubmittedApps.Name = "BtnSubmittedApps"
        Me.BtnSubmittedApps.Size = New System.Drawing.Size(72, 32)
        Me.BtnSubmittedApps.TabIndex = 6
        Me.BtnSubmittedApps.Text = "Submitted Apps"
        '
        'lblRecordsToProcess
        '
        Me.lblRecordsToProcess.BackColor = System.Drawing.Color.White
        Me.lblRecordsToProcess.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecordsToProcess.Location = New System.Drawing.Point(11, 48)
        Me.lblRecordsToProcess.Name = "lblRecordsToProcess"
        Me.lblRecordsToProcess.Size = New System.Drawing.Size(205, 16)
        Me.lblRecordsToProcess.TabIndex = 0
        Me.lblRecordsToProcess.Text = "Records to be processed"
        Me.lblRecordsToProcess.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblRecordsToProcess.Visible = False
        '
        'DataGrid1
        '
        Me.DataGrid1.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.DataGrid1.ColumnInfo = "10,1,0,0,0,85,Columns:"
        Me.DataGrid1.Location = New System.Drawing.Point(24, 224)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.Size = New System.Drawing.Size(943, 256)
        Me.DataGrid1.Styles = New C1.Win.C1FlexGrid.CellStyleCollection("Normal{Font:Microsoft Sans Serif, 8.25pt;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed{BackColor:Control;For" & _
            "eColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:Highlight" & _
            "Text;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Froz" & _
            "en{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "GrandTotal{Ba" & _
            "ckColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "S" & _
            "ubtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & _
            Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:Con" & _
            "trolDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "")
        Me.DataGrid1.TabIndex = 0
        Me.DataGrid1.Visible = False
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 16)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Last Action :"
        '
        'lblinfo
        '
        Me.lblinfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblinfo.Location = New System.Drawing.Point(77, 25)
        Me.lblinfo.Name = "lblinfo"
        Me.lblinfo.Size = New System.Drawing.Size(235, 16)
        Me.lblinfo.TabIndex = 0
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.RestoreDirectory = True
        '
        'BtnChooseDB
        '
        Me.BtnChooseDB.BackColor = System.Drawing.Color.SkyBlue
        Me.BtnChooseDB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnChooseDB.Location = New System.Drawing.Point(584, 32)
        Me.BtnChooseDB.Name = "BtnChooseDB"
        Me.BtnChooseDB.Size = New System.Drawing.Size(24, 24)
        Me.BtnChooseDB.TabIndex = 2
        Me.BtnChooseDB.Text = "..."
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.SkyBlue
        Me.btnExit.CausesValidation = False
        Me.btnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.Location = New System.Drawing.Point(416, 24)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(72, 32)
        Me.btnExit.TabIndex = 8
        Me.btnExit.Text = "Exit Application"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        Me.GroupBox1.Controls.Add(Me.BtnProcess)
        Me.GroupBox1.Controls.Add(Me.BtnSubmittedApps)
        Me.GroupBox1.Controls.Add(Me.BtnDisplay)
        Me.GroupBox1.Controls.Add(Me.BtnLaunchCapturePro)
        Me.GroupBox1.Controls.Add(Me.BtnSelect)
        Me.GroupBox1.Controls.Add(Me.btnExit)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(9, 83)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(506, 99)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Actions"
        '
        'BtnLaunchCapturePro
        '
        Me.BtnLaunchCapturePro.BackColor = System.Drawing.Color.SkyBlue
        Me.BtnLaunchCapturePro.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnLaunchCapturePro.Location = New System.Drawing.Point(16, 24)
        Me.BtnLaunchCapturePro.Name = "BtnLaunchCapturePro"
        Me.BtnLaunchCapturePro.Size = New System.Drawing.Size(72, 32)
        Me.BtnLaunchCapturePro.TabIndex = 3
        Me.BtnLaunchCapturePro.Text = "Scanning"
        '
        'BtnSelect
        '
        Me.BtnSelect.BackColor = System.Drawing.Color.SkyBlue
        Me.BtnSelect.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSelect.Location = New System.Drawing.Point(336, 24)
        Me.BtnSelect.Name = "BtnSelect"
        Me.BtnSelect.Size = New System.Drawing.Size(72, 32)
        Me.BtnSelect.TabIndex = 22
        Me.BtnSelect.Text = "Deselect All"
        Me.BtnSelect.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.LblNotProcessedVal)
        Me.GroupBox2.Controls.Add(Me.lblRecordstoProcessVal)
        Me.GroupBox2.Controls.Add(Me.LblNotProcessed)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.LblProcessed)
        Me.GroupBox2.Controls.Add(Me.lblRecordsToProcess)
        Me.GroupBox2.Controls.Add(Me.LblProcessedVal)
        Me.GroupBox2.Controls.Add(Me.lblinfo)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(604, 81)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(319, 112)
        Me.GroupBox2.TabIndex = 16
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Status Information"
        '
        'LblNotProcessedVal
        '
        Me.LblNotProcessedVal.Location = New System.Drawing.Point(72, 88)
        Me.LblNotProcessedVal.Name = "LblNotProcessedVal"
        Me.LblNotProcessedVal.Size = New System.Drawing.Size(48, 16)
        Me.LblNotProcessedVal.TabIndex = 0
        '
        'lblRecordstoProcessVal
        '
        Me.lblRecordstoProcessVal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecordstoProcessVal.Location = New System.Drawing.Point(225, 48)
        Me.lblRecordstoProcessVal.Name = "lblRecordstoProcessVal"
        Me.lblRecordstoProcessVal.Size = New System.Drawing.Size(32, 24)
        Me.lblRecordstoProcessVal.TabIndex = 14
        '
        'LblNotProcessed
        '
        Me.LblNotProcessed.BackColor = System.Drawing.Color.White
        Me.LblNotProcessed.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblNotProcessed.Location = New System.Drawing.Point(16, 72)
        Me.LblNotProcessed.Name = "LblNotProcessed"
        Me.LblNotProcessed.Size = New System.Drawing.Size(120, 16)
        Me.LblNotProcessed.TabIndex = 0
        Me.LblNotProcessed.Text = "Records not processed"
        Me.LblNotProcessed.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblNotProcessed.Visible = False
        '
        'LblProcessed
        '
        Me.LblProcessed.BackColor = System.Drawing.Color.White
        Me.LblProcessed.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblProcessed.Location = New System.Drawing.Point(144, 72)
        Me.LblProcessed.Name = "LblProcessed"
        Me.LblProcessed.Size = New System.Drawing.Size(104, 16)
        Me.LblProcessed.TabIndex = 0
        Me.LblProcessed.Text = "Records processed"
        Me.LblProcessed.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblProcessed.Visible = False
        '
        'LblProcessedVal
        '
        Me.LblProcessedVal.BackColor = System.Drawing.Color.White
        Me.LblProcessedVal.Location = New System.Drawing.Point(176, 88)
        Me.LblProcessedVal.Name = "LblProcessedVal"
        Me.LblProcessedVal.Size = New System.Drawing.Size(48, 16)
        Me.LblProcessedVal.TabIndex = 0
        Me.LblProcessedVal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblProcessedVal.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lblProcess)
        Me.GroupBox3.Controls.Add(Me.txtDBlocation)
        Me.GroupBox3.Controls.Add(Me.BtnChooseDB)
        Me.GroupBox3.Controls.Add(Me.lblDBlocation)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(624, 64)
        Me.GroupBox3.TabIndex = 17
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Data Location"
        '
        'lblDBlocation
        '
        Me.lblDBlocation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDBlocation.Location = New System.Drawing.Point(8, 32)
        Me.lblDBlocation.Name = "lblDBlocation"
        Me.lblDBlocation.Size = New System.Drawing.Size(600, 16)
        Me.lblDBlocation.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(16, 200)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(144, 16)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Data To be processed"
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.Location = New System.Drawing.Point(785, 36)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(184, 16)
        Me.lblVersion.TabIndex = 0
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAppConfigDate
        '
        Me.lblAppConfigDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAppConfigDate.Location = New System.Drawing.Point(817, 6)
        Me.lblAppConfigDate.Name = "lblAppConfigDate"
        Me.lblAppConfigDate.Size = New System.Drawing.Size(152, 16)
        Me.lblAppConfigDate.TabIndex = 0
        Me.lblAppConfigDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Process1
        '
        Me.Process1.StartInfo.FileName = "C:\Documents and Settings\jsmith.WORKSTATION\Desktop\pro.exe"
        Me.Process1.SynchronizingObject = Me
        '
        'toolTip
        '
        Me.toolTip.AutomaticDelay = 200
        Me.toolTip.AutoPopDelay = 2000
        Me.toolTip.InitialDelay = 40
        Me.toolTip.ReshowDelay = 40
        Me.toolTip.ShowAlways = True
        '
        'DataGrid2
        '
        Me.DataGrid2.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.DataGrid2.ColumnInfo = "10,1,0,0,0,85,Columns:"
        Me.DataGrid2.Location = New System.Drawing.Point(24, 224)
        Me.DataGrid2.Name = "DataGrid2"
        Me.DataGrid2.Size = New System.Drawing.Size(943, 256)
        Me.DataGrid2.Styles = New C1.Win.C1FlexGrid.CellStyleCollection("Normal{Font:Microsoft Sans Serif, 8.25pt;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed{BackColor:Control;For" & _
            "eColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:Highlight" & _
            "Text;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Froz" & _
            "en{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "GrandTotal{Ba" & _
            "ckColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "S" & _
            "ubtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & _
            Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:Con" & _
            "trolDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "")
        Me.DataGrid2.TabIndex = 20
        Me.DataGrid2.Visible = False
        '
        'PleaseWait
        '
        Me.PleaseWait.Font = New System.Drawing.Font("Microsoft Sans Serif", 25.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PleaseWait.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.PleaseWait.Location = New System.Drawing.Point(16, 224)
        Me.PleaseWait.Name = "PleaseWait"
        Me.PleaseWait.Size = New System.Drawing.Size(952, 264)
        Me.PleaseWait.TabIndex = 21
        Me.PleaseWait.Text = "Please wait... loading data"
        Me.PleaseWait.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PleaseWait.Visible = False
        '
        'mainform
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(976, 566)
        Me.Controls.Add(Me.PleaseWait)
        Me.Controls.Add(Me.DataGrid2)
        Me.Controls.Add(Me.lblAppConfigDate)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.DataGrid1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "mainform"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Capture System"
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.DataGrid2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
