<%@ Application Language="VB" Inherits="ElreVo.Global_asax" %>
