<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fmPOControl
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fmPOControl))
        Me.fgList = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.fgItem = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.cmdOrder = New System.Windows.Forms.Button()
        Me.cmdAccept = New System.Windows.Forms.Button()
        Me.cmdReject = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        CType(Me.fgList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fgList
        '
        Me.fgList.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromTop
        Me.fgList.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.fgList.BackColorAlternate = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.fgList.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fgList.ExtendLastCol = True
        Me.fgList.FixedCols = 0
        Me.fgList.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgList.Location = New System.Drawing.Point(12, 12)
        Me.fgList.Name = "fgList"
        Me.fgList.NodeClosedPicture = Nothing
        Me.fgList.NodeOpenPicture = Nothing
        Me.fgList.OutlineCol = -1
        Me.fgList.RowHeightMin = 35
        Me.fgList.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionByRow
        Me.fgList.Size = New System.Drawing.Size(833, 282)
        Me.fgList.StyleInfo = resources.GetString("fgList.StyleInfo")
        Me.fgList.TabIndex = 1
        Me.fgList.TreeColor = System.Drawing.Color.DarkGray
        '
        'fgItem
        '
        Me.fgItem.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromTop
        Me.fgItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.fgItem.BackColorAlternate = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.fgItem.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fgItem.ExtendLastCol = True
        Me.fgItem.FixedCols = 0
        Me.fgItem.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgItem.Location = New System.Drawing.Point(12, 300)
        Me.fgItem.Name = "fgItem"
        Me.fgItem.NodeClosedPicture = Nothing
        Me.fgItem.NodeOpenPicture = Nothing
        Me.fgItem.OutlineCol = -1
        Me.fgItem.RowHeightMin = 35
        Me.fgItem.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionByRow
        Me.fgItem.Size = New System.Drawing.Size(660, 261)
        Me.fgItem.StyleInfo = resources.GetString("fgItem.StyleInfo")
        Me.fgItem.TabIndex = 2
        Me.fgItem.TreeColor = System.Drawing.Color.DarkGray
        '
        'cmdOrder
        '
        Me.cmdOrder.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdOrder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOrder.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdOrder.Location = New System.Drawing.Point(692, 300)
        Me.cmdOrder.Name = "cmdOrder"
        Me.cmdOrder.Size = New System.Drawing.Size(153, 41)
        Me.cmdOrder.TabIndex = 86
        Me.cmdOrder.TabStop = False
        Me.cmdOrder.Text = "帶入點單"
        Me.cmdOrder.UseVisualStyleBackColor = False
        '
        'cmdAccept
        '
        Me.cmdAccept.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdAccept.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAccept.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdAccept.Location = New System.Drawing.Point(692, 355)
        Me.cmdAccept.Name = "cmdAccept"
        Me.cmdAccept.Size = New System.Drawing.Size(153, 41)
        Me.cmdAccept.TabIndex = 87
        Me.cmdAccept.TabStop = False
        Me.cmdAccept.Text = "接受訂單"
        Me.cmdAccept.UseVisualStyleBackColor = False
        '
        'cmdReject
        '
        Me.cmdReject.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdReject.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdReject.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdReject.Location = New System.Drawing.Point(692, 410)
        Me.cmdReject.Name = "cmdReject"
        Me.cmdReject.Size = New System.Drawing.Size(153, 41)
        Me.cmdReject.TabIndex = 88
        Me.cmdReject.TabStop = False
        Me.cmdReject.Text = "拒絕訂單"
        Me.cmdReject.UseVisualStyleBackColor = False
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdExit.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdExit.Location = New System.Drawing.Point(692, 520)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(153, 41)
        Me.cmdExit.TabIndex = 89
        Me.cmdExit.TabStop = False
        Me.cmdExit.Text = "離開"
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(692, 465)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(153, 41)
        Me.cmdCancel.TabIndex = 91
        Me.cmdCancel.TabStop = False
        Me.cmdCancel.Text = "取消訂單"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'fmPOControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(854, 573)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdReject)
        Me.Controls.Add(Me.cmdAccept)
        Me.Controls.Add(Me.cmdOrder)
        Me.Controls.Add(Me.fgItem)
        Me.Controls.Add(Me.fgList)
        Me.Name = "fmPOControl"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "fmPOControl"
        CType(Me.fgList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fgList As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fgItem As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents cmdOrder As System.Windows.Forms.Button
    Friend WithEvents cmdAccept As System.Windows.Forms.Button
    Friend WithEvents cmdReject As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
