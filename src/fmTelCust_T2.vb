''' <summary>
''' Pops up a telephone-order customer form that reads an incoming number from a DLL-driven phone
''' device, looks the number up in the cust table, and lets an operator edit name, remark and
''' address before saving. Init loads the device DLL and opens the device once, GetAD101 reads a
''' number on demand, and FormClosed frees the device. ShowForm and ShowTelCustInfo reset the form,
''' try the device, then block on ShowDialog until cmdOK or cmdExit hides the form; only cmdOK sets
''' mbOK, which ShowForm turns into its result. The address-part buttons and Validated handlers all
''' funnel into GetBillAddr2, so txtBillAddr2 is always rebuilt from the parts. Every handler sends
''' runtime errors to ErrorProc with its own name and then exits quietly.
''' </summary>
Public Class fmTelCust_T2
    ''' <summary>
    ''' Set True only by cmdOK_Click after the row is written; ShowForm clears it before showing and
    ''' reads it after ShowDialog returns to decide whether to hand back values.
    ''' </summary>
    Private mbOK As Boolean
    Private mvTel
    ''' <summary>
    ''' Used by Init to load the DLL by full path from the application folder before any of the
    ''' Declare functions below are called.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Integer

    '與AD101裝置通訊的DLL函數的聲明
    Private Declare Sub AD101_InitDevice Lib "AD101Device.dll" (ByVal hwnd As IntPtr)
    Private Declare Function AD101_GetDevice Lib "AD101Device.dll" () As Integer
    Private Declare Sub AD101_FreeDevice Lib "AD101Device.dll" ()
    Private Declare Function AD101_GetCallerID Lib "AD101Device.dll" (ByVal nLine As Integer, ByVal szCallerIDBuffer As String, ByVal szName As String, ByVal szTime As String) As Integer

    ''' <summary>
    ''' Must run before GetAD101 can return a number, since it loads the DLL and calls InitDevice
    ''' with this form's window handle, then GetDevice. If the DLL file is not in the application
    ''' folder it does nothing and shows no message; GetAD101 reports the missing file later.
    ''' </summary>
    Public Sub Init()
        '2016.10.26
        On Error GoTo L1

        If Not FileExists(App.Path & "\" & "AD101Device.dll") Then
        Else
            Dim DLLPath As String = App.Path & "\" & "AD101Device.dll"
            LoadLibrary(DLLPath)
            AD101_InitDevice(Me.Handle)
            AD101_GetDevice()
        End If

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("fmTelCust_Init")
        Resume L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Returns True only when the device gives a positive length; pvTel is written only in that
    ''' case, so callers must ignore it on False. Messages for a missing DLL or an empty read go to
    ''' lblMsg, while a device error opens a message box.
    ''' </summary>
    Private Function GetAD101(ByRef pvTel As Object) As Boolean
        '2016.10.26
        On Error GoTo L1

        GetAD101 = False
        Dim iRet As Integer
        Dim sMsg As String
        If Not FileExists(App.Path & "\" & "AD101Device.dll") Then
            sMsg = "沒有找到相關函式庫:" & App.Path & "\" & "AD101Device.dll"
            Call DisplblMsg(Me.lblMsg, sMsg, 0)
            GoTo L0
        End If


        ' Lets pending window messages run before the blocking device call.
        DoEvents()
        Dim buffer As String = New String(ChrW(32), 128)
        Dim name As String = New String(ChrW(32), 128)
        Dim time As String = New String(ChrW(32), 128)

        iRet = AD101_GetCallerID(0, buffer, name, time)

        Select Case iRet
            Case 0
                sMsg = "沒讀到電話號碼"
                Call DisplblMsg(Me.lblMsg, sMsg, 0)
                GoTo L0
            Case Is > 0

                WriteLog("TelBuf(len:" & iRet & "):[" & buffer & "]")

                ' The positive return counts characters from the start of the buffer, e.g. iRet 10
                ' with "0912345678" followed by spaces gives "0912345678"; Trim removes any
                ' padding inside that length.
                pvTel = Trim(Mid(buffer, 1, iRet))
            Case Is < 0
                sMsg = "Get CID錯誤"
                frmMsg.ShowMsg(sMsg)
                GoTo L0
        End Select

        GetAD101 = True
        Exit Function
L0:
        On Error Resume Next
        Exit Function
L1:
        ErrorProc("fmTelCust_GetAD101")
        Resume L0
        Resume Next
    End Function

    ''' <summary>
    ''' Called from the constructor after InitializeComponent. It keeps the sizer disabled and shows
    ''' a wait cursor while captions are set; an error skips the re-enable, leaving the sizer off.
    ''' </summary>
    Private Sub initForm()
        '2016.05.20
        On Error GoTo L1

        Me.C1SizerLight1.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        DoEvents()

        Dim ToolTip As New ToolTip()
        ' The tooltip shows App.UpdateDate until lblProgID is clicked, which replaces it with the
        ' file's creation time.
        ToolTip.SetToolTip(Me.lblProgID, App.UpdateDate)

        initCaption(Me)

        Me.Cursor = Cursors.Default
        DoEvents()

        Me.C1SizerLight1.Enabled = True

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("initForm")
        Resume L0
        Resume Next
    End Sub




    ''' <summary>
    ''' Only hides the form, which ends ShowDialog without touching mbOK, so ShowForm returns False.
    ''' Hide alone does not raise FormClosed, so the device stays open for the next call.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Finds the running assembly's file in the startup folder and puts its creation time in the
    ''' label's tooltip; a new ToolTip object is made on each click.
    ''' </summary>
    Private Sub lblProgID_Click(sender As Object, e As EventArgs) Handles lblProgID.Click
        '2018.06.13
        On Error GoTo L1
        Dim sPath As String
        Dim sFileName As String
        sPath = Application.StartupPath
        sFileName = System.Reflection.Assembly.GetExecutingAssembly.Location
        sFileName = System.IO.Path.GetFileName(sFileName)
        Dim fFileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(sPath & "\" & sFileName)
        Dim updateTime As Object
        updateTime = fFileInfo.CreationTime
        Dim ToolTip As New ToolTip()
        ToolTip.SetToolTip(Me.lblProgID, updateTime)
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("lblProgID_Click")
        Resume L0
        Resume Next
    End Sub
    ''' <summary>
    ''' InitializeComponent has to come first because initForm reads and changes controls it
    ''' creates.
    ''' </summary>
    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        initForm()
    End Sub

    ''' <summary>
    ''' Same reset and device read as ShowForm, but with the send-time controls hidden and no
    ''' result: whatever the operator saves with OK is written to the database, and nothing is
    ''' returned to the caller.
    ''' </summary>
    Public Sub ShowTelCustInfo()
        '2014.09.13 修改一下, 直接呼叫電話盒抓號碼
        On Error GoTo L1
        Dim lsTel As String
        Me.txtTel.Text = ""
        Me.txtCustName.Text = ""
        Me.txtRemark.Text = ""
        Me.txtSendTime.Text = ""
        Me.txtBillAddr2.Text = ""
        Me.txtADDR20.Text = ""
        Me.txtADDR21.Text = ""
        Me.txtADDR22.Text = ""
        Me.txtADDR23.Text = ""
        Me.txtADDR24.Text = ""
        Me.txtADDR25.Text = ""
        Me.txtADDR26.Text = ""
        Me.txtADDR27.Text = ""

        Me.optTitle0.Checked = False
        Me.optTitle1.Checked = False

        ' Only the first tab stays visible after a reset, whatever tabs were shown the last time
        ' the form was used.
        Me.tabPage.TabPages(1).TabVisible = False
        Me.tabPage.TabPages(2).TabVisible = False

        Me.tabPage.SelectedIndex = 0

        Me.txtSendTime.Visible = False
        Me.cmdSendTime.Visible = False

        If GetAD101(lsTel) Then
            Me.txtTel.Text = Trim(lsTel)
            GetCustData()
        End If

        Me.ShowDialog()
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("ShowTelCustInfo")
        Resume L0
        Resume Next
    End Sub
    ''' <summary>
    ''' Returns True only when OK was pressed, giving back the phone number as the customer number
    ''' plus the send time; on Exit or an error both ByRef arguments keep their incoming values.
    ''' mbOK is cleared first so an OK from an earlier showing is not carried over.
    ''' </summary>
    Public Function ShowForm(ByRef psCustNo As String, ByRef psSendTime As String) As Boolean
        '2014.03.25
        On Error GoTo L1
        ShowForm = False
        Dim lsTel As String
        mbOK = False
        Me.txtTel.Text = ""
        Me.txtCustName.Text = ""
        Me.txtRemark.Text = ""
        Me.txtSendTime.Text = ""
        Me.txtBillAddr2.Text = ""
        Me.txtADDR20.Text = ""
        Me.txtADDR21.Text = ""
        Me.txtADDR22.Text = ""
        Me.txtADDR23.Text = ""
        Me.txtADDR24.Text = ""
        Me.txtADDR25.Text = ""
        Me.txtADDR26.Text = ""
        Me.txtADDR27.Text = ""

        Me.optTitle0.Checked = False
        Me.optTitle1.Checked = False

        Me.tabPage.TabPages(1).TabVisible = False
        Me.tabPage.TabPages(2).TabVisible = False

        Me.tabPage.SelectedIndex = 0

        Me.txtSendTime.Visible = True
        Me.cmdSendTime.Visible = True

        ' With no device number the form opens empty and the operator types the number through
        ' cmdTel.
        If GetAD101(lsTel) Then
            Me.txtTel.Text = Trim(lsTel)
            GetCustData()
        End If

        Me.ShowDialog()
        If mbOK Then
            psCustNo = Me.txtTel.Text
            psSendTime = Me.txtSendTime.Text
            ShowForm = True
        End If
L0:
        On Error Resume Next
        Exit Function
L1:
        ErrorProc("fmTelCust_ShowForm")
        Resume L0
        Resume Next
    End Function
    ''' <summary>
    ''' Trims the input and returns an empty string for blank input; for other input it returns the
    ''' value of lsTel as it stands.
    ''' </summary>
    Private Function FixTelNo(ByVal pvTel) As String
        Dim lsTel
        On Error GoTo L1
        FixTelNo = ""
        pvTel = Trim(pvTel)
        If pvTel = "" Then
            Exit Function
        End If
        FixTelNo = lsTel
L0:
        On Error Resume Next
        Exit Function
L1:
        ErrorProc("fmTelCust_FixTelNo")
        Resume L0
        Resume Next
    End Function


    ''' <summary>
    ''' Offers the TGStreet codes in a pick list topped by an add-new row. Picking that row asks for
    ''' a street name and stores it as a new TGStreet code before using it; picking any other row
    ''' uses its description. Either way the street goes into txtADDR20 and the full address is
    ''' rebuilt.
    ''' </summary>
    Private Sub cmdAddr20_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles cmdAddr20.Click
        'xxCode Type = "TGStreet"
        '2018.05.23
        On Error GoTo L1
        Dim frmX As frmCombo
        Dim rs As FitsRS
        Dim STR As String
        Dim sTGStreet As String = ""
        Dim sSQL, sOver20 As String
        Dim sValue As String = ""

        sSQL = "select * from xxCode "
        sSQL = sSQL & " Where CodeType = 'TGStreet' "
        sSQL = sSQL & " Order By Code "
        rs = goFC.Execute(sSQL)

        '--new form
        frmX = New frmCombo

        ' The add-new row comes first with an empty code column, so its label sits in the second
        ' column, the one compared with sValue below.
        frmX.fgCode.Rows = 1
        STR = vbTab & _T("新增..")
        frmX.fgCode.AddItem(STR)

        Do While Not rs.EOF
            STR = rs("Code") & vbTab & rs("Dscp")
            frmX.fgCode.AddItem(STR)
            rs.MoveNext()
        Loop
        rs.Close()

        If Not frmX.PickList(sTGStreet, sValue) = True Then GoTo L0

        If sValue = _T("新增..") Then
            If frmANumKey.ShowInput2(sValue, _T("請輸入路街名稱..."), "") = False Then
                GoTo L0
            End If
            sOver20 = sValue
            ' The grid's row count passed here is 1 plus the add-new row plus one row per code,
            ' e.g. 7 when there are five TGStreet codes.
            xxCodeAddNew("TGStreet", frmX.fgCode.Rows, sOver20)
        Else
            sOver20 = sValue
        End If
        txtADDR20.Text = sOver20
        GetBillAddr2()
L0:
        On Error Resume Next
        frmX = Nothing
        Exit Sub
L1:
        ErrorProc("cmdAddr20_Click")
        Resume L0
        Resume Next
    End Sub


    ''' <summary>
    ''' Joins the area, the street and each non-empty part, each followed by its unit label (段
    ''' section, 巷 lane, 弄 alley, 號 number, 樓 floor, 室 room), except the last part, whose 之 label
    ''' comes before the value. E.g. section 2, number 10 and suffix 1 give area, street, 2 and 段,
    ''' 10 and 號, then 之 and 1. Any text typed straight into txtBillAddr2 is overwritten the next
    ''' time a part changes.
    ''' </summary>
    Private Sub GetBillAddr2()
        On Error GoTo L1
        '--2014.03.17
        Dim sTemp As String = ""
        sTemp = sTemp & txtAddr1.Text
        sTemp = sTemp & txtADDR20.Text
        If txtADDR21.Text <> "" Then
            sTemp = sTemp & txtADDR21.Text & _T("段")
        End If
        If txtADDR22.Text <> "" Then
            sTemp = sTemp & txtADDR22.Text & _T("巷")
        End If
        If txtADDR23.Text <> "" Then
            sTemp = sTemp & txtADDR23.Text & _T("弄")
        End If
        If txtADDR24.Text <> "" Then
            sTemp = sTemp & txtADDR24.Text & _T("號")
        End If
        If txtADDR25.Text <> "" Then
            sTemp = sTemp & txtADDR25.Text & _T("樓")
        End If
        If txtADDR26.Text <> "" Then
            sTemp = sTemp & txtADDR26.Text & _T("室")
        End If
        If txtADDR27.Text <> "" Then
            sTemp = sTemp & _T("之") & txtADDR27.Text
        End If
        txtBillAddr2.Text = sTemp

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("fmTelCust_GetAddr2")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Checks the input, then updates or inserts the cust row keyed by the phone number and hides
    ''' the form with mbOK set. A failed check shows a message and keeps the form open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles cmdOK.Click
        '2018.05.07
        On Error GoTo L1
        Dim lbOK, lbIsMobile As Boolean
        Dim rs As FitsRS
        Dim sMsg As String
        If Me.txtTel.Text = "" Then
            sMsg = _T("必需輸入電話號碼(客戶編號)")
            frmMsg.ShowMsg(sMsg)
            GoTo L0
        End If

        ' A send time of 5 characters such as "12:30" passes, 6 or more are refused;
        ' cmdSendTime_Click keeps the same limit.
        If Len(Me.txtSendTime.Text) > 5 Then
            sMsg = _T("外送時間(需小於6碼)")
            frmMsg.ShowMsg(sMsg)
            GoTo L0
        End If

        lbIsMobile = False
        ' Only the first two characters are tested, e.g. "0912345678" also fills the mobile
        ' column, while "0223456789" fills only tel1.
        If Mid(Me.txtTel.Text, 1, 2) = "09" Then
            lbIsMobile = True
        End If

        lbOK = False
        '-- 檢查是否已經存過客戶資料 --
        lbOK = False

        vSQL = "select * from cust "
        vSQL = vSQL & " where custno = " & QuotStr(txtTel.Text)
        rs = goFC.Execute(vSQL)
        If Not rs.EOF Then lbOK = True
        rs.Close()

        ' For an existing customer only Remark1 and billaddr2 change; the name and other columns
        ' are written only when the row is first inserted.
        If lbOK Then
            '--- update
            vSQL = "update cust set "
            vSQL = vSQL & "Remark1 = " & QuotStr(Me.txtRemark.Text)
            vSQL = vSQL & " , billaddr2 = " & QuotStr(Me.txtBillAddr2.Text)
            vSQL = vSQL & " where custno = " & QuotStr(txtTel.Text)
            goFC.Execute(vSQL)
        Else
            '--- insert
            vSQL = "insert into cust ( custno "
            vSQL = vSQL & " , custname "
            vSQL = vSQL & " , tel1 "
            If lbIsMobile Then
                vSQL = vSQL & " , mobile "
            End If
            vSQL = vSQL & " , billaddr2 "
            vSQL = vSQL & " , userid "
            vSQL = vSQL & " , fmcomid "
            vSQL = vSQL & " , Remark1 "
            vSQL = vSQL & " , filedate "
            vSQL = vSQL & " ) values ( "
            vSQL = vSQL & QuotStr(Me.txtTel.Text)
            vSQL = vSQL & "," & QuotStr(Me.txtCustName.Text)
            vSQL = vSQL & "," & QuotStr(Me.txtTel.Text)
            If lbIsMobile Then
                vSQL = vSQL & "," & QuotStr(Me.txtTel.Text)
            End If
            vSQL = vSQL & "," & QuotStr(Me.txtBillAddr2.Text)
            vSQL = vSQL & "," & QuotStr(gUserID)
            vSQL = vSQL & "," & QuotStr(gStoreID)
            vSQL = vSQL & "," & QuotStr(Me.txtRemark.Text)
            vSQL = vSQL & "," & gGetDate
            vSQL = vSQL & ")"
            goFC.Execute(vSQL)
        End If

        mbOK = True
        Me.Hide()
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdOK_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Sets the section part from the numeric keypad; cancel leaves it alone, while an empty entry
    ''' clears it. cmdAddr22 to cmdAddr27 work the same for their own parts.
    ''' </summary>
    Private Sub cmdAddr21_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles cmdAddr21.Click
        '--2014.03.17
        Dim lsTgt As String
        On Error GoTo L1
        If frmNumKey.ShowInput(lsTgt) = False Then
        Else
            Me.txtADDR21.Text = lsTgt
            GetBillAddr2()
        End If
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdAddr21_Click")
        Resume L0
        Resume Next
    End Sub

    Private Sub cmdAddr22_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles cmdAddr22.Click
        '--2014.03.17
        Dim lsTgt As String
        On Error GoTo L1

        If frmNumKey.ShowInput(lsTgt) = False Then
        Else
            Me.txtADDR22.Text = lsTgt
            GetBillAddr2()
        End If
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdAddr22_Click")
        Resume L0
        Resume Next
    End Sub

    Private Sub cmdAddr23_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles cmdAddr23.Click
        '--2014.03.17
        Dim lsTgt As String
        On Error GoTo L1

        If frmNumKey.ShowInput(lsTgt) = False Then
        Else
            Me.txtADDR23.Text = lsTgt
            GetBillAddr2()
        End If
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdAddr23_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Cancel or an empty entry leaves the current number and fields unchanged; a new number
    ''' triggers a lookup.
    ''' </summary>
    Private Sub cmdTel_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles cmdTel.Click
        '--2014.03.17
        On Error GoTo L1

        Dim sOver20 As String = ""
        Dim sTgt As String = ""

        If Not frmNumKey.ShowInput(sTgt, _T("請輸入電話號碼")) = True Then Exit Sub

        If sTgt = "" Then GoTo L0
        Me.txtTel.Text = sTgt
        GetCustData()

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdTel_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Loads name, area, full address and remark for the number in txtTel. On no match nothing is
    ''' changed, so fields from an earlier lookup stay unless the caller cleared them first, as
    ''' ShowForm does. The street parts are not filled, so editing any part afterwards rebuilds
    ''' txtBillAddr2 without the loaded street detail.
    ''' </summary>
    Private Sub GetCustData()
        '2014.03.30
        On Error GoTo L1
        Dim rs As FitsRS

        vSQL = "select * from cust "
        vSQL = vSQL & " Where custno = " & QuotStr(Me.txtTel.Text)
        rs = goFC.Execute(vSQL)
        If rs.EOF Then GoTo L0
        txtCustName.Text = rs("CustName") & ""
        txtAddr1.Text = rs("BillAddr1") & ""
        txtBillAddr2.Text = rs("BillAddr2") & ""
        txtRemark.Text = rs("Remark1") & ""

L0:
        On Error Resume Next
        ' Runs on the no-match path and after errors as well, so the recordset is closed in every
        ' case; Resume Next ignores an error if rs was never set.
        rs.Close()
        Exit Sub
L1:
        ErrorProc("fmTelCust_GetCustData")
        Resume L0
        Resume Next
    End Sub

    Private Sub cmdAddr24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddr24.Click
        '--2014.03.17
        Dim lsTgt As String
        On Error GoTo L1

        If frmNumKey.ShowInput(lsTgt) = False Then
        Else
            Me.txtADDR24.Text = lsTgt
            GetBillAddr2()
        End If
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdAddr24_Click")
        Resume L0
        Resume Next
    End Sub

    Private Sub cmdAddr25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddr25.Click
        '--2014.03.17
        Dim lsTgt As String
        On Error GoTo L1

        If frmNumKey.ShowInput(lsTgt) = False Then
        Else
            Me.txtADDR25.Text = lsTgt
            GetBillAddr2()
        End If
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdAddr25_Click")
        Resume L0
        Resume Next
    End Sub

    Private Sub cmdAddr26_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddr26.Click
        '--2014.03.17
        Dim lsTgt As String
        On Error GoTo L1

        If frmNumKey.ShowInput(lsTgt) = False Then
        Else
            Me.txtADDR26.Text = lsTgt
            GetBillAddr2()
        End If
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdAddr26_Click")
        Resume L0
        Resume Next
    End Sub

    Private Sub cmdAddr27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddr27.Click
        '--2014.03.17
        Dim lsTgt As String
        On Error GoTo L1

        If frmNumKey.ShowInput(lsTgt) = False Then
        Else
            Me.txtADDR27.Text = lsTgt
            GetBillAddr2()
        End If
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdAddr27_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Clears the full address and every street part but leaves the area in txtAddr1, without
    ''' rebuilding, so txtBillAddr2 stays blank until a part or the area changes again.
    ''' </summary>
    Private Sub cmdAddr28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddr28.Click
        '--2014.03.27
        On Error GoTo L1
        '--不需要任何提示,直接執行
        Dim lsOver20 As String = "", lsTgt As String = ""
        Me.txtBillAddr2.Text = ""
        Me.txtADDR20.Text = ""
        Me.txtADDR21.Text = ""
        Me.txtADDR22.Text = ""
        Me.txtADDR23.Text = ""
        Me.txtADDR24.Text = ""
        Me.txtADDR25.Text = ""
        Me.txtADDR26.Text = ""
        Me.txtADDR27.Text = ""

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdAddr28_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Free text entry from the alphanumeric keypad; cancel or an empty entry keeps the current
    ''' name.
    ''' </summary>
    Private Sub cmdCustName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCustName.Click
        '2014.03.27
        On Error GoTo L1
        '--不需要任何提示,直接執行
        Dim lsOver20 As String = "", lsTgt As String = ""

        If frmANumKey.ShowInput(lsTgt) = False Then
        Else
            If lsTgt = "" Then GoTo L0
            Me.txtCustName.Text = lsTgt
        End If
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdCustName_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Picks a description from the TGRemark codes and appends it to the remark with a "." between
    ''' entries, e.g. "A" then "B" gives "A.B". With no TGRemark codes it only shows a note in
    ''' lblMsg.
    ''' </summary>
    Private Sub cmdRemark1_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles cmdRemark1.Click
        '--2014.03.17
        Dim rs As FitsRS
        Dim Code, Dscp As String
        Dim STR As String = ""
        Dim sOver20 As String = ""
        On Error GoTo L1

        vSQL = "select Code , Dscp from xxCode "
        vSQL = vSQL & " where codetype = 'TGRemark' "
        vSQL = vSQL & " order by code "
        rs = goFC.Execute(vSQL)
        If rs.EOF Then
            STR = _T("沒有設定打包單備註代碼:TGRemark")
            Me.lblMsg.Text = STR
            GoTo L0
        End If
        If Not frmCombo.PickRST(rs, Code, Dscp) = True Then Exit Sub
        sOver20 = Dscp

        If Me.txtRemark.Text <> "" Then
            Me.txtRemark.Text = Me.txtRemark.Text & "." & sOver20
        Else
            Me.txtRemark.Text = sOver20
        End If
        Me.txtRemark.Tag = "U"
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdRemark1_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Only sets txtSendTime; cmdOK_Click checks the same 5-character limit again, since the box
    ''' can also be typed into.
    ''' </summary>
    Private Sub cmdSendTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSendTime.Click
        Dim sMsg As String = ""
        Dim sTgt As String = ""

        sTgt = ""

        If frmNumKey.ShowInput(sTgt, _T("請輸入外送時間")) = False Then Exit Sub

        If Len(sTgt) > 5 Then
            sMsg = _T("資料太長(需小於6碼)")
            frmMsg.ShowMsg(sMsg)
            Exit Sub
        End If

        Me.txtSendTime.Text = sTgt
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdSendTime_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Reads the device again on demand, replacing the phone number and loading the matching
    ''' customer; on a failed read the form is left as it is.
    ''' </summary>
    Private Sub cmdExtention_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExtention.Click
        '2016.08.18
        On Error GoTo L1

        Dim lsTel As String


        If GetAD101(lsTel) Then
            Me.txtTel.Text = Trim(lsTel)
            GetCustData()
        End If

L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("cmdExtention_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Frees the device opened by Init; errors are ignored so closing the form never fails here.
    ''' </summary>
    Private Sub fmTelCust_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error Resume Next
        AD101_FreeDevice()
    End Sub

    ''' <summary>
    ''' A blank name leaves both options unchanged. Otherwise a trailing title matching either
    ''' option is removed before this one is added, so switching never stacks titles, e.g. a
    ''' three-character name ending in a two-character title keeps only its first character before
    ''' the new title goes on.
    ''' </summary>
    Private Sub optTitle0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTitle0.Click
        '2018.05.29
        On Error GoTo L1
        Dim pvCustName, lsTitle As String
        pvCustName = Trim(txtCustName.Text)

        If pvCustName = "" Then
            GoTo L0
        End If

        optTitle0.Checked = True
        optTitle1.Checked = False

        lsTitle = RightFS(pvCustName, 2)  '抓取姓名的後兩位字是否為 先生 或 小姐
        If lsTitle = optTitle0.Text Or lsTitle = optTitle1.Text Then  '判斷姓名字串後兩位是否為 先生 或 小姐
            pvCustName = Mid(pvCustName, 1, Len(pvCustName) - 2)
        End If

        txtCustName.Text = pvCustName & optTitle0.Text  '把姓名+先生填入客戶姓名欄位
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("optTitle0_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Mirror of optTitle0_Click with the roles swapped: the trailing title is stripped the same
    ''' way and this option's text is appended instead.
    ''' </summary>
    Private Sub optTitle1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTitle1.Click
        '2018.05.29
        On Error GoTo L1
        Dim pvCustName, lsTitle As String
        pvCustName = Trim(txtCustName.Text)

        If pvCustName = "" Then
            GoTo L0
        End If

        optTitle0.Checked = False
        optTitle1.Checked = True

        lsTitle = RightFS(pvCustName, 2)  '抓取姓名的後兩位字是否為 先生 或 小姐
        If lsTitle = optTitle0.Text Or lsTitle = optTitle1.Text Then  '判斷姓名字串後兩位是否為 先生 或 小姐
            pvCustName = Mid(pvCustName, 1, Len(pvCustName) - 2)
        End If

        txtCustName.Text = pvCustName & optTitle1.Text  '把姓名+小姐填入客戶姓名欄位
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc("optTitle1_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Same flow as cmdAddr20_Click but with the TGArea codes, filling txtAddr1 and storing any new
    ''' entry as a TGArea code.
    ''' </summary>
    Private Sub cmdAddr1_Click(sender As Object, e As EventArgs) Handles cmdAddr1.Click
        '地址-縣市鄉鎮 2020.11.09
        'xxCode Type = "TGArea"
        '2018.05.23
        On Error GoTo L1
        Dim frmX As frmCombo
        Dim rs As FitsRS
        Dim STR As String
        Dim sTGArea As String = ""
        Dim sSQL, sOver20 As String
        Dim sValue As String = ""

        sSQL = "select * from xxCode "
        sSQL = sSQL & " Where CodeType = 'TGArea' "
        sSQL = sSQL & " Order By Code "
        rs = goFC.Execute(sSQL)

        '--new form
        frmX = New frmCombo

        frmX.fgCode.Rows = 1
        STR = vbTab & _T("新增..")
        frmX.fgCode.AddItem(STR)

        Do While Not rs.EOF
            STR = rs("Code") & vbTab & rs("Dscp")
            frmX.fgCode.AddItem(STR)
            rs.MoveNext()
        Loop
        rs.Close()

        If Not frmX.PickList(sTGArea, sValue) = True Then GoTo L0

        If sValue = _T("新增..") Then
            If frmANumKey.ShowInput2(sValue, _T("請輸入路街名稱..."), "") = False Then
                GoTo L0
            End If
            sOver20 = sValue
            xxCodeAddNew("TGArea", frmX.fgCode.Rows, sOver20)
        Else
            sOver20 = sValue
        End If
        txtAddr1.Text = sOver20
        GetBillAddr2()
L0:
        On Error Resume Next
        frmX = Nothing
        Exit Sub
L1:
        ErrorProc("cmdAddr1_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Each Validated handler rebuilds the full address once focus leaves a typed-in part, so
    ''' keyboard edits stay in step with the keypad buttons.
    ''' </summary>
    Private Sub txtAddr1_Validated(sender As Object, e As EventArgs) Handles txtAddr1.Validated
        GetBillAddr2()
    End Sub

    Private Sub txtADDR20_Validated(sender As Object, e As EventArgs) Handles txtADDR20.Validated
        GetBillAddr2()
    End Sub

    Private Sub txtADDR21_Validated(sender As Object, e As EventArgs) Handles txtADDR21.Validated
        GetBillAddr2()
    End Sub

    Private Sub txtADDR22_Validated(sender As Object, e As EventArgs) Handles txtADDR22.Validated
        GetBillAddr2()
    End Sub

    Private Sub txtADDR23_Validated(sender As Object, e As EventArgs) Handles txtADDR23.Validated
        GetBillAddr2()
    End Sub

    Private Sub txtADDR24_Validated(sender As Object, e As EventArgs) Handles txtADDR24.Validated
        GetBillAddr2()
    End Sub

    Private Sub txtADDR25_Validated(sender As Object, e As EventArgs) Handles txtADDR25.Validated
        GetBillAddr2()
    End Sub

    Private Sub txtADDR26_Validated(sender As Object, e As EventArgs) Handles txtADDR26.Validated
        GetBillAddr2()
    End Sub

    Private Sub txtADDR27_Validated(sender As Object, e As EventArgs) Handles txtADDR27.Validated
        GetBillAddr2()
    End Sub


End Class
