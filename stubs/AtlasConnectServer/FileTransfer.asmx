<%-- Stand-in for the AtlasConnect server, which these machines lack: the SOAP service FileTransfer, code in bin/AtlasConnectServer.dll (FileTransfer.cs). --%>
<%@ WebService Language="C#" Class="AtlasConnectServer.FileTransfer" %>
