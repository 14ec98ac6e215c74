<%@ Application CodeBehind="Global.asax.vb" Inherits="WebService1.Global" %>
