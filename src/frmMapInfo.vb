Public Class frmMapInfo

    Public Sub New(ByVal info As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Encode first so only the anchors WithActiveLinks adds become markup.
        Dim html As String = WithActiveLinks(System.Net.WebUtility.HtmlEncode(info.Replace("(", "").Replace(")", "")))

        WebBrowser1.DocumentText = "<html><body>" & html & "</body></html>"

    End Sub

End Class
