' Bản thay thế thư viện lưu trữ LUU_TRU của tác giả (thư viện gốc không có ở đây).
' Chỉ có các hàm về thư mục mà MOL10 gọi, mỗi hàm làm thật việc của nó.
Public Class LT_THU_MUC

    Public Shared Function Ton_tai(ByVal Duong_dan As String) As Boolean
        Return Directory.Exists(Duong_dan)
    End Function

    ''' <summary>
    ''' Tạo thư mục cùng các thư mục cha; True khi lần gọi này đã tạo ra nó.
    ''' </summary>
    Public Shared Function Tao_thu_muc(ByVal Duong_dan As String) As Boolean
        Dim Kq As Boolean = False
        Try
            If Not Directory.Exists(Duong_dan) Then
                Directory.CreateDirectory(Duong_dan)
                Kq = True
            End If
        Catch ex As Exception
            Kq = False
        End Try
        Return Kq
    End Function

    ''' <summary>
    ''' DirectoryInfo của các thư mục con; Moi_cap True lấy mọi cấp bên dưới, False chỉ cấp đầu.
    ''' </summary>
    Public Shared Function Danh_sach_thu_muc_con(ByVal Duong_dan As String, ByVal Moi_cap As Boolean) As ArrayList
        Return New ArrayList(New DirectoryInfo(Duong_dan).GetDirectories("*", Pham_vi(Moi_cap)))
    End Function

    ''' <summary>
    ''' Đường dẫn đầy đủ của các tập tin; Moi_cap như ở Danh_sach_thu_muc_con.
    ''' </summary>
    Public Shared Function Danh_sach_tap_tin(ByVal Duong_dan As String, ByVal Moi_cap As Boolean) As ArrayList
        Return New ArrayList(Directory.GetFiles(Duong_dan, "*", Pham_vi(Moi_cap)))
    End Function

    Private Shared Function Pham_vi(ByVal Moi_cap As Boolean) As SearchOption
        If Moi_cap Then Return SearchOption.AllDirectories
        Return SearchOption.TopDirectoryOnly
    End Function
End Class
