<%@ WebHandler Language="C#" Class="Renmenex.ContentUpdate.WebServices.Public.Shop.AddProductOnOrderSavingHandler" %>
