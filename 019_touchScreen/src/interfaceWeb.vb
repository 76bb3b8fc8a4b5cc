' Builds jQuery Mobile list pages for two touch panels from button lists filled by the Add
' methods. It writes each page to an HTML file under AppPath\interface and loads that file into
' the given WebBrowser. Each button becomes a list item whose href joins actionType and ButtonName
' with an underscore, so the link target encodes both the action and the button. When esSupervisor
' is set, extra MODIFICAR_ links and an add-button entry are emitted. The Add calls must come
' before a create call, because the page reflects the lists as they stand at that moment.
Imports SQLCloud
Imports System
Imports System.IO
Imports System.Text

Public Class interfaceWeb
    Public esSupervisor As Boolean = False
    ''' <summary>
    ''' Insertion order becomes the order of items on the page, and nothing here clears the list.
    ''' </summary>
    Private leftButtons As New List(Of Button)
    ''' <summary>
    ''' Filled by both AddRightButton and AddOptionsButton, so createRight and createOptions render
    ''' whatever either one added.
    ''' </summary>
    Private rightButtons As New List(Of Button)
    ''' <summary>
    ''' Read by header, so it must be set before a create call to affect the page.
    ''' </summary>
    Public backGroundImage As String = ""
    Public Sub New(ByVal esSupervisor As Boolean)
        Me.esSupervisor = esSupervisor
    End Sub
    ''' <summary>
    ''' Returns the same HTML it writes; with no declared return type the result is typed Object.
    ''' </summary>
    Public Function createLeft(ByVal AppPath As String, ByVal titulo As String, ByVal webLeft As System.Windows.Forms.WebBrowser)

        Dim s As New StringBuilder()

        s.AppendLine(header(titulo))

        For Each button As Button In leftButtons
            s.AppendLine("<li data-theme='c'>")
            ' For example, actionType PRODUCTO and ButtonName 12 give id '12' and href
            ' 'PRODUCTO_12'.
            s.AppendLine("<a id='" & button.ButtonName & "' href='" & button.actionType & "_" & button.ButtonName & "' data-transition='slide' data-ajax='false'>")
            s.AppendLine("<img src='" + button.ButtonImage + "' ImageAlign='AbsMiddle' />" & button.ButtonText & "</a>")
            If esSupervisor Then
                ' Supervisors get a second, empty link per item whose href is MODIFICAR_ followed
                ' by the button name.
                s.AppendLine("<a id='" & button.ButtonName & "_modificar' href='MODIFICAR_" & button.ButtonName & "' data-transition='slide' data-ajax='false'>")
                s.AppendLine("</a>")
            End If
            s.AppendLine("</li>")
        Next

        If esSupervisor Then
            s.AppendLine("<li data-theme='c'>")
            s.AppendLine("<a id='agregaOpcionIzquierda' href='NUEVO_BOTON_IZQUIERDO' data-transition='slide' data-ajax='false'>")
            ' The add image uses an absolute path built from AppPath, while header's script and
            ' style paths are relative and resolve against the interface folder where the page is
            ' written.
            s.AppendLine("<img src='" & AppPath & "\interface\imagenes\add.png' ImageAlign='AbsMiddle' />Agregar boton</a>")
            s.AppendLine("</li>")
        End If

        s.Append(footer())

        ' The file must be written before Navigate, which loads the page from disk; any existing
        ' file is overwritten.
        File.WriteAllText(AppPath + "\interface\leftTouch.html", s.ToString())
        webLeft.Navigate(AppPath + "\interface\leftTouch.html")

        Return s.ToString()
    End Function
    Public Function createRight(ByVal AppPath As String, ByVal titulo As String, ByVal webRight As System.Windows.Forms.WebBrowser)

        Dim s As New StringBuilder()

        s.AppendLine(header(titulo))

        For Each button As Button In rightButtons
            s.AppendLine("<li data-theme='c'>")
            s.AppendLine("<a id='" & button.ButtonName & "' href='" & button.actionType & "_" & button.ButtonName & "' data-transition='slide' data-ajax='false'>")
            ' Unlike the left panel, right-panel images are stretched to full width.
            s.AppendLine("<img src='" + button.ButtonImage + "' width=100% ImageAlign='AbsMiddle' />" & button.ButtonText & "</a>")
            If esSupervisor Then
                s.AppendLine("<a id='" & button.ButtonName & "_modificar' href='MODIFICAR_" & button.ButtonName & "' data-transition='slide' data-ajax='false'>")
                s.AppendLine("</a>")
            End If
            s.AppendLine("</li>")
        Next

        If esSupervisor Then
            s.AppendLine("<li data-theme='c'>")
            ' This reuses the left panel's id, but the href NUEVO_BOTON_DERECHO tells the two
            ' sides apart.
            s.AppendLine("<a id='agregaOpcionIzquierda' href='NUEVO_BOTON_DERECHO' data-transition='slide' data-ajax='false'>")
            s.AppendLine("<img src='" & AppPath & "\interface\imagenes\add.png' ImageAlign='AbsMiddle' />Agregar boton</a>")
            s.AppendLine("</li>")
        End If

        s.Append(footer())

        File.WriteAllText(AppPath + "\interface\rightTouch.html", s.ToString())
        webRight.Navigate(AppPath + "\interface\rightTouch.html")

        Return s.ToString()
    End Function
    ''' <summary>
    ''' Renders rightButtons without supervisor links or an add entry, into the same rightTouch.html
    ''' as createRight, so each call overwrites the other's output.
    ''' </summary>
    Public Function createOptions(ByVal AppPath As String, ByVal titulo As String, ByVal webRight As System.Windows.Forms.WebBrowser)

        Dim s As New StringBuilder()

        s.AppendLine(header(titulo))

        For Each button As Button In rightButtons
            s.AppendLine("<li data-theme='c'>")
            s.AppendLine("<a id='" & button.ButtonName & "' href='" & button.actionType & "_" & button.ButtonName & "' data-transition='slide' data-ajax='false'>")
            s.AppendLine("<img src='" + button.ButtonImage + "' width=100% ImageAlign='AbsMiddle' />" & button.ButtonText & "</a>")

            s.AppendLine("</li>")
        Next

        s.Append(footer())

        File.WriteAllText(AppPath + "\interface\rightTouch.html", s.ToString())
        webRight.Navigate(AppPath + "\interface\rightTouch.html")

        Return s.ToString()
    End Function

    ''' <summary>
    ''' Closes the list and document opened by header and must come after the items.
    ''' </summary>
    Private Function footer() As String


        Dim s As New StringBuilder()

        s.AppendLine("</ul>")

        s.AppendLine("</div>")

        s.AppendLine("</body>")

        s.AppendLine("</html>")
        Return s.ToString()

    End Function

    ''' <summary>
    ''' Titulo appears both in the page title and in the h1 heading.
    ''' </summary>
    Private Function header(ByVal Titulo As String) As String


        Dim s As New StringBuilder()

        s.AppendLine("<!DOCTYPE html>")
        s.AppendLine("<html>")
        s.AppendLine("<head>")
        s.AppendLine("<title>")
        s.AppendLine(Titulo)
        s.AppendLine("</title>")
        s.AppendLine()
        s.AppendLine("<meta name='viewport' content='width=device-width, initial-scale=1' />")
        ' Puts the WebBrowser control into IE9 document mode instead of its older default
        ' rendering.
        s.AppendLine("<meta http-equiv='X-UA-Compatible' content='IE=9' >")
        s.AppendLine("<meta charset='utf-8'/>")
        ' These relative paths require the jquery.mobile-1.4.5 and themes folders to sit beside
        ' the written HTML file.
        s.AppendLine("<script src='jquery.mobile-1.4.5/jquery.min.js'></script>")
        s.AppendLine("<link href='jquery.mobile-1.4.5/jquery.mobile-1.4.5.min.css' rel='stylesheet' />")
        s.AppendLine("<script src='jquery.mobile-1.4.5/jquery.mobile-1.4.5.min.js'></script>")
        s.AppendLine("<link href='themes/flatui/jquery.mobile.flatui.min.css' rel='stylesheet' />")

        s.AppendLine("<style type='text/css'>")
        s.AppendLine("body {")
        s.AppendLine("background: url('" & backGroundImage & "');")
        s.AppendLine("background-repeat:repeat-y;")
        s.AppendLine("background-position:center center;")
        s.AppendLine("background-attachment:scroll;")
        s.AppendLine("background-size:100% 100%;")
        s.AppendLine("}")
        s.AppendLine(".ui-page {")
        ' Transparent page and content backgrounds let the body image show through jQuery Mobile's
        ' own styling.
        s.AppendLine("background: transparent;")
        s.AppendLine("}")
        s.AppendLine(".ui-content{")
        s.AppendLine("background: transparent;")
        s.AppendLine("}")
        s.AppendLine("</style>")
        s.AppendLine("</head>")
        s.AppendLine("<body>")
        s.AppendLine("<!--home -->")
        s.AppendLine("<div data-role='page' id='home'>")
        s.AppendLine("<div data-role='header'>")
        s.AppendLine("<h1>")
        s.AppendLine(Titulo)
        s.AppendLine("</h1>")
        s.AppendLine("</div><!-- /header -->")
        s.AppendLine("<div data-role='content'>")
        ' This list is left open here; create methods append items and footer closes it.
        s.AppendLine("<ul data-role='listview' data-divider-theme='b' data-inset='true'>")
        s.AppendLine("<li data-role='list-divider' role='heading'>")
        s.AppendLine("</li>")

        Return s.ToString()


    End Function

    Public Sub AddLeftButton(ByVal ButtonName As String, ByVal ButtonText As String, ByVal ButtonImage As String, ByVal actionType As String)
        ' Only the four display fields are set, so precio and cantidad stay 0 and forzoso stays
        ' False.
        Dim button As New Button
        button.ButtonName = ButtonName
        button.ButtonImage = ButtonImage
        button.actionType = actionType
        button.ButtonText = ButtonText
        leftButtons.Add(button)
    End Sub
    Public Sub AddRightButton(ByVal ButtonName As String, ByVal ButtonText As String, ByVal ButtonImage As String, ByVal actionType As String)
        Dim button As New Button
        button.ButtonName = ButtonName
        button.ButtonImage = ButtonImage
        button.actionType = actionType
        button.ButtonText = ButtonText
        rightButtons.Add(button)
    End Sub
    Public Sub AddOptionsButton(ByVal ButtonName As String, ByVal ButtonText As String, ByVal ButtonImage As String, ByVal actionType As String, ByVal precio As Decimal, ByVal cantidad As Decimal, ByVal forzoso As Boolean)
        ' Option buttons also go into rightButtons and carry precio, cantidad and forzoso for
        ' later reading.
        Dim button As New Button
        button.ButtonName = ButtonName
        button.ButtonImage = ButtonImage
        button.actionType = actionType
        button.ButtonText = ButtonText
        button.precio = precio
        button.cantidad = cantidad
        button.forzoso = forzoso
        rightButtons.Add(button)
    End Sub
End Class
