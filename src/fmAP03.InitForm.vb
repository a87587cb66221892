' Sets up the fmAP03 checkout form when it opens. It reads parameters through goFC and the
' registry through GetSetting, then sizes and labels the fgTmp item grid. It then shows or hides
' payment, discount, table and IC-card buttons according to PayType codes and customer or service
' flags. Payment buttons 2 to 8 are wrapped in Payment objects in mPayList. Any runtime error
' jumps to errHandler, which reports through ErrorProc and leaves by exitHandler.
Imports ADODB
Imports C1.Win
Imports C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
Imports AP


Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

#Region "pos_table []"

    'ARTICLE 的 SERVTYPE, 如果沒有設定的話, 則是讀入先前的價別

#End Region


    Private Sub initForm()
    Dim aryTmp() As String
    Dim vCnt As Integer
    Dim vLabel As String
    Dim vFontName As String
    Dim vFontSize As Decimal
    Dim RS As FitsRS
    Dim vTmp As String


    ' From here on, a failure in any step skips every step after it and goes straight to
    ' ErrorProc.
    On Error GoTo errHandler
    CheckIDE()

    Me.Cursor = Windows.Forms.Cursors.WaitCursor
    ' The sizer stays off while controls are moved, hidden and relabelled, and is turned back on
    ' once the payment buttons are settled.
    C1SizerLight1.Enabled = False

        CheckIDE()
        Dim ToolTip As New System.Windows.Forms.ToolTip()
        '印出軟體版次
        ToolTip.SetToolTip(lblProgID, App.UpdateDate)
        Me.Text = ""
    ControlBox = False
    Me.Top = 0
    lblUserID.Text = gUserID

    pnlMenu.Top = 3
    pnlMenu.Left = 3
    pnlCheck.Top = 3
    pnlCheck.Left = 3

    initCaption(Me, gbUseCaptionFile)

    initParamReg()

    vFontName = ""
    ' vFontName holds the BackStyle parameter here. A value of "FITS" turns on rectangular buttons
    ' and later switches the grid font as well.
    goFC.GetParamValue("BackStyle", vFontName)
    If vFontName = "FITS" Then
      gbButtonRectangle = True
    End If

    If mvDefTblNo <> "" Then
      initDefTblNo()
    End If

    initMenuDisp()

        Timer1.Interval = 1000
        Timer1.Enabled = True

    '指定寬度
    Dim VP0ColWidth As Integer = FGTMP_PromoFlag
    ' Column 0 starts from the FGTMP_PromoFlag value. The other widths are fixed defaults that
    ' AP03TmpFmt can replace.
    Dim VP1ColWidth As Integer = 180
    Dim vP2ColWidth As Integer = 45
    Dim vP3ColWidth As Integer = 40
    Dim vP4ColWidth As Integer = 60
    Dim VP5ColWidth As Integer = 60

    If Not goFC.GetParamValue("AP03TmpFmt", msAP03TmpFmt) Then
      msAP03TmpFmt = ""
    End If

    ' At least five slash-separated fields are needed, or every default width is kept; a sixth
    ' field is optional. For example, "0/200/50/40/70" gives columns 1 to 4 widths of 200, 50, 40
    ' and 70. Column 0 keeps its default because 0 is not greater than zero, and column 10 keeps
    ' 60.
    aryTmp = Split(msAP03TmpFmt, "/")
    If UBound(aryTmp) >= 4 Then
      '0: 0 表示暫存欄位 Tmp A1 ~ Tmp A5
      '    P.S. 暫存欄位放在第一欄, Grid 是 Hidden 的
      '1: 品名欄位的 ColWidth
      '2: 售價欄位的 ColWidth
      '3: 數量欄位的 ColWidth
      '4: 金額欄位的 ColWidth
      '5: VP5ColWidth: 品項的備註欄
      If ValFS(aryTmp(0)) > 0 Then VP0ColWidth = CInt(ValFS(aryTmp(0)))
      If ValFS(aryTmp(1)) > 0 Then VP1ColWidth = CInt(ValFS(aryTmp(1)))
      If ValFS(aryTmp(2)) > 0 Then vP2ColWidth = CInt(ValFS(aryTmp(2)))
      If ValFS(aryTmp(3)) > 0 Then vP3ColWidth = CInt(ValFS(aryTmp(3)))
      If ValFS(aryTmp(4)) > 0 Then vP4ColWidth = CInt(ValFS(aryTmp(4)))
      If UBound(aryTmp) >= 5 Then
        If ValFS(aryTmp(5)) > 0 Then VP5ColWidth = CInt(ValFS(aryTmp(5)))
      End If

    End If


    ' A missing or empty FgTmpFontSize falls back to "13".
    If Not goFC.GetParamValue("FgTmpFontSize", vLabel) Then vLabel = "13"
    If vLabel = "" Then vLabel = "13"

    vFontSize = ValFS(vLabel)
    ' Sizes outside 7 to 24 are reset to 13; for example, "30" becomes 13.
    If vFontSize < 7 Or vFontSize > 24 Then vFontSize = 13

    With fgTmp
      ' The grid has 25 columns and only the header row. Columns 0 to 4 and 10 are left visible,
      ' and all the others are hidden below.
      .Cols = 25
      .Rows = 1
      .FontSize = vFontSize
      ' When LLID is "GB", the grid keeps its current font name.
      If LLID = "GB" Then
      Else
        .FontName = "新細明體"
      End If

      If vFontName = "FITS" Then
        .FontName = "微軟正黑體"
      End If
      .FixedAlignment(3) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignCenterCenter
      .ColAlignment(3) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignCenterCenter

      .Item(0, 1) = _T("品名")
      .Item(0, 2) = _T("價別")
      .Item(0, 3) = _T("數")
      .Item(0, 4) = _T("金額")
      .Item(0, 10) = _T("口味")

      .ColHidden(8) = True
      .ColHidden(5) = True
      .ColHidden(6) = True
      .ColHidden(7) = True
      .ColHidden(9) = True
      .ColHidden(11) = True
      .ColHidden(12) = True
      .ColHidden(13) = True
      .ColHidden(14) = True
      .ColHidden(15) = True
      .ColHidden(16) = True
      .ColHidden(17) = True
      .ColHidden(18) = True
      .ColHidden(19) = True
      .ColHidden(20) = True
      .ColHidden(21) = True
      .ColHidden(22) = True
      .ColHidden(23) = True
      .ColHidden(24) = True

      .ColWidth(0) = VP0ColWidth
      .ColWidth(1) = VP1ColWidth
      .ColWidth(2) = vP2ColWidth
      .ColWidth(3) = vP3ColWidth
      .ColWidth(4) = vP4ColWidth
      .ColWidth(10) = VP5ColWidth

      .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
    End With

    Select Case gvCustApp
      ' For TALBEMEX, hidden column 5 is shown as a unit-price column, 5 narrower than the amount
      ' column; with the default 60 it becomes 55.
      Case "TALBEMEX"
        fgTmp.FontSize = 16
        fgTmp.RowHeightMin = 40
        fgTmp(0, 5) = _T("單價")
        fgTmp.ColWidth(5) = vP4ColWidth - 5
        fgTmp.ColHidden(5) = False

        lblCheckAmt.Font = New Font("Tahoma", 22, FontStyle.Bold)


    End Select

    lblDate.Text = gOPDate

    ' getMainPayType2 fills the captions of the first four payment buttons. An empty caption hides
    ' both the button and its label, and cash types are tagged "CASH".
    getMainPayType2(cmdPayAmt1.Text, cmdPayAmt2.Text, cmdPayAmt3.Text, cmdPayAmt4.Text)
    If cmdPayAmt1.Text = "" Then
      cmdPayAmt1.Visible = False
      lblPayAmt1.Visible = False
    Else
      If IsCashPayType("1") Then
        cmdPayAmt1.Tag = "CASH"
      End If
    End If

    If cmdPayAmt2.Text = "" Then
      cmdPayAmt2.Visible = False
      lblPayAmt2.Visible = False
    Else
      If IsCashPayType("2") Then
        cmdPayAmt2.Tag = "CASH"
      End If
    End If

    If cmdPayAmt3.Text = "" Then
      cmdPayAmt3.Visible = False
      lblPayAmt3.Visible = False
    Else
      If IsCashPayType("3") Then
        cmdPayAmt3.Tag = "CASH"
      End If
    End If

    If cmdPayAmt4.Text = "" Then
      cmdPayAmt4.Visible = False
      lblPayAmt4.Visible = False
    Else
      If IsCashPayType("4") Then
        cmdPayAmt4.Tag = "CASH"
      End If
    End If

    ' With the pay extension on, a single extension button replaces buttons 5 to 8. Otherwise
    ' PayType codes 5 to 8 are looked up one by one, skipping rows whose remark is 'X'.
    If msUsePayExt = "Y" Then
      lblPayExt.Visible = True
      cmdPayExt.Visible = True
    Else
      For vCnt = 5 To 8
        vLabel = ""
        vSQL = "select Dscp from xxcode"
        vSQL = vSQL & " where codetype = 'PayType'"
        vSQL = vSQL & " and code = " & QuotStr(vCnt)
        vSQL = vSQL & " and remark <> 'X' "
        RS = goFC.ExecuteSet(vSQL)
        If Not RS.EOF Then
          vLabel = RS!Dscp & ""
        Else
          vLabel = ""
        End If

        ' Only a code with a description gets its caption and is made visible. A code with no row
        ' leaves its button as it was.
        If vLabel <> "" Then
          Select Case vCnt
            Case 5
              cmdPayAmt5.Text = vLabel
              cmdPayAmt5.Visible = True
              lblPayAmt5.Visible = True
              If IsCashPayType("5") Then
                cmdPayAmt5.Tag = "CASH"
              End If
            Case 6
              cmdPayAmt6.Text = vLabel
              cmdPayAmt6.Visible = True
              lblPayAmt6.Visible = True
              If IsCashPayType("6") Then
                cmdPayAmt6.Tag = "CASH"
              End If
            Case 7
              cmdPayAmt7.Text = vLabel
              cmdPayAmt7.Visible = True
              lblPayAmt7.Visible = True
              If IsCashPayType("7") Then
                cmdPayAmt7.Tag = "CASH"
              End If
            Case 8
              cmdPayAmt8.Text = vLabel
              cmdPayAmt8.Visible = True
              lblPayAmt8.Visible = True
              If IsCashPayType("8") Then
                cmdPayAmt8.Tag = "CASH"
              End If
          End Select
        End If
      Next
    End If

        ' Buttons 2 to 8 are all added to mPayList, whether or not they were made visible above.
        mPayList.Add(New Payment(cmdPayAmt2, lblPayAmt2))
        mPayList.Add(New Payment(cmdPayAmt3, lblPayAmt3))
        mPayList.Add(New Payment(cmdPayAmt4, lblPayAmt4))
        mPayList.Add(New Payment(cmdPayAmt5, lblPayAmt5))
        mPayList.Add(New Payment(cmdPayAmt6, lblPayAmt6))
        mPayList.Add(New Payment(cmdPayAmt7, lblPayAmt7))
        mPayList.Add(New Payment(cmdPayAmt8, lblPayAmt8))

    C1SizerLight1.Enabled = True

    WindowState = FormWindowState.Maximized
    KeyPreview = True

    ' Promotions are loaded only when promotion calculation is on.
    If msCalcPromo = "Y" Then
      fmPromo.GetPromo()
    End If

    '增加暫時的不計優惠
    If gvCustApp = "BRAVANIX" Then
      ChkNoPromo.Visible = True
    Else
      ChkNoPromo.Visible = False
    End If

    If gvCustApp = "RENTATO" Then
      cmdDiscount.Visible = False
      lblDiscount.Visible = False
    End If

    Call SetBackStyle()

    ' The check ID comes from the last two characters of gPOSID. A leading "0" is replaced by "P";
    ' for example, "POS01" gives "01" and then "P1", while "POS12" stays "12".
    msCHECKID = RightFS(gPOSID, 2)
    If Mid(msCHECKID, 1, 1) = "0" Then
      msCHECKID = "P" & RightFS(gPOSID, 1)
    End If

    If gvProdAPP = "Y" Then
      cmdFree.Text = _T("公關") & vbCrLf & _T("試吃")
    Else
      cmdFree.Text = _T("招待")
      cmdItemNote.Text = _T("口味") & vbCrLf & "備註"

    End If

    msEDC_TYPE = GetSetting("AP7", "IP", "EDC_Type", "")
    msEDC_TYPE = Trim(msEDC_TYPE)

    If msEDC_TYPE <> "" Then

    End If

    ' The PayType code is found by its translated description, and the first matching row is used.
    vSQL = "SELECT Code, Dscp FROM xxCODE"
    vSQL = vSQL & " WHERE CodeType = 'PayType'"
    vSQL = vSQL & "   And Dscp = " & QuotStr(_T("信用卡"))
    RS = goFC.Execute(vSQL)
    If Not RS.EOF Then
      msCCardPayType = RS!Code & ""
    End If

    vSQL = "SELECT Code, Dscp FROM xxCODE"
    vSQL = vSQL & " WHERE CodeType = 'PayType'"
    vSQL = vSQL & "   And Dscp = " & QuotStr(_T("銀聯卡"))
    RS = goFC.Execute(vSQL)
    If Not RS.EOF Then
      msCUP_PayType = RS!Code & ""
    End If

    vSQL = "SELECT Code, Dscp FROM xxCODE"
    vSQL = vSQL & " WHERE CodeType = 'PayType'"
    ' Both spellings of the LINE Pay description are accepted.
    vSQL = vSQL & "   And (Dscp = 'LINEPAY' or Dscp = 'LINE Pay')"
    RS = goFC.Execute(vSQL)
    If Not RS.EOF Then
      msLINEPAYCode = RS!Code & ""
    End If
    ' LINE Pay is disabled by clearing its code when the C:\CTK folder or CTK.exe is missing. Both
    ' messages can appear one after the other.
    If msLINEPAYCode <> "" Then
      If DirExists("C:\CTK") = False Then
            vTmp = "找不到C:\CTK資料夾!"
            vTmp = vTmp & vbCrLf & "無法進行LINEPAY抵扣"
            frmMsg.ShowMsg(vTmp)
        msLINEPAYCode = ""
      End If

      If FileExists("C:\CTK\CTK.exe") = False Then
            vTmp = "CTK介面程式C:\CTK\CTK.exe找不到!"
            vTmp = vTmp & vbCrLf & "無法進行LINEPAY抵扣"
            frmMsg.ShowMsg(vTmp)
            msLINEPAYCode = ""
      End If
    End If

    Dim msEasyPayCode As String = ""
    vSQL = "SELECT Code, Dscp FROM xxCODE"
    vSQL = vSQL & " WHERE CodeType = 'PayType'"
    vSQL = vSQL & "   And Dscp = " & QuotStr("街口支付")
    RS = goFC.Execute(vSQL)
    If Not RS.EOF Then
      msEasyPayCode = RS!Code & ""
    End If
    ' Same check as for LINE Pay: a missing CTK folder or CTK.exe clears the code after showing a
    ' message.
    If msEasyPayCode <> "" Then
      If DirExists("C:\CTK") = False Then
        vTmp = "找不到C:\CTK資料夾!"
        vTmp = vTmp & vbCrLf & "無法進行街口支付"
        frmMsg.ShowMsg(vTmp)
        msEasyPayCode = ""
      End If

      If FileExists("C:\CTK\CTK.exe") = False Then
        vTmp = "CTK介面程式C:\CTK\CTK.exe找不到!"
        vTmp = vTmp & vbCrLf & "無法進行街口支付"
        frmMsg.ShowMsg(vTmp)
        msEasyPayCode = ""
      End If
    End If

    initWeightScale()

    ' With a batch key, the database connection string is written to the BK3 registry key so the
    ' card reader can read it. Table service puts the IC deduction on cmdICDeduct, otherwise on
    ' cmdExtPay.
    If gsBatchKey <> "" Then
      '設定讀取IC卡讀取方式
      SaveSetting("BK3", "ICCard", "ADOCntStr", gCntStr)

      If gsTableService = "Y" Then
        cmdICDeduct.Text = _T("IC抵扣")
        cmdICDeduct.Visible = True
        cmdExtPay.Visible = False
      Else
        cmdExtPay.Text = _T("IC抵扣")
        cmdExtPay.Visible = True
      End If
    End If

    '20150730++改成可以設定多種規則
    If Not goFC.GetParamValue("ShowMPOStatus", mvShowMPOStatus) Then
      mvShowMPOStatus = ""
    Else
      ' The value is upper-cased, so "y" also shows the finish button. A missing parameter hides
      ' it.
      mvShowMPOStatus = UCase(mvShowMPOStatus)
    End If
    cmdPOFinish.Visible = (mvShowMPOStatus = "Y")
    '20150730--

    '控制KP_DELY_FLAG的顯示20171227
    Select Case gsKPDelay
      ' The kitchen-delay button appears only for "Y" or "TO".
      Case "Y", "TO"
        cmdKPDelay.Visible = True
      Case Else
        cmdKPDelay.Visible = False
    End Select

    '使用現場有Table才能使用
    If gsTableService = "Y" Then
      ' With table service, printing the check needs a BillPrinter registry entry. Join and split
      ' checks each need their own parameter set to "Y".
      If GetSetting("AP7", "KP", "BillPrinter", "") = "" Then
        cmdPrintCheck.Visible = False
      End If
      cmdTakeOut.Visible = True

      If goFC.Param("UseJoinCheck", "") = "Y" Then
        cmdJoinCheck.Visible = True
      End If

      If goFC.Param("UseSplitCheck", "") = "Y" Then
        cmdSplitCheck.Visible = True
      End If

    Else
      cmdPrintCheck.Visible = False

      ' Without table service, work data is cleared and the cash-check button is hidden when
      ' service charge is calculated or NoCashCheck is "Y".
      ClearWorkData()

      If msCalcService = "Y" Then
        cmdCashCheck.Visible = False
      Else
        If goFC.Param("NoCashCheck", "") = "Y" Then
          cmdCashCheck.Visible = False
        End If
      End If

      '只有現金結帳權限
      '如果目前值為 Admin 則不需要再設定, 因設定權限時 會關閉其他權限
      Call SetDefaultGrpRight()
      ' Default group rights are set first, then checked.
      Call ChkGrpRightCode()

      cmdTakeOut.Visible = False
      cmdJoinCheck.Visible = False
      cmdSplitCheck.Visible = False
    End If


    ' An Access database adds "[S]" to the program ID; any other database turns its background
    ' light yellow.
    If goFC.Dscp = DBType.Access Then
      lblProgID.Text = lblProgID.Text & "[S]"
    Else
      lblProgID.BackColor = Color.LightYellow
    End If

    WriteLog("initInvSetting...")
    initInvSetting()

        ' The payment item display is skipped when the NoBillCheck registry value is "Y".
        If GetSetting("AP7", "WS", "NoBillCheck", "") <> "Y" Then
            initPayItemDisp()
        End If
    fmTelCust_T2.Init()
    Me.Cursor = Windows.Forms.Cursors.Default

    initCDport()

    If gsTableService = "Y" Then

    Else
      ' Without table service and with no default table name, table selection opens last, after
      ' the rest of the form is ready.
      If mvDefTblName = "" Then
        SelectTable()
      End If

    End If


exitHandler:
    On Error Resume Next

    Exit Sub

errHandler:
    ' The error is reported under a name built from the POS ID, and Resume exitHandler then leaves
    ' the method.
    ErrorProc(gPOSID & "_initForm")
    Resume exitHandler
    Resume Next
  End Sub
End Class
