''' <summary>
''' A ListView that tracks the clicked cell and lets handlers veto selection changes. A mouse press,
''' seen in WndProc or MouseDown, is hit-tested to fill a pending row and column. Click or DDClick
''' then compares that pair with the last accepted pair and raises SelectionChange when they differ.
''' If a handler cancels, the earlier row is reselected; otherwise the pending pair becomes the
''' accepted one. WndProc also stops header column resizing and raises HScroll after horizontal
''' scrolling.
''' </summary>
Friend Class scListView
    Inherits System.Windows.Forms.ListView

    Event SelectionChange(ByVal sender As Object, ByVal e As SelectionChangeEventArgs)

    ''' <summary>
    ''' The accepted column is -1 when there is none, and the pending column starts at -2 so the two
    ''' differ until a click sets it.
    ''' </summary>
    Private m_LastColIdx As Object = -1
    Private m_ColIdx As Integer = -2

    Private m_LastRowIdx As Object = -1
    Private m_RowIdx As Integer = -2

    Event HScroll(ByVal sender As Object, ByVal e As System.EventArgs)

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Const LBUTTONDOWN As Integer = 513
        Const RBUTTONDOWN As Integer = 516

        Dim ht As LVHITTESTINFO
        Dim lParamPoint As lParamPoint

        Dim res As System.IntPtr

        Select Case m.Msg
            Case LBUTTONDOWN, RBUTTONDOWN
                Dim lpAddress As System.IntPtr
                ' Address of the lParamPoint
                lpAddress = m.LParam
                ' Get the x and y values by populating the lParamPoint with address and reading
                lParamPoint.point = lpAddress.ToInt32
                ' Copy the x and y into the support structure
                ht.pt.x = lParamPoint.x
                ht.pt.y = lParamPoint.y
                ' The hit test fills iItem and iSubItem for the client point; these become the
                ' pending pair.
                res = SendMessage(m.HWnd, LVM_SUBITEMHITTEST, 0, ht)
                m_ColIdx = ht.iSubItem
                m_RowIdx = ht.iItem

                ' The base handler runs after the hit test, so Click fires with the new indexes
                ' already stored.
                MyBase.WndProc(m)

            Case WM_NOTIFY

                Dim nm As NMHDR
                Dim colHeader As IntPtr
                Dim nmcd As NMCUSTOMDRAW

                'Retrieve the info from the new column
                nm = m.GetLParam(nm.GetType)

                'Retrieve the header handle
                colHeader = SendMessage(Me.Handle, LVM_GETHEADER, 0, 0)

                ' Only notifications from this list view's own header are handled here; the base
                ' class gets all others.
                If nm.hWndFrom = colHeader.ToInt32 Then
                    Select Case nm.code
                        Case HDN_BEGINTRACK
                            ' Returning 1 stops the user from dragging a column divider.
                            m.Result = New System.IntPtr(1)
                        Case NM_CUSTOMDRAW
                            nmcd = m.GetLParam(nmcd.GetType)
                            Select Case nmcd.dwDrawStage
                                Case CDDS_PREPAINT
                                    m.Result = New System.IntPtr(CDRF_NOTIFYITEMDRAW)

                                ' Item and subitem prepaint stages skip the base class and leave
                                ' m.Result unchanged.
                                Case CDDS_ITEMPREPAINT

                                Case CDDS_ITEMPREPAINT Or CDDS_SUBITEM

                                Case Else
                                    MyBase.WndProc(m)
                            End Select
                        Case Else
                            MyBase.WndProc(m)
                    End Select
                Else
                    MyBase.WndProc(m)
                End If

            Case WM_HSCROLL
                MyBase.WndProc(m)
                RaiseEvent HScroll(Me, New System.EventArgs)
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    ''' <summary>
    ''' Under Mono a press on the rows reaches the list view's inner item window, not WndProc, and
    ''' comes here as MouseDown; the row and column are recorded from it in the same way.
    ''' </summary>
    Private Sub scListView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim ht As LVHITTESTINFO
        ht.pt.x = e.X
        ht.pt.y = e.Y
        SendMessage(Me.Handle, LVM_SUBITEMHITTEST, 0, ht)
        m_ColIdx = ht.iSubItem
        m_RowIdx = ht.iItem
    End Sub

    ''' <summary>
    ''' Accepted values go back to -1 and pending values to -2, so the next click on a cell counts
    ''' as a change.
    ''' </summary>
    Friend Sub Reset()
        Me.m_LastRowIdx = -1
        Me.m_RowIdx = -2
        Me.m_LastColIdx = -1
        Me.m_ColIdx = -2
    End Sub
    Friend Sub Reset(ByVal i_RowIdx As Integer)
        Me.m_LastRowIdx = i_RowIdx
        Me.m_RowIdx = i_RowIdx
    End Sub
    Friend Sub Reset(ByVal i_RowIdx As Integer, ByVal i_ColIdx As Integer)
        Me.m_LastRowIdx = i_RowIdx
        Me.m_RowIdx = i_RowIdx
        Me.m_LastColIdx = i_ColIdx
        Me.m_ColIdx = i_ColIdx
    End Sub
    ''' <summary>
    ''' Selects and focuses the given row, then runs the click check. i_Row must be a valid item
    ''' index. Returns False if a handler cancelled.
    ''' </summary>
    Friend Function DDClick(ByVal i_Row As Integer, ByVal i_Col As Integer) As Boolean
        Me.m_RowIdx = i_Row
        Me.m_ColIdx = i_Col
        Me.Items(i_Row).Selected = True

        Focus()
        Return p_CheckClick()
    End Function

    ''' <summary>
    ''' A value below -1 leaves that axis alone, and -2 is the default. For example, f_SetCell(, 3)
    ''' moves only the column, setting both its accepted and pending values.
    ''' </summary>
    Friend Sub f_SetCell(Optional ByVal i_Row As Integer = -2, Optional ByVal i_Col As Integer = -2)

        If i_Row >= -1 Then
            Me.m_LastRowIdx = i_Row
            Me.m_RowIdx = i_Row
        End If
        If i_Col >= -1 Then
            Me.m_LastColIdx = i_Col
            Me.m_ColIdx = i_Col
        End If


    End Sub

    Private Function p_CheckClick() As Boolean
        Dim b_Allow As Boolean = True


        If m_ColIdx <> m_LastColIdx Or m_RowIdx <> m_LastRowIdx Then

        Dim Args As SelectionChangeEventArgs

        Args = New SelectionChangeEventArgs(Me.m_RowIdx, Me.m_ColIdx, CInt(Me.m_LastRowIdx), CInt(Me.m_LastColIdx))

        RaiseEvent SelectionChange(Me, Args)

        ' The accepted pair stays unchanged on cancel, so the pending values still differ at the
        ' next check.
        If Args.Cancel Then
            b_Allow = False
                If Me.m_LastRowIdx >= 0 Then
                    Me.Items(CInt(Me.m_LastRowIdx)).Selected = True
                Else
                    If Me.SelectedItems.Count > 0 Then
                        Me.SelectedItems(0).Selected = False
                    End If
                End If
        Else
            Me.m_LastColIdx = Me.m_ColIdx
            Me.m_LastRowIdx = Me.m_RowIdx
        End If
        End If
        Return b_Allow
    End Function

    ''' <summary>
    ''' The result is ignored here because the cancel path already restores the selection.
    ''' </summary>
    Private Sub scListView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
        p_CheckClick()
    End Sub

End Class
