''' <summary>
''' 画面のDPI
''' </summary>
Public Module modDpi

    ''' <summary>
    ''' 画面のDPI(X:横、Y:縦)を取得する
    ''' </summary>
    Public Function GetDpi() As PointF
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Return New PointF(g.DpiX, g.DpiY)
        End Using
    End Function

End Module
