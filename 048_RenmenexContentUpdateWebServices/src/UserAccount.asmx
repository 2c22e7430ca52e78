<%@ WebService Language="C#" Class="Renmenex.ContentUpdate.WebServices.SecurePagesLogin.UserAccount, RenmenexContentUpdateWebServices048" %>
