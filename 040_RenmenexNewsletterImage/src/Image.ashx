<%@ WebHandler Language="C#" Class="Renmenex.NewsletterImage.Image" %>
