''' <summary>
''' Lớp hợp đồng của nội dung, lớp cơ sở của XL_NOI_DUNG.
''' </summary>
Public MustInherit Class DT_NOI_DUNG

End Class
