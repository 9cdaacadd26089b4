' Builds a Windows Forms menu from a spec string, and on click calls a public parameterless method
' by name on the object held in the root item's Tag. Entries are split by "//", each as
' "label,method".
Imports System.Reflection
Public Class TH_THUC_DON
    '-- Hàm khởi tạo
    Public Shared Function Khoi_tao_thuc_don(ByVal Ten As String, ByVal Chuoi As String, ByVal Doi_tuong As Object) As System.Windows.Forms.MenuItem
        Dim Muc_chuc_nang_goc As New System.Windows.Forms.MenuItem(Ten)
        ' For "Mo,Mo_tep//Dong,Dong_tep" this gives two entries; empty pieces, such as after a
        ' trailing "//", are skipped.
        Dim Danh_sach As String() = Chuoi.Split(New String() {"//"}, StringSplitOptions.None)
        For Each Chuoi_con As String In Danh_sach
            If Chuoi_con <> "" Then
                Muc_chuc_nang_goc.MenuItems.Add(Tao_chuc_nang(Chuoi_con))
            End If
        Next

        '-- Gắn tag vào thực đơn để sử dụng sau này
        Muc_chuc_nang_goc.Tag = Doi_tuong
        Return Muc_chuc_nang_goc
    End Function

    Protected Shared Function Tao_chuc_nang(ByVal Chuoi As String) As System.Windows.Forms.MenuItem
        Dim Muc_chuc_nang As New System.Windows.Forms.MenuItem()
        ' Each entry needs a comma, or Mang_con(1) throws; text after a second comma is ignored.
        Dim Mang_con() As String = Chuoi.Split(New Char() {","c})
        Muc_chuc_nang.Text = Mang_con(0)
        Muc_chuc_nang.Tag = Mang_con(1)

        '-- Đăng ký xử lý sự kiện
        AddHandler Muc_chuc_nang.Click, AddressOf Xl_Bien_co
        Return Muc_chuc_nang
    End Function

    Protected Shared Sub Xl_Bien_co(ByVal Dt As Object, ByVal Bc As System.EventArgs)
        If TypeOf (Dt) Is System.Windows.Forms.MenuItem Then
            Dim Muc_Chuc_Nang As System.Windows.Forms.MenuItem = CType(Dt, System.Windows.Forms.MenuItem)
            Dim Doi_tuong As Object
            Dim Ten_ham As String = CStr(Muc_Chuc_Nang.Tag)
            ' The clicked item's Parent is the root item built in Khoi_tao_thuc_don, whose Tag
            ' holds the target object.
            Dim Thuc_Don_Goc As System.Windows.Forms.MenuItem = CType(Muc_Chuc_Nang.Parent, System.Windows.Forms.MenuItem)
            Doi_tuong = Thuc_Don_Goc.Tag
            Thuc_hien_ham(Doi_tuong, Ten_ham)
        End If
    End Sub

    Protected Shared Sub Thuc_hien_ham(ByVal Doi_tuong As Object, ByVal Ten_ham As String)
        Try
            ' A name with no matching public method gives Nothing, so Invoke throws and the error
            ' shows in the message box.
            Dim Phuong_thuc As MethodInfo = Doi_tuong.GetType.GetMethod(Ten_ham)
            Phuong_thuc.Invoke(Doi_tuong, Nothing)
        Catch ex As Exception
            MsgBox("Lỗi  thực đơn  chức năng " & ex.Message)
        End Try
    End Sub
End Class
