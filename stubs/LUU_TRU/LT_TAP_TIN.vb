' Bản thay thế thư viện lưu trữ LUU_TRU của tác giả (thư viện gốc không có ở đây).
' Chỉ có các hàm về tập tin mà MOL10 gọi, mỗi hàm làm thật việc của nó.
Public Class LT_TAP_TIN

    Public Shared Function Ton_tai(ByVal Duong_dan As String) As Boolean
        Return File.Exists(Duong_dan)
    End Function

    ''' <summary>
    ''' Văn bản UTF-8 của tập tin; chuỗi rỗng khi không có hoặc không đọc được.
    ''' MOL10 luôn truyền False cho Tuy_chon, bản thay thế này không dùng đến.
    ''' </summary>
    Public Shared Function Doc_van_ban(ByVal Duong_dan As String, ByVal Tuy_chon As Boolean) As String
        Dim Kq As String = ""
        Try
            Kq = File.ReadAllText(Duong_dan, System.Text.Encoding.UTF8)
        Catch ex As Exception
            Kq = ""
        End Try
        Return Kq
    End Function

    ''' <summary>
    ''' Ghi văn bản UTF-8; True khi đã ghi. Tuy_chon như ở Doc_van_ban.
    ''' </summary>
    Public Shared Function Ghi_van_ban(ByVal Duong_dan As String, ByVal Chuoi As String, ByVal Tuy_chon As Boolean) As Boolean
        Dim Kq As Boolean = True
        Try
            File.WriteAllText(Duong_dan, Chuoi, New System.Text.UTF8Encoding(False))
        Catch ex As Exception
            Kq = False
        End Try
        Return Kq
    End Function

    Public Shared Function Thu_muc(ByVal Duong_dan As String) As String
        Return Path.GetDirectoryName(Duong_dan)
    End Function

    Public Shared Function Sao_chep(ByVal Nguon As String, ByVal Dich As String, ByVal Ghi_de As Boolean) As Boolean
        Dim Kq As Boolean = True
        Try
            File.Copy(Nguon, Dich, Ghi_de)
        Catch ex As Exception
            Kq = False
        End Try
        Return Kq
    End Function

    ''' <summary>
    ''' Hộp thoại mở tập tin bắt đầu ở Thu_muc, lọc theo phần mở rộng khi có (".html" hay "wmv").
    ''' Trả đường dẫn đã chọn, chuỗi rỗng khi bỏ qua.
    ''' </summary>
    Public Shared Function Chon_tap_tin_doc(ByVal Thu_muc As String, ByVal Phan_mo_rong As String) As String
        Dim Hop_thoai As New OpenFileDialog
        Hop_thoai.InitialDirectory = Thu_muc
        Phan_mo_rong = Phan_mo_rong.Trim.TrimStart("."c)
        If Phan_mo_rong <> "" Then
            Hop_thoai.Filter = "Tập tin (*." & Phan_mo_rong & ")|*." & Phan_mo_rong
        End If
        Return Ket_qua_hop_thoai(Hop_thoai)
    End Function

    Public Shared Function Chon_tap_tin_ghi(ByVal Thu_muc As String) As String
        Dim Hop_thoai As New SaveFileDialog
        Hop_thoai.InitialDirectory = Thu_muc
        Return Ket_qua_hop_thoai(Hop_thoai)
    End Function

    Private Shared Function Ket_qua_hop_thoai(ByVal Hop_thoai As FileDialog) As String
        Dim Kq As String = ""
        If Hop_thoai.ShowDialog() = DialogResult.OK Then Kq = Hop_thoai.FileName
        Return Kq
    End Function
End Class
