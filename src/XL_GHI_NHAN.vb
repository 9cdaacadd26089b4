''' <summary>
''' Times one operation at a time using shared fields: Bat_dau records the start time and a label,
''' Ket_thuc records the end, and then Thoi_gian and Chuoi_thong_tin report the elapsed span.
''' </summary>
Public Class XL_GHI_NHAN
    Private Shared Bd As Date
    Private Shared Kt As Date
    Private Shared Nd_Bd As String
    Private Shared Nd_Kt As String


    Public Shared Sub Bat_dau(Optional ByVal Chuoi As String = "")
        Bd = Now()
        Nd_Bd = Chuoi
    End Sub
    Public Shared Sub Ket_thuc(Optional ByVal Chuoi As String = "", Optional ByVal Xuat As Boolean = True)
        Kt = Now()
        Nd_Kt = Chuoi
    End Sub
    Public Shared Function Chuoi_thong_tin() As String
        Dim Ketqua As String
        Ketqua = "Bắt đầu " & Nd_Bd & " " & Bd & vbCrLf
        Ketqua &= "Kết thúc " & Nd_Kt & " " & Kt & vbCrLf
        Ketqua &= "Tổng số giây " & Thoi_gian.TotalSeconds & vbCrLf
        Ketqua &= "Tổng số mili giây " & Thoi_gian.TotalMilliseconds & vbCrLf
        Return Ketqua
    End Function
    ''' <summary>
    ''' Before any call both fields hold the default Date, so the result is zero. Calling Bat_dau
    ''' again without calling Ket_thuc gives a negative span.
    ''' </summary>
    Public Shared Function Thoi_gian() As TimeSpan
        Dim Ketqua As TimeSpan
        Ketqua = Kt - Bd
        Return Ketqua
    End Function
End Class
