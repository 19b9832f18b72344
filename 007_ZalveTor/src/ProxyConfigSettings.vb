' Holds one set of proxy settings as shared public strings and moves it to and from the
' appSettings entries of an application config file. Callers set ManualTestFlag or ConfigFlag
' first, since both methods use these flags to choose the file to read or write. Loadconfig copies
' matching entries into the module fields. SaveProxySettings writes its arguments back into the
' same keys. Setvariables clears the fields to empty strings.
Imports System.Xml
Imports System.Windows.Forms


Module ProxyConfigSettings
    ''' <summary>
    ''' Each field holds the raw text of one appSettings key, so the port stays a string and is not
    ''' checked as a number here.
    ''' </summary>
    Public mNoProxy As String
    Public mDEFAULTPROXY As String
    Public mMANUALPROXY As String
    Public mPROXYADDRESS As String
    Public mPROXYPORT As String
    Public mPROXYUSERNAME As String
    Public mPROXYPASSWORD As String
    ''' <summary>
    ''' A value of 1 selects zalvetor.exe.config and is tested before ConfigFlag, whose value 2
    ''' selects atlasconnectservice.exe.config; with neither set, no file is loaded.
    ''' </summary>
    Public ManualTestFlag As Integer
    Public ConfigFlag As Integer
    ''' <summary>
    ''' Only entries already in the file are overwritten; a key that is absent is not added, and
    ''' duplicate keys all receive the same value.
    ''' </summary>
    Public Sub SaveProxySettings(ByVal NoProxy As String, ByVal dProxy As String, ByVal mProxy As String, ByVal mAddress As String, ByVal mPort As String, ByVal pUser As String, ByVal pPassword As String)

        CyveLor.Utils.AtlasTraceDebug("Entered SaveProxySettings: ProxyConfigSettings")
        Dim myxmlDocument As New XmlDocument()
        If ManualTestFlag = 1 Then
            myxmlDocument.Load(Application.StartupPath & "\zalvetor.exe.config")
        ElseIf ConfigFlag = 2 Then
            myxmlDocument.Load(Application.StartupPath & "\atlasconnectservice.exe.config")
        End If
        ' Only the first appSettings element is scanned, and without a loaded file it has none to
        ' scan.
        For Each myXmlNode As XmlNode In myxmlDocument.GetElementsByTagName("appSettings").Item(0).ChildNodes
            ' The element name is lowercased before comparing, so "ADD" also matches, while key
            ' names must match case exactly.
            If (myXmlNode.LocalName.ToLower = "add") Then
                If myXmlNode.Attributes.Item("key").Value = "NO_PROXY" Then
                    myXmlNode.Attributes.Item("value").Value = NoProxy
                ElseIf myXmlNode.Attributes.Item("key").Value = "DEFAULT_PROXY" Then
                    myXmlNode.Attributes.Item("value").Value = dProxy
                ElseIf myXmlNode.Attributes.Item("key").Value = "MANUAL_PROXY" Then
                    myXmlNode.Attributes.Item("value").Value = mProxy
                ElseIf myXmlNode.Attributes.Item("key").Value = "PROXYADDRESS" Then
                    myXmlNode.Attributes.Item("value").Value = mAddress
                ElseIf myXmlNode.Attributes.Item("key").Value = "PROXY_PORT" Then
                    myXmlNode.Attributes.Item("value").Value = mPort
                ElseIf myXmlNode.Attributes.Item("key").Value = "PROXY_USERNAME" Then
                    myXmlNode.Attributes.Item("value").Value = pUser
                ElseIf myXmlNode.Attributes.Item("key").Value = "PROXY_PASSWORD" Then
                    myXmlNode.Attributes.Item("value").Value = pPassword
                End If
            End If
        Next
        ' The save target uses the same flag test as the load, so the edited document goes back to
        ' the file it was read from.
        If ManualTestFlag = 1 Then
            myxmlDocument.Save(Application.StartupPath & "\zalvetor.exe.config")
        ElseIf ConfigFlag = 2 Then
            myxmlDocument.Save(Application.StartupPath & "\atlasconnectservice.exe.config")
        End If
        CyveLor.Utils.AtlasTraceDebug("End SaveProxySettings: ProxyConfigSettings")
    End Sub
    ''' <summary>
    ''' A key missing from the file leaves its field unchanged, which is why Setvariables can be
    ''' called first to clear stale values.
    ''' </summary>
    Public Sub Loadconfig()
        CyveLor.Utils.AtlasTraceDebug("Entered Loadconfig: ProxyConfigSettings")
        Dim myxmlDocument As New XmlDocument()
        If ManualTestFlag = 1 Then
            myxmlDocument.Load(Application.StartupPath & "\zalvetor.exe.config")
        ElseIf ConfigFlag = 2 Then
            myxmlDocument.Load(Application.StartupPath & "\atlasconnectservice.exe.config")
        End If
        For Each myXmlNode As XmlNode In myxmlDocument.GetElementsByTagName("appSettings").Item(0).ChildNodes
            ' Unlike the save, any element child is read, not just "add"; if a key appears twice,
            ' the later entry's value is kept.
            If (myXmlNode.NodeType = XmlNodeType.Element) Then
                If myXmlNode.Attributes.Item("key").Value = "NO_PROXY" Then
                    mNoProxy = myXmlNode.Attributes.Item("value").Value.ToString
                ElseIf myXmlNode.Attributes.Item("key").Value = "DEFAULT_PROXY" Then
                    mDEFAULTPROXY = myXmlNode.Attributes.Item("value").Value
                ElseIf myXmlNode.Attributes.Item("key").Value = "MANUAL_PROXY" Then
                    mMANUALPROXY = myXmlNode.Attributes.Item("value").Value
                ElseIf myXmlNode.Attributes.Item("key").Value = "PROXYADDRESS" Then
                    mPROXYADDRESS = myXmlNode.Attributes.Item("value").Value
                ElseIf myXmlNode.Attributes.Item("key").Value = "PROXY_PORT" Then
                    mPROXYPORT = myXmlNode.Attributes.Item("value").Value
                ElseIf myXmlNode.Attributes.Item("key").Value = "PROXY_USERNAME" Then
                    mPROXYUSERNAME = myXmlNode.Attributes.Item("value").Value
                ElseIf myXmlNode.Attributes.Item("key").Value = "PROXY_PASSWORD" Then
                    mPROXYPASSWORD = myXmlNode.Attributes.Item("value").Value
                End If
            End If
        Next
        CyveLor.Utils.AtlasTraceDebug("Entered Loadconfig: ProxyConfigSettings")
    End Sub
    ''' <summary>
    ''' Resets every field to an empty string, so a following Loadconfig that finds no entry for a
    ''' key leaves it empty rather than holding an earlier value.
    ''' </summary>
    Public Sub Setvariables()

        mNoProxy = ""
        mDEFAULTPROXY = ""
        mMANUALPROXY = ""
        mPROXYADDRESS = ""
        mPROXYPORT = ""
        mPROXYUSERNAME = ""
        mPROXYPASSWORD = ""

    End Sub

End Module
