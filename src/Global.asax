<%@ Application Language="C#" Inherits="NursingSchoolSystem.Global_asax" %>
