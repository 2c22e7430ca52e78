<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.PdfPreview" %>
<html>
<head><title><%= filename %></title>
<script>var pdfPreview = { file: '<%= filename %>', document: '<%= docid %>', path: '<%= pathTo %>', pages: <%= totalPages %>, id: <%= objFileId %> };</script>
</head>
<body><div id="viewer"></div></body>
</html>
