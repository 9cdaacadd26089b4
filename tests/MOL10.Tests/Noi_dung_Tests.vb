''' <summary>
''' Nội dung của đối tượng, và cây đọc từ thư mục phân cấp (nội dung HTML).
''' </summary>
Public Class Noi_dung_Tests

    ''' <summary>
    ''' Gốc "Ten" với hai con A, B và cháu A1; B có Van_ban.html.
    ''' </summary>
    Private Function Cay_thu_muc(ByVal Ten_goc As String) As String
        ' The tree sits in a folder named Ten_goc, because reading it uses that folder name as the
        ' root's Ma_so.
        Dim Tm As String = Path.Combine(Thu_muc_moi(), Ten_goc)
        For Each Thu_muc As String In {"", "/A", "/B", "/A/A1"}
            Directory.CreateDirectory(Tm & Thu_muc)
            ' Ten is built from the relative path, so "" gives "Ten" and "/A/A1" gives "Ten_A_A1".
            File.WriteAllText(Tm & Thu_muc & "/Doi_tuong.xml", "<DOI_TUONG Ten='Ten" & Thu_muc.Replace("/", "_") & "' />")
        Next
        File.WriteAllText(Tm & "/B/Van_ban.html", "<p>Xin chào</p>")
        ' Thư mục không có Doi_tuong.xml không là đối tượng, và không làm mất các thư mục khác.
        Directory.CreateDirectory(Tm & "/Anh/Nho")
        Khoi_tao_lop()
        Return Tm
    End Function

    Private Function Con_ten(ByVal Doi_tuong As XL_DOI_TUONG, ByVal Ten As String) As XL_DOI_TUONG
        Return Doi_tuong.Danh_sach_con.Cast(Of XL_DOI_TUONG).Single(Function(Dt) Dt.Ten = Ten)
    End Function

    <Fact>
    Public Sub Tiep_nhan_thu_muc_phan_cap_voi_noi_dung_HTML()
        Dim Tm As String = Cay_thu_muc("S" & Guid.NewGuid.ToString("N"))
        ' Child Ma_so values are folder paths relative to the root folder. Van_ban.html becomes
        ' B's main content as XL_NOI_DUNG_HTML, shown in a WebBrowser. Anh has no Doi_tuong.xml,
        ' so the root has two children. Passing False reads no children at all.
        Dim Goc As XL_DOI_TUONG = XL_DOI_TUONG.Tiep_nhan_thu_muc_phan_cap(Tm, "DOI_TUONG")
        Assert.Equal("Ten", Goc.Ten)
        Assert.Equal(Path.GetFileName(Tm), Goc.Ma_so)
        Assert.Equal(2, Goc.Danh_sach_con.Count)
        Dim B As XL_DOI_TUONG = Con_ten(Goc, "Ten_B")
        Assert.Equal(Path.Combine(Path.GetFileName(Tm), "B"), B.Ma_so)
        Assert.Equal("Ten_A_A1", Ten_cac_con(Con_ten(Goc, "Ten_A")))
        Assert.IsType(Of XL_NOI_DUNG_HTML)(B.Noi_dung_chinh)
        Assert.Equal("<p>Xin chào</p>", B.Noi_dung_chinh.Chuoi)
        Dim Th As New Panel
        B.Noi_dung_chinh.Xuat_the_hien(Th)
        Assert.IsType(Of WebBrowser)(Th.Controls(0))

        Assert.Empty(XL_DOI_TUONG.Tiep_nhan_thu_muc_phan_cap(Tm, "DOI_TUONG", False).Danh_sach_con)

        Dim Tap_tin As String = Tm & ".MBook"
        ' Writing to an .MBook file and reading it back keeps both the HTML content type and its
        ' text.
        Assert.True(Goc.Ghi(Tap_tin))
        Dim B_doc As XL_DOI_TUONG = Con_ten(XL_DOI_TUONG.Doc(Tap_tin), "Ten_B")
        Assert.IsType(Of XL_NOI_DUNG_HTML)(B_doc.Noi_dung_chinh)
        Assert.Equal("<p>Xin chào</p>", B_doc.Noi_dung_chinh.Chuoi)
    End Sub

    <Fact>
    Public Sub Doc_thu_muc_nhu_tiep_nhan()
        Dim Tm As String = Cay_thu_muc("DOI_TUONG")
        ' Doc on a folder builds the same tree as Tiep_nhan_thu_muc_phan_cap and sets Nguon to
        ' that folder. A path that does not exist gives Nothing.
        Dim Goc As XL_DOI_TUONG = XL_DOI_TUONG.Doc(Tm)
        Assert.Equal("Ten", Goc.Ten)
        Assert.Equal(Tm, Goc.Nguon)
        Assert.Equal("Ten_A_A1", Ten_cac_con(Con_ten(Goc, "Ten_A")))
        Assert.Null(XL_DOI_TUONG.Doc(Tm & "_khong_co"))
    End Sub

    <Fact>
    Public Sub Noi_dung_chinh_ghi_va_doc_tam()
        Dim Goc As XL_DOI_TUONG = Goc_moi("A")
        Dim A As XL_DOI_TUONG = Con(Goc, 0)
        ' The main content starts empty and is written into the .MBook file as CDATA. Doc reloads
        ' it. Once a file named Tmp_<root name>_<Ma_so_MBook>.xml exists in Thu_muc_co_so, Doc
        ' reads that file instead.
        Dim Noi_dung As XL_NOI_DUNG = A.Noi_dung_chinh
        Assert.Equal("", Noi_dung.Chuoi)
        Noi_dung.Chuoi = "Xin chào"
        Dim Tap_tin As String = Path.Combine(Goc.Thu_muc_co_so, "Sach.MBook")
        Goc.Ghi(Tap_tin)
        Assert.Contains("<![CDATA[Xin chào]]>", File.ReadAllText(Tap_tin))

        Noi_dung.Doc()
        Assert.Equal("Xin chào", Noi_dung.Chuoi)
        File.WriteAllText(Path.Combine(Goc.Thu_muc_co_so, "Tmp_" & Goc.Ten & "_" & A.Ma_so_MBook & ".xml"), "Bản tạm")
        Noi_dung.Doc()
        Assert.Equal("Bản tạm", Noi_dung.Chuoi)
    End Sub
End Class
