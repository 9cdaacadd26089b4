''' <summary>
''' Liên kết giữa hai gốc có tên phần tử khác nhau (BAI và TU), và tra cứu.
''' </summary>
Public Class Lien_ket_Tests

    ''' <summary>
    ''' Reading the reverse links twice still gives one entry, so a read does not add a duplicate.
    ''' Once the forward link is removed, D has no reverse link left and can be deleted.
    ''' </summary>
    <Fact>
    Public Sub Lien_ket_nghich_khong_chong_chat()
        Dim A As XL_DOI_TUONG = Con(Goc_moi("A", "BAI"), 0)
        Dim D As XL_DOI_TUONG = Con(Goc_moi("D", "TU"), 0)
        Assert.True(A.Bo_sung_lien_ket_thuan(D))
        Assert.Single(D.Lien_ket_nghich("BAI"))
        Assert.Single(A.Danh_sach_lien_ket_thuan)
        Assert.Single(D.Lien_ket_nghich("BAI"))
        Assert.True(A.Xoa_lien_ket_thuan(D))
        Assert.Empty(D.Lien_ket_nghich("BAI"))
        Assert.True(D.Xoa())
    End Sub

    <Fact>
    Public Sub Lien_ket_thuan_nghich_va_ghi_doc()
        Dim Nguon As XL_DOI_TUONG = Goc_moi("A", "BAI")
        Dim Dich As XL_DOI_TUONG = Goc_moi("D/E", "TU")
        Dim A As XL_DOI_TUONG = Con(Nguon, 0)
        Dim D As XL_DOI_TUONG = Con(Dich, 0)
        Dim E As XL_DOI_TUONG = Con(Dich, 1)
        Dim X As XL_DOI_TUONG = Con(Goc_moi("X", "BAI"), 0)

        ' Adding an object with a different element name (TU) makes a forward link, so the later
        ' Bo_sung_lien_ket_thuan returns False. X has the same element name (BAI), so it becomes
        ' A's child, and Con(A, 0) is X itself. Lien_ket_thuan filters the links by element name.
        Assert.True(A.Bo_sung_doi_tuong(D))
        Assert.False(A.Bo_sung_lien_ket_thuan(D))
        Assert.True(A.Bo_sung_doi_tuong(X))
        Assert.Same(X, Con(A, 0))
        Assert.Equal({D}, A.Lien_ket_thuan("TU").ToArray)
        Assert.Empty(A.Lien_ket_thuan("BAI"))
        Assert.Equal({A}, D.Lien_ket_nghich("BAI").ToArray)

        ' A reverse link added from E shows up in A's forward links after D. Removing it and
        ' adding it again each return True.
        Assert.True(E.Bo_sung_lien_ket_nghich(A))
        Assert.Equal({D, E}, A.Lien_ket_thuan("TU").ToArray)
        Assert.True(E.Xoa_lien_ket_nghich(A))
        Assert.True(E.Bo_sung_lien_ket_nghich(A))
        Assert.True(E.Xoa_lien_ket_nghich(A))
        Assert.Empty(E.Lien_ket_nghich("BAI"))

        Dim Tap_tin_dich As String = Path.Combine(Dich.Thu_muc_co_so, "Dich.MBook")
        Dim Tap_tin_nguon As String = Path.Combine(Nguon.Thu_muc_co_so, "Nguon.MBook")
        Dich.Ghi(Tap_tin_dich)
        Nguon.Ghi(Tap_tin_nguon)
        Assert.Contains("Da_xoa=""1""", File.ReadAllText(Tap_tin_nguon))
        ' The target file is read before the source file, and its return value is not kept. After
        ' that, A_doc's forward link resolves to D's Ma_so, and X stays A's child.
        XL_DOI_TUONG.Doc(Tap_tin_dich)
        Dim A_doc As XL_DOI_TUONG = Con(XL_DOI_TUONG.Doc(Tap_tin_nguon), 0)
        Assert.Equal({D.Ma_so}, A_doc.Lien_ket_thuan("TU").Cast(Of XL_DOI_TUONG).Select(Function(Dt) Dt.Ma_so))
        Assert.Equal(X.Ma_so, Con(A_doc, 0).Ma_so)
    End Sub

    <Fact>
    Public Sub Tim_va_tra_cuu_theo_ten_va_ngay()
        Dim Goc As XL_DOI_TUONG = Goc_moi("Bai tap 1/Bai tap 2/Doc them")
        Dim Danh_sach As New ArrayList({Goc})
        ' Tim_doi_tuong finds an object by Ma_so across all loaded roots. Name search ignores
        ' case, so "bai" matches two names. "*" acts as a wildcard, so "bai*2" matches only "Bai
        ' tap 2".
        Assert.Same(Con(Goc, 1), XL_DOI_TUONG.Tim_doi_tuong(Con(Goc, 1).Ma_so))
        Assert.Equal(2, XL_DOI_TUONG.Tra_cuu_doi_tuong_theo_ten("bai", Danh_sach).Count)
        Assert.Equal({Con(Goc, 1)}, XL_DOI_TUONG.Tra_cuu_doi_tuong_theo_ten("bai*2", Danh_sach).ToArray)
        ' Counting from yesterday gives 4, the root plus its three children just created. Counting
        ' from tomorrow gives none.
        Assert.Equal(4, XL_DOI_TUONG.Tra_cuu_doi_tuong_moi(Today.AddDays(-1), Danh_sach).Count)
        Assert.Empty(XL_DOI_TUONG.Tra_cuu_doi_tuong_moi(Today.AddDays(1), Danh_sach))
    End Sub

    <Fact>
    Public Sub Tra_cuu_theo_bieu_thuc()
        Dim Nguon As XL_DOI_TUONG = Goc_moi("Bai zeta 1/Bai tap 2", "BAI")
        Dim Dich As XL_DOI_TUONG = Goc_moi("Tu omega/Tu khac", "TU")
        Con(Nguon, 0).Bo_sung_lien_ket_thuan(Con(Dich, 0))
        Con(Nguon, 0).Bo_sung_lien_ket_thuan(Con(Dich, 1))
        Dim Danh_sach As New ArrayList({Nguon})

        ' "ELEMENT[text]" picks objects of that element whose name contains the text. "\" then
        ' follows their forward links to objects of the next element. "*" or a blank expression
        ' returns the given list object itself.
        Assert.Equal({Con(Nguon, 0)}, XL_DOI_TUONG.Tra_cuu_doi_tuong("BAI[zeta]").ToArray)
        Assert.Equal({Con(Dich, 0)}, XL_DOI_TUONG.Tra_cuu_doi_tuong("BAI[zeta]\TU[omega]").ToArray)
        Assert.Same(Danh_sach, XL_DOI_TUONG.Tra_cuu_doi_tuong("*", Danh_sach))
        Assert.Same(Danh_sach, XL_DOI_TUONG.Tra_cuu_doi_tuong(" ", Danh_sach))
    End Sub
End Class
