Imports System.IO
Imports System.Reflection

Namespace SQLCloud

    Partial Public Class SQLCloudTools
        ''' <summary>
        ''' The host's POS object: a filesOnTheWeb.filesOnTheWeb (033, loaded from beside this library)
        ''' pointed at the cloud, the host of the SQLiteWeb setting; its pos client reads its own setting.
        ''' </summary>
        Friend Shared Function CreatePOS() As Object
            Dim carpeta = Path.GetDirectoryName(GetType(SQLCloudTools).Assembly.Location)
            Dim pos = Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(carpeta, "filesOnTheWeb.dll")).GetType("filesOnTheWeb.filesOnTheWeb"))
            pos.setUrl(New Uri(My.MySettings.Default.MyCFD_net_solberix_oficina_SQLiteWeb).GetLeftPart(UriPartial.Authority), carpeta)
            Return pos
        End Function
    End Class

End Namespace
