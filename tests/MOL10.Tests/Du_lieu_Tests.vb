''' <summary>
''' Tập tin dữ liệu trong thư mục của đối tượng (XL_DU_LIEU).
''' </summary>
Public Class Du_lieu_Tests

    ''' <summary>
    ''' Duong_dan is built with "\". Replacing it with "/" gives a path the file API accepts on
    ''' every platform.
    ''' </summary>
    Private Function Tap_tin(ByVal Doi_tuong As XL_DOI_TUONG, ByVal Ten As String) As String
        Return Path.Combine(Doi_tuong.Duong_dan.Replace("\", "/"), Ten)
    End Function

    ''' <summary>
    ''' The data type comes from the file extension: .wmv becomes PHIM, .html becomes THAO_LUAN,
    ''' anything else DU_LIEU. Phim_chinh and Thao_luan_chinh are instances of XL_PHIM and
    ''' XL_THAO_LUAN, which Chung registers. Xuat_danh_sach_du_lieu adds one Button per file.
    ''' </summary>
    <Fact>
    Public Sub Danh_sach_du_lieu_theo_loai()
        Dim A As XL_DOI_TUONG = Con(Goc_moi("A"), 0)
        For Each Ten As String In {"ghi_chu.txt", "Phim.wmv", "thao_luan.html"}
            File.WriteAllText(Tap_tin(A, Ten), "x")
        Next
        Dim Loai = A.Danh_sach_du_lieu.Cast(Of XL_DU_LIEU).Select(Function(D) D.Ten & "=" & D.Loai).OrderBy(Function(T) T, StringComparer.Ordinal)
        Assert.Equal({"Phim.wmv=PHIM", "ghi_chu.txt=DU_LIEU", "thao_luan.html=THAO_LUAN"}, Loai)
        Assert.Single(A.Du_lieu("DU_LIEU"))
        Assert.IsType(Of XL_PHIM)(A.Phim_chinh)
        Assert.Equal("Phim.wmv", A.Phim_chinh.Ten)
        Assert.IsType(Of XL_THAO_LUAN)(A.Thao_luan_chinh)

        Dim Dai As New Panel
        A.Xuat_danh_sach_du_lieu(Dai)
        Assert.Equal(3, Dai.Controls.Count)
        Assert.IsType(Of Button)(Dai.Controls(0))
    End Sub

    <Fact>
    Public Sub Man_hinh_theo_kich_thuoc_cai_dat()
        Dim Goc As XL_DOI_TUONG = Goc_moi("A")
        Dim A As XL_DOI_TUONG = Con(Goc, 0)
        File.WriteAllText(Tap_tin(A, "ghi_chu.txt"), "x")
        ' The data window defaults to 600x500. Setting Chuoi_man_hinh_noi_dung_du_lieu to
        ' "800,600" on the root changes the size seen through a child's data item that is fetched
        ' afterwards.
        Assert.Equal(New Size(600, 500), CType(A.Danh_sach_du_lieu(0), XL_DU_LIEU).Man_hinh.Size)
        Goc.Chuoi_man_hinh_noi_dung_du_lieu = "800,600"
        Assert.Equal(New Size(800, 600), CType(A.Danh_sach_du_lieu(0), XL_DU_LIEU).Man_hinh.Size)
    End Sub

    <Fact>
    Public Sub Chep_du_lieu_theo_cay_thu_muc()
        Dim Goc As XL_DOI_TUONG = Goc_moi("A")
        Dim Nguon As String = Thu_muc_moi()
        For Each Ten As String In {"a.txt", "b.txt", "c.txt"}
            File.WriteAllText(Path.Combine(Nguon, Ten), "moi")
        Next
        Directory.CreateDirectory(Path.Combine(Nguon, "con"))
        File.WriteAllText(Path.Combine(Nguon, "con", "d.txt"), "d")
        File.WriteAllText(Tap_tin(Goc, "a.txt"), "cu")

        ' Chep_du_lieu returns 3: b.txt, c.txt and con/d.txt. The existing a.txt is not
        ' overwritten and keeps "cu". The subfolder's file lands in the root's first child's
        ' folder.
        Assert.Equal(3, Goc.Chep_du_lieu(New DirectoryInfo(Nguon)))
        Assert.Equal("cu", File.ReadAllText(Tap_tin(Goc, "a.txt")))
        Assert.True(File.Exists(Tap_tin(Goc, "c.txt")))
        Assert.True(File.Exists(Tap_tin(Con(Goc, 0), "d.txt")))
    End Sub
End Class
