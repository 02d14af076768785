<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmInterface
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Public WithEvents _Lbl_bidon_1 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmInterface))
        Me._Lbl_bidon_1 = New System.Windows.Forms.Label
        Me.Btn_Quit = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Btn_ReadCommConfig = New System.Windows.Forms.Button
        Me.Btn_ReadServerFeatures = New System.Windows.Forms.Button
        Me.Btn_ConfigCom = New System.Windows.Forms.Button
        Me.Btn_StartServer = New System.Windows.Forms.Button
        Me.Btn_ServerConnectDisconnect = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Opt_Dec = New System.Windows.Forms.RadioButton
        Me.Opt_Hex = New System.Windows.Forms.RadioButton
        Me.Txt_Index = New System.Windows.Forms.TextBox
        Me.Lbl_DictionaryFile = New System.Windows.Forms.Label
        Me.Lbl_DictionaryVersion = New System.Windows.Forms.Label
        Me.Btn_NodeConnectDisconnect = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.CboSelectObject = New System.Windows.Forms.ComboBox
        Me.Cbo_Node = New System.Windows.Forms.ComboBox
        Me.Btn_Write = New System.Windows.Forms.Button
        Me.Btn_Read = New System.Windows.Forms.Button
        Me.Txt_Data = New System.Windows.Forms.TextBox
        Me.Txt_SubIndex = New System.Windows.Forms.TextBox
        Me.Lbl_Type = New System.Windows.Forms.Label
        Me.Lbl_Object = New System.Windows.Forms.Label
        Me.Lbl_LSB = New System.Windows.Forms.Label
        Me.Lbl_MSB = New System.Windows.Forms.Label
        Me.Lbl_Data = New System.Windows.Forms.Label
        Me.Lbl_SubIndex = New System.Windows.Forms.Label
        Me.Lbl_Index = New System.Windows.Forms.Label
        Me.Txt_Messages = New System.Windows.Forms.TextBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.Btn_FileRefresh = New System.Windows.Forms.Button
        Me.Btn_FileDelete = New System.Windows.Forms.Button
        Me.Btn_FileWrite = New System.Windows.Forms.Button
        Me.Btn_FileRead = New System.Windows.Forms.Button
        Me.Lbl_FileSize = New System.Windows.Forms.Label
        Me.Txt_FileSize = New System.Windows.Forms.TextBox
        Me.Txt_FileName = New System.Windows.Forms.TextBox
        Me.Lbl_FileName = New System.Windows.Forms.Label
        Me.TreeView1 = New System.Windows.Forms.TreeView
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Btn_StopPeripheral = New System.Windows.Forms.Button
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Lbl_bidon_1
        '
        Me._Lbl_bidon_1.BackColor = System.Drawing.Color.Transparent
        Me._Lbl_bidon_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._Lbl_bidon_1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me._Lbl_bidon_1.Location = New System.Drawing.Point(528, 432)
        Me._Lbl_bidon_1.Name = "_Lbl_bidon_1"
        Me._Lbl_bidon_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Lbl_bidon_1.Size = New System.Drawing.Size(154, 29)
        Me._Lbl_bidon_1.TabIndex = 81
        '
        'Btn_Quit
        '
        Me.Btn_Quit.Location = New System.Drawing.Point(759, 288)
        Me.Btn_Quit.Name = "Btn_Quit"
        Me.Btn_Quit.Size = New System.Drawing.Size(97, 35)
        Me.Btn_Quit.TabIndex = 97
        Me.Btn_Quit.Text = "Quit"
        Me.Btn_Quit.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox2.Controls.Add(Me.Btn_StopPeripheral)
        Me.GroupBox2.Controls.Add(Me.Btn_ReadCommConfig)
        Me.GroupBox2.Controls.Add(Me.Btn_ReadServerFeatures)
        Me.GroupBox2.Controls.Add(Me.Btn_ConfigCom)
        Me.GroupBox2.Controls.Add(Me.Btn_StartServer)
        Me.GroupBox2.Controls.Add(Me.Btn_ServerConnectDisconnect)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.Color.Blue
        Me.GroupBox2.Location = New System.Drawing.Point(16, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(175, 270)
        Me.GroupBox2.TabIndex = 103
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Drive server"
        '
        'Btn_ReadCommConfig
        '
        Me.Btn_ReadCommConfig.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_ReadCommConfig.ForeColor = System.Drawing.Color.Black
        Me.Btn_ReadCommConfig.Location = New System.Drawing.Point(16, 145)
        Me.Btn_ReadCommConfig.Name = "Btn_ReadCommConfig"
        Me.Btn_ReadCommConfig.Size = New System.Drawing.Size(145, 35)
        Me.Btn_ReadCommConfig.TabIndex = 114
        Me.Btn_ReadCommConfig.Text = "Read communication configuration"
        Me.Btn_ReadCommConfig.UseVisualStyleBackColor = True
        '
        'Btn_ReadServerFeatures
        '
        Me.Btn_ReadServerFeatures.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_ReadServerFeatures.ForeColor = System.Drawing.Color.Black
        Me.Btn_ReadServerFeatures.Location = New System.Drawing.Point(16, 105)
        Me.Btn_ReadServerFeatures.Name = "Btn_ReadServerFeatures"
        Me.Btn_ReadServerFeatures.Size = New System.Drawing.Size(144, 35)
        Me.Btn_ReadServerFeatures.TabIndex = 113
        Me.Btn_ReadServerFeatures.Text = "Read server features"
        Me.Btn_ReadServerFeatures.UseVisualStyleBackColor = True
        '
        'Btn_ConfigCom
        '
        Me.Btn_ConfigCom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_ConfigCom.ForeColor = System.Drawing.Color.Black
        Me.Btn_ConfigCom.Location = New System.Drawing.Point(16, 185)
        Me.Btn_ConfigCom.Name = "Btn_ConfigCom"
        Me.Btn_ConfigCom.Size = New System.Drawing.Size(145, 35)
        Me.Btn_ConfigCom.TabIndex = 112
        Me.Btn_ConfigCom.Text = "Communication configuration"
        Me.Btn_ConfigCom.UseVisualStyleBackColor = True
        '
        'Btn_StartServer
        '
        Me.Btn_StartServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_StartServer.ForeColor = System.Drawing.Color.Black
        Me.Btn_StartServer.Location = New System.Drawing.Point(16, 25)
        Me.Btn_StartServer.Name = "Btn_StartServer"
        Me.Btn_StartServer.Size = New System.Drawing.Size(144, 35)
        Me.Btn_StartServer.TabIndex = 111
        Me.Btn_StartServer.Text = "Start the server"
        Me.Btn_StartServer.UseVisualStyleBackColor = True
        '
        'Btn_ServerConnectDisconnect
        '
        Me.Btn_ServerConnectDisconnect.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_ServerConnectDisconnect.ForeColor = System.Drawing.Color.Black
        Me.Btn_ServerConnectDisconnect.Location = New System.Drawing.Point(16, 65)
        Me.Btn_ServerConnectDisconnect.Name = "Btn_ServerConnectDisconnect"
        Me.Btn_ServerConnectDisconnect.Size = New System.Drawing.Size(144, 35)
        Me.Btn_ServerConnectDisconnect.TabIndex = 104
        Me.Btn_ServerConnectDisconnect.Text = "Connect to the server"
        Me.Btn_ServerConnectDisconnect.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox3.Controls.Add(Me.Opt_Dec)
        Me.GroupBox3.Controls.Add(Me.Opt_Hex)
        Me.GroupBox3.Controls.Add(Me.Txt_Index)
        Me.GroupBox3.Controls.Add(Me.Lbl_DictionaryFile)
        Me.GroupBox3.Controls.Add(Me.Lbl_DictionaryVersion)
        Me.GroupBox3.Controls.Add(Me.Btn_NodeConnectDisconnect)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.CboSelectObject)
        Me.GroupBox3.Controls.Add(Me.Cbo_Node)
        Me.GroupBox3.Controls.Add(Me.Btn_Write)
        Me.GroupBox3.Controls.Add(Me.Btn_Read)
        Me.GroupBox3.Controls.Add(Me.Txt_Data)
        Me.GroupBox3.Controls.Add(Me.Txt_SubIndex)
        Me.GroupBox3.Controls.Add(Me.Lbl_Type)
        Me.GroupBox3.Controls.Add(Me.Lbl_Object)
        Me.GroupBox3.Controls.Add(Me.Lbl_LSB)
        Me.GroupBox3.Controls.Add(Me.Lbl_MSB)
        Me.GroupBox3.Controls.Add(Me.Lbl_Data)
        Me.GroupBox3.Controls.Add(Me.Lbl_SubIndex)
        Me.GroupBox3.Controls.Add(Me.Lbl_Index)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.ForeColor = System.Drawing.Color.Blue
        Me.GroupBox3.Location = New System.Drawing.Point(208, 12)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox3.Size = New System.Drawing.Size(321, 270)
        Me.GroupBox3.TabIndex = 104
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = " Command"
        '
        'Opt_Dec
        '
        Me.Opt_Dec.AutoSize = True
        Me.Opt_Dec.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Opt_Dec.Location = New System.Drawing.Point(243, 175)
        Me.Opt_Dec.Name = "Opt_Dec"
        Me.Opt_Dec.Size = New System.Drawing.Size(48, 17)
        Me.Opt_Dec.TabIndex = 110
        Me.Opt_Dec.Text = "Dec."
        Me.Opt_Dec.UseVisualStyleBackColor = True
        '
        'Opt_Hex
        '
        Me.Opt_Hex.AutoSize = True
        Me.Opt_Hex.Checked = True
        Me.Opt_Hex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Opt_Hex.Location = New System.Drawing.Point(243, 156)
        Me.Opt_Hex.Name = "Opt_Hex"
        Me.Opt_Hex.Size = New System.Drawing.Size(47, 17)
        Me.Opt_Hex.TabIndex = 109
        Me.Opt_Hex.TabStop = True
        Me.Opt_Hex.Text = "Hex."
        Me.Opt_Hex.UseVisualStyleBackColor = True
        '
        'Txt_Index
        '
        Me.Txt_Index.AcceptsReturn = True
        Me.Txt_Index.BackColor = System.Drawing.SystemColors.Window
        Me.Txt_Index.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Txt_Index.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Index.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Txt_Index.Location = New System.Drawing.Point(121, 120)
        Me.Txt_Index.MaxLength = 4
        Me.Txt_Index.Name = "Txt_Index"
        Me.Txt_Index.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.Txt_Index.Size = New System.Drawing.Size(44, 20)
        Me.Txt_Index.TabIndex = 108
        Me.Txt_Index.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Txt_Index.WordWrap = False
        '
        'Lbl_DictionaryFile
        '
        Me.Lbl_DictionaryFile.AutoSize = True
        Me.Lbl_DictionaryFile.BackColor = System.Drawing.SystemColors.Control
        Me.Lbl_DictionaryFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbl_DictionaryFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_DictionaryFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Lbl_DictionaryFile.Location = New System.Drawing.Point(18, 80)
        Me.Lbl_DictionaryFile.Name = "Lbl_DictionaryFile"
        Me.Lbl_DictionaryFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbl_DictionaryFile.Size = New System.Drawing.Size(16, 13)
        Me.Lbl_DictionaryFile.TabIndex = 107
        Me.Lbl_DictionaryFile.Text = "..."
        '
        'Lbl_DictionaryVersion
        '
        Me.Lbl_DictionaryVersion.AutoSize = True
        Me.Lbl_DictionaryVersion.BackColor = System.Drawing.SystemColors.Control
        Me.Lbl_DictionaryVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbl_DictionaryVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_DictionaryVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Lbl_DictionaryVersion.Location = New System.Drawing.Point(18, 61)
        Me.Lbl_DictionaryVersion.Name = "Lbl_DictionaryVersion"
        Me.Lbl_DictionaryVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbl_DictionaryVersion.Size = New System.Drawing.Size(16, 13)
        Me.Lbl_DictionaryVersion.TabIndex = 106
        Me.Lbl_DictionaryVersion.Text = "..."
        '
        'Btn_NodeConnectDisconnect
        '
        Me.Btn_NodeConnectDisconnect.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_NodeConnectDisconnect.ForeColor = System.Drawing.Color.Black
        Me.Btn_NodeConnectDisconnect.Location = New System.Drawing.Point(155, 25)
        Me.Btn_NodeConnectDisconnect.Name = "Btn_NodeConnectDisconnect"
        Me.Btn_NodeConnectDisconnect.Size = New System.Drawing.Size(145, 35)
        Me.Btn_NodeConnectDisconnect.TabIndex = 105
        Me.Btn_NodeConnectDisconnect.Text = "Connect to the Node ID"
        Me.Btn_NodeConnectDisconnect.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(18, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 104
        Me.Label2.Text = "Node ID"
        '
        'CboSelectObject
        '
        Me.CboSelectObject.BackColor = System.Drawing.SystemColors.Window
        Me.CboSelectObject.Cursor = System.Windows.Forms.Cursors.Default
        Me.CboSelectObject.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboSelectObject.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CboSelectObject.Location = New System.Drawing.Point(18, 120)
        Me.CboSelectObject.Name = "CboSelectObject"
        Me.CboSelectObject.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CboSelectObject.Size = New System.Drawing.Size(97, 21)
        Me.CboSelectObject.TabIndex = 1
        '
        'Cbo_Node
        '
        Me.Cbo_Node.BackColor = System.Drawing.SystemColors.Window
        Me.Cbo_Node.Cursor = System.Windows.Forms.Cursors.Default
        Me.Cbo_Node.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cbo_Node.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Cbo_Node.Location = New System.Drawing.Point(71, 33)
        Me.Cbo_Node.Name = "Cbo_Node"
        Me.Cbo_Node.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Cbo_Node.Size = New System.Drawing.Size(68, 21)
        Me.Cbo_Node.TabIndex = 0
        Me.Cbo_Node.Text = "None"
        '
        'Btn_Write
        '
        Me.Btn_Write.BackColor = System.Drawing.SystemColors.Control
        Me.Btn_Write.Cursor = System.Windows.Forms.Cursors.Default
        Me.Btn_Write.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_Write.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Btn_Write.Location = New System.Drawing.Point(13, 218)
        Me.Btn_Write.Name = "Btn_Write"
        Me.Btn_Write.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Btn_Write.Size = New System.Drawing.Size(97, 35)
        Me.Btn_Write.TabIndex = 5
        Me.Btn_Write.Text = "Write"
        Me.Btn_Write.UseVisualStyleBackColor = False
        '
        'Btn_Read
        '
        Me.Btn_Read.BackColor = System.Drawing.SystemColors.Control
        Me.Btn_Read.Cursor = System.Windows.Forms.Cursors.Default
        Me.Btn_Read.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_Read.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Btn_Read.Location = New System.Drawing.Point(116, 217)
        Me.Btn_Read.Name = "Btn_Read"
        Me.Btn_Read.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Btn_Read.Size = New System.Drawing.Size(97, 35)
        Me.Btn_Read.TabIndex = 6
        Me.Btn_Read.Text = "Read"
        Me.Btn_Read.UseVisualStyleBackColor = False
        '
        'Txt_Data
        '
        Me.Txt_Data.AcceptsReturn = True
        Me.Txt_Data.BackColor = System.Drawing.SystemColors.Window
        Me.Txt_Data.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Txt_Data.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Data.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Txt_Data.Location = New System.Drawing.Point(18, 172)
        Me.Txt_Data.MaxLength = 0
        Me.Txt_Data.Name = "Txt_Data"
        Me.Txt_Data.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Txt_Data.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.Txt_Data.Size = New System.Drawing.Size(193, 20)
        Me.Txt_Data.TabIndex = 4
        Me.Txt_Data.WordWrap = False
        '
        'Txt_SubIndex
        '
        Me.Txt_SubIndex.AcceptsReturn = True
        Me.Txt_SubIndex.BackColor = System.Drawing.SystemColors.Window
        Me.Txt_SubIndex.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Txt_SubIndex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_SubIndex.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Txt_SubIndex.Location = New System.Drawing.Point(171, 120)
        Me.Txt_SubIndex.MaxLength = 4
        Me.Txt_SubIndex.Name = "Txt_SubIndex"
        Me.Txt_SubIndex.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Txt_SubIndex.Size = New System.Drawing.Size(49, 20)
        Me.Txt_SubIndex.TabIndex = 3
        Me.Txt_SubIndex.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Lbl_Type
        '
        Me.Lbl_Type.AutoSize = True
        Me.Lbl_Type.BackColor = System.Drawing.SystemColors.Control
        Me.Lbl_Type.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbl_Type.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_Type.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Lbl_Type.Location = New System.Drawing.Point(226, 120)
        Me.Lbl_Type.Name = "Lbl_Type"
        Me.Lbl_Type.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbl_Type.Size = New System.Drawing.Size(16, 13)
        Me.Lbl_Type.TabIndex = 16
        Me.Lbl_Type.Text = "..."
        '
        'Lbl_Object
        '
        Me.Lbl_Object.BackColor = System.Drawing.Color.Transparent
        Me.Lbl_Object.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbl_Object.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_Object.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Lbl_Object.Location = New System.Drawing.Point(18, 101)
        Me.Lbl_Object.Name = "Lbl_Object"
        Me.Lbl_Object.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbl_Object.Size = New System.Drawing.Size(73, 17)
        Me.Lbl_Object.TabIndex = 14
        Me.Lbl_Object.Text = "Object"
        '
        'Lbl_LSB
        '
        Me.Lbl_LSB.AutoSize = True
        Me.Lbl_LSB.BackColor = System.Drawing.Color.Transparent
        Me.Lbl_LSB.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbl_LSB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_LSB.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Lbl_LSB.Location = New System.Drawing.Point(186, 156)
        Me.Lbl_LSB.Name = "Lbl_LSB"
        Me.Lbl_LSB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbl_LSB.Size = New System.Drawing.Size(27, 13)
        Me.Lbl_LSB.TabIndex = 13
        Me.Lbl_LSB.Text = "LSB"
        '
        'Lbl_MSB
        '
        Me.Lbl_MSB.AutoSize = True
        Me.Lbl_MSB.BackColor = System.Drawing.Color.Transparent
        Me.Lbl_MSB.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbl_MSB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_MSB.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Lbl_MSB.Location = New System.Drawing.Point(15, 156)
        Me.Lbl_MSB.Name = "Lbl_MSB"
        Me.Lbl_MSB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbl_MSB.Size = New System.Drawing.Size(30, 13)
        Me.Lbl_MSB.TabIndex = 12
        Me.Lbl_MSB.Text = "MSB"
        '
        'Lbl_Data
        '
        Me.Lbl_Data.AutoSize = True
        Me.Lbl_Data.BackColor = System.Drawing.Color.Transparent
        Me.Lbl_Data.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbl_Data.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_Data.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Lbl_Data.Location = New System.Drawing.Point(91, 156)
        Me.Lbl_Data.Name = "Lbl_Data"
        Me.Lbl_Data.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbl_Data.Size = New System.Drawing.Size(58, 13)
        Me.Lbl_Data.TabIndex = 11
        Me.Lbl_Data.Text = "Data (Hex)"
        '
        'Lbl_SubIndex
        '
        Me.Lbl_SubIndex.BackColor = System.Drawing.Color.Transparent
        Me.Lbl_SubIndex.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbl_SubIndex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_SubIndex.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Lbl_SubIndex.Location = New System.Drawing.Point(168, 100)
        Me.Lbl_SubIndex.Name = "Lbl_SubIndex"
        Me.Lbl_SubIndex.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbl_SubIndex.Size = New System.Drawing.Size(57, 17)
        Me.Lbl_SubIndex.TabIndex = 10
        Me.Lbl_SubIndex.Text = "Sub-index"
        '
        'Lbl_Index
        '
        Me.Lbl_Index.BackColor = System.Drawing.Color.Transparent
        Me.Lbl_Index.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbl_Index.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_Index.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Lbl_Index.Location = New System.Drawing.Point(118, 101)
        Me.Lbl_Index.Name = "Lbl_Index"
        Me.Lbl_Index.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbl_Index.Size = New System.Drawing.Size(57, 17)
        Me.Lbl_Index.TabIndex = 9
        Me.Lbl_Index.Text = "Index"
        '
        'Txt_Messages
        '
        Me.Txt_Messages.AcceptsReturn = True
        Me.Txt_Messages.BackColor = System.Drawing.SystemColors.Window
        Me.Txt_Messages.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Txt_Messages.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Txt_Messages.Location = New System.Drawing.Point(16, 296)
        Me.Txt_Messages.MaxLength = 0
        Me.Txt_Messages.Multiline = True
        Me.Txt_Messages.Name = "Txt_Messages"
        Me.Txt_Messages.ReadOnly = True
        Me.Txt_Messages.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Txt_Messages.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Txt_Messages.Size = New System.Drawing.Size(517, 99)
        Me.Txt_Messages.TabIndex = 105
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox4.Controls.Add(Me.Btn_FileRefresh)
        Me.GroupBox4.Controls.Add(Me.Btn_FileDelete)
        Me.GroupBox4.Controls.Add(Me.Btn_FileWrite)
        Me.GroupBox4.Controls.Add(Me.Btn_FileRead)
        Me.GroupBox4.Controls.Add(Me.Lbl_FileSize)
        Me.GroupBox4.Controls.Add(Me.Txt_FileSize)
        Me.GroupBox4.Controls.Add(Me.Txt_FileName)
        Me.GroupBox4.Controls.Add(Me.Lbl_FileName)
        Me.GroupBox4.Controls.Add(Me.TreeView1)
        Me.GroupBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.ForeColor = System.Drawing.Color.Blue
        Me.GroupBox4.Location = New System.Drawing.Point(544, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(312, 270)
        Me.GroupBox4.TabIndex = 107
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "File"
        '
        'Btn_FileRefresh
        '
        Me.Btn_FileRefresh.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_FileRefresh.ForeColor = System.Drawing.Color.Black
        Me.Btn_FileRefresh.Location = New System.Drawing.Point(200, 199)
        Me.Btn_FileRefresh.Name = "Btn_FileRefresh"
        Me.Btn_FileRefresh.Size = New System.Drawing.Size(97, 26)
        Me.Btn_FileRefresh.TabIndex = 118
        Me.Btn_FileRefresh.Text = "Refresh"
        Me.Btn_FileRefresh.UseVisualStyleBackColor = True
        '
        'Btn_FileDelete
        '
        Me.Btn_FileDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_FileDelete.ForeColor = System.Drawing.Color.Black
        Me.Btn_FileDelete.Location = New System.Drawing.Point(200, 167)
        Me.Btn_FileDelete.Name = "Btn_FileDelete"
        Me.Btn_FileDelete.Size = New System.Drawing.Size(97, 26)
        Me.Btn_FileDelete.TabIndex = 117
        Me.Btn_FileDelete.Text = "Delete"
        Me.Btn_FileDelete.UseVisualStyleBackColor = True
        '
        'Btn_FileWrite
        '
        Me.Btn_FileWrite.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_FileWrite.ForeColor = System.Drawing.Color.Black
        Me.Btn_FileWrite.Location = New System.Drawing.Point(200, 135)
        Me.Btn_FileWrite.Name = "Btn_FileWrite"
        Me.Btn_FileWrite.Size = New System.Drawing.Size(97, 26)
        Me.Btn_FileWrite.TabIndex = 116
        Me.Btn_FileWrite.Text = "Write"
        Me.Btn_FileWrite.UseVisualStyleBackColor = True
        '
        'Btn_FileRead
        '
        Me.Btn_FileRead.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_FileRead.ForeColor = System.Drawing.Color.Black
        Me.Btn_FileRead.Location = New System.Drawing.Point(200, 103)
        Me.Btn_FileRead.Name = "Btn_FileRead"
        Me.Btn_FileRead.Size = New System.Drawing.Size(97, 26)
        Me.Btn_FileRead.TabIndex = 115
        Me.Btn_FileRead.Text = "Read"
        Me.Btn_FileRead.UseVisualStyleBackColor = True
        '
        'Lbl_FileSize
        '
        Me.Lbl_FileSize.AutoSize = True
        Me.Lbl_FileSize.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_FileSize.ForeColor = System.Drawing.Color.Black
        Me.Lbl_FileSize.Location = New System.Drawing.Point(194, 61)
        Me.Lbl_FileSize.Name = "Lbl_FileSize"
        Me.Lbl_FileSize.Size = New System.Drawing.Size(78, 13)
        Me.Lbl_FileSize.TabIndex = 114
        Me.Lbl_FileSize.Text = "File size (bytes)"
        '
        'Txt_FileSize
        '
        Me.Txt_FileSize.Location = New System.Drawing.Point(197, 77)
        Me.Txt_FileSize.Name = "Txt_FileSize"
        Me.Txt_FileSize.ReadOnly = True
        Me.Txt_FileSize.Size = New System.Drawing.Size(100, 20)
        Me.Txt_FileSize.TabIndex = 113
        '
        'Txt_FileName
        '
        Me.Txt_FileName.Location = New System.Drawing.Point(197, 32)
        Me.Txt_FileName.Name = "Txt_FileName"
        Me.Txt_FileName.ReadOnly = True
        Me.Txt_FileName.Size = New System.Drawing.Size(100, 20)
        Me.Txt_FileName.TabIndex = 112
        '
        'Lbl_FileName
        '
        Me.Lbl_FileName.AutoSize = True
        Me.Lbl_FileName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_FileName.ForeColor = System.Drawing.Color.Black
        Me.Lbl_FileName.Location = New System.Drawing.Point(194, 16)
        Me.Lbl_FileName.Name = "Lbl_FileName"
        Me.Lbl_FileName.Size = New System.Drawing.Size(52, 13)
        Me.Lbl_FileName.TabIndex = 111
        Me.Lbl_FileName.Text = "File name"
        '
        'TreeView1
        '
        Me.TreeView1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeView1.Location = New System.Drawing.Point(17, 25)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(171, 200)
        Me.TreeView1.TabIndex = 109
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Btn_StopPeripheral
        '
        Me.Btn_StopPeripheral.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_StopPeripheral.ForeColor = System.Drawing.Color.Black
        Me.Btn_StopPeripheral.Location = New System.Drawing.Point(16, 225)
        Me.Btn_StopPeripheral.Name = "Btn_StopPeripheral"
        Me.Btn_StopPeripheral.Size = New System.Drawing.Size(145, 35)
        Me.Btn_StopPeripheral.TabIndex = 115
        Me.Btn_StopPeripheral.Text = "Stop the peripheral"
        Me.Btn_StopPeripheral.UseVisualStyleBackColor = True
        '
        'FrmInterface
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(869, 406)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.Txt_Messages)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Btn_Quit)
        Me.Controls.Add(Me._Lbl_bidon_1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(297, 58)
        Me.Name = "FrmInterface"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Client model"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Btn_Quit As System.Windows.Forms.Button
    Public WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Btn_ServerConnectDisconnect As System.Windows.Forms.Button
    Public WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Btn_NodeConnectDisconnect As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents CboSelectObject As System.Windows.Forms.ComboBox
    Public WithEvents Cbo_Node As System.Windows.Forms.ComboBox
    Public WithEvents Btn_Write As System.Windows.Forms.Button
    Public WithEvents Btn_Read As System.Windows.Forms.Button
    Public WithEvents Txt_Data As System.Windows.Forms.TextBox
    Public WithEvents Txt_SubIndex As System.Windows.Forms.TextBox
    Public WithEvents Lbl_Type As System.Windows.Forms.Label
    Public WithEvents Lbl_Object As System.Windows.Forms.Label
    Public WithEvents Lbl_LSB As System.Windows.Forms.Label
    Public WithEvents Lbl_MSB As System.Windows.Forms.Label
    Public WithEvents Lbl_Data As System.Windows.Forms.Label
    Public WithEvents Lbl_SubIndex As System.Windows.Forms.Label
    Public WithEvents Lbl_Index As System.Windows.Forms.Label
    Public WithEvents Txt_Messages As System.Windows.Forms.TextBox
    Public WithEvents Lbl_DictionaryVersion As System.Windows.Forms.Label
    Public WithEvents Lbl_DictionaryFile As System.Windows.Forms.Label
    Public WithEvents Txt_Index As System.Windows.Forms.TextBox
    Friend WithEvents Opt_Dec As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_Hex As System.Windows.Forms.RadioButton
    Public WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Lbl_FileSize As System.Windows.Forms.Label
    Friend WithEvents Txt_FileSize As System.Windows.Forms.TextBox
    Friend WithEvents Txt_FileName As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_FileName As System.Windows.Forms.Label
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents Btn_FileDelete As System.Windows.Forms.Button
    Friend WithEvents Btn_FileWrite As System.Windows.Forms.Button
    Friend WithEvents Btn_FileRead As System.Windows.Forms.Button
    Friend WithEvents Btn_FileRefresh As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Btn_StartServer As System.Windows.Forms.Button
    Friend WithEvents Btn_ConfigCom As System.Windows.Forms.Button
    Friend WithEvents Btn_ReadServerFeatures As System.Windows.Forms.Button
    Friend WithEvents Btn_ReadCommConfig As System.Windows.Forms.Button
    Friend WithEvents Btn_StopPeripheral As System.Windows.Forms.Button

End Class
