Namespace SQLCloud
    Partial Public Class SQLCloudTools
        ' Placeholder until the cloud client lands: the host's POS object for processes with a POS field.
        Friend Shared Function CreatePOS() As Object
            Return Nothing
        End Function
    End Class
End Namespace
