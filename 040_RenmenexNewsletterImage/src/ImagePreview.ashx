<%@ WebHandler Language="C#" Class="Renmenex.NewsletterImage.ImagePreview" %>
