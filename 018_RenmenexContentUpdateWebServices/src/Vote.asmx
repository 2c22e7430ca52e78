<%@ WebService Language="C#" Class="Renmenex.ContentUpdate.WebServices.Voting.Vote" %>
