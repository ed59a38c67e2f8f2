<%@ WebService Class="FIO.FIO, MUGServer" %>
