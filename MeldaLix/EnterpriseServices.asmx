<%@ WebService Language="C#" Class="Dormevo.Enterprise.Service.EnterpriseService" %>
