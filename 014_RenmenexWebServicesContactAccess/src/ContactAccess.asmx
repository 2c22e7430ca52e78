<%@ WebService Language="C#" Class="Renmenex.WebServices.ContactAccess.ContactAccessService, RenmenexWebServicesContactAccess" %>
