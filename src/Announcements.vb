Imports System.Xml

''' <summary>
''' Form that shows announcements in a browser control. The content is either a remote page or HTML
''' built from an XML announcement list, and it is refreshed on load and whenever the group box is
''' clicked.
''' </summary>
Public Class Announcements

    ''' <summary>
    ''' Holds the last path or URL. It starts empty, so Load builds the list from the default XML
    ''' location unless Url is set before the form loads.
    ''' </summary>
    Private HoldFileOrUrl As String = String.Empty

    Public Sub New()
        InitializeComponent()
        AddHandler Load, AddressOf Announcements_Load
    End Sub

    Public Property Url() As String
        Get
            Return HoldFileOrUrl
        End Get
        Set(ByVal value As String)
            HoldFileOrUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces whatever failed to load with a centered "No announcements at this time" message.
    ''' </summary>
    Private Sub axBrowser_NavigateError(ByVal pDisp As Object, ByRef URL As Object, ByRef Frame As Object, ByRef StatusCode As Object, ByRef Cancel As Boolean)
        WebBroAnnouncement.DocumentText = "<div style='font-name: arial; " + vbCrLf +
            "  Font-Size:  40px;" + vbCrLf +
            "  Text-align: center;" + vbCrLf +
            "  border: 0; " + vbCrLf +
            "  width: 100%; " + vbCrLf +
            "  margin: 0 0 0 0; " + vbCrLf +
            "  padding: 0 0 0 0;" + vbCrLf +
            "  color: #3EC5D5;'>" + vbTab + vbCrLf +
            "No announcements at this time<br>" + vbCrLf +
            "</div>"
    End Sub

    Private Sub Announcements_Load(sender As Object, e As EventArgs)
        UpdateAnnouncements(HoldFileOrUrl, ProgInfo.Id.ToString, ModInfo.Orgcode)
    End Sub

    Private Sub GbxAnnouncements_Click(sender As Object, e As EventArgs) Handles GbxAnnouncements.Click
        UpdateAnnouncements(HoldFileOrUrl, ProgInfo.Id.ToString, ModInfo.Orgcode)
    End Sub

    ''' <summary>
    ''' A path starting with "http" is shown as a web page. Any other path is read as an XML
    ''' announcement list and rendered into the FTP host's template.
    ''' </summary>
    Public Sub UpdateAnnouncements(PathOrUrl As String, ProgId As String, Orgcode As String)

        If PathOrUrl.StartsWith("http") Then
            HoldFileOrUrl = PathOrUrl
            WebBroAnnouncement.Navigate(Url)
        Else
            Dim Html As String = String.Empty
            Dim StructFtpConnectInfo As StructFtpConnectInfo = FtpConnectInfoGet(EnumFtpConnectTo.BrideRexCom)
            ' An empty path falls back to the FTP host's XML named after ModInfo.SeasonAndSub. In
            ' that case the filters are reset to the current program id and org code.
            If PathOrUrl = "" Then
                PathOrUrl = StructFtpConnectInfo.Hostname + "/announcements/" + ModInfo.SeasonAndSub + ".xml"
                ProgId = ProgInfo.Id.ToString
                Orgcode = ModInfo.Orgcode
            End If

            ' An unreadable document jumps to Navigate, which opens the FTP host name instead of a
            ' list.
            Dim XmlDoc As XmlDocument = XmlGetDoc(PathOrUrl)
            If XmlDoc Is Nothing Then
                GoTo Navigate
            End If

            Dim TextS As New List(Of String)
            Dim ColorS As New List(Of String)
            Dim Node As XmlNode = XmlDoc.SelectSingleNode("/Root/Announcements")

            ' Each child of /Root/Announcements is one announcement. It is kept only if it has
            ' both a ProgIds and an Orgcodes element that match; a missing element leaves its flag
            ' False. Matching looks for "~value~" in the element text, so "~12~34~" matches "34"
            ' but not "3". An empty filter value matches any text.
            For Each NodeSub As XmlNode In Node.ChildNodes
                Dim Text As String = String.Empty
                Dim Color As String = String.Empty
                Dim ProgIdFound As Boolean = False
                Dim OrgcodeFound As Boolean = False
                For Each NodeSubSub As XmlNode In NodeSub.ChildNodes
                    Select Case NodeSubSub.Name
                        Case "ProgIds"
                            If ProgId = "" Or NodeSubSub.InnerText.Contains("~" + ProgId + "~") Then ProgIdFound = True
                        Case "Orgcodes"
                            If Orgcode = "" Or NodeSubSub.InnerText.Contains("~" + Orgcode + "~") Then OrgcodeFound = True
                        Case "BackColor"
                            Color = NodeSubSub.InnerText
                        Case "Text"
                            ' Several Text elements are joined in order, while BackColor keeps
                            ' only the last one seen.
                            Text += NodeSubSub.InnerText
                        Case Else
                    End Select
                Next
                If ProgIdFound And OrgcodeFound Then
                    TextS.Add(Text)
                    ColorS.Add(Color)
                End If
            Next
            If TextS.Count > 0 Then
                For Ptr = 0 To TextS.Count - 1
                    ' Each kept announcement becomes a list item with white text on its own
                    ' background color. The color text goes into the style unchanged.
                    Html += "<li><p style=" + Quotes("background-color:" + ColorS(Ptr) + "; color:white") + ">" + TextS(Ptr) + "</p></li>" + ControlChars.NewLine
                Next
            Else
                GoTo Navigate
            End If

            ' The template's "*****" marker is replaced by the list items. A template without the
            ' marker is shown unchanged.
            Dim FilePathAndName As String = "/announcements/template.html"
            Dim Html1 As String = FtpRead(EnumFtpConnectTo.BrideRexCom, FilePathAndName, False)
            Html1 = Html1.Replace("*****", Html)
            WebBroAnnouncement.DocumentText = Html1
            WebBroAnnouncement.Update()
            Exit Sub

' Reached when the XML cannot be loaded or no announcement passes both filters.
Navigate:
            WebBroAnnouncement.Navigate(StructFtpConnectInfo.Hostname)
        End If

    End Sub

End Class
