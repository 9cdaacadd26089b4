<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Dùng chung cho các bài thử: thư mục tạm riêng, gốc mới với tên riêng, và đăng ký các lớp của
''' thư viện như một chương trình gọi.
''' </summary>
Module Chung
    Public Sub Khoi_tao_lop()
        XL_LOP_DOI_TUONG.Khoi_tao(GetType(XL_DOI_TUONG))
        XL_LOP_DOI_TUONG.Khoi_tao(GetType(XL_NOI_DUNG))
        XL_LOP_DOI_TUONG.Khoi_tao(GetType(XL_NOI_DUNG_HTML))
        XL_LOP_DOI_TUONG.Khoi_tao(GetType(XL_DU_LIEU))
        XL_LOP_DOI_TUONG.Khoi_tao(GetType(XL_BAI))
        XL_LOP_DOI_TUONG.Khoi_tao(GetType(XL_TU))
        XL_LOP_DOI_TUONG.Khoi_tao(GetType(XL_PHIM))
        XL_LOP_DOI_TUONG.Khoi_tao(GetType(XL_THAO_LUAN))
    End Sub

    Public Function Thu_muc_moi() As String
        Dim Kq As String = Path.Combine(Path.GetTempPath(), "MOL10_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Kq)
        Return Kq
    End Function

    ''' <summary>
    ''' Gốc mới có tên riêng trong một thư mục tạm riêng, với các con cho trước ("A/B").
    ''' </summary>
    Public Function Goc_moi(Optional ByVal Con As String = "", Optional ByVal Loai As String = "DOI_TUONG") As XL_DOI_TUONG
        Khoi_tao_lop()
        Dim Kq As XL_DOI_TUONG = XL_DOI_TUONG.Bo_sung_goc("G" & Guid.NewGuid.ToString("N").Substring(0, 8), Loai, Thu_muc_moi())
        If Con <> "" Then Kq.Bo_sung_danh_sach_con(Con)
        Return Kq
    End Function

    Public Function Con(ByVal Doi_tuong As XL_DOI_TUONG, ByVal Chi_so As Integer) As XL_DOI_TUONG
        Return Doi_tuong.Danh_sach_con(Chi_so)
    End Function

    Public Function Ten_cac_con(ByVal Doi_tuong As XL_DOI_TUONG) As String
        Return String.Join("/", Doi_tuong.Danh_sach_con.Cast(Of XL_DOI_TUONG).Select(Function(Dt) Dt.Ten))
    End Function
End Module

' Các lớp mà một chương trình gọi tự khai báo và đăng ký.
Public Class XL_BAI
    Inherits XL_DOI_TUONG
    Public Sub New(ByVal Nut As XmlElement)
        MyBase.New(Nut)
    End Sub
End Class

Public Class XL_TU
    Inherits XL_DOI_TUONG
    Public Sub New(ByVal Nut As XmlElement)
        MyBase.New(Nut)
    End Sub
End Class

Public Class XL_PHIM
    Inherits XL_DU_LIEU
    Public Sub New(ByVal Tap_tin As FileInfo)
        MyBase.New(Tap_tin)
    End Sub
End Class

Public Class XL_THAO_LUAN
    Inherits XL_DU_LIEU
    Public Sub New(ByVal Tap_tin As FileInfo)
        MyBase.New(Tap_tin)
    End Sub
End Class
