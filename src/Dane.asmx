<%@ WebService Language="vb" CodeBehind="Dane.asmx.vb" Class="JK_WWW_Rezerwacje.JK_WWW_Rezerwacje" %>
