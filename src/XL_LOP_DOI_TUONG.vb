' Keeps a shared registry of entries, one per registered Type, and derives from it a class tree,
' link lists and WinForms views. Khoi_tao is the way to register: it returns the existing entry
' for a Type or creates and appends one, while New alone adds nothing. Roots and child lists come
' from IsSubclassOf checks over the whole registry. A child's Cha is set only when its parent's
' Danh_sach_con is first built, so Tap_hop_cha and name searches depend on the tree having been
' read from the roots down. Forward links spread to every descendant and leave a matching reverse
' link on the target, and the tree and list views keep each entry in its node's or item's Tag.
Imports LUU_TRU.Cay_xu_ly
Imports LUU_TRU.Chuoi_ky_tu
Imports LUU_TRU.Xu_ly_chuoi
Imports LUU_TRU.Pt_mo_rong_cay
Imports LUU_TRU.Du_lieu_chuoi

Imports LUU_TRU.LT_TAP_TIN
Imports LUU_TRU.LT_duong_dan


Public Class XL_LOP_DOI_TUONG
    ''' <summary>
    ''' Shared by all entries: it holds the last TreeView filled by Xuat_danh_sach and is replaced
    ''' on each call.
    ''' </summary>
    Protected Shared Th_Cay As TreeView
    Protected Th_ds As ListView
    ''' <summary>
    ''' Kept in registration order. Every lookup, root test and child build scans this list in full,
    ''' and duplicates are kept out only when entries are added through Khoi_tao.
    ''' </summary>
    Public Shared Danh_sach_lop_doi_tuong As New ArrayList

    ''' <summary>
    ''' The lookup compares Type references, so two calls with the same Type return the same entry;
    ''' a new entry goes to the end of the registry.
    ''' </summary>
    Public Shared Function Khoi_tao(ByVal Lop As Type) As XL_LOP_DOI_TUONG
        Dim Kq As XL_LOP_DOI_TUONG = Tim_lop_doi_tuong(Lop)
        If Kq Is Nothing Then Kq = Tao_lop_doi_tuong(Lop)
        Return Kq
    End Function

    Protected Shared Function Tao_lop_doi_tuong(ByVal Lop As Type) As XL_LOP_DOI_TUONG
        Dim Kq As New XL_LOP_DOI_TUONG(Lop)
        Danh_sach_lop_doi_tuong.Add(Kq)
        Return Kq
    End Function

    ''' <summary>
    ''' Does not register the entry, so it is absent from searches and root lists, though its
    ''' Danh_sach_con still scans the registry.
    ''' </summary>
    Public Sub New(ByVal L As Type)
        Lop_cuc_bo = L
    End Sub

    ' danh sach goc

    Public Shared Function Danh_sach_goc() As ArrayList
        ' Keeps registration order and recomputes La_goc for each entry, which itself scans the
        ' whole registry.
        Dim Kq As New ArrayList
        For Each Lopdoituong As XL_LOP_DOI_TUONG In Danh_sach_lop_doi_tuong
            If Lopdoituong.La_goc Then Kq.Add(Lopdoituong)
        Next
        Return Kq
    End Function

    ''' <summary>
    ''' True when no other registered Type is a base of this one. IsSubclassOf is false for the Type
    ''' itself, so comparing with itself never clears it, and a class whose bases are all
    ''' unregistered counts as a root. It is computed afresh on every read.
    ''' </summary>
    Public ReadOnly Property La_goc() As Boolean
        Get
            Dim Kq As Boolean = True
            For Each Lopdoituong As XL_LOP_DOI_TUONG In Danh_sach_lop_doi_tuong
                If Lop.IsSubclassOf(Lopdoituong.Lop) Then
                    Kq = False
                End If
            Next
            Return Kq
        End Get
    End Property

    Protected La_goc_cuc_bo As Boolean = False
    ' ------------------
    Protected Lop_cuc_bo As Type
    Public Overridable ReadOnly Property Lop() As Type
        Get
            Dim Kq As Type = Lop_cuc_bo
            Return Kq
        End Get
    End Property

    Protected Ten_cuc_bo As String
    Public Overridable ReadOnly Property Ten() As String
        Get
            ' Replace strips every occurrence of XL_, not only a leading one: XL_NOI_DUNG gives
            ' NOI_DUNG.
            Return Lop.Name.Replace("XL_", "")
        End Get
    End Property

    ' Tiem kiem dối tượng
    Public Shared Function Tim_lop_doi_tuong(ByVal Lop As Type) As XL_LOP_DOI_TUONG
        Dim Kq As XL_LOP_DOI_TUONG = Nothing
        For Each Lopdoituong As XL_LOP_DOI_TUONG In Danh_sach_lop_doi_tuong
            If Lopdoituong.Lop Is Lop Then
                Kq = Lopdoituong
                Exit For
            End If
        Next
        Return Kq

    End Function

    ' Tìm tên 
    Public Shared Function Tim_lop_doi_tuong(ByVal Ten As String, Optional ByVal Danh_sach As ArrayList = Nothing) As XL_LOP_DOI_TUONG
        ' Walks each listed entry and its child tree depth-first and returns the first name match
        ' or Nothing. With the default list every registered entry is a starting point, and each
        ' Tim call builds child lists as it goes, setting Cha on the children it finds.
        Dim Kq As XL_LOP_DOI_TUONG = Nothing
        Dim Loptim As XL_LOP_DOI_TUONG

        If Danh_sach Is Nothing Then Danh_sach = Danh_sach_lop_doi_tuong

        For Each Loptim In Danh_sach
            Kq = Loptim.Tim(Ten)
            If Kq IsNot Nothing Then
                Exit For
            End If
        Next
        Return Kq

    End Function

   

    ''' <summary>
    ''' Pre-order search: this entry first, then each child's subtree in Danh_sach_con order,
    ''' stopping at the first hit. Reading Danh_sach_con here may build and cache child lists.
    ''' </summary>
    Public Function Tim(ByVal Ten_can_tim As String) As XL_LOP_DOI_TUONG
        Dim Kq As XL_LOP_DOI_TUONG = Nothing
        If Me.Ten = Ten_can_tim Then
            Kq = Me
        Else
            For Each Doi_tuong_tim As XL_LOP_DOI_TUONG In Danh_sach_con
                Kq = Doi_tuong_tim.Tim(Ten_can_tim)
                If Kq IsNot Nothing Then
                    Exit For
                End If
            Next
        End If
        Return Kq
    End Function

    '-----------------
    Protected Danh_sach_con_cuc_bo As ArrayList
    ''' <summary>
    ''' Built once and cached, so classes registered after the first read never show up as children.
    ''' The build also sets Cha on each child, which leaves Cha as Nothing until the parent's list
    ''' has been read; a non-root's list is cached only once its Cha is set.
    ''' </summary>
    Public Overridable ReadOnly Property Danh_sach_con() As ArrayList
        Get
            Dim Kq As ArrayList = Danh_sach_con_cuc_bo
            If Kq Is Nothing Then
                Kq = New ArrayList
                For Each Lopdoituong As XL_LOP_DOI_TUONG In Danh_sach_lop_doi_tuong
                    If Kiem_tra_bo_sung_con(Lopdoituong) Then
                        Kq.Add(Lopdoituong)
                        Lopdoituong.Cha_cuc_bo = Me
                    End If
                Next
                If La_goc OrElse Not Cha Is Nothing Then Danh_sach_con_cuc_bo = Kq
            End If
            Return Kq
        End Get
    End Property

    ''' <summary>
    ''' A class is accepted only if its nearest registered base is this entry. For example, with A,
    ''' B:A and C:B registered, C is a child of B, not of A. Any registered base outside Tap_hop_cha
    ''' rejects it. So until the parent's Danh_sach_con has been read, the ancestors are missing from
    ''' Tap_hop_cha and deeper classes get rejected.
    ''' </summary>
    Protected Function Kiem_tra_bo_sung_con(ByVal Con As XL_LOP_DOI_TUONG) As Boolean
        Dim Kq As Boolean = Con.Lop.IsSubclassOf(Lop)
        If Kq Then
            For Each Lopdoituong As XL_LOP_DOI_TUONG In Danh_sach_lop_doi_tuong
                If Not Tap_hop_cha.IndexOf(Lopdoituong) >= 0 _
                   AndAlso Con.Lop.IsSubclassOf(Lopdoituong.Lop) Then
                    Kq = False
                    Exit For
                End If
            Next
        End If
        Return Kq
    End Function

    ''' <summary>
    ''' Chain from this entry up through Cha: if C's Cha is B and B's Cha is A, C gives [C, B, A].
    ''' Its length depends on which Cha links have been set so far.
    ''' </summary>
    Public Function Tap_hop_cha() As ArrayList
        Dim Kq As New ArrayList
        Kq.Add(Me)
        If Cha IsNot Nothing Then Kq.AddRange(Cha.Tap_hop_cha)
        Return Kq
    End Function

   
   

    '-----------------------
    Protected Cha_cuc_bo As XL_LOP_DOI_TUONG
    Public Overridable ReadOnly Property Cha() As XL_LOP_DOI_TUONG
        Get
            Dim Kq As XL_LOP_DOI_TUONG = Cha_cuc_bo
            Return Kq
        End Get
    End Property


    '------------------------
    Protected Danh_sach_lien_ket_thuan_cuc_bo As New ArrayList
    Public Overridable ReadOnly Property Danh_sach_lien_ket_thuan() As ArrayList
        Get
            Return Danh_sach_lien_ket_thuan_cuc_bo
        End Get
    End Property

    ''' <summary>
    ''' Returns only the entries actually added. Already linked ones are skipped, so passing the
    ''' same list a second time returns an empty list.
    ''' </summary>
    Public Function Bo_sung_lien_ket_thuan(ByVal Danh_sach As ArrayList) As ArrayList
        Dim Kq As New ArrayList
        For Each Lien_ket_thuan As XL_LOP_DOI_TUONG In Danh_sach
            If Bo_sung_lien_ket_thuan(Lien_ket_thuan) Then
                Kq.Add(Lien_ket_thuan)
            End If
        Next
        Return Kq
    End Function

    ''' <summary>
    ''' The link goes on this entry and, through the loop, on each descendant; a descendant that
    ''' already has Lkt ends that branch because its own check fails. For each entry that accepts
    ''' the link, Lkt and all of Lkt's descendants record that entry as a reverse link.
    ''' </summary>
    Public Function Bo_sung_lien_ket_thuan(ByVal Lkt As XL_LOP_DOI_TUONG) As Boolean
        Dim Kq As Boolean = Kiem_tra_bo_sung_lien_ket_thuan(Lkt)
        If Kq Then
            Danh_sach_lien_ket_thuan.Add(Lkt)
            Lkt.Bo_sung_lien_ket_nghich(Me)
            For Each Con As XL_LOP_DOI_TUONG In Danh_sach_con
                Con.Bo_sung_lien_ket_thuan(Lkt)
            Next
        End If
        Return Kq
    End Function

    Protected Function Kiem_tra_bo_sung_lien_ket_thuan(ByVal Lkt As XL_LOP_DOI_TUONG) As Boolean
        Dim Kq As Boolean
        ' Duplicate test by reference; true means Lkt is not linked yet.
        Kq = Danh_sach_lien_ket_thuan.IndexOf(Lkt) < 0
        Return Kq
    End Function


    Protected Danh_sach_lien_ket_nghich_cuc_bo As New ArrayList
    Public Overridable ReadOnly Property Danh_sach_lien_ket_nghich() As ArrayList
        Get
            Return Danh_sach_lien_ket_nghich_cuc_bo
        End Get
    End Property

    ''' <summary>
    ''' Appends without a duplicate check and repeats the same reverse link on every descendant,
    ''' using Danh_sach_con as it stands at the time of the call.
    ''' </summary>
    Protected Sub Bo_sung_lien_ket_nghich(ByVal Lkn As XL_LOP_DOI_TUONG)
        Danh_sach_lien_ket_nghich.Add(Lkn)
        For Each Doi_tuong As XL_LOP_DOI_TUONG In Danh_sach_con
            Doi_tuong.Bo_sung_lien_ket_nghich(Lkn)
        Next
    End Sub

    ' Khoi tao đối tượng thuộc loại này từ
    Public Function Doi_tuong_moi(Optional ByVal Tham_so() As Object = Nothing) As Object
        Dim Kq As Object = Nothing
        Try
            ' Activator picks the constructor that matches Tham_so, and with Nothing the
            ' parameterless one is used. Any failure, including no matching constructor or an
            ' exception inside it, shows a message and returns Nothing, so callers must check the
            ' result.
            Kq = Activator.CreateInstance(Lop, Tham_so)
        Catch ex As Exception
            MsgBox("Lỗi tạo đối tượng thuộc  loại " & Ten)
        End Try
        Return Kq
    End Function
    '-----------------------
    ' Thuc don 
    Protected Overridable Function Chuoi_chuc_nang() As String
        ' Entries are separated by // and each is a label, a comma, then the name of one of the
        ' Xl_ methods declared below.
        Dim Kq As String = ""
        Kq &= "Tạo MBook từ thư mục( nhiều cấp),Xl_Tao_MBook_thu_muc_nhieu_cap"
        Kq &= "//Tạo MBook từ thư mục( đúng 1 cấp),Xl_Tao_MBook_thu_muc_1_cap"
        Kq &= "//Tạo danh sách MBook  từ thư mục cha ,Xl_Tao_MBook_thu_muc_nhieu_cha"
        Return Kq
    End Function

   

    Public Overridable Function Chuoi_thuc_don_dong() As String
        Dim Kq As String = ""
        Kq &= "Bổ sung liên kết thuận,Xl_Bo_sung_lien_ket_thuan"
        Return Kq
    End Function


    Private Thuc_don_dong_cuc_bo As ContextMenuStrip
    Public Overridable Property Thuc_don_dong() As ContextMenuStrip
        Get
            ' The menu is built on first read and cached. Khoi_dong_thuc_don_dong returns Nothing
            ' here, so the field stays empty and the builder runs on every read until a subclass
            ' returns a menu or the setter assigns one.
            Dim Kq As ContextMenuStrip = Thuc_don_dong_cuc_bo
            If Kq Is Nothing Then
                Kq = Khoi_dong_thuc_don_dong()
                Thuc_don_dong_cuc_bo = Kq
            End If
            Return Kq
        End Get
        Set(ByVal value As ContextMenuStrip)
            Thuc_don_dong_cuc_bo = value
        End Set
    End Property

    Protected Overridable Function Khoi_dong_thuc_don_dong() As ContextMenuStrip
        Dim Kq As ContextMenuStrip = Nothing

        Return Kq
    End Function

    Public Overridable Sub Xl_Bo_sung_lien_ket_thuan()
    End Sub


    Public Overridable Sub Xl_Tao_MBook_thu_muc_nhieu_cap()
        MsgBox("Tạo MBook từ thư mục( nhiều cấp) của " & Ten)
    End Sub

    Public Overridable Sub Xl_Tao_MBook_thu_muc_1_cap()
        MsgBox("Tạo MBook từ thư mục( 1 cấp) của " & Ten)
    End Sub

    


    Public Overridable Sub Xl_Tao_MBook_thu_muc_nhieu_cha()
        MsgBox("Tạo dnha sách MBook từ thư mục cha  của " & Ten)
    End Sub

    ' Xuat danh sach
    Public Shared Sub Xuat_danh_sach(ByVal Cay As TreeView, _
                                  Optional ByVal Danh_sach As ArrayList = Nothing, _
                                  Optional ByVal Co_con As Boolean = True, _
                                  Optional ByVal Co_lien_ket_thuan As Boolean = False, _
                                  Optional ByVal Co_lien_ket_nghich As Boolean = False, _
                                  Optional ByVal Tdd As ContextMenuStrip = Nothing)

        ' With no list given the roots are shown, each expanding into its whole subtree when
        ' Co_con is set. Existing nodes are cleared first, so repeated calls replace the tree's
        ' content rather than append to it.
        If Danh_sach Is Nothing Then Danh_sach = Danh_sach_goc()
        Cay.Tag = Danh_sach
        Cay.Nodes.Clear()
        Th_Cay = Cay
        For Each Doi_tuong As XL_LOP_DOI_TUONG In Danh_sach
            Cay.Nodes.Add(Doi_tuong.The_hien_nut(Co_con, Co_lien_ket_thuan, Co_lien_ket_nghich, Tdd))
        Next
    End Sub

    ' Hien thi lop doi tuong
    Public Overridable Sub Xuat(ByVal Cay As TreeView, _
                                Optional ByVal Co_con As Boolean = True, _
                                Optional ByVal Co_lien_ket_thuan As Boolean = False, _
                                Optional ByVal Co_lien_ket_nghich As Boolean = False, _
                                Optional ByVal Tdd As ContextMenuStrip = Nothing)
        ' Wraps this entry in a one-item list so the tree shows it as the only top node.
        Dim Danh_sach As New ArrayList
        Danh_sach.Add(Me)
        Xuat_danh_sach(Cay, Danh_sach, Co_con, Co_lien_ket_thuan, Co_lien_ket_nghich, Tdd)
    End Sub

    ' Cây
    Public Overridable Function Cay(Optional ByVal Co_con As Boolean = True, _
                                Optional ByVal Co_lien_ket_thuan As Boolean = False, _
                                Optional ByVal Co_lien_ket_nghich As Boolean = False, _
                                Optional ByVal Tdd As ContextMenuStrip = Nothing) As TreeView
        ' The returned TreeView is new and not yet placed on any form.
        Dim Cay_Kq As New TreeView
        Xuat(Cay_Kq, Co_con, Co_lien_ket_thuan, Co_lien_ket_nghich, Tdd)
        Return Cay_Kq
    End Function

    ' Hiển thi nút
    ' Nếu theo dõi thay đổi của Nút, sẽ cập nhật cho đối tượng được gán với nút
    Protected Th_nut As TreeNode
    Public Overridable Function The_hien_nut(Optional ByVal Co_con As Boolean = True, _
                                Optional ByVal Co_lien_ket_thuan As Boolean = False, _
                                Optional ByVal Co_lien_ket_nghich As Boolean = False, _
                                Optional ByVal Tdd As ContextMenuStrip = Nothing) As TreeNode
        ' Each node carries its entry in Tag. Th_nut keeps only the node from the latest call,
        ' since the same entry can appear several times in one tree.
        Dim Nut_kq As New TreeNode(Ten)
        Nut_kq.Tag = Me
        Th_nut = Nut_kq
        ' A passed menu goes on every node of the subtree; otherwise each node gets its own
        ' entry's Thuc_don_dong, which may be Nothing.
        If Tdd Is Nothing Then
            Nut_kq.ContextMenuStrip = Thuc_don_dong
        Else
            Nut_kq.ContextMenuStrip = Tdd
        End If

        If Co_con Then
            For Each Con As XL_LOP_DOI_TUONG In Danh_sach_con
                Nut_kq.Nodes.Add(Con.The_hien_nut(Co_con, Co_lien_ket_thuan, Co_lien_ket_nghich, Tdd))
            Next
        End If

        ' Forward links take precedence, and reverse links appear directly only when forward links
        ' are off. Link nodes never expand children, and a forward-link node may show its own
        ' reverse links while a reverse-link node shows nothing more, so nesting stops two levels
        ' down. With A linked forward to B and both flags on, A's node holds B, and B's node holds
        ' A as a leaf among its reverse links.
        If Co_lien_ket_thuan Then
            For Each Lk_thuan As XL_LOP_DOI_TUONG In Danh_sach_lien_ket_thuan
                Nut_kq.Nodes.Add(Lk_thuan.The_hien_nut(False, False, Co_lien_ket_nghich, Tdd))
            Next
        ElseIf Co_lien_ket_nghich Then
            For Each Lk_nghich As XL_LOP_DOI_TUONG In Danh_sach_lien_ket_nghich
                Nut_kq.Nodes.Add(Lk_nghich.The_hien_nut(False, Co_lien_ket_thuan, False, Tdd))
            Next
        End If


        Return Nut_kq
    End Function
    Public Shared Sub Xuat_danh_sach(ByVal Th As ListView, _
                              ByVal Danh_sach As ArrayList, _
                              Optional ByVal Tdd As ContextMenuStrip = Nothing)
        ' Clears existing items first, keeps the list in Th.Tag and adds one item per entry in
        ' list order.
        Th.Items.Clear()
        Th.Tag = Danh_sach
        For Each Dp As XL_LOP_DOI_TUONG In Danh_sach
            Th.Items.Add(Dp.The_hien_thanh_phan(Tdd))
        Next
    End Sub

    ' Danh sach đối tượng gốc
    Public Shared Function The_hien_danh_sach(ByVal Danh_sach As ArrayList, _
                                              Optional ByVal Tdd As ContextMenuStrip = Nothing) As ListView
        ' Returns a new ListView not yet placed on any form.
        Dim Kq As New ListView
        Xuat_danh_sach(Kq, Danh_sach, Tdd)
        Return Kq
    End Function


    ' Nếu theo dõi thay đổi của Nút, sẽ cập nhật cho đối tượng được gán với nút
    Protected Th_Tp As ListViewItem
    Public Overridable Function The_hien_thanh_phan(Optional ByVal Tdd As ContextMenuStrip = Nothing) As ListViewItem
        ' Item text is Ten and Tag is the entry; Th_Tp keeps only the latest item.
        Dim Tp_Kq As New ListViewItem(Ten)
        Tp_Kq.Tag = Me
        Th_Tp = Tp_Kq
        Return Tp_Kq
    End Function

End Class
