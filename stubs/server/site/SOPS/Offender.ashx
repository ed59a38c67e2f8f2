<%@ WebHandler Class="SOPS.OffenderPage, MUGServer" %>
