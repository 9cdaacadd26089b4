' Wraps one XML CDATA node as the editable text content of an XL_DOI_TUONG and shows it in a
' WinForms control through data binding. Khoi_tao reads the Loai_noi_dung attribute of the node's
' document root and builds the matching subclass. It finds that subclass by name in the
' XL_LOP_DOI_TUONG registry and passes the owner and the node to its constructor. Chuoi reads and
' writes the node's value directly, so a bound control edits the XML in place. Doc can overwrite
' that value from a temporary file, and Xl_Ghi saves through the owner.
Imports LUU_TRU.Cay_xu_ly
Imports LUU_TRU.Chuoi_ky_tu
Imports LUU_TRU.Xu_ly_chuoi
Imports LUU_TRU.Pt_mo_rong_cay
Imports LUU_TRU.Du_lieu_chuoi

Imports System.Xml
Imports LUU_TRU.XML
Public Class XL_NOI_DUNG
    Inherits DT_NOI_DUNG

    ' Doi tuong
    Protected Doi_tuong_cuc_bo As XL_DOI_TUONG
    Public Overridable ReadOnly Property Doi_tuong() As XL_DOI_TUONG
        Get
            Return Doi_tuong_cuc_bo
        End Get
    End Property

    ' Nút Xml

    Protected Nut_cuc_bo As XmlCDataSection
    Public ReadOnly Property Nut() As XmlCDataSection
        Get
            Return Nut_cuc_bo
        End Get
    End Property

    ''' <summary>
    ''' Getter and setter go straight to the CDATA node, so the text lives only in the XML document.
    ''' </summary>
    Public Property Chuoi() As String
        Get
            Dim Kq As String = Nut.Value
            Return Kq
        End Get
        Set(ByVal value As String)
            Nut.Value = value
        End Set
    End Property


    ' Tạo nội dung từ nút và Đối tuong
    Public Shared Function Khoi_tao(ByVal Nut As XmlCDataSection, ByVal Doi_tuong As XL_DOI_TUONG)
        ' With no As clause the result is typed Object; it is whatever Tao_noi_dung built, or
        ' Nothing if construction failed.
        Dim Kq As XL_NOI_DUNG = Tao_noi_dung(Nut, Doi_tuong)
        Return Kq
    End Function

    Protected Shared Function Tao_noi_dung(ByVal Nut As XmlCDataSection, _
                               ByVal Dt As XL_DOI_TUONG) As XL_NOI_DUNG

        Dim Kq As XL_NOI_DUNG
        Dim String_loai As String = Loai_noi_dung(Nut)
        Dim Lop_doi_tuong_noi_dung As XL_LOP_DOI_TUONG
        ' The type name becomes a search by Ten: the attribute X yields NOI_DUNG_X, which matches
        ' a registered class named XL_NOI_DUNG_X. The search starts from every registered entry
        ' and walks their child trees.
        Lop_doi_tuong_noi_dung = XL_LOP_DOI_TUONG.Tim_lop_doi_tuong(String_loai)
        If Lop_doi_tuong_noi_dung Is Nothing Then
            ' This fallback entry is not registered; it still builds a plain XL_NOI_DUNG through
            ' the same constructor.
            Lop_doi_tuong_noi_dung = New XL_LOP_DOI_TUONG(GetType(XL_NOI_DUNG))
            MsgBox("Chưa khởi động lớp nội dung XL_" & String_loai)
        End If

        ' The argument order matters: Activator looks for a constructor taking an XL_DOI_TUONG and
        ' then an XmlCDataSection. Any subclass without one makes Doi_tuong_moi report an error
        ' and return Nothing.
        Dim Tham_so() As Object = {Dt, Nut}
        Kq = Lop_doi_tuong_noi_dung.Doi_tuong_moi(Tham_so)
        Return Kq
    End Function

    Protected Shared Function Loai_noi_dung(ByVal Nut As XmlCDataSection) As String

        Dim Kq As String = "NOI_DUNG"
        Try
            ' GetAttribute gives an empty string when the attribute is missing, which leaves
            ' NOI_DUNG. Any exception, such as a node with no owner document, is swallowed with
            ' the same result.
            Dim Loai_nd As String = Nut.OwnerDocument.DocumentElement.GetAttribute("Loai_noi_dung")
            If Not Loai_nd = "" Then Kq &= "_" & Loai_nd
        Catch ex As Exception

        End Try
        Return Kq
    End Function


    ' Dữ liệu tạm là nội dung
    Public Overridable ReadOnly Property Duong_dan() As String
        Get
            ' Has no extension, since Doc adds .xml. The owner's base folder is followed by Tmp_,
            ' then the root's Ten and the MBook number joined by an underscore.
            Dim Kq As String = Doi_tuong.Thu_muc_co_so & "\Tmp_" & Doi_tuong.Goc.Ten & "_" & Doi_tuong.Ma_so_MBook
            Return Kq
        End Get
    End Property
    
    Public Sub New(ByVal Dt As XL_DOI_TUONG, ByVal Nut As XmlCDataSection)
        Doi_tuong_cuc_bo = Dt
        Nut_cuc_bo = Nut
    End Sub

    Public Sub Doc()
        ' When the file is missing the current node text is kept unchanged.
        If LUU_TRU.LT_TAP_TIN.Ton_tai(Duong_dan & ".xml") Then
            Chuoi = LUU_TRU.LT_TAP_TIN.Doc_van_ban(Duong_dan & ".xml", False)
        End If
    End Sub


    Protected Overridable Function Chuoi_thuc_don_dong_noi_dung() As String
        Dim Kq As String = "Ghi nội dung " & Doi_tuong.Ten_phan_cap & ",Xl_Ghi"
        Kq &= "//Xử lý khác...,Xl_Khac"
        Return Kq
    End Function

    Protected Thuc_don_dong_cuc_bo As ContextMenuStrip
    Protected Function Thuc_don_dong() As ContextMenuStrip
        Dim Kq As ContextMenuStrip = Thuc_don_dong_cuc_bo
        If Kq Is Nothing Then
            ' The new menu is not stored in Thuc_don_dong_cuc_bo, so each call made while that
            ' field is empty builds another one.
            Kq = TH_THUC_DON_DONG.Khoi_tao(Chuoi_thuc_don_dong_noi_dung, Me)
        End If
        Return Kq
    End Function

    

    Public Overridable Sub Xl_Ghi()
        ' The message shows only when Ghi returns True; the content size reported is the current
        ' Chuoi length in characters.
        If Doi_tuong.Ghi("") Then
            MsgBox("Đã ghi với tổng kích thước " & Doi_tuong.Kich_thuoc & vbCrLf & _
                   " và kích thước nội dung " & Chuoi.Length)
        End If

    End Sub

    Public Overridable Sub Xl_Khac()
        MsgBox("Sè thực hiện sau")
    End Sub


    Protected Th_Noi_dung As Control
    Public Overridable Sub Xuat(ByVal Th As Control, Optional ByVal Tdd As ContextMenuStrip = Nothing)
        Th_Noi_dung = Th
        Th.Tag = Me
        ' A caller's menu wins, and if neither exists the control keeps its present menu.
        If Tdd Is Nothing Then Tdd = Thuc_don_dong()
        If Not Tdd Is Nothing Then
            Th.ContextMenuStrip = Tdd
        End If
        Ket_buoc()

    End Sub

    Public Overridable Sub Xuat_the_hien(ByVal Th As Control, Optional ByVal Tdd As ContextMenuStrip = Nothing)
        ' Reuses the hosted control only when this instance has shown itself before and the first
        ' child has the same runtime type as that last control; otherwise the container is emptied
        ' and a fresh control added. A new instance has no Th_Noi_dung yet, so it always rebuilds.
        If Th.Controls.Count = 0 Then
            Th.Controls.Add(The_hien(Tdd))
        Else
            If Not Th_Noi_dung Is Nothing Then
                Dim Tb As Control
                Tb = Th.Controls(0)
                If Tb.GetType Is Th_Noi_dung.GetType Then
                    Xuat(Th.Controls(0), Tdd)
                Else
                    Th.Controls.Clear()
                    Th.Controls.Add(The_hien(Tdd))
                End If

            Else
                Th.Controls.Clear()
                Th.Controls.Add(The_hien(Tdd))

            End If

        End If
    End Sub

    Public Overridable Function The_hien(Optional ByVal Tdd As ContextMenuStrip = Nothing) As Control

        Dim Kq As Control = Tao_the_hien()
        Kq.Tag = Me
        ' Dock makes the control fill its parent container.
        Kq.Dock = DockStyle.Fill
        Xuat(Kq, Tdd)
        Return Kq
    End Function

    Protected Overridable Function Tao_the_hien() As Control
        Dim Kq As RichTextBox = New RichTextBox
        Return Kq
    End Function

    Protected Overridable Sub Ket_buoc()
        Try
            ' Clearing first lets Xuat run again on the same control, since WinForms rejects a
            ' second binding for the same property. Binding Rtf needs a control with that
            ' property, such as the default RichTextBox, and any other control lands in the catch.
            Th_Noi_dung.DataBindings.Clear()
            Th_Noi_dung.DataBindings.Add("Rtf", Me, "Chuoi")
        Catch ex As Exception
            MsgBox("Lỗi kết buộc Rtf của " & Doi_tuong.Ten)
        End Try
    End Sub

    Protected Overridable Sub Ket_buoc_Web()
        Try
            ' Same as Ket_buoc but for controls that expose DocumentText, such as WebBrowser.
            Th_Noi_dung.DataBindings.Clear()
            Th_Noi_dung.DataBindings.Add("DocumentText", Me, "Chuoi")
        Catch ex As Exception
            MsgBox("Lỗi kết buộc Web của " & Doi_tuong.Ten)
        End Try
    End Sub

End Class
