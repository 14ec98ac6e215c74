<%@ WebService Language="VB" CodeBehind="Service1.asmx.vb" Class="WebService1.Service1" %>
