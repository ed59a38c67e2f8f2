<%@ WebService Class="MUGRemoteServer.MUGRemoteService, MUGServer" %>
