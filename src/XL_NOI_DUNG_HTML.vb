''' <summary>
''' Nội dung HTML (Loai_noi_dung="HTML"): thể hiện bằng WebBrowser, kết buộc DocumentText.
''' </summary>
Public Class XL_NOI_DUNG_HTML
    Inherits XL_NOI_DUNG

    Public Sub New(ByVal Dt As XL_DOI_TUONG, ByVal Nut As XmlCDataSection)
        MyBase.New(Dt, Nut)
    End Sub

    Protected Overrides Function Tao_the_hien() As Control
        Dim Kq As WebBrowser = New WebBrowser
        Return Kq
    End Function

    Protected Overrides Sub Ket_buoc()
        Ket_buoc_Web()
    End Sub
End Class
