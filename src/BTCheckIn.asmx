<%@ WebService Language="VB" Class="BTCheckIn" %>
