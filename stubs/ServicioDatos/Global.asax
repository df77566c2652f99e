<%@ Application Inherits="ServicioDatos.Aplicacion" %>
