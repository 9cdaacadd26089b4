''' <summary>
''' Lớp hợp đồng của dữ liệu, lớp cơ sở của XL_DU_LIEU.
''' </summary>
Public MustInherit Class DT_DU_LIEU

End Class
