' Wraps each XML element of a loaded document in an object, and the objects form a tree of parents
' and children. Each object can also hold forward links to other objects found by code, backward
' links built from those, CDATA content sections, and data files kept in a folder derived from its
' place in the tree. A root comes from an XML file, from a folder hierarchy in which each folder
' holding Doi_tuong.xml becomes a node, or is created empty; Khoi_tao builds the object for the
' root element, whose constructor builds every usable child at once, and then registers it in the
' shared root list that code lookups and searches walk. Edits change the XML in place and mark
' removals instead of deleting them, so Ghi can write the root element back out. The same objects
' appear as tree nodes, menu items and buttons that report selection through shared events, and a
' per-object context menu calls their public Xl_ methods by name through reflection.
Imports System.Xml
Imports LUU_TRU
Public Class XL_DOI_TUONG
    Implements DT_DOI_TUONG

#Region "Thể hiện  đối tượng"
    ''' <summary>
    ''' Shared, so a handler subscribed once hears the button clicks of every instance and gets the
    ''' clicked object as its argument.
    ''' </summary>
    Public Shared Event Chon_bieu_tuong(ByVal Doi_tuong As XL_DOI_TUONG)
    Protected Th_Bieu_tuong As Control

    ''' <summary>
    ''' With Duy_nhat left at True the container is emptied first, so it ends up holding only this
    ''' button; False appends the button next to the controls already there.
    ''' </summary>
    Public Sub Xuat_bieu_tuong(ByVal Th As Control, Optional ByVal Duy_nhat As Boolean = True)
        If Duy_nhat Then Th.Controls.Clear()
        Th.Controls.Add(The_hien_Bieu_tuong)
    End Sub

    ''' <summary>
    ''' Thể hiện biểu tượng
    ''' </summary>
    Public Function The_hien_Bieu_tuong() As Control
        ' A new button is built on each call, and its text is the Ten value at that moment, so a
        ' later rename does not change buttons already shown.
        Dim Bieu_tuong As Button
        Bieu_tuong = New Button
        Bieu_tuong.Text = Me.Ten
        Bieu_tuong.AutoSize = True
        Bieu_tuong.Dock = DockStyle.Left
        Bieu_tuong.Tag = Me

        ' The handler is bound to this instance, so Chon_bieu_tuong always reports the object that
        ' made the button, not whatever Tag might later hold.
        AddHandler Bieu_tuong.Click, AddressOf Xl_Bien_co_chon_bieu_tuong

        Return Bieu_tuong
    End Function
    Private Sub Xl_Bien_co_chon_bieu_tuong(ByVal Dt As Object, ByVal Bc As System.EventArgs)
        RaiseEvent Chon_bieu_tuong(Me)
    End Sub
#End Region

#Region "Biến cố chọn nút"
    ''' <summary>
    ''' A single tree selection raises both events, Chon_nut first and then Chon_doi_tuong, with the
    ''' same object.
    ''' </summary>
    Public Shared Event Chon_doi_tuong(ByVal Doi_tuong As XL_DOI_TUONG)
    Public Shared Event Chon_nut(ByVal Doi_tuong As XL_DOI_TUONG)

    ''' <summary>
    ''' Fills a tree with one top node per object in Danh_sach; the flags and the optional menu pass
    ''' unchanged to The_hien_nut for each root, which recurses from there.
    ''' </summary>
    Public Shared Sub Xuat(ByVal Cay As TreeView, ByVal Danh_sach As ArrayList, Optional ByVal Co_con As Boolean = True, Optional ByVal Co_lien_ket_thuan As Boolean = False, Optional ByVal Co_lien_ket_nghich As Boolean = False, Optional ByVal Tdd As ContextMenuStrip = Nothing)
        Dim Nut_goc As XL_DOI_TUONG

        ' The list is kept in the tree's Tag so code holding only the tree can get back the
        ' objects it shows.
        Cay.Tag = Danh_sach
        Cay.Nodes.Clear()

        For Each Nut_goc In Danh_sach
            Cay.Nodes.Add(Nut_goc.The_hien_nut(Co_con, Co_lien_ket_thuan, Co_lien_ket_nghich, Tdd))
        Next
        ' An empty list leaves the tree empty with no selection; otherwise the first root becomes
        ' the selected node and is opened one level.
        If Cay.Nodes.Count > 0 Then
            Cay.SelectedNode = Cay.Nodes.Item(0)
            Cay.Nodes.Item(0).Expand()
        End If
    End Sub
    ''' <summary>
    ''' Attached by Cay to every tree it builds, so selections in all such trees go through the same
    ''' shared events; the node's Tag holds the object put there by The_hien_nut.
    ''' </summary>
    Private Shared Sub Xl_Bien_co_chon_nut(ByVal Dt As Object, ByVal Bc As TreeViewEventArgs)

        Dim Nut As TreeNode
        Dim Doi_tuong As XL_DOI_TUONG
        Nut = Bc.Node
        Doi_tuong = Nut.Tag
        RaiseEvent Chon_nut(Doi_tuong)
        RaiseEvent Chon_doi_tuong(Doi_tuong)
    End Sub
    ''' <summary>
    ''' Runs after an in-place rename in a tree built by Cay: the edit is kept only if Kiem_tra_ten
    ''' accepts the new label, and otherwise the label reverts.
    ''' </summary>
    Private Shared Sub Xl_Bien_co_cap_nhat_nut(ByVal Dt As Object, ByVal Bc As NodeLabelEditEventArgs)
        Dim Nut As TreeNode
        Dim Doi_tuong As XL_DOI_TUONG
        Nut = Bc.Node
        Doi_tuong = Nut.Tag

        ' Bc.Label is Nothing when the user ends the edit without changing the text; Kiem_tra_ten
        ' then throws on Trim, and the Catch cancels the edit quietly.
        Try

            If Doi_tuong.Kiem_tra_ten(Bc.Label) Then
                ' Writing Ten goes through Thuoc_tinh, so the element's Ngay_cap_nhat is also set
                ' to today.
                Doi_tuong.Ten = Bc.Label
            Else
                Bc.CancelEdit = True
                MsgBox(Bc.Label & " là tên không hợp lệ")
            End If

        Catch ex As Exception
            Bc.CancelEdit = True
        End Try
    End Sub


    ''' <summary>
    ''' A name must not be blank after trimming. For a non-root it must also differ from every
    ''' sibling's Ten by exact, case-sensitive comparison; the object itself is skipped, so keeping
    ''' its own name passes.
    ''' </summary>
    Protected Overridable Function Kiem_tra_ten(ByVal Chuoi As String) As Boolean
        Dim Dt As XL_DOI_TUONG
        Kiem_tra_ten = (Not Chuoi.Trim() = "")
        If Kiem_tra_ten AndAlso Not La_goc Then
            For Each Dt In Cha.Danh_sach_con
                If Not Dt Is Me AndAlso Dt.Ten = Chuoi Then
                    Kiem_tra_ten = False
                    Exit For
                End If
            Next
        End If
    End Function
#End Region

#Region "Thể hiện cây"
    ''' <summary>
    ''' The most recent tree that Cay created for this object.
    ''' </summary>
    Protected Th_Cay As TreeView
    ''' <summary>
    ''' The most recent node The_hien_nut built for this object. Cap_nhat_the_hien_con and
    ''' Cap_Nhat_the_hien_xoa act only on it, so if the object is shown in several trees, only the
    ''' last one is updated.
    ''' </summary>
    Protected Th_nut As TreeNode

    ''' <summary>
    ''' Shows this object as a tree inside Th. An empty container gets a new editable tree filling
    ''' it; if its first control is already a tree, that tree is refilled; any other first control
    ''' leaves Th unchanged.
    ''' </summary>
    Public Overridable Sub Xuat_cay(ByVal Th As Control, Optional ByVal Co_con As Boolean = True, Optional ByVal Co_lien_ket_thuan As Boolean = False, Optional ByVal Co_lien_ket_nghich As Boolean = False, Optional ByVal Tdd As ContextMenuStrip = Nothing)
        Dim Cay, Cay_cu As TreeView

        If Th.Controls.Count = 0 Then
            Cay = Me.Cay(Co_con, Co_lien_ket_thuan, Co_lien_ket_nghich, Tdd)
            Cay.Dock = DockStyle.Fill
            Th.Controls.Add(Cay)
        ElseIf TypeOf (Th.Controls(0)) Is TreeView Then
            Cay_cu = CType(Th.Controls(0), TreeView)
            Me.Xuat(Cay_cu, Co_con, Co_lien_ket_thuan, Co_lien_ket_nghich, Tdd)
        End If
    End Sub

    ''' <summary>
    ''' Wraps this object in a one-item list so the shared list version can fill the tree with it as
    ''' the only root.
    ''' </summary>
    Public Overridable Sub Xuat(ByVal Cay As TreeView, Optional ByVal Co_con As Boolean = True, Optional ByVal Co_lien_ket_thuan As Boolean = False, Optional ByVal Co_lien_ket_nghich As Boolean = False, Optional ByVal Tdd As ContextMenuStrip = Nothing)
        Dim Danh_sach As ArrayList
        Danh_sach = New ArrayList

        Danh_sach.Add(Me)
        XL_DOI_TUONG.Xuat(Cay, Danh_sach, Co_con, Co_lien_ket_thuan, Co_lien_ket_nghich, Tdd)

    End Sub


    ''' <summary>
    ''' Builds a new tree with label editing on and the shared selection and rename handlers
    ''' attached, records it in Th_Cay, and fills it with this object as the root.
    ''' </summary>
    Public Overridable Function Cay(Optional ByVal Co_con As Boolean = True, Optional ByVal Co_lien_ket_thuan As Boolean = False, Optional ByVal Co_lien_ket_nghich As Boolean = False, Optional ByVal Tdd As ContextMenuStrip = Nothing) As TreeView
        Dim Cay_moi As TreeView
        Cay_moi = Nothing
        If Cay_moi Is Nothing Then
            Cay_moi = New TreeView
            Cay_moi.LabelEdit = True
            AddHandler Cay_moi.AfterSelect, AddressOf Xl_Bien_co_chon_nut
            AddHandler Cay_moi.AfterLabelEdit, AddressOf Xl_Bien_co_cap_nhat_nut
            Th_Cay = Cay_moi
        End If
        Me.Xuat(Cay_moi, Co_con, Co_lien_ket_thuan, Co_lien_ket_nghich, Tdd)
        Return Cay_moi
    End Function
    ''' <summary>
    ''' Builds the node for this object and, depending on the flags, its subtree. The node's Tag
    ''' holds the object so tree events can find it, and Th_nut remembers the node for later
    ''' updates.
    ''' </summary>
    Public Overridable Function The_hien_nut(Optional ByVal Co_con As Boolean = True, Optional ByVal Co_lien_ket_thuan As Boolean = False, Optional ByVal Co_lien_ket_nghich As Boolean = False, Optional ByVal Tdd As ContextMenuStrip = Nothing) As TreeNode
        Dim Kq As TreeNode
        Dim Nut_con, Nut_lien_ket_thuan, Nut_lien_ket_nghich As XL_DOI_TUONG

        Kq = Nothing
        If Kq Is Nothing Then

            Kq = New TreeNode(Ten)
            Kq.Tag = Me
            Th_nut = Kq

            ' Without an explicit menu, each node gets its object's own context menu, which
            ' Thuc_don_dong builds once and caches.
            If Tdd Is Nothing Then
                Kq.ContextMenuStrip = Me.Thuc_don_dong
            Else
                Kq.ContextMenuStrip = Tdd
            End If
            ' Children are rendered with the same flags, so a full subtree comes out when Co_con
            ' is True.
            If Co_con Then
                For Each Nut_con In Danh_sach_con
                    Kq.Nodes.Add(Nut_con.The_hien_nut(Co_con, Co_lien_ket_thuan, Co_lien_ket_nghich, Tdd))
                Next
            End If
            ' Linked objects are added as leaves, with all flags False, so links that point back
            ' into the tree cannot recurse without end. When both link flags are set, forward
            ' links win and backward links are not shown.
            If Co_lien_ket_thuan Then
                For Each Nut_lien_ket_thuan In Danh_sach_lien_ket_thuan
                    Kq.Nodes.Add(Nut_lien_ket_thuan.The_hien_nut(False, False, False, Tdd))
                Next
            ElseIf Co_lien_ket_nghich Then
                For Each Nut_lien_ket_nghich In Danh_sach_lien_ket_nghich
                    Kq.Nodes.Add(Nut_lien_ket_nghich.The_hien_nut(False, False, False, Tdd))
                Next
            End If
        End If

        Return Kq
    End Function
#End Region

#Region "Phân cấp đối tượng"

#Region "Cha và con"
    ''' <summary>
    ''' Set when a child is built from XML by Khoi_tao_con and when one is attached by Bo_sung_con;
    ''' Nothing marks a root.
    ''' </summary>
    Protected Cha_cuc_bo As XL_DOI_TUONG

    Public ReadOnly Property Cha() As XL_DOI_TUONG Implements DT_DOI_TUONG.Cha
        Get
            Return Cha_cuc_bo
        End Get
    End Property
    Public ReadOnly Property La_goc() As Boolean Implements DT_DOI_TUONG.La_goc
        Get
            Return (Cha Is Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Cached root of this object's tree; Khoi_tao sets it on roots and Khoi_tao_con copies the
    ''' parent's value to each child.
    ''' </summary>
    Protected Goc_cuc_bo As XL_DOI_TUONG
    Public ReadOnly Property Goc() As XL_DOI_TUONG Implements DT_DOI_TUONG.Goc
        Get
            Dim Kq As XL_DOI_TUONG
            Kq = Goc_cuc_bo
            ' Children built inside the root's constructor copy the parent's Goc_cuc_bo before
            ' Khoi_tao has set it, so they start with Nothing and find the root here on first read
            ' by walking up Cha; the result is then cached.
            If Kq Is Nothing Then
                If La_goc() Then
                    Kq = Me
                Else
                    Kq = Cha.Goc
                End If
                Goc_cuc_bo = Kq
            End If
            Return Kq

        End Get

    End Property


    ''' <summary>
    ''' Filled in the constructor, so the whole subtree exists as soon as an object is built; the
    ''' getter's lazy path only runs if this field has been left Nothing.
    ''' </summary>
    Protected Danh_sach_con_cuc_bo As ArrayList
    ''' <summary>
    ''' Position of this object's element among its parent's child elements, as counted by
    ''' Danh_sach_nut_con. The numeric codes in Ma_so_Phan_cap and Ma_so_MBook are built from it.
    ''' </summary>
    Protected Chi_so_nut_con As Integer = 0
    Public Overridable ReadOnly Property Danh_sach_con() As ArrayList Implements DT_DOI_TUONG.Danh_sach_con
        Get
            Dim Ket_qua As ArrayList
            Ket_qua = Danh_sach_con_cuc_bo
            If Ket_qua Is Nothing Then
                Ket_qua = Khoi_tao_danh_sach_con()
                Danh_sach_con_cuc_bo = Ket_qua
            End If
            Return Ket_qua
        End Get
    End Property

    ''' <summary>
    ''' Builds one object per child element that Kiem_tra_su_dung_nut accepts, in document order, so
    ''' elements marked Da_xoa or Cam_su_dung, or outside their date window, are left out. Elements
    ''' for which Khoi_tao_con returns Nothing are dropped.
    ''' </summary>
    Protected Overridable Function Khoi_tao_danh_sach_con() As ArrayList
        Dim Kq As ArrayList
        Dim Nut_con As System.Xml.XmlElement
        Dim Doi_tuong_con As XL_DOI_TUONG

        Kq = New ArrayList
        ''Thực hiện đệ qui khởi tạo tất cả 
        For Each Nut_con In Me.Danh_sach_nut_con
            If Kiem_tra_su_dung_nut(Nut_con) Then
                Doi_tuong_con = Me.Khoi_tao_con(Nut_con)
                If Not Doi_tuong_con Is Nothing Then
                    Kq.Add(Doi_tuong_con)
                End If
            End If
        Next
        Return Kq
    End Function

    ''' <summary>
    ''' A child element whose Ma_so contains this object's code is treated as owned and gets a new
    ''' object. Any other code is looked up among objects already registered. Example: parent "Sach"
    ''' with child code "Sach\Chương 1" creates a new object, while a child code that lacks "Sach"
    ''' resolves to an existing object.
    ''' </summary>
    Protected Overridable Function Khoi_tao_con(ByVal Nut_con As System.Xml.XmlElement) As XL_DOI_TUONG
        Dim Kq As XL_DOI_TUONG
        Dim Ma_so_con As String
        Kq = Nothing
        Ma_so_con = Nut_con.GetAttribute("Ma_so")

        If Ma_so_con.Contains(Ma_so) Then  ''Tao moi
            Kq = Tao_doi_tuong(Nut_con)
        Else
            ' Tim_doi_tuong searches only the roots already in Danh_sach_goc and their trees, so
            ' while a root is still being built its own objects cannot be found this way, and an
            ' unresolved code yields Nothing, which drops the child.
            Kq = Tim_doi_tuong(Ma_so_con)
        End If
        If Not Kq Is Nothing Then

            ' This overwrites Cha even on an object found by lookup, so a shared object now
            ' reports this object as its parent.
            Kq.Cha_cuc_bo = Me
            Kq.Goc_cuc_bo = Me.Goc_cuc_bo
            ' IndexOf searches the unfiltered element list, so elements skipped as unusable still
            ' take up positions; for example, the third element gets 2 even if the first is marked
            ' deleted.
            Kq.Chi_so_nut_con = Me.Danh_sach_nut_con.IndexOf(Nut_con)
        End If
        Return Kq
    End Function

    ''' <summary>
    ''' Returns this object followed by all its descendants in depth-first pre-order; a leaf gives a
    ''' list of one.
    ''' </summary>
    Public Overridable Function Tap_hop_con() As ArrayList Implements DT_DOI_TUONG.Tap_hop_con
        Dim Dt As XL_DOI_TUONG
        Tap_hop_con = New ArrayList()
        Tap_hop_con.Add(Me)
        For Each Dt In Danh_sach_con
            Tap_hop_con.AddRange(Dt.Tap_hop_con)
        Next
    End Function

#End Region

#Region "Bổ sung đối tượng gốc"
    ''' <summary>
    ''' Creates and registers a new root named Ten_goc (trimmed) of type Loai_goc, sets its base
    ''' folder to Tmcs, and creates its folder. It returns Nothing when the name is blank or already
    ''' used by a root, or when no class is registered for the type.
    ''' </summary>
    Public Shared Function Bo_sung_goc(ByVal Ten_goc As String, ByVal Loai_goc As String, Optional ByVal Tmcs As String = "") As XL_DOI_TUONG
        Dim Dt As XL_DOI_TUONG
        Dim Nut_goc As System.Xml.XmlElement

        Dt = Nothing
        Ten_goc = Ten_goc.Trim

        If Kiem_tra_bo_sung_goc(Ten_goc, Loai_goc) Then
            Nut_goc = Tao_nut_goc(Ten_goc, Loai_goc)
            Dt = Khoi_tao(Nut_goc)
            If Not Dt Is Nothing Then
                Dt.Thu_muc_co_so = Tmcs
                ' Duong_dan depends on Thu_muc_co_so, so the base folder must be set before the
                ' folder is created.
                LT_THU_MUC.Tao_thu_muc(Dt.Duong_dan)
            End If
        End If
        Return Dt
    End Function
    Public Shared Function Kiem_tra_bo_sung_goc(ByVal Ten_goc As String, ByVal Loai_goc As String) As Boolean
        Kiem_tra_bo_sung_goc = (Kiem_tra_ten_goc(Ten_goc) AndAlso Kiem_tra_loai_goc(Loai_goc))

    End Function
    ''' <summary>
    ''' The comparison against existing root names is exact and case-sensitive; Bo_sung_goc has
    ''' already trimmed the name, so a name of only spaces arrives here as empty and fails.
    ''' </summary>
    Protected Shared Function Kiem_tra_ten_goc(ByVal Ten_goc As String) As Boolean
        Dim Dt As XL_DOI_TUONG
        Kiem_tra_ten_goc = (Ten_goc <> "")

        If Kiem_tra_ten_goc Then
            For Each Dt In Danh_sach_goc
                If Dt.Ten = Ten_goc Then
                    Kiem_tra_ten_goc = False
                    Exit For
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' A root type is accepted only if XL_LOP_DOI_TUONG has a class registered under that element
    ''' name.
    ''' </summary>
    Protected Shared Function Kiem_tra_loai_goc(ByVal Loai_goc As String) As Boolean
        Kiem_tra_loai_goc = Not XL_LOP_DOI_TUONG.Tim_lop_doi_tuong(Loai_goc, Nothing) Is Nothing
    End Function
    ''' <summary>
    ''' Builds a one-element XmlDocument whose element name is the type and whose Ma_so and Ten are
    ''' both the given name, so a new root's code is simply its name.
    ''' </summary>
    Protected Shared Function Tao_nut_goc(ByVal Ten_goc As String, ByVal Loai_goc As String) As System.Xml.XmlElement
        Dim Kq As System.Xml.XmlElement
        Dim Doi_tuong As XmlDocument
        Kq = Nothing
        Doi_tuong = New XmlDocument
        Kq = Doi_tuong.CreateElement(Loai_goc)
        Doi_tuong.AppendChild(Kq)
        Kq.SetAttribute("Ma_so", Ten_goc)
        Kq.SetAttribute("Ten", Ten_goc)
        ' Now is turned into text by VB's implicit conversion to String, and Ngay later reads it
        ' back with Date.Parse.
        Kq.SetAttribute("Ngay_tao_lap", Now)
        Kq.SetAttribute("Ngay_cap_nhat", Now)
        Return Kq
    End Function

#End Region

#Region "Bổ sung đối tượng con"
    ''' <summary>
    ''' Adds one child per "/"-separated piece, trimmed, and returns only the children actually
    ''' added. Example on a non-root: "A/B//A" gives "A" and "B", then the empty piece becomes the
    ''' default name "Mục", and the last "A" is rejected as a duplicate sibling.
    ''' </summary>
    Public Overridable Function Bo_sung_danh_sach_con(ByVal Chuoi As String) As ArrayList
        Dim Kq As New ArrayList
        Dim Ten As String
        Dim Dt As XL_DOI_TUONG
        For Each Ten In Chuoi.Split("/"c)
            Dt = Bo_sung_con(Ten.Trim, "")
            If Not Dt Is Nothing Then Kq.Add(Dt)
        Next
        Return Kq
    End Function
    ''' <summary>
    ''' Adds a new child named Ten_con of type Loai_con. A blank name takes the default from
    ''' Ten_con_dinh_san, and a blank type takes this object's type. Nothing comes back when a
    ''' sibling already has that name.
    ''' </summary>
    Public Overridable Function Bo_sung_con(Optional ByVal Ten_con As String = "", Optional ByVal Loai_con As String = "") As XL_DOI_TUONG
        Dim Kq As XL_DOI_TUONG
        Dim Nut_con As System.Xml.XmlElement

        Kq = Nothing
        If Ten_con = "" Then
            Ten_con = Ten_con_dinh_san()
        End If
        Ten_con = Ten_con.Trim
        If Loai_con = "" Then Loai_con = Loai

        ''Nếu được bổ sung thì
        If Kiem_tra_bo_sung_con(Ten_con) Then
            ' The element is appended to the XML before the object is built, and its Ma_so starts
            ' with this object's code, so Khoi_tao_con treats it as owned and creates a new
            ' object.
            Nut_con = Tao_nut_con(Ten_con, Loai_con)
            Kq = Khoi_tao_con(Nut_con)

            If Not Kq Is Nothing Then
                If Danh_sach_con_cuc_bo Is Nothing Then
                    Danh_sach_con_cuc_bo = New ArrayList
                End If
                Danh_sach_con.Add(Kq)
                Kq.Cha_cuc_bo = Me
                ' The new child's folder is created at once, under the layout Duong_dan currently
                ' selects.
                LT_THU_MUC.Tao_thu_muc(Kq.Duong_dan)
            End If
        End If
        Return Kq
    End Function
    ''' <summary>
    ''' The child code is this code plus "\" plus the default label and a running number. Example: a
    ''' root "Sach" that already has two child elements gives "Sach\Chương 3". The count is taken
    ''' before the new element is appended.
    ''' </summary>
    Protected Overridable Function Tao_nut_con(ByVal Ten_con As String, ByVal Loai_con As String) As System.Xml.XmlElement
        Dim Kq As System.Xml.XmlElement

        Kq = Nut.OwnerDocument.CreateElement(Loai_con)
        Kq.SetAttribute("Ma_so", Ma_so & "\" & Ma_so_con_dinh_san())
        Kq.SetAttribute("Ten", Ten_con)
        Kq.SetAttribute("Ngay_tao_lap", Now)
        Kq.SetAttribute("Ngay_cap_nhat", Now)


        Nut.AppendChild(Kq)
        Return Kq
    End Function

    ''' <summary>
    ''' Rejects a blank name and any name already used by a child. The comparison is exact and
    ''' case-sensitive, so "a" and "A" can coexist.
    ''' </summary>
    Public Overridable Function Kiem_tra_bo_sung_con(ByVal Ten_con As String) As Boolean
        Dim Dt As XL_DOI_TUONG
        Kiem_tra_bo_sung_con = (Ten_con.Trim <> "")
        If Kiem_tra_bo_sung_con Then
            For Each Dt In Danh_sach_con
                If Dt.Ten = Ten_con Then
                    Kiem_tra_bo_sung_con = False
                    Exit For
                End If
            Next
        End If
    End Function

#End Region

#Region "Xóa đối tượng con"
    ''' <summary>
    ''' Soft delete: the object leaves its parent's list and the shared registry, and its element
    ''' stays in the XML marked with Da_xoa and Ngay_xoa, so Kiem_tra_su_dung_nut skips it on the
    ''' next load.
    ''' </summary>
    Public Overridable Function Xoa() As Boolean
        Xoa = Kiem_tra_xoa()
        If Xoa Then
            Cha.Danh_sach_con.Remove(Me)
            Danh_sach_doi_tuong.Remove(Me)
            Nut.SetAttribute("Da_xoa", "1")
            Nut.SetAttribute("Ngay_xoa", Now)
        End If
    End Function
    ''' <summary>
    ''' Only a non-root with no children and no backward links may be deleted, so deletion never
    ''' orphans a subtree or leaves links pointing at a removed object.
    ''' </summary>
    Public Overridable Function Kiem_tra_xoa() As Boolean

        Kiem_tra_xoa = (Danh_sach_con.Count = 0 AndAlso Danh_sach_lien_ket_nghich.Count = 0 AndAlso Not Cha Is Nothing)
    End Function

#End Region

#Region " Các tiện ích phân cấp "
    ''' <summary>
    ''' Default child name: "Chương " under a root and "Mục " deeper. Bo_sung_con trims it, so the
    ''' stored name is "Chương" or "Mục".
    ''' </summary>
    Protected Overridable Function Ten_con_dinh_san() As String
        Ten_con_dinh_san = "Mục "
        If La_goc Then Ten_con_dinh_san = "Chương "
    End Function
    ''' <summary>
    ''' The count covers every same-type or La_con element, including ones marked Da_xoa, so a
    ''' deleted child's number is never reused. Example: a non-root with four such elements yields
    ''' "Mục 5".
    ''' </summary>
    Protected Overridable Function Ma_so_con_dinh_san() As String
        Ma_so_con_dinh_san = "Mục "
        If La_goc Then Ma_so_con_dinh_san = "Chương "
        Ma_so_con_dinh_san &= (Danh_sach_nut_con.Count + 1)
    End Function
    ''' <summary>
    ''' Lists this object's attributes as "Name=Value" lines for display.
    ''' </summary>
    Public Function Chuoi_thuoc_tinh() As String

        Chuoi_thuoc_tinh = Chuoi_thuoc_tinh_nut(Nut)
    End Function
    ''' <summary>
    ''' Concatenates the attribute listing of each child's element, one block per child in list
    ''' order.
    ''' </summary>
    Public Function Chuoi_danh_sach_con() As String
        Dim Nut As XL_DOI_TUONG

        Chuoi_danh_sach_con = ""
        For Each Nut In Danh_sach_con
            Chuoi_danh_sach_con &= Chuoi_thuoc_tinh_nut(Nut.Nut)
        Next
    End Function
    Public Function Chuoi_danh_sach_lien_ket_thuan() As String
        Dim Nut As XL_DOI_TUONG
        Chuoi_danh_sach_lien_ket_thuan = ""
        For Each Nut In Danh_sach_lien_ket_thuan
            Chuoi_danh_sach_lien_ket_thuan &= Chuoi_thuoc_tinh_nut(Nut.Nut)

        Next
    End Function
    Public Function Chuoi_danh_sach_lien_ket_nghich() As String
        Dim Nut As XL_DOI_TUONG

        Chuoi_danh_sach_lien_ket_nghich = ""
        For Each Nut In Danh_sach_lien_ket_nghich
            Chuoi_danh_sach_lien_ket_nghich &= Chuoi_thuoc_tinh_nut(Nut.Nut)

        Next
    End Function
    ''' <summary>
    ''' Each attribute becomes one "Name=Value" line ending in a newline; an element with no
    ''' attributes gives an empty string.
    ''' </summary>
    Private Shared Function Chuoi_thuoc_tinh_nut(ByVal Nut As System.Xml.XmlElement) As String
        Dim Thuoc_tinh As System.Xml.XmlAttribute

        Chuoi_thuoc_tinh_nut = ""
        For Each Thuoc_tinh In Nut.Attributes
            Chuoi_thuoc_tinh_nut &= Thuoc_tinh.Name & "=" & Thuoc_tinh.Value & vbNewLine
        Next
    End Function
#End Region

#End Region

#Region "Đọc  MBook từ tập tin XML hoặc từ thư mục"
    ''' <summary>
    ''' Chooses the reader from what exists at the path: a file is parsed as XML, and a folder is
    ''' read as a hierarchy. When nothing exists there, the result is Nothing.
    ''' </summary>
    Public Shared Function Doc(ByVal Duong_dan As String) As XL_DOI_TUONG
        Dim Loai_nguon As String
        Dim Kq As XL_DOI_TUONG
        Kq = Nothing
        Loai_nguon = XL_DOI_TUONG.Loai_nguon(Duong_dan)
        If Loai_nguon = "TAP_TIN" Then
            Kq = XL_DOI_TUONG.Doc_Tap_tin_XML(Duong_dan)
        ElseIf Loai_nguon = "THU_MUC" Then
            Kq = XL_DOI_TUONG.Doc_Thu_muc(Duong_dan)
        ElseIf Loai_nguon = "HE_PHUC_VU" Then
            Kq = XL_DOI_TUONG.Doc_He_phuc_vu(Duong_dan)
        End If

        If Not Kq Is Nothing Then
            ' Nguon is stored on the root's element, so the source path is saved with the XML and
            ' becomes Ghi's default target.
            Kq.Nguon = Duong_dan
        End If

        Return Kq

    End Function

    ''' <summary>
    ''' Files are checked before folders, so a path naming an existing file is always read as XML;
    ''' an empty result means neither exists.
    ''' </summary>
    Protected Shared Function Loai_nguon(ByVal Duong_dan As String) As String
        Loai_nguon = ""
        If LT_TAP_TIN.Ton_tai(Duong_dan) Then
            Loai_nguon = "TAP_TIN"
        ElseIf LT_THU_MUC.Ton_tai(Duong_dan) Then
            Loai_nguon = "THU_MUC"
        End If
    End Function

    ''' <summary>
    ''' Logs the start of the read, then parses the file and builds the root. An empty or unparsable
    ''' file gives Nothing and registers nothing.
    ''' </summary>
    Protected Shared Function Doc_Tap_tin_XML(ByVal Duong_dan As String) As XL_DOI_TUONG
        Dim Nut_goc As System.Xml.XmlElement
        Dim Kq As XL_DOI_TUONG
        Kq = Nothing
        XL_GHI_NHAN.Bat_dau(" đọc tập tin " & Duong_dan)
        Nut_goc = Doc_Goc(Duong_dan)
        If Nut_goc Is Nothing = False Then Kq = Khoi_tao(Nut_goc)

        Return Kq
    End Function
    Protected Shared Function Doc_Thu_muc(ByVal Duong_dan As String) As XL_DOI_TUONG
        Dim Kq As XL_DOI_TUONG
        Kq = Tiep_nhan_thu_muc_phan_cap(Duong_dan)
        Return Kq
    End Function
    Protected Shared Function Doc_He_phuc_vu(ByVal Duong_dan As String) As XL_DOI_TUONG
        Dim Kq As XL_DOI_TUONG
        Kq = Nothing
        Return Kq
    End Function

#End Region

#Region "Tiếp nhận từ thư mục phân cấp cần thiết "
    ''' <summary>
    ''' Converts a folder tree into XML and builds a root from it. The tag name defaults to the
    ''' folder's own name, and Nhieu_cap controls whether subfolders are included.
    ''' </summary>
    Public Shared Function Tiep_nhan_thu_muc_phan_cap(ByVal Duong_dan As String, Optional ByVal Ten_the As String = "", Optional ByVal Nhieu_cap As Boolean = True) As XL_DOI_TUONG
        Dim Kq As XL_DOI_TUONG
        Dim Nut_goc As System.Xml.XmlElement
        Dim Thu_muc As System.IO.DirectoryInfo
        Kq = Nothing


        Thu_muc = New System.IO.DirectoryInfo(Duong_dan)
        If Ten_the = "" Then Ten_the = Thu_muc.Name
        Nut_goc = Doc_goc_thu_muc(Duong_dan, Ten_the, Nhieu_cap)

        If Not Nut_goc Is Nothing Then
            ' Codes first hold absolute folder paths; normalising rewrites them relative to the
            ' folder name, so child codes still contain the root code that Khoi_tao_con checks.
            Nut_goc = Chuan_hoa(Nut_goc, Thu_muc)
            Kq = XL_DOI_TUONG.Khoi_tao(Nut_goc)

            If Not Kq Is Nothing Then Kq.Nguon = Duong_dan
        End If
        Return Kq
    End Function

    ''' <summary>
    ''' A plain text replacement over the whole serialised element, so every occurrence of the
    ''' absolute path changes, including inside content sections. Example: with the folder named
    ''' "Sach", a code "&lt;full path&gt;\Chuong1" becomes "Sach\Chuong1"; the result is parsed into
    ''' a new document.
    ''' </summary>
    Private Shared Function Chuan_hoa(ByVal Nut As System.Xml.XmlElement, ByVal Thu_muc As System.IO.DirectoryInfo) As System.Xml.XmlElement
        Dim Van_ban As String
        With Nut
            Van_ban = .OuterXml.Replace(Thu_muc.FullName, Thu_muc.Name)
        End With
        Dim Tai_lieu As New System.Xml.XmlDocument
        Tai_lieu.XmlResolver = Nothing
        Tai_lieu.LoadXml(Van_ban)
        Nut = Tai_lieu.DocumentElement
        Return Nut
    End Function
#End Region

#Region " Đọc APS từ tập tin XML hay thư mục APS"
    ''' <summary>
    ''' Returns the objects read from .MBook files directly inside the path. It then reads every
    ''' subfolder that holds .MBook files; those results are not added to the returned list, but
    ''' Khoi_tao still registers them in the shared root list.
    ''' </summary>
    Public Shared Function Doc_APS(ByVal Duong_dan As String) As ArrayList
        Dim Danh_sach_ket_qua As ArrayList
        Dim Loai_nguon As String
        Dim Danh_sach_thu_muc As ArrayList
        Dim Thu_muc As System.IO.DirectoryInfo
        Danh_sach_ket_qua = Doc_danh_sach(Duong_dan)

        Loai_nguon = XL_DOI_TUONG.Loai_nguon(Duong_dan)
        If Loai_nguon = "THU_MUC" Then
            Danh_sach_thu_muc = LT_THU_MUC.Danh_sach_thu_muc_con(Duong_dan, True)
            For Each Thu_muc In Danh_sach_thu_muc
                If Thu_muc.GetFiles("*.MBook").Length > 0 Then
                    XL_DOI_TUONG.Doc_APS(Thu_muc.FullName)
                End If
            Next
        End If


        Return Danh_sach_ket_qua
    End Function
    ''' <summary>
    ''' For a folder, reads each file whose upper-cased name contains ".MBOOK" and keeps those that
    ''' load; a path that is a file or does not exist gives an empty list.
    ''' </summary>
    Public Shared Function Doc_danh_sach(ByVal Duong_dan As String) As ArrayList
        Dim Danh_sach_tap_tin As ArrayList
        Dim Danh_sach_ket_qua As ArrayList

        Dim Ten_tap_tin As String
        Dim Doi_tuong As XL_DOI_TUONG

        Dim Loai_nguon As String
        Danh_sach_ket_qua = New ArrayList
        Loai_nguon = XL_DOI_TUONG.Loai_nguon(Duong_dan)

        If Loai_nguon = "THU_MUC" Then
            Danh_sach_tap_tin = LT_THU_MUC.Danh_sach_tap_tin(Duong_dan, False)
            For Each Ten_tap_tin In Danh_sach_tap_tin
                If Ten_tap_tin.Trim.ToUpper.Contains(".MBOOK") Then
                    Doi_tuong = XL_DOI_TUONG.Doc(Ten_tap_tin)
                    If Not Doi_tuong Is Nothing Then
                        Danh_sach_ket_qua.Add(Doi_tuong)
                    End If
                End If
            Next
        End If

        Return Danh_sach_ket_qua
    End Function
#End Region

#Region "Ghi  danh sách"
    ''' <summary>
    ''' Saves each object in the list, all registered roots by default, and returns how many Ghi
    ''' calls reported success.
    ''' </summary>
    Public Shared Function Ghi_danh_sach(Optional ByVal Danh_sach As ArrayList = Nothing)
        Dim Kq As Integer
        Dim Dt As XL_DOI_TUONG
        Kq = 0
        If Danh_sach Is Nothing Then Danh_sach = Danh_sach_goc
        For Each Dt In Danh_sach
            If Dt.Ghi Then Kq = Kq + 1
        Next
        Return Kq
    End Function
    ''' <summary>
    ''' Only a root writes: to the given path, or to Nguon when none is given. The path used becomes
    ''' the new Nguon. A non-root hands the call to its root, so saving any object writes the whole
    ''' tree.
    ''' </summary>
    Public Overridable Function Ghi(Optional ByVal Duong_dan As String = "") As Boolean Implements DT_DOI_TUONG.Ghi
        Ghi = False

        If Me.La_goc Then
            If Duong_dan = "" Then Duong_dan = Me.Nguon
            If Not Duong_dan = "" Then
                Nguon = Duong_dan
                ' When no base folder is set, the folder of the target file becomes the base,
                ' which moves Duong_dan for every object in the tree.
                If Thu_muc_co_so = "" Then Thu_muc_co_so = LT_TAP_TIN.Thu_muc(Duong_dan)
                XL_GHI_NHAN.Bat_dau("Ghi " & Goc.Ten & " & vào " & Duong_dan)
                Ghi = Me.Ghi_tap_tin_XML(Duong_dan)
            End If
        Else
            Ghi = Goc.Ghi(Duong_dan)
        End If
        ' The end of the log entry is written in every case, including when nothing was saved
        ' because no path was known.
        XL_GHI_NHAN.Ket_thuc(" đã ghi  " & Ten & "với kích thước " & Kich_thuoc, True)


    End Function

    ''' <summary>
    ''' Writes the root element's OuterXml, which has no XML declaration, and returns what
    ''' LT_TAP_TIN.Ghi_van_ban reports.
    ''' </summary>
    Protected Overridable Function Ghi_tap_tin_XML(ByVal Duong_dan As String) As Boolean
        Dim Van_ban As String
        Van_ban = Tao_chuoi(Nut)
        Ghi_tap_tin_XML = LT_TAP_TIN.Ghi_van_ban(Duong_dan, Van_ban, False)
    End Function

    Protected Overridable Function Ghi_thu_muc(ByVal Duong_dan As String) As Boolean

    End Function
    Protected Overridable Function Ghi_he_phuc_vu(ByVal Duong_dan As String) As Boolean

    End Function

#End Region

#Region "Danh sách dữ liệu"

    ''' <summary>
    ''' Reloads from the object's folder on every read and replaces the cached list, so items added
    ''' with Bo_sung_du_lieu last only until the next read.
    ''' </summary>
    Public Overridable ReadOnly Property Danh_sach_du_lieu() As ArrayList Implements DT_DOI_TUONG.Danh_sach_du_lieu
        Get
            Danh_sach_du_lieu_cuc_bo = Khoi_tao_danh_sach_du_lieu()
            Return Danh_sach_du_lieu_cuc_bo
        End Get
    End Property
    Protected Danh_sach_du_lieu_cuc_bo As ArrayList
    ''' <summary>
    ''' Builds the data list from pDuong_dan, or from this object's own folder when that is blank,
    ''' and also stores it in the cache.
    ''' </summary>
    Public Overridable Function Khoi_tao_danh_sach_du_lieu(Optional ByVal pDuong_dan As String = "") As ArrayList
        If pDuong_dan = "" Then pDuong_dan = Duong_dan
        Danh_sach_du_lieu_cuc_bo = XL_DU_LIEU.Khoi_tao(pDuong_dan, Me)
        Return Danh_sach_du_lieu_cuc_bo
    End Function
    ''' <summary>
    ''' Filters the freshly loaded data list by the exact Loai value; the two wrappers below ask for
    ''' "PHIM" and "THAO_LUAN".
    ''' </summary>
    Public Overridable Function Du_lieu(ByVal Loai As String) As ArrayList Implements DT_DOI_TUONG.Du_lieu
        Dim Dt As XL_DU_LIEU
        Dim Kq As ArrayList
        Kq = New ArrayList
        For Each Dt In Me.Danh_sach_du_lieu
            If Dt.Loai = Loai Then Kq.Add(Dt)
        Next
        Return Kq
    End Function
    Public Overridable Function Danh_sach_phim() As ArrayList Implements DT_DOI_TUONG.Danh_sach_phim
        Danh_sach_phim = Du_lieu("PHIM")
    End Function
    Public Overridable Function Danh_sach_thao_luan() As ArrayList Implements DT_DOI_TUONG.Danh_sach_thao_luan
        Danh_sach_thao_luan = Du_lieu("THAO_LUAN")
    End Function

    ''' <summary>
    ''' The first "PHIM" item, or Nothing when there is none; the data folder is read each time this
    ''' property is read.
    ''' </summary>
    Public Overridable ReadOnly Property Phim_chinh() As XL_DU_LIEU Implements DT_DOI_TUONG.Phim_chinh
        Get
            Dim Kq As XL_DU_LIEU
            Kq = Nothing
            If Danh_sach_phim.Count > 0 Then
                Kq = Danh_sach_phim.Item(0)
                Phim_chinh_cuc_bo = Kq
            End If
            Return Kq
        End Get
    End Property

    Protected Phim_chinh_cuc_bo As XL_DU_LIEU
    Protected Thao_luan_chinh_cuc_bo As XL_DU_LIEU


    ''' <summary>
    ''' The first "THAO_LUAN" item, or Nothing when there is none.
    ''' </summary>
    Public Overridable ReadOnly Property Thao_luan_chinh() As XL_DU_LIEU Implements DT_DOI_TUONG.Thao_luan_chinh
        Get
            Dim Kq As XL_DU_LIEU
            Kq = Nothing
            If Danh_sach_thao_luan.Count > 0 Then
                Kq = Danh_sach_thao_luan.Item(0)
                Thao_luan_chinh_cuc_bo = Kq
            End If
            Return Kq
        End Get
    End Property

    ''' <summary>
    ''' Appends to the cached list only, returning False for Nothing.
    ''' </summary>
    Public Function Bo_sung_du_lieu(ByVal Dl As XL_DU_LIEU) As Boolean
        Bo_sung_du_lieu = (Not Dl Is Nothing)
        If Bo_sung_du_lieu Then
            If Danh_sach_du_lieu_cuc_bo Is Nothing Then Danh_sach_du_lieu_cuc_bo = New ArrayList
            Danh_sach_du_lieu_cuc_bo.Add(Dl)
        End If
    End Function

    ''' <summary>
    ''' Replaces Th's contents with one control per data item, each docked left, so later items line
    ''' up beside earlier ones.
    ''' </summary>
    Public Sub Xuat_danh_sach_du_lieu(ByVal Th As Control)
        Dim Dl As XL_DU_LIEU
        Dim Bieu_tuong_du_lieu As Control
        Th.Controls.Clear()
        For Each Dl In Me.Danh_sach_du_lieu
            Bieu_tuong_du_lieu = Dl.The_hien_bieu_tuong(Nothing)
            Bieu_tuong_du_lieu.Dock = DockStyle.Left
            Th.Controls.Add(Bieu_tuong_du_lieu)
        Next
    End Sub
#End Region

#Region "Mang tác dụng "

    ''' <summary>
    ''' Copies files from Thu_muc into this object's folder, then repeats for the children against
    ''' the subfolders of Thu_muc. It returns the total number of files copied; errors are shown in
    ''' a message box instead of being thrown.
    ''' </summary>
    Public Function Chep_du_lieu(ByVal Thu_muc As System.IO.DirectoryInfo) As Integer
        Dim Kq As Integer
        Dim Thong_bao As String
        Dim Thu_muc_lap As System.IO.DirectoryInfo
        Dim Thu_muc_khac() As System.IO.DirectoryInfo
        Dim Doi_tuong_lap As XL_DOI_TUONG
        Dim Tap_tin As System.IO.FileInfo
        Dim Ten_doi_tuong_con As String
        Dim Ten_thu_muc_cha As String


        Kq = 0
        Ten_doi_tuong_con = ""
        Ten_thu_muc_cha = ""
        Try
            Thu_muc_lap = New System.IO.DirectoryInfo(Me.Duong_dan)
            ' Copying runs only when the target holds fewer files than the source, and it skips
            ' names that already exist, so a folder that is already full is left alone.
            If Thu_muc_lap.GetFiles().Length < Thu_muc.GetFiles().Length Then
                For Each Tap_tin In Thu_muc.GetFiles()
                    If Not LT_TAP_TIN.Ton_tai(Me.Duong_dan & "\" & Tap_tin.Name) Then
                        Tap_tin.CopyTo(Me.Duong_dan & "\" & Tap_tin.Name, True)
                        Kq = Kq + 1
                        ' Shows the running count every 30 files so a long copy gives visible
                        ' progress.
                        If Kq Mod 30 = 0 Then MsgBox(Kq)
                    End If

                Next
            End If
        Catch ex As Exception
            Thong_bao = "Lỗi sao chép từ " & Thu_muc.FullName & " đến " & Me.Duong_dan & vbNewLine
            Thong_bao = Thong_bao & ex.Message
            MsgBox(Thong_bao)
        End Try

        ''Goi đệ qui
        Try
            For Each Doi_tuong_lap In Danh_sach_con
                Ten_doi_tuong_con = Doi_tuong_lap.Ten
                Thu_muc_khac = Thu_muc.GetDirectories()

                If Not Thu_muc_khac Is Nothing Then
                    ' The child at position i is paired with the i-th subdirectory that
                    ' GetDirectories returns, so the matching depends on both lists being in the
                    ' same order.
                    Thu_muc_lap = Thu_muc_khac(Danh_sach_con.IndexOf(Doi_tuong_lap))
                    Ten_thu_muc_cha = Thu_muc_lap.FullName
                    Kq = Kq + Doi_tuong_lap.Chep_du_lieu(Thu_muc_lap)
                End If


            Next
        Catch ex As Exception
            Thong_bao = "Lỗi gọi đệ qui  từ " & Thu_muc.FullName & "  :  " & Ten_thu_muc_cha & vbNewLine & Ten_doi_tuong_con
            Thong_bao = Thong_bao & ex.Message
            MsgBox(Thong_bao)
        End Try


        Return Kq
    End Function
#End Region

#Region "Khai nhân tố  và phát sinh gốc"
    ''' <summary>
    ''' Builds the object for a root element and marks it as its own root before registering it in
    ''' Danh_sach_goc. By then the constructor has already built the whole subtree.
    ''' </summary>
    Public Shared Function Khoi_tao(ByVal Nut As System.Xml.XmlElement) As XL_DOI_TUONG
        Khoi_tao = Tao_doi_tuong(Nut)
        If Not Khoi_tao Is Nothing Then
            Khoi_tao.Goc_cuc_bo = Khoi_tao
            Danh_sach_goc.Add(Khoi_tao)
        End If
    End Function

    ''' <summary>
    ''' Picks the class registered for the element name. An unknown name falls back to XL_DOI_TUONG
    ''' itself and shows a notice only when the element is its document's top element. The element
    ''' is passed as the single constructor argument, and the new object is added to the shared
    ''' object registry.
    ''' </summary>
    Protected Shared Function Tao_doi_tuong(ByVal Nut As System.Xml.XmlElement) As XL_DOI_TUONG
        Dim Lop As XL_LOP_DOI_TUONG
        Dim Kq As XL_DOI_TUONG
        Dim Tham_bien() As Object
        Kq = Nothing

        Lop = XL_LOP_DOI_TUONG.Tim_lop_doi_tuong(Nut.Name, Nothing)
        If Lop Is Nothing Then
            Lop = New XL_LOP_DOI_TUONG(GetType(XL_DOI_TUONG))
            If Nut Is Nut.OwnerDocument.DocumentElement Then MsgBox("Chưa khởi động lớp XL_" & Nut.Name)
        End If

        ReDim Tham_bien(0)
        Tham_bien(0) = Nut
        Kq = Lop.Doi_tuong_moi(Tham_bien)
        Danh_sach_doi_tuong.Add(Kq)
        Return Kq
    End Function
    ''' <summary>
    ''' Construction is eager: storing the element and building the child list here makes each
    ''' child's constructor run in turn, so the whole subtree is built before New returns.
    ''' </summary>
    Public Sub New(ByVal Nut As System.Xml.XmlElement)
        Me.Nut_cuc_bo = Nut
        Me.Danh_sach_con_cuc_bo = Khoi_tao_danh_sach_con()
    End Sub


#End Region

#Region " Khai nhân tố đặc thù"
#Region "Lien ket thuan"
    ''' <summary>
    ''' Built from the XML on the first read that finds links, then cached. A non-root also receives
    ''' its root's forward links, so links set on the root apply to every object in the tree.
    ''' </summary>
    Public Overridable ReadOnly Property Danh_sach_lien_ket_thuan() As ArrayList Implements DT_DOI_TUONG.Danh_sach_lien_ket_thuan
        Get
            Dim Kq As ArrayList
            Kq = Danh_sach_lien_ket_thuan_cuc_bo
            If Kq Is Nothing Then
                Kq = Khoi_tao_danh_sach_lien_ket_thuan()

                If Kq.Count > 0 Then Danh_sach_lien_ket_thuan_cuc_bo = Kq
                If Not La_goc Then
                    Kq.AddRange(Goc.Danh_sach_lien_ket_thuan)
                End If
            End If

            Return Kq
        End Get
    End Property
    ''' <summary>
    ''' Holds forward links once a non-empty list has been built; an empty result is not cached, so
    ''' the XML is scanned again on each read.
    ''' </summary>
    Protected Danh_sach_lien_ket_thuan_cuc_bo As ArrayList
    ''' <summary>
    ''' Resolves each usable link element by its Ma_so; codes that do not match a registered object
    ''' are dropped.
    ''' </summary>
    Protected Overridable Function Khoi_tao_danh_sach_lien_ket_thuan() As ArrayList
        Dim Kq As ArrayList
        Dim Nut_lien_ket_thuan As System.Xml.XmlElement
        Dim Doi_tuong As XL_DOI_TUONG

        Kq = New ArrayList
        For Each Nut_lien_ket_thuan In Me.Danh_sach_nut_lien_ket_thuan
            If Kiem_tra_su_dung_nut(Nut_lien_ket_thuan) Then
                Doi_tuong = Khoi_tao_lien_ket_thuan(Nut_lien_ket_thuan)
                If Not Doi_tuong Is Nothing Then
                    Kq.Add(Doi_tuong)
                End If
            End If
        Next
        Return Kq

    End Function

    ''' <summary>
    ''' Resolution goes through Tim_doi_tuong, so a link can only reach objects in roots registered
    ''' before this read. Each resolved target records this object and its whole subtree as backward
    ''' links.
    ''' </summary>
    Protected Overridable Function Khoi_tao_lien_ket_thuan(ByVal Nut_lien_ket_thuan As System.Xml.XmlElement) As XL_DOI_TUONG
        Dim Kq As XL_DOI_TUONG
        Dim Ma_so_lien_ket_thuan As String
        Kq = Nothing
        Ma_so_lien_ket_thuan = Nut_lien_ket_thuan.GetAttribute("Ma_so")
        Kq = Tim_doi_tuong(Ma_so_lien_ket_thuan)

        If Not Kq Is Nothing Then
            Khoi_tao_lien_ket_nghich(Kq)
        End If
        Return Kq
    End Function

    ''' <summary>
    ''' The target gains this object and every descendant as backward links. Example: linking a
    ''' chapter with two sections adds three entries to the target's Danh_sach_lien_ket_nghich.
    ''' </summary>
    Protected Overridable Sub Khoi_tao_lien_ket_nghich(ByVal Doi_tuong As XL_DOI_TUONG)
        Dim Doi_tuong_con As XL_DOI_TUONG
        Doi_tuong.Danh_sach_lien_ket_nghich.Add(Me)
        For Each Doi_tuong_con In Me.Danh_sach_con
            Doi_tuong_con.Khoi_tao_lien_ket_nghich(Doi_tuong)
        Next
    End Sub
    ''' <summary>
    ''' An object of the same runtime class is attached as a child; any other class becomes a
    ''' forward link.
    ''' </summary>
    Public Overridable Function Bo_sung_doi_tuong(ByVal X As XL_DOI_TUONG) As Boolean
        Bo_sung_doi_tuong = False
        If X.GetType Is Me.GetType Then
            Bo_sung_doi_tuong = Me.Bo_sung_con(X)
        Else
            Bo_sung_doi_tuong = Me.Bo_sung_lien_ket_thuan(X)
        End If
    End Function
    ''' <summary>
    ''' Attaches each object in the list and returns those actually attached.
    ''' </summary>
    Public Overridable Function Bo_sung_con(ByVal Danh_sach As ArrayList) As ArrayList
        Dim Doi_tuong As XL_DOI_TUONG
        Dim Kq As ArrayList
        Kq = New ArrayList
        For Each Doi_tuong In Danh_sach
            If Me.Bo_sung_con(Doi_tuong) Then Kq.Add(Doi_tuong)
        Next
        Return Kq
    End Function

    ''' <summary>
    ''' Attaches an existing object as a child: a copy of its element goes into this document, the
    ''' object joins the child list, and its Cha becomes this object.
    ''' </summary>
    Public Overridable Function Bo_sung_con(ByVal Con As XL_DOI_TUONG) As Boolean
        Dim Bo_sung_duoc As Boolean

        Bo_sung_duoc = Kiem_tra_bo_sung_con(Con)

        If Bo_sung_duoc Then
            ' The copied element is only for saving; the object keeps working on its own element.
            Tao_nut_con(Con)
            If Danh_sach_con_cuc_bo Is Nothing Then
                Danh_sach_con_cuc_bo = New ArrayList
            End If
            Me.Danh_sach_con.Add(Con)
            Con.Cha_cuc_bo = Me
        End If
        Return Bo_sung_duoc
    End Function
    ''' <summary>
    ''' Rejects Nothing and objects already in the child list, compared by reference.
    ''' </summary>
    Public Overridable Function Kiem_tra_bo_sung_con(ByVal Con As XL_DOI_TUONG) As Boolean
        Kiem_tra_bo_sung_con = Not Con Is Nothing
        If Kiem_tra_bo_sung_con Then
            Kiem_tra_bo_sung_con = Me.Danh_sach_con.IndexOf(Con) < 0
        End If
    End Function
    ''' <summary>
    ''' Deep-copies the child's element into this document. A child of another type is marked
    ''' La_con, because Danh_sach_nut_con otherwise takes only elements named like this object's
    ''' type.
    ''' </summary>
    Protected Overridable Function Tao_nut_con(ByVal Con As XL_DOI_TUONG) As System.Xml.XmlElement
        Tao_nut_con = Tai_lieu.ImportNode(Con.Nut, True)
        If Not Con.Loai = Loai Then
            Tao_nut_con.SetAttribute("La_con", 1)
        End If
        Nut.AppendChild(Tao_nut_con)
    End Function
    ''' <summary>
    ''' Adds each object as a forward link and returns those actually added.
    ''' </summary>
    Public Overridable Function Bo_sung_lien_ket_thuan(ByVal Danh_sach As ArrayList) As ArrayList
        Dim Doi_tuong As XL_DOI_TUONG
        Dim Kq As ArrayList
        Kq = New ArrayList
        For Each Doi_tuong In Danh_sach
            If Me.Bo_sung_lien_ket_thuan(Doi_tuong) Then Kq.Add(Doi_tuong)
        Next
        Return Kq
    End Function
    ''' <summary>
    ''' Stores the link as an element, adds the object to the forward list, and records backward
    ''' links on the target for this object and its subtree.
    ''' </summary>
    Public Overridable Function Bo_sung_lien_ket_thuan(ByVal Lien_ket_thuan As XL_DOI_TUONG) As Boolean
        Dim Bo_sung_duoc As Boolean

        Bo_sung_duoc = Kiem_tra_bo_sung_lien_ket_thuan(Lien_ket_thuan)

        If Bo_sung_duoc Then
            Tao_nut_lien_ket_thuan(Lien_ket_thuan)
            If Danh_sach_lien_ket_thuan_cuc_bo Is Nothing Then
                Danh_sach_lien_ket_thuan_cuc_bo = New ArrayList
            End If
            ' Goes through the property, so the list is built from the XML first if this is its
            ' first use.
            Me.Danh_sach_lien_ket_thuan.Add(Lien_ket_thuan)
            Khoi_tao_lien_ket_nghich(Lien_ket_thuan)
        End If
        Return Bo_sung_duoc
    End Function
    ''' <summary>
    ''' Rejects Nothing and objects already linked, compared by reference.
    ''' </summary>
    Public Overridable Function Kiem_tra_bo_sung_lien_ket_thuan(ByVal Lien_ket_thuan As XL_DOI_TUONG) As Boolean
        Kiem_tra_bo_sung_lien_ket_thuan = Not Lien_ket_thuan Is Nothing
        If Kiem_tra_bo_sung_lien_ket_thuan Then
            Kiem_tra_bo_sung_lien_ket_thuan = Me.Danh_sach_lien_ket_thuan.IndexOf(Lien_ket_thuan) < 0
        End If

    End Function

    ''' <summary>
    ''' A shallow import copies the target's element with its attributes but no children, so the
    ''' link element carries the target's Ma_so and Ten without its subtree.
    ''' </summary>
    Protected Overridable Function Tao_nut_lien_ket_thuan(ByVal Lien_ket_thuan As XL_DOI_TUONG) As System.Xml.XmlElement
        Tao_nut_lien_ket_thuan = Tai_lieu.ImportNode(Lien_ket_thuan.Nut, False)
        Nut.AppendChild(Tao_nut_lien_ket_thuan)
    End Function
    ''' <summary>
    ''' When X has the same type as this object, X itself is deleted with Xoa; otherwise the forward
    ''' link to X is removed.
    ''' </summary>
    Public Overridable Function Xoa_doi_tuong(ByVal X As XL_DOI_TUONG) As Boolean

        If Loai = X.Loai Then
            Xoa_doi_tuong = X.Xoa()
        Else
            Xoa_doi_tuong = Xoa_lien_ket_thuan(X)
        End If
    End Function

    ''' <summary>
    ''' Removes each forward link in the list and returns those actually removed.
    ''' </summary>
    Public Overridable Function Xoa_lien_ket_thuan(ByVal Danh_sach As ArrayList) As ArrayList
        Dim Doi_tuong As XL_DOI_TUONG
        Dim Kq As ArrayList
        Kq = New ArrayList
        For Each Doi_tuong In Danh_sach
            If Me.Xoa_lien_ket_thuan(Doi_tuong) Then Kq.Add(Doi_tuong)
        Next
        Return Kq
    End Function
    Public Overridable Function Xoa_lien_ket_thuan(ByVal Lien_ket_thuan As XL_DOI_TUONG) As Boolean
        Dim Nut_xoa As System.Xml.XmlElement
        Xoa_lien_ket_thuan = Kiem_tra_xoa_lien_ket_thuan(Lien_ket_thuan)
        If Xoa_lien_ket_thuan Then
            ' The in-memory lists change before the XML is marked, so the open objects reflect the
            ' removal at once.
            Me.Danh_sach_lien_ket_thuan.Remove(Lien_ket_thuan)
            Me.Loai_tru_lien_ket_nghich(Lien_ket_thuan)
            ' The link element in use is kept and only marked, so Kiem_tra_su_dung_nut skips it on
            ' reload.
            Nut_xoa = Nut.SelectSingleNode("*[@Ma_so=" & Chuoi_XPath(Lien_ket_thuan.Ma_so()) & " and not(@Da_xoa)]")
            If Not Nut_xoa Is Nothing Then
                Nut_xoa.SetAttribute("Da_xoa", 1)
                Nut_xoa.SetAttribute("Ngay_xoa", Now)
            End If
        End If
    End Function

    ''' <summary>
    ''' Removes this object and each descendant from the target's backward links, undoing what
    ''' Khoi_tao_lien_ket_nghich added.
    ''' </summary>
    Protected Overridable Sub Loai_tru_lien_ket_nghich(ByVal Doi_tuong As XL_DOI_TUONG)
        Dim Doi_tuong_con As XL_DOI_TUONG
        Doi_tuong.Danh_sach_lien_ket_nghich.Remove(Me)
        For Each Doi_tuong_con In Me.Danh_sach_con
            Doi_tuong_con.Loai_tru_lien_ket_nghich(Doi_tuong)
        Next
    End Sub
    ''' <summary>
    ''' Removal is allowed when any child element carries the target's Ma_so, whether or not it is
    ''' already marked deleted.
    ''' </summary>
    Public Overridable Function Kiem_tra_xoa_lien_ket_thuan(ByVal Lien_ket_thuan As XL_DOI_TUONG) As Boolean

        Dim Nut_lien_ket_thuan As System.Xml.XmlElement
        Nut_lien_ket_thuan = Nut.SelectSingleNode("*[@Ma_so=" & Chuoi_XPath(Lien_ket_thuan.Ma_so) & " ]")
        Kiem_tra_xoa_lien_ket_thuan = Not Nut_lien_ket_thuan Is Nothing
    End Function

    ''' <summary>
    ''' Quotes a value as an XPath string literal. "ab" gives 'ab', and a'b gives "a'b". A value
    ''' with both quote kinds is split with concat: x'y"z gives concat('x', "'", 'y"z').
    ''' </summary>
    Private Shared Function Chuoi_XPath(ByVal Chuoi As String) As String
        If Not Chuoi.Contains("'") Then Return "'" & Chuoi & "'"
        If Not Chuoi.Contains("""") Then Return """" & Chuoi & """"
        Return "concat('" & Chuoi.Replace("'", "', ""'"", '") & "')"
    End Function
#End Region

#Region "Lien ket nghich"
    ''' <summary>
    ''' A backward link is stored as a forward link on the other object that points here.
    ''' </summary>
    Public Overridable Function Bo_sung_lien_ket_nghich(ByVal Doi_tuong As XL_DOI_TUONG) As Boolean
        Bo_sung_lien_ket_nghich = Doi_tuong.Bo_sung_lien_ket_thuan(Me)

    End Function
    ''' <summary>
    ''' Adds each backward link in the list and returns those actually added.
    ''' </summary>
    Public Overridable Function Bo_sung_lien_ket_nghich(ByVal Danh_sach As ArrayList) As ArrayList
        Dim Doi_tuong As XL_DOI_TUONG
        Dim Kq As ArrayList
        Kq = New ArrayList
        For Each Doi_tuong In Danh_sach
            If Me.Bo_sung_lien_ket_nghich(Doi_tuong) Then Kq.Add(Doi_tuong)
        Next
        Return Kq
    End Function
    ''' <summary>
    ''' Removes each backward link in the list and returns those actually removed.
    ''' </summary>
    Public Overridable Function Xoa_lien_ket_nghich(ByVal Danh_sach As ArrayList) As ArrayList
        Dim Doi_tuong As XL_DOI_TUONG
        Dim Kq As ArrayList
        Kq = New ArrayList
        For Each Doi_tuong In Danh_sach
            If Me.Xoa_lien_ket_nghich(Doi_tuong) Then Kq.Add(Doi_tuong)
        Next
        Return Kq
    End Function
    ''' <summary>
    ''' Removes the other object's forward link to this one, which also clears the backward entries.
    ''' </summary>
    Public Overridable Function Xoa_lien_ket_nghich(ByVal Lien_ket_nghich As XL_DOI_TUONG) As Boolean
        Xoa_lien_ket_nghich = Lien_ket_nghich.Xoa_lien_ket_thuan(Me)
    End Function
    ''' <summary>
    ''' Returns the forward links whose Loai equals the given type exactly; the bracket form in
    ''' Tra_cuu_co_so relies on this filter.
    ''' </summary>
    Public Overridable Function Lien_ket_thuan(ByVal Loai As String) As ArrayList Implements DT_DOI_TUONG.Lien_ket_thuan
        Dim Lien_ket As XL_DOI_TUONG
        Lien_ket_thuan = New ArrayList
        For Each Lien_ket In Me.Danh_sach_lien_ket_thuan
            If Lien_ket.Loai = Loai Then Lien_ket_thuan.Add(Lien_ket)
        Next
    End Function
    ''' <summary>
    ''' Never read from or written to XML; other objects fill it as their forward links resolve, so
    ''' it reflects only links loaded or added in this session.
    ''' </summary>
    Protected Danh_sach_lien_ket_nghich As New ArrayList
    Public Overridable Function Lien_ket_nghich(ByVal Loai As String) As ArrayList Implements DT_DOI_TUONG.Lien_ket_nghich
        Dim Lien_ket As XL_DOI_TUONG
        Lien_ket_nghich = New ArrayList
        For Each Lien_ket In Me.Danh_sach_lien_ket_nghich
            If Lien_ket.Loai = Loai Then Lien_ket_nghich.Add(Lien_ket)
        Next
    End Function
#End Region

#Region "Nội dung"
    ''' <summary>
    ''' The CDATA sections directly under the element, wrapped as content objects and cached. An
    ''' element without any gets an empty section appended to its XML, so at least one entry always
    ''' exists.
    ''' </summary>
    Public Overridable ReadOnly Property Danh_sach_noi_dung() As ArrayList Implements DT_DOI_TUONG.Danh_sach_noi_dung
        Get
            Dim Kq As ArrayList
            Dim Nut_noi_dung As XL_NOI_DUNG
            Dim Nut_cdata As System.Xml.XmlCDataSection

            Kq = Danh_sach_noi_dung_cuc_bo
            If Kq Is Nothing Then
                Kq = Khoi_tao_danh_sach_noi_dung()
                If Kq.Count = 0 Then
                    Nut_cdata = Tao_nut_noi_dung_chinh()
                    Nut_noi_dung = XL_NOI_DUNG.Khoi_tao(Nut_cdata, Me)
                    Kq.Add(Nut_noi_dung)
                End If
                Danh_sach_noi_dung_cuc_bo = Kq

            End If

            Return Kq
        End Get
    End Property
    ''' <summary>
    ''' The new section is appended to the element, so it is saved with the XML on the next write.
    ''' </summary>
    Protected Overridable Function Tao_nut_noi_dung_chinh() As System.Xml.XmlCDataSection
        Dim Kq As System.Xml.XmlCDataSection
        Kq = Tai_lieu.CreateCDataSection("")
        Nut.AppendChild(Kq)
        Return Kq
    End Function


    Protected Danh_sach_noi_dung_cuc_bo As ArrayList
    ''' <summary>
    ''' Wraps each CDATA child in document order; sections for which XL_NOI_DUNG.Khoi_tao returns
    ''' Nothing are skipped.
    ''' </summary>
    Protected Overridable Function Khoi_tao_danh_sach_noi_dung() As ArrayList
        Dim Kq As ArrayList
        Dim Nut_noi_dung As XL_NOI_DUNG
        Dim Nut_cdata As System.Xml.XmlCDataSection

        Kq = New ArrayList
        For Each Nut_cdata In Me.Danh_sach_nut_noi_dung
            Nut_noi_dung = XL_NOI_DUNG.Khoi_tao(Nut_cdata, Me)
            If Not Nut_noi_dung Is Nothing Then Kq.Add(Nut_noi_dung)
        Next

        Return Kq
    End Function
    Protected Noi_dung_chinh_cuc_bo As XL_NOI_DUNG

    ''' <summary>
    ''' The first content section, which Danh_sach_noi_dung guarantees to exist.
    ''' </summary>
    Public Overridable ReadOnly Property Noi_dung_chinh() As XL_NOI_DUNG Implements DT_DOI_TUONG.Noi_dung_chinh
        Get
            Dim Kq As XL_NOI_DUNG
            Kq = Nothing
            If Me.Danh_sach_noi_dung.Count > 0 Then
                Kq = Me.Danh_sach_noi_dung.Item(0)
                Noi_dung_chinh_cuc_bo = Kq
            End If
            Return Kq
        End Get
    End Property
#End Region
    ''' <summary>
    ''' A node is usable only when Cam_su_dung and Da_xoa are both empty. The optional Ngay_bat_dau
    ''' and Ngay_ket_thuc of N bound the window inclusively against Today. A date that fails to
    ''' parse leaves the node usable.
    ''' </summary>
    Protected Overridable Function Kiem_tra_su_dung_nut(ByVal N As System.Xml.XmlElement) As Boolean Implements DT_DOI_TUONG.Kiem_tra_su_dung_nut
        Kiem_tra_su_dung_nut = False
        If Not N.GetAttribute("Cam_su_dung") <> "" AndAlso N.GetAttribute("Da_xoa") = "" Then
            Kiem_tra_su_dung_nut = True
        End If
        If Kiem_tra_su_dung_nut Then
            If Not N.GetAttribute("Ngay_bat_dau") = "" AndAlso Not N.GetAttribute("Ngay_ket_thuc") = "" Then
                Dim Ngay_bat_dau, Ngay_ket_thuc As Date
                Try
                    Ngay_bat_dau = Date.Parse(N.GetAttribute("Ngay_bat_dau"))
                    Ngay_ket_thuc = Date.Parse(N.GetAttribute("Ngay_ket_thuc"))
                    Kiem_tra_su_dung_nut = (Today >= Ngay_bat_dau AndAlso Today <= Ngay_ket_thuc)
                Catch ex As Exception

                End Try


            ElseIf Not N.GetAttribute("Ngay_bat_dau") = "" Then
                Dim Ngay_bat_dau As Date
                Try
                    Ngay_bat_dau = Date.Parse(N.GetAttribute("Ngay_bat_dau"))
                    Kiem_tra_su_dung_nut = (Today >= Ngay_bat_dau)
                Catch ex As Exception

                End Try

            ElseIf Not N.GetAttribute("Ngay_ket_thuc") = "" Then
                Dim Ngay_ket_thuc As Date
                Try
                    Ngay_ket_thuc = Date.Parse(N.GetAttribute("Ngay_ket_thuc"))
                    Kiem_tra_su_dung_nut = (Today <= Ngay_ket_thuc)
                Catch ex As Exception

                End Try

            End If

        End If
    End Function
    ''' <summary>
    ''' Child elements that share this object's element name, plus any element marked La_con.
    ''' Usability is not checked here, so deleted and disabled children still count toward
    ''' numbering.
    ''' </summary>
    Protected Overridable ReadOnly Property Danh_sach_nut_con() As ArrayList
        Get
            Dim Kq As ArrayList
            Dim Nut_con As System.Xml.XmlNode
            Dim Nut_e As System.Xml.XmlElement
            Kq = New ArrayList
            For Each Nut_con In Nut.ChildNodes
                If TypeOf (Nut_con) Is System.Xml.XmlElement Then
                    Nut_e = CType(Nut_con, System.Xml.XmlElement)

                    If Nut_e.Name = Loai OrElse Not Nut_e.GetAttribute("La_con") = "" Then
                        Kq.Add(Nut_e)
                    End If

                End If
            Next
            Return Kq
        End Get
    End Property
    ''' <summary>
    ''' Every element with another name that is not marked La_du_lieu counts as a link element,
    ''' whether usable or not.
    ''' </summary>
    Protected Overridable ReadOnly Property Danh_sach_nut_lien_ket_thuan() As ArrayList
        Get
            Dim Kq As ArrayList
            Dim Nut As System.Xml.XmlNode
            Dim Nut_e As System.Xml.XmlElement

            Kq = New ArrayList
            For Each Nut In Me.Nut.ChildNodes
                If TypeOf (Nut) Is System.Xml.XmlElement Then
                    Nut_e = CType(Nut, System.Xml.XmlElement)

                    If Not Nut_e.Name = Loai AndAlso Nut_e.GetAttribute("La_du_lieu") = "" Then
                        Kq.Add(Nut_e)
                    End If
                End If
            Next

            Return Kq
        End Get

    End Property
    ''' <summary>
    ''' Usable elements with another name that are marked La_du_lieu.
    ''' </summary>
    Protected Overridable ReadOnly Property Danh_sach_nut_du_lieu() As ArrayList
        Get
            Dim Kq As ArrayList
            Dim Nut As System.Xml.XmlNode
            Dim Nut_e As System.Xml.XmlElement

            Kq = New ArrayList
            For Each Nut In Me.Nut.ChildNodes
                If TypeOf (Nut) Is System.Xml.XmlElement Then
                    Nut_e = CType(Nut, System.Xml.XmlElement)

                    If Kiem_tra_su_dung_nut(Nut_e) AndAlso Not Nut_e.Name = Loai AndAlso Not Nut_e.GetAttribute("La_du_lieu") = "" Then
                        Kq.Add(Nut_e)
                    End If
                End If
            Next

            Return Kq
        End Get


    End Property

    ''' <summary>
    ''' Direct CDATA children only; plain text and nested sections are not included.
    ''' </summary>
    Protected Overridable ReadOnly Property Danh_sach_nut_noi_dung() As ArrayList
        Get
            Dim Kq As ArrayList
            Dim Nut As System.Xml.XmlNode

            Kq = New ArrayList
            For Each Nut In Me.Nut.ChildNodes
                If TypeOf (Nut) Is System.Xml.XmlCDataSection Then
                    Kq.Add(Nut)
                End If
            Next

            Return Kq
        End Get


    End Property
    Protected Overridable Function Tao_nut_noi_dung() As System.Xml.XmlCDataSection
        Tao_nut_noi_dung = Tai_lieu.CreateCDataSection("Chưa có nội dung")
    End Function

#Region "Truong nhao "
    ''' <summary>
    ''' Creates a root, fills it with a generated tree of So_con_moi_cap children per level, and
    ''' saves it to Nguon or to a fixed default file.
    ''' </summary>
    Public Shared Function Phat_sinh_goc(Optional ByVal Loai As String = "DOI_TUONG", Optional ByVal Ten As String = "Đối tượng gốc", Optional ByVal So_cap As Integer = 5, Optional ByVal So_con_moi_cap As Integer = 8, Optional ByVal Nguon As String = "") As XL_DOI_TUONG
        Dim Kq As XL_DOI_TUONG
        Kq = Bo_sung_goc(Ten, Loai)
        If Not Kq Is Nothing Then
            Kq.Phat_sinh_con(So_cap, So_con_moi_cap)
        End If
        If Not Kq Is Nothing Then
            If Nguon = "" Then Nguon = "D:\APS\Thu_nghiem.MBook"
            Kq.Ghi(Nguon)
        End If

        Return Kq

    End Function
    ''' <summary>
    ''' Recursion stops after the level where So_cap reaches 0, so So_cap + 1 levels are made. With
    ''' the defaults 5 and 8 that is 8 + 64 + … + 8^6 = 299592 objects, each with its own folder.
    ''' </summary>
    Public Sub Phat_sinh_con(ByVal So_cap As Integer, ByVal So_con_moi_cap As Integer)
        Dim Chi_so_con As Integer
        Dim Dt As XL_DOI_TUONG
        Dim Ten As String
        For Chi_so_con = 0 To So_con_moi_cap - 1
            ' "{00}" is format item 0, so the names are "0", "1", …, which keeps sibling names
            ' unique.
            Ten = String.Format("{00}", Chi_so_con)
            Dt = Bo_sung_con(Ten)
            If So_cap > 0 Then Dt.Phat_sinh_con(So_cap - 1, So_con_moi_cap)
        Next
    End Sub
#End Region
#End Region

#Region "Thể hiện động"
    ''' <summary>
    ''' Shared, like the other events, so one handler receives menu clicks from every object.
    ''' </summary>
    Public Shared Event Chon_chuc_nang(ByVal Doi_tuong As XL_DOI_TUONG)

    ''' <summary>
    ''' Rebuilds the menu with one top item per object in the list.
    ''' </summary>
    Public Shared Sub Xuat(ByVal Thuc_don As MainMenu, ByVal Danh_sach As ArrayList, Optional ByVal Co_con As Boolean = True, Optional ByVal Co_lien_ket_thuan As Boolean = False, Optional ByVal Co_lien_ket_nghich As Boolean = False)
        Dim Nut_goc As XL_DOI_TUONG
        Thuc_don.MenuItems.Clear()

        For Each Nut_goc In Danh_sach
            Thuc_don.MenuItems.Add(Nut_goc.The_hien_chuc_nang(Co_con, Co_lien_ket_thuan, Co_lien_ket_nghich))
        Next

    End Sub
    ''' <summary>
    ''' Builds a new MainMenu from the list through Xuat.
    ''' </summary>
    Public Shared Function Thuc_don(ByVal Danh_sach As ArrayList, Optional ByVal Co_con As Boolean = True, Optional ByVal Co_lien_ket_thuan As Boolean = False, Optional ByVal Co_lien_ket_nghich As Boolean = False) As MainMenu
        Dim M As MainMenu
        M = New MainMenu
        Xuat(M, Danh_sach, Co_con, Co_lien_ket_thuan, Co_lien_ket_nghich)
        Return M
    End Function

    ''' <summary>
    ''' Builds this object's menu item. Children always get full subtrees; links are added as leaves
    ''' only when children are not requested.
    ''' </summary>
    Public Overridable Function The_hien_chuc_nang(Optional ByVal Co_con As Boolean = True, Optional ByVal Co_lien_ket_thuan As Boolean = False, Optional ByVal Co_lien_ket_nghich As Boolean = False) As MenuItem
        Dim Kq As MenuItem
        Dim Nut_con, Nut_lien_ket_thuan, Nut_lien_ket_nghich As XL_DOI_TUONG
        Kq = New MenuItem(Ten)
        Kq.Tag = Me

        AddHandler Kq.Click, AddressOf Xl_Bien_co_thuc_don

        If Co_con Then
            For Each Nut_con In Me.Danh_sach_con
                ' The nested call passes (True, False, False), so below the first level only
                ' children are shown, never links.
                Kq.MenuItems.Add(Nut_con.The_hien_chuc_nang(True, False, False))
            Next
        ElseIf Co_lien_ket_thuan Then

            For Each Nut_lien_ket_thuan In Me.Danh_sach_lien_ket_thuan
                Kq.MenuItems.Add(Nut_lien_ket_thuan.The_hien_chuc_nang(False, False, False))
            Next
        ElseIf Co_lien_ket_nghich Then
            For Each Nut_lien_ket_nghich In Me.Danh_sach_lien_ket_nghich
                Kq.MenuItems.Add(Nut_lien_ket_nghich.The_hien_chuc_nang(False, False, False))
            Next
        End If

        Return Kq
    End Function

    ''' <summary>
    ''' Reports this object, bound when its menu item was made, through the shared event.
    ''' </summary>
    Protected Overridable Sub Xl_Bien_co_thuc_don(ByVal Dt As Object, ByVal Bc As System.EventArgs)
        RaiseEvent Chon_chuc_nang(Me)
    End Sub

    Protected Overridable Sub Xem_man_hinh(ByVal Doi_tuong As XL_DOI_TUONG)

    End Sub
#End Region

#Region "Thực đơn động "
#Region "Khai nhân tố thực đơn động "

    Public Shared Function Thuc_don_dong_doi_tuong(ByVal Dt As Object) As ContextMenuStrip
        Dim Chuoi As String
        Dim Kq As ContextMenuStrip
        Kq = Nothing
        Chuoi = Chuoi_thuc_don_dong_lop()

        If Not Chuoi = "" Then
            Kq = TH_THUC_DON_DONG.Khoi_tao(Chuoi, Dt)
        End If
        Return Kq

    End Function
    Protected Shared Function Chuoi_thuc_don_dong_lop()
        Dim Chuoi As String
        Chuoi = "Tra cứu,Xl_Cho_tra_cuu//Chọn dạng thể hiện,Xl_Cho_chon_dang_the_hien"
        Chuoi = Chuoi & "//Tạo gốc mới,Xl_Tao_goc//Thống kế,Xl_Xem_thong_ke"
        Chuoi = Chuoi & "//Đọc cổng từ thư mục,Xl_Doc_cong"
        Chuoi = Chuoi & "//Khởi tạo từ tập tin XML,Xl_Khoi_tao_XML//Khởi tạo từ thư mục,Xl_Khoi_tao_thu_muc//Khởi tạo từ hệ phục vụ,Xl_Khoi_tao_he_phuc_vu"
        Return ""


    End Function

#End Region

#Region "Khai nhân tố cá thể "
    ''' <summary>
    ''' Cache behind Thuc_don_dong; setting the property replaces the menu the nodes get.
    ''' </summary>
    Private Thuc_don_dong_cuc_bo As ContextMenuStrip
    ''' <summary>
    ''' Built on first read from Chuoi_thuc_don_dong and kept afterwards, so overriding that string
    ''' only takes effect before first use or after resetting this property.
    ''' </summary>
    Public Overridable Property Thuc_don_dong() As ContextMenuStrip
        Get

            Dim Kq As ContextMenuStrip

            Kq = Thuc_don_dong_cuc_bo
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
        Dim Chuoi As String
        Dim Kq As ContextMenuStrip
        Chuoi = Chuoi_thuc_don_dong()
        Kq = TH_THUC_DON_DONG.Khoi_tao(Chuoi, Me)
        Return Kq
    End Function
    ''' <summary>
    ''' Menu items are separated by "//", and each is "Label,MethodName". Each method name must
    ''' match a public method of this class with no parameters, because Thuc_hien_ham looks it up by
    ''' name.
    ''' </summary>
    Public Overridable Function Chuoi_thuc_don_dong() As String
        Dim Chuoi As String
        Chuoi = "Tra cứu,Xl_Tra_cuu//Học tập,Xl_Hoc_tap"
        Chuoi = Chuoi & "//Thuộc tính sử dụng,Xl_Xem_thuoc_tinh_su_dung//Thuộc tính quản trị,Xl_Xem_thuoc_tinh_quan_tri"
        Chuoi = Chuoi & "//Nội dung,Xl_Xem_noi_dung//Thảo luận,Xl_Xem_thao_luan//Dữ liệu,Xl_Xem_du_lieu"
        Chuoi = Chuoi & "//Danh sách con,Xl_Xem_danh_sach_con//Xem cây XML  nội bộ,Xl_Xem_cay_xml_noi_bo"
        Chuoi = Chuoi & "//Liên kết thuận chưa sử dụng,Xl_Xem_lien_ket_thuan_chua_su_dung"
        Chuoi = Chuoi & "//Liên kết thuận,Xl_Xem_lien_ket_thuan//Liên kết nghịch,Xl_Xem_lien_ket_nghich"
        Chuoi = Chuoi & "//Thống kê ,Xl_Xem_thong_ke//Liên kết không thành công,Xl_Xem_lien_ket_khong_thanh_cong"
        Chuoi = Chuoi & "//Phát sinh chức năng,Xl_Phat_sinh_chuc_nang"
        Chuoi = Chuoi & "//Hiệu chỉnh đường dẫn ,Xl_Hieu_chinh_duong_dan//Ghi tất cả gốc,Xl_Ghi_tat_ca"
        Chuoi = Chuoi & "//Cập nhật thuộc tính,Xl_Gan_thuoc_tinh//Cập nhật phim,Xl_Cap_nhat_phim"
        Chuoi = Chuoi & "//Cập nhật nội dung,Xl_Cap_nhat_noi_dung//Bổ sung dữ liệu ,Xl_Bo_sung_du_lieu"
        Chuoi = Chuoi & "//Bổ sung đối tượng con,Xl_Bo_sung_doi_tuong_con"
        Chuoi = Chuoi & "//Bổ sung con,Xl_Bo_sung_con//Bổ sung liên kết thuận,Xl_Bo_sung_lien_ket_thuan"
        Chuoi = Chuoi & "//Bổ sung liên kết nghịch,Xl_Bo_sung_lien_ket_nghich//Xóa,Xl_Xoa"
        Chuoi = Chuoi & "//Kết xuất vào tập tin XML,Xl_Ket_xuat_XML//Kết xuất vào thư mục,Xl_Ket_xuat_thu_muc//Kết xuất trên hệ phục vụ,Xl_Ket_xuat_he_phuc_vu"
        Return Chuoi
    End Function
    ''' <summary>
    ''' Splitting "a//b" on "/" yields "a", "", "b"; the empty pieces are skipped, so "//" works as
    ''' the item separator. A label that contains "/" would be cut apart.
    ''' </summary>
    Protected Overridable Function Tao_thuc_don_dong(ByVal Chuoi As String) As ContextMenuStrip
        Dim Thuc_don As ContextMenuStrip
        Dim Chuc_nang_dong As ToolStripMenuItem
        Thuc_don = New ContextMenuStrip
        For Each Ten As String In Chuoi.Split("/"c)
            If Not Ten = "" Then
                Chuc_nang_dong = Tao_chuc_nang_dong(Ten)
                Thuc_don.Items.Add(Chuc_nang_dong)
            End If
        Next
        Return Thuc_don
    End Function

    ''' <summary>
    ''' The text before the first comma is shown as the label and the second piece is kept in Tag as
    ''' the method name; a label containing a comma shifts the pieces.
    ''' </summary>
    Protected Overridable Function Tao_chuc_nang_dong(ByVal Chuoi As String) As ToolStripMenuItem
        Dim Chuc_nang_dong As ToolStripMenuItem
        Dim Thanh_phan() As String
        Chuc_nang_dong = New ToolStripMenuItem
        Thanh_phan = Chuoi.Split(","c)
        Chuc_nang_dong.Text = Thanh_phan(0)
        Chuc_nang_dong.Tag = Thanh_phan(1)
        AddHandler Chuc_nang_dong.Click, AddressOf Xl_Bien_co

        Return Chuc_nang_dong
    End Function

    ''' <summary>
    ''' Ignores senders that are not ToolStripMenuItem and runs the method named in the item's Tag.
    ''' </summary>
    Protected Overridable Sub Xl_Bien_co(ByVal Dt As Object, ByVal Bc As System.EventArgs)
        Dim Chuc_nang_dong As ToolStripMenuItem
        Dim Ten_ham As String
        If TypeOf (Dt) Is ToolStripMenuItem Then
            Chuc_nang_dong = CType(Dt, ToolStripMenuItem)
            Ten_ham = Chuc_nang_dong.Tag
            Thuc_hien_ham(Ten_ham)
        End If
    End Sub
    ''' <summary>
    ''' Looks up a public method by name on the runtime class, so subclasses can add or override
    ''' handlers. A missing name leaves Ham as Nothing, and the resulting exception is caught and
    ''' shown like any other.
    ''' </summary>
    Protected Overridable Sub Thuc_hien_ham(ByVal Ten_ham As String)
        Dim Ham As System.Reflection.MethodInfo
        Try

            Ham = Me.GetType.GetMethod(Ten_ham)
            Ham.Invoke(Me, Nothing)
        Catch ex As Exception
            MsgBox("Lỗi tạo thực đơn động " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Các thủ tục "

    ''' <summary>
    ''' Lets the user pick an HTML file from the base folder and puts its text into the first
    ''' content section.
    ''' </summary>
    Public Overridable Sub Xl_Cap_nhat_noi_dung()
        Dim Duong_dan As String
        Duong_dan = LT_TAP_TIN.Chon_tap_tin_doc(Me.Thu_muc_co_so, ".html")
        Me.Noi_dung_chinh.Chuoi = LT_TAP_TIN.Doc_van_ban(Duong_dan, False)
    End Sub
    ''' <summary>
    ''' Copies a user-chosen file into this object's folder, keeping its name and overwriting a file
    ''' of the same name.
    ''' </summary>
    Public Overridable Sub Xl_Bo_sung_du_lieu()
        Dim Duong_dan As String
        Dim Tap_tin As System.IO.FileInfo
        Dim Thong_bao As String

        Duong_dan = LT_TAP_TIN.Chon_tap_tin_doc(Me.Thu_muc_co_so, "")
        Tap_tin = New System.IO.FileInfo(Duong_dan)
        If LT_TAP_TIN.Sao_chep(Duong_dan, Me.Duong_dan & "\" & Tap_tin.Name, True) Then
            Thong_bao = "Đã bổ sung vào " & Me.Ten
            MsgBox(Thong_bao)
        End If


    End Sub

    ''' <summary>
    ''' Copies the chosen video into the object's folder as Phim.wmv, replacing any earlier one.
    ''' </summary>
    Public Overridable Sub Xl_Cap_nhat_phim()
        Dim Duong_dan As String
        Dim Tap_tin As System.IO.FileInfo
        Dim Thong_bao As String
        Duong_dan = LT_TAP_TIN.Chon_tap_tin_doc(Me.Thu_muc_co_so, "wmv")
        Tap_tin = New System.IO.FileInfo(Duong_dan)
        If LT_TAP_TIN.Sao_chep(Duong_dan, Me.Duong_dan & "\Phim.wmv", True) Then
            Thong_bao = "Đã bổ sung phim vào " & Me.Ten
            MsgBox(Thong_bao)
        End If
    End Sub

    ''' <summary>
    ''' Asks for "/"-separated names, adds them as children, and shows the new ones under this
    ''' object's last tree node; nothing added gives one message.
    ''' </summary>
    Public Overridable Sub Xl_Bo_sung_con()
        Dim Duong_dan As String
        Dim Danh_sach_ten As ArrayList
        Dim Thong_bao As String
        Thong_bao = ""
        Duong_dan = InputBox("Danh sách con ")
        If Duong_dan.Trim = "" Then Exit Sub
        Danh_sach_ten = Me.Bo_sung_danh_sach_con(Duong_dan)
        Cap_nhat_the_hien_con(Danh_sach_ten)
        If Danh_sach_ten.Count = 0 Then
            Thong_bao = "Tên không hợp lệ "
            MessageBox.Show(Thong_bao)
        End If
    End Sub

    ''' <summary>
    ''' Adds nodes without their subtrees under the last tree node shown for this object; nothing
    ''' happens if it has not been shown.
    ''' </summary>
    Protected Overridable Sub Cap_nhat_the_hien_con(ByVal Danh_sach As ArrayList)
        Dim Dt As XL_DOI_TUONG
        Dim Nut As TreeNode
        If Not Th_nut Is Nothing Then
            For Each Dt In Danh_sach
                Nut = Dt.The_hien_nut(False, False, False)
                Th_nut.Nodes.Add(Nut)
            Next
        End If


    End Sub
    ''' <summary>
    ''' Adds the child's node with its whole subtree, and no links, under this object's last tree
    ''' node.
    ''' </summary>
    Protected Overridable Sub Cap_nhat_the_hien_con(ByVal Con As XL_DOI_TUONG)
        Dim Nut As TreeNode
        If Th_nut Is Nothing = False Then
            Nut = Con.The_hien_nut(True, False, False)
            Th_nut.Nodes.Add(Nut)
        End If
    End Sub
    ''' <summary>
    ''' Deletes the object and, on success, removes its node; Kiem_tra_xoa decides whether deletion
    ''' is allowed.
    ''' </summary>
    Public Overridable Sub Xl_Xoa()
        Dim Thong_bao As String
        Thong_bao = ""
        If Xoa() Then
            Cap_Nhat_the_hien_xoa()
        Else
            Thong_bao = "Không xóa được "
            MessageBox.Show(Thong_bao)
        End If
    End Sub
    ''' <summary>
    ''' The parent, if any, is selected before the node is removed, so the selection lands on it.
    ''' </summary>
    Protected Overridable Sub Cap_Nhat_the_hien_xoa()
        Dim Nut_cha As TreeNode
        If Not Th_nut Is Nothing Then
            Nut_cha = Th_nut.Parent
            If Not Nut_cha Is Nothing Then Nut_cha.TreeView.SelectedNode = Nut_cha
            Th_nut.Remove()
            Th_nut = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Asks for a target file and saves the whole tree there, which also makes that file the new
    ''' Nguon.
    ''' </summary>
    Public Overridable Sub Xl_Ket_xuat_XML()
        Dim Duong_dan As String
        Duong_dan = LT_TAP_TIN.Chon_tap_tin_ghi(Me.Thu_muc_co_so)
        If Not Duong_dan = "" Then
            If Ghi(Duong_dan) Then
                MsgBox("Đã ghi")
            Else
                MsgBox("Lỗi")
            End If
        End If
    End Sub
    Public Overridable Sub Xl_Ket_xuat_thu_muc()
        MsgBox("Kết xuất vào  thư mục ")
    End Sub
    Public Overridable Sub Xl_Ket_xuat_he_phuc_vu()
        MsgBox("Kết xuất vào hệ phục vụ")
    End Sub
    ''' <summary>
    ''' Saves every registered root and reports how many succeeded.
    ''' </summary>
    Public Overridable Sub Xl_Ghi_tat_ca()
        Dim So_luong As Integer
        So_luong = XL_DOI_TUONG.Ghi_danh_sach()
        MsgBox("Đã ghi " & So_luong & "kết xuất ")
    End Sub

    ''' <summary>
    ''' Runs the search expression from this object and lists each hit by its full name path.
    ''' </summary>
    Public Overridable Sub Xl_Tra_cuu()
        Dim Bieu_thuc As String
        Dim Dt As XL_DOI_TUONG
        Dim Thong_bao As String
        Thong_bao = ""
        Bieu_thuc = InputBox("Biểu thức tra cứu ")
        For Each Dt In Me.Tra_cuu(Bieu_thuc)
            Thong_bao &= Dt.Ten_phan_cap & vbNewLine
        Next
        If Thong_bao = "" Then Thong_bao = "Không tìm thấy đối tượng nào "
        MsgBox(Thong_bao)
    End Sub
    Public Overridable Sub Xl_Hoc_tap()
        Xem_du_lieu_chinh(Phim_chinh, "Chưa có phim của ")
    End Sub
    Public Overridable Sub Xl_Xem_thao_luan()
        Xem_du_lieu_chinh(Thao_luan_chinh, "Chưa có thảo luận của ")
    End Sub
    ''' <summary>
    ''' Shows the item's window, or names the object in the message when there is no such item.
    ''' </summary>
    Protected Overridable Sub Xem_du_lieu_chinh(ByVal Du_lieu As XL_DU_LIEU, ByVal Thong_bao As String)
        If Du_lieu Is Nothing Then
            MsgBox(Thong_bao & Me.Ten)
        Else
            Du_lieu.Man_hinh.Show()
        End If
    End Sub
    Public Overridable Sub Xl_Xem_thuoc_tinh_su_dung()
        MsgBox(Chuoi_thuoc_tinh)
    End Sub
    ''' <summary>
    ''' Shows the root's attributes, where tree-wide settings such as Nguon and Thu_muc_co_so are
    ''' kept.
    ''' </summary>
    Public Overridable Sub Xl_Xem_thuoc_tinh_quan_tri()
        MsgBox(Goc.Chuoi_thuoc_tinh)
    End Sub
    ''' <summary>
    ''' Opens a window titled with the full name path and shows the first content section in it.
    ''' </summary>
    Public Overridable Sub Xl_Xem_noi_dung()
        Dim Man_hinh As New Form
        Man_hinh.Text = Ten_phan_cap
        Noi_dung_chinh.Xuat_the_hien(Man_hinh)
        Man_hinh.Show()
    End Sub
    Public Overridable Sub Xl_Xem_du_lieu()
        Dim Man_hinh As New Form
        Man_hinh.Text = Ten_phan_cap
        Xuat_danh_sach_du_lieu(Man_hinh)
        Man_hinh.Show()
    End Sub
    ''' <summary>
    ''' Opens a window whose main menu is built from this object and its children.
    ''' </summary>
    Public Overridable Sub Xl_Phat_sinh_chuc_nang()
        Dim Man_hinh As New Form
        Dim Danh_sach As New ArrayList
        Danh_sach.Add(Me)
        Man_hinh.Text = Ten_phan_cap
        Man_hinh.Menu = XL_DOI_TUONG.Thuc_don(Danh_sach)
        Man_hinh.Show()
    End Sub
    Public Overridable Sub Xl_Xem_danh_sach_con()
        MsgBox("Danh sách con của " & Ten & vbNewLine & Chuoi_danh_sach_con)
    End Sub
    Public Overridable Sub Xl_Xem_cay_xml_noi_bo()
        MsgBox(Tao_chuoi(Nut))
    End Sub
    Public Overridable Sub Xl_Xem_lien_ket_thuan()
        MsgBox("Liên kết thuận của " & Ten & vbNewLine & Chuoi_danh_sach_lien_ket_thuan)
    End Sub
    Public Overridable Sub Xl_Xem_lien_ket_nghich()
        MsgBox("Liên kết nghịch của " & Ten & vbNewLine & Chuoi_danh_sach_lien_ket_nghich)
    End Sub
    ''' <summary>
    ''' Lists link elements that Kiem_tra_su_dung_nut rejects, such as deleted, disabled or
    ''' out-of-window ones.
    ''' </summary>
    Public Overridable Sub Xl_Xem_lien_ket_thuan_chua_su_dung()
        Dim Nut_lien_ket As System.Xml.XmlElement
        Dim Thong_bao As String
        Thong_bao = "Liên kết thuận chưa sử dụng của " & Ten & vbNewLine
        For Each Nut_lien_ket In Danh_sach_nut_lien_ket_thuan
            If Not Kiem_tra_su_dung_nut(Nut_lien_ket) Then Thong_bao &= Chuoi_thuoc_tinh_nut(Nut_lien_ket)
        Next
        MsgBox(Thong_bao)
    End Sub
    ''' <summary>
    ''' Lists usable link elements whose Ma_so matches no object in the registered roots, that is,
    ''' links that could not be resolved.
    ''' </summary>
    Public Overridable Sub Xl_Xem_lien_ket_khong_thanh_cong()
        Dim Nut_lien_ket As System.Xml.XmlElement
        Dim Thong_bao As String
        Thong_bao = "Liên kết không thành công của " & Ten & vbNewLine
        For Each Nut_lien_ket In Danh_sach_nut_lien_ket_thuan
            If Kiem_tra_su_dung_nut(Nut_lien_ket) AndAlso Tim_doi_tuong(Nut_lien_ket.GetAttribute("Ma_so")) Is Nothing Then
                Thong_bao &= Chuoi_thuoc_tinh_nut(Nut_lien_ket)
            End If
        Next
        MsgBox(Thong_bao)
    End Sub
    Public Overridable Sub Xl_Xem_thong_ke()
        MsgBox("Kích thước " & Kich_thuoc & vbNewLine & "Tổng số đối tượng " & Tong_so_doi_tuong)
    End Sub
    ''' <summary>
    ''' Changes the base folder, which is stored on the root, so every object's Duong_dan moves with
    ''' it; blank input is ignored.
    ''' </summary>
    Public Overridable Sub Xl_Hieu_chinh_duong_dan()
        Dim Duong_dan As String
        Duong_dan = InputBox("Thư mục cơ sở ", , Me.Thu_muc_co_so)
        If Not Duong_dan.Trim = "" Then Me.Thu_muc_co_so = Duong_dan.Trim
    End Sub
    ''' <summary>
    ''' Parses "Name=Value" at the first "=". Example: "Mau=Do" sets Mau to "Do". Input starting
    ''' with "=" or without one is rejected. Only the name is trimmed, and an empty value is still
    ''' written.
    ''' </summary>
    Public Overridable Sub Xl_Gan_thuoc_tinh()
        Dim Chuoi As String
        Dim Vi_tri As Integer
        Chuoi = InputBox("Thuộc tính (Ten=Gia_tri) ")
        Vi_tri = Chuoi.IndexOf("=")
        If Vi_tri > 0 AndAlso Not Chuoi.Substring(0, Vi_tri).Trim = "" Then
            Thuoc_tinh(Chuoi.Substring(0, Vi_tri).Trim) = Chuoi.Substring(Vi_tri + 1)
        Else
            MessageBox.Show("Thuộc tính không hợp lệ ")
        End If
    End Sub
    ''' <summary>
    ''' Looks up an existing object by code and attaches it as a child, also showing it under this
    ''' object's last tree node.
    ''' </summary>
    Public Overridable Sub Xl_Bo_sung_doi_tuong_con()
        Dim Ma_so_con As String
        Dim Con As XL_DOI_TUONG
        Ma_so_con = InputBox("Mã số đối tượng con ")
        Con = Tim_doi_tuong(Ma_so_con)
        If Not Con Is Nothing AndAlso Bo_sung_con(Con) Then
            Cap_nhat_the_hien_con(Con)
        Else
            MessageBox.Show("Không bổ sung được " & Ma_so_con)
        End If
    End Sub
    ''' <summary>
    ''' Looks up an object by code and links it; an unknown code or an existing link gives a
    ''' message.
    ''' </summary>
    Public Overridable Sub Xl_Bo_sung_lien_ket_thuan()
        Dim Ma_so_lien_ket As String
        Dim Doi_tuong As XL_DOI_TUONG
        Ma_so_lien_ket = InputBox("Mã số liên kết thuận ")
        Doi_tuong = Tim_doi_tuong(Ma_so_lien_ket)
        If Doi_tuong Is Nothing OrElse Not Bo_sung_lien_ket_thuan(Doi_tuong) Then
            MessageBox.Show("Không bổ sung được liên kết thuận " & Ma_so_lien_ket)
        End If
    End Sub
    ''' <summary>
    ''' Makes the object with the given code link forward to this one.
    ''' </summary>
    Public Overridable Sub Xl_Bo_sung_lien_ket_nghich()
        Dim Ma_so_lien_ket As String
        Dim Doi_tuong As XL_DOI_TUONG
        Ma_so_lien_ket = InputBox("Mã số liên kết nghịch ")
        Doi_tuong = Tim_doi_tuong(Ma_so_lien_ket)
        If Doi_tuong Is Nothing OrElse Not Bo_sung_lien_ket_nghich(Doi_tuong) Then
            MessageBox.Show("Không bổ sung được liên kết nghịch " & Ma_so_lien_ket)
        End If
    End Sub

#End Region
#End Region
#Region "Khai nhân tố lõi "
    ''' <summary>
    ''' The element this object wraps; every property below reads and writes its attributes
    ''' directly.
    ''' </summary>
    Protected Nut_cuc_bo As System.Xml.XmlElement
    Protected Overridable ReadOnly Property Nut() As System.Xml.XmlElement
        Get
            Return Nut_cuc_bo
        End Get
    End Property
    ''' <summary>
    ''' All new nodes must come from this document so they can be appended to the element.
    ''' </summary>
    Protected Overridable ReadOnly Property Tai_lieu() As System.Xml.XmlDocument
        Get
            Return Nut.OwnerDocument
        End Get

    End Property

    ''' <summary>
    ''' Reading a missing attribute gives an empty string. Each write also sets Ngay_cap_nhat to
    ''' today's date with no time, which Thoa_dieu_kien_moi compares against.
    ''' </summary>
    Protected Overridable Property Thuoc_tinh(ByVal Ten As String) As String
        Get
            Return Nut.GetAttribute(Ten)
        End Get
        Set(ByVal Value As String)
            Nut.SetAttribute(Ten, Value)
            Nut.SetAttribute("Ngay_cap_nhat", Today)
        End Set
    End Property


    ''' <summary>
    ''' Reads and writes the attribute on the root's element, so the value is one setting shared by
    ''' the whole tree.
    ''' </summary>
    Protected Overridable Property Thuoc_tinh_goc(ByVal Ten As String) As String
        Get
            If La_goc Then
                Return Thuoc_tinh(Ten)
            Else
                Return Goc.Thuoc_tinh(Ten)
            End If
        End Get
        Set(ByVal value As String)
            If La_goc Then
                Thuoc_tinh(Ten) = value
            Else
                Goc.Thuoc_tinh(Ten) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The element name is the type; it picks the class, separates child elements from link
    ''' elements, and filters searches.
    ''' </summary>
    Protected Overridable ReadOnly Property Loai() As String
        Get
            Return Nut.Name
        End Get

    End Property

    Protected Lop_cuc_bo As XL_LOP_DOI_TUONG
    Protected Overridable ReadOnly Property Lop() As XL_LOP_DOI_TUONG
        Get
            Dim Kq As XL_LOP_DOI_TUONG
            Kq = Lop_cuc_bo
            If Kq Is Nothing Then
                Kq = XL_LOP_DOI_TUONG.Khoi_tao(Me.GetType)
            End If
            Return Kq
        End Get
    End Property

#End Region


#Region "Khai nhan tố định danh "

    ''' <summary>
    ''' Read-only because other objects find and link this one by code.
    ''' </summary>
    Public Overridable ReadOnly Property Ma_so() As String Implements DT_DOI_TUONG.Ma_so
        Get
            Return Thuoc_tinh("Ma_so")
        End Get

    End Property

    ''' <summary>
    ''' Renaming writes the attribute and stamps Ngay_cap_nhat; uniqueness is only checked by the
    ''' callers that validate names.
    ''' </summary>
    Public Overridable Property Ten() As String Implements DT_DOI_TUONG.Ten
        Get
            Return Thuoc_tinh("Ten")
        End Get
        Set(ByVal Value As String)
            Thuoc_tinh("Ten") = Value
        End Set
    End Property

    Public Overridable Property Ten_the_hien() As String Implements DT_DOI_TUONG.Ten_the_hien
        Get
            Return Thuoc_tinh("Ten_the_hien")
        End Get
        Set(ByVal Value As String)
            Thuoc_tinh("Ten_the_hien") = Value
        End Set

    End Property

    Public Overridable Property Ngay_tao_lap() As Date Implements DT_DOI_TUONG.Ngay_tao_lap
        Get
            Return Ngay("Ngay_tao_lap")
        End Get
        Set(ByVal value As Date)
            Ngay("Ngay_tao_lap") = value
        End Set
    End Property
    Public Overridable Property Ngay_cap_nhat() As Date Implements DT_DOI_TUONG.Ngay_cap_nhat
        Get
            Return Ngay("Ngay_cap_nhat")
        End Get
        Set(ByVal value As Date)
            Ngay("Ngay_cap_nhat") = value
        End Set
    End Property
    Public Overridable Property Ngay_xoa() As Date Implements DT_DOI_TUONG.Ngay_xoa
        Get
            Return Ngay("Ngay_xoa")
        End Get
        Set(ByVal value As Date)
            Ngay("Ngay_xoa") = value
        End Set
    End Property

#Region "Khai nhan to thuoc tinh "
    ''' <summary>
    ''' An attribute that is missing or not an integer reads as 0.
    ''' </summary>
    Public Property So_nguyen(ByVal Ten As String) As Integer Implements DT_DOI_TUONG.So_nguyen
        Get
            Dim Kq As Integer
            Kq = 0
            Try
                Kq = Integer.Parse(Thuoc_tinh(Ten))
            Catch ex As Exception
                Kq = 0
            End Try
            Return Kq
        End Get
        Set(ByVal Value As Integer)
            Thuoc_tinh(Ten) = Value
        End Set
    End Property
    ''' <summary>
    ''' Forwards to the root's attribute, like Thuoc_tinh_goc.
    ''' </summary>
    Public Property So_nguyen_goc(ByVal Ten As String) As Integer Implements DT_DOI_TUONG.So_nguyen_goc
        Get
            If La_goc Then
                Return So_nguyen(Ten)
            Else
                Return Goc.So_nguyen(Ten)
            End If
        End Get
        Set(ByVal value As Integer)
            If La_goc Then
                So_nguyen(Ten) = value
            Else
                Goc.So_nguyen(Ten) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' An attribute that is missing or not a number reads as 0.
    ''' </summary>
    Public Property So_thuc(ByVal Ten As String) As Double Implements DT_DOI_TUONG.So_thuc
        Get
            Dim Kq As Double
            Kq = 0
            Try
                Kq = Double.Parse(Thuoc_tinh(Ten))
            Catch ex As Exception
                Kq = 0
            End Try
            Return Kq
        End Get
        Set(ByVal Value As Double)
            Thuoc_tinh(Ten) = Value
        End Set
    End Property

    Public Property So_thuc_goc(ByVal Ten As String) As Double Implements DT_DOI_TUONG.So_thuc_goc
        Get
            If La_goc Then
                Return So_thuc(Ten)
            Else
                Return Goc.So_thuc(Ten)
            End If
        End Get
        Set(ByVal value As Double)
            If La_goc Then
                So_thuc(Ten) = value
            Else
                Goc.So_thuc(Ten) = value
            End If
        End Set
    End Property



    ''' <summary>
    ''' Parsed with Date.Parse, so a missing or unparsable value reads as Nothing, which is
    ''' Date.MinValue.
    ''' </summary>
    Public Property Ngay(ByVal Ten As String) As Date Implements DT_DOI_TUONG.Ngay
        Get
            Dim Kq As Date

            Kq = Nothing
            Try
                Kq = Date.Parse(Thuoc_tinh(Ten))
            Catch ex As Exception
                Kq = Nothing
            End Try
            Return Kq
        End Get
        Set(ByVal Value As Date)
            Thuoc_tinh(Ten) = Value
        End Set
    End Property

    Public Property Ngay_goc(ByVal Ten As String) As Date Implements DT_DOI_TUONG.Ngay_goc
        Get
            If La_goc Then
                Return Ngay(Ten)
            Else
                Return Goc.Ngay(Ten)
            End If
        End Get
        Set(ByVal value As Date)
            If La_goc Then
                Ngay(Ten) = value
            Else
                Goc.Ngay(Ten) = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Any non-empty value counts as True, so "0" and "False" also read as True.
    ''' </summary>
    Public Property Logic(ByVal Ten As String) As Boolean Implements DT_DOI_TUONG.Logic
        Get
            Return (Not Thuoc_tinh(Ten) = "")
        End Get
        Set(ByVal Value As Boolean)
            ' Setting False writes nothing, so an attribute that is already set keeps reading as
            ' True.
            If Value Then Thuoc_tinh(Ten) = "1"
        End Set
    End Property
    Public Property Logic_goc(ByVal Ten As String) As Boolean Implements DT_DOI_TUONG.Logic_goc
        Get
            If La_goc Then
                Return Logic(Ten)
            Else
                Return Goc.Logic(Ten)
            End If
        End Get
        Set(ByVal value As Boolean)
            If La_goc Then
                Logic(Ten) = value
            Else
                Goc.Logic(Ten) = value
            End If
        End Set
    End Property

#End Region

#End Region

#Region "Khai nhan tố sử dụng - quản trị"
    Public Overridable Property Ten_tac_gia() As String Implements DT_DOI_TUONG.Ten_tac_gia
        Get
            Return Thuoc_tinh("Ten_tac_gia")
        End Get
        Set(ByVal Value As String)
            Thuoc_tinh("Ten_tac_gia") = Value
        End Set

    End Property
    Public Overridable Property Mat_khau() As String Implements DT_DOI_TUONG.Mat_khau
        Get
            Return Thuoc_tinh("Mat_khau")
        End Get
        Set(ByVal Value As String)
            Thuoc_tinh("Mat_khau") = Value
        End Set
    End Property
    ''' <summary>
    ''' The Cam_ flags use the Logic rule, and Kiem_tra_su_dung_nut treats any value in Cam_su_dung
    ''' as disabled.
    ''' </summary>
    Public Overridable Property Cam_su_dung() As Boolean Implements DT_DOI_TUONG.Cam_su_dung
        Get
            Return Logic("Cam_su_dung")
        End Get
        Set(ByVal Value As Boolean)
            Logic("Cam_su_dung") = Value
        End Set
    End Property
    Public Overridable Property Cam_tai_phim() As Boolean Implements DT_DOI_TUONG.Cam_tai_phim
        Get
            Return Logic("Cam_tai_phim")
        End Get
        Set(ByVal Value As Boolean)
            Logic("Cam_tai_phim") = Value
        End Set
    End Property
    Public Overridable Property Cam_thao_luan() As Boolean Implements DT_DOI_TUONG.Cam_thao_luan
        Get
            Return Logic("Cam_thao_luan")
        End Get
        Set(ByVal Value As Boolean)
            Logic("Cam_thao_luan") = Value
        End Set
    End Property
    Public Overridable Property Cam_xem_phim() As Boolean Implements DT_DOI_TUONG.Cam_xem_phim
        Get
            Return Logic("Cam_xem_phim")
        End Get
        Set(ByVal Value As Boolean)
            Logic("Cam_xem_phim") = Value
        End Set
    End Property
    Public Overridable Property Cam_y_kien() As Boolean Implements DT_DOI_TUONG.Cam_y_kien
        Get
            Return Logic("Cam_y_kien")
        End Get
        Set(ByVal Value As Boolean)
            Logic("Cam_y_kien") = Value
        End Set
    End Property

    Protected Overridable Property Tao_thu_muc_tu_dong() As Boolean
        Get
            Return Logic_goc("Tao_thu_muc_tu_dong")
        End Get
        Set(ByVal value As Boolean)
            Logic_goc("Tao_thu_muc_tu_dong") = value
        End Set

    End Property

    ''' <summary>
    ''' Stored in the root's Su_dung_duong_dan_phan_cap attribute; when True, Duong_dan uses the
    ''' nested numbered path, otherwise the flat MBook path.
    ''' </summary>
    Public Overridable Property Su_dung_duong_dan_MBook() As Boolean Implements DT_DOI_TUONG.Su_dung_duong_dan_MBook
        Get
            Return Logic_goc("Su_dung_duong_dan_phan_cap")
        End Get
        Set(ByVal value As Boolean)
            Logic_goc("Su_dung_duong_dan_phan_cap") = value
        End Set
    End Property
    ''' <summary>
    ''' A tree-wide setting on the root: when True, folder codes are built from names instead of
    ''' child positions.
    ''' </summary>
    Public Overridable Property Su_dung_ma_so_theo_ten() As Boolean
        Get
            Return Logic_goc("Su_dung_ma_so_theo_ten")
        End Get
        Set(ByVal value As Boolean)
            Logic_goc("Su_dung_ma_so_theo_ten") = value
        End Set
    End Property

    Protected Overridable Property Kiem_tra_su_dung_lien_ket_thuan() As Boolean
        Get
            Return Logic_goc("Kiem_tra_su_dung_lien_ket_thuan")
        End Get
        Set(ByVal value As Boolean)
            Logic_goc("Kiem_tra_su_dung_lien_ket_thuan") = value
        End Set
    End Property

#End Region

#Region "Khai nhân tố phân tán "
    ''' <summary>
    ''' The source path lives on the root, so every object in a tree reports the same source.
    ''' </summary>
    Public Overridable Property Nguon() As String Implements DT_DOI_TUONG.Nguon
        Get
            Return Thuoc_tinh_goc("Nguon")
        End Get

        Set(ByVal value As String)
            Thuoc_tinh_goc("Nguon") = value
        End Set
    End Property

    ''' <summary>
    ''' The base folder lives on the root, and Duong_dan_phan_cap and Duong_dan_MBook both start
    ''' from it.
    ''' </summary>
    Public Overridable Property Thu_muc_co_so() As String Implements DT_DOI_TUONG.Thu_muc_co_so
        Get
            Return Thuoc_tinh_goc("Thu_muc_co_so")
        End Get
        Set(ByVal value As String)
            Thuoc_tinh_goc("Thu_muc_co_so") = value
        End Set
    End Property
#Region "Vi tri "

    ''' <summary>
    ''' Joins the names from the root down with "\". Example: root "Sach" with child "Chương 1"
    ''' gives "Sach\Chương 1".
    ''' </summary>
    Public Overridable ReadOnly Property Ten_phan_cap() As String Implements DT_DOI_TUONG.Ten_phan_cap
        Get
            Dim Kq As String
            Kq = Ten
            If Not Cha Is Nothing Then
                Kq = Cha.Ten_phan_cap & "\" & Kq
            End If
            Return Kq
        End Get

    End Property
    ''' <summary>
    ''' Base folder, root code and this object's hierarchical code joined with "\"; a separator is
    ''' inserted only when the base lacks a trailing one. Example: base "B", root "Sach", code
    ''' "00\02" gives "B\Sach\00\02"; an empty base gives "Sach\00\02".
    ''' </summary>
    Public Overridable ReadOnly Property Duong_dan_phan_cap() As String Implements DT_DOI_TUONG.Duong_dan_phan_cap
        Get
            Dim Kq As String
            Kq = Thu_muc_co_so

            If Not Kq = "" AndAlso Not Kq.EndsWith("\") Then
                Kq = Kq & "\" & Goc.Ma_so & "\" & Ma_so_Phan_cap()
            Else
                Kq = Kq & Goc.Ma_so & "\" & Ma_so_Phan_cap()
            End If

            Return Kq
        End Get
    End Property

    ''' <summary>
    ''' Same layout as Duong_dan_phan_cap, but the last part is the flat Ma_so_MBook, so every
    ''' object sits one level below the root folder.
    ''' </summary>
    Public Overridable ReadOnly Property Duong_dan_MBook() As String Implements DT_DOI_TUONG.Duong_dan_MBook
        Get
            Dim Kq As String
            Kq = Thu_muc_co_so

            If Not Kq = "" AndAlso Not Kq.EndsWith("\") Then
                Kq = Kq & "\" & Goc.Ma_so & "\" & Ma_so_MBook()
            Else
                Kq = Kq & Goc.Ma_so & "\" & Ma_so_MBook()
            End If
            Return Kq
        End Get
    End Property

    ''' <summary>
    ''' Positional mode gives each level two digits joined with "\". Example: a root with index 0
    ''' gives "00", and the child at index 2 gives "00\02". Name mode uses Ten_phan_cap.
    ''' </summary>
    Public Function Ma_so_Phan_cap() As String Implements DT_DOI_TUONG.Ma_so_Phan_cap
        If Su_dung_ma_so_theo_ten Then
            Ma_so_Phan_cap = Ten_phan_cap()
        Else
            Ma_so_Phan_cap = String.Format("{0:D2}", Chi_so_nut_con)
            If Not Cha Is Nothing Then
                Ma_so_Phan_cap = Cha.Ma_so_Phan_cap & "\" & Ma_so_Phan_cap
            End If
        End If
    End Function

    ''' <summary>
    ''' Positional mode joins the two-digit levels with no separator, so "00\02" becomes "0002".
    ''' Name mode turns "\" into "MBook" and ":" into "APS", so "Sach\Chương 1" becomes
    ''' "SachMBookChương 1".
    ''' </summary>
    Public Function Ma_so_MBook() As String Implements DT_DOI_TUONG.Ma_so_MBook

        If Su_dung_ma_so_theo_ten Then
            Ma_so_MBook = Ten_phan_cap.Replace("\", "MBook")
            Ma_so_MBook = Ma_so_MBook.Replace(":", "APS")
        Else
            Ma_so_MBook = String.Format("{0:D2}", Chi_so_nut_con)
            If Not Cha Is Nothing Then
                Ma_so_MBook = Cha.Ma_so_MBook & Ma_so_MBook
            End If
        End If

    End Function

    Public Overridable ReadOnly Property Duong_dan() As String Implements DT_DOI_TUONG.Duong_dan
        Get
            If Su_dung_duong_dan_MBook Then
                Duong_dan = Duong_dan_phan_cap()
            Else
                Duong_dan = Duong_dan_MBook()
            End If
        End Get
    End Property

#End Region


#Region " Thống kê "

    ''' <summary>
    ''' Character count of the root element's serialised XML, the same text Ghi_tap_tin_XML writes.
    ''' </summary>
    Public ReadOnly Property Kich_thuoc() As String
        Get
            Kich_thuoc = Goc.Nut.OuterXml.Length
        End Get
    End Property

    ''' <summary>
    ''' Number of objects in the whole tree, root included.
    ''' </summary>
    Public ReadOnly Property Tong_so_doi_tuong() As String
        Get
            Tong_so_doi_tuong = Goc.Tap_hop_con().Count
        End Get
    End Property
#End Region
#End Region

#Region "Khai nhân tố hiển thị"
    Public Overridable Property Chuoi_man_hinh_noi_dung_du_lieu() As String
        Get
            Return Thuoc_tinh_goc("Chuoi_man_hinh_noi_dung_du_lieu")
        End Get
        Set(ByVal value As String)
            Thuoc_tinh_goc("Chuoi_man_hinh_noi_dung_du_lieu") = value
        End Set
    End Property
#End Region

#Region " Đưa vào thư mục APS "
    ''' <summary>
    ''' Creates the numbered folder tree for each root in the list, all registered roots by default,
    ''' and returns how many folders LT_THU_MUC.Tao_thu_muc reported creating.
    ''' </summary>
    Public Shared Function Tao_thu_muc_phan_cap_doi_tuong(Optional ByVal Danh_sach As ArrayList = Nothing) As Integer
        Dim Kq As Integer
        Dim Dt As XL_DOI_TUONG
        Kq = 0
        If Danh_sach Is Nothing Then Danh_sach = Danh_sach_goc

        For Each Dt In Danh_sach
            Kq = Kq + Dt.Tao_thu_muc_phan_cap
        Next
        Return Kq
    End Function
    ''' <summary>
    ''' Counts only folders that Tao_thu_muc reports as created, then repeats for each child, so the
    ''' total covers the whole subtree.
    ''' </summary>
    Public Overridable Function Tao_thu_muc_phan_cap() As Integer
        Dim Dt As XL_DOI_TUONG
        Dim Truc_tiep As Boolean
        Dim Kq As Integer
        Kq = 0
        Truc_tiep = LT_THU_MUC.Tao_thu_muc(Me.Duong_dan_phan_cap)

        If Truc_tiep Then Kq = Kq + 1

        For Each Dt In Me.Danh_sach_con
            Kq = Kq + Dt.Tao_thu_muc_phan_cap
        Next
        Return Kq
    End Function

    Public Overridable Function Tao_thu_muc_phan_cap_tu_goc() As Integer
        Tao_thu_muc_phan_cap_tu_goc = Goc.Tao_thu_muc_phan_cap()
    End Function

    Public Shared Function Tao_thu_muc_MBook_doi_tuong(Optional ByVal Danh_sach As ArrayList = Nothing) As Integer
        Dim Kq As Integer
        Dim Dt As XL_DOI_TUONG
        Kq = 0
        If Danh_sach Is Nothing Then Danh_sach = Danh_sach_goc

        For Each Dt In Danh_sach
            Kq = Kq + Dt.Tao_thu_muc_MBook
        Next
        Return Kq
    End Function
    ''' <summary>
    ''' Same walk as Tao_thu_muc_phan_cap, but with the flat MBook paths.
    ''' </summary>
    Public Overridable Function Tao_thu_muc_MBook() As Integer
        Dim Dt As XL_DOI_TUONG
        Dim Truc_tiep As Boolean
        Dim Kq As Integer
        Kq = 0
        Truc_tiep = LT_THU_MUC.Tao_thu_muc(Me.Duong_dan_MBook)

        If Truc_tiep Then Kq = Kq + 1

        For Each Dt In Me.Danh_sach_con
            Kq = Kq + Dt.Tao_thu_muc_MBook
        Next
        Return Kq
    End Function
    Public Overridable Function Tao_thu_muc_MBook_tu_goc() As Integer
        Tao_thu_muc_MBook_tu_goc = Goc.Tao_thu_muc_MBook()
    End Function

    ''' <summary>
    ''' Creates folders for the whole tree under whichever layout Duong_dan currently uses.
    ''' </summary>
    Public Overridable Function Tao_thu_muc_tu_goc() As Integer
        If Su_dung_duong_dan_MBook Then
            Tao_thu_muc_tu_goc = Tao_thu_muc_phan_cap_tu_goc()
        Else
            Tao_thu_muc_tu_goc = Tao_thu_muc_MBook_tu_goc()
        End If
    End Function
#End Region

#Region "Khai nhân tố tra cứu "
    ''' <summary>
    ''' Registry of every loaded or created root; code lookup, search and bulk saving start from
    ''' here.
    ''' </summary>
    Protected Shared Danh_sach_goc As New ArrayList
    ''' <summary>
    ''' Every object made by Tao_doi_tuong; Xoa removes entries from it.
    ''' </summary>
    Protected Shared Danh_sach_doi_tuong As New ArrayList

    ''' <summary>
    ''' Searches each root whose code occurs in the requested code and stops at the first hit. The
    ''' root test trims and ignores case, while Tim below compares exactly.
    ''' </summary>
    Public Shared Function Tim_doi_tuong(ByVal Ma_so As String, Optional ByVal Danh_sach As ArrayList = Nothing) As XL_DOI_TUONG
        Dim Kq As XL_DOI_TUONG
        Dim Dt As XL_DOI_TUONG
        Kq = Nothing
        If Danh_sach Is Nothing Then Danh_sach = Danh_sach_goc
        For Each Dt In Danh_sach
            ' Example: "Sach\Chương 1" is searched under a root "Sach" but not under "Sach2",
            ' because the upper-cased text does not contain "SACH2".
            If Ma_so.ToUpper.Trim.Contains(Dt.Ma_so.ToUpper.Trim) Then
                Kq = Dt.Tim(Ma_so)
                If Not Kq Is Nothing Then Exit For
            End If
        Next
        Return Kq

    End Function
    ''' <summary>
    ''' Descends only into children whose code is a substring of the target, which works because a
    ''' child's code extends its parent's. The final match must be exact and case-sensitive.
    ''' </summary>
    Public Overridable Function Tim(ByVal Ma_so As String) As XL_DOI_TUONG Implements DT_DOI_TUONG.Tim
        Dim Kq As XL_DOI_TUONG
        Dim Dt_con As XL_DOI_TUONG
        Kq = Nothing
        If Me.Ma_so = Ma_so Then
            Kq = Me
        Else
            For Each Dt_con In Me.Danh_sach_con
                If Ma_so.Contains(Dt_con.Ma_so) Then
                    Kq = Dt_con.Tim(Ma_so)
                    If Not Kq Is Nothing Then Exit For
                End If
            Next
        End If
        Return Kq
    End Function
    ''' <summary>
    ''' Only roots of exactly this type are returned; descendants are not checked.
    ''' </summary>
    Public Shared Function Danh_sach(ByVal Loai As String) As ArrayList
        Dim Dt As XL_DOI_TUONG
        Danh_sach = New ArrayList
        For Each Dt In Danh_sach_goc
            If Dt.Loai = Loai Then Danh_sach.Add(Dt)
        Next
    End Function
    Public Shared Function Tra_cuu_doi_tuong_theo_ten(ByVal Chuoi_ten As String, ByVal Loai As String) As ArrayList
        Dim Kq As ArrayList
        Dim Danh_sach As ArrayList
        Danh_sach = XL_DOI_TUONG.Danh_sach(Loai)
        Kq = XL_DOI_TUONG.Tra_cuu_doi_tuong_theo_ten(Chuoi_ten, Danh_sach)
        Return Kq
    End Function
    ''' <summary>
    ''' Collects, from each listed object's whole subtree, the objects whose names match the
    ''' pattern.
    ''' </summary>
    Public Shared Function Tra_cuu_doi_tuong_theo_ten(ByVal Chuoi_ten As String, Optional ByVal Danh_sach As ArrayList = Nothing) As ArrayList
        Dim Kq As ArrayList
        Dim Dt As XL_DOI_TUONG

        Kq = New ArrayList
        If Danh_sach Is Nothing Then Danh_sach = Danh_sach_goc
        For Each Dt In Danh_sach
            Kq.AddRange(Dt.Tra_cuu_theo_ten(Chuoi_ten))
        Next
        Return Kq
    End Function

    ''' <summary>
    ''' Pre-order: this object first if it matches, then the matches from each child in turn.
    ''' </summary>
    Public Overridable Function Tra_cuu_theo_ten(ByVal Chuoi_ten As String) As ArrayList
        Dim Kq As ArrayList
        Dim Dt As XL_DOI_TUONG

        Kq = New ArrayList
        If Thoa_dieu_kien_ten(Chuoi_ten) Then
            Kq.Add(Me)
        End If
        For Each Dt In Danh_sach_con
            Kq.AddRange(Dt.Tra_cuu_theo_ten(Chuoi_ten))
        Next
        Return Kq
    End Function
    ''' <summary>
    ''' A blank pattern or "*" matches everything, and case is ignored. Without "*" the pattern must
    ''' occur in the name. With "*" the part before it must occur, and the part after it must occur
    ''' in what is left once the first part is removed. Example: "ch*1" against "Chương 1" finds
    ''' "CH", leaving "ƯƠNG 1", which contains "1". Parts after the second are ignored.
    ''' </summary>
    Protected Overridable Function Thoa_dieu_kien_ten(ByVal Chuoi_ten As String) As Boolean
        Dim Ten_doi_tuong As String
        Dim Danh_sach_ten() As String
        Thoa_dieu_kien_ten = (Chuoi_ten.Trim = "*" Or Chuoi_ten.Trim = "")
        If Not Thoa_dieu_kien_ten Then
            Chuoi_ten = Chuoi_ten.Trim.ToUpper
            Ten_doi_tuong = Ten.Trim.ToUpper
            Danh_sach_ten = Chuoi_ten.Split("*"c)
            If Danh_sach_ten.Length = 1 Then
                Thoa_dieu_kien_ten = Ten_doi_tuong.Contains(Chuoi_ten)
            ElseIf Danh_sach_ten.Length > 1 Then
                Thoa_dieu_kien_ten = Ten_doi_tuong.Contains(Danh_sach_ten(0).Trim)
                If Thoa_dieu_kien_ten Then
                    Thoa_dieu_kien_ten = Ten_doi_tuong.Replace(Danh_sach_ten(0), "").Contains(Danh_sach_ten(1).Trim)
                End If
            End If
        End If
    End Function

    Public Shared Function Tra_cuu_doi_tuong_moi(ByVal Ngay_su_dung_cuoi As Date, ByVal Loai As String) As ArrayList
        Dim Kq As ArrayList = Nothing
        Dim Danh_sach As ArrayList
        Danh_sach = XL_DOI_TUONG.Danh_sach(Loai)
        Kq = XL_DOI_TUONG.Tra_cuu_doi_tuong_moi(Ngay_su_dung_cuoi, Danh_sach)
        Return Kq
    End Function

    ''' <summary>
    ''' Collects objects whose Ngay_cap_nhat is on or after the date from each listed object's
    ''' subtree.
    ''' </summary>
    Public Shared Function Tra_cuu_doi_tuong_moi(ByVal Ngay_su_dung_cuoi As Date, Optional ByVal Danh_sach As ArrayList = Nothing) As ArrayList
        Dim Kq As ArrayList
        Dim Dt As XL_DOI_TUONG

        Kq = New ArrayList
        If Danh_sach Is Nothing Then Danh_sach = Danh_sach_goc
        For Each Dt In Danh_sach
            Kq.AddRange(Dt.Tra_cuu_moi(Ngay_su_dung_cuoi))
        Next
        Return Kq
    End Function
    Public Overridable Function Tra_cuu_moi(ByVal Ngay_su_dung_cuoi As Date) As ArrayList
        Dim Kq As ArrayList
        Dim Dt As XL_DOI_TUONG

        Kq = New ArrayList
        If Thoa_dieu_kien_moi(Ngay_su_dung_cuoi) Then
            Kq.Add(Me)
        End If
        For Each Dt In Danh_sach_con
            Kq.AddRange(Dt.Tra_cuu_moi(Ngay_su_dung_cuoi))
        Next
        Return Kq
    End Function
    ''' <summary>
    ''' An unreadable Ngay_cap_nhat reads as Date.MinValue, so such objects fail for any later date.
    ''' </summary>
    Protected Overridable Function Thoa_dieu_kien_moi(ByVal Ngay_su_dung_cuoi As Date) As Boolean
        Thoa_dieu_kien_moi = (Ngay_cap_nhat >= Ngay_su_dung_cuoi)
    End Function
    Public Shared Function Tra_cuu_doi_tuong_theo_thuoc_tinh(ByVal Chuoi_thuoc_tinh As String, ByVal Loai As String) As ArrayList
        Dim Kq As ArrayList
        Dim Danh_sach As ArrayList
        Danh_sach = XL_DOI_TUONG.Danh_sach(Loai)
        Kq = XL_DOI_TUONG.Tra_cuu_doi_tuong_theo_thuoc_tinh(Chuoi_thuoc_tinh, Danh_sach)
        Return Kq
    End Function
    ''' <summary>
    ''' The criteria are split on commas. A single date searches by update date, a single other term
    ''' searches by name, and more parts are checked per object by Tra_cuu_theo_thuoc_tinh.
    ''' </summary>
    Public Shared Function Tra_cuu_doi_tuong_theo_thuoc_tinh(ByVal Chuoi_thuoc_tinh As String, Optional ByVal Danh_sach As ArrayList = Nothing) As ArrayList
        Dim Kq As ArrayList
        Dim Danh_sach_ten() As String
        Dim Dt As XL_DOI_TUONG

        Kq = New ArrayList

        If Danh_sach Is Nothing Then Danh_sach = Danh_sach_goc
        If Not (Chuoi_thuoc_tinh.Trim = "" OrElse Chuoi_thuoc_tinh = "*") Then

            Danh_sach_ten = Chuoi_thuoc_tinh.Split(","c)
            If Danh_sach_ten.Length = 1 AndAlso IsDate(Danh_sach_ten(0)) Then
                Kq = XL_DOI_TUONG.Tra_cuu_doi_tuong_moi(CDate(Danh_sach_ten(0)), Danh_sach)
            ElseIf Danh_sach_ten.Length = 1 Then
                Kq = XL_DOI_TUONG.Tra_cuu_doi_tuong_theo_ten(Danh_sach_ten(0), Danh_sach)

            ElseIf Danh_sach_ten.Length > 1 Then
                For Each Dt In Danh_sach
                    Kq.AddRange(Dt.Tra_cuu_theo_thuoc_tinh(Chuoi_thuoc_tinh))
                Next
            End If
        Else
            ' A blank or "*" criterion returns the given list itself, which holds only the listed
            ' objects, not their descendants.
            Kq = Danh_sach
        End If
        Return Kq
    End Function
    ''' <summary>
    ''' Applies the same criteria from this object down. With several parts each object is tested by
    ''' Thoa_dieu_kien_thuoc_tinh, and its children are searched in turn.
    ''' </summary>
    Public Overridable Function Tra_cuu_theo_thuoc_tinh(ByVal Chuoi_thuoc_tinh As String) As ArrayList
        Dim Danh_sach_ten() As String
        Dim Dt As XL_DOI_TUONG

        Tra_cuu_theo_thuoc_tinh = New ArrayList

        Danh_sach_ten = Chuoi_thuoc_tinh.Split(","c)
        If Danh_sach_ten.Length = 1 AndAlso IsDate(Danh_sach_ten(0)) Then
            Tra_cuu_theo_thuoc_tinh = Me.Tra_cuu_moi(CDate(Danh_sach_ten(0)))
        ElseIf Danh_sach_ten.Length = 1 Then
            Tra_cuu_theo_thuoc_tinh = Me.Tra_cuu_theo_ten(Danh_sach_ten(0))

        ElseIf Danh_sach_ten.Length > 1 Then
            If Thoa_dieu_kien_thuoc_tinh(Chuoi_thuoc_tinh) Then
                Tra_cuu_theo_thuoc_tinh.Add(Me)


            End If

            For Each Dt In Danh_sach_con
                Tra_cuu_theo_thuoc_tinh.AddRange(Dt.Tra_cuu_theo_thuoc_tinh(Chuoi_thuoc_tinh))
            Next
        End If


    End Function
    ''' <summary>
    ''' For two parts, a date in either position is combined with the other part as a name pattern,
    ''' and both must hold. Example: "D,ch" with D a parsable date needs an update on or after D and
    ''' a name containing "CH". Two non-dates use only the first as a name; three or more parts
    ''' match nothing.
    ''' </summary>
    Protected Overridable Function Thoa_dieu_kien_thuoc_tinh(ByVal Chuoi_thuoc_tinh As String) As Boolean
        Dim Danh_sach_ten() As String

        Thoa_dieu_kien_thuoc_tinh = Not Chuoi_thuoc_tinh.Trim = ""
        If Thoa_dieu_kien_thuoc_tinh Then
            Danh_sach_ten = Chuoi_thuoc_tinh.Split(","c)
            If Danh_sach_ten.Length = 1 AndAlso IsDate(Danh_sach_ten(0)) Then
                Thoa_dieu_kien_thuoc_tinh = Me.Thoa_dieu_kien_moi(CDate(Danh_sach_ten(0)))
            ElseIf Danh_sach_ten.Length = 1 Then
                Thoa_dieu_kien_thuoc_tinh = Me.Thoa_dieu_kien_ten(Danh_sach_ten(0))
            ElseIf Danh_sach_ten.Length = 2 AndAlso IsDate(Danh_sach_ten(0)) Then
                Thoa_dieu_kien_thuoc_tinh = Me.Thoa_dieu_kien_moi(CDate(Danh_sach_ten(0))) And Me.Thoa_dieu_kien_ten(Danh_sach_ten(1))

            ElseIf Danh_sach_ten.Length = 2 AndAlso IsDate(Danh_sach_ten(1)) Then
                Thoa_dieu_kien_thuoc_tinh = Me.Thoa_dieu_kien_moi(CDate(Danh_sach_ten(1))) And Me.Thoa_dieu_kien_ten(Danh_sach_ten(0))

            ElseIf Danh_sach_ten.Length = 2 Then
                Thoa_dieu_kien_thuoc_tinh = Me.Thoa_dieu_kien_ten(Danh_sach_ten(0))
            End If
        End If

    End Function
    ''' <summary>
    ''' A "\" separates two levels: the first part finds base objects from the list, and the second
    ''' is run as Tra_cuu from each of them. An expression with more than one "\" returns an empty
    ''' list.
    ''' </summary>
    Public Shared Function Tra_cuu_doi_tuong(ByVal Bieu_thuc As String, Optional ByVal Danh_sach As ArrayList = Nothing) As ArrayList
        Dim Kq As New ArrayList
        Dim Danh_sach_tham_gia As ArrayList
        Dim Mang() As String
        Dim Dt As XL_DOI_TUONG
        If Danh_sach Is Nothing Then Danh_sach = Danh_sach_goc

        Mang = Bieu_thuc.Split("\"c)
        If Mang.Length = 1 Then
            Danh_sach_tham_gia = Tra_cuu_doi_tuong_co_so(Mang(0), Danh_sach)
            Kq = Danh_sach_tham_gia
        ElseIf Mang.Length = 2 Then
            Danh_sach_tham_gia = Tra_cuu_doi_tuong_co_so(Mang(0), Danh_sach)
            For Each Dt In Danh_sach_tham_gia
                Kq.AddRange(Dt.Tra_cuu(Mang(1)))
            Next
        End If
        Return Kq
    End Function
    ''' <summary>
    ''' "TYPE[criteria]" limits the search to registered roots of that type; without brackets the
    ''' criteria run over the given list. The text is upper-cased first, so only types with
    ''' upper-case element names can match.
    ''' </summary>
    Protected Shared Function Tra_cuu_doi_tuong_co_so(ByVal Bieu_thuc As String, Optional ByVal Danh_sach As ArrayList = Nothing) As ArrayList
        Dim Thanh_phan() As String
        Tra_cuu_doi_tuong_co_so = New ArrayList
        If Danh_sach Is Nothing Then Danh_sach = Danh_sach_goc
        Bieu_thuc = Bieu_thuc.ToUpper.Trim
        Thanh_phan = Bieu_thuc.Split(New String() {"[", "]"}, StringSplitOptions.None)
        If Thanh_phan.Length = 1 Then
            Tra_cuu_doi_tuong_co_so = Tra_cuu_doi_tuong_theo_thuoc_tinh(Thanh_phan(0), Danh_sach)
        ElseIf Thanh_phan.Length > 1 Then
            Tra_cuu_doi_tuong_co_so = Tra_cuu_doi_tuong_theo_thuoc_tinh(Thanh_phan(1), Thanh_phan(0))
        End If

    End Function
    ''' <summary>
    ''' The same two-level "\" syntax, run from this object instead of from a root list, upper-cased
    ''' before splitting.
    ''' </summary>
    Public Overridable Function Tra_cuu(ByVal Bieu_thuc As String) As ArrayList
        Dim Kq As New ArrayList
        Dim Danh_sach_tham_gia As ArrayList
        Dim Mang() As String
        Dim Dt As XL_DOI_TUONG

        Bieu_thuc = Bieu_thuc.ToUpper.Trim
        Mang = Bieu_thuc.Split("\"c)
        If Mang.Length = 1 Then
            Danh_sach_tham_gia = Tra_cuu_co_so(Mang(0))
            Kq = Danh_sach_tham_gia
        ElseIf Mang.Length = 2 Then
            Danh_sach_tham_gia = Tra_cuu_co_so(Mang(0))
            For Each Dt In Danh_sach_tham_gia
                Kq.AddRange(Dt.Tra_cuu(Mang(1)))
            Next
        End If
        Return Kq
    End Function
    ''' <summary>
    ''' Example: "BAI[CH*1]" splits into "BAI", "CH*1" and "", so the pattern runs over this
    ''' object's forward links of type BAI; without brackets it runs over this object's subtree.
    ''' </summary>
    Protected Overridable Function Tra_cuu_co_so(ByVal Bieu_thuc As String) As ArrayList
        Dim Thanh_phan() As String
        Tra_cuu_co_so = New ArrayList
        Thanh_phan = Bieu_thuc.Split(New String() {"[", "]"}, StringSplitOptions.None)
        If Thanh_phan.Length = 1 Then
            Tra_cuu_co_so = Tra_cuu_theo_thuoc_tinh(Thanh_phan(0))
        ElseIf Thanh_phan.Length > 1 Then
            Tra_cuu_co_so = Tra_cuu_theo_thuoc_tinh(Thanh_phan(1), Thanh_phan(0))
        End If

    End Function
    ''' <summary>
    ''' The criteria run over the forward links of the given type, each searched as a root of its
    ''' own subtree.
    ''' </summary>
    Public Overridable Function Tra_cuu_theo_thuoc_tinh(ByVal Chuoi_thuoc_tinh As String, ByVal Loai_lien_ket As String) As ArrayList
        Dim Kq As ArrayList
        Dim Danh_sach As ArrayList
        Danh_sach = Lien_ket_thuan(Loai_lien_ket)
        Kq = XL_DOI_TUONG.Tra_cuu_doi_tuong_theo_thuoc_tinh(Chuoi_thuoc_tinh, Danh_sach)
        Return Kq
    End Function
#End Region
#Region "Các phép tiện ích"
    ''' <summary>
    ''' An empty or unreadable file, or text that fails to parse, gives Nothing.
    ''' </summary>
    Public Shared Function Doc_Tai_lieu(ByVal Duong_dan As String) As System.Xml.XmlDocument
        Dim Doc As System.Xml.XmlDocument
        Dim Chuoi As String
        Doc = Nothing
        Chuoi = LT_TAP_TIN.Doc_van_ban(Duong_dan, False)
        If Not Chuoi = "" Then Doc = XL_DOI_TUONG.Tao_tai_lieu(Chuoi)
        Return Doc
    End Function
    Public Shared Function Doc_Goc(ByVal Duong_dan As String) As System.Xml.XmlElement
        Dim Doc As System.Xml.XmlDocument
        Dim Nut_goc As System.Xml.XmlElement

        Nut_goc = Nothing
        Doc = XL_DOI_TUONG.Doc_Tai_lieu(Duong_dan)
        If Not Doc Is Nothing Then Nut_goc = Doc.DocumentElement
        Return Nut_goc
    End Function
    ''' <summary>
    ''' External resources are not resolved while parsing, and any parse error gives Nothing instead
    ''' of an exception.
    ''' </summary>
    Public Shared Function Tao_tai_lieu(ByVal Chuoi As String) As System.Xml.XmlDocument
        Dim Kq As XmlDocument
        Kq = New XmlDocument
        Kq.XmlResolver = Nothing
        Try
            Kq.LoadXml(Chuoi)
        Catch ex As Exception
            Kq = Nothing
        End Try
        Return Kq
    End Function
    ''' <summary>
    ''' Parses the text and returns its top element, or Nothing when parsing fails.
    ''' </summary>
    Public Shared Function Tao_goc(ByVal Chuoi As String) As System.Xml.XmlElement
        Dim Tai_lieu As System.Xml.XmlDocument
        Dim Kq As Xml.XmlElement
        Kq = Nothing
        Tai_lieu = Tao_tai_lieu(Chuoi)
        If Not Tai_lieu Is Nothing Then Kq = Tai_lieu.DocumentElement

        Return Kq
    End Function
    Public Shared Function Tao_chuoi(ByVal Tai_lieu As System.Xml.XmlDocument) As String
        Dim Kq As String
        Kq = Tai_lieu.OuterXml
        Return Kq
    End Function
    Public Shared Function Tao_chuoi(ByVal Goc As System.Xml.XmlElement) As String
        Dim Kq As String
        Kq = Goc.OuterXml
        Return Kq
    End Function

#End Region

#Region "Khai nhao tố bổ trợ "
    ''' <summary>
    ''' Converts a folder into a root element and marks it with Loai_noi_dung "HTML"; a missing
    ''' folder gives Nothing.
    ''' </summary>
    Public Shared Function Doc_goc_thu_muc(ByVal Duong_dan As String, Optional ByVal Ten_the As String = "DOI_TUONG", Optional ByVal Nhieu_cap As Boolean = True) As System.Xml.XmlElement
        Dim Nut_goc As System.Xml.XmlElement
        Dim Thu_muc As System.IO.DirectoryInfo
        Nut_goc = Nothing
        If System.IO.Directory.Exists(Duong_dan) Then

            Thu_muc = New System.IO.DirectoryInfo(Duong_dan)
            Nut_goc = Doc_Goc(Thu_muc, Ten_the, Nhieu_cap)
            If Not Nut_goc Is Nothing Then
                Nut_goc.SetAttribute("Loai_noi_dung", "HTML")
            End If

        End If
        Return Nut_goc
    End Function
    ''' <summary>
    ''' A folder becomes a node only if it holds Doi_tuong.xml. The node's Ma_so is the folder's
    ''' full path, and its Ten is the folder name unless that XML gives a non-empty Ten. Matching
    ''' subfolders become child nodes, and matching text files become content sections.
    ''' </summary>
    Public Shared Function Doc_Goc(ByVal Thu_muc As System.IO.DirectoryInfo, Optional ByVal Ten_the As String = "DOI_TUONG", Optional ByVal Nhieu_cap As Boolean = True) As System.Xml.XmlElement
        Dim Kq As System.Xml.XmlElement
        Dim Nut_tmp, Nut As System.Xml.XmlElement
        Dim Thu_muc_tmp As System.IO.DirectoryInfo
        Dim Ten_con As String
        Kq = Nothing
        Ten_con = Thu_muc.Name
        Try

            If LT_TAP_TIN.Ton_tai(Thu_muc.FullName & "\Doi_tuong.xml") Then
                Nut_tmp = Doc_Goc(Thu_muc.FullName & "\Doi_tuong.xml")
                If Not Nut_tmp Is Nothing Then
                    Kq = XL_DOI_TUONG.Tao_goc(Thu_muc.FullName, Thu_muc.Name, Ten_the)
                    If Not Nut_tmp.GetAttribute("Ten") = "" Then
                        Kq.SetAttribute("Ten", Nut_tmp.GetAttribute("Ten"))
                    End If
                Else
                    Kq = XL_DOI_TUONG.Tao_goc(Thu_muc.FullName, Ten_con, Ten_the)
                End If
            End If
            ' A folder without Doi_tuong.xml is skipped together with all its subfolders.
            If Kq Is Nothing Then Return Kq

            If Nhieu_cap Then
                For Each Thu_muc_tmp In Thu_muc.GetDirectories
                    ' Subfolders are always read to full depth, and each child is imported into
                    ' this node's document before appending because the recursive call builds it
                    ' in a separate document.
                    Nut = Doc_Goc(Thu_muc_tmp, Ten_the, True)
                    If Not Nut Is Nothing Then
                        Nut_tmp = Kq.OwnerDocument.ImportNode(Nut, True)
                        Kq.AppendChild(Nut_tmp)
                    End If
                Next
            End If


            Tao_nut_noi_dung_tu_thu_muc(Kq, Thu_muc)


        Catch ex As Exception
            ' On error the node built so far is still returned, so a folder may load with only
            ' part of its subtree or content.
            MsgBox("Lỗi đối tượng  " & Thu_muc.FullName & "\Doi_tuong.xml")
        End Try


        Return Kq
    End Function

    Private Shared Sub Tao_nut_noi_dung_tu_thu_muc(ByVal Nut As System.Xml.XmlElement, ByVal Thu_muc As System.IO.DirectoryInfo)
        For Each Tap_tin As System.IO.FileInfo In Thu_muc.GetFiles
            ' "Van_ban.htm" also matches "Van_ban.html", so the second test alone decides. Names
            ' such as "Cu_Van_ban.html" match too.
            If Tap_tin.Name.Contains("Van_ban.html") Or Tap_tin.Name.Contains("Van_ban.htm") Then
                Tao_nut_noi_dung_Tap_tin(Nut, Tap_tin)
            End If
        Next


    End Sub

    ''' <summary>
    ''' Reads the file's text when the name contains ".xml", ".htm" or ".html", and uses an empty
    ''' string otherwise. It then appends that text as one CDATA section followed by an empty second
    ''' section, so each matching file adds two content entries.
    ''' </summary>
    Private Shared Sub Tao_nut_noi_dung_Tap_tin(ByVal Nut As System.Xml.XmlElement, ByVal Tap_tin As System.IO.FileInfo)
        Dim Chuoi, Duong_dan As String
        Dim Nut_cdata As Xml.XmlCDataSection
        Chuoi = ""
        Duong_dan = Tap_tin.FullName
        If Tap_tin.Name.Contains(".xml") Or Tap_tin.Name.Contains(".htm") Or Tap_tin.Name.Contains(".html") Then
            Chuoi = LT_TAP_TIN.Doc_van_ban(Duong_dan, False)
        End If


        Nut_cdata = Nut.OwnerDocument.CreateCDataSection(Chuoi)
        Nut.AppendChild(Nut_cdata)
        Chuoi = ""
        Nut_cdata = Nut.OwnerDocument.CreateCDataSection(Chuoi)
        Nut.AppendChild(Nut_cdata)
    End Sub

    ''' <summary>
    ''' Shallow copy of the element into a new document, with attributes only and no children; a
    ''' failed import gives Nothing.
    ''' </summary>
    Public Shared Function Tao_goc(ByVal Nut_goc As System.Xml.XmlElement) As System.Xml.XmlElement
        Dim Kq As System.Xml.XmlElement
        Dim Tai_lieu As XmlDocument
        Kq = Nothing
        Tai_lieu = New XmlDocument
        Try
            Kq = Tai_lieu.ImportNode(Nut_goc, False)
            Tai_lieu.AppendChild(Kq)
        Catch ex As Exception
            Kq = Nothing
        End Try

        Return Kq

    End Function
    ''' <summary>
    ''' Builds the tag text with The and parses it. A tag name that is not valid XML makes parsing
    ''' fail and gives Nothing.
    ''' </summary>
    Public Shared Function Tao_goc(ByVal Ma_so As String, ByVal Ten As String, Optional ByVal Ten_the As String = "DOI_TUONG") As System.Xml.XmlElement
        Dim Tai_lieu As XmlDocument
        Dim Kq As System.Xml.XmlElement
        Kq = Nothing
        Tai_lieu = New XmlDocument
        Tai_lieu.XmlResolver = Nothing
        Try
            Tai_lieu.LoadXml(The(Ma_so, Ten, Ten_the))
            Kq = Tai_lieu.DocumentElement
        Catch ex As Exception
            Kq = Nothing
        End Try
        Return Kq
    End Function
    ''' <summary>
    ''' Only the attribute values are escaped with SecurityElement.Escape; the tag name is inserted
    ''' as given. Example: ("A", "B") gives "&lt;DOI_TUONG Ma_so='A' Ten='B'   /&gt;".
    ''' </summary>
    Public Shared Function The(ByVal Ma_so As String, ByVal Ten As String, Optional ByVal Ten_the As String = "DOI_TUONG") As String
        Dim Kq As String
        Kq = "<" & Ten_the & " "
        Kq = Kq & "Ma_so='" & System.Security.SecurityElement.Escape(Ma_so) & "' "
        Kq = Kq & "Ten='" & System.Security.SecurityElement.Escape(Ten) & "' "
        Kq = Kq & "  />"
        Return Kq

    End Function
#End Region


End Class
