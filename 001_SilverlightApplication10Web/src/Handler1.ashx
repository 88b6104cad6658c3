<%@ WebHandler Language="VB" Class="SilverlightApplication10.Web.Handler1" %>
