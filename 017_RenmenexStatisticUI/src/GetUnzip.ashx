<%@ WebHandler Language="C#" Class="Renmenex.StatisticUI.GetUnzip" %>
