''' <summary>
''' Ví dụ dùng MOL10 như một chương trình gọi: đăng ký các lớp, đọc MBook (tập tin .MBook hoặc
''' thư mục phân cấp) hay tạo gốc mới, rồi thể hiện cây đối tượng, nội dung và dữ liệu.
''' </summary>
Module Chuong_trinh
    Private Th_Noi_dung As New Panel
    Private Th_Du_lieu As New Panel

    <STAThread>
    Sub Main(ByVal Tham_so() As String)
        Dim Goc As XL_DOI_TUONG
        Dim Danh_sach As New ArrayList
        Dim Man_hinh As New Form
        Dim Th_Cay As New SplitContainer

        XL_LOP_DOI_TUONG.Khoi_tao(GetType(XL_DOI_TUONG))
        XL_LOP_DOI_TUONG.Khoi_tao(GetType(XL_NOI_DUNG))
        XL_LOP_DOI_TUONG.Khoi_tao(GetType(XL_NOI_DUNG_HTML))
        XL_LOP_DOI_TUONG.Khoi_tao(GetType(XL_DU_LIEU))

        If Tham_so.Length > 0 Then
            Goc = XL_DOI_TUONG.Doc(Tham_so(0))
            If Goc Is Nothing Then
                MsgBox("Không đọc được " & Tham_so(0))
                Return
            End If
        Else
            Goc = XL_DOI_TUONG.Bo_sung_goc("Sach", "DOI_TUONG", Environment.CurrentDirectory)
        End If

        Man_hinh.Text = "MOL10 - " & Goc.Ten
        Man_hinh.Size = New System.Drawing.Size(900, 600)
        Th_Cay.Dock = DockStyle.Fill
        Th_Noi_dung.Dock = DockStyle.Fill
        Th_Du_lieu.Dock = DockStyle.Bottom
        Th_Du_lieu.Height = 40
        Th_Cay.Panel2.Controls.Add(Th_Noi_dung)
        Th_Cay.Panel2.Controls.Add(Th_Du_lieu)
        Man_hinh.Controls.Add(Th_Cay)

        AddHandler XL_DOI_TUONG.Chon_doi_tuong, AddressOf Xem_doi_tuong
        AddHandler XL_DOI_TUONG.Chon_chuc_nang, AddressOf Xem_doi_tuong
        Goc.Xuat_cay(Th_Cay.Panel1)
        Danh_sach.Add(Goc)
        Man_hinh.Menu = XL_DOI_TUONG.Thuc_don(Danh_sach)
        Application.Run(Man_hinh)
    End Sub

    Private Sub Xem_doi_tuong(ByVal Doi_tuong As XL_DOI_TUONG)
        ' Mono giữ liên kết dữ liệu đã xóa: mỗi đối tượng thể hiện trong khung nội dung mới
        Th_Noi_dung.Controls.Clear()
        Doi_tuong.Noi_dung_chinh.Xuat_the_hien(Th_Noi_dung)
        Doi_tuong.Xuat_danh_sach_du_lieu(Th_Du_lieu)
    End Sub
End Module
