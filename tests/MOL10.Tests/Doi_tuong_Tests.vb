''' <summary>
''' Cây đối tượng: bổ sung, ghi và đọc, xóa, thuộc tính, đường dẫn, thư mục, đọc danh sách.
''' </summary>
Public Class Doi_tuong_Tests

    ''' <summary>
    ''' Round trip through an .MBook file. Children added after Goc_moi and the grandchild A1 must
    ''' come back with the same names, Ma_so values and order.
    ''' </summary>
    <Fact>
    Public Sub Bo_sung_ghi_va_doc_lai()
        Dim Goc As XL_DOI_TUONG = Goc_moi("A/B")
        Dim A As XL_DOI_TUONG = Con(Goc, 0)
        Assert.NotNull(A.Bo_sung_con("A1"))
        ' A name made only of spaces gives Nothing. So does a name already used by a child of the
        ' same parent, as "A" is here.
        Assert.Null(Goc.Bo_sung_con("  "))
        Assert.Null(Goc.Bo_sung_con("A"))
        ' "B/C" is split on "/". B already exists under the root, so only C is added, and the
        ' returned list holds that single new object.
        Assert.Single(Goc.Bo_sung_danh_sach_con("B/C"))

        ' Thu_muc_co_so is the fresh temp folder made by Goc_moi, so each run writes its own
        ' Sach.MBook and no file is shared between tests.
        Dim Tap_tin As String = Path.Combine(Goc.Thu_muc_co_so, "Sach.MBook")
        Assert.True(Goc.Ghi(Tap_tin))
        Dim Doc_lai As XL_DOI_TUONG = XL_DOI_TUONG.Doc(Tap_tin)
        Assert.Equal(Goc.Ten, Doc_lai.Ten)
        Assert.Equal(Goc.Ma_so, Doc_lai.Ma_so)
        Assert.Equal("A/B/C", Ten_cac_con(Doc_lai))
        ' A1 was added after the root was built, yet it keeps its Ma_so and its place under A
        ' after being written and read back.
        Assert.Equal(Con(A, 0).Ma_so, Con(Con(Doc_lai, 0), 0).Ma_so)
        Assert.Equal("A1", Con(Con(Doc_lai, 0), 0).Ten)
    End Sub

    ''' <summary>
    ''' Xoa returns False for the root and for A, which still has a child. It also returns False for
    ''' D, which is the target of a link from B. Only C, which has no children and no links, is
    ''' removed.
    ''' </summary>
    <Fact>
    Public Sub Xoa_chi_nhan_la_khong_bi_lien_ket()
        Dim Goc As XL_DOI_TUONG = Goc_moi("A/B/C")
        Dim A As XL_DOI_TUONG = Con(Goc, 0)
        A.Bo_sung_con("A1")
        Dim Dich As XL_DOI_TUONG = Goc_moi("D", "TU")
        ' The link crosses two separate roots. That reverse link on D is what blocks D's deletion
        ' further down.
        Con(Goc, 1).Bo_sung_lien_ket_thuan(Con(Dich, 0))

        Assert.False(Goc.Xoa())
        Assert.False(A.Xoa())
        Assert.False(Con(Dich, 0).Xoa())
        Assert.True(Con(Goc, 2).Xoa())
        Assert.Equal("A/B", Ten_cac_con(Goc))

        ' After A1 is marked Cam_su_dung, the written file still carries a Da_xoa mark. Reading it
        ' back yields only A and B, and A comes back with no children.
        Con(A, 0).Cam_su_dung = True
        Dim Tap_tin As String = Path.Combine(Goc.Thu_muc_co_so, "Sach.MBook")
        Goc.Ghi(Tap_tin)
        Assert.Contains("Da_xoa=""1""", File.ReadAllText(Tap_tin))
        Dim Doc_lai As XL_DOI_TUONG = XL_DOI_TUONG.Doc(Tap_tin)
        Assert.Equal("A/B", Ten_cac_con(Doc_lai))
        Assert.Empty(Con(Doc_lai, 0).Danh_sach_con)
    End Sub

    ''' <summary>
    ''' Ma_so is fresh per run because objects are looked up by Ma_so across all loaded roots.
    ''' Children ending yesterday or starting tomorrow are left out when the tree is built. The root
    ''' and the undated grandchild stay, even though the root's own end date has passed.
    ''' </summary>
    <Fact>
    Public Sub Ngay_su_dung_doc_tu_nut_con()
        Dim Ma_so As String = "N" & Guid.NewGuid.ToString("N")
        ' Dates go into the XML through CStr, so they use the current culture's date format.
        Dim Hom_qua As String = CStr(Today.AddDays(-1))
        Dim Ngay_mai As String = CStr(Today.AddDays(1))
        Khoi_tao_lop()
        Dim Goc As XL_DOI_TUONG = XL_DOI_TUONG.Khoi_tao(XL_DOI_TUONG.Tao_goc(
            "<DOI_TUONG Ma_so='" & Ma_so & "' Ten='Goc' Ngay_ket_thuc='" & Hom_qua & "'>" &
            "<DOI_TUONG Ma_so='" & Ma_so & "\1' Ten='Het_han' Ngay_ket_thuc='" & Hom_qua & "'/>" &
            "<DOI_TUONG Ma_so='" & Ma_so & "\2' Ten='Chua_den' Ngay_bat_dau='" & Ngay_mai & "'/>" &
            "<DOI_TUONG Ma_so='" & Ma_so & "\3' Ten='Trong_han' Ngay_bat_dau='" & Hom_qua & "' Ngay_ket_thuc='" & Ngay_mai & "'>" &
            "<DOI_TUONG Ma_so='" & Ma_so & "\3\1' Ten='Chau'/></DOI_TUONG></DOI_TUONG>"))
        Assert.Equal("Trong_han", Ten_cac_con(Goc))
        Assert.Equal("Chau", Ten_cac_con(Con(Goc, 0)))
    End Sub

    ''' <summary>
    ''' Each typed accessor returns its own default for a missing name: 0, 0.0, Date.MinValue or
    ''' False. Reading a name stored under another type also gives that default, not a converted
    ''' value. For example, He_so was stored as 2.5, yet So_nguyen("He_so") is 0.
    ''' </summary>
    <Fact>
    Public Sub Thuoc_tinh_theo_kieu_va_tren_goc()
        Dim Goc As XL_DOI_TUONG = Goc_moi("A")
        Dim A As XL_DOI_TUONG = Con(Goc, 0)
        Dim Han As New Date(2026, 1, 2, 3, 4, 5)
        A.So_nguyen("Diem") = 7
        A.So_thuc("He_so") = 2.5
        A.Ngay("Han") = Han
        A.Logic("Mo") = True
        Assert.Equal(7, A.So_nguyen("Diem"))
        Assert.Equal(2.5, A.So_thuc("He_so"))
        Assert.Equal(Han, A.Ngay("Han"))
        Assert.True(A.Logic("Mo"))
        Assert.Equal(0, A.So_nguyen("Khong_co"))
        Assert.Equal(0, A.So_nguyen("He_so"))
        Assert.Equal(0.0, A.So_thuc("Ten"))
        Assert.Equal(Date.MinValue, A.Ngay("Ten"))
        Assert.False(A.Logic("Khong_co"))

        ' The *_goc setters write onto the root. After this, Goc.So_nguyen("Diem") reads 5 while A
        ' keeps its own 7.
        A.So_nguyen_goc("Diem") = 5
        A.So_thuc_goc("He_so") = 1.5
        A.Ngay_goc("Han") = Han
        A.Logic_goc("Mo") = True
        Assert.Equal(5, Goc.So_nguyen("Diem"))
        Assert.Equal(7, A.So_nguyen("Diem"))
        Assert.Equal(5, A.So_nguyen_goc("Diem"))
        Assert.Equal(1.5, A.So_thuc_goc("He_so"))
        Assert.Equal(Han, Goc.Ngay("Han"))
        Assert.True(Goc.Logic("Mo"))
        Assert.False(Goc.Logic_goc("Khong_co"))
    End Sub

    ''' <summary>
    ''' Ma_so_Phan_cap is the two-digit index at each level joined by "\". Root 00, B at index 01
    ''' and C at index 00 give "00\01\00". Ma_so_MBook is the same digits without separators.
    ''' Duong_dan uses the MBook form until Su_dung_duong_dan_MBook is set True.
    ''' Su_dung_ma_so_theo_ten then swaps the digits for names, with "MBook" as the joiner in the
    ''' MBook form.
    ''' </summary>
    <Fact>
    Public Sub Ma_so_va_duong_dan_theo_che_do()
        Dim Goc As XL_DOI_TUONG = Goc_moi("A/B")
        Dim C As XL_DOI_TUONG = Con(Goc, 1).Bo_sung_con("C")
        Dim Dau As String = Goc.Thu_muc_co_so & "\" & Goc.Ma_so & "\"
        Assert.Equal("00\01\00", C.Ma_so_Phan_cap)
        Assert.Equal("000100", C.Ma_so_MBook)
        Assert.Equal(Dau & "000100", C.Duong_dan)
        Goc.Su_dung_duong_dan_MBook = True
        Assert.Equal(Dau & "00\01\00", C.Duong_dan)
        Goc.Su_dung_ma_so_theo_ten = True
        Assert.Equal(Goc.Ten & "\B\C", C.Ma_so_Phan_cap)
        Assert.Equal(Goc.Ten & "MBookBMBookC", C.Ma_so_MBook)
        Assert.Equal(Dau & Goc.Ten & "\B\C", C.Duong_dan)
    End Sub

    <Fact>
    Public Sub Tao_thu_muc_tu_goc_dem_ca_hai_che_do()
        ' Both layouts are tried, each with its own root and empty folder. Tao_thu_muc_tu_goc
        ' returns 3, one folder each for the root, A and B. "\" is replaced by "/" so the check
        ' works where "/" is the separator.
        For Each Phan_cap As Boolean In {False, True}
            Dim Goc As XL_DOI_TUONG = Goc_moi("A/B")
            Goc.Su_dung_duong_dan_MBook = Phan_cap
            Goc.Thu_muc_co_so = Thu_muc_moi()
            Assert.Equal(3, Goc.Tao_thu_muc_tu_goc())
            Assert.True(Directory.Exists(Con(Goc, 1).Duong_dan.Replace("\", "/")))
        Next
    End Sub

    <Fact>
    Public Sub Tao_thu_muc_danh_sach_chi_dem_thu_muc_moi()
        Dim Goc As XL_DOI_TUONG = Goc_moi("A/B")
        Dim Danh_sach As New ArrayList({Goc})
        Goc.Thu_muc_co_so = Thu_muc_moi()
        ' Only newly created folders are counted, so the same call a second time returns 0.
        Assert.Equal(3, XL_DOI_TUONG.Tao_thu_muc_MBook_doi_tuong(Danh_sach))
        Assert.Equal(0, XL_DOI_TUONG.Tao_thu_muc_MBook_doi_tuong(Danh_sach))
        ' The root's folder "00" is the same in both layouts, so only the two children count.
        Assert.Equal(2, XL_DOI_TUONG.Tao_thu_muc_phan_cap_doi_tuong(Danh_sach))
        Assert.True(Directory.Exists(Con(Goc, 1).Duong_dan_phan_cap.Replace("\", "/")))
    End Sub

    ''' <summary>
    ''' The test expects 7 objects in Tap_hop_con, with children named "0" and "1" both under the
    ''' root and under its second child.
    ''' </summary>
    <Fact>
    Public Sub Phat_sinh_goc_ghi_vao_nguon()
        Dim Tm As String = Thu_muc_moi()
        Dim Tap_tin As String = Path.Combine(Tm, "Phat_sinh.MBook")
        Dim Thu_muc_cu As String = Environment.CurrentDirectory
        Khoi_tao_lop()
        ' Phat_sinh_goc creates its folders under the current folder.
        Environment.CurrentDirectory = Tm
        Try
            XL_DOI_TUONG.Phat_sinh_goc("DOI_TUONG", "P" & Guid.NewGuid.ToString("N"), 1, 2, Tap_tin)
        Finally
            ' The current folder is restored in Finally even when generation fails. Test
            ' parallelization is turned off in Chung.vb, so no other test runs while it is
            ' changed.
            Environment.CurrentDirectory = Thu_muc_cu
        End Try
        Dim Doc_lai As XL_DOI_TUONG = XL_DOI_TUONG.Doc(Tap_tin)
        Assert.Equal(7, Doc_lai.Tap_hop_con.Count)
        Assert.Equal("0/1", Ten_cac_con(Doc_lai))
        Assert.Equal("0/1", Ten_cac_con(Con(Doc_lai, 1)))
    End Sub

    ''' <summary>
    ''' Doc_danh_sach reads only the .MBook files directly in the folder: a and b, but not
    ''' con/c.MBook and not the .txt file. Doc_APS returns two items, yet the DOI_TUONG list gains
    ''' one more object named like G3, so the subfolder file is loaded too.
    ''' </summary>
    <Fact>
    Public Sub Doc_danh_sach_va_APS()
        Dim Tm As String = Thu_muc_moi()
        Dim G1 As XL_DOI_TUONG = Goc_moi()
        Dim G2 As XL_DOI_TUONG = Goc_moi()
        Dim G3 As XL_DOI_TUONG = Goc_moi()
        G1.Ghi(Path.Combine(Tm, "a.MBook"))
        G2.Ghi(Path.Combine(Tm, "b.MBook"))
        Directory.CreateDirectory(Path.Combine(Tm, "con"))
        G3.Ghi(Path.Combine(Tm, "con", "c.MBook"))
        File.WriteAllText(Path.Combine(Tm, "ghi_chu.txt"), "x")

        ' Both name lists are sorted ordinally, so the result does not depend on the order files
        ' are read.
        Dim Ten_doc = XL_DOI_TUONG.Doc_danh_sach(Tm).Cast(Of XL_DOI_TUONG).Select(Function(Dt) Dt.Ten).OrderBy(Function(T) T, StringComparer.Ordinal)
        Assert.Equal({G1.Ten, G2.Ten}.OrderBy(Function(T) T, StringComparer.Ordinal), Ten_doc)
        Dim So_G3 = Function() XL_DOI_TUONG.Danh_sach("DOI_TUONG").Cast(Of XL_DOI_TUONG).Count(Function(Dt) Dt.Ten = G3.Ten)
        Dim Truoc As Integer = So_G3()
        Assert.Equal(2, XL_DOI_TUONG.Doc_APS(Tm).Count)
        Assert.Equal(Truoc + 1, So_G3())
    End Sub
End Class
