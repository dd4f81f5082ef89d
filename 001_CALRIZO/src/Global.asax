<%@ Application Codebehind="Global.asax.vb" Inherits="CALRIZO.Global" %>
