<%@ WebService Class="MU.MU, MUGServer" %>
