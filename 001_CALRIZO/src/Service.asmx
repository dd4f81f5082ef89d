<%@ WebService Language="VB" CodeBehind="Service1.asmx.vb" Class="CALRIZO.Service1" %>
