Option Explicit On
''' <summary>
''' Automatic set lines. When a set head (ItemType S1/SN/SD) or an auto-combination key (MM) is
''' ordered, its parts are added to the order grid without asking.
''' Set parts are MENUITEM rows of the same menu type with ItemNo &gt;= 900 (never shown as menu
''' buttons, which show ItemNo &lt; 900) whose Remark is the head's item name, in ItemNo order.
''' Under S1/SN/SD the parts are fixed spec lines of the set: ItemType S2 (SX parts stay SX) at
''' price 0. For MM the key itself is not ordered; its parts are added as ordinary lines at Price1.
''' A part with a CtrlFlag, other than a later-choice placeholder (稍後...), is one of the choices
''' fmPickS2 offers for that placeholder, so it is not added.
''' </summary>
Public Class fmSetAuto
    Inherits System.Windows.Forms.Form

    Public Sub ShowForm(ByVal psTypeNo As String, ByVal psItemName As String, ByVal psItemType As String, ByVal pfgTmp As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
        On Error GoTo L1
        Dim loRd As FitsRS
        Dim lsType As String, ldPrice As Decimal, lsLine As String

        loRd = bmADODB.ParamQuery(Nothing, "Select ItemName, ItemType, KPType, ItemCode, CtrlFlag, Price1, Price2, Price3 From MENUITEM Where TypeNo = ? And ItemNo >= 900 And Remark = ? Order By ItemNo",
                                  CInt(Val(psTypeNo)), psItemName)
        Do While Not loRd.EOF
            If loRd("CtrlFlag") & "" <> "" And Not (loRd("ItemName") & "").StartsWith(bmBase._T("稍後", "")) Then loRd.MoveNext() : Continue Do
            If psItemType = "MM" Then
                lsType = loRd("ItemType") & ""
                ldPrice = bmBase.ValFS(loRd("Price1") & "")
            Else
                lsType = IIf(loRd("ItemType") & "" = "SX", "SX", "S2")
                ldPrice = 0
            End If
            ' Same column order as the order screen's AddFgTmp: No, name, price caption, qty, amount,
            ' price, price type, item type, type no, KPType, note, DelMark, remark, AvailQty, item
            ' code, CtrlFlag, Price1-3, Price1-3 captions, ServType, RNo.
            lsLine = CStr(pfgTmp.Rows - bmBase.ValFS(pfgTmp.Tag))
            lsLine = lsLine & vbTab & loRd("ItemName") & vbTab & "" & vbTab & "1" & vbTab & ldPrice & vbTab & ldPrice
            lsLine = lsLine & vbTab & "1" & vbTab & lsType & vbTab & psTypeNo & vbTab & loRd("KPType") & ""
            lsLine = lsLine & vbTab & "" & vbTab & "" & vbTab & psItemName & vbTab & "0" & vbTab & loRd("ItemCode") & ""
            lsLine = lsLine & vbTab & loRd("CtrlFlag") & "" & vbTab & loRd("Price1") & "" & vbTab & loRd("Price2") & "" & vbTab & loRd("Price3") & ""
            lsLine = lsLine & vbTab & "" & vbTab & "" & vbTab & "" & vbTab & "" & vbTab & "0"
            pfgTmp.AddItem(lsLine)
            loRd.MoveNext()
        Loop
        If pfgTmp.Rows > 1 Then pfgTmp.Row = pfgTmp.Rows - 1
L0:
        Exit Sub
L1:     ErrorProc("fmSetAuto_ShowForm")
        Resume L0
    End Sub

End Class
