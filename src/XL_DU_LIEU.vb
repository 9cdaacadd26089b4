' Wraps a file on disk as a data item that chooses its behaviour by file type and shows itself in
' a Windows Forms interface. The Khoi_tao overloads go from a path string to a folder to each
' file. For each file, Tao_du_lieu classifies it with Loai_du_lieu, looks up a class for that type
' name, and builds an instance from the FileInfo. Khoi_tao then stores the owning object and the
' type string. The_hien_bieu_tuong builds a clickable icon whose click offers to save a copy of
' the file, and Man_hinh builds a form sized from a string held by the owning object.
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml

Public Class XL_DU_LIEU
    Inherits DT_DU_LIEU

    ''' <summary>
    ''' Thực hiện tất cả các thuộc tính và phương thức của đối tượng dữ liệu
    ''' </summary>
    Protected Doi_tuong_cuc_bo As XL_DOI_TUONG
    Public Overridable ReadOnly Property Doi_tuong() As XL_DOI_TUONG
        Get
            Return Doi_tuong_cuc_bo
        End Get
    End Property
    Protected Loai_cuc_bo As String
    Public Overridable ReadOnly Property Loai() As String
        Get
            Return Loai_cuc_bo
        End Get
    End Property
    Protected Tap_tin_cuc_bo As FileInfo
    Public Sub New(ByVal Tap_tin As FileInfo)
        Tap_tin_cuc_bo = Tap_tin
    End Sub
    Public Overridable ReadOnly Property Tap_tin() As FileInfo
        Get
            Return Tap_tin_cuc_bo
        End Get
    End Property
    Public Overridable ReadOnly Property Thu_muc() As DirectoryInfo
        Get
            Return Me.Tap_tin.Directory
        End Get
    End Property
    Public Overridable ReadOnly Property Ten() As String
        Get
            Return Me.Tap_tin.Name
        End Get
    End Property
    Public Overridable ReadOnly Property Duong_dan() As String
        Get
            Return Me.Tap_tin.FullName
        End Get
    End Property

    ''' <summary>
    ''' If the path is not an existing folder, this returns an empty list rather than Nothing, so
    ''' callers can loop without a null check.
    ''' </summary>
    Public Shared Function Khoi_tao(ByVal Duong_dan As String, ByVal Doi_tuong As XL_DOI_TUONG) As ArrayList
        Dim Ketqua As New ArrayList
        If LUU_TRU.LT_THU_MUC.Ton_tai(Duong_dan) Then
            Ketqua = Khoi_tao(New DirectoryInfo(Duong_dan), Doi_tuong)
        End If
        Return Ketqua
    End Function

    ''' <summary>
    ''' Only files directly inside the folder are read, not subfolders, and any file for which
    ''' Khoi_tao returns Nothing is left out.
    ''' </summary>
    Public Shared Function Khoi_tao(ByVal Thu_muc As DirectoryInfo, ByVal Doi_tuong As XL_DOI_TUONG) As ArrayList
        Dim Ds_Du_lieu As New ArrayList
        Dim Du_lieu As XL_DU_LIEU
        For Each Tap_tin As FileInfo In Thu_muc.GetFiles
            Du_lieu = Khoi_tao(Tap_tin, Doi_tuong)
            If Not Du_lieu Is Nothing Then
                Ds_Du_lieu.Add(Du_lieu)
            End If
        Next
        Return Ds_Du_lieu
    End Function

    ''' <summary>
    ''' Doi_tuong and Loai are set here after construction rather than by the constructor, so an
    ''' instance created with New directly has both unset.
    ''' </summary>
    Public Shared Function Khoi_tao(ByVal Tap_tin As FileInfo, ByVal Doi_tuong As XL_DOI_TUONG) As XL_DU_LIEU
        Dim Ketqua As XL_DU_LIEU = Nothing

        Ketqua = Tao_du_lieu(Tap_tin)

        If Not Ketqua Is Nothing Then
            Ketqua.Doi_tuong_cuc_bo = Doi_tuong
            Ketqua.Loai_cuc_bo = Loai_du_lieu(Tap_tin)
        End If

        Return Ketqua
    End Function

    Protected Shared Function Tao_du_lieu(ByVal Tap_tin As FileInfo) As XL_DU_LIEU
        Dim Ketqua As XL_DU_LIEU = Nothing
        Dim Ten_loai As String = Loai_du_lieu(Tap_tin)
        Dim Lop_du_lieu As XL_LOP_DOI_TUONG = XL_LOP_DOI_TUONG.Tim_lop_doi_tuong(Ten_loai, Nothing)
        ' If no class is registered for the type, a message is shown and the base class XL_DU_LIEU
        ' is used instead, so the file still appears with default behaviour.
        If Lop_du_lieu Is Nothing Then
            Lop_du_lieu = New XL_LOP_DOI_TUONG(GetType(XL_DU_LIEU))
            MsgBox("Chưa khởi động lớp dữ liệu XL_" & Ten_loai)
        End If
        ' The only argument is the FileInfo, matching New(ByVal Tap_tin As FileInfo), so a class
        ' found for a type must accept the same single argument.
        Dim Tham_so(0 To 0) As Object
        Tham_so(0) = Tap_tin
        Ketqua = Lop_du_lieu.Doi_tuong_moi(Tham_so)
        Return Ketqua
    End Function

    ''' <summary>
    ''' The upper-cased name and extension are tested in order and the first match wins. For
    ''' example, "Thao_luan.htm" gives THAO_LUAN and "phim1.wmv" gives PHIM, but "clip.wmv" gives
    ''' DU_LIEU because WMV needs PHIM in the name.
    ''' </summary>
    Protected Shared Function Loai_du_lieu(ByVal Tap_tin As FileInfo) As String
        Dim Ketqua As String
        Dim Ten As String = Tap_tin.Name.ToUpper.Trim
        Dim Phan_mo_rong As String = Tap_tin.Extension.ToUpper.Trim
        If Phan_mo_rong = ".HTML" Or Phan_mo_rong = ".HTM" Then
            Ketqua = "HTML"
            If Ten.Contains("THAO_LUAN") Then
                Ketqua = "THAO_LUAN"
            End If
        ElseIf Ten.Contains("PHIM") And Phan_mo_rong = ".WMV" Then
            Ketqua = "PHIM"
        ElseIf Phan_mo_rong = ".XML" Then
            Ketqua = "XML"
            If Ten.Contains("HOAT_DONG") Then
                Ketqua = "HOAT_DONG"
            End If
        ElseIf Phan_mo_rong = ".DOC" Then
            Ketqua = "WORD"
        ElseIf Phan_mo_rong = ".XLS" Then
            Ketqua = "EXCEL"
        ElseIf Phan_mo_rong = ".PDF" Then
            Ketqua = "PDF"
        ElseIf Phan_mo_rong = ".ZIP" Or Phan_mo_rong = ".RAR" Then
            Ketqua = "ZIP"
        ElseIf Phan_mo_rong <> "" AndAlso ".WMF.JPG.BMP.GIF.ICO.PNG.CDR.AI.INDD.".Contains(Phan_mo_rong & ".") Then
            Ketqua = "HINH"
        Else
            Ketqua = "DU_LIEU"
        End If
        Return Ketqua
    End Function

    ''' <summary>
    ''' Each entry pairs a caption with the name of a public Sub of this object (Xl_Ghi, Xl_Khac),
    ''' and entries are separated by "//". TH_THUC_DON_DONG.Khoi_tao receives this string together
    ''' with Me.
    ''' </summary>
    Protected Overridable Function Chuoi_thuc_don_dong_du_lieu() As String
        Dim Ketqua As String
        Ketqua = "Ghi dữ liệu " & Duong_dan & ",Xl_Ghi"
        Ketqua &= "//Xử lý khác...,Xl_Khac"
        Return Ketqua
    End Function
    Protected Function Thuc_don_dong() As ContextMenuStrip
        Dim Ketqua As ContextMenuStrip
        Ketqua = TH_THUC_DON_DONG.Khoi_tao(Chuoi_thuc_don_dong_du_lieu, Me)
        Return Ketqua
    End Function
    Public Overridable Sub Xl_Ghi()
        ' Relies on Doi_tuong, which is set only by the shared Khoi_tao.
        Me.Doi_tuong.Ghi("")
    End Sub
    Public Overridable Sub Xl_Khac()
        MsgBox("Sè thực hiện sau")
    End Sub
    ''' <summary>
    ''' Bắn ra sự kiện thể hiện dữ liệu nếu đối tượng chưa có
    ''' </summary>
    Public Delegate Sub Chon_du_lieuEventHandler(ByVal Du_lieu As XL_DU_LIEU)
    Public Shared Event Chon_du_lieu As Chon_du_lieuEventHandler

    Protected Th_Bieu_tuong As Control
    Protected Mh_Noi_dung As Form
    ''' <summary>
    ''' A menu passed in replaces the default one. Tag points back to this item so handlers can
    ''' recover it from the control. Each call builds a new control and overwrites Th_Bieu_tuong.
    ''' </summary>
    Public Overridable Function The_hien_bieu_tuong(Optional ByVal Tdd As ContextMenuStrip = Nothing) As Control
        Dim Ketqua As Control
        Ketqua = Tao_bieu_tuong()
        Ketqua.Text = Me.Ten
        Ketqua.Tag = Me
        Ketqua.Dock = DockStyle.Left
        If Tdd Is Nothing Then
            Ketqua.ContextMenuStrip = Thuc_don_dong()
        Else
            Ketqua.ContextMenuStrip = Tdd
        End If
        Th_Bieu_tuong = Ketqua
        ' The handler is overridable, so a subclass can change what a click does without rewiring
        ' the event.
        AddHandler Ketqua.Click, AddressOf Xl_Bien_co_chon_du_lieu
        Return Ketqua
    End Function
    Protected Overridable Function Tao_bieu_tuong() As Control
        Dim Ketqua As New Button
        Dim Ghi_chu As New ToolTip
        Ghi_chu.SetToolTip(Ketqua, Me.Ten)
        Return Ketqua
    End Function
    ''' <summary>
    ''' The filter keeps the original extension. Passing True to CopyTo overwrites an existing
    ''' target, and Cancel does nothing.
    ''' </summary>
    Protected Overridable Sub Xl_Bien_co_chon_du_lieu(ByVal Dt As Object, ByVal Bc As EventArgs)
        Dim Hop_thoai As New SaveFileDialog
        With Hop_thoai
            .Filter = "Tập tin (*" & Me.Tap_tin.Extension & ")|*" & Me.Tap_tin.Extension
            .FileName = Me.Tap_tin.Name
            .CheckPathExists = True
            .Title = "Lưu ra tập tin"
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                Me.Tap_tin.CopyTo(Hop_thoai.FileName, True)
            End If
        End With
    End Sub

    Protected Kich_thuoc_man_hinh_noi_dung_cuc_bo As System.Drawing.Size
    Public Overridable Function Man_hinh() As Form
        Dim Ketqua As New Form
        Ketqua.MaximizeBox = True
        Ketqua.Size = Kich_thuoc_man_hinh_noi_dung()
        Ketqua.Controls.Add(The_hien_noi_dung)
        Return Ketqua
    End Function
    ''' <summary>
    ''' The size is computed once and cached, with Size.Empty meaning "not yet computed". For
    ''' example, "800,600" gives 800×600, while "abc,1" fails in CInt and falls back to 600×500 with
    ''' a message. "800" splits into one part, so the result stays Empty and is worked out again on
    ''' the next call.
    ''' </summary>
    Protected Overridable Function Kich_thuoc_man_hinh_noi_dung() As Size
        Dim Ketqua As Size = Kich_thuoc_man_hinh_noi_dung_cuc_bo
        If Ketqua = Size.Empty Then
            Dim Chuoi_man_hinh_noi_dung As String
            Dim Kich_thuoc_mang As String()
            'Lưu trữ cả khuôn khổ và kích thước
            Chuoi_man_hinh_noi_dung = Me.Doi_tuong.Chuoi_man_hinh_noi_dung_du_lieu
            If Not Chuoi_man_hinh_noi_dung = "" Then
                Try
                    Kich_thuoc_mang = Chuoi_man_hinh_noi_dung.Split(New Char() {","c}, StringSplitOptions.None)
                    If Kich_thuoc_mang.Length = 2 Then
                        Ketqua = New Size(CInt(Kich_thuoc_mang(0)), CInt(Kich_thuoc_mang(1)))
                    End If
                Catch Loi As Exception
                    Ketqua = New Size(600, 500)
                    MsgBox("Lỗi hệ thống về màn hình nội dung " & Me.Doi_tuong.Ten)
                End Try
            Else
                Ketqua = New Size(600, 500)
            End If
            Kich_thuoc_man_hinh_noi_dung_cuc_bo = Ketqua
        End If
        Return Ketqua
    End Function
    Protected Th_Noi_dung As Control
    Public Overridable Function The_hien_noi_dung() As Control
        Dim Ketqua As Control
        Ketqua = Tao_the_hien_noi_dung()
        ' Tag links the content control back to this item, as it does for the icon.
        Ketqua.Tag = Me
        Ketqua.Dock = DockStyle.Fill
        Th_Noi_dung = Ketqua
        Return Ketqua
    End Function
    ''' <summary>
    ''' By default the content is an empty auto-sized Label, and subclasses override this to show
    ''' real content.
    ''' </summary>
    Protected Overridable Function Tao_the_hien_noi_dung() As Control
        Dim Ketqua As New Label
        Ketqua.AutoSize = True
        Return Ketqua
    End Function


End Class
