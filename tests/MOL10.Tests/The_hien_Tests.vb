''' <summary>
''' Thể hiện: cây, thực đơn, biểu tượng, thực đơn động; và XL_GHI_NHAN.
''' </summary>
Public Class The_hien_Tests

    <Fact>
    Public Sub Cay_chon_nut_dau_va_bao_bien_co()
        Dim Goc As XL_DOI_TUONG = Goc_moi("A/B")
        Dim D As XL_DOI_TUONG = Con(Goc_moi("D", "TU"), 0)
        Con(Goc, 0).Bo_sung_lien_ket_thuan(D)
        Dim Chon As XL_DOI_TUONG = Nothing
        Dim Xl As XL_DOI_TUONG.Chon_doi_tuongEventHandler = Sub(Dt) Chon = Dt
        AddHandler XL_DOI_TUONG.Chon_doi_tuong, Xl
        Try
            ' Cay selects the first node and raises Chon_doi_tuong with the root. By default the
            ' linked D is not shown under A; Cay(True, True) adds it under A.
            Dim Cay As TreeView = Goc.Cay()
            Assert.Same(Cay.Nodes(0), Cay.SelectedNode)
            Assert.Same(Goc, Chon)
            Assert.Equal(2, Cay.Nodes(0).Nodes.Count)
            Assert.Equal(0, Cay.Nodes(0).Nodes(0).Nodes.Count)
            Assert.Equal(D.Ten, Goc.Cay(True, True).Nodes(0).Nodes(0).Nodes(0).Text)

            Dim Th As New Panel
            ' A second Xuat_cay on the same panel reuses the TreeView already there and re-roots
            ' it at B.
            Goc.Xuat_cay(Th)
            Dim Cay_cu As Control = Th.Controls(0)
            Con(Goc, 1).Xuat_cay(Th)
            Assert.Same(Cay_cu, Th.Controls(0))
            Assert.Equal("B", CType(Cay_cu, TreeView).Nodes(0).Text)
        Finally
            RemoveHandler XL_DOI_TUONG.Chon_doi_tuong, Xl
        End Try
    End Sub

    <Fact>
    Public Sub Thuc_don_va_bieu_tuong_bao_bien_co()
        Dim Goc As XL_DOI_TUONG = Goc_moi("A/B")
        Dim Chon As XL_DOI_TUONG = Nothing
        Dim Xl As XL_DOI_TUONG.Chon_chuc_nangEventHandler = Sub(Dt) Chon = Dt
        Dim Xl_bt As XL_DOI_TUONG.Chon_bieu_tuongEventHandler = Sub(Dt) Chon = Dt
        AddHandler XL_DOI_TUONG.Chon_chuc_nang, Xl
        AddHandler XL_DOI_TUONG.Chon_bieu_tuong, Xl_bt
        Try
            ' The menu has one top item per root and one entry per child. Clicking an entry raises
            ' Chon_chuc_nang with that child, and clicking the icon button raises Chon_bieu_tuong.
            Dim Thuc_don As MainMenu = XL_DOI_TUONG.Thuc_don(New ArrayList({Goc}))
            Assert.Equal(Goc.Ten, Thuc_don.MenuItems(0).Text)
            Assert.Equal(2, Thuc_don.MenuItems(0).MenuItems.Count)
            Thuc_don.MenuItems(0).MenuItems(1).PerformClick()
            Assert.Same(Con(Goc, 1), Chon)

            CType(Con(Goc, 0).The_hien_Bieu_tuong(), Button).PerformClick()
            Assert.Same(Con(Goc, 0), Chon)
        Finally
            RemoveHandler XL_DOI_TUONG.Chon_chuc_nang, Xl
            RemoveHandler XL_DOI_TUONG.Chon_bieu_tuong, Xl_bt
        End Try
    End Sub

    <Fact>
    Public Sub Thuc_don_tu_chuoi_goi_ham_cua_doi_tuong()
        Dim Dt As New Dem_goi
        ' The menu string lists entries separated by "//", each as "text,method". The trailing
        ' "//" adds no item. A click calls the named parameterless method on the given object, so
        ' So_lan counts the calls.
        Dim Muc As MenuItem = TH_THUC_DON.Khoi_tao_thuc_don("Gốc", "Một,Tang//Hai,Tang//", Dt)
        Assert.Equal(2, Muc.MenuItems.Count)
        Assert.Equal("Hai", Muc.MenuItems(1).Text)
        Muc.MenuItems(1).PerformClick()
        Assert.Equal(1, Dt.So_lan)

        Dim Tdd As ContextMenuStrip = TH_THUC_DON_DONG.Khoi_tao("Một,Tang//Hai,Tang", Dt)
        Assert.Equal(2, Tdd.Items.Count)
        Tdd.Items(0).PerformClick()
        Assert.Equal(2, Dt.So_lan)
    End Sub

    <Fact>
    Public Sub Moi_ham_thuc_don_deu_co()
        ' Every method named in the second field of Chuoi_thuc_don_dong and Chuoi_chuc_nang must
        ' exist by that name on the object's type and take no parameters.
        Dim Lop As New Lop_chuc_nang(GetType(XL_DOI_TUONG))
        For Each Cap In {Tuple.Create(CObj(Goc_moi()), Goc_moi().Chuoi_thuc_don_dong), Tuple.Create(CObj(Lop), Lop.Chuoi())}
            For Each Muc As String In Cap.Item2.Split({"//"}, StringSplitOptions.RemoveEmptyEntries)
                Dim Ham As Reflection.MethodInfo = Cap.Item1.GetType.GetMethod(Muc.Split(","c)(1))
                Assert.True(Ham IsNot Nothing AndAlso Ham.GetParameters.Length = 0, Muc)
            Next
        Next
    End Sub

    <Fact>
    Public Sub Ghi_nhan_thoi_gian()
        ' Both messages end up in Chuoi_thong_tin, and the measured Thoi_gian is not negative.
        XL_GHI_NHAN.Bat_dau("bắt đầu thử")
        XL_GHI_NHAN.Ket_thuc("kết thúc thử")
        Assert.True(XL_GHI_NHAN.Thoi_gian.Ticks >= 0)
        Assert.Contains("bắt đầu thử", XL_GHI_NHAN.Chuoi_thong_tin)
        Assert.Contains("kết thúc thử", XL_GHI_NHAN.Chuoi_thong_tin)
    End Sub
End Class

''' <summary>
''' Tang is the method named by the menu strings; each click adds 1 to So_lan.
''' </summary>
Public Class Dem_goi
    Public So_lan As Integer
    Public Sub Tang()
        So_lan += 1
    End Sub
End Class

''' <summary>
''' Đưa chuỗi chức năng của danh mục lớp ra cho bài thử.
''' </summary>
Public Class Lop_chuc_nang
    Inherits XL_LOP_DOI_TUONG
    ''' <summary>
    ''' Chuoi_chuc_nang is reached through this subclass so the test can check its method names.
    ''' </summary>
    Public Sub New(ByVal L As Type)
        MyBase.New(L)
    End Sub
    Public Function Chuoi() As String
        Return Chuoi_chuc_nang()
    End Function
End Class
