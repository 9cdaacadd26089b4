''' <summary>
''' Danh mục lớp (XL_LOP_DOI_TUONG): đăng ký, phân cấp theo thừa kế, tạo đối tượng, liên kết, thể hiện.
''' </summary>
Public Class Lop_Tests

    <Fact>
    Public Sub Phan_cap_theo_thua_ke()
        ' Registering the same type again returns the existing entry and adds no second one.
        ' Entries are linked by inheritance: A becomes a top-level entry, B its child and C B's
        ' child, even though C is registered before B.
        Dim A As XL_LOP_DOI_TUONG = XL_LOP_DOI_TUONG.Khoi_tao(GetType(Lop_A))
        Assert.Same(A, XL_LOP_DOI_TUONG.Khoi_tao(GetType(Lop_A)))
        Assert.Equal(1, XL_LOP_DOI_TUONG.Danh_sach_lop_doi_tuong.Cast(Of XL_LOP_DOI_TUONG).Count(Function(L) L.Lop Is GetType(Lop_A)))
        Dim C As XL_LOP_DOI_TUONG = XL_LOP_DOI_TUONG.Khoi_tao(GetType(Lop_C))
        Dim B As XL_LOP_DOI_TUONG = XL_LOP_DOI_TUONG.Khoi_tao(GetType(Lop_B))

        Dim Danh_sach_goc As ArrayList = XL_LOP_DOI_TUONG.Danh_sach_goc()
        Assert.True(Danh_sach_goc.Contains(A))
        Assert.False(Danh_sach_goc.Contains(B) OrElse Danh_sach_goc.Contains(C))
        Assert.Equal({B}, A.Danh_sach_con.ToArray)
        Assert.Equal({C}, B.Danh_sach_con.ToArray)
        Assert.Same(C, XL_LOP_DOI_TUONG.Tim_lop_doi_tuong("Lop_C"))
        Assert.Same(C, A.Tim("Lop_C"))
        ' Doi_tuong_moi passes the argument array to the constructor, here Lop_A(String).
        Assert.Equal("x", CType(A.Doi_tuong_moi(New Object() {"x"}), Lop_A).Ten)

        ' The TreeView nests entries by inheritance, three levels deep for C. The ListView gets
        ' one item per listed entry, in list order.
        Dim Cay As New TreeView
        XL_LOP_DOI_TUONG.Xuat_danh_sach(Cay, New ArrayList({A}))
        Assert.Equal("Lop_A", Cay.Nodes(0).Text)
        Assert.Equal("Lop_C", Cay.Nodes(0).Nodes(0).Nodes(0).Text)
        Dim Ds As New ListView
        XL_LOP_DOI_TUONG.Xuat_danh_sach(Ds, New ArrayList({A, B}))
        Assert.Equal("Lop_B", Ds.Items(1).Text)

        ' Lớp con đăng ký trước lớp cha: tra cứu theo tên không làm mất lớp cháu.
        Dim E As XL_LOP_DOI_TUONG = XL_LOP_DOI_TUONG.Khoi_tao(GetType(Lop_E))
        XL_LOP_DOI_TUONG.Khoi_tao(GetType(Lop_D))
        ' Lop_D is registered after its subclass Lop_E, yet Lop_F, registered last, is still found
        ' by name and placed under E.
        Dim F As XL_LOP_DOI_TUONG = XL_LOP_DOI_TUONG.Khoi_tao(GetType(Lop_F))
        Assert.Same(F, XL_LOP_DOI_TUONG.Tim_lop_doi_tuong("Lop_F"))
        Assert.Equal({F}, E.Danh_sach_con.ToArray)
    End Sub

    <Fact>
    Public Sub Lien_ket_lop_truyen_xuong_lop_con()
        Dim P As XL_LOP_DOI_TUONG = XL_LOP_DOI_TUONG.Khoi_tao(GetType(Lop_P))
        Dim Q As XL_LOP_DOI_TUONG = XL_LOP_DOI_TUONG.Khoi_tao(GetType(Lop_Q))
        Dim R As XL_LOP_DOI_TUONG = XL_LOP_DOI_TUONG.Khoi_tao(GetType(Lop_R))
        ' A forward link from P to R can be added only once. Q inherits the link from P, and R
        ' lists both P and Q as reverse links.
        Assert.True(P.Bo_sung_lien_ket_thuan(R))
        Assert.False(P.Bo_sung_lien_ket_thuan(R))
        Assert.Equal({R}, Q.Danh_sach_lien_ket_thuan.ToArray)
        Assert.Equal({P, Q}, R.Danh_sach_lien_ket_nghich.ToArray)
    End Sub
End Class

Public Class Lop_A
    Public Ten As String
    Public Sub New()
    End Sub
    Public Sub New(ByVal Ten As String)
        Me.Ten = Ten
    End Sub
End Class
Public Class Lop_B
    Inherits Lop_A
End Class
Public Class Lop_C
    Inherits Lop_B
End Class
Public Class Lop_D
End Class
Public Class Lop_E
    Inherits Lop_D
End Class
Public Class Lop_F
    Inherits Lop_E
End Class
Public Class Lop_P
End Class
Public Class Lop_Q
    Inherits Lop_P
End Class
Public Class Lop_R
End Class
