''' <summary>
''' Plain record of one button's link, caption and image data, plus option amounts.
''' </summary>
Public Class Button
    Public ButtonName As String
    Public ButtonText As String
    Public ButtonImage As String
    Public actionType As String
    Public precio As Decimal
    Public cantidad As Decimal
    Public forzoso As Boolean
End Class
