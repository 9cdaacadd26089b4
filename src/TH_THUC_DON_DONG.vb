Imports System.Reflection
Public Class TH_THUC_DON_DONG
    '-- Hàm khởi tạo
    Public Shared Function Khoi_tao(ByVal Chuoi As String, ByVal Doi_tuong As Object) As System.Windows.Forms.ContextMenuStrip
        Dim Trinh_don As New System.Windows.Forms.ContextMenuStrip
        ' This uses the same "label,action//label,action" format as TH_THUC_DON, and empty pieces
        ' are skipped.
        Dim Danh_sach As String() = Chuoi.Split(New String() {"//"}, StringSplitOptions.None)
        For Each Chuoi_con As String In Danh_sach
            If Chuoi_con <> "" Then
                Trinh_don.Items.Add(Tao_chuc_nang_dong(Chuoi_con))
            End If
        Next

        '-- Gắn tag vào thực đơn để sử dụng sau này
        Trinh_don.Tag = Doi_tuong
        Return Trinh_don
    End Function

    Protected Shared Function Tao_chuc_nang_dong(ByVal Chuoi As String) As System.Windows.Forms.ToolStripMenuItem
        Dim Muc_chuc_nang As New System.Windows.Forms.ToolStripMenuItem
        ' Every entry needs a comma, or Substring throws. The action follows the last comma, so a
        ' label may hold commas, such as a path.
        Dim Vi_tri As Integer = Chuoi.LastIndexOf(","c)
        Muc_chuc_nang.Text = Chuoi.Substring(0, Vi_tri)
        Muc_chuc_nang.Tag = Chuoi.Substring(Vi_tri + 1)

        '-- Đăng ký xử lý sự kiện
        AddHandler Muc_chuc_nang.Click, AddressOf Xl_Bien_co
        Return Muc_chuc_nang
    End Function

    Protected Shared Sub Xl_Bien_co(ByVal Dt As Object, ByVal Bc As System.EventArgs)
        If TypeOf (Dt) Is System.Windows.Forms.ToolStripMenuItem Then
            Dim Muc_Chuc_Nang As System.Windows.Forms.ToolStripMenuItem = CType(Dt, System.Windows.Forms.ToolStripMenuItem)
            Dim Doi_tuong As Object
            Dim Ten_ham As String = CStr(Muc_Chuc_Nang.Tag)
            ' Owner must be the ContextMenuStrip built by Khoi_tao. This cast runs outside the
            ' Try, so any other owner throws instead of showing the message.
            Dim Thuc_Don_Goc As System.Windows.Forms.ContextMenuStrip = CType(Muc_Chuc_Nang.Owner, System.Windows.Forms.ContextMenuStrip)
            Doi_tuong = Thuc_Don_Goc.Tag
            Thuc_hien_ham(Doi_tuong, Ten_ham)
        End If
    End Sub

    Protected Shared Sub Thuc_hien_ham(ByVal Doi_tuong As Object, ByVal Ten_ham As String)
        Try
            ' An exception raised inside the invoked method reaches the Catch wrapped in
            ' TargetInvocationException, so ex.Message is the wrapper's text, not the inner
            ' message.
            Dim Phuong_thuc As MethodInfo = Doi_tuong.GetType.GetMethod(Ten_ham)
            Phuong_thuc.Invoke(Doi_tuong, Nothing)
        Catch ex As Exception
            MsgBox("Lỗi  thực đơn động " & ex.Message)
        End Try
    End Sub
End Class
