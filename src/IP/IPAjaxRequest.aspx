<%-- Marker: the page is precompiled (ASP.ip_ipajaxrequest_aspx in bin/App.dll, mapped by App.compiled). --%>
