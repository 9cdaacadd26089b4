Imports MOL10.TH_CAU_TRUC

''' <summary>
''' This is the contract for the hierarchical content objects. Goc, Cha and Tim return the concrete
''' XL_DOI_TUONG rather than this interface, so implementations are tied to that class.
''' </summary>
Public Interface DT_DOI_TUONG

    '-- Thuộc tính mở rộng truy xuất theo tên --
    Property So_nguyen(ByVal Ten As String) As Integer
    ''' <summary>
    ''' Like So_nguyen above, this is indexed by a name string. Every value kind in this group has a
    ''' plain and a _goc property, and both can be read and written.
    ''' </summary>
    Property So_nguyen_goc(ByVal Ten As String) As Integer
    Property So_thuc(ByVal Ten As String) As Double
    Property So_thuc_goc(ByVal Ten As String) As Double
    Property Ngay(ByVal Ten As String) As DateTime
    Property Ngay_goc(ByVal Ten As String) As DateTime
    Property Logic(ByVal Ten As String) As Boolean
    Property Logic_goc(ByVal Ten As String) As Boolean

    '-- Tính chất cơ bản --

    '-- Trả các thuộc tính cơ bản --
    ReadOnly Property Ma_so() As String

    '-- 2 Cặp hàm dùng để đọc và ghi tên đối tượng
    '-- Hai thuộc tính cơ bản tên
    Property Ten() As String

    '-- Hai thuộc tính cơ bản tên thể hiện
    Property Ten_the_hien() As String

    '-- Thuộc tính cơ bản ngày thực hiện
    Property Ngay_tao_lap() As DateTime

    '--Thuộc tính bổ sung để quản lý
    Property Ngay_cap_nhat() As DateTime

    '--Thuộc tính bổ sung trạng thái xoá
    Property Ngay_xoa() As DateTime

    '-- Thuộc tính bổ sung chức năng
    Property Cam_su_dung() As Boolean

    Property Cam_xem_phim() As Boolean
    Property Cam_tai_phim() As Boolean
    Property Cam_thao_luan() As Boolean
    Property Cam_y_kien() As Boolean

    '-- Thuộc tính bổ sung tác giả
    Property Ten_tac_gia() As String
    Property Mat_khau() As String
    Property Nguon() As String

    '-- Đường dẫn thư mục gốc --
    Property Thu_muc_co_so() As String
    Property Su_dung_duong_dan_MBook() As Boolean


    '-- Các tính chất loại 1: Đọc, ghi và tính toán --

    ReadOnly Property Ten_phan_cap() As String
    ReadOnly Property Duong_dan_phan_cap() As String


    ReadOnly Property Duong_dan_MBook() As String



    '-- Kiểm tra cho phép sử dụng các nút --

    Function Ma_so_Phan_cap() As String
    Function Ma_so_MBook() As String

    '-- Liên kết --

    '-- Địa chỉ phân cấp --
    ReadOnly Property Duong_dan() As String

    '-- Hàm tổng quát, dùng để kiểm tra quyền sử dụng nút(Nếu bằng true là có thể sử dụng) --
    Function Kiem_tra_su_dung_nut(ByVal N As Xml.XmlElement) As Boolean


    '-- Đối với cấu trúc thay thế tìm kiếm --

    '-- Kiểm tra đối tượng gốc --
    ReadOnly Property La_goc() As Boolean

    ''' <summary>
    ''' Goc and Cha have no setter, so only implementations can change where an object sits in the
    ''' hierarchy.
    ''' </summary>
    ReadOnly Property Goc() As XL_DOI_TUONG

    ReadOnly Property Cha() As XL_DOI_TUONG

    ''' <summary>
    ''' Lists here are untyped ArrayList, so callers must cast each element to the type the
    ''' implementation stores.
    ''' </summary>
    ReadOnly Property Danh_sach_con() As System.Collections.ArrayList


    '-- Liên kết --
    Function Tap_hop_con() As System.Collections.ArrayList

    ReadOnly Property Danh_sach_lien_ket_thuan() As System.Collections.ArrayList

    ''' <summary>
    ''' Lien_ket_thuan and Lien_ket_nghich filter by the Loai string. Danh_sach_lien_ket_thuan takes
    ''' no type argument.
    ''' </summary>
    Function Lien_ket_thuan(ByVal Loai As String) As System.Collections.ArrayList

    Function Lien_ket_nghich(ByVal Loai As String) As System.Collections.ArrayList

    '-- Liên kết tới đối tượng dữ liệu --
    ReadOnly Property Danh_sach_du_lieu() As System.Collections.ArrayList

    ''' <summary>
    ''' Du_lieu filters the data links by Loai, while Danh_sach_du_lieu takes no type argument.
    ''' </summary>
    Function Du_lieu(ByVal Loai As String) As System.Collections.ArrayList
    Function Danh_sach_phim() As System.Collections.ArrayList

    ReadOnly Property Phim_chinh() As XL_DU_LIEU

    Function Danh_sach_thao_luan() As System.Collections.ArrayList
    ReadOnly Property Thao_luan_chinh() As XL_DU_LIEU


    '-- Liên kết tới đối tượng nội dung --
    ReadOnly Property Danh_sach_noi_dung() As System.Collections.ArrayList

    ReadOnly Property Noi_dung_chinh() As XL_NOI_DUNG

    '-- Các hàm dùng để đọc ghi sử dụng chung trong toàn bộ phần mềm --

    Function Ghi(Optional ByVal Dia_chi As String = "") As Boolean

    '-- Tìm kiếm, hàm này tìm đối tượng có mã số đã cho. Lưu ý khi thực hiện, phải đảm bảo là Đối tượng không được nằm quá xa đối tượng gọi (Không thuộc phạm vi tìm kiếm)
    Function Tim(ByVal Ma_so As String) As XL_DOI_TUONG

End Interface
