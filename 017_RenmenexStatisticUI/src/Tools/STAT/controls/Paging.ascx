<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.StatisticUI.Tools.STAT.controls.Paging" %>
