<%@ WebService Language="VB" CodeBehind="ServicioADirectory.vb" Class="ADirectory.ServicioADirectory" %>
