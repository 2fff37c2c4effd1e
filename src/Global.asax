<%@ Application Inherits="vbDemoSnippet.Global" %>
