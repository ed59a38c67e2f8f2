<%@ WebService Class="FPS.FPSWebService, MUGServer" %>
